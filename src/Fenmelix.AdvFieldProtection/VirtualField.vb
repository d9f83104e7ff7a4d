''' <summary>
''' Splits a dotted field name into table and column at construction, using the first two parts, so
''' the name needs at least one dot. Name returns only the column, with its first letter upper-case
''' and the rest lower-case, so BIRTH_DATE becomes Birth_date.
''' </summary>
Public Class VirtualField
    Private _Name As String
    Private _TableName As String
    Private _ColumnName As String

    Sub New(ByVal Name As String)
        _Name = Name
        Dim astr() As String = _Name.Split("."c)
        _TableName = astr(0)
        _ColumnName = astr(1)
    End Sub
    ReadOnly Property TableName() As String
        Get
            Return _TableName
        End Get
    End Property
    ReadOnly Property ColumnName() As String
        Get
            Return _ColumnName
        End Get
    End Property
    ReadOnly Property Name() As String
        Get
            Return Left$(_ColumnName, 1).ToUpper & Mid$(_ColumnName, 2).ToLower
        End Get
    End Property

End Class
