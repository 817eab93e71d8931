''' <summary>
''' Paints a picture built from pixel records in a text resource: only the resource's first line is
''' read and split on ';' into records of x, y and three colour values, and a pixel is set only when
''' none of the three is 255. The last piece of the split is skipped, and the bitmap is drawn 5
''' pixels from the left and 120 above the bottom.
''' </summary>
Public Class Logo
    Inherits Panel

    Private bmp As New Bitmap(24, 82)
    Private g As Graphics = Graphics.FromImage(bmp)

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim strLine() As String
        Dim strVertex(5) As String
        Dim i As Integer

        g.Clear(Color.Transparent)

        ' estrae file pixel
        Dim strFile As String = String.Empty

        Using sr As IO.TextReader = New IO.StringReader(My.Resources.Resource1.logo)
            strFile += sr.ReadLine
        End Using
        strLine = strFile.Split(";"c)

        For i = 0 To strLine.Length - 2
            strVertex = strLine(i).Split(","c)
            If CInt(strVertex(2)) <> 255 And CInt(strVertex(3)) <> 255 And CInt(strVertex(4)) <> 255 Then
                bmp.SetPixel(CInt(strVertex(0)), CInt(strVertex(1)), Color.FromArgb(CInt(strVertex(2)), CInt(strVertex(3)), CInt(strVertex(4))))
            End If
        Next

        Using screen As Graphics = CreateGraphics()
            screen.DrawImage(bmp, New Point(5, Me.Height - 120))
        End Using
    End Sub
End Class
