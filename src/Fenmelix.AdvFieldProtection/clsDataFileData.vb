''' <summary>
''' Data.dat for one database: the schemes and the password. The file is an IniReader document;
''' each scheme's lists stand in the sections named after ProtectType, keyed "database|scheme",
''' items separated by "|", and its Edit-menu option in the Scheme section.
''' </summary>
Public Class clsDataFileData
    Public Enum ProtectType
        Full
        Init
        Tabs
        ExpoCtrlFull
        ExpoCtrlInit
    End Enum

    Private m_Ini As IniReader
    Private m_sDBName As String
    Public FileLocation As String
    ''' <summary>Plain in memory, stored encrypted.</summary>
    Public Password As String
    ''' <summary>
    ''' Scheme name to an array of the five lists, in ProtectType order, then the Edit-menu option.
    ''' </summary>
    Public SchemesData As New Hashtable

    Public Sub New(ByVal FileLocation As String, ByVal DBName As String)
        Me.FileLocation = FileLocation
        m_Ini = New IniReader(FileLocation)
        m_sDBName = DBName
        Password = Crypto.DecryptString(m_Ini.GetKeyValue("Password", DBName))
        For Each sKey As String In m_Ini.GetKeys("Scheme")
            If sKey.StartsWith(DBName & "|") Then
                Dim Lists(5) As Object
                For t As Integer = ProtectType.Full To ProtectType.ExpoCtrlInit
                    Lists(t) = New ArrayList(m_Ini.GetKeyValue(CType(t, ProtectType).ToString, sKey).Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries))
                Next
                Lists(5) = CBool(m_Ini.GetKeyValue("Scheme", sKey))
                SchemesData(sKey.Substring(DBName.Length + 1)) = Lists
            End If
        Next
    End Sub

    ''' <summary>A new list each call; empty for an unknown scheme.</summary>
    Public Function GetItemsToProtect(ByVal Scheme As String, ByVal Type As ProtectType) As ArrayList
        If Scheme Is Nothing OrElse Not SchemesData.ContainsKey(Scheme) Then Return New ArrayList
        Return New ArrayList(CType(SchemesData(Scheme)(Type), ArrayList))
    End Function

    Public Function IsMenuHide(ByVal Scheme As String) As Boolean
        If Scheme Is Nothing OrElse Not SchemesData.ContainsKey(Scheme) Then Return False
        Return SchemesData(Scheme)(5)
    End Function

    Public Sub AddScheme(ByVal Name As String, ByVal Full As ArrayList, ByVal Init As ArrayList, ByVal Tabs As ArrayList, ByVal ExpoCtrlFull As ArrayList, ByVal ExpoCtrlInit As ArrayList, ByVal MenuHide As Boolean)
        SchemesData(Name) = New Object() {New ArrayList(Full), New ArrayList(Init), New ArrayList(Tabs), New ArrayList(ExpoCtrlFull), New ArrayList(ExpoCtrlInit), MenuHide}
    End Sub

    Public Sub RemoveScheme(ByVal Name As String)
        SchemesData.Remove(Name)
    End Sub

    Public Sub Save()
        For Each sSection As String In New String() {"Scheme", "Full", "Init", "Tabs", "ExpoCtrlFull", "ExpoCtrlInit"}
            For Each sKey As String In m_Ini.GetKeys(sSection)
                If sKey.StartsWith(m_sDBName & "|") Then m_Ini.DeleteKey(sSection, sKey)
            Next
        Next
        For Each de As DictionaryEntry In SchemesData
            Dim sKey As String = m_sDBName & "|" & de.Key
            For t As Integer = ProtectType.Full To ProtectType.ExpoCtrlInit
                m_Ini.SetKeyValue(CType(t, ProtectType).ToString, sKey, String.Join("|", CType(de.Value(t), ArrayList).ToArray))
            Next
            m_Ini.SetKeyValue("Scheme", sKey, CStr(de.Value(5)))
        Next
        m_Ini.SetKeyValue("Password", m_sDBName, Crypto.EncryptString(Password), True)
    End Sub
End Class
