' Stand-in for the program's web API (replaces the vendor's sign-in/account server at ObjConMod.ApiUrl).
' Crypto: the program's request and reply bodies are Base64 of AES (Rijndael, 128-bit block) CBC with
' PKCS7 padding; the key is PasswordDeriveBytes(passphrase, ASCII(salt), "SHA1", 1).GetBytes(32) and the
' IV is ASCII "@1B2c3D4e5F6g7H8", the text UTF-8 (as ObjConMod.EncryptWithKey / DecryptWithKey do).
Imports System.Security.Cryptography
Imports System.Text

Public Module Crypto
    Public Passphrase As String = "YOUR_ENCRYPTION_KEY"
    Public Salt As String = "YOUR_SALT_VALUE"
    Private Const InitVector As String = "@1B2c3D4e5F6g7H8"

    Private Function NewCipher() As RijndaelManaged
        Dim cipher As New RijndaelManaged()
        cipher.Mode = CipherMode.CBC
        cipher.Padding = PaddingMode.PKCS7
        cipher.Key = New PasswordDeriveBytes(Passphrase, Encoding.ASCII.GetBytes(Salt), "SHA1", 1).GetBytes(32)
        cipher.IV = Encoding.ASCII.GetBytes(InitVector)
        Return cipher
    End Function

    Public Function Encrypt(ByVal plain As String) As String
        Using cipher = NewCipher(), transform = cipher.CreateEncryptor()
            Dim data As Byte() = Encoding.UTF8.GetBytes(plain)
            Return Convert.ToBase64String(transform.TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function

    ''' <summary>Throws on text that is not Base64 or not made with the same key.</summary>
    Public Function Decrypt(ByVal cipherText As String) As String
        ' A form decoder on the way may have turned '+' into a space; the program undoes it the same way.
        Dim data As Byte() = Convert.FromBase64String(cipherText.Trim().Replace(" ", "+"))
        Using cipher = NewCipher(), transform = cipher.CreateDecryptor()
            Return Encoding.UTF8.GetString(transform.TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function
End Module
