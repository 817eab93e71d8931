Imports System.ComponentModel

''' <summary>
''' Property-grid view of a ptObject's editable fields. Load copies values in and SaveSetting(ByRef)
''' copies them back, so a field added to ptObject must be added to both methods to survive editing.
''' </summary>
Public Class ObjSetting
    Implements ISettings

#Region " Property "
    ''' <summary>
    ''' Stays Nothing until Load runs, so calling SaveSetting on a fresh instance writes Nothing
    ''' into obj.font.
    ''' </summary>
    Private _Font As Font
    ''' <summary>
    ''' A New Color is Color.Empty, so each colour field reads as empty until Load copies the
    ''' object's colours in.
    ''' </summary>
    Private _FillColor As New Color
    Private _FillColor2 As New Color
    Private _ForeColor As New Color
    ''' <summary>
    ''' This initial value equals the first entry of PenStyleList. The DefaultValueAttribute on
    ''' PenStyle holds a shorter string, so the grid treats the initial value as non-default.
    ''' </summary>
    Private _PenStyle As String = Principal.SOLID_STYLE
    ''' <summary>
    ''' Kept as a string so it matches the "1" to "10" values that PenSizeList offers.
    ''' </summary>
    Private _PenSize As String = "1"
    ''' <summary>
    ''' Nothing until Load assigns it, so a fresh grid shows an empty Text row.
    ''' </summary>
    Private _Text As String
    ''' <summary>
    ''' Starts equal to the TextDirection DefaultValueAttribute, so a fresh instance shows this row
    ''' as unchanged until the user picks another value from DirectionTextValues.
    ''' </summary>
    Private _TextDirection As String = "Horizontal"
    ''' <summary>
    ''' False matches the BringToFront DefaultValueAttribute, so the row shows as unchanged until it
    ''' is switched on.
    ''' </summary>
    Private _bringToFront As Boolean = False
    Private objPt As ptObject
    Private _colors As String
    Private _fileName As String
    Private _bitmap As String
    ''' <summary>
    ''' Zero until Load copies obj.dCube; SaveSetting writes it back the same way.
    ''' </summary>
    Private _dcube As Integer

    ''' <summary>
    ''' All properties share the "Draw" category, so the grid shows them in one group. The Editor
    ''' attributes swap in custom UITypeEditor drop-downs for file, brush and colours.
    ''' </summary>
    <System.ComponentModel.Category("Draw")> _
    <System.ComponentModel.DefaultValueAttribute("")> _
    <System.ComponentModel.Description("FileName")> _
    <Editor(GetType(clsFileDialog), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property [FileName]() As String
        Get
            ' The FileName row is held only in this instance, because neither Load nor SaveSetting
            ' reads or writes _fileName.
            Return _fileName
        End Get
        Set(ByVal value As String)
            _fileName = value
        End Set
    End Property

    ''' <summary>
    ''' This value travels both ways: Load fills it from obj.brushBitmap and SaveSetting writes it
    ''' back, so a path chosen through the BrushPanel editor reaches the object.
    ''' </summary>
    <System.ComponentModel.Category("Draw")> _
    <System.ComponentModel.DefaultValueAttribute("")> _
    <System.ComponentModel.Description("BrushBitmap")> _
    <Editor(GetType(BrushPanel), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property [BrushBitmap]() As String
        Get
            Return _bitmap
        End Get
        Set(ByVal value As String)
            _bitmap = value
        End Set
    End Property

    ''' <summary>
    ''' Load never fills _colors and SaveSetting never writes it, so whatever the ColorsPanel editor
    ''' sets stays on this settings object only.
    ''' </summary>
    <System.ComponentModel.Category("Draw")> _
    <System.ComponentModel.DefaultValueAttribute("")> _
    <System.ComponentModel.Description("Colors")> _
    <Editor(GetType(ColorsPanel), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property [Colors]() As String
        Get
            Return _colors
        End Get
        Set(ByVal value As String)
            _colors = value
        End Set
    End Property

    ''' <summary>
    ''' Free text with no converter, so any string the user types is kept and later copied to
    ''' obj.text unchanged.
    ''' </summary>
    <System.ComponentModel.Category("Draw")> _
    <System.ComponentModel.DefaultValueAttribute("")> _
    <System.ComponentModel.Description("Text ")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnlyAttribute(False)> _
    <System.ComponentModel.BindableAttribute(False)> _
    <System.ComponentModel.DesignOnlyAttribute(False)> _
    Public Property [Text]() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value
        End Set
    End Property

    'DateModify=28/04/2010
    <System.ComponentModel.TypeConverterAttribute(GetType(DirectionTextValues)), _
    System.ComponentModel.Category("Draw"), _
    System.ComponentModel.DefaultValueAttribute("Horizontal"), _
    System.ComponentModel.Description("Text direction "), _
    System.ComponentModel.Browsable(True), _
    System.ComponentModel.ReadOnlyAttribute(False), _
    System.ComponentModel.BindableAttribute(False), _
    System.ComponentModel.DesignOnlyAttribute(False)> _
    Public Property [TextDirection]() As String
        Get
            Return _TextDirection
        End Get
        Set(ByVal value As String)
            _TextDirection = value
        End Set
    End Property

    'DateModify=25/04/2010
    <System.ComponentModel.Category("Draw"), _
    System.ComponentModel.DefaultValueAttribute(""), _
    System.ComponentModel.Description("Font"), _
    System.ComponentModel.Browsable(True), _
    System.ComponentModel.ReadOnlyAttribute(False), _
    System.ComponentModel.BindableAttribute(False), _
    System.ComponentModel.DesignOnlyAttribute(False)> _
    Public Property [Font]() As Font
        Get
            ' Returns the Font that Load copied in; because Font is a reference type, the grid
            ' edits through this property replace the reference rather than changing the font in
            ' place.
            Return _Font
        End Get
        Set(ByVal value As Font)
            _Font = value
        End Set
    End Property

    <System.ComponentModel.Category("Draw"), _
    System.ComponentModel.DefaultValueAttribute(""), _
    System.ComponentModel.Description("ForeColor"), _
    System.ComponentModel.Browsable(True), _
    System.ComponentModel.ReadOnlyAttribute(False), _
    System.ComponentModel.BindableAttribute(False), _
    System.ComponentModel.DesignOnlyAttribute(False)> _
    Public Property [ForeColor]() As Color
        Get
            ' Each Color property is a value type, so the grid works on its own copy and the
            ' change reaches the object only when SaveSetting runs.
            Return _ForeColor
        End Get
        Set(ByVal value As Color)
            _ForeColor = value
        End Set
    End Property

    <System.ComponentModel.Category("Draw"), _
    System.ComponentModel.DefaultValueAttribute(""), _
    System.ComponentModel.Description("FillColor"), _
    System.ComponentModel.Browsable(True), _
    System.ComponentModel.ReadOnlyAttribute(False), _
    System.ComponentModel.BindableAttribute(False), _
    System.ComponentModel.DesignOnlyAttribute(False)> _
    Public Property [FillColor]() As Color
        Get
            Return _FillColor
        End Get
        Set(ByVal value As Color)
            _FillColor = value
        End Set
    End Property

    ''' <summary>
    ''' Second fill colour, copied to and from obj.FillColor2 in the same way as FillColor.
    ''' </summary>
    <System.ComponentModel.Category("Draw"), _
    System.ComponentModel.DefaultValueAttribute(""), _
    System.ComponentModel.Description("FillColor2"), _
    System.ComponentModel.Browsable(True), _
    System.ComponentModel.ReadOnlyAttribute(False), _
    System.ComponentModel.BindableAttribute(False), _
    System.ComponentModel.DesignOnlyAttribute(False)> _
    Public Property [FillColor2]() As Color
        Get
            Return _FillColor2
        End Get
        Set(ByVal value As Color)
            _FillColor2 = value
        End Set
    End Property

    ''' <summary>
    ''' The PenStyleList converter decides which strings the grid offers, and the chosen string goes
    ''' to obj.penStyle unchanged.
    ''' </summary>
    <System.ComponentModel.TypeConverterAttribute(GetType(PenStyleList)), _
   System.ComponentModel.Category("Draw"), _
   System.ComponentModel.DefaultValueAttribute(Principal.SOLID_STYLE), _
   System.ComponentModel.Description("PenStyle"), _
   System.ComponentModel.Browsable(True), _
   System.ComponentModel.ReadOnlyAttribute(False), _
   System.ComponentModel.BindableAttribute(False), _
   System.ComponentModel.DesignOnlyAttribute(False)> _
   Public Property [PenStyle]() As String
        Get
            Return _PenStyle
        End Get
        Set(ByVal value As String)
            _PenStyle = value
        End Set
    End Property

    ''' <summary>
    ''' The value stays a string here, and SaveSetting hands it to obj.penSize without converting it
    ''' to a number.
    ''' </summary>
    <System.ComponentModel.TypeConverterAttribute(GetType(PenSizeList)), _
   System.ComponentModel.Category("Draw"), _
   System.ComponentModel.DefaultValueAttribute("1"), _
   System.ComponentModel.Description("PenSize"), _
   System.ComponentModel.Browsable(True), _
   System.ComponentModel.ReadOnlyAttribute(False), _
   System.ComponentModel.BindableAttribute(False), _
   System.ComponentModel.DesignOnlyAttribute(False)> _
   Public Property [PenSize]() As String
        Get
            Return _PenSize
        End Get
        Set(ByVal value As String)
            _PenSize = value
        End Set
    End Property

    ''' <summary>
    ''' An Integer edited as a plain number; it takes no converter, so the grid accepts any Integer
    ''' the user types.
    ''' </summary>
    <System.ComponentModel.Category("Draw"), _
   System.ComponentModel.DefaultValueAttribute("1"), _
   System.ComponentModel.Description("PenSize"), _
   System.ComponentModel.Browsable(True), _
   System.ComponentModel.ReadOnlyAttribute(False), _
   System.ComponentModel.BindableAttribute(False), _
   System.ComponentModel.DesignOnlyAttribute(False)> _
   Public Property [DCube]() As Integer
        Get
            Return _dcube
        End Get
        Set(ByVal value As Integer)
            _dcube = value
        End Set
    End Property

    ''' <summary>
    ''' A plain check value, copied to obj.bringToFront by SaveSetting; this class only stores the
    ''' flag and does not reorder anything itself.
    ''' </summary>
    <System.ComponentModel.Category("Draw"), _
   System.ComponentModel.DefaultValueAttribute(False), _
   System.ComponentModel.Description("BringToFront"), _
   System.ComponentModel.Browsable(True), _
   System.ComponentModel.ReadOnlyAttribute(False), _
   System.ComponentModel.BindableAttribute(False), _
   System.ComponentModel.DesignOnlyAttribute(False)> _
   Public Property [BringToFront]() As Boolean
        Get
            Return _bringToFront
        End Get
        Set(ByVal value As Boolean)
            _bringToFront = value
        End Set
    End Property

