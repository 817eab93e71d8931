Imports Designer

''' <summary>
''' Tab Stampa: the drawing as a one-page PDF in Pdf\.
''' </summary>
Public Class PrintTests
    <Fact>
    Public Sub TheStampaTabMakesAPdfOfTheDrawingAndKeepsOnlyTheNewest()
        Dim p As Principal = Shown(New Principal)
        Dim folder As String = IO.Path.Combine(CurDir(), "Pdf")
        ' The Pdf folder is removed so the single PDF found later is the one made here.
        If IO.Directory.Exists(folder) Then IO.Directory.Delete(folder, True)
        p.nMode = Principal.RECTANGLE
        Drag(p.Design, 40, 40, 140, 100)
        ' The second tab is Stampa, and clicking it makes the PDF.
        Dim stampa As CTab = All(Of CTab)(p.PanelToolBar)(1)
        Click(stampa)
        Dim look As Reflection.FieldInfo = GetType(CTab).GetField("bitmap", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Raise(stampa, "OnPaint", New PaintEventArgs(stampa.CreateGraphics(), stampa.ClientRectangle))
        Dim painted As Color = CType(look.GetValue(stampa), Bitmap).GetPixel(stampa.Width - 4, 45)
        Raise(stampa, "OnMouseLeave", EventArgs.Empty)
        ' The pixel 4 pixels in from the tab's right edge, at y 45, must be unchanged after the
        ' mouse leaves.
        Assert.Equal(CType(look.GetValue(stampa), Bitmap).GetPixel(stampa.Width - 4, 45), painted)
        Dim first As String = IO.Directory.GetFiles(folder, "*.pdf").Single()
        Dim pdf As Byte() = IO.File.ReadAllBytes(first)
        ' Code page 28591 maps each byte to one character, so string positions equal byte offsets
        ' into pdf.
        Dim text As String = System.Text.Encoding.GetEncoding(28591).GetString(pdf)
        Dim bmp As Bitmap = p.objDesigner.getBitmap()
        ' The page is sized in points at 72 per 96 pixels, e.g. 800 pixels give 600; any decimal
        ' comma is turned into a point.
        Dim w As String = CStr(CDbl(bmp.Width * 72) / 96).Replace(",", "."), h As String = CStr(CDbl(bmp.Height * 72) / 96).Replace(",", ".")
        Assert.Contains("/MediaBox [0 0 " & w & " " & h & "]", text)
        Assert.Contains("/Width " & bmp.Width & "/Height " & bmp.Height, text)
        ' Adding 9 skips " stream" and CR LF to reach the first image byte, which must be the JPEG
        ' start marker FF D8.
        Dim jpeg As Integer = text.IndexOf(" stream" & vbCrLf) + 9
        Assert.Equal({&HFF, &HD8}, {pdf(jpeg), pdf(jpeg + 1)})
        Assert.True(text.IndexOf("endstream", jpeg) - jpeg > 100)
        ' The page tree must hold exactly one page, object 6.
        Assert.Contains("<</Type /Pages /Count 1/Kids [6 0 R]", text)
        Dim content As Integer = text.IndexOf(">>stream" & vbCrLf) + 10
        ' The length comes from the last "/Length " before the content stream, which begins 10
        ' bytes after ">>stream" plus CR LF; exactly that many bytes later, "endstream" must
        ' start.
        Dim length As Integer = CInt(text.Substring(text.LastIndexOf("/Length ", content) + 8).Split(">"c)(0))
        Assert.StartsWith("endstream", text.Substring(content + length))
        Dim browser As WebBrowser = p.stmPdf.acrobat
        ' The viewer must reach the bottom of its parent.
        Assert.Equal(browser.Parent.Height, browser.Bottom)
        ' After a pause of more than a second, a second PDF must replace the first: only one file
        ' remains, and its name differs.
        Threading.Thread.Sleep(1100)
        Click(stampa)
        Dim newest As String = IO.Directory.GetFiles(folder, "*.pdf").Single()
        Assert.NotEqual(first, newest)
        IO.Directory.Delete(folder, True)
        ' A file named Pdf stands where the folder is expected, so CreatePdf must throw.
        IO.File.WriteAllText(folder, "")
        Assert.ThrowsAny(Of Exception)(Function() New CreatePDF().CreatePdf(bmp))
        IO.File.Delete(folder)
        p.Close()
    End Sub
End Class
