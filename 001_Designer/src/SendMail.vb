Imports System.Net.Mail
Public Class SendMail
    Public Function CreateMailDialog() As Panel
        Dim retVal As Panel

        Return retVal

    End Function

    Public Sub Send()

    End Sub


End Class
