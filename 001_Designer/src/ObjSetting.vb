' Exposes the drawing attributes of a ptObject as properties that a PropertyGrid can edit, in the
' "Disegno" category. Load copies the object's values into private fields, the grid edits those
' fields, and SalvaSetting writes them back to an object. Pen size is kept as text so that the
' PenSizeList converter can offer it as a drop-down, and is converted to and from Single in the
' two transfer methods. PenSizeList and PenStyleList limit the grid to fixed lists.
' getCountProperties gives PopupMenu the count it uses to size its panel.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Public Class ObjSetting
    Implements ISettings

    ''' <summary>
    ''' Backing fields hold the grid's working values between Load and SalvaSetting.
    ''' </summary>
    Private _Font As Font
    ''' <summary>
    ''' New Color yields Color.Empty, which the three colours keep until Load or the grid sets them.
    ''' </summary>
    Private _FillColor As New Color
    Private _FillColor2 As New Color
    Private _ForeColor As New Color
    Private _PenStyle As String = Principal.SOLID_STYLE
    ''' <summary>
    ''' Held as a string so that it matches the "1" to "10" entries that PenSizeList offers.
    ''' </summary>
    Private _PenSize As String = "1"
    Private _Text As String
    Private _TextDirection As String = "Horizontal"
    Private _bringToFront As Boolean = False

    Private objPt As ptObject
    ''' <summary>
    ''' Colors, FileName and BrushBitmap's neighbours here are edited in the grid, but only
    ''' BrushBitmap is carried by Load and SalvaSetting; Colors and FileName stay in this object.
    ''' </summary>
    Private _colors As String
    Private _fileName As String
    Private _bitmap As String
    Private _dcube As Integer

    ''' <summary>
    ''' EditorAttribute tells the PropertyGrid to edit this value through the named UITypeEditor
    ''' instead of plain text.
    ''' </summary>
    <Editor(GetType(clsFileDialog), GetType(System.Drawing.Design.UITypeEditor))> _
<DefaultValueAttribute("")> _
<DescriptionAttribute("FileName")> _
<CategoryAttribute("Disegno")> Public Property FileName() As String
        Get
            Return _fileName
        End Get
        Set(ByVal value As String)
            _fileName = value

        End Set
    End Property

    <EditorAttribute(GetType(BrushPanel), GetType(System.Drawing.Design.UITypeEditor))>
    <DefaultValueAttribute("")> _
<DescriptionAttribute("BrushBitmap")> _
<CategoryAttribute("Disegno")> Public Property BrushBitmap() As String
        Get
            Return _bitmap
        End Get
        Set(ByVal value As String)
            _bitmap = value
        End Set
    End Property

    <EditorAttribute(GetType(ColorsPanel), GetType(System.Drawing.Design.UITypeEditor))>
    <DefaultValueAttribute("")> _
<DescriptionAttribute("Colors")> _
<CategoryAttribute("Disegno")> Public Property Colors() As String
        Get
            Return _colors
        End Get
        Set(ByVal value As String)
            _colors = value
        End Set
    End Property


    <CategoryAttribute("Disegno"), _
     BrowsableAttribute(True), _
     ReadOnlyAttribute(False), _
     BindableAttribute(False), _
     DefaultValueAttribute(""), _
     DesignOnlyAttribute(False), _
     DescriptionAttribute("Testo ")> _
    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value

        End Set
    End Property

    ''' <summary>
    ''' The grid formats and parses this value through the DirectionTextValues converter.
    ''' </summary>
    <System.ComponentModel.TypeConverter(GetType(DirectionTextValues))> _
    <CategoryAttribute("Disegno"), _
     BrowsableAttribute(True), _
     ReadOnlyAttribute(False), _
     BindableAttribute(False), _
     DefaultValueAttribute("Horizontal"), _
     DesignOnlyAttribute(False), _
     DescriptionAttribute("Direzione testo ")> _
    Public Property TextDirection() As String
        Get
            Return _TextDirection
        End Get
        Set(ByVal value As String)
            _TextDirection = value
        End Set
    End Property

    <CategoryAttribute("Disegno"), _
    BrowsableAttribute(True), _
    ReadOnlyAttribute(False), _
    BindableAttribute(False), _
    DefaultValueAttribute(""), _
    DesignOnlyAttribute(False), _
    DescriptionAttribute("Font")> _
    Public Property Font() As Font
        Get
            Return _Font
        End Get
        Set(ByVal value As Font)
            _Font = value

        End Set
    End Property

    <CategoryAttribute("Disegno"), _
     BrowsableAttribute(True), _
     ReadOnlyAttribute(False), _
     BindableAttribute(False), _
     DefaultValueAttribute(""), _
     DesignOnlyAttribute(False), _
     DescriptionAttribute("ForeColor")> _
       Public Property ForeColor() As Color
        Get
            Return _ForeColor
        End Get
        Set(ByVal value As Color)

            _ForeColor = value

        End Set
    End Property

    <CategoryAttribute("Disegno"), _
   BrowsableAttribute(True), _
   ReadOnlyAttribute(False), _
   BindableAttribute(False), _
   DefaultValueAttribute(""), _
   DesignOnlyAttribute(False), _
   DescriptionAttribute("FillColor")> _
         Public Property FillColor() As Color
        Get
            Return _FillColor
        End Get
        Set(ByVal value As Color)
            _FillColor = value
        End Set
    End Property

    <CategoryAttribute("Disegno"), _
 BrowsableAttribute(True), _
 ReadOnlyAttribute(False), _
 BindableAttribute(False), _
 DefaultValueAttribute(""), _
 DesignOnlyAttribute(False), _
 DescriptionAttribute("FillColor2")> _
        Public Property FillColor2() As Color
        Get
            Return _FillColor2
        End Get
        Set(ByVal value As Color)
            _FillColor2 = value
        End Set
    End Property

    ''' <summary>
    ''' PenStyleList limits the choice to four style constants; the default is SOLID_STYLE, the same
    ''' value the field starts with.
    ''' </summary>
    <System.ComponentModel.TypeConverterAttribute(GetType(PenStyleList))> _
      <CategoryAttribute("Disegno"), _
