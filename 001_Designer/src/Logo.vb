' Draws a small picture from pixel data in a text resource: each paint clears the shared 24×82
' bitmap, refills it and draws it near the panel's bottom-left.
Imports System.Drawing
Imports System.Windows.Forms

Public Class Logo
    Inherits Panel

    Private bmp As New Bitmap(24, 82)
    Private g As Graphics = Graphics.FromImage(bmp)


    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        g.Clear(Color.Transparent)

        Dim arrPoints As String() = New String(5) {} 'x y r g b

        Dim valLogo As String = String.Empty

        Using fp = New IO.StringReader(My.Resources.Resource1.logo)
            ' Only the first line of the resource is read; it holds entries of x,y,r,g,b separated
            ' by semicolons.
            valLogo = valLogo & fp.ReadLine()

        End Using

        Dim item() As String
        item = valLogo.Split(";")

        For i = 0 To item.Length - 2
            arrPoints = item(i).Split(",")
            ' A pixel is set only when none of its red, green and blue values is 255; the rest
            ' stay transparent.
            If CInt(arrPoints(2)) <> 255 And CInt(arrPoints(3)) <> 255 And CInt(arrPoints(4)) <> 255 Then
                bmp.SetPixel(CInt(arrPoints(0)), CInt(arrPoints(1)), Color.FromArgb(CInt(arrPoints(2)), CInt(arrPoints(3)), CInt(arrPoints(4))))
            End If

        Next

        Using screen As Graphics = CreateGraphics()
            screen.DrawImage(bmp, New Point(5, Height - 120))
        End Using

    End Sub


End Class
