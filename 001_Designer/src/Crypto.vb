Imports System.Text
Imports System.Security.Cryptography
Public Class Crypto
    ''' <summary>
    ''' Hashes Pass with MD5 into a 16-byte key and encrypts B in place with Rijndael in ECB mode,
    ''' using the default 128-bit block and PKCS7 padding. Output grows to the next multiple of 16,
    ''' so 10 bytes become 16. On failure B is left unchanged.
    ''' </summary>
    Shared Function tryEncryptBytes(ByRef B() As Byte, ByVal Pass As String) As Boolean
        Try
            Dim HexCrypt As MD5CryptoServiceProvider = New MD5CryptoServiceProvider
            Dim KEY_192() As Byte = HexCrypt.ComputeHash(ASCIIEncoding.ASCII.GetBytes(Pass))
            Dim MyCrypt As ICryptoTransform = New RijndaelManaged With {.Mode = CipherMode.ECB, _
            .Key = KEY_192}.CreateEncryptor()

            B = MyCrypt.TransformFinalBlock(B, 0, B.Length)

            Return True
        Catch ex As Exception
            LastErr = ex.ToString
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Mirror of tryEncryptBytes. The input must be a multiple of 16 bytes with valid padding,
    ''' otherwise it returns False with B untouched.
    ''' </summary>
    Shared Function tryDecryptBytes(ByRef B() As Byte, ByVal Pass As String) As Boolean
        Try
            Dim HexCrypt As MD5CryptoServiceProvider = New MD5CryptoServiceProvider
            Dim KEY_192() As Byte = HexCrypt.ComputeHash(ASCIIEncoding.ASCII.GetBytes(Pass))
            Dim MyCrypt As ICryptoTransform = New RijndaelManaged With {.Mode = CipherMode.ECB, _
            .Key = KEY_192}.CreateDecryptor()

            B = MyCrypt.TransformFinalBlock(B, 0, B.Length)
            Return True
        Catch ex As Exception
            LastErr = ex.ToString
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Text of the most recent exception from either method, shared by all callers.
    ''' </summary>
    Shared LastErr As String
End Class