BrowsableAttribute(True), _
ReadOnlyAttribute(False), _
BindableAttribute(False), _
DefaultValueAttribute(Principal.SOLID_STYLE), _
DesignOnlyAttribute(False), _
DescriptionAttribute("PenStyle")> _
   Public Property PenStyle() As String
        Get
            Return _PenStyle
        End Get
        Set(ByVal value As String)
            _PenStyle = value

        End Set
    End Property

    ''' <summary>
    ''' PenSizeList limits the choice to the strings "1" through "10".
    ''' </summary>
    <System.ComponentModel.TypeConverterAttribute(GetType(PenSizeList))> _
    <System.ComponentModel.CategoryAttribute("Disegno"), _
    System.ComponentModel.BrowsableAttribute(True), _
    System.ComponentModel.ReadOnlyAttribute(False), _
    System.ComponentModel.BindableAttribute(False), _
    System.ComponentModel.DefaultValueAttribute("1"), _
    System.ComponentModel.DesignOnlyAttribute(False), _
    System.ComponentModel.DescriptionAttribute("PenSize")> _
   Public Property PenSize() As String
        Get
            Return _PenSize
        End Get
        Set(ByVal value As String)
            _PenSize = value

        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Disegno"), _
    System.ComponentModel.BrowsableAttribute(True), _
    System.ComponentModel.ReadOnlyAttribute(False), _
    System.ComponentModel.BindableAttribute(False), _
    System.ComponentModel.DefaultValueAttribute("1"), _
    System.ComponentModel.DesignOnlyAttribute(False), _
    System.ComponentModel.DescriptionAttribute("PenSize")> _
   Public Property DCube() As Integer
        Get
            Return _dcube
        End Get
        Set(ByVal value As Integer)
            _dcube = value

        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Disegno"), _
System.ComponentModel.BrowsableAttribute(True), _
System.ComponentModel.ReadOnlyAttribute(False), _
System.ComponentModel.BindableAttribute(False), _
System.ComponentModel.DefaultValueAttribute(False), _
System.ComponentModel.DesignOnlyAttribute(False), _
System.ComponentModel.DescriptionAttribute("BringToFront")> _
 Public Property BringToFront() As Boolean
        Get
            Return _bringToFront
        End Get
        Set(ByVal value As Boolean)
            _bringToFront = value

        End Set
    End Property

    ''' <summary>
    ''' Copies every transferred field onto obj; Font is a reference type, so obj and this object
    ''' end up sharing the same Font instance.
    ''' </summary>
    Public Sub SalvaSetting(ByRef obj As ptObject) Implements ISettings.SalvaSetting
        obj.font = _Font
        obj.FillColor = _FillColor
        obj.FillColor2 = _FillColor2
        obj.ForeColor = _ForeColor
        obj.penStyle = _PenStyle
        ' Parses the grid text, for example "3" becomes 3.0F; text that is not numeric would throw
        ' InvalidCastException here.
        obj.penSize = CSng(_PenSize)
        obj.text = _Text
        obj.directionText = _TextDirection
        obj.bringToFront = _bringToFront
        obj.brushBitmap = _bitmap
        obj.dCube = _dcube
    End Sub

    ''' <summary>
    ''' Reverse of SalvaSetting, covering the same eleven members, so a Load followed by
    ''' SalvaSetting with no edits writes back the values just read.
    ''' </summary>
    Public Sub Load(ByVal obj As ptObject) Implements ISettings.Load
        _Font = obj.font
        _FillColor = obj.FillColor
        _FillColor2 = obj.FillColor2
        _ForeColor = obj.ForeColor
        _PenStyle = obj.penStyle
        ' A whole size such as 2.0F becomes "2" and matches a list entry; a fractional size gives
        ' text that is not among the drop-down values.
        _PenSize = CStr(obj.penSize)

        _Text = obj.text
        _TextDirection = obj.directionText
        _bringToFront = obj.bringToFront
        _bitmap = obj.brushBitmap
        _dcube = obj.dCube
    End Sub

    ''' <summary>
    ''' This ISettings overload has no body, so calling it leaves every field unchanged.
    ''' </summary>
    Public Sub Load() Implements ISettings.Load


    End Sub

    Public Sub SalvaSetting(_xmlAppSetting As String) Implements ISettings.SalvaSetting
    End Sub

    ''' <summary>
    ''' PopupMenu sizes its panel from this value: 7 * 40 + 100 gives a 380-pixel panel height.
    ''' </summary>
    Public Function getCountProperties() As Object Implements ISettings.getCountProperties
        Return 7
    End Function
End Class

''' <summary>
''' Converter that makes the grid show pen sizes as a closed drop-down list.
''' </summary>
Public Class PenSizeList
    Inherits StringConverter

    Public Overrides Function GetStandardValues(ByVal _
    context As System.ComponentModel.ITypeDescriptorContext) As _
    System.ComponentModel.TypeConverter.StandardValuesCollection
        Return New TypeConverter.StandardValuesCollection( _
        ListPenSize)
    End Function

    Public Overrides Function GetStandardValuesSupported(ByVal _
    context As System.ComponentModel.ITypeDescriptorContext) _
    As Boolean
        ' We provide a set of values.
        Return True
    End Function

    Public Overrides Function GetStandardValuesExclusive(ByVal _
    context As System.ComponentModel.ITypeDescriptorContext) _
    As Boolean
        'Return True : Restricts to choose 
        ' Return False : Provides a combobox with dropdown button
        Return True
    End Function

    ''' <summary>
    ''' Builds a new list on each call; the VB Collection it uses implements IList, which
    ''' StandardValuesCollection accepts.
    ''' </summary>
    Private Function ListPenSize() As IList

        Dim dataSource As New Collection
        Dim i As Integer

        ' Fills the list with "1", "2", up to "10", in that order.
        For i = 1 To 10
            dataSource.Add(CStr(i))
        Next
        Return dataSource

    End Function
End Class

Public Class PenStyleList
    Inherits StringConverter

    Public Overrides Function GetStandardValues(ByVal _
    context As System.ComponentModel.ITypeDescriptorContext) As _
    System.ComponentModel.TypeConverter.StandardValuesCollection
        Return New TypeConverter.StandardValuesCollection( _
        ListPenStyle)
    End Function

    Public Overrides Function GetStandardValuesSupported(ByVal _
    context As System.ComponentModel.ITypeDescriptorContext) _
    As Boolean
        ' We provide a set of values.
        Return True
    End Function

    Public Overrides Function GetStandardValuesExclusive(ByVal _
    context As System.ComponentModel.ITypeDescriptorContext) _
    As Boolean
        'Return True : Restricts to choose 
        ' Return False : Provides a combobox with dropdown button
        Return True
    End Function

    ''' <summary>
    ''' The four style constants appear in the drop-down in the order listed here.
    ''' </summary>
    Private Function ListPenStyle() As IList
        Return New Collection() From {Principal.SOLID_STYLE, Principal.DASH_STYLE, Principal.DOT_STYLE, Principal.DASDOT_STYLE}
    End Function
End Class
