Imports System.Windows.Forms

''' <summary>
''' Wraps a PrintDocument and a preview dialog; CreateControls must run first, because the
''' PrintPage handler is only attached there.
''' </summary>
Public Class Print
    Private printPreviewButton As Button
    Private printPreviewDialog1 As New PrintPreviewDialog
    Private printDocument1 As Printing.PrintDocument
    ' Declare a string to hold the entire document contents.
    Private documentContents As String
    Private stringToPrint As String

    Sub New()
        ' Create a PrintDocument object
        printDocument1 = New Printing.PrintDocument()
    End Sub

    Public Sub CreateControls(ByVal pan As Panel)
        ' Use a public procedure such as this one to create the button 
        ' that calls the preview dialog. You can make this procedure
        ' Private. 

        ' Create the print preview button.
        printPreviewButton = New Button()

        ' Set the size, location, and text for the button.
        printPreviewButton.Location = New System.Drawing.Point(20, 20)
        printPreviewButton.Size = New System.Drawing.Size(200, 100)
        printPreviewButton.Text = "Preview print"

        ' Set the event handler for the button.
        AddHandler printPreviewButton.Click, AddressOf Me.Preview_click

        ' Add this button to the panel.
        pan.Controls.Add(printPreviewButton)

        ' Each call adds another button and attaches print_page again, so calling this twice
        ' runs the handler twice per page.
        AddHandler printDocument1.PrintPage, AddressOf Me.print_page
    End Sub

    Public Sub ReadDocument()
        ' Open a text document in the root directory of drive C.

        ' Note!: This is a hard coded directory/file.
        Dim documentName As String = "testPage.txt"
        Dim documentPath As String = "c:\"

        ' DocumentName is set before the file is opened, so it stays set even when opening
        ' fails.
        printDocument1.DocumentName = documentName
        ' FileMode.Open throws if the file is missing; ReadDocument does not catch it, so the
        ' caller receives the exception.
        Dim stream As New System.IO.FileStream(documentPath & documentName, System.IO.FileMode.Open)
        Dim reader As New System.IO.StreamReader(stream)

        ' Read the document contents and store them in the stringToPrint variable.
        documentContents = reader.ReadToEnd()
        ' Closing the reader closes the stream and frees the file.
        reader.Close()
        stringToPrint = documentContents
    End Sub

    Sub print_page(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Public Sub Preview_click(ByVal sender As Object, ByVal e As EventArgs)

    End Sub
End Class
