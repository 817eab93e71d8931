Imports System.Xml
Imports System.IO

''' <summary>
''' Holds the drawing settings edited in "Opzioni disegno". Load reads the file that
''' Settings.SalvaDesignSetting writes, at Principal.xmlDesignSetting, or falls back to defaults.
''' </summary>
Public Class DesignSettings
    Implements ISettings

    Private _size As Size
    ''' <summary>
    ''' Set once, when the object is made: Load does not reset the font, so a file without both
    ''' FontName and FontSize keeps whatever font the object already had.
    ''' </summary>
    Private _DesignFont As Font = New Font("Arial", 10)
    Private _DesignBackColor As Color
    Private _DesignForeColor As Color
    Private _DesignFillColor As Color
    Private _DesignFillColor2 As Color
    Private _DesignBitmap As String
    Private _DesignDirectionText As String

#Region "Property"
    <System.ComponentModel.Category("Design")> _
    Public Property WindowSize() As Size
        Get
            Return _size
        End Get
        Set(ByVal value As Size)
            _size = value
        End Set
    End Property

    <System.ComponentModel.Category("Design")> _
    Public Property DesignFont() As Font
        Get
            Return _DesignFont
        End Get
        Set(ByVal value As Font)
            _DesignFont = value
        End Set
    End Property

    <System.ComponentModel.Category("Design Color")> _
    Public Property DesignBackColor() As Color
        Get
            Return _DesignBackColor
        End Get
        Set(ByVal value As Color)
            _DesignBackColor = value
        End Set
    End Property

    <System.ComponentModel.Category("Design Color")> _
    Public Property DesignForeColor() As Color
        Get
            Return _DesignForeColor
        End Get
        Set(ByVal value As Color)
            _DesignForeColor = value
        End Set
    End Property

    <System.ComponentModel.Category("Design Color")> _
    Public Property DesignFillColor() As Color
        Get
            Return _DesignFillColor
        End Get
        Set(ByVal value As Color)
            _DesignFillColor = value
        End Set
    End Property

    <System.ComponentModel.Category("Design Color")> _
    Public Property DesignFillColor2() As Color
        Get
            Return _DesignFillColor2
        End Get
        Set(ByVal value As Color)
            _DesignFillColor2 = value
        End Set
    End Property

    ''' <summary>
    ''' The property grid opens BrushPanel to edit this path string instead of a plain text box.
    ''' </summary>
    <System.ComponentModel.Editor(GetType(BrushPanel), GetType(System.Drawing.Design.UITypeEditor)), _
     System.ComponentModel.Category("Design")> _
    Public Property DesignBitmap() As String
        Get
            Return _DesignBitmap
        End Get
        Set(ByVal value As String)
            _DesignBitmap = value
        End Set
    End Property

    ''' <summary>
    ''' DirectionTextValues makes the grid offer a closed drop-down of "Horizontal" and "Vertical"
    ''' only.
    ''' </summary>
    <System.ComponentModel.TypeConverter(GetType(DirectionTextValues)), _
     System.ComponentModel.Category("Design")> _
    Public Property DesignDirectionText() As String
        Get
            Return _DesignDirectionText
        End Get
        Set(ByVal value As String)
            _DesignDirectionText = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Defaults first, then every element the file holds.
    ''' </summary>
    Public Sub Load() Implements ISettings.Load
        _size = New Size(800, 600)
        _DesignBackColor = Color.White
        _DesignForeColor = Color.Black
        _DesignFillColor = Color.LightSkyBlue
        _DesignFillColor2 = Color.RoyalBlue
        _DesignDirectionText = "Horizontal"
        ' With no file, the defaults above stand: 800×600, white on black, and the two blue fill
        ' colours.
        If Not File.Exists(Principal.xmlDesignSetting) Then Exit Sub

        Dim doc As New XmlDocument
        ' A malformed file makes doc.Load throw, and nothing here catches it, so Load stops with
        ' only the defaults set.
        doc.Load(Principal.xmlDesignSetting)
        Dim root As XmlElement = doc.DocumentElement
        If root("Size") IsNot Nothing Then
            ' "{Width=800, Height=600}" gives 800 and 600.
            Dim sizes() As String = root("Size").InnerText.Replace("{", "").Replace("}", "").Split(CChar(","))
            ' The text is the Size.ToString() form; after the split, sizes(1) is " Height=600",
            ' and the part after "=" is "600". A token that is not a number makes CInt throw.
            _size = New Size(CInt(sizes(0).Substring(sizes(0).IndexOf("=") + 1)), CInt(sizes(1).Substring(sizes(1).IndexOf("=") + 1)))
        End If
        ' The font changes only when both elements exist. CSng reads the size with the current
        ' culture's decimal separator.
        If root("FontName") IsNot Nothing And root("FontSize") IsNot Nothing Then
            _DesignFont = New Font(root("FontName").InnerText, CSng(root("FontSize").InnerText))
        End If
        ' The colour is read as one packed ARGB integer, as Color.ToArgb gives it; e.g. -1 is
        ' opaque white and -16777216 opaque black.
        If root("BackColor") IsNot Nothing Then _DesignBackColor = Color.FromArgb(CInt(root("BackColor").InnerText))
        If root("ForeColor") IsNot Nothing Then _DesignForeColor = Color.FromArgb(CInt(root("ForeColor").InnerText))
        ' Any text is kept as it is; it is not checked against the two grid values.
        If root("DirectionText") IsNot Nothing Then _DesignDirectionText = root("DirectionText").InnerText
    End Sub

    Public Sub SalvaSetting(ByVal _xmlDesignSetting As String) Implements ISettings.SalvaSetting
        ' The file is written to the path passed in, which need not be Principal.xmlDesignSetting,
        ' the file Load reads.
        Dim writer As New Settings(Nothing, Nothing, Me, _xmlDesignSetting)
        writer.SalvaDesignSetting()
    End Sub

    ''' <summary>
    ''' The window's size is kept as the drawing's WindowSize.
    ''' </summary>
    Public Sub setPrincipal(ByVal form As Form)
        ' Form.Size is the outer size, borders and title bar included.
        _size = form.Size
    End Sub

    ''' <summary>
    ''' PPropertyGrid calls this overload and Load(ptObject) when it edits an object; for design
    ''' settings both do nothing.
    ''' </summary>
    Public Sub SalvaSetting(ByRef obj As ptObject) Implements ISettings.SalvaSetting
    End Sub

    Public Sub Load(ByVal obj As ptObject) Implements ISettings.Load
    End Sub

    Public Function getCountProperties() As Object Implements ISettings.getCountProperties
        ' 8 is the number of properties declared above, boxed as an Object.
        Return 8
    End Function
End Class
