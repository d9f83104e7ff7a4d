' Stand-in of the CRM host's API: the main window (Explorer) with its Edit, Tools, View, Record
' and File menus, and Act.UI.Core's command bars, through which plug-ins add menu items.
Imports Act.Framework
Imports Act.UI.Core

Namespace Act.UI.Core
    Public Class CommandBarControl
        Inherits ToolStripMenuItem
        Public Enum ItemDisplayStyle
            Text = ToolStripItemDisplayStyle.Text
        End Enum
        Public Property Urn As String
        Friend App As ActApplication

        ''' <summary>Runs the command registered for the URN, through the application of the menu
        ''' that holds this control.</summary>
        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            Dim Owner As ToolStripItem = Me
            While Owner IsNot Nothing AndAlso Not (TypeOf Owner Is CommandBarControl AndAlso CType(Owner, CommandBarControl).App IsNot Nothing)
                Owner = Owner.OwnerItem
            End While
            If Owner IsNot Nothing Then CType(Owner, CommandBarControl).App.RunCommand(Urn, Text)
        End Sub

        Public Sub AddSubItem(ByVal Item As CommandBarControl)
            DropDownItems.Add(Item)
        End Sub
        Public Sub RemoveSubItem(ByVal Item As CommandBarControl)
            DropDownItems.Remove(Item)
        End Sub
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl
        Public Sub New(ByVal Text As String, ByVal ToolTipText As String, ByVal Image As Image, ByVal Urn As String, ByVal Tag As Object, ByVal ShortcutKeys As Object)
            MyBase.New()
            Me.Text = Text
            Me.ToolTipText = ToolTipText
            Me.Image = Image
            Me.Urn = Urn
        End Sub
    End Class

    ''' <summary>The controls of a command bar; Item(urn) searches them and their sub items, and
    ''' gives Nothing for an unknown URN.</summary>
    Public Class CommandBarControlCollection
        Inherits List(Of CommandBarControl)
        Default Public Overloads ReadOnly Property Item(ByVal Urn As String) As CommandBarControl
            Get
                Return Search(Me, Urn)
            End Get
        End Property
        Private Shared Function Search(ByVal Items As IEnumerable, ByVal Urn As String) As CommandBarControl
            For Each c As CommandBarControl In Items.OfType(Of CommandBarControl)()
                If c.Urn = Urn Then Return c
                Dim sub1 As CommandBarControl = Search(c.DropDownItems, Urn)
                If sub1 IsNot Nothing Then Return sub1
            Next
            Return Nothing
        End Function
    End Class

    Public Class CommandBar
        Public ReadOnly Property ControlCollection As New CommandBarControlCollection
    End Class
End Namespace

Namespace Act.UI
    Public Class Explorer
        Inherits Form
        Public ReadOnly Property CommandBarCollection As New Dictionary(Of String, CommandBar)
        Private ReadOnly App As ActApplication
        Private ReadOnly ViewHost As New Panel With {.Dock = DockStyle.Fill}
        Private ReadOnly Status As New StatusStrip
        Private ReadOnly Menus As New MenuStrip

        Friend Sub New(ByVal App As ActApplication)
            Me.App = App
            Size = New Size(640, 680)
            Dim fileMenu As New ToolStripMenuItem("&File")
            Dim logonMenu As New ToolStripMenuItem("Log on as")
            For Each u As User In App.ActFramework.Users
                Dim logOn As String = u.UserLogOn
                logonMenu.DropDownItems.Add(u.DisplayName, Nothing, Sub()
                                                                    App.Logoff()
                                                                    App.Logon(logOn)
                                                                End Sub)
            Next
            fileMenu.DropDownItems.Add(logonMenu)
            fileMenu.DropDownItems.Add("E&xit", Nothing, Sub() Close())
            Dim editMenu As New ToolStripMenuItem("&Edit")
            For Each s As String In New String() {"Replace Data", "Swap Data", "Copy Data"}
                Dim item As New ToolStripMenuItem(s) With {.Name = "act-ui://com.act/application/menu/edit/" & s.Replace(" ", "").ToLower}
                editMenu.DropDownItems.Add(item)
                App.MenuToolbarManager.Items.Add(item)
            Next
            Dim viewMenu As New ToolStripMenuItem("&View")
            viewMenu.DropDownItems.Add("&Contacts", Nothing, Sub() App.UIContactManager.ShowDetailView())
            viewMenu.DropDownItems.Add("C&ompanies", Nothing, Sub() App.UICompanyManager.ShowDetailView())
            viewMenu.DropDownItems.Add("&Groups", Nothing, Sub() App.UIGroupManager.ShowDetailView())
            Dim recordMenu As New ToolStripMenuItem("&Record")
            recordMenu.DropDownItems.Add("&Previous", Nothing, Sub() App.MoveRecord(-1))
            recordMenu.DropDownItems.Add("&Next", Nothing, Sub() App.MoveRecord(1))
            Dim tools As New CommandBarControl With {.Text = "&Tools", .Urn = "act-ui://com.act/application/menu/tools", .App = App}
            CommandBarCollection("Connected Menus") = New CommandBar
            CommandBarCollection("Connected Menus").ControlCollection.Add(tools)
            Menus.Items.AddRange(New ToolStripItem() {fileMenu, editMenu, viewMenu, recordMenu, tools})
            Controls.Add(ViewHost)
            Controls.Add(Status)
            Controls.Add(Menus)
            MainMenuStrip = Menus
        End Sub

        Friend Sub Display(ByVal View As Control, ByVal Type As RecordType)
            If Not ViewHost.Controls.Contains(View) Then
                ViewHost.Controls.Clear()
                View.Dock = DockStyle.Fill
                ViewHost.Controls.Add(View)
            End If
            Dim sType As String = New String() {"Contact", "Company", "Opportunity", "Group"}(Type)
            Text = String.Format("{0} - {1} ({2})", IO.Path.GetFileName(App.PADFileToOpen), sType, App.ActFramework.CurrentUser.DisplayName)
            Status.Items.Clear()
            Status.Items.Add(String.Format("{0} {1} of {2}", sType, App.ApplicationState.Position(Type) + 1, App.ActFramework.Records(Type).Count))
        End Sub

        Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
            App.Logoff()
            MyBase.OnFormClosed(e)
        End Sub
    End Class
End Namespace
