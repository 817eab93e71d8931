Public Class Arrow
    'tipo freccia fine
    'ds = DashStyle
    'Solid, Dash, Dot, DashDot, DashDotDot
    'g = graphics

    Sub ArrowEnd(ByVal g As Graphics, ByVal pt As ptObject, ByVal ds As Drawing2D.DashStyle)
        If pt.brushBitmap <> Nothing Then

            ' The picture, brush and pen are released after the line is drawn, which also frees
            ' the picture file.
            Using bmp As New Bitmap(pt.brushBitmap), bmpBrush As New TextureBrush(bmp), p As New Pen(bmpBrush, pt.penSize)
                p.DashStyle = ds

                p.EndCap = Drawing2D.LineCap.ArrowAnchor
                g.DrawLine(p, pt.X1.X, pt.X1.Y, pt.X2.X, pt.X2.Y)
            End Using

        Else
            Using p As New Pen(pt.ForeColor, pt.penSize)
                p.DashStyle = ds
                p.EndCap = Drawing2D.LineCap.ArrowAnchor
                g.DrawLine(p, pt.X1.X, pt.X1.Y, pt.X2.X, pt.X2.Y)
            End Using
        End If

    End Sub

    Sub ArrowStartEnd(ByVal g As Graphics, ByVal pt As ptObject, ByVal ds As Drawing2D.DashStyle)
        If pt.brushBitmap <> Nothing Then

            ' The picture, brush and pen are released after the line is drawn, which also frees
            ' the picture file.
            Using bmp As New Bitmap(pt.brushBitmap), bmpBrush As New TextureBrush(bmp), p As New Pen(bmpBrush, pt.penSize)
                p.DashStyle = ds
                p.StartCap = Drawing2D.LineCap.ArrowAnchor
                p.EndCap = Drawing2D.LineCap.ArrowAnchor
                g.DrawLine(p, pt.X1.X, pt.X1.Y, pt.X2.X, pt.X2.Y)
            End Using

        Else
            Using p As New Pen(pt.ForeColor, pt.penSize)
                p.DashStyle = ds
                p.StartCap = Drawing2D.LineCap.ArrowAnchor
                p.EndCap = Drawing2D.LineCap.ArrowAnchor
                g.DrawLine(p, pt.X1.X, pt.X1.Y, pt.X2.X, pt.X2.Y)
            End Using
        End If

    End Sub


End Class
