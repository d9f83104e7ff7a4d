' Stand-in of the CRM host's API, Act.UI: the application object that plug-ins receive, its
' detail views, events, menus and commands. The window is Explorer (Explorer.vb).
Imports Act.Framework
Imports Act.Framework.MutableEntities

Namespace Act.UI
    Public Interface IPlugin
        Sub OnLoad(ByVal App As ActApplication)
        Sub OnUnLoad()
    End Interface

    Public Delegate Sub CommandHandler(ByVal [Text] As String)

    Public Enum RegisterType
        Command = 0
    End Enum

    Public Class ViewEventArgs
        Inherits EventArgs
    End Class

    Public Class ApplicationState
        Public Event LayoutLoaded(ByVal LayoutFile As LayoutDesigner.LayoutFileInfo)
        Friend Framework As ActFramework
        Friend ReadOnly Position As New Dictionary(Of RecordType, Integer)

        Friend Function Current(ByVal Type As RecordType) As MutableEntity
            Dim list As List(Of MutableEntity) = Framework.Records(Type)
            Return If(list.Count = 0, Nothing, list(Position(Type)))
        End Function
        Public ReadOnly Property CurrentContact As MutableEntity
            Get
                Return Current(RecordType.Contact)
            End Get
        End Property
        Public ReadOnly Property CurrentCompany As MutableEntity
            Get
                Return Current(RecordType.Company)
            End Get
        End Property
        Public ReadOnly Property CurrentGroup As MutableEntity
            Get
                Return Current(RecordType.Group)
            End Get
        End Property
        Friend Sub RaiseLayoutLoaded()
            RaiseEvent LayoutLoaded(New LayoutDesigner.LayoutFileInfo)
        End Sub
    End Class

    ''' <summary>UIContactManager, UICompanyManager and UIGroupManager.</summary>
    Public Class DetailViewManager
        Private ReadOnly App As ActApplication
        Friend ReadOnly Type As RecordType
        Friend Sub New(ByVal App As ActApplication, ByVal Type As RecordType)
            Me.App = App
            Me.Type = Type
        End Sub
        Public Sub ShowDetailView()
            App.ShowView(Type)
        End Sub
    End Class

    Public Class MenuToolbarManager
        Public ReadOnly Property Items As New List(Of ToolStripMenuItem)
    End Class

    Public Class ActApplication
        Public Event AfterLogon As EventHandler
        Public Event BeforeLogoff As EventHandler
        Public Event CurrentViewChanged As EventHandler
        Public Event ViewLoaded As EventHandler(Of ViewEventArgs)
        Public Event CurrentContactChanged As EventHandler
        Public Event CurrentCompanyChanged As EventHandler
        Public Event CurrentGroupChanged As EventHandler

        Public ReadOnly Property ActFramework As ActFramework
        Public ReadOnly Property ApplicationState As New ApplicationState
        Public ReadOnly Property MenuToolbarManager As New MenuToolbarManager
        Public ReadOnly Property Explorer As Explorer
        Public ReadOnly Property UIContactManager As New DetailViewManager(Me, RecordType.Contact)
        Public ReadOnly Property UICompanyManager As New DetailViewManager(Me, RecordType.Company)
        Public ReadOnly Property UIGroupManager As New DetailViewManager(Me, RecordType.Group)
        Public ReadOnly Property PADFileToOpen As String
        Public ReadOnly Property CurrentView As Control
        Public ReadOnly Property CurrentViewName As String
        Private ReadOnly Commands As New Dictionary(Of String, CommandHandler)
        Private ReadOnly Views As New Dictionary(Of RecordType, DetailView)
        Private Shared ReadOnly ViewNames As New Dictionary(Of RecordType, String) From {
            {RecordType.Contact, "Act.UI.IContactDetailView"},
            {RecordType.Company, "Act.UI.ICompanyDetailView"},
            {RecordType.Group, "Act.UI.IGroupDetailView"}}

        ''' <summary>Opens the database file; Logon then opens it as one of its users.</summary>
        Public Sub New(ByVal DatabaseFile As String)
            ActFramework = New ActFramework(DatabaseFile)
            PADFileToOpen = ActFramework.ActDatabase.DatabasePath
            ApplicationState.Framework = ActFramework
            Explorer = New Explorer(Me)
        End Sub

        Public Sub RegisterCommand(ByVal Urn As String, ByVal Handler As CommandHandler, ByVal Type As RegisterType)
            Commands(Urn) = Handler
        End Sub

        Public Sub RevokeCommand(ByVal Urn As String)
            Commands.Remove(Urn)
        End Sub

        Friend Sub RunCommand(ByVal Urn As String, ByVal Text As String)
            If Commands.ContainsKey(Urn) Then Commands(Urn).Invoke(Text)
        End Sub

        ''' <summary>
        ''' Opens the database as the user with the contact detail view current and its layout
        ''' reloaded, raises AfterLogon, then shows the contact view as ShowDetailView does.
        ''' </summary>
        Public Sub Logon(ByVal UserLogOn As String)
            ActFramework.CurrentUser = ActFramework.Users.FirstOrDefault(Function(u) u.UserLogOn = UserLogOn)
            If ActFramework.CurrentUser Is Nothing Then Throw New ArgumentException("The database has no user " & UserLogOn & ".")
            Store()
            _CurrentView = Nothing
            For Each v As DetailView In Views.Values
                v.Dispose()
            Next
            Views.Clear()
            For Each t As RecordType In ViewNames.Keys
                ApplicationState.Position(t) = 0
            Next
            Display(RecordType.Contact)
            RaiseEvent AfterLogon(Me, EventArgs.Empty)
            ShowView(RecordType.Contact)
        End Sub

        Public Sub Logoff()
            Store()
            RaiseEvent BeforeLogoff(Me, EventArgs.Empty)
        End Sub

        Private Sub Display(ByVal Type As RecordType)
            Store()
            If Not Views.ContainsKey(Type) Then Views(Type) = New DetailView(ActFramework, Type)
            _CurrentView = Views(Type)
            _CurrentViewName = ViewNames(Type)
            Views(Type).Fill(ApplicationState.Current(Type))
            Explorer.Display(Views(Type), Type)
        End Sub

        Private Sub Store()
            If CurrentView IsNot Nothing Then
                Dim t As RecordType = ViewNames.First(Function(p) p.Value = CurrentViewName).Key
                CType(CurrentView, DetailView).Store(ApplicationState.Current(t))
            End If
        End Sub

        Friend Sub ShowView(ByVal Type As RecordType)
            Display(Type)
            RaiseEvent ViewLoaded(Me, New ViewEventArgs)
            RaiseEvent CurrentViewChanged(Me, EventArgs.Empty)
            ApplicationState.RaiseLayoutLoaded()
        End Sub

        ''' <summary>Moves the current view to the previous (-1) or next (+1) record.</summary>
        Public Sub MoveRecord(ByVal Offset As Integer)
            Dim t As RecordType = ViewNames.First(Function(p) p.Value = CurrentViewName).Key
            Dim n As Integer = ApplicationState.Position(t) + Offset
            If n < 0 OrElse n >= ActFramework.Records(t).Count Then Exit Sub
            Store()
            ApplicationState.Position(t) = n
            Views(t).Fill(ApplicationState.Current(t))
            Explorer.Display(Views(t), t)
            Select Case t
                Case RecordType.Contact : RaiseEvent CurrentContactChanged(Me, EventArgs.Empty)
                Case RecordType.Company : RaiseEvent CurrentCompanyChanged(Me, EventArgs.Empty)
                Case RecordType.Group : RaiseEvent CurrentGroupChanged(Me, EventArgs.Empty)
            End Select
        End Sub
    End Class
End Namespace

Namespace Act.UI.LayoutDesigner
    Public Class LayoutFileInfo
    End Class
End Namespace
