Imports System.Windows.Forms
Imports System.Drawing

Public Class Library

    Private pParent As Panel
    Private pPicture As PictureBox
    Private pPictDrag As PictureBox
    Private nCount As Integer
    Private bDown As Boolean
    Private source As Principal
    Private HscrollX As Integer = 0
    Private VscrollY As Integer = 0
    Private endDrag As Boolean = True

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Each call adds the drag handlers to source again. Thumbnails go two per row, 80 px with 10
    ''' px gaps: file n is at column n Mod 2, row n \ 2, so the third file sits at Left 10, Top 100.
    ''' </summary>
    Public Sub Load(_source As Principal, panMenu As Panel, imageDirectory As String)
        panMenu.BackColor = Color.White
        panMenu.AutoScroll = True
        Dim col As Integer = 0
        Dim row As Integer = 0
        source = _source
        source.AllowDrop = True
        AddHandler source.DragEnter, AddressOf DragEnter
        AddHandler source.DragDrop, AddressOf DragDrop

        For Each _file As String In My.Computer.FileSystem.GetFiles(imageDirectory)

            ' A file that fails to load gets no thumbnail and takes no place.
            On Error Resume Next
            pPicture = New PictureBox

            pPicture.Height = 80
            pPicture.Width = 80
            pPicture.Image = Bitmap.FromFile(_file)
            If pPicture.Image Is Nothing Then Continue For
            pPicture.SizeMode = PictureBoxSizeMode.StretchImage
            pPicture.Top = 10 + (row) * (pPicture.Height + 10)
            pPicture.Left = 10 + (col) * (pPicture.Width + 10)
            pPicture.AllowDrop = True

            AddHandler pPicture.MouseDown, AddressOf MouseDown
            AddHandler pPicture.MouseMove, AddressOf MouseMove

            If col < 1 Then
                col = col + 1
            Else
                col = 0
                row = row + 1
            End If

            pPicture.Visible = True
            panMenu.Controls.Add(pPicture)

        Next

    End Sub

    Private Sub MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        On Error Resume Next
        ' Scroll offsets are saved at press time and added to the drop position in DragDrop.
        HscrollX = source.Design.HorizontalScroll.Value
        VscrollY = source.Design.VerticalScroll.Value
        pPicture = CType(sender, PictureBox)

        bDown = True
        ' Re-arms DragDrop so each press adds at most one object.
        endDrag = False

    End Sub

    Private Sub MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)

        If bDown Then
            ' The drag starts on the first move after a press. bDown is cleared before it, so a
            ' press starts only one drag, also where the drag's loop hands moves back to the picture.
            bDown = False
            pPicture.DoDragDrop(New DataObject(DataFormats.Bitmap, pPicture.Image), DragDropEffects.Copy)
        End If

    End Sub

    Private Sub DragEnter(ByVal sender As Object, ByVal e As DragEventArgs)

        ' Only bitmap data offered for copy is accepted.
        If e.Data.GetDataPresent(DataFormats.Bitmap) AndAlso (e.AllowedEffect And DragDropEffects.Copy) <> 0 Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If


    End Sub

    Private Sub DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        Dim img As New ptObject
        Dim sourceImage As Bitmap
        sourceImage = CType(e.Data.GetData(DataFormats.Bitmap, True), Bitmap)
        If endDrag = False Then
            pPictDrag = New PictureBox
            pPictDrag.Image = sourceImage
            ' DragEventArgs X and Y are screen coordinates, taken into the canvas's own. Top is
            ' raised by the image height so the image's bottom edge sits at the pointer.
            Dim drop As Point = source.Design.PointToClient(New Point(e.X, e.Y))
            pPictDrag.Left = drop.X + HscrollX
            pPictDrag.Top = drop.Y + VscrollY - sourceImage.Height
            pPictDrag.Width = sourceImage.Width
            pPictDrag.Height = sourceImage.Height
            source.Design.Controls.Add(pPictDrag)
            pPictDrag.BringToFront()
            img.name = "img" & source.objDesigner.getObjCount
            img.X1 = New Point(pPictDrag.Left, pPictDrag.Top)
            ' The drawn object gets its own Bitmap copy, separate from the thumbnail's image.
            img.bitmap = New Bitmap(pPictDrag.Image)
            ' X2 is the bottom-right corner: X1 plus the image size.
            img.X2 = New Point(img.X1.X + sourceImage.Width, pPictDrag.Top + sourceImage.Height)
            img.draw = Tipo_Object.Image
            img.brightness = 1.2F
            img.contrast = 1
            img.gamma = 1
            source.objDesigner.lstDrawObject.Add(img)


            ' The temporary PictureBox only supplied the position. The object is drawn from
            ' lstDrawObject on the repaint that Invalidate requests.
            source.Design.Controls.Remove(pPictDrag)
            pPictDrag = Nothing
            source.Design.Invalidate()
            endDrag = True
        End If

    End Sub


End Class
