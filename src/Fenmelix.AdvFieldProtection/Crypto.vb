Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Encodes the protection password and the trial dates for storage. The same text always gives
''' the same Base64 result, so an encrypted text can also serve as a registry value name.
''' </summary>
Public Class Crypto
    Private Shared ReadOnly m_bKey() As Byte = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes("Fenmelix Advanced Field Protection"))

    Private Shared Function CreateAes() As Aes
        Dim a As Aes = Aes.Create()
        a.Key = m_bKey
        a.IV = MD5.Create().ComputeHash(m_bKey)
        Return a
    End Function

    ''' <summary>"" stays "".</summary>
    Public Shared Function EncryptString(ByVal Text As String) As String
        If Text = "" Then Return ""
        Dim b() As Byte = Encoding.UTF8.GetBytes(Text)
        Return Convert.ToBase64String(CreateAes().CreateEncryptor().TransformFinalBlock(b, 0, b.Length))
    End Function

    Public Shared Function DecryptString(ByVal Text As String) As String
        If Text = "" Then Return ""
        Dim b() As Byte = Convert.FromBase64String(Text)
        Return Encoding.UTF8.GetString(CreateAes().CreateDecryptor().TransformFinalBlock(b, 0, b.Length))
    End Function
End Class
