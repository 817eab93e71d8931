Imports System.Reflection
Imports Designer

Public Class DesignerStartTests
    <Fact>
    Public Sub StartsOnTheLicenceScreenWithItsActivationPanel()
        Home()
        ' With the activation file deleted, the main form built next must be frmActivate;
        ' otherwise the cast below throws.
        IO.File.Delete(IO.Path.Combine(CurDir(), "Security", "Activation.sec"))
        Dim app As New Global.Designer.My.MyApplication
        ' OnCreateMainForm is protected, so it is invoked by reflection; this builds the main form
        ' without starting the application's message loop.
        GetType(Global.Designer.My.MyApplication).GetMethod("OnCreateMainForm", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(app, Nothing)
        ' MainForm is a protected property of WindowsFormsApplicationBase and is read the same
        ' way.
        Dim main As Form = CType(GetType(Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase).GetProperty("MainForm", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(app), Form)
        Dim licence As frmActivate = Shown(CType(main, frmActivate))
        Dim texts As List(Of String) = All(Of Button)(licence.pan).Select(Function(b) b.Text).ToList()
        Assert.Equal({"Ok", "Annulla", "Get codice"}, texts)
        Assert.Equal(2, All(Of TextBox)(licence.pan).Count)
        licence.Close()
    End Sub

    <Fact>
    Public Sub PrincipalLoadsWithItsTabsToolbarAndMenu()
        ' Properties.Controls.OfType counts only direct children, so the six buttons sit directly
        ' on that panel.
        Dim p As Principal = Shown(New Principal)
        Dim tabs As List(Of CTab) = All(Of CTab)(p.PanelToolBar)
        Assert.Equal(5, tabs.Count)
        Assert.Equal(21, All(Of CDButton)(p.PanelToolBar).Count)
        Assert.Equal({"File", "View", "Opzioni"}, All(Of Label)(p.PanelMenu).Select(Function(l) l.Text))
        Assert.Equal(6, p.Properties.Controls.OfType(Of Button).Count)
        p.Close()
    End Sub

    <Fact>
    Public Sub ADrawingSettingSavedInItsGridIsReadOnTheNextLoad()
        Dim p As Principal = Shown(New Principal)
        ' Picks the grid bound to the drawing settings object; one edit must both recolour the
        ' canvas and be stored for the next load.
        Dim grid As PPropertyGrid = All(Of PPropertyGrid)(p.Properties).First(Function(g) g.SelectedObject Is p._designSettings)
        Edit(grid, "DesignBackColor", Color.FromArgb(255, 10, 20, 30))
        Assert.Equal(Color.FromArgb(255, 10, 20, 30).ToArgb, p.Design.BackColor.ToArgb)
        p.Close()
        Dim again As New DesignSettings
        ' A new DesignSettings loads from storage, so the colour can only come from what the
        ' closed Principal kept.
        again.Load()
        Assert.Equal(Color.FromArgb(255, 10, 20, 30).ToArgb, again.DesignBackColor.ToArgb)
        ' The settings file is removed so the colour does not carry over into other tests.
        IO.File.Delete(Principal.xmlDesignSetting)
    End Sub

    <Fact>
    Public Sub TheMenuColourAndFontSetInTheirGridReachTheToolbarAndTheMenu()
        Dim p As Principal = Shown(New Principal)
        Dim grid As PPropertyGrid = All(Of PPropertyGrid)(p.Properties).First(Function(g) g.SelectedObject Is p._appSettings)
        Edit(grid, "MenuBackColor", Color.FromArgb(255, 10, 20, 30))
        Edit(grid, "ApplicationFont", New Font(FontFamily.GenericSansSerif, 11))
        Dim button As CDButton = All(Of CDButton)(p.PanelToolBar).First()
        ' The button keeps its colour in the private _backColor field, read here by reflection.
        Assert.Equal(Color.FromArgb(255, 10, 20, 30), GetType(CDButton).GetField("_backColor", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(button))
        ' Top and the font size, truncated by CInt, are packed into one Point so a single
        ' assertion checks both: Top must equal Principal.FILL and the size must be 11.
        Assert.Equal(New Point(Principal.FILL, 11), New Point(button.Top, CInt(button.Font.Size)))
        ' The menu label starting with "Apri" is searched for anywhere in the form and must take
        ' the new menu colour.
        Assert.Equal(Color.FromArgb(255, 10, 20, 30), All(Of Label)(p).Single(Function(l) l.Text.Trim.StartsWith("Apri")).BackColor)
        p.Close()
        IO.File.Delete(Principal.xmlAppSetting)
    End Sub

    <Fact>
    Public Sub APropertyChangedInTheObjectPopupChangesTheObjectOnTheCanvas()
        Dim p As Principal = Shown(New Principal)
        p.nMode = Principal.RECTANGLE
        ' Draws a rectangle from (40, 40) to (140, 100), then clicks inside it to select it.
        Drag(p.Design, 40, 40, 140, 100)
        p.nMode = Principal.SELECTION
        Mouse(p.Design, "OnMouseDown", 90, 70)
        Mouse(p.Design, "OnMouseUp", 90, 70)
        ' Moving to (135, 38), just above the rectangle's right end, is what must open the
        ' property grid on the canvas, and Single expects exactly one.
        Mouse(p.Design, "OnMouseMove", 135, 38)
        Dim grid As PPropertyGrid = All(Of PPropertyGrid)(p.Design).Single()
        Edit(grid, "ForeColor", Color.Red)
        Assert.Equal(Color.Red, p.objDesigner.lstDrawObject.Single().ForeColor)
        ' (40, 88) lies on the rectangle's left edge, so the redrawn outline must be red.
        Assert.Equal(Color.Red.ToArgb, p.objDesigner.getBitmap().GetPixel(40, 88).ToArgb)
        p.Close()
    End Sub
End Class
