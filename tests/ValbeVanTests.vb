Imports valbeVan

''' <summary>
''' These tests open the main Principal form through Shown, which first moves the working folder to
''' the output folder, and act on it the way a user would, then read the drawing list, the controls
''' or the files written. Several tests share state on disk: the settings file, the Pdf folder and
''' the graphics folder. Ui.vb turns off parallel test runs, so these tests run one at a time.
''' </summary>
Public Class ValbeVanTests
    <Fact>
    Public Sub PrincipalLoadsWithItsTabsToolbarAndMenu()
        Dim p As Principal = Shown(New Principal)
        Assert.IsType(Of Global.valbeVan.ValbeVan)(p.objValbeVan)
        Assert.Equal(5, All(Of CTab)(p.ToolBarPan).Count)
        Assert.Equal(21, All(Of CDButton)(p.ToolBarPan).Count)
        Assert.Equal({"File", "View", "Options"}, All(Of Label)(p.MenuPan).Select(Function(l) l.Text))
        p.Close()
    End Sub

    <Fact>
    Public Sub AShapeDrawnOnTheCanvasIsInTheDrawing()
        Dim p As Principal = Shown(New Principal)
        ' The line tool is the toolbar button whose TabIndex equals Principal.LINE. The drag that
        ' follows presses at (30,30), moves through the midpoint (75,55) and releases at (120,80).
        Click(All(Of CDButton)(p.ToolBarPan).Single(Function(b) b.TabIndex = Principal.LINE))
        Drag(p.DrawPan, 30, 30, 120, 80)
        Dim line As ptObject = p.objValbeVan.lstDrawObject.Single()
        Assert.Equal(CInt(Tipo_Object.singleLine), line.draw)
        Assert.Equal(New Point(120, 80), line.X2)
        p.Close()
    End Sub

    <Fact>
    Public Sub MenuFileNewClearsTheDrawing()
        Dim p As Principal = Shown(New Principal)
        ' The mode is set directly here, not through a toolbar click.
        p.nMode = Principal.RECTANGLE
        Drag(p.DrawPan, 30, 30, 120, 80)
        Assert.Single(p.objValbeVan.lstDrawObject)
        Click(All(Of Label)(p).Single(Function(l) l.Text.Trim.StartsWith("New")))
        Assert.Empty(p.objValbeVan.lstDrawObject)
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "property-test.xml")
        ' The file is deleted first, so the later check sees only what this click writes.
        IO.File.Delete(path)
        Dim dialog As Timer = Answer(path)
        Click(All(Of Label)(p).Single(Function(l) l.Text.Trim = "Save property"))
        ' Stopping the timer keeps a leftover answer from reaching any later dialog.
        dialog.Stop()
        Assert.False(IO.File.Exists(path))
        p.Close()
    End Sub

    <Fact>
    Public Sub ItsOptionsGridSavesItsSettings()
        Dim p As Principal = Shown(New Principal)
        Dim grid As PPropertyGrid = All(Of PPropertyGrid)(p.PropertiesPan).First(Function(g) g.SelectedObject Is p._appSettings)
        Edit(grid, "MenuBackColor", Color.FromArgb(255, 0, 0, 128))
        ' The toolbar button keeps its colour in a private field, so it is read by reflection.
        Assert.Equal(Color.FromArgb(255, 0, 0, 128), GetType(CDButton).GetField("_backColor", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(All(Of CDButton)(p.ToolBarPan).First()))
        Assert.Equal(Color.FromArgb(255, 0, 0, 128), All(Of Label)(p).Single(Function(l) l.Text.Trim.StartsWith("New")).BackColor)
        p.Close()
        Dim again As New AppSettings
        again.Load()
        ' ToArgb is compared because Color equality also compares the colour's name state, not
        ' only its channels.
        Assert.Equal(Color.FromArgb(255, 0, 0, 128).ToArgb, again.MenuBackColor.ToArgb)
        IO.File.Delete(Principal.xmlAppSetting)
    End Sub

    <Fact>
    Public Sub AGraphicsPictureDraggedWithTheMouseBecomesOneImageWhereDropped()
        Dim notPicture As String = IO.Path.Combine(CurDir(), "graphics", "notes.txt")
        IO.File.WriteAllText(notPicture, "not a picture")
        Dim p As Principal = Shown(New Principal)
        IO.File.Delete(notPicture)
        Click(p.PropertiesPan.Controls.OfType(Of Button).Single(Function(b) b.Text.Trim = "Grafics"))
        Dim pic As PictureBox = All(Of PictureBox)(p.PropertiesPan).First()
        Assert.All(All(Of PictureBox)(p.PropertiesPan), Sub(b) Assert.NotNull(b.Image))
        MouseDrag(pic.PointToScreen(New Point(40, 40)), p.DrawPan.PointToScreen(New Point(300, 200)))
        Dim image As ptObject = p.objValbeVan.lstDrawObject.Single()
        Assert.Equal(CInt(Tipo_Object.Image), image.draw)
        ' The image's X1 is the drop point raised by the image height, so a height of 64 gives
        ' (300,136).
        Assert.Equal(New Point(300, 200 - pic.Image.Height), image.X1)
        p.Close()
    End Sub

    <Fact>
    Public Sub ThePrintTabMakesAPdfOfTheDrawing()
        Dim p As Principal = Shown(New Principal)
        Dim folder As String = IO.Path.Combine(CurDir(), "Pdf")
        ' The folder is removed so that Single finds only the PDF this test makes.
        If IO.Directory.Exists(folder) Then IO.Directory.Delete(folder, True)
        p.nMode = Principal.RECTANGLE
        Drag(p.DrawPan, 30, 30, 120, 80)
        Click(All(Of CTab)(p.ToolBarPan)(1))
        Dim pdf As String = IO.File.ReadAllText(IO.Directory.GetFiles(folder, "*.pdf").Single())
        Assert.Contains("/Width " & p.objValbeVan.getBitmap().Width, pdf)
        Dim browser As WebBrowser = p.stmPdf.acrobat
        Assert.Equal(browser.Parent.Height, browser.Bottom)
        p.Close()
    End Sub
End Class
