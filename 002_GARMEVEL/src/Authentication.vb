Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' The cipher of the two-step handshake, used the same way by both ends of the link. A message is
''' encrypted with AES under the given key and IV texts and travels as base 64, so it can stand as
''' the inner text of an Action element.
''' </summary>
Public Class Authentication

    Private Const _characters As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789"

    ''' <summary>
    ''' 32 random letters and digits, safe to place in XML as they are.
    ''' </summary>
    Public Shared Function generateRandomString() As String
        Dim bytes(31) As Byte
        Using rng As New RNGCryptoServiceProvider
            rng.GetBytes(bytes)
        End Using
        Dim result As New StringBuilder
        For Each b In bytes
            result.Append(_characters(b Mod _characters.Length))
        Next
        Return result.ToString
    End Function

    Public Shared Function encypt_string(key As String, iv As String, text As String) As String
        Using aes As Aes = createCipher(key, iv)
            Using encryptor As ICryptoTransform = aes.CreateEncryptor()
                Dim plain As Byte() = Encoding.UTF8.GetBytes(text)
                Return Convert.ToBase64String(encryptor.TransformFinalBlock(plain, 0, plain.Length))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Decrypts text made by encypt_string and returns it as an XML document, so a path such as
    ''' "AUTH/SrcTRANSYT" reads from its root element. A wrong key or damaged text throws.
    ''' </summary>
    Public Shared Function decypt_xnode(key As String, iv As String, text As String) As Xml.XmlNode
        Using aes As Aes = createCipher(key, iv)
            Using decryptor As ICryptoTransform = aes.CreateDecryptor()
                Dim cipher As Byte() = Convert.FromBase64String(text.Trim)
                Dim document As New Xml.XmlDocument
                document.LoadXml(Encoding.UTF8.GetString(decryptor.TransformFinalBlock(cipher, 0, cipher.Length)))
                Return document
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The key and IV texts are hashed to the sizes AES needs: SHA-256 gives the 32-byte key and
    ''' MD5 the 16-byte IV.
    ''' </summary>
    Private Shared Function createCipher(key As String, iv As String) As Aes
        Dim aes As Aes = Aes.Create()
        Using sha As SHA256 = SHA256.Create()
            aes.Key = sha.ComputeHash(Encoding.UTF8.GetBytes(key))
        End Using
        Using md5 As MD5 = MD5.Create()
            aes.IV = md5.ComputeHash(Encoding.UTF8.GetBytes(iv))
        End Using
        aes.Mode = CipherMode.CBC
        aes.Padding = PaddingMode.PKCS7
        Return aes
    End Function
End Class
