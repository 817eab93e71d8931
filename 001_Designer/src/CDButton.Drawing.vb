' Draws an icon button into an off-screen bitmap and copies it onto the panel, choosing the icon
' by TabIndex. setProperties has to run before any paint, hover or color update, since it creates
' the bitmap, the Graphics g that draws into it, and the two pens. draw clears g, renders either a
' vector shape or a pixel list through drawMenuIcon, then copies the bitmap to the screen. The pen
' pair passed in, swapped on hover, and the shared bSelected flag set by SetSelected decide the
' colors. Hover also adds a Label tooltip to the parent or grandparent, which OnMouseLeave removes
' and disposes.
Partial Public Class CDButton
    Inherits Panel

    ''' <summary>
    ''' The bitmap is sized to w × h once, here. Later changes to Width or Height do not resize it,
    ''' so the drawn image keeps this size.
    ''' </summary>
    Public Sub setProperties(ByVal caption As String, ByVal bkColor As Color, ByVal frColor As Color, ByVal w As Integer, ByVal h As Integer)

        _backColor = bkColor
        _foreColor = frColor
        _penHover = New Pen(_foreColor)

        Me.Width = w
        Me.Height = h

        sText = caption
        _pen = New Pen(_backColor)
        _penHover = New Pen(_foreColor)
        bitmap = New Bitmap(Me.Width, Me.Height)
        g = Graphics.FromImage(bitmap)

        Me.Cursor = Cursors.Hand

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' OnPaint, OnMouseLeave, SetSelected and updateIconsColor pass (_penHover, _pen), while
        ' OnMouseHover passes them the other way round, which swaps the colors the background and
        ' shapes get.
        draw(_penHover, _pen)
    End Sub


    Private Sub drawMenuIcon(ByVal icon As Integer, ByVal _pH As Pen, ByVal _p As Pen)
        Dim tok() As String
        Select Case icon
            Case ICON_SECHIO
                tok = PaintSechio.Split(CChar(";"))
            Case ICON_TEXT
                tok = PaintText.Split(CChar(";"))
            Case ICON_DELETE
                tok = PaintDelete.Split(CChar(";"))
            Case ICON_EXIT
                tok = PaintExit.Split(CChar(";"))
            Case ICON_IIMAGE
                tok = PaintImage.Split(CChar(";"))
            Case ICON_CLEAR
                tok = PaintClear.Split(CChar(";"))
            Case ICON_GRID
                tok = PaintGrid.Split(CChar(";"))
            Case ICON_PASTE
                tok = PaintPaste.Split(CChar(";"))
            Case ICON_COPY
                tok = PaintCopy.Split(CChar(";"))
            Case ICON_SELECTION
                tok = PaintSelection.Split(CChar(";"))
            Case ICON_ZOOM_M
                tok = PaintZoomM.Split(CChar(";"))
            Case ICON_ZOOM_P
                tok = PaintZoomP.Split(CChar(";"))
            Case ICON_CURVE
                tok = PaintCurve.Split(CChar(";"))
            Case ICON_OK
                tok = PaintOK.Split(CChar(";"))
            Case ICON_CANCEL
                tok = PaintCancel.Split(CChar(";"))
            Case ICON_ARROW
                tok = PaintArrow.Split(CChar(";"))
            Case ICON_ARROWSE
                tok = PaintArrowSE.Split(CChar(";"))
            Case ICON_PEN
                tok = PaintPen.Split(CChar(";"))
            Case ICON_CUBE
                tok = PaintCube.Split(CChar(";"))
        End Select

        Dim t(5) As String
        Dim t1 As Integer

        If icon = ICON_RUOTA_LEFT Or icon = ICON_RUOTA_RIGHT Or icon = ICON_ZOOM_M Or icon = ICON_ZOOM_P Or icon = ICON_OK Or icon = ICON_CANCEL Then
            ' Pixels in this branch keep their own listed colors. The loop stops one short of the
            ' last token, so the last token is never drawn, and a list ending in ';' loses only
            ' the empty piece after it.
            For t1 = 0 To tok.Length - 2
                t = tok(t1).Split(",")
                ' Each token has the form x,y,r,g,b. The coordinates must fall inside the bitmap,
                ' or SetPixel raises an error.
                bitmap.SetPixel(CInt(t(0)), CInt(t(1)), Color.FromArgb(CInt(t(2)), CInt(t(3)), CInt(t(4))))
            Next
            Return
        Else
            For t1 = 0 To tok.Length - 2
                t = tok(t1).Split(",")
                ' The parameters arrive in the order (_pH, _p), which is draw's (_p, _pH) order,
                ' so near-black pixels, with all three channels under 40, get the same color draw
                ' cleared the background with. From OnPaint that is the back color when unselected
                ' and the fore color when selected. Any other pixel keeps its listed color.
                If CInt(t(2)) < 40 And CInt(t(3)) < 40 And CInt(t(4)) < 40 Then
                    bitmap.SetPixel(CInt(t(0)), CInt(t(1)), IIf(bSelected, _pH.Color, _p.Color))
                Else
                    bitmap.SetPixel(CInt(t(0)), CInt(t(1)), Color.FromArgb(CInt(t(2)), CInt(t(3)), CInt(t(4))))
                End If
            Next
        End If

    End Sub

    Protected Overrides Sub OnMouseHover(ByVal e As EventArgs)
        toolTip = New Label
        ' The label is 10 pixels wide per caption character, so 8 characters give 80, and it sits
        ' 10 pixels below the button.
        toolTip.Width = Len(sText) * 10
        toolTip.Height = 15
        toolTip.BackColor = Color.FromArgb(255, 255, 192)
        toolTip.Visible = True
        toolTip.Text = sText
        toolTip.ForeColor = Color.Black
        toolTip.Left = Me.Left
        toolTip.Top = Me.Bottom + 10
        toolTip.TextAlign = ContentAlignment.MiddleCenter
        toolTip.BringToFront()
        ' OnMouseLeave makes the same parent-or-grandparent check, so the label is removed from
        ' the container it was added to.
        If Me.Parent.Parent Is Nothing Then
            Me.Parent.Controls.Add(toolTip)
        Else
            Me.Parent.Parent.Controls.Add(toolTip)
        End If
        ' The zoom and exit buttons keep their look on hover.
        If Me.TabIndex <> Principal.ZOOM_M And Me.TabIndex <> Principal.ZOOM_P And Me.TabIndex <> Principal.EXIT_APP Then
            draw(_pen, _penHover)
        End If

    End Sub

    Private Sub draw(ByVal _p As Pen, ByVal _pH As Pen)

        ' The zoom buttons are forced to selected on every draw, so SetSelected(False) does not
        ' last for them.
        If Me.TabIndex = Principal.ZOOM_P Or Me.TabIndex = Principal.ZOOM_M Then
            bSelected = True
        End If

        ' The background takes the first pen's color when selected and the second's otherwise. For
        ' example, from OnPaint a selected button clears to the fore color.
        g.Clear(IIf(bSelected, _p.Color, _pH.Color))
        ' TabIndex picks the icon. The numbers do not match the icon numbers, e.g. TabIndex 16
        ' draws ICON_TEXT.
        Select Case Me.TabIndex
            Case 16
                drawMenuIcon(ICON_TEXT, _p, _pH)
            Case 17
                drawMenuIcon(ICON_GRID, _p, _pH)
            Case 15
                drawMenuIcon(ICON_IIMAGE, _p, _pH)
            Case 14
                drawMenuIcon(ICON_DELETE, _p, _pH)
            Case 13
                drawMenuIcon(ICON_PASTE, _p, _pH)
            Case 12
                drawMenuIcon(ICON_COPY, _p, _pH)
            Case 0
                drawMenuIcon(ICON_CLEAR, _p, _pH)
            Case 11
                drawMenuIcon(ICON_SELECTION, _p, _pH)
            Case 5
                ' The vector icons use draw's second pen when selected and _penGray otherwise. The
                ' rectangle is inset by a fifth on each side: a 30 × 30 button gives (6,6) with
                ' size 18 × 18.
                g.DrawRectangle(IIf(bSelected, _pH, _penGray), New Rectangle(CInt(Me.Width / 5), CInt(Me.Height / 5), CInt(Me.Width - ((Me.Width / 5) * 2)), CInt(Me.Height - ((Me.Height / 5) * 2))))
            Case 10
                drawMenuIcon(ICON_SECHIO, _p, _pH)
            Case 1
                ' The line runs from a fifth in at the top left to two fifths short of the right
                ' edge and a fifth above the bottom: 30 × 30 gives (6,6) to (18,24).
                g.DrawLine(IIf(bSelected, _pH, _penGray), CInt(Me.Width / 5), CInt(Me.Height / 5), CInt(Me.Width - ((Me.Width / 5) * 2)), CInt(Me.Height - (Me.Height / 5)))
            Case 7
                Dim tmpTopL As New Point(CInt(Me.Width / 5), CInt(Me.Height / 5))
                Dim tmpBottomR As New Point(CInt(Me.Width - (Me.Width / 5)), CInt(Me.Height - (Me.Height / 5)))
                ' The ellipse fills the box between the points a fifth in from each edge: 30 × 30
                ' gives an 18 × 18 circle at (6,6).
                g.DrawEllipse(IIf(bSelected, _pH, _penGray), New Rectangle(tmpTopL, New Size(tmpBottomR.X - tmpTopL.X, tmpBottomR.Y - tmpTopL.Y)))
                tmpTopL = Nothing
                tmpBottomR = Nothing
            Case 9

                Dim apoint As New ptObject
                ' This figure uses fixed coordinates, so its size does not follow the button's.
                apoint.X1 = New Point(5, 10)
                apoint.X2 = New Point(27, 22)
                ' diameterCircle = 22/3 → 7. The circle is 7×7 at (12,12), the sides run at x = 5 and
                ' x = 27 from y 10 to 22, and the roof and base peak at (16,4) and (16,28).
                Dim diameterCircle As Integer = (apoint.X2.X - apoint.X1.X) / 3
                Dim sferaPath As New System.Drawing.Drawing2D.GraphicsPath
                sferaPath.AddEllipse(apoint.X1.X + CInt((apoint.X2.X - apoint.X1.X) / 2) - CInt(diameterCircle / 2), apoint.X1.Y + CInt((apoint.X2.Y - apoint.X1.Y) / 2) - CInt(diameterCircle / 2), diameterCircle, diameterCircle)
                ' Each StartFigure keeps the next line from joining the figure before it, so the
                ' circle and the six lines are drawn as separate strokes.
                sferaPath.StartFigure()
                sferaPath.AddLine(apoint.X1.X, apoint.X1.Y, apoint.X1.X, apoint.X2.Y)
                sferaPath.StartFigure()
                sferaPath.AddLine(apoint.X2.X, apoint.X1.Y, apoint.X2.X, apoint.X2.Y)
                sferaPath.StartFigure()
                sferaPath.AddLine(apoint.X1.X, apoint.X1.Y, apoint.X1.X + CInt((apoint.X2.X - apoint.X1.X) / 2), apoint.X1.Y - CInt((apoint.X2.Y - apoint.X1.Y) / 2))
                sferaPath.StartFigure()
                sferaPath.AddLine(apoint.X1.X + CInt((apoint.X2.X - apoint.X1.X) / 2), apoint.X1.Y - CInt((apoint.X2.Y - apoint.X1.Y) / 2), apoint.X2.X, apoint.X1.Y)
                sferaPath.StartFigure()
                sferaPath.AddLine(apoint.X1.X, apoint.X2.Y, apoint.X1.X + CInt((apoint.X2.X - apoint.X1.X) / 2), apoint.X2.Y + CInt((apoint.X2.Y - apoint.X1.Y) / 2))
                sferaPath.StartFigure()
                sferaPath.AddLine(apoint.X1.X + CInt((apoint.X2.X - apoint.X1.X) / 2), apoint.X2.Y + CInt((apoint.X2.Y - apoint.X1.Y) / 2), apoint.X2.X, apoint.X2.Y)
                g.DrawPath(IIf(bSelected, _pH, _penGray), sferaPath)
                sferaPath.Dispose()

            Case 8
                drawMenuIcon(ICON_CURVE, _p, _pH)
            Case 18
                drawMenuIcon(ICON_ZOOM_M, _p, _pH)
            Case 19
                drawMenuIcon(ICON_ZOOM_P, _p, _pH)
            Case 20
                drawMenuIcon(ICON_EXIT, _p, _pH)
            Case 21
                drawMenuIcon(ICON_OK, _p, _pH)
            Case 22
                drawMenuIcon(ICON_CANCEL, _p, _pH)
            Case 2
                drawMenuIcon(ICON_ARROW, _p, _pH)
            Case 3
                drawMenuIcon(ICON_ARROWSE, _p, _pH)
            Case 4
                drawMenuIcon(ICON_PEN, _p, _pH)
            Case 6
                drawMenuIcon(ICON_CUBE, _p, _pH)
        End Select
        ' Drawing through CreateGraphics rather than the paint event's Graphics lets hover, leave,
        ' SetSelected and updateIconsColor repaint at once, outside a paint event.
        Using screen As Graphics = CreateGraphics()
            screen.DrawImage(bitmap, New Point(0, 0))
        End Using
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        draw(_penHover, _pen)
        If Me.Parent.Parent Is Nothing Then
            Me.Parent.Controls.Remove(toolTip)
        Else
            Me.Parent.Parent.Controls.Remove(toolTip)
        End If
        ' The label is disposed and cleared so the next hover builds a fresh one.
        If toolTip IsNot Nothing Then toolTip.Dispose()
        toolTip = Nothing
    End Sub

    Public Sub SetSelected(ByVal selected As Boolean)
        ' Unlike CTab.SetSelected, this repaints at once with the normal pen order.
        bSelected = selected
        draw(_penHover, _pen)
    End Sub

    Public Sub updateIconsColor(ByVal bkColor As Color, ByVal frColor As Color)

        _backColor = bkColor
        _foreColor = frColor
        ' The old pens are disposed before they are replaced. setProperties must have run first,
        ' since it creates _pen and _penHover.
        _pen.Dispose()
        _penHover.Dispose()

        _pen = New Pen(_backColor)
        _penHover = New Pen(_foreColor)

        draw(_penHover, _pen)

    End Sub

End Class
