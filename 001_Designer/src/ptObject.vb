''' <summary>
''' One drawn object. A value type: assigning it copies it, and Nothing resets every field.
''' </summary>
Public Structure ptObject
    Public name As String
    Public draw As Integer
    Public X1 As Point
    Public X2 As Point
    Public XORIG1 As Point
    Public XORIG2 As Point
    Public bitmap As Bitmap
    Public brightness As Single
    Public contrast As Single
    Public gamma As Single
    Public bringToFront As Boolean
    Public brushBitmap As String
    Public dCube As Integer
    Public directionText As String
    Public font As Font
    Public lstPtCurve As ArrayList
    Public orderDesign As Integer
    Public penLine As Pen
    Public penSize As Single
    Public penStyle As String
    Public rotation As Single
    Public text As String
    Public ForeColor As Color
    Public FillColor As Color
    Public FillColor2 As Color
End Structure

''' <summary>
''' The drawing modes, with the values of Principal's tool constants.
''' </summary>
Public Enum Tipo_Object
    Clear = 0
    singleLine = 1
    ArrowStart = 2
    ArrowEnd = 3
    Pen = 4
    rectangle = 5
    cube = 6
    ellipse = 7
    Curve = 8
    bullone = 9
    paintBucket = 10
    selection = 11
    deletion = 14
    Image = 15
    labelText = 16
    multipartSelect = 30
    multipartUnite = 31
End Enum

''' <summary>
''' The text directions offered for a label, as the drawing code reads them.
''' </summary>
Public Class DirectionTextValues
    Inherits System.ComponentModel.StringConverter

    Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
        Return New System.ComponentModel.TypeConverter.StandardValuesCollection(New String() {"Horizontal", "Vertical"})
    End Function

    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function
End Class
