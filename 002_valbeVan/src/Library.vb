' Turns each readable file in a folder into an 80-pixel thumbnail in a two-column grid, and lets
' the user drag one onto the drawing panel of a Principal form, where it becomes an image entry in
' the designer's draw list. Load must run first, since it stores the form and hooks both the
' form's drop events and each thumbnail's mouse events. A press records the drawing panel's scroll
' offsets, the first move starts a copy drag of the bitmap, and the drop builds the entry from
' that bitmap and those offsets.
Imports System.Windows.Forms

Public Class Library

    Private pParent As Panel
    ''' <summary>
    ''' Holds the thumbnail being built in Load, then the one last pressed, whose image MouseMove
    ''' drags.
    ''' </summary>
    Private pPicture As PictureBox
    Private pPictDrag As PictureBox
    Private nCount As Integer
    Private bDown As Boolean
    Private source As Principal
    Private HscrollX As Integer = 0
    Private VscrollY As Integer = 0
    ''' <summary>
    ''' Cleared by each press and set once a drop is handled, so one press adds at most one image.
    ''' </summary>
    Private endDrag As Boolean


    Public Sub Load(ByVal _source As Principal, ByVal panMenu As Panel, ByVal imageDirectory As String)

        panMenu.BackColor = Color.White
        panMenu.AutoScroll = True

        source = _source

        source.AllowDrop = True
        AddHandler source.DragEnter, AddressOf DragEnter
        AddHandler source.DragDrop, AddressOf DragDrop

        Dim f As String
        Dim i, l As Integer

        i = 0
        l = 0

        For Each f In My.Computer.FileSystem.GetFiles(imageDirectory)
            ' A file that Image.FromFile cannot read does not stop the loop; it gets no thumbnail
            ' and the loop goes on with the next file.
            On Error Resume Next
            pPicture = New PictureBox

            pPicture.Height = 80
            pPicture.Width = 80
            pPicture.Image = Image.FromFile(f)
            ' A skipped file leaves i and l unchanged, so it leaves no gap in the grid.
            If pPicture.Image Is Nothing Then Continue For
            pPicture.SizeMode = PictureBoxSizeMode.StretchImage

            ' Cells are 90 pixels apart: the third readable file gets i 0 and l 1, so Top 100 and
            ' Left 10.
            pPicture.Top = 10 + (l) * (pPicture.Height + 10)
            pPicture.Left = 10 + (i) * (pPicture.Width + 10)

            pPicture.AllowDrop = True
            AddHandler pPicture.MouseDown, AddressOf MouseDown
            AddHandler pPicture.MouseMove, AddressOf MouseMove

            If i < 1 Then
                i = i + 1
            Else
                i = 0
                l = l + 1
            End If
            pPicture.Visible = True

            panMenu.Controls.Add(pPicture)

        Next f
    End Sub

    Private Sub MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        On Error Resume Next
        HscrollX = source.DrawPan.HorizontalScroll.Value
        VscrollY = source.DrawPan.VerticalScroll.Value
        pPicture = CType(sender, PictureBox)
        bDown = True
        endDrag = False
    End Sub

    Private Sub MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' bDown is cleared on the first move, before the drag, so each press starts DoDragDrop
        ' only once, also where the drag's loop hands moves back to the picture.
        If bDown Then
            bDown = False
            pPicture.DoDragDrop(New DataObject(DataFormats.Bitmap, pPicture.Image), DragDropEffects.Copy)
        End If
    End Sub


    Private Sub DragEnter(ByVal sender As Object, ByVal e As DragEventArgs)

        ' Anything but a bitmap offered for copying gets no drop effect, so DragDrop is not raised
        ' for it.
        If (e.Data.GetDataPresent(DataFormats.Bitmap)) AndAlso _
            (e.AllowedEffect And DragDropEffects.Copy) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub


    Private Sub DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)

        Dim sourceImage As Bitmap
        Dim img As New ptObject

        sourceImage = CType(e.Data.GetData(DataFormats.Bitmap, True), Bitmap)

        If Not endDrag Then
            pPictDrag = New PictureBox
            pPictDrag.Image = sourceImage
            ' The drop point comes in screen coordinates and is taken into the drawing panel's.
            Dim drop As Point = source.DrawPan.PointToClient(New Point(e.X, e.Y))
            pPictDrag.Left = drop.X + HscrollX
            ' The drop point becomes the image's bottom-left corner: a drop at (100, 200) in the
            ' panel, with vertical scroll 50 and an 80-pixel-high image, gives Left 100 and Top
            ' 170.
            pPictDrag.Top = drop.Y + VscrollY - sourceImage.Height
            pPictDrag.Width = sourceImage.Width
            pPictDrag.Height = sourceImage.Height
            source.DrawPan.Controls.Add(pPictDrag)
            pPictDrag.BringToFront()

            img.name = "img" & source.objValbeVan.getObjCount
            img.X1 = New Point(pPictDrag.Left, pPictDrag.Top)
            img.bitmap = New Bitmap(pPictDrag.Image)
            img.X2 = New Point(img.X1.X + sourceImage.Width, pPictDrag.Top + sourceImage.Height)
            img.draw = Tipo_Object.Image
            img.brightness = 1.2F
            img.contrast = 1
            img.gamma = 1

            source.objValbeVan.lstDrawObject.Add(img)

            source.DrawPan.Controls.Remove(pPictDrag)
            pPictDrag = Nothing

            source.DrawPan.Invalidate()
            endDrag = True
        End If
    End Sub

End Class
