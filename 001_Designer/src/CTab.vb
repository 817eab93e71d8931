' Draws a tab-shaped panel into an off-screen bitmap and copies it to the screen. setProperties
' must run first, since it creates the bitmap, its Graphics g, the brushes and the pens. draw
' outlines the tab with a cut top-right corner, fills it, adds a black line across unselected tabs
' and writes the caption; the selected look swaps the pens and brushes. SetSelected only stores
' the flag, so the new look shows on the next paint or mouse leave.
Imports System.ComponentModel
Public Class CTab
    Inherits Panel

    Dim bitmap As Bitmap
    Public _backColor As Color
    Dim _foreColor As Color
    Dim _font As Font
    Dim _drawBrush As SolidBrush
    Dim _drawBrushHover As SolidBrush
    Dim _pen As Pen
    Dim _penHover As Pen
    Dim bSelected As Boolean = False
    Dim scaption As String

    Dim g As Graphics

    Public Sub setProperties(ByVal caption As String, ByVal bkColor As Color, ByVal frColor As Color, ByVal font As Font, ByVal w As Integer, ByVal h As Integer)
        _backColor = bkColor
        _foreColor = frColor
        _font = font
        _drawBrush = New SolidBrush(_foreColor)
        _pen = New Pen(_backColor)
        _drawBrushHover = New SolidBrush(_backColor)
        _penHover = New Pen(_foreColor)
        Me.Width = w
        Me.Height = h
        scaption = caption

        bitmap = New Bitmap(Me.Width, Me.Height)
        g = Graphics.FromImage(bitmap)
    End Sub


    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' A selected tab keeps the look OnMouseLeave gives it.
        If Not bSelected Then
            draw(_pen, _penHover, _drawBrushHover)
        Else
            draw(_penHover, _pen, _drawBrush)
        End If
    End Sub

    Protected Overrides Sub OnMouseHover(ByVal e As EventArgs)
        draw(_penHover, _pen, _drawBrush)
    End Sub

    Private Sub draw(ByVal _p As Pen, ByVal _pH As Pen, ByVal _d As SolidBrush)

        Dim j As Integer = 0

        g.Clear(Color.Transparent)
        ' The outline's sides run to y 80 and the fill stops at row 51 whatever Height is, so
        ' neither follows the panel's height.
        g.DrawLine(_p, 0, 0, Me.Width - 11, 0)
        g.DrawLine(_p, Me.Width - 11, 0, Me.Width, 11)
        g.DrawLine(_p, Me.Width, 0, Me.Width, 80)
        g.DrawLine(_p, 0, 0, 1, 80)

        ' Rows 2 to 11 stop 12 - j pixels short of the right edge, which steps the fill along the
        ' cut corner: j = 1 ends at Width - 11, and j = 10 ends at Width - 2.
        For j = 1 To 10
            g.DrawLine(_pH, 1, j + 1, Me.Width - (12 - j), j + 1)
        Next
        For j = 11 To 50
            g.DrawLine(_pH, 1, j + 1, Me.Width - 2, j + 1)
        Next
        If Not bSelected Then
            Using _pT As New Pen(Color.Black)
                g.DrawLine(_pT, 1, 33, Me.Width - 3, 33)
            End Using
        End If
        ' The caption's top sits at a fifth of Height, for example 8 pixels down on a 40-pixel
        ' tab.
        g.DrawString(scaption, _font, _d, New Point(5, Me.Height / 5))

        Using screen As Graphics = CreateGraphics()
            screen.DrawImage(bitmap, New Point(1, 1))
        End Using
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        If Not bSelected Then
            draw(_pen, _penHover, _drawBrushHover)
        Else
            draw(_penHover, _pen, _drawBrush)
        End If
    End Sub

    Public Sub SetSelected(ByVal selected As Boolean)
        bSelected = selected

    End Sub

    Public Sub updateTab(ByVal bkColor As Color, ByVal frColor As Color, ByVal fnt As Font)
        _backColor = bkColor
        _foreColor = frColor
        _font = fnt
        _drawBrush.Dispose()
        _pen.Dispose()
        _drawBrushHover.Dispose()
        _penHover.Dispose()

        _drawBrush = New SolidBrush(_foreColor)
        _pen = New Pen(_backColor)
        _drawBrushHover = New SolidBrush(_backColor)
        _penHover = New Pen(_foreColor)

        ' This redraws with the unselected look even for a selected tab, until the next paint or
        ' mouse leave applies the flag.
        draw(_pen, _penHover, _drawBrushHover)

    End Sub

End Class
