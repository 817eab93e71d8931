' Draws a horizontal slider into an off-screen bitmap, shows it on a panel, and binds it to one
' numeric property of a ptObject chosen by the icon string. CreateSlide places the cursor from the
' property's current value, wires the mouse and paint handlers, and returns the panel. Dragging
' with the left button moves the cursor and writes the new value back into ptObj. It then puts
' ptObj in place of the entry with the same name in the designer's draw list, selects it and
' redraws the designer. The icon string serves as both the case key and the pixel data for the
' drawn icon.
Imports System.Windows.Forms
Imports System.Drawing

Public Class SliderDesigner
    Dim minValue As Single
    Dim maxValue As Single
    Dim g As Graphics
    Dim bm As Bitmap
    Dim pPanel As Panel = New Panel
    Dim bMouseDown As Boolean = False
    ''' <summary>
    ''' Cursor offset in pixels; the bound value is stepSlider - 6, divided by 100 for brightness,
    ''' contrast and gamma, so CreateSlide, MouseMove, getValue and draw must all use this same
    ''' mapping.
    ''' </summary>
    Dim stepSlider As Integer
    Dim brushFill As SolidBrush
    Dim objDesigner As Designer
    Dim ptObj As ptObject
    Dim clrCursor As Color
    Dim clrBkColor As Color
    Dim icon As String
    Public Sub New(ByVal _icon As String, ByRef _ptObj As ptObject, ByVal width As Integer, ByVal height As Integer, ByVal _clrCursor As Color, ByVal _clrBkColor As Color)
        ' The bitmap is sized once here and reused for every redraw, and CreateSlide later gives
        ' the panel the same size.
        bm = New Bitmap(width, height)
        g = Graphics.FromImage(bm)
        ptObj = _ptObj
        clrCursor = _clrCursor
        clrBkColor = _clrBkColor
        brushFill = New SolidBrush(clrCursor)
        icon = _icon
    End Sub
    Public Function CreateSlide(ByVal _designer As Designer, ByVal x As Single, ByVal y As Single, ByVal _minValue As Single, ByVal _maxValue As Single) As panel
        pPanel.Location = New System.Drawing.Point(x, y)
        pPanel.Width = bm.Width
        pPanel.Height = bm.Height
        minValue = _minValue
        maxValue = _maxValue
        Select Case icon
            Case PPropertyGrid.iconBrightness
                ' Turns the current value into the cursor offset, rounded to Integer: brightness
                ' 0.5 gives 0.5 * 100 + 6 = 56.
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
        ' Each call adds these handlers to the same panel again.
        AddHandler pPanel.Paint, AddressOf Paint
        AddHandler pPanel.MouseMove, AddressOf MouseMove
        AddHandler pPanel.MouseDown, AddressOf MouseDown
        AddHandler pPanel.MouseUp, AddressOf MouseUp

        pPanel.Visible = True
        pPanel.BringToFront()
        objDesigner = _designer
        draw()
        Return pPanel
    End Function
    Private Sub MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        'aggiorna il controllo quando il mouse è premuto 
        'in base al  valore del mouse 

        If objDesigner Is Nothing Then Exit Sub
        If (e.Y < bm.Height / 2 - 20 And e.Y > bm.Height / 2 + 10 And e.X < stepSlider + 6 And e.X > stepSlider + 9) Then Exit Sub
        g.Clear(Color.Transparent)
        ' Values change only while the left button is held after MouseDown and e.X lies between 7
        ' and Width - 42, which keeps stepSlider between 1 and Width - 48.
        If e.Button = Windows.Forms.MouseButtons.Left And bMouseDown = True And e.X > 6 And e.X < pPanel.Width - 41 Then
            stepSlider = e.X - 6
            Dim value As Single
            ' For these three properties the panel's Top picks the target, not icon: a Top of 250
            ' falls through to contrast, and e.X = 56 gives stepSlider 50 and a value of 0.44.
            If pPanel.Top < 242 Then
                value = (stepSlider - 6) / 100
                ptObj.brightness = value
            ElseIf pPanel.Top < 282 Then
                value = (stepSlider - 6) / 100
                ptObj.contrast = value
            ElseIf pPanel.Top < 320 Then
                value = (stepSlider - 6) / 100
                ptObj.gamma = value
            Else
                Select Case icon

                    Case PPropertyGrid.iconPenSize
                        ptObj.penSize = stepSlider - 6
                    Case PPropertyGrid.iconCharSize
                        ' Requiring stepSlider > 6 keeps the new font size at 1 or more, since
                        ' Font rejects a size of zero.
                        If stepSlider > 6 Then ptObj.font = New System.Drawing.Font(ptObj.font.Name, stepSlider - 6)
                    Case PPropertyGrid.iconDCube
                        value = stepSlider - 6
                        ' The same guard keeps dCube at 1 or more.
                        If stepSlider > 6 Then ptObj.dCube = value
                End Select
            End If
            draw()
            ' Removes the entry named like ptObj so that ptObj is re-added last; Exit For is
            ' required because continuing a For Each after removing from the list throws
            ' InvalidOperationException.
            For Each ptObjo As ptObject In objDesigner.lstDrawObject
                If ptObjo.name = ptObj.name Then
                    objDesigner.lstDrawObject.Remove(ptObjo)
                    Exit For
                End If

            Next
            objDesigner.lstDrawObject.Add(ptObj)
            ' The edited object becomes the only selection before the designer repaints.
            objDesigner.lstSelDrawObject.Clear()
            objDesigner.lstSelDrawObject.Add(ptObj)
            objDesigner.Draw()
        End If
    End Sub
    ''' <summary>
    ''' Inverse of the mapping in CreateSlide, for example stepSlider 56 returns 0.5 for gamma; an
    ''' icon matching none of the cases returns 0.
    ''' </summary>
    Public Function getValue() As Single
        Select Case icon
            Case PPropertyGrid.iconBrightness
                Return ((stepSlider - 6) / 100)
            Case PPropertyGrid.iconContrast
                Return ((stepSlider - 6) / 100)
            Case PPropertyGrid.iconGamma
                Return ((stepSlider - 6) / 100)
            Case PPropertyGrid.iconPenSize
                Return (stepSlider - 6)
            Case PPropertyGrid.iconCharSize
                Return (stepSlider - 6)
            Case PPropertyGrid.iconDCube
                Return (stepSlider - 6)
        End Select
        Return 0
    End Function
    Private Sub MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        bMouseDown = False
        If e.Y < bm.Height / 2 - 20 And e.Y > bm.Height / 2 + 10 Then Exit Sub
        If e.X < stepSlider + 6 And e.X > stepSlider + 9 Then Exit Sub
        ' MouseUp clears this flag, so MouseMove writes values only between a press and its
        ' release.
        bMouseDown = True

    End Sub

    Private Sub MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        bMouseDown = False
    End Sub
    'paint at panel
    Private Sub Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        draw()
    End Sub
    ''' <summary>
    ''' Repaints the whole bitmap: background, icon pixels near the right edge, a mid-height line
    ''' from x 5 to Width - 42 and an 8-pixel cursor at stepSlider + 6, then copies it to the panel.
    ''' </summary>
    Private Sub draw()
        Dim key() As String = {}
        Dim sCol() As String = New String(5) {}
        Dim i As Integer
        Dim iW As Integer = bm.Width - 32
        Dim iH As Integer = bm.Height / 2 - 16

        g.Clear(clrBkColor)

        'draw the value
        key = icon.Split(";")
        ' icon holds ';'-separated x,y,r,g,b entries; the loop skips the last split element, which
        ' is whatever follows the final ';', and offsets each pixel by Width - 32 and Height / 2 -
        ' 16.
        For i = 0 To key.Length - 2
            sCol = key(i).Split(",")
            bm.SetPixel(CDbl(sCol(0)) + iW, CDbl(sCol(1)) + iH, Color.FromArgb(sCol(2), sCol(3), sCol(4)))
        Next i
        'draw the line steps
        Using linePen As New Pen(clrCursor)
            g.DrawLine(linePen, 5, CSng(bm.Height / 2), bm.Width - 42, CSng(bm.Height / 2))
        End Using


        'draw the slider cursor 
        g.FillRectangle(brushFill, New Rectangle(stepSlider + 6, bm.Height / 2 - 8, 8, bm.Height / 2 - 2))
        ' Drawing through CreateGraphics instead of the Paint event's Graphics lets MouseMove show
        ' the change at once, without waiting for a Paint event.
        Using screen As Graphics = pPanel.CreateGraphics()
            screen.DrawImage(bm, New Point(0, 0))
        End Using
    End Sub
End Class
