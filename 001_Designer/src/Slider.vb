''' <summary>
''' One colour channel of frmColors, drawn like SliderDesigner: a line with a cursor and the
''' channel's icon. Dragging the cursor sets the channel and shows the colour of the three
''' sliders in the form's panBackColor.
''' </summary>
Public Class Slider
    ' Missing art: blank pixel tables, each a distinct value because the channel is told by it.
    Public Const iconRed As String = "red"
    Public Const iconGreen As String = "green"
    Public Const iconBlue As String = "blue"

    Private icon As String
    Private value As Integer
    Private minValue As Integer
    Private maxValue As Integer
    Private bm As Bitmap
    Private pPanel As New Panel
    Private frm As frmColors
    Private clrCursor As Color
    Private clrBkColor As Color
    Private bMouseDown As Boolean = False

    ''' <summary>
    ''' colors is "r;g;b"; the slider starts at its own channel.
    ''' </summary>
    Public Sub New(ByVal _icon As String, ByVal colors As String, ByVal width As Integer, ByVal height As Integer, ByVal _clrCursor As Color, ByVal _clrBkColor As Color)
        icon = _icon
        value = CInt(colors.Split(CChar(";"))(Channel()))
        bm = New Bitmap(width, height)
        clrCursor = _clrCursor
        clrBkColor = _clrBkColor
    End Sub

    Public Function CreateSlide(ByVal _frm As frmColors, ByVal x As Integer, ByVal y As Integer, ByVal _minValue As Integer, ByVal _maxValue As Integer) As Panel
        frm = _frm
        minValue = _minValue
        maxValue = _maxValue
        pPanel.Location = New Point(x, y)
        pPanel.Size = bm.Size
        AddHandler pPanel.Paint, AddressOf Paint
        AddHandler pPanel.MouseDown, AddressOf MouseDown
        AddHandler pPanel.MouseMove, AddressOf MouseMove
        AddHandler pPanel.MouseUp, AddressOf MouseUp
        ShowColor()
        Return pPanel
    End Function

    Public Function getValue() As Integer
        Return value
    End Function

    Private Function Channel() As Integer
        Select Case icon
            Case iconGreen
                Return 1
            Case iconBlue
                Return 2
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' The track runs from x 6 to the width less 42, where the icon begins.
    ''' </summary>
    Private Function TrackWidth() As Integer
        Return bm.Width - 48
    End Function

    Private Sub MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        bMouseDown = True
        MouseMove(sender, e)
    End Sub

    Private Sub MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        bMouseDown = False
    End Sub

    Private Sub MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If Not bMouseDown Or e.Button <> MouseButtons.Left Then Exit Sub
        Dim x As Integer = Math.Max(0, Math.Min(TrackWidth(), e.X - 6))
        value = minValue + CInt(x * (maxValue - minValue) / TrackWidth())
        ShowColor()
        pPanel.Invalidate()
    End Sub

    ''' <summary>
    ''' The swatch takes this slider's value in its channel.
    ''' </summary>
    Private Sub ShowColor()
        Dim c As Color = frm.panBackColor.BackColor
        Dim rgb() As Integer = {c.R, c.G, c.B}
        rgb(Channel()) = value
        frm.panBackColor.BackColor = Color.FromArgb(rgb(0), rgb(1), rgb(2))
    End Sub

    Private Sub Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim g As Graphics = Graphics.FromImage(bm)
        g.Clear(clrBkColor)
        Dim key() As String = icon.Split(CChar(";"))
        For i As Integer = 0 To key.Length - 2
            Dim sCol() As String = key(i).Split(CChar(","))
            bm.SetPixel(CInt(sCol(0)) + bm.Width - 32, CInt(sCol(1)) + bm.Height \ 2 - 16, Color.FromArgb(CInt(sCol(2)), CInt(sCol(3)), CInt(sCol(4))))
        Next
        g.DrawLine(New Pen(clrCursor), 5, bm.Height \ 2, bm.Width - 42, bm.Height \ 2)
        Dim x As Integer = CInt((value - minValue) * TrackWidth() / (maxValue - minValue))
        g.FillRectangle(New SolidBrush(clrCursor), x + 6, bm.Height \ 2 - 8, 8, 16)
        e.Graphics.DrawImage(bm, 0, 0)
    End Sub
End Class
