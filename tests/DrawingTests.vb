Imports Designer

''' <summary>
''' The drawing window's jobs, as a user does them in Principal.
''' </summary>
Public Class DrawingTests
    Private p As Principal = Shown(New Principal)

    ''' <summary>
    ''' Finds the toolbar button whose TabIndex equals the tool constant, so every constant used
    ''' must match the TabIndex of exactly one button.
    ''' </summary>
    Private Sub Tool(ByVal t As Integer)
        Click(All(Of CDButton)(p.PanelToolBar).Single(Function(b) b.TabIndex = t))
    End Sub

    Private Function Drawing() As List(Of ptObject)
        Return p.objDesigner.lstDrawObject
    End Function

    ''' <summary>
    ''' A click with no movement between the down and up events.
    ''' </summary>
    Private Sub ClickAt(ByVal x As Integer, ByVal y As Integer)
        Mouse(p.Design, "OnMouseDown", x, y)
        Mouse(p.Design, "OnMouseUp", x, y)
    End Sub

    <Fact>
    Public Sub EachToolDrawsItsShapeWhereDragged()
        ' Each tool is dragged from (10 + t·20, 20) to (60 + t·20, 90); for RECTANGLE, which the
        ' assert below puts at 5, that is (110, 20) to (160, 90).
        For Each t As Integer In {Principal.LINE, Principal.LINEARROW, Principal.LINEARROWSE, Principal.RECTANGLE, Principal.CUBO, Principal.ELLIPSE, Principal.BULLONE}
            Tool(t)
            Drag(p.Design, 10 + t * 20, 20, 60 + t * 20, 90)
        Next
        Tool(Principal.PEN)
        ' One short pen drag must leave two Pen objects, the eighth and ninth in the list.
        Drag(p.Design, 300, 200, 310, 210)
        Tool(Principal.CURVE)
        ClickAt(30, 200) : ClickAt(90, 180)
        ' After two curve points, (40, 150) must still show the background colour.
        Assert.Equal(p._designSettings.DesignBackColor.ToArgb, p.objDesigner.getBitmap().GetPixel(40, 150).ToArgb)
        ClickAt(60, 260)
        ' The right-click ends the curve without adding a point, since lstPtCurve must hold
        ' exactly the three clicked points.
        Mouse(p.Design, "OnMouseDown", 60, 260, MouseButtons.Right)
        Tool(Principal.LABEL)
        ClickAt(400, 40)
        p.objDesigner.editText.Text = "Ciao"
        ' Enter commits the typed text as a label placed where the tool was clicked.
        Raise(p.objDesigner.editText, "OnKeyDown", New KeyEventArgs(Keys.Enter))

        ' The seven tools above must be the draw values 1, 2, 3, 5, 6, 7 and 9, in the order they
        ' were used.
        Assert.Equal({1, 2, 3, 5, 6, 7, 9}, Drawing().Take(7).Select(Function(o) o.draw))
        ' X2 must be the release point of each drag, e.g. (160, 90) for draw value 5.
        Assert.All(Drawing().Take(7), Sub(o) Assert.Equal(New Point(o.draw * 20 + 60, 90), o.X2))
        Assert.True(Drawing().Skip(7).Take(2).All(Function(o) o.draw = Tipo_Object.Pen))
        Dim curve As ptObject = Drawing().Single(Function(o) o.draw = Tipo_Object.Curve)
        Assert.Equal({New PointF(30, 200), New PointF(90, 180), New PointF(60, 260)}, curve.lstPtCurve.Cast(Of PointF))
        Dim label As ptObject = Drawing().Last()
        Assert.Equal("Ciao", label.text)
        Assert.Equal(New Point(400, 40), label.X1)
        ' (135, 55) must show something other than the background once all shapes are drawn.
        Assert.NotEqual(p._designSettings.DesignBackColor.ToArgb, p.objDesigner.getBitmap().GetPixel(135, 55).ToArgb)
    End Sub

    <Fact>
    Public Sub SelectMoveResizeRotateAndDeselect()
        ' The first object drawn is named obj1.
        Tool(Principal.RECTANGLE) : Drag(p.Design, 40, 40, 140, 100)
        Tool(Principal.SELECTION)
        ClickAt(90, 70)
        Assert.Equal("obj1", p.objDesigner.lstSelDrawObject.Single().name)
        Drag(p.Design, 90, 70, 110, 90)
        ' After the drag from (90, 70) to (110, 90), X1 must be (50, 50), 10 pixels each way and
        ' not the 20 of the drag.
        Assert.Equal(New Point(50, 50), Drawing().Single().X1)
        ' The moved rectangle now spans x 50 to 150, so (155, 83) lies 5 pixels right of its right
        ' edge at about mid-height and must arm the right-side resize.
        Mouse(p.Design, "OnMouseMove", 155, 83)
        Assert.True(p.nResizeRight)
        Drag(p.Design, 155, 83, 200, 83)
        ' Dragging the right handle to x = 200 moves only X2.X; X2.Y stays at 110.
        Assert.Equal(New Point(200, 110), Drawing().Single().X2)
        ClickAt(55, 55)
        ' A click at (55, 55), just inside the top-left corner of the selected shape, must leave
        ' rotation at 5.
        Assert.Equal(5.0F, Drawing().Single().rotation)
        Key(p.Design, Keys.Escape)
        Assert.Empty(p.objDesigner.lstSelDrawObject)
    End Sub

    <Fact>
    Public Sub CopyPasteDeleteAndCtrlZRestores()
        ' Draws an ellipse from (200, 60) to (300, 160) and selects it with a click at its centre.
        Tool(Principal.ELLIPSE) : Drag(p.Design, 200, 60, 300, 160)
        Tool(Principal.SELECTION) : ClickAt(250, 110)
        Tool(Principal.COPY)
        Tool(Principal.PASTE)
        ' The pasted copy must start at (150, 60), 50 pixels left of the original.
        Assert.Equal(New Point(150, 60), Drawing().Last().X1)
        ' Delete removes the selected object, leaving a single object.
        Tool(Principal.DELETE)
        Assert.Single(Drawing())
        Tool(Principal.RECTANGLE) : Drag(p.Design, 40, 40, 140, 100)
        ' Ctrl and then Z, as two separate key presses, must bring the deleted object back, giving
        ' three objects with three different names.
        Key(p.Design, Keys.ControlKey) : Key(p.Design, Keys.Z)
        Assert.Equal(3, Drawing().Select(Function(o) o.name).Distinct().Count())
    End Sub

    <Fact>
    Public Sub FillPaintsTheClickedShapeWithTheDesignFillColours()
        ' Both fill colours are red, so the inside pixel is red however the two colours are
        ' combined.
        p._designSettings.DesignFillColor = Color.Red
        p._designSettings.DesignFillColor2 = Color.Red
        Tool(Principal.RECTANGLE) : Drag(p.Design, 40, 40, 140, 100)
        Tool(Principal.FILL) : ClickAt(90, 70)
        Assert.Equal(Color.Red, Drawing().Single().FillColor)
        Assert.Equal(Color.Red.ToArgb, p.objDesigner.getBitmap().GetPixel(90, 70).ToArgb)
    End Sub

    <Fact>
    Public Sub GridZoomAndTurnChangeTheViewAndSpaceResetsIt()
        Tool(Principal.BULLONE) : Drag(p.Design, 300, 200, 360, 240)
        Tool(Principal.RECTANGLE) : Drag(p.Design, 40, 40, 140, 100)
        ' (139, 70) is one pixel inside the rectangle's right edge at mid-height; its colour
        ' before any zoom is the reference.
        Dim before As Integer = p.objDesigner.getBitmap().GetPixel(139, 70).ToArgb
        Tool(Principal.ZOOM_P)
        ' ZOOM_P is pressed eleven times in all.
        For i As Integer = 1 To 10 : Tool(Principal.ZOOM_P) : Next
        Assert.NotEqual(before, p.objDesigner.getBitmap().GetPixel(139, 70).ToArgb)
        ' Space must restore exactly the view from before the zoom.
        Key(p.Design, Keys.Space)
        Assert.Equal(before, p.objDesigner.getBitmap().GetPixel(139, 70).ToArgb)
        ' The E key must change the view again, and Space resets it before the grid is turned on.
        Key(p.Design, Keys.E)
        Assert.NotEqual(before, p.objDesigner.getBitmap().GetPixel(139, 70).ToArgb)
        Key(p.Design, Keys.Space)
        Tool(Principal.GRID)
        Assert.True(p.bGrid)
        ' With the grid on, (200, 200) must be painted gray.
        Assert.Equal(Color.Gray.ToArgb, p.objDesigner.getBitmap().GetPixel(200, 200).ToArgb)
    End Sub

    <Fact>
    Public Sub ClearAndFileNuovoEmptyTheDrawing()
        Tool(Principal.RECTANGLE) : Drag(p.Design, 40, 40, 140, 100)
        Tool(Principal.CLEAR)
        Assert.Empty(Drawing())
        Tool(Principal.RECTANGLE) : Drag(p.Design, 40, 40, 140, 100)
        ' The File menu's "Nuovo" label must empty the drawing just as CLEAR does.
        Click(All(Of Label)(p).Single(Function(l) l.Text.Trim.StartsWith("Nuovo")))
        Assert.Empty(Drawing())
    End Sub

    <Fact>
    Public Sub ALibraryPictureDraggedWithTheMouseBecomesOneImageWhereDropped()
        ' The "Grafici" button fills the properties panel with picture boxes, and the first of
        ' them must already hold an image.
        Click(p.Properties.Controls.OfType(Of Button).Single(Function(b) b.Text.Trim = "Grafici"))
        Dim pic As PictureBox = All(Of PictureBox)(p.Properties).First()
        Assert.NotNull(pic.Image)
        MouseDrag(pic.PointToScreen(New Point(40, 40)), p.Design.PointToScreen(New Point(300, 200)))
        Dim image As ptObject = Drawing().Single()
        Assert.Equal(CInt(Tipo_Object.Image), image.draw)
        ' The drop point becomes the picture's bottom-left corner: for an image h pixels high, X1
        ' is (300, 200 − h).
        Assert.Equal(New Point(300, 200 - pic.Image.Height), image.X1)
    End Sub

    <Fact>
    Public Sub TheImageToolPlacesTheChosenPicture()
        Dim notPicture As String = IO.Path.Combine(IO.Path.GetTempPath(), "notes.txt")
        IO.File.WriteAllText(notPicture, "not a picture")
        ' The first file offered is a text file, so the image tool must add nothing.
        Answer(notPicture)
        Tool(Principal.IIMAGE)
        Assert.Empty(Drawing())
        Answer(IO.Path.Combine(CurDir(), "Buttons", "icons", "icona1.png"))
        Tool(Principal.IIMAGE)
        Dim image As ptObject = Drawing().Single()
        Assert.Equal(CInt(Tipo_Object.Image), image.draw)
        ' The chosen png must be placed with X2 at (48, 48).
        Assert.Equal(New Point(48, 48), image.X2)
    End Sub

    <Fact>
    Public Sub ADrawingSavedOpensAgainWithTheSameObjectsAndItsPicturesBesideIt()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "drawing-test")
        ' The folder is emptied first so the bitmap file checked later can only come from this
        ' save.
        If IO.Directory.Exists(folder) Then IO.Directory.Delete(folder, True)
        IO.Directory.CreateDirectory(folder)
        Tool(Principal.CUBO) : Drag(p.Design, 40, 80, 140, 140)
        ' A 20 × 10 picture painted blue is dropped on the form.
        Dim picture As New Bitmap(20, 10)
        Graphics.FromImage(picture).Clear(Color.Blue)
        Dim drop As Point = p.Design.PointToScreen(New Point(300, 200))
        Mouse(All(Of PictureBox)(p.Properties).First(), "OnMouseDown", 5, 5)
        ' DragEventArgs carries screen coordinates, so the drop point is the canvas point (300,
        ' 200) converted to screen.
        Raise(p, "OnDragDrop", New DragEventArgs(New DataObject(DataFormats.Bitmap, picture), 0, drop.X, drop.Y, DragDropEffects.Copy, DragDropEffects.Copy))
        Tool(Principal.LABEL) : ClickAt(400, 40)
        p.objDesigner.editText.Text = "Ciao"
        Raise(p.objDesigner.editText, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        Tool(Principal.CURVE) : ClickAt(30, 200) : ClickAt(90, 180) : ClickAt(60, 260)
        Mouse(p.Design, "OnMouseDown", 60, 260, MouseButtons.Right)
        ' Each object becomes one string built from its name, type, corners, text, font, curve
        ' points and fore colour; the lists are sorted so the order in which objects reload does
        ' not matter.
        Dim record As Func(Of ptObject, String) = Function(o) o.name & o.draw & o.X1.ToString & o.X2.ToString & o.text & If(o.font Is Nothing, "", o.font.ToString) & If(o.lstPtCurve Is Nothing, "", String.Join(";", o.lstPtCurve.Cast(Of PointF))) & o.ForeColor.ToArgb
        Dim saved As List(Of String) = Drawing().Select(record).OrderBy(Function(s) s).ToList()
        Answer(IO.Path.Combine(folder, "drawing.xml"))
        p.objDesigner.SalvaProgetto()
        ' Saving must write the dropped picture beside the xml file as objBitmap1.bmp.
        Assert.True(IO.File.Exists(IO.Path.Combine(folder, "objBitmap1.bmp")))
        Tool(Principal.CLEAR)
        Answer(IO.Path.Combine(folder, "drawing.xml"))
        ' The drawing is cleared before the load, so every object found afterwards came from the
        ' saved file.
        p.objDesigner.LoadProject()
        Assert.Equal(saved, Drawing().Select(record).OrderBy(Function(s) s))
        Dim reopened As ptObject = Drawing().Single(Function(o) o.bitmap IsNot Nothing)
        ' The reloaded picture must keep its 20 × 10 size.
        Assert.Equal(New Size(20, 10), reopened.bitmap.Size)
        ' Painted again: the cube's back edge and the inside of the picture.
        Dim canvas As Bitmap = p.objDesigner.getBitmap()
        Assert.NotEqual(p._designSettings.DesignBackColor.ToArgb, canvas.GetPixel(110, 30).ToArgb)
        Assert.NotEqual(p._designSettings.DesignBackColor.ToArgb, canvas.GetPixel(reopened.X1.X + 10, reopened.X1.Y + 5).ToArgb)
        ' A click 5 pixels right of and below the label's X1 must select it again, so the reloaded
        ' label can still be hit.
        Tool(Principal.SELECTION) : ClickAt(405, 45)
        Assert.Equal("Ciao", p.objDesigner.lstSelDrawObject.Single().text)
    End Sub

    <Fact>
    Public Sub TheRubberBandSelectsTheShapesWhollyInsideIt()
        Tool(Principal.RECTANGLE) : Drag(p.Design, 40, 40, 100, 80)
        Tool(Principal.ELLIPSE) : Drag(p.Design, 120, 40, 180, 80)
        Tool(Principal.RECTANGLE) : Drag(p.Design, 300, 40, 360, 80)
        Tool(Principal.SELECTION)
        ' The band from (20, 20) to (200, 100) wholly encloses the first two shapes, which span x
        ' 40 to 180, while the third at x 300 to 360 lies outside it.
        Drag(p.Design, 20, 20, 200, 100)
        Assert.Equal({"obj1", "obj2"}, p.objDesigner.lstSelDrawObject.Select(Function(o) o.name).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub AClickSelectsOnlyTheShapeUnderIt()
        ' The drag runs from bottom-right to top-left, yet the shape must still be hit by a click
        ' at (60, 60) inside it.
        Tool(Principal.RECTANGLE) : Drag(p.Design, 140, 100, 40, 40)
        Tool(Principal.SELECTION)
        ' (200, 200) is outside the shape, so nothing may be selected.
        ClickAt(200, 200)
        Assert.Empty(p.objDesigner.lstSelDrawObject)
        ClickAt(60, 60)
        Assert.Single(p.objDesigner.lstSelDrawObject)
    End Sub

    <Fact>
    Public Sub EachSideHandleResizesItsOwnSide()
        Tool(Principal.RECTANGLE) : Drag(p.Design, 100, 100, 200, 160)
        Tool(Principal.SELECTION) : ClickAt(150, 130)
        ' The rectangle spans (100, 100) to (200, 160); (155, 98) is 2 pixels above its top edge.
        Mouse(p.Design, "OnMouseMove", 155, 98)
        Assert.True(p.nResizeUp)
        ' (155, 158) is 2 pixels inside the bottom edge and must arm only the bottom resize.
        Mouse(p.Design, "OnMouseMove", 155, 158)
        Assert.True(p.nResizeDown And Not p.nResizeUp)
        Mouse(p.Design, "OnMouseMove", 98, 135)
        Assert.True(p.nResizeLeft)
        ' Dragging the left handle to x = 80 moves X1.X only, so X1 becomes (80, 100).
        Drag(p.Design, 98, 135, 80, 135)
        Assert.Equal(New Point(80, 100), Drawing().Single().X1)
    End Sub

    <Fact>
    Public Sub ThePopupSliderChangesTheObjectAndTheChangeStaysWhenItCloses()
        Tool(Principal.CUBO) : Drag(p.Design, 40, 80, 140, 140)
        Tool(Principal.SELECTION) : ClickAt(90, 110)
        ' Hovering at (135, 78), just above the cube's right end, opens the object popup.
        Mouse(p.Design, "OnMouseMove", 135, 78)
        ' The depth slider is the popup panel whose Top is 352.
        Dim depth As Panel = All(Of Panel)(p.Design).Single(Function(c) c.Top = 352)
        Mouse(depth, "OnMouseDown", 26, 14)
        Mouse(depth, "OnMouseMove", 26, 14)
        Mouse(depth, "OnMouseUp", 26, 14)
        ' A click at (400, 300), away from the cube, must close the popup.
        ClickAt(400, 300)
        Assert.Empty(All(Of PPropertyGrid)(p.Design))
        Assert.Equal(14, Drawing().Single().dCube)
        ' The depth of 14 set through the slider must hold in both the drawing list and the
        ' selection list.
        Assert.Equal(14, p.objDesigner.lstSelDrawObject.Single().dCube)
    End Sub


    <Fact>
    Public Sub TheColorsEditorReturnsTheColourOfItsSlidersOnConfermaOnly()
        Dim colors As frmColors = Shown(New frmColors)
        ' The green slider is the second panel on the form other than the preview panel.
        Dim green As Panel = colors.Controls.OfType(Of Panel).Where(Function(c) c IsNot colors.panBackColor).ElementAt(1)
        Mouse(green, "OnMouseDown", 6 + 207, 25)
        Mouse(green, "OnMouseUp", 6 + 207, 25)
        Assert.Equal(Color.FromArgb(0, 255, 0).ToArgb, colors.panBackColor.BackColor.ToArgb)
        Click(colors.btnCancel)
        ' Cancel must leave _color at "0;0;0" even though the preview already shows green.
        Assert.Equal("0;0;0", colors._color)
        Click(colors.btnOK)
        ' OK stores the slider colour as R;G;B, here "0;255;0".
        Assert.Equal("0;255;0", colors._color)
    End Sub

    <Fact>
    Public Sub ThePopupsDialogEditorsKeepTheValueWhenTheDialogIsClosed()
        Tool(Principal.RECTANGLE) : Drag(p.Design, 40, 40, 140, 100)
        Tool(Principal.SELECTION) : ClickAt(90, 70)
        Mouse(p.Design, "OnMouseMove", 135, 38)
        Dim grid As PPropertyGrid = All(Of PPropertyGrid)(p.Design).Single()
        Dim item As Object = grid.SelectedGridItem
        For Each editor As Drawing.Design.UITypeEditor In {New BrushPanel, New ColorsPanel, New clsFileDialog}
            ' Each editor gets its own timer; every 300 ms it closes the first modal form it finds
            ' and then stops, so the EditValue call below can return.
            Dim t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.Modal Then t.Stop() : f.Close() : Exit For
                                   Next
                               End Sub
            t.Start()
            ' A dialog closed without a choice must hand back the value passed in.
            Assert.Equal("before", editor.EditValue(CType(item, ComponentModel.ITypeDescriptorContext), CType(item, IServiceProvider), "before"))
        Next
    End Sub

    <Fact>
    Public Sub ABrushChosenInThePopupFillsTheObjectWithItsTexture()
        Tool(Principal.RECTANGLE) : Drag(p.Design, 40, 40, 140, 100)
        Tool(Principal.SELECTION) : ClickAt(90, 70)
        Mouse(p.Design, "OnMouseMove", 135, 38)
        Dim brushes As frmBrushes = Shown(New frmBrushes)
        ' Clicking the first texture sets _bitmap, which is then written into the object's
        ' BrushBitmap property.
        Click(All(Of PictureBox)(brushes).First())
        Edit(All(Of PPropertyGrid)(p.Design).Single(), "BrushBitmap", brushes._bitmap)
        Assert.Equal(brushes._bitmap, Drawing().Single().brushBitmap)
        ' (70, 90) is inside the rectangle and must take the colour of the texture's pixel (0, 0).
        Assert.Equal(New Bitmap(brushes._bitmap).GetPixel(0, 0).ToArgb, p.objDesigner.getBitmap().GetPixel(70, 90).ToArgb)
    End Sub
End Class
