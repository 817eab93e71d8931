' Property-grid converter that offers pen sizes as a fixed drop-down of the strings "1" to "10".
' Because the list is exclusive, only these values can be picked.
Imports System.ComponentModel

Public Class PenSizeList
    Inherits StringConverter


    Public Overloads Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
        Return New StandardValuesCollection(ListPenSize)
    End Function

    Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function
    Private Function ListPenSize() As IList
        Dim ret As Collection
        ret = New Collection
        ' The values are added as strings to match the StringConverter base.
        For i As Integer = 1 To 10
            ret.Add(CStr(i))
        Next

        Return ret
    End Function

End Class
