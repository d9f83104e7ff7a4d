' Stand-in of the CRM host's API, Act.Framework: the database, its users, fields and records,
' read from a plain XML database file that a person writes (see example/Demo.pad).
Imports System.IO
Imports System.Xml
Imports Act.Framework.Database
Imports Act.Framework.MutableEntities

Namespace Act.Framework

    Public Enum RecordType
        Contact = 0
        Company = 1
        Opportunity = 2
        Group = 3
        tbl_Contact = 0
        tbl_Company = 1
        tbl_Group = 3
    End Enum

    Public Class UserRole
        Public Property Name As String
    End Class

    Public Class User
        Public Property UserLogOn As String
        Public Property DisplayName As String
        Public Property Role As New UserRole
        Friend MyRecordID As String
    End Class

    Public Class ActDatabase
        Public Property DatabasePath As String
    End Class

    ''' <summary>
    ''' The opened database: &lt;User&gt;, &lt;Field&gt;, &lt;AddIn&gt; and &lt;Contact&gt;,
    ''' &lt;Company&gt;, &lt;Group&gt; records, whose attributes are the column values.
    ''' </summary>
    Public Class ActFramework
        Public ReadOnly Property ActDatabase As New ActDatabase
        Public ReadOnly Property Database As New DatabaseManager
        Public ReadOnly Property Contacts As Contacts.ContactManager
        Public ReadOnly Property Companies As Companies.CompanyManager
        Public ReadOnly Property Groups As Groups.GroupManager
        Public ReadOnly Property Fields As New FieldManager
        Public ReadOnly Property Users As New List(Of User)
        Public Property CurrentUser As User
        Friend ReadOnly AddIns As New List(Of XmlElement)
        Friend ReadOnly Records As New Dictionary(Of RecordType, List(Of MutableEntity))

        Public Sub New(ByVal DatabasePath As String)
            ActDatabase.DatabasePath = Path.GetFullPath(DatabasePath)
            Dim doc As New XmlDocument
            doc.Load(ActDatabase.DatabasePath)
            For Each t As RecordType In New RecordType() {RecordType.Contact, RecordType.Company, RecordType.Group}
                Records(t) = New List(Of MutableEntity)
            Next
            For Each e As XmlElement In doc.DocumentElement.ChildNodes.OfType(Of XmlElement)()
                Select Case e.Name
                    Case "User"
                        Dim u As New User With {.UserLogOn = e.GetAttribute("LogOn"), .DisplayName = e.GetAttribute("DisplayName"), .MyRecordID = e.GetAttribute("MyRecord")}
                        u.Role.Name = e.GetAttribute("Role")
                        Users.Add(u)
                    Case "Field"
                        Fields.All.Add(New FieldDescriptor With {.RecordType = [Enum].Parse(GetType(RecordType), e.GetAttribute("Record")), .TableName = e.GetAttribute("Table"), .ColumnName = e.GetAttribute("Column"), .Name = e.GetAttribute("Name"), .Kind = e.GetAttribute("Kind"), .Tab = e.GetAttribute("Tab")})
                    Case "AddIn"
                        AddIns.Add(e)
                    Case "Contact", "Company", "Group"
                        Dim r As New MutableEntity With {.ID = e.GetAttribute("ID")}
                        For Each a As XmlAttribute In e.Attributes
                            r.Values(a.Name.ToUpper) = a.Value
                        Next
                        Records([Enum].Parse(GetType(RecordType), e.Name)).Add(r)
                End Select
            Next
            ' A picture value names an image file beside the database file.
            For Each f As FieldDescriptor In Fields.All.Where(Function(x) x.Kind = "Picture")
                For Each r As MutableEntity In Records(f.RecordType).Where(Function(x) x.Values.ContainsKey(f.ColumnName.ToUpper))
                    r.Values(f.ColumnName.ToUpper) = Path.Combine(Path.GetDirectoryName(ActDatabase.DatabasePath), r.Values(f.ColumnName.ToUpper))
                Next
            Next
            Contacts = New Contacts.ContactManager(Me)
            Companies = New Companies.CompanyManager(Me)
            Groups = New Groups.GroupManager(Me)
        End Sub

        Friend Function Descriptor(ByVal Type As RecordType, ByVal Name As String) As FieldDescriptor
            Return Fields.All.FirstOrDefault(Function(f) f.RecordType = Type AndAlso String.Equals(f.TableName & "." & f.ColumnName, Name, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Public Class FieldManager
        Friend ReadOnly All As New List(Of FieldDescriptor)
        Public Function GetFields(ByVal Type As RecordType) As FieldDescriptorCollection
            Return New FieldDescriptorCollection(All.Where(Function(f) f.RecordType = Type).ToList)
        End Function
    End Class
End Namespace

Namespace Act.Framework.MutableEntities
    ''' <summary>A record: its ID and its values by upper-case column name.</summary>
    Public Class MutableEntity
        Public Property ID As String
        Friend ReadOnly Values As New Dictionary(Of String, String)
    End Class
End Namespace

Namespace Act.Framework.Database
    Public Class DatabaseLockInformation
    End Class

    Public Class DatabaseManager
        Public Event BeforeDatabaseLock(ByVal sender As Object, ByVal LockInfo As DatabaseLockInformation)
    End Class

    ''' <summary>A field of the database file: TableName, ColumnName, display Name, Kind
    ''' (Text, CheckBox, Memo or Picture) and the Tab page it stands on ("" for the detail panel).</summary>
    Public Class FieldDescriptor
        Public Property TableName As String
        Public Property ColumnName As String
        Public Property Name As String
        Public Property Kind As String
        Public Property Tab As String
        Public Property RecordType As RecordType

        ''' <summary>Nothing for a blank field, "True"/"False" for a check box, an Image for a picture.</summary>
        Public Function GetValue(ByVal Record As MutableEntity) As Object
            Dim v As String = Nothing
            If Record IsNot Nothing Then Record.Values.TryGetValue(ColumnName.ToUpper, v)
            If Kind = "CheckBox" Then Return CStr(v = "True")
            If String.IsNullOrEmpty(v) Then Return Nothing
            If Kind = "Picture" Then Return If(IO.File.Exists(v), Image.FromFile(v), Nothing)
            Return v
        End Function
    End Class

    Public Class FieldDescriptorCollection
        Inherits ObjectModel.ReadOnlyCollection(Of FieldDescriptor)
        Public Sub New(ByVal Fields As IList(Of FieldDescriptor))
            MyBase.New(Fields)
        End Sub
    End Class

    ''' <summary>Base of the contact, company and group descriptors, named "TABLE.COLUMN".</summary>
    Public MustInherit Class EntityFieldDescriptor
        Public ReadOnly Field As FieldDescriptor
        Protected Sub New(ByVal Field As FieldDescriptor)
            Me.Field = Field
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return Field.TableName & "." & Field.ColumnName
            End Get
        End Property
        Public Function GetValue(ByVal Record As MutableEntity) As Object
            Return Field.GetValue(Record)
        End Function
    End Class
End Namespace

Namespace Act.Framework.Contacts
    Public Class ContactFieldDescriptor
        Inherits EntityFieldDescriptor
        Public Sub New(ByVal Field As FieldDescriptor)
            MyBase.New(Field)
        End Sub
    End Class

    Public Class ContactManager
        Private ReadOnly Framework As ActFramework
        Friend Sub New(ByVal Framework As ActFramework)
            Me.Framework = Framework
        End Sub
        ''' <summary>Nothing for a name that no contact field has.</summary>
        Public Function GetContactFieldDescriptor(ByVal Name As String) As ContactFieldDescriptor
            Dim f As FieldDescriptor = Framework.Descriptor(RecordType.Contact, Name)
            Return If(f Is Nothing, Nothing, New ContactFieldDescriptor(f))
        End Function
        Public Function GetMyRecord() As MutableEntity
            Return Framework.Records(RecordType.Contact).FirstOrDefault(Function(r) r.ID = Framework.CurrentUser.MyRecordID)
        End Function
    End Class
End Namespace

Namespace Act.Framework.Companies
    Public Class CompanyFieldDescriptor
        Inherits EntityFieldDescriptor
        Public Sub New(ByVal Field As FieldDescriptor)
            MyBase.New(Field)
        End Sub
    End Class

    Public Class CompanyManager
        Private ReadOnly Framework As ActFramework
        Friend Sub New(ByVal Framework As ActFramework)
            Me.Framework = Framework
        End Sub
        Public Function GetCompanyFieldDescriptor(ByVal Name As String) As CompanyFieldDescriptor
            Dim f As FieldDescriptor = Framework.Descriptor(RecordType.Company, Name)
            Return If(f Is Nothing, Nothing, New CompanyFieldDescriptor(f))
        End Function
    End Class
End Namespace

Namespace Act.Framework.Groups
    Public Class GroupFieldDescriptor
        Inherits EntityFieldDescriptor
        Public Sub New(ByVal Field As FieldDescriptor)
            MyBase.New(Field)
        End Sub
    End Class

    Public Class GroupManager
        Private ReadOnly Framework As ActFramework
        Friend Sub New(ByVal Framework As ActFramework)
            Me.Framework = Framework
        End Sub
        Public Function GetGroupFieldDescriptor(ByVal Name As String) As GroupFieldDescriptor
            Dim f As FieldDescriptor = Framework.Descriptor(RecordType.Group, Name)
            Return If(f Is Nothing, Nothing, New GroupFieldDescriptor(f))
        End Function
    End Class
End Namespace
