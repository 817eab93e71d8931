' Shows a bitmap as a PDF inside a panel. Load has CreatePDF turn the bitmap into a target the
' WebBrowser navigates to. Before that, CreatePDFControls replaces any earlier browser with a
' fresh one placed in the panel.
Imports System.Collections.Generic

Imports System.Drawing
Imports System.Drawing.Drawing2D

Imports System.Windows.Forms
Imports System.Drawing.Printing

Namespace pdfDraw
Public Class PrintPdf
    Public acrobat As New WebBrowser
    Private panelStmpPdf As Panel

    Sub New(ByRef _panel As Panel)
        panelStmpPdf = _panel
    End Sub

    Sub CreatePDFControls()
        ' Any step below that fails is skipped, and the next one still runs.
        On Error Resume Next
        panelStmpPdf.Controls.Remove(acrobat)
        acrobat.Dispose()

        acrobat = New WebBrowser
        acrobat.Left = panelStmpPdf.Left
        acrobat.Top = panelStmpPdf.Top + 150
        acrobat.Width = panelStmpPdf.Width
        ' The browser ends at the panel's bottom edge, so none of it is clipped.
        acrobat.Height = panelStmpPdf.Height - acrobat.Top
        acrobat.Visible = True
        acrobat.BringToFront()
        acrobat.Dock = DockStyle.None

        panelStmpPdf.Controls.Add(acrobat)

    End Sub

    ''' <summary>
    ''' Any exception from building the browser, creating the PDF or navigating is shown to the user
    ''' in a message box instead of being passed on.
    ''' </summary>
    Public Sub Load(ByVal Bmp As Bitmap)
        Dim pdfCreator As New CreatePDF
        Try
            CreatePDFControls()
            acrobat.Navigate(pdfCreator.CreatePdf(Bmp))
            acrobat.Show()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "valbeVan", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

End Class
End Namespace
