Imports System.Drawing
Imports System.Drawing.Drawing2D
Public Class Help
    Dim pParent As Panel
    Dim bBrowser As WebBrowser
    Dim source As Principal
    ''' <summary>
    ''' Fills panMenu with a WebBrowser sized to the panel at that moment, then navigates to
    ''' Help\Help.html under the current directory.
    ''' </summary>
    Sub Load(ByVal _source As Principal, ByVal panMenu As Panel)
        panMenu.BackColor = Color.White
        panMenu.AutoScroll = True

        source = _source
        bBrowser = New WebBrowser
        bBrowser.Left = 0
        bBrowser.Top = 0

        bBrowser.Width = panMenu.Width
        bBrowser.Height = panMenu.Height

        Dim u As String = CurDir() & "\Help\Help.html"
        bBrowser.Navigate(u)
        panMenu.Controls.Add(bBrowser)

    End Sub
    ''' <summary>
    ''' Allows a copy only when bitmap data is offered and the source permits copying. Everything
    ''' else is refused.
    ''' </summary>
    Private Sub DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs)
        If e.Data.GetDataPresent(DataFormats.Bitmap) AndAlso (e.AllowedEffect And DragDropEffects.Copy) <> 0 Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub


End Class
