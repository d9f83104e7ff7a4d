''' <summary>
''' A database file's path. CoreFileName, its name without folder and extension, is the database
''' name under which the settings are kept.
''' </summary>
Public Class FileInfoExt
    Private m_sPath As String

    Public Sub New(ByVal Path As String)
        m_sPath = Path
    End Sub

    Public ReadOnly Property CoreFileName() As String
        Get
            Return IO.Path.GetFileNameWithoutExtension(m_sPath)
        End Get
    End Property
End Class
