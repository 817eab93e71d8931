' Saves two groups of display preferences to two separate XML files, using the AppSettings and
' DesignSettings objects and file paths given to the constructor. Each save method opens an
' indented writer on its path and writes one Settings root with a child element per value, then
' closes the file. The methods share only the constructor fields and can run in either order.
' Colors are stored as ARGB integers, and font details are written only when a font is set.
Imports System
Imports System.Drawing
Imports System.Xml

Public Class Settings
    Private _appSettings As AppSettings
    Private _xmlAppSetting As String
    Private _designSettings As DesignSettings
    Private _xmlDesignSetting As String

    ''' <summary>
    ''' Only keeps the four values; no file is touched until a save method runs, so the objects'
    ''' current values at that moment are what get written.
    ''' </summary>
    Public Sub New(ByVal appSettings As AppSettings, ByVal xmlAppSetting As String, ByVal designSettings As DesignSettings, ByVal xmlDesignSetting As String)
        _appSettings = appSettings
        _xmlAppSetting = xmlAppSetting
        _designSettings = designSettings
        _xmlDesignSetting = xmlDesignSetting
    End Sub

    Public Sub SalvaAppSetting()
        Dim settings As New XmlWriterSettings()
        settings.Indent = True
        settings.NewLineOnAttributes = True
        ' Creating the writer from a path replaces any existing file at that path.
        Dim writer As XmlWriter = XmlWriter.Create(_xmlAppSetting, settings)

        writer.WriteStartDocument()
        writer.WriteStartElement("Settings")

        writer.WriteElementString("Title", _appSettings.Title)
        writer.WriteElementString("Show", CStr(_appSettings.Show))
        writer.WriteElementString("Size", _appSettings.WindowSize.ToString)
        ' FontName and FontSize are left out together when no font is set, so anything reading the
        ' file must treat both as optional.
        If _appSettings.ApplicationFont IsNot Nothing Then
            writer.WriteElementString("FontName", _appSettings.ApplicationFont.Name)
            ' CStr follows the current culture, so a size of 8.25 is written as "8,25" under a
            ' comma-decimal culture.
            writer.WriteElementString("FontSize", CStr(_appSettings.ApplicationFont.Size))
        End If
        ' ToArgb packs alpha, red, green and blue into one signed integer, so opaque colors come
        ' out negative, e.g. opaque white is -1.
        writer.WriteElementString("BackColor", _appSettings.ApplicationBackColor.ToArgb.ToString)
        writer.WriteElementString("ForeColor", _appSettings.ApplicationForeColor.ToArgb.ToString)
        writer.WriteElementString("MenuBackColor", _appSettings.MenuBackColor.ToArgb.ToString)
        writer.WriteElementString("MenuForeColor", _appSettings.MenuForeColor.ToArgb.ToString)

        writer.WriteEndElement()
        writer.WriteEndDocument()

        writer.Flush()
        writer.Close()
    End Sub

    Public Sub SalvaDesignSetting()
        Dim settings As New XmlWriterSettings()
        settings.Indent = True
        settings.NewLineOnAttributes = True
        Dim writer As XmlWriter = XmlWriter.Create(_xmlDesignSetting, settings)

        writer.WriteStartDocument()
        writer.WriteStartElement("Settings")

        ' Uses the same layout as the application file, minus Title, Show and the menu colors,
        ' plus DirectionText.
        writer.WriteElementString("Size", _designSettings.WindowSize.ToString)

        If _designSettings.DesignFont IsNot Nothing Then
            writer.WriteElementString("FontName", _designSettings.DesignFont.Name)
            writer.WriteElementString("FontSize", CStr(_designSettings.DesignFont.Size))
        End If
        writer.WriteElementString("BackColor", _designSettings.DesignBackColor.ToArgb.ToString)
        writer.WriteElementString("ForeColor", _designSettings.DesignForeColor.ToArgb.ToString)
        writer.WriteElementString("DirectionText", _designSettings.DesignDirectionText)

        writer.WriteEndElement()
        writer.WriteEndDocument()

        writer.Flush()
        writer.Close()
    End Sub

End Class
