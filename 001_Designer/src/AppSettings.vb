' Keeps the designer's application settings (title, show flag, window size, font and four colors)
' and moves them to and from an XML file. SalvaSetting writes a Settings root with one child
' element per value. Load reads the file named by Principal.xmlAppSetting back into the same
' properties, matching each element by its name. Colors are saved as ToArgb integers and the size
' as the text of Size.ToString, so both methods must keep the same formats. When the file is
' missing, Load uses fixed defaults instead.
Imports System.Xml
Imports System.IO


''' <summary>
''' The properties are the shared state: Load fills them and SalvaSetting reads them, so a value
''' changed between the two calls is the value that gets saved.
''' </summary>
Public Class AppSettings
    Implements ISettings

    ''' <summary>
    ''' questi valori caricati da XML
    ''' </summary>
    Protected _size As Size
    Private _ApplicationFont As Font
    ''' <summary>
    ''' Color fields start as Color.Empty; if nothing assigns one, SalvaSetting writes its ToArgb,
    ''' which is 0, and a later Load turns that into Color.FromArgb(0), a transparent black instead
    ''' of Empty.
    ''' </summary>
    Private _ApplicationBackColor As Color = Nothing
    Private _ApplicationForeColor As Color = Nothing
    Private _MenuBackColor As Color = Nothing
    Private _MenuForeColor As Color = Nothing
    Private _title As String
    Private _show As Boolean
    Private _number As Short

