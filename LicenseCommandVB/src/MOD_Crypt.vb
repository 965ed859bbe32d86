Imports System.Text
Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Encrypts text with AES and decrypts it again, taking the key and IV from a PBKDF2 derivation of
''' the reversed module password. CryptText turns UTF-8 text into Base64 ciphertext, and DecryptText
''' undoes it. Both methods derive their keys in the same way, so their outputs round-trip.
''' </summary>
Module MOD_Crypt
    Private Const Password As String = "PASSWORD_PLACEHOLDER"

    Public Function CryptText(PlainText As String) As String
        Dim RPassword As String, Saltbyte() As Byte
        RPassword = RString(Password)
        Dim aes As New AesManaged()
        Saltbyte = New Byte() {0, 0, 0, 0, 0, 0, 0, 0}
        Dim rfc As New Rfc2898DeriveBytes(RPassword, Saltbyte)
        aes.Key = rfc.GetBytes(aes.Key.Length)
        ' The IV comes from the bytes that follow the key in the same derivation stream, so both
        ' methods must request the key first and the IV second.
        aes.IV = rfc.GetBytes(aes.IV.Length)
        Dim ms As New MemoryStream
        Dim cs As New CryptoStream(ms, aes.CreateEncryptor, CryptoStreamMode.Write)
        Dim enBytes As Byte()
        enBytes = Text.Encoding.UTF8.GetBytes(PlainText)
        cs.Write(enBytes, 0, enBytes.Length)
        ' Closing flushes the final padded block, so the memory stream is read only after this
        ' call.
        cs.Close()
        Return Convert.ToBase64String(ms.ToArray)
    End Function

    Public Function DecryptText(CryptedText As String) As String
        Dim RPassword As String, Saltbyte() As Byte
        RPassword = RString(Password)
        Dim aes As New AesManaged()
        Saltbyte = New Byte() {0, 0, 0, 0, 0, 0, 0, 0}
        Dim rfc As New Rfc2898DeriveBytes(RPassword, Saltbyte)
        aes.Key = rfc.GetBytes(aes.Key.Length)
        aes.IV = rfc.GetBytes(aes.IV.Length)
        Dim ms As New MemoryStream
        Dim cs As New CryptoStream(ms, aes.CreateDecryptor, CryptoStreamMode.Write)
        Dim deBytes As Byte()
        Try
            deBytes = Convert.FromBase64String(CryptedText)
            cs.Write(deBytes, 0, deBytes.Length)
            cs.Close()
            Return Text.Encoding.UTF8.GetString(ms.ToArray)
        Catch
            ' Any failure, such as invalid Base64 or bad padding, returns this fixed marker
            ' instead of throwing.
            Return "*****"
        End Try
    End Function

    Private Function RString(StrIn As String) As String
        Dim hilf As String = ""
        Dim LenI As Integer = StrIn.Length

        For i = 1 To LenI
            ' For example, with "abc", i=1 appends index 2 'c', and the result is "cba".
            hilf &= StrIn(LenI - i)
        Next
        Return hilf
    End Function

End Module
