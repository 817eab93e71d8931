''' <summary>
''' Picks a brush texture: thumbnails of the pictures in the Brushes folder of the working
''' directory. A click sets _bitmap to that file and closes the form with OK; closing it otherwise
''' leaves _bitmap as it was.
''' </summary>
Public Class frmBrushes
    Inherits Form

    Public _bitmap As String

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Text = "Brushes"
        Dim pan As New FlowLayoutPanel
        pan.Dock = DockStyle.Fill
        pan.AutoScroll = True
        For Each file As String In IO.Directory.GetFiles(IO.Path.Combine(CurDir(), "Brushes"))
            Dim pic As New PictureBox
            pic.Image = Image.FromFile(file)
            pic.Tag = file
            pic.Size = New Size(64, 64)
            pic.SizeMode = PictureBoxSizeMode.StretchImage
            pic.BorderStyle = BorderStyle.FixedSingle
            pic.Cursor = Cursors.Hand
            AddHandler pic.Click, AddressOf Choose
            pan.Controls.Add(pic)
        Next
        Controls.Add(pan)
    End Sub

    Private Sub Choose(ByVal sender As Object, ByVal e As EventArgs)
        _bitmap = CStr(CType(sender, PictureBox).Tag)
        DialogResult = DialogResult.OK
    End Sub
End Class
