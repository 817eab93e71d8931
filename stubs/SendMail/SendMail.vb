' Stand-in for SendMail.exe, the outside program that mails the activation PIN to the e-mail
' address it is given. Like any licence stand-in it always refuses: it sends nothing, never shows
' or keeps the PIN, says so and exits with an error.
Module SendMail
    Function Main(ByVal args() As String) As Integer
        Console.Error.WriteLine("SendMail: there is no mail service here; nothing was sent.")
        Return 1
    End Function
End Module
