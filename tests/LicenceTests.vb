Imports Designer

''' <summary>
''' The licence screen's e-mail and PIN checks, through the activation panel's own controls.
''' </summary>
Public Class LicenceTests
    Private form As New Form
    ''' <summary>
    ''' The form is passed to Activation, while the panel receives the activation controls.
    ''' </summary>
    Private activation As New Activation(form)
    Private panel As New Panel With {.Width = 800, .Height = 400}

    Public Sub New()
        Home()
        activation.CreateActivationPanel(panel)
        form.Controls.Add(panel)
    End Sub

    ''' <summary>
    ''' Box 0 is the e-mail address and box 1 the PIN.
    ''' </summary>
    Private Function Box(ByVal index As Integer) As TextBox
        Return All(Of TextBox)(panel)(index)
    End Function

    ''' <summary>
    ''' The message for each button appears in the panel's last label, which is returned.
    ''' </summary>
    Private Function Press(ByVal caption As String) As String
        Click(All(Of Button)(panel).Single(Function(b) b.Text = caption))
        Return All(Of Label)(panel).Last().Text
    End Function

    <Fact>
    Public Sub GetCodiceChecksTheEmailThenRunsSendMail()
        ' The messages are compared exactly, trailing space included.
        Assert.Equal("Email obbligatoria ", Press("Get codice"))
        Box(0).Text = "not an address"
        Assert.Equal("Email non valida ", Press("Get codice"))
        Box(0).Text = "mario.rossi@example.com"
        ' A valid address must leave the message label empty.
        Assert.Equal("", Press("Get codice"))
    End Sub

    <Fact>
    Public Sub OkRefusesAWrongPin()
        Box(1).Text = "12345"
        ' A wrong PIN must show the refusal and leave no activation file behind.
        Assert.Equal("Inserice Codice pin valido", Press("Ok"))
        Assert.False(IO.File.Exists(IO.Path.Combine(CurDir(), "Security", "Activation.sec")))
    End Sub

    <Fact>
    Public Sub NoActivationWithoutTheFileOrWithOneForAnotherMachine()
        Dim file As String = IO.Path.Combine(CurDir(), "Security", "Activation.sec")
        IO.File.Delete(file)
        ' With no file, CheckActivationCode must report the program as not activated.
        Assert.False(CBool(activation.CheckActivationCode()))
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(file))
        ' A file written for another machine must not activate this one; Finally removes it even
        ' if the assert fails.
        IO.File.WriteAllText(file, "ANOTHER-MACHINE 12345")
        Try
            Assert.False(CBool(activation.CheckActivationCode()))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub
End Class
