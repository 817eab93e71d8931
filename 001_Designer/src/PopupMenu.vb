' Shows a bordered panel holding a PPropertyGrid at a given point on a parent panel, so that a
' ptObject's settings can be edited in place. GetPopupMenuStyleLines builds and shows the panel
' and remembers the parent. DestroyPopupMenu reads the edited object back from the grid and then
' removes and disposes the panel. Destroy must follow a Get, because it reads the grid first.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Data
Imports System.Windows.Forms

Public Class PopupMenu
    Private clrBack As Color
    Private clrForColor As Color
    Private panMenu, par As Panel
    Private propertyGrid As PPropertyGrid
    Private objDesigner As Designer
    Public isVisible As Boolean = False


    Public Sub New(_designer As Designer, _clrBack As Color, _clrForeColor As Color)
        clrBack = _clrBack
        clrForColor = _clrForeColor
        objDesigner = _designer

    End Sub

    ''' <summary>
    ''' Takes the object from the grid before tearing it down; with no earlier
    ''' GetPopupMenuStyleLines call, propertyGrid is Nothing and this line fails.
    ''' </summary>
    Public Function DestroyPopupMenu() As ptObject
        isVisible = False
        Dim obj As ptObject = propertyGrid.getPtObj()
        If Not (panMenu Is Nothing) Then
            'Distruzione
            propertyGrid = Nothing
            par.Controls.Remove(panMenu)
            ' Disposing the panel also disposes the grid on it.
            panMenu.Dispose()
            panMenu = Nothing
        End If
        Return obj
    End Function

    Public Function GetPopupMenuStyleLines(ByRef pt As ptObject, p As Panel, x As Integer, y As Integer, objSetting As ISettings) As Panel
        panMenu = New Panel


        panMenu.BorderStyle = BorderStyle.FixedSingle
        panMenu.Width = 200
        panMenu.BackColor = clrBack
        panMenu.ForeColor = clrForColor


        ' Height grows 40 pixels per counted property plus 100: with ObjSetting's 7 the panel is
        ' 380 pixels tall.
        panMenu.Height = CInt((objSetting.getCountProperties() * 40) + 100)

        propertyGrid = New PPropertyGrid(objDesigner, panMenu, objSetting, "")

        propertyGrid.setPtObject(pt)
        propertyGrid.Create(p)

        panMenu.Visible = True
        panMenu.Location = New Point(x, y)

        propertyGrid.Width = panMenu.Width
        propertyGrid.Height = panMenu.Height
        propertyGrid.Left = 0
        propertyGrid.Top = 0

        propertyGrid.Select()
        ' Keeps the parent so that DestroyPopupMenu can remove the panel from it.
        par = p
        isVisible = True

        Return panMenu
    End Function

End Class
