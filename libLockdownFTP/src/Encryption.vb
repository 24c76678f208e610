Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

Public Class Encryption
    Public Shared Function Encrypt(ByVal strText As String, ByVal strEncrKey As String) As String
        Dim byKey() As Byte = {}
        Dim IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}

        ' DES takes an 8-byte key, so only the first 8 characters are used; a shorter key, or
        ' characters that encode to more than one UTF-8 byte, give a different length and
        ' CreateEncryptor throws.
        byKey = System.Text.Encoding.UTF8.GetBytes(Left(strEncrKey, 8))

        Dim inputBytes() As Byte = Encoding.UTF8.GetBytes(strText)
        Dim des As New DESCryptoServiceProvider
        Dim ms As New MemoryStream
        Dim cs As New CryptoStream(ms, des.CreateEncryptor(byKey, IV), CryptoStreamMode.Write)
        cs.Write(inputBytes, 0, inputBytes.Length)
        cs.FlushFinalBlock()
        ' The result is the Base64 text of the padded ciphertext, whose length is a multiple of 8
        ' bytes; for example 5 input bytes give 8 bytes, which is 12 Base64 characters.
        Encrypt = Convert.ToBase64String(ms.ToArray)
    End Function

    ''' <summary>
    ''' Decryption only succeeds with the same 8-character key prefix and the same IV that Encrypt
    ''' used.
    ''' </summary>
    Public Shared Function Decrypt(ByVal strText As String, ByVal sDecrKey As String) As String
        Dim byKey() As Byte = {}
        Dim IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}
        Dim inputBytes() As Byte = New Byte(strText.Length) {}

        Try
            byKey = System.Text.Encoding.UTF8.GetBytes(Left(sDecrKey, 8))

            Dim des As New DESCryptoServiceProvider
            inputBytes = Convert.FromBase64String(strText)
            Dim ms As New MemoryStream
            Dim cs As New CryptoStream(ms, des.CreateDecryptor(byKey, IV), CryptoStreamMode.Write)

            cs.Write(inputBytes, 0, inputBytes.Length)
            cs.FlushFinalBlock()

            Dim encoding As System.Text.Encoding = System.Text.Encoding.UTF8
            Decrypt = encoding.GetString(ms.ToArray)

        Catch ex As Exception
            ' Any exception, such as invalid Base64 or a padding error, is swallowed and yields an
            ' empty string, the same result as decrypting an encrypted empty string.
            Decrypt = String.Empty
        End Try
    End Function
End Class
