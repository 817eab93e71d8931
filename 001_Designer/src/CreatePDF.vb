' Turns a bitmap into a one-page PDF file in a Pdf folder under the current directory and returns
' the file's path. It first deletes every .jpeg and .pdf already in that folder and saves the
' bitmap there as a JPEG. It then writes six PDF objects by hand through the out stream, embedding
' the JPEG bytes unchanged as a DCTDecode image, followed by the cross-reference table and
' trailer. WriStr writes to out, so it works only while CreatePdf has the file open.
Imports System.IO
Imports System.Text

Public Class CreatePDF
    Dim out As FileStream

    ''' <summary>
    ''' ASCII gives one byte per character, so s.Length is also the byte count, and out.Position
    ''' stays a true byte offset for the xref table.
    ''' </summary>
    Private Sub WriStr(ByVal s As String)
        out.Write(Encoding.ASCII.GetBytes(s), 0, s.Length)
    End Sub

    Public Function CreatePdf(ByVal bmp As Bitmap)
        ' A failing step raises its error to the caller, so pdfFile is returned only when the
        ' PDF was written.
        Dim pdfPath As String = CurDir()
        ' When the folder is missing, Dir finds no match and MkDir creates the folder.
        Dim Dire As String = Dir(IO.Path.Combine(CurDir(), "Pdf"), vbDirectory)
        If Dire = "" Then
            MkDir(IO.Path.Combine(CurDir(), "Pdf"))
        End If
        Dire = IO.Path.Combine(CurDir(), "Pdf")

        ' The names use hour, minute and second without padding, so 9:05:07 gives OutFile957.pdf.
        Dim pdfFile As String = IO.Path.Combine(Dire, "OutFile" & Date.Now.Hour & Date.Now.Minute & Date.Now.Second & ".pdf")
        Dim imgFile As String = IO.Path.Combine(Dire, "OutIma" & Date.Now.Hour & Date.Now.Minute & Date.Now.Second & ".jpeg")
        Dim iw As Integer = bmp.Width
        Dim ih As Integer = bmp.Height
        ' Page size in points is pixels × 72 / dpi, so 960 pixels at 96 dpi give 720. The String
        ' is formatted in the current culture, which is why commas are replaced with dots below.
        Dim w As String = (CDbl(iw * 72) / bmp.HorizontalResolution)
        Dim h As String = (CDbl(ih * 72) / bmp.VerticalResolution)

        For Each foundFile As String In My.Computer.FileSystem.GetFiles(Dire, FileIO.SearchOption.SearchTopLevelOnly, "*.jpeg")
            File.Delete(foundFile)
        Next

        For Each foundFile As String In My.Computer.FileSystem.GetFiles(Dire, FileIO.SearchOption.SearchTopLevelOnly, "*.pdf")
            File.Delete(foundFile)
        Next


        File.Delete(pdfFile)
        bmp.Save(imgFile, System.Drawing.Imaging.ImageFormat.Jpeg)

        w = w.Replace(",", ".")
        h = h.Replace(",", ".")

        out = File.Create(pdfFile)

        ' Holds each object's start offset. An object's number is off.Count after its Add, so the
        ' objects are 1 to 6 in write order, matching the fixed refs 2, 3, 4, 5 and 6.
        Dim off As New ArrayList

        WriStr("%PDF-1.5" & vbCrLf)

        off.Add(out.Position)
        WriStr(off.Count & " 0 obj <</Type /Catalog" & vbCrLf & "/Pages 2 0 R>>" & vbCrLf & "endobj" & vbCrLf)

        off.Add(out.Position)
        ' The page tree: the page itself is object 6, written after the image's length.
        WriStr(off.Count & " 0 obj <</Type /Pages /Count 1" & "/Kids [6 0 R]" & vbCrLf &
               ">>" & vbCrLf &
               "endobj" & vbCrLf)

        ' cm scales the unit image square to w × h points, so the picture fills the MediaBox. The
        ' leading line break ends the stream keyword, so Length leaves its two bytes out.
        Dim contents As String = "" & vbCrLf &
                            "q" & vbCrLf &
                            w & " 0 0 " & h & " 0 0 cm" & vbCrLf &
                            "/Im1 Do" & vbCrLf &
                            "Q" & vbCrLf

        off.Add(out.Position)
        WriStr(off.Count & " 0 obj <</Length " & (contents.Length - 2) & ">>stream" & contents &
               "endstream" & vbCrLf &
               "endobj" & vbCrLf)


        off.Add(out.Position)
        WriStr(off.Count & " 0 obj <</Name /Im1" & "/Type /XObject" & vbCrLf &
               "/Subtype /Image" & vbCrLf &
               "/Width " & iw.ToString & "/Height " & ih.ToString & "/Length 5 0 R" & vbCrLf &
               "/Filter /DCTDecode" & vbCrLf &
               "/ColorSpace /DeviceRGB" & vbCrLf &
               "/BitsPerComponent 8" & vbCrLf &
               ">>" & _
               " stream" & vbCrLf)

        ' len marks where the JPEG bytes start. After the copy it holds their count, which object
        ' 5 carries for the /Length 5 0 R reference in object 4.
        Dim len As Long = out.Position
        Dim bufsize As Integer = 1024
        Dim imgStream As FileStream = File.Open(imgFile, FileMode.Open)
        Dim buf(bufsize - 1) As Byte
        Dim readCount As Integer = imgStream.Read(buf, 0, bufsize)
        While (readCount > 0)
            out.Write(buf, 0, readCount)
            readCount = imgStream.Read(buf, 0, bufsize)
        End While
        imgStream.Close()
        len = out.Position - len
        Me.WriStr(vbCrLf)
        Me.WriStr("endstream" & vbCrLf)
        Me.WriStr("endobj" & vbCrLf)
        off.Add(out.Position)

        Me.WriStr(off.Count & " 0 obj " & len.ToString & " endobj" & vbCrLf & "")

        off.Add(out.Position)
        Me.WriStr(off.Count & " 0 obj <<" & vbCrLf &
               "/Type /Page" & vbCrLf &
               "/Parent 2 0 R" & vbCrLf &
               "/MediaBox [0 0 " & w & " " & h & "]" & vbCrLf &
               "/Resources<<  /ProcSet [/PDF /ImageC]" & vbCrLf &
               " /XObject <</Im1 4 0 R >>  >>" & vbCrLf &
               "/Contents 3 0 R" & vbCrLf &
               ">>" & vbCrLf &
               "endobj" & vbCrLf)



        Dim xref As Long = out.Position
        Me.WriStr("xref" & vbCrLf)
        ' The table covers object 0, the head of the free list, plus the six objects, so it has
        ' off.Count + 1 entries.
        Me.WriStr("0 " & (off.Count + 1).ToString & vbCrLf)
        Me.WriStr("0000000000 65535 f" & vbCrLf & "")
        For Each lo As Object In off
            ' Adding 10000000000 and dropping the leading 1 zero-pads the offset to ten digits, so
            ' 1234 becomes 0000001234.
            Me.WriStr(((10000000000 + lo).ToString.Substring(1) & " 00000 n" & vbCrLf & ""))
        Next
        Me.WriStr("trailer" & vbCrLf)
        ' startxref gives the byte offset where the xref keyword starts.
        Me.WriStr("<<" & vbCrLf &
                  "  /Size " & (off.Count + 1).ToString & vbCrLf &
                  "  /Root 1 0 R" & vbCrLf &
                  ">>" & vbCrLf &
                  "startxref" & vbCrLf &
                  xref.ToString & vbCrLf & "%%EOF")
        out.Close()
        Return pdfFile
    End Function
End Class
