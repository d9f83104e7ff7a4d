''' <summary>
''' Users.dat for one database: the scheme of each user, by display name, and the password. The
''' file is an IniReader document; entries are keyed "database|name", so other databases' entries
''' stay as they are when this one is saved.
''' </summary>
Public Class clsUserFileData
    Private m_Ini As IniReader
    Private m_sDBName As String
    Public UsersData As New Hashtable
    ''' <summary>Plain in memory, stored encrypted.</summary>
    Public Password As String

    Public Sub New(ByVal FileLocation As String, ByVal DBName As String)
        m_Ini = New IniReader(FileLocation)
        m_sDBName = DBName
        Password = Crypto.DecryptString(m_Ini.GetKeyValue("Password", DBName))
        For Each sKey As String In m_Ini.GetKeys("User")
            If sKey.StartsWith(DBName & "|") Then
                UsersData(sKey.Substring(DBName.Length + 1)) = m_Ini.GetKeyValue("User", sKey)
            End If
        Next
    End Sub

    Public Sub Save()
        For Each sKey As String In m_Ini.GetKeys("User")
            If sKey.StartsWith(m_sDBName & "|") Then m_Ini.DeleteKey("User", sKey)
        Next
        For Each de As DictionaryEntry In UsersData
            m_Ini.SetKeyValue("User", m_sDBName & "|" & de.Key, de.Value)
        Next
        m_Ini.SetKeyValue("Password", m_sDBName, Crypto.EncryptString(Password), True)
    End Sub
End Class