#Region "Property"
    ''' <summary>
    ''' Load sets Title only from a Title element; the missing-file defaults leave it unchanged.
    ''' </summary>
    <System.ComponentModel.Category("Application"), _
     System.ComponentModel.Description("Enter Title for the application"), _
     System.ComponentModel.Browsable(True), _
     System.ComponentModel.ReadOnly(False), _
     System.ComponentModel.Bindable(False), _
     System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.DesignOnly(False)> _
    Public Property Title() As String
        Get
            Return _title
        End Get
        Set(ByVal value As String)
            _title = value
        End Set
    End Property

    ''' <summary>
    ''' Saved as the CStr text "True" or "False" and parsed back with CBool.
    ''' </summary>
    <System.ComponentModel.Category("Application"), _
     System.ComponentModel.Description("Show option"), _
     System.ComponentModel.Browsable(True), _
     System.ComponentModel.ReadOnly(False), _
     System.ComponentModel.Bindable(False), _
     System.ComponentModel.DefaultValue("True"), _
     System.ComponentModel.DesignOnly(False)> _
    Public Property Show() As Boolean
        Get
            Return _show
        End Get
        Set(ByVal value As Boolean)
            _show = value
        End Set
    End Property

    <System.ComponentModel.Category("Application Font"), _
    System.ComponentModel.Description("Enter the font"), _
    System.ComponentModel.Browsable(True), _
     System.ComponentModel.ReadOnly(False), _
     System.ComponentModel.Bindable(False), _
     System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.DesignOnly(False)> _
    Public Property ApplicationFont() As Font
        Get
            Return _ApplicationFont
        End Get
        Set(ByVal value As Font)
            _ApplicationFont = value
        End Set
    End Property

    ''' <summary>
    ''' Saved through Size.ToString, such as "{Width=308, Height=774}", which Load splits back into
    ''' numbers.
    ''' </summary>
    <System.ComponentModel.Category("Application Color"), _
    System.ComponentModel.Description("Enter the color"), _
    System.ComponentModel.Browsable(True), _
     System.ComponentModel.ReadOnly(False), _
     System.ComponentModel.Bindable(False), _
     System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.DesignOnly(False)> _
    Public Property WindowSize() As Size
        Get
            Return _size
        End Get
        Set(ByVal value As Size)
            _size = value
        End Set
    End Property

    ''' <summary>
    ''' With no attributes, a PropertyGrid still lists this property, under its default category.
    ''' </summary>
    Public Property ApplicationBackColor() As Color
        Get
            Return _ApplicationBackColor
        End Get
        Set(ByVal value As Color)
            _ApplicationBackColor = value
        End Set
    End Property

    <System.ComponentModel.Category("Application Color"), _
    System.ComponentModel.Description("Enter the color"), _
    System.ComponentModel.Browsable(True), _
     System.ComponentModel.ReadOnly(False), _
     System.ComponentModel.Bindable(False), _
     System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.DesignOnly(False)> _
    Public Property ApplicationForeColor() As Color
        Get
            Return _ApplicationForeColor
        End Get
        Set(ByVal value As Color)
            _ApplicationForeColor = value
        End Set
    End Property

    <System.ComponentModel.Category("Menu Color"), _
System.ComponentModel.Description("Enter the color"), _
System.ComponentModel.Browsable(True), _
System.ComponentModel.ReadOnly(False), _
System.ComponentModel.Bindable(False), _
System.ComponentModel.DefaultValue("White"), _
System.ComponentModel.DesignOnly(False)> _
    Public Property MenuBackColor() As Drawing.Color
        Get
            Return _MenuBackColor
        End Get
        Set(ByVal value As Drawing.Color)
            _MenuBackColor = value
        End Set
    End Property

    <System.ComponentModel.Category("Menu Color"), _
System.ComponentModel.Description("Enter the color"), _
System.ComponentModel.Browsable(True), _
System.ComponentModel.ReadOnly(False), _
System.ComponentModel.Bindable(False), _
System.ComponentModel.DefaultValue("Black"), _
System.ComponentModel.DesignOnly(False)> _
    Public Property MenuForeColor() As Color
        Get
            Return _MenuForeColor
        End Get
        Set(ByVal value As Color)
            _MenuForeColor = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' The StreamReader is opened only to detect a missing file. Only FileNotFoundException is
    ''' caught, so any other error opening the path leaves Load. The parsing itself is done by a
    ''' separate XmlReader.
    ''' </summary>
    Public Sub Load() Implements ISettings.Load
        Dim reader As TextReader
        Dim notFound As Boolean = False
        Dim fontName As String = ""

        Try
            reader = New StreamReader(Principal.xmlAppSetting)
        Catch ex As FileNotFoundException
            notFound = True
        End Try

        ' se file non trovato allora metto i dati di default ben noti
        If notFound Then
            ' dimensioni del Form Designer  default
            WindowSize = New System.Drawing.Size(308, 774)
            ' color= CadetBlue             
            _ApplicationBackColor = Color.CadetBlue
            _ApplicationForeColor = Color.Black
            ' color= Black             
            _MenuBackColor = Color.Black
            _MenuForeColor = Color.White
            ' Title and Show get no defaults here, so they keep whatever they held before Load.
            _ApplicationFont = New Drawing.Font("Arial", 8)
        Else
            ' The StreamReader stays open on the same path while XmlReader parses, and it is
            ' closed only after xmlr.
            Dim xmlr As XmlReader = XmlReader.Create(Principal.xmlAppSetting)
            While xmlr.Read
                ' True when a ReadElementString in this pass has already moved the reader past the
                ' element.
                Dim _read As Boolean = False
                If xmlr.NodeType = XmlNodeType.Element Then

                    ' Each test checks NodeType again because an earlier ReadElementString in the
                    ' same pass may have moved the reader. ReadElementString stops on the node
                    ' after the end tag, and the While's Read then skips it. In the indented file
                    ' that SalvaSetting writes, that node is the whitespace between elements.
                    If xmlr.NodeType = XmlNodeType.Element AndAlso xmlr.Name = "Title" Then
                        Title = xmlr.ReadElementString
                        _read = True
                    End If
                    If xmlr.NodeType = XmlNodeType.Element AndAlso xmlr.Name = "Show" Then
                        Show = CBool(xmlr.ReadElementString)
                        _read = True
                    End If
                    If xmlr.NodeType = XmlNodeType.Element AndAlso xmlr.Name = "Size" Then
                        ' Tracing "{Width=308, Height=774}": the braces are removed and the comma
                        ' split gives "Width=308" and " Height=774". The text after each "=" then
                        ' gives 308 and 774. A missing part or a non-number makes the indexing or
                        ' CInt throw.
                        Dim splitedString() As String = xmlr.ReadElementString().Replace("{", "").Replace("}", "").Split(CChar(","))
                        Dim _width As Integer = CInt(splitedString(0).Substring(splitedString(0).IndexOf("=") + 1))
                        Dim _height As Integer = CInt(splitedString(1).Substring(splitedString(1).IndexOf("=") + 1))
                        ' dimensioni del Form Designer
                        WindowSize = New System.Drawing.Size(_width, _height)
                        _read = True
                    End If
                    ' The name is only kept in a local; the font is built when FontSize is
                    ' reached.
                    If xmlr.NodeType = XmlNodeType.Element AndAlso xmlr.Name = "FontName" Then
                        fontName = xmlr.ReadElementString
                        _read = True
                    End If
                    If xmlr.NodeType = XmlNodeType.Element AndAlso xmlr.Name = "FontSize" Then
                        ' FontSize is used only when FontName came earlier in the file, as
                        ' SalvaSetting writes them. A fractional size such as 8.25 is kept.
                        If fontName <> "" Then
                            ApplicationFont = New Drawing.Font(fontName, CSng(xmlr.ReadElementString))
                        End If
                        _read = True
                    End If
                    ' leggo e valorizzo le proprietà Design del Form Pricipale


                    If xmlr.NodeType = XmlNodeType.Element AndAlso xmlr.Name = "BackColor" Then
                        ' Colors are stored as ToArgb integers: Color.Black, for example, is
                        ' written as -16777216, and FromArgb restores the same ARGB value.
                        ApplicationBackColor = Color.FromArgb(CInt(xmlr.ReadElementString))
                        _read = True
                    End If
                    If xmlr.NodeType = XmlNodeType.Element AndAlso xmlr.Name = "ForeColor" Then
                        ApplicationForeColor = Color.FromArgb(CInt(xmlr.ReadElementString))
                        _read = True
                    End If

                    If xmlr.NodeType = XmlNodeType.Element AndAlso xmlr.Name = "MenuBackColor" Then
                        MenuBackColor = Color.FromArgb(CInt(xmlr.ReadElementString))
                        _read = True
                    End If
                    If xmlr.NodeType = XmlNodeType.Element AndAlso xmlr.Name = "MenuForeColor" Then
                        MenuForeColor = Color.FromArgb(CInt(xmlr.ReadElementString))
                        _read = True
                    End If

                    ' An element that matched nothing, such as the Settings root, gets one extra
                    ' Read onto the whitespace after its start tag, which the While's Read then
                    ' passes.
                    If _read = False Then
                        xmlr.Read()
                    End If

                Else
                    ' A non-element node, such as the XML declaration, also gets an extra Read, so
                    ' this pass consumes two nodes.
                    xmlr.Read()
                End If

            End While
            xmlr.Close()
            ' Only this branch assigned reader, so only here is there a StreamReader to close.
            reader.Close()
        End If
    End Sub

    Public Sub SalvaSetting(ByVal _xmlAppSetting As String) Implements ISettings.SalvaSetting
        Dim settings As New XmlWriterSettings
        settings.Indent = True
        settings.NewLineOnAttributes = True
        ' The target path is rewritten from scratch. Indent adds the whitespace nodes that Load's
        ' loop steps over. NewLineOnAttributes has no effect, because no attributes are written.
        Dim writer As XmlWriter = XmlWriter.Create(_xmlAppSetting, settings)
        writer.WriteStartDocument()
        writer.WriteStartElement("Settings")
        'WriteElementString-------------------------------------------------------
        writer.WriteElementString("Title", Title)
        writer.WriteElementString("Show", CStr(Show))
        writer.WriteElementString("Size", WindowSize.ToString)
        ' Without a font, both font elements are left out, and a later Load keeps its current
        ' font. FontName must come before FontSize, since Load builds the font only once it has
        ' the name.
        If Not ApplicationFont Is Nothing Then
            writer.WriteElementString("FontName", ApplicationFont.Name)
            ' CStr follows the current culture, as does CSng in Load, so 8.25 survives the round
            ' trip on the same culture.
            writer.WriteElementString("FontSize", CStr(ApplicationFont.Size))
        End If
        writer.WriteElementString("BackColor", ApplicationBackColor.ToArgb.ToString)
        writer.WriteElementString("ForeColor", ApplicationForeColor.ToArgb.ToString)
        writer.WriteElementString("MenuBackColor", MenuBackColor.ToArgb.ToString)
        writer.WriteElementString("MenuForeColor", MenuForeColor.ToArgb.ToString)

        '------------------------------------------------------------------------
        writer.WriteEndElement()
        writer.WriteEndDocument()
        ' Close finishes the file and releases its handle after Flush pushes out any buffered
        ' text.
        writer.Flush()
        writer.Close()
    End Sub

    Public Sub SalvaSetting(ByRef obj As ptObject) Implements ISettings.SalvaSetting
    End Sub

    Public Sub Load(ByVal obj As ptObject) Implements ISettings.Load
    End Sub

    Public Function getCountProperties() As Object Implements ISettings.getCountProperties
        ' A fixed literal, not computed: it equals the eight public properties declared above and
        ' changes only when edited here.
        Return 8
    End Function


End Class
