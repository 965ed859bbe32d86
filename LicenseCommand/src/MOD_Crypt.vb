Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Encrypts strings to Base64 text and back with AES, deriving key and IV from the module password
''' reversed by RString, so CryptText and DecryptText must derive identically to round-trip. Each
''' call builds its own provider and derivation, sharing no state.
''' </summary>
Module MOD_Crypt
    Private Const Password As String = "PASSWORD_PLACEHOLDER"
    Public Function CryptText(PlainText As String) As String
        Dim passwd As String = RString(Password)
        Dim aesProvider As New AesManaged
        Dim PlainBytes As Byte()
        Dim SaltBytes As Byte() = {0, 0, 0, 0, 0, 0, 0, 0}
        Dim key As Rfc2898DeriveBytes = New Rfc2898DeriveBytes(passwd, SaltBytes)

        ' Key then IV come from one derivation stream in this order; changing the order in only
        ' one function breaks decryption.
        aesProvider.Key = key.GetBytes(aesProvider.Key.Length)
        aesProvider.IV = key.GetBytes(aesProvider.IV.Length)

        Dim Ms As MemoryStream = New MemoryStream
        Dim cs As CryptoStream = New CryptoStream(Ms,
            aesProvider.CreateEncryptor,
            CryptoStreamMode.Write)

        PlainBytes = System.Text.Encoding.UTF8.GetBytes(PlainText)
        cs.Write(PlainBytes, 0, PlainBytes.Length)
        ' Closing writes the final padded block into Ms, so Ms must be read after this.
        cs.Close()
        CryptText = Convert.ToBase64String(Ms.ToArray())
    End Function

    Public Function DecryptText(CryptedText As String) As String
        Dim passwd As String = RString(Password)
        Dim aesProvider As New AesManaged
        Dim CryptBytes As Byte()
        Dim SaltBytes As Byte() = {0, 0, 0, 0, 0, 0, 0, 0}
        Dim key As Rfc2898DeriveBytes = New Rfc2898DeriveBytes(passwd, SaltBytes)

        aesProvider.Key = key.GetBytes(aesProvider.Key.Length)
        aesProvider.IV = key.GetBytes(aesProvider.IV.Length)

        Dim Ms As MemoryStream = New MemoryStream
        Dim cs As CryptoStream = New CryptoStream(Ms,
            aesProvider.CreateDecryptor,
            CryptoStreamMode.Write)
        Try
            CryptBytes = Convert.FromBase64String(CryptedText)
            cs.Write(CryptBytes, 0, CryptBytes.Length)
            cs.Close()
            DecryptText = System.Text.Encoding.UTF8.GetString(Ms.ToArray)
        Catch
            ' Invalid Base64 or a padding failure at Close returns this mask instead of throwing.
            DecryptText = "*****"
        End Try
    End Function

    Private Function RString(StrIn As String) As String
        Dim n As Integer
        Dim Sl As Integer
        RString = ""
        Sl = StrIn.Length
        ' For "abc", n=1 takes index 2 and n=3 takes index 0, giving "cba".
        For n = 1 To Sl
            RString = RString + StrIn(Sl - n)
        Next
    End Function
End Module
