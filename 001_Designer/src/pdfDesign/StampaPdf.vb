' Shows a bitmap as a PDF in a WebBrowser placed on a given panel. Load rebuilds the browser
' through CreatePDFControls, then navigates it to whatever CreatePDF returns for the bitmap. Any
' exception is shown in a message box instead of being passed on.
Imports System.Windows

Namespace pdfDesign
Public Class StampaPdf

    Public acrobat As New Forms.WebBrowser
    Dim panelStmpPdf As Forms.Panel
    Public Sub New(ByRef _panel As Forms.Panel)
        panelStmpPdf = _panel
    End Sub
    Public Sub CreatePDFControls()
        ' On Error Resume Next skips any failing statement below and runs the rest; on the first
        ' call acrobat is not yet on the panel, so the Remove has nothing to take out.
        On Error Resume Next
        panelStmpPdf.Controls.Remove(acrobat)
        acrobat.Dispose()
        ' A new browser is built on every call, so each PDF gets a fresh control.
        acrobat = New Forms.WebBrowser
        acrobat.Left = panelStmpPdf.Left
        acrobat.Top = panelStmpPdf.Top + 150

        acrobat.Width = panelStmpPdf.Width
        ' The browser ends at the panel's bottom edge, so none of it is clipped.
        acrobat.Height = panelStmpPdf.Height - acrobat.Top
        acrobat.Visible = True
        acrobat.BringToFront()

        acrobat.Dock = Forms.DockStyle.None
        panelStmpPdf.Controls.Add(acrobat)

    End Sub
    Public Sub Load(ByVal Bmp As Bitmap)

        Dim pdfCreator As New CreatePDF

        Try
            CreatePDFControls()

            acrobat.Navigate(pdfCreator.CreatePdf(Bmp))
            acrobat.Show()
           
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "Designer", Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Information)
        End Try

    End Sub

End Class
End Namespace
