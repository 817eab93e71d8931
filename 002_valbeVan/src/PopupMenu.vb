' Shows a ptObject's settings in a property grid on a bordered pop-up panel, then tears the panel
' down and hands back the object read from the grid. GetPopupMenuStyleLines must come before
' DestroyPopupMenu, which reads the grid before its null check. isVisible records which of the two
' ran last.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel.Design

Public Class PopupMenu
    Private clrBack As Color
    Private clrForColor As Color
    Private panMenu As Panel
    Private par As Panel
    Private propertyGrid As PPropertyGrid
    Private objValbeVan As ValbeVan
    Public isVisible As Boolean = False

    Public Sub New(ByVal _designer As ValbeVan, ByVal _clrBack As Color, ByVal _clrForeColor As Color)
        clrBack = _clrBack
        clrForColor = _clrForeColor
        objValbeVan = _designer
    End Sub

    Public Function DestroyPopupMenu() As ptObject
        isVisible = False
        Dim pt As ptObject
        ' The object is read before the grid is released, so the caller still gets the grid's
        ' object after the grid is discarded.
        pt = propertyGrid.getPtObj

        If Not panMenu Is Nothing Then
            propertyGrid = Nothing
            par.Controls.Remove(panMenu)
            ' Disposing the panel also disposes the grid on it.
            panMenu.Dispose()
            panMenu = Nothing
        End If
        Return pt
    End Function

    Public Function GetPopupMenuStyleLines(ByRef pt As ptObject, ByVal p As Panel, ByVal x As Integer, ByVal y As Integer, ByVal objSetting As ISettings) As Panel

        panMenu = New Panel
        panMenu.BorderStyle = BorderStyle.FixedSingle
        panMenu.Width = 200
        panMenu.BackColor = clrBack
        panMenu.ForeColor = clrForColor
        ' The height grows 40 pixels per setting plus 100, so five properties give a 300-pixel
        ' panel.
        panMenu.Height = (objSetting.getCountProperties() * 40) + 100

        propertyGrid = New PPropertyGrid(objValbeVan, panMenu, objSetting, "")
        propertyGrid.setPtObject(pt)
        propertyGrid.Create(p)

        panMenu.Visible = True
        panMenu.Location = New Point(x, y)

        propertyGrid.Width = panMenu.Width
        propertyGrid.Height = panMenu.Height
        propertyGrid.Left = 0
        propertyGrid.Top = 0
        propertyGrid.Select()
        par = p
        isVisible = True
        Return panMenu

    End Function

End Class