#End Region

    'DateModify=25/04/2012 - aggiunto _dcube
    Public Sub SaveSetting(ByRef obj As ptObject) Implements ISettings.SalvaSetting
        ' Each line copies one field and none reads another, so the order of these assignments
        ' does not matter; the caller must have called Load first or the unset fields overwrite
        ' the object with Nothing or empty values.
        obj.font = _Font
        obj.FillColor = _FillColor
        obj.FillColor2 = _FillColor2
        obj.ForeColor = _ForeColor
        obj.penStyle = _PenStyle
        obj.penSize = _PenSize
        obj.text = _Text
        obj.directionText = _TextDirection
        obj.bringToFront = _bringToFront
        ' Only the brush bitmap path is written here; _fileName and _colors are left out of the
        ' copy.
        obj.brushBitmap = _bitmap
        obj.dCube = _dcube

    End Sub
    'DateModify=25/04/2012 - aggiunto _dcube
    Public Sub Load(ByVal obj As ptObject) Implements ISettings.Load
        ' Every field that SaveSetting writes is overwritten here, so calling Load again discards
        ' any grid edits that have not been saved.
        _Font = obj.font
        _FillColor = obj.FillColor
        _FillColor2 = obj.FillColor2
        _ForeColor = obj.ForeColor
        _PenStyle = obj.penStyle
        _PenSize = obj.penSize
        _Text = obj.text
        _TextDirection = obj.directionText
        _bringToFront = obj.bringToFront
        ' Mirrors SaveSetting field for field, which keeps a Load followed by SaveSetting with no
        ' edits from changing the object.
        _bitmap = obj.brushBitmap
        _dcube = obj.dCube
    End Sub

    ''' <summary>
    ''' This overload and the string SaveSetting do nothing. They exist only to satisfy ISettings.
    ''' </summary>
    Public Sub Load() Implements ISettings.Load

    End Sub


    ''' <summary>
    ''' Overload resolution picks this version for a String argument, while a ptObject argument
    ''' reaches the ByRef version that actually copies values.
    ''' </summary>
    Public Sub SaveSetting(ByVal _xmlAppSetting As String) Implements ISettings.SalvaSetting

    End Sub

    ''' <summary>
    ''' Returns a fixed 7, whatever the number of declared properties. PopupMenu sizes its panel
    ''' from it: 7*40+100 = 380 px.
    ''' </summary>
    Public Function getCountProperties() As Object Implements ISettings.getCountProperties

        ' The Integer 7 is returned boxed because the interface declares Object, so callers must
        ' convert it before doing arithmetic with it.
        Return 7

    End Function
End Class
