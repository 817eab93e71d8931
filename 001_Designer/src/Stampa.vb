' Puts a print-preview button on a given panel and attaches handlers to its click and to the print
' document's PrintPage event. ReadDocument loads a text file's full contents into stringToPrint.
' CreateControls has to run before printing for the PrintPage handler to be attached.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.IO

Public Class Stampa

    Dim printPreviewButton As Button
    Dim printPreviewDialog1 As New PrintPreviewDialog
    Dim printDocument1 As New Printing.PrintDocument
    Dim documentContents As String
    Dim stringToPrint As String
    Public Sub CreateControls(ByVal pan As Panel)
        printPreviewButton = New Button
        printPreviewButton.Location = New Point(20, 20)
        printPreviewButton.Size = New Size(200, 100)
        printPreviewButton.Text = "Anteprima stampa"
        AddHandler printPreviewButton.Click, AddressOf Preview_click
        pan.Controls.Add(printPreviewButton)

        ' Each call to CreateControls attaches print_page to printDocument1 again.
        AddHandler printDocument1.PrintPage, AddressOf print_page
    End Sub


    Public Sub ReadDocument()
        ' Prepare the reader and the FileStream:
        Dim docName As String = "testPAge.txt"
        Dim docPath As String = "c:\"
        printDocument1.DocumentName = docName
        ' FileMode.Open throws if the file is missing, and the exception reaches the caller
        ' because nothing here catches it.
        Dim stream As New FileStream(docPath & docName, FileMode.Open)
        Dim reader As New StreamReader(stream)
        ' Read the contents into the local variable:
        documentContents = reader.ReadToEnd()
        ' Closing the reader closes the stream and frees the file.
        reader.Close()
        stringToPrint = documentContents
    End Sub
    Public Sub print_page(ByVal sender As Object, ByVal e As EventArgs)

    End Sub
    Public Sub Preview_click(ByVal sender As Object, ByVal e As EventArgs)
    End Sub
   
End Class
