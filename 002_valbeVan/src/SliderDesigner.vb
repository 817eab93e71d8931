' Draws a horizontal slider into an offscreen bitmap and copies it onto a panel, and lets the user
' drag its cursor to edit one property of a ptObject. The constructor prepares the bitmap and
' colours. CreateSlide must be called next: it seeds the cursor from the object's current value,
' hooks the panel's paint and mouse events, and returns the panel. A mouse press arms dragging and
' releasing disarms it. Each drag step writes the new value to the object, swaps the object into
' the designer's draw list and selection, and asks the designer to redraw.
Imports System.Drawing
Imports System.Windows.Forms

Public Class SliderDesigner
    Dim minValue, maxValue As Single
    Dim g As Graphics
    Dim bm As Bitmap
    Dim pPanel As New Panel
    Dim bMouseDown As Boolean = False
    ''' <summary>
    ''' Cursor position in pixels, kept as the value's scale plus an offset of 6, so the value can
    ''' be recovered by undoing both.
    ''' </summary>
    Dim stepSlider As Integer
    Dim brushFill As SolidBrush
    Dim objValbeVan As ValbeVan
    Dim ptObj As ptObject
    Private clrCursor As Color
    Private clrBkColor As Color
    Dim icon As String

    Sub New(ByVal _icon As String, ByRef _ptObj As ptObject, ByVal width As Integer, ByVal height As Integer, ByVal _clrCursor As Color, ByVal _clrBkColor As Color)

        ' create a new bitmap
        bm = New Bitmap(width, height)
        ' All slider drawing goes through g into bm, and draw then copies bm onto the panel in one
        ' step.
        g = Graphics.FromImage(bm)
        ptObj = _ptObj
        clrCursor = _clrCursor
        clrBkColor = _clrBkColor
        brushFill = New SolidBrush(clrCursor)
        icon = _icon
    End Sub

    Function CreateSlide(ByVal _designer As ValbeVan, ByVal x As Single, ByVal y As Single, ByVal _minValue As Single, _
                         ByVal _maxValue As Single) As Panel

        pPanel.Location = New System.Drawing.Point(x, y)
        ' Set a default size 
        pPanel.Width = bm.Width
        pPanel.Height = bm.Height
        minValue = _minValue
        maxValue = _maxValue
        ' Seeds the cursor from the object's current value: fractional properties are scaled by
        ' 100 and sizes are used as pixels, so brightness 0.5 gives 56 and pen size 3 gives 9.
        Select Case icon
            Case PPropertyGrid.iconBrightness
                stepSlider = ptObj.brightness * 100 + 6
            Case PPropertyGrid.iconContrast
                stepSlider = ptObj.contrast * 100 + 6
            Case PPropertyGrid.iconGamma
                stepSlider = ptObj.gamma * 100 + 6
            Case PPropertyGrid.iconPenSize
                stepSlider = ptObj.penSize + 6
            Case PPropertyGrid.iconCharSize
                stepSlider = ptObj.font.Size + 6
            Case PPropertyGrid.iconDCube
                stepSlider = ptObj.dCube + 6
        End Select
        AddHandler pPanel.Paint, AddressOf Me.Paint
        AddHandler pPanel.MouseMove, AddressOf Me.MouseMove
        AddHandler pPanel.MouseDown, AddressOf Me.MouseDown
        AddHandler pPanel.MouseUp, AddressOf Me.MouseUp
        pPanel.Visible = True
        pPanel.BringToFront()
        objValbeVan = _designer

        draw()
        Return pPanel
    End Function

    Private Sub MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Nothing happens until CreateSlide has stored the designer.
        If Not objValbeVan Is Nothing Then

            If (e.Y < bm.Height / 2 - 20) And (e.Y > bm.Height / 2 + 10) And (e.X < stepSlider + 6) And (e.X > stepSlider + 9) Then
                Exit Sub
            End If
            g.Clear(Color.Transparent)

            ' Dragging only happens while the left button is held after an armed press and the
            ' pointer stays between x 7 and width minus 42, about the span of the track. For
            ' example, x 70 gives stepSlider 64 and a value of (64-6)/100 = 0.58, and draw puts
            ' the cursor at 64+6 = 70, right under the pointer.
            If (e.Button = Windows.Forms.MouseButtons.Left) And (bMouseDown = True) And (e.X > 6) And (e.X < pPanel.Width - 41) Then
                stepSlider = e.X - 6
                Dim valueSlider As Double
                ' The property to change is picked from the panel's vertical position, not from
                ' icon; panels below these bounds fall through to the icon-based cases.
                If pPanel.Top < 242 Then
                    valueSlider = (stepSlider - 6) / 100
                    ptObj.brightness = valueSlider
                ElseIf pPanel.Top < 282 Then
                    valueSlider = (stepSlider - 6) / 100
                    ptObj.contrast = valueSlider
                ElseIf pPanel.Top < 320 Then
                    valueSlider = (stepSlider - 6) / 100
                    ptObj.gamma = valueSlider
                Else
                    Select Case icon
                        Case PPropertyGrid.iconPenSize
                            ptObj.penSize = stepSlider - 6

                        Case PPropertyGrid.iconCharSize
                            ' Font size and cube size only take values of 1 or more here, while
                            ' pen size can be dragged down to 0.
                            If stepSlider > 6 Then
                                ptObj.font = New Font(ptObj.font.Name, stepSlider - 6)
                            End If
                        Case PPropertyGrid.iconDCube
                            Dim val As Integer = stepSlider - 6
                            If stepSlider > 6 Then
                                ptObj.dCube = val
                            End If

                    End Select
                End If
                draw()
                ' The first entry whose name matches is removed and ptObj is appended in its
                ' place; Exit For ends the loop right after Remove, so the changed list is not
                ' enumerated further.
                For Each obj As ptObject In objValbeVan.lstDrawObject
                    If obj.name = ptObj.name Then
                        objValbeVan.lstDrawObject.Remove(obj)
                        Exit For
                    End If
                Next
                objValbeVan.lstDrawObject.Add(ptObj)
                ' The edited object becomes the only selection before the designer redraws.
                objValbeVan.lstSelDrawObject.Clear()
                objValbeVan.lstSelDrawObject.Add(ptObj)
                objValbeVan.Draw()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts the cursor position back into the property's units by undoing CreateSlide's offset
    ''' and scale; an icon that matches no case returns 0.
    ''' </summary>
    Public Function getValue() As Single
        Select Case icon
            Case PPropertyGrid.iconBrightness
                Return (stepSlider - 6) / 100

            Case PPropertyGrid.iconContrast
                Return (stepSlider - 6) / 100

            Case PPropertyGrid.iconGamma
                Return (stepSlider - 6) / 100

            Case PPropertyGrid.iconPenSize
                Return stepSlider - 6

            Case PPropertyGrid.iconCharSize
                Return stepSlider - 6
            Case PPropertyGrid.iconDCube
                Return stepSlider - 6
        End Select
    End Function

    Private Sub MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Each press starts disarmed, and only a press that passes the checks below lets MouseMove
        ' drag.
        bMouseDown = False
        If (e.Y < bm.Height / 2 - 20) And (e.Y > bm.Height / 2 + 10) Then
            Exit Sub
        End If
        If (e.X < stepSlider + 6) And (e.X > stepSlider + 9) Then
            Exit Sub
        End If
        bMouseDown = True
    End Sub

    Private Sub MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        bMouseDown = False
    End Sub

    Private Sub Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        draw()
    End Sub

    Private Sub draw()
        Dim i As Integer
        Dim px As String()
        Dim param(5) As String
        ' The icon fills a 32-pixel-wide area at the right end, centred vertically on the middle;
        ' the track stops before it, at width minus 42.
        Dim dX As Integer = bm.Width - 32
        Dim dY As Integer = CType(bm.Height / 2 - 16, System.Int32)

        g.Clear(clrBkColor)
        ' icon is read as ';'-separated entries of x,y,red,green,blue, each painted as one pixel
        ' offset into the icon area; the loop stops one short of the last segment, the one after
        ' the final ';'.
        px = icon.Split(";")
        For i = 0 To px.Length - 2
            param = px(i).Split(",")
            bm.SetPixel(param(0) + dX, param(1) + dY, System.Drawing.Color.FromArgb(CType(param(2), Integer), CType(param(3), Integer), CType(param(4), Integer)))
        Next i

        Using linePen As New Pen(clrCursor)
            ' Draws the track line across the vertical middle, from x 5 to width minus 42.
            g.DrawLine(linePen, 5, CType(bm.Height / 2, System.Int32), bm.Width - 42, CType(bm.Height / 2, System.Int32))
        End Using
        ' Draws the cursor as an 8-pixel-wide block starting 6 pixels right of stepSlider, running
        ' from 8 above the middle downward.
        g.FillRectangle(brushFill, New Rectangle(stepSlider + 6, CType(bm.Height / 2 - 8, System.Int32), 8, CType(bm.Height / 2 - 2, System.Int32)))
        ' The finished bitmap is copied straight onto the panel's surface, so both Paint and each
        ' drag step redraw the whole slider.
        Using screen As Graphics = pPanel.CreateGraphics()
            screen.DrawImage(bm, New Point(0, 0))
        End Using
    End Sub
End Class
