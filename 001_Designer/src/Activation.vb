Imports System.Drawing
Imports System.IO
Imports System.Net.Mail
Public Class Activation
    Dim currDir As String = CurDir()
    Dim szFile As String = currDir & "\Security\Activation.sec"
    Dim szFileSendMail As String = currDir & "\SendMail.exe"
    ''' <summary>
    ''' Passphrase handed to Crypto both when the activation file is written and when it is read
    ''' back; both sides must use the same value or the stored file will not decrypt.
    ''' </summary>
    Dim key As String = "ACTIVATION_KEY_PLACEHOLDER"
    Dim szLine As String
    ''' <summary>
    ''' Holds the pin. GetPinCode sets it, Conferma compares it with the typed pin, and
    ''' CreateFileAcivation appends it to the machine name. It stays Nothing until the first Get
    ''' codice click.
    ''' </summary>
    Dim strRandomNumer As String
    ''' <summary>
    ''' Paths are built from the process's current directory when the object is created, so they
    ''' follow the working directory rather than the executable's folder.
    ''' </summary>
    Dim btnConfirm As Button
    Dim btnGetCode As Button
    Dim btnCancel As Button
    Dim txtEmail As TextBox
    Dim txtPinCode As TextBox
    Dim lblEmail As Label
    Dim lblPinCode As Label
    Dim lblMessage As Label
    ''' <summary>
    ''' Form hidden once activation succeeds.
    ''' </summary>
    Dim frm As Form
    Dim iRetVal As Integer

    Public Sub New(ByVal _frm As Form)
        frm = _frm
    End Sub

    ''' <summary>
    ''' Reads the whole file and joins its lines without their line breaks. It turns the text into
    ''' bytes with the Default encoding and decrypts them in place. If decryption fails, bytes stays
    ''' as it was read, because Crypto only reassigns it on success. Any exception returns False,
    ''' for example a missing file or a decrypted text shorter than the machine name.
    ''' </summary>
    Public Function CheckActivationCode()
        Try

            Dim s As String = ""
            Dim bytes() As Byte
            Dim fr As New System.IO.StreamReader(szFile)
            szLine = fr.ReadLine()
            While szLine IsNot Nothing
                s += szLine
                szLine = fr.ReadLine()
            End While

            bytes = System.Text.Encoding.Default.GetBytes(s)

            Crypto.tryDecryptBytes(bytes, key)

            Dim retVal = System.Text.Encoding.Default.GetString(bytes)
            fr.Close()

            ' The check looks only at the prefix. With machine name "PC01", the text "PC011027"
            ' passes and whatever follows the name is ignored.
            If retVal.Substring(0, System.Environment.MachineName.Length) = System.Environment.MachineName Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Draws four random bytes and shifts away the low 8 bits, leaving a 24-bit integer, then
    ''' divides by 2^24 to get a value in [0, 1). For example, 0xFFFFFFFF becomes 16777215 /
    ''' 16777216, about 0.99999994.
    ''' </summary>
    Private Shared Function SecureRnd() As Single
        Dim buf(3) As Byte
        Using rng As New System.Security.Cryptography.RNGCryptoServiceProvider
            rng.GetBytes(buf)
        End Using
        Return CSng((BitConverter.ToUInt32(buf, 0) >> 8) / 16777216.0)
    End Function

    ''' <summary>
    ''' Each Int(20 * SecureRnd()) gives 0 to 19. With Option Strict Off, String + Integer converts
    ''' the string to Double and adds, so the parts are summed rather than concatenated. The result
    ''' is 2m plus five values, between 0 and 2093. Example: m = 500 and parts 10, 5, 3, 7, 2 give
    ''' 510, then 515, then 1018 (adding 503), then 1025, then "1027".
    ''' </summary>
    Public Function GetRandomNumber() As String
        Dim n As Integer
        Dim m As Integer
        m = Date.Now.Millisecond
        n = Int(20 * SecureRnd() + m)
        strRandomNumer = n
        n = Int(20 * SecureRnd())
        strRandomNumer += n
        n = Int(20 * SecureRnd())
        strRandomNumer += n + m
        n = Int(20 * SecureRnd())
        strRandomNumer += n
        n = Int(20 * SecureRnd())
        strRandomNumer += n
        Return strRandomNumer
    End Function

    ''' <summary>
    ''' Writes the machine name followed by the pin and CRLF, encrypted with the same key
    ''' CheckActivationCode uses. FileMode.Create overwrites any earlier file. Any exception returns
    ''' False, including a missing Security folder, which Conferma creates first.
    ''' </summary>
    Private Function CreateFileAcivation() As Boolean
        Try
            Dim fs As New System.IO.FileStream(szFile, IO.FileMode.Create)
            Dim w As New System.IO.StreamWriter(fs)
            szLine = System.Environment.MachineName + strRandomNumer & vbCrLf
            Dim bytes() As Byte
            bytes = System.Text.Encoding.Default.GetBytes(szLine)
            Crypto.tryEncryptBytes(bytes, key)
            szLine = System.Text.Encoding.Default.GetString(bytes)
            w.Write(szLine, szLine.Length)

            w.Close()

        Catch ex As Exception

            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Builds a 600x250 panel centred in parent, with Security.jpg as its background. It adds the
    ''' email box with a Get codice button beside it, the pin box, and Ok and Annulla at the bottom,
    ''' then wires their Click handlers. Image.FromFile throws if the picture is absent.
    ''' </summary>
    Public Sub CreateActivationPanel(ByRef parent As Panel)
        Dim p As New Panel
        Dim img As String = IO.Path.Combine(CurDir(), "Security.jpg")
        Dim fnt As New Font("Arial", 12)
        Dim fnts As New Font("Arial", 10)
        lblMessage = New Label
        lblMessage.Width = 100
        lblMessage.ForeColor = Color.Red
        lblMessage.BackColor = Color.Transparent
        lblMessage.Font = fnt
        p.Width = 600
        p.Height = 250
        p.BackgroundImage = Image.FromFile(img)
        ' Example: a parent of 800x600 places the panel at (100, 175).
        p.Location = New Point((parent.Width - p.Width) / 2, (parent.Height - p.Height) / 2)

        btnConfirm = New Button
        btnConfirm.Text = "Ok"
        btnConfirm.Width = 70
        btnConfirm.Height = 40

        btnCancel = New Button
        btnCancel.Text = "Annulla"
        btnCancel.Width = btnConfirm.Width + 10
        btnCancel.Height = btnConfirm.Height

        lblEmail = New Label
        lblEmail.Font = fnt
        lblEmail.BackColor = Color.Transparent
        lblEmail.ForeColor = Color.White
        lblEmail.Text = "Email"

        lblPinCode = New Label
        lblPinCode.Font = fnt
        lblPinCode.BackColor = Color.Transparent
        lblPinCode.ForeColor = Color.White
        lblPinCode.Text = "Pin Code"

        txtEmail = New TextBox
        txtEmail.Font = fnt
        txtEmail.Width = 250
        txtEmail.TabIndex = 0

        txtPinCode = New TextBox
        txtPinCode.Font = fnt
        txtPinCode.TabIndex = 1
        txtPinCode.Width = txtEmail.Width

        ' (600 - 2 * 80) / 3 is about 146.67, so Cancel sits at 147 when assigned to the Integer
        ' Left.
        btnCancel.Left = (p.Width - btnCancel.Width * 2) / 3
        btnCancel.BackColor = Color.White

        ' 250 - (40 + 5) = 205, which keeps both buttons 5 pixels above the panel's bottom edge.
        btnConfirm.Top = p.Height - (btnConfirm.Height + 5)
        btnConfirm.BackColor = Color.White
        btnConfirm.Font = fnts
        btnConfirm.Cursor = Cursors.Hand
        ' 70 + 146.67 * 2 is about 363.33, so Ok lands at 363.
        btnConfirm.Left = btnConfirm.Width + ((p.Width - btnCancel.Width * 2) / 3) * 2
        btnCancel.Top = btnConfirm.Top
        btnCancel.Cursor = Cursors.Hand
        btnCancel.Font = fnts

        ' (600 - 250) / 2 = 175. Every label and text box shares this left edge.
        lblEmail.Left = (p.Width - txtEmail.Width) / 2
        txtEmail.Left = lblEmail.Left

        lblPinCode.Left = lblEmail.Left
        txtPinCode.Left = lblEmail.Left

        lblEmail.Top = 50
        txtEmail.Top = lblEmail.Top + lblEmail.Height


        lblPinCode.Top = txtEmail.Top + txtEmail.Height + 20
        txtPinCode.Top = lblPinCode.Top + lblPinCode.Height

        btnGetCode = New Button
        btnGetCode.Width = 70
        btnGetCode.Cursor = Cursors.Hand

        btnGetCode.Height = txtEmail.Height
        btnGetCode.BackColor = Color.White
        btnGetCode.Text = "Get codice"
        ' The button sits just right of the email box, at 175 + 250 + 2 = 427.
        btnGetCode.Left = txtEmail.Left + txtEmail.Width + 2
        btnGetCode.Top = txtEmail.Top

        AddHandler btnCancel.Click, AddressOf Annulla
        AddHandler btnConfirm.Click, AddressOf Conferma
        AddHandler btnGetCode.Click, AddressOf GetPinCode

        p.Controls.Add(btnConfirm)
        p.Controls.Add(btnCancel)
        p.Controls.Add(lblEmail)
        p.Controls.Add(lblPinCode)
        p.Controls.Add(txtEmail)
        p.Controls.Add(txtPinCode)
        p.Controls.Add(btnGetCode)
        p.Controls.Add(lblMessage)
        p.BringToFront()
        p.Visible = True
        parent.Controls.Add(p)
        txtEmail.Select()


    End Sub

    ''' <summary>
    ''' Relies on the MailAddress constructor throwing on malformed input. That constructor also
    ''' accepts display-name forms, which GetPinCode filters out separately.
    ''' </summary>
    Public Function IsValidEmailFormat(ByVal s As String) As Boolean
        Try
            Dim addr As System.Net.Mail.MailAddress = New System.Net.Mail.MailAddress(s)
        Catch
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' End terminates the whole application at once.
    ''' </summary>
    Private Sub Annulla(ByVal sender As Object, ByVal e As System.EventArgs)
        End
    End Sub

    ''' <summary>
    ''' Validates the email and puts any error in the red label below the email field. It then
    ''' stores a new pin and launches SendMail.exe with the address and pin as command-line
    ''' arguments. Shell returns without waiting for the program.
    ''' </summary>
    Private Sub GetPinCode(ByVal sender As Object, ByVal e As System.EventArgs)
        lblMessage.Text = ""
        If txtEmail.Text.Trim = "" Then
            lblMessage.Left = txtEmail.Left
            lblMessage.Top = txtEmail.Top + txtEmail.Height
            lblMessage.Text = "Email obbligatoria "
            txtEmail.Select()
            Exit Sub
        Else
            If Not IsValidEmailFormat(txtEmail.Text.Trim) OrElse txtEmail.Text.Trim.Any(Function(c) Char.IsWhiteSpace(c) OrElse c = """"c) Then
                lblMessage.Text = "Email non valida "
                lblMessage.Left = txtEmail.Left
                lblMessage.Top = txtEmail.Top + txtEmail.Height
                txtEmail.Select()
                Exit Sub
            End If
        End If

        ' Each click replaces the previous pin, so only the most recently sent pin is accepted.
        strRandomNumer = GetRandomNumber()
        Shell(szFileSendMail & " " & txtEmail.Text.Trim & " " & strRandomNumer, AppWinStyle.MaximizedFocus)

    End Sub

    Private Sub Conferma(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The pin is compared exactly, without trimming the typed text. The Trim test rejects the
        ' case where no pin was generated: a Nothing string compares equal to an empty text box,
        ' and Trim(Nothing) gives "".
        If strRandomNumer = txtPinCode.Text And Trim(strRandomNumer) <> "" Then
            ' Dir returns "" when the folder does not exist.
            If Dir(currDir & "\Security", FileAttribute.Directory) = "" Then
                MkDir(currDir & "\Security")
            End If
            ' If writing the file fails, the panel stays open and no message is shown.
            If CreateFileAcivation() Then
                frm.Hide()
                Principal.Show()
            End If
        Else
            lblMessage.Text = "Inserice Codice pin valido"
            lblMessage.Left = txtPinCode.Left
            lblMessage.Top = txtPinCode.Top + txtPinCode.Height
            txtPinCode.Select()
        End If
    End Sub

End Class
