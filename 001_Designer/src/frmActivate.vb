''' <summary>
''' On load, creates an Activation tied to this form and checks the stored activation file. If the
''' check fails, the activation panel is built inside pan with a background image. Otherwise the
''' form is hidden and Principal is shown.
''' </summary>
Public Class frmActivate
    Dim activateSoftware As Activation

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim img As String = IO.Path.Combine(CurDir(), "sfondoblureg.png")

        activateSoftware = New Activation(Me)
        If Not activateSoftware.CheckActivationCode Then
            activateSoftware.CreateActivationPanel(pan)
            pan.BackgroundImage = Image.FromFile(img)
        Else
            Me.Hide()
            Principal.Show()

        End If


    End Sub

    Private Sub pan_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pan.Paint

    End Sub
End Class
