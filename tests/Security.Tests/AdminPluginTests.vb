Imports System.IO
Imports Act.UI
Imports Act.UI.Core
Imports Fenmelix.AdvFieldProtection

''' <summary>The administrator plug-in, through its Tools entry on the example host.</summary>
Public Class AdminPluginTests
    ''' <summary>
    ''' The URN is the Tools URN with the entry's text added. ToolsEntry looks it up through the
    ''' collection's default Item, which searches sub items at every depth and gives Nothing for an
    ''' unknown URN, so a removed entry shows as Nothing rather than as an exception.
    ''' </summary>
    Private Const cToolsUrn As String = "act-ui://com.act/application/menu/tools/Advanced Field Protection"

    Friend Shared Function ToolsEntry(ByVal App As ActApplication) As CommandBarControl
        Return App.Explorer.CommandBarCollection("Connected Menus").ControlCollection(cToolsUrn)
    End Function

    ''' <summary>
    ''' Callers expect a trial with 21 days left. ExpiredTrialAndWrongCodeDoNotContinue moves the
    ''' first run back 22 days to reach the expired state instead.
    ''' </summary>
    Friend Shared Sub Continue_Trial(ByVal f As Form)
        Assert.IsType(Of FormTrial)(f)
        Assert.Contains("Days left: 21", Dialogs.Find(Of Label)(f, "lblTrial").Text)
        Dialogs.Click(f, "btnContinue")
    End Sub

    ''' <summary>
    ''' Whether the password is accepted shows only in what follows: a refusal message or the next
    ''' form.
    ''' </summary>
    Friend Shared Sub Login(ByVal f As Form, ByVal Password As String)
        Assert.IsType(Of frmLogin)(f)
        Dialogs.Find(Of TextBox)(f, "txtPassword").Text = Password
        Dialogs.Click(f, "btnOK")
    End Sub

    <Fact>
    Public Sub MenuEntryAfterLogonNotDoubledAndRemovedAtLogoff()
        Run.Fresh(Sub()
                      Dim App As ActApplication = ActHost.Host.Start(Run.Database, "admin")
                      Dim Tools As CommandBarControl = App.Explorer.CommandBarCollection("Connected Menus").ControlCollection("act-ui://com.act/application/menu/tools")
                      ' Two detail views are shown before counting, so an entry added again for
                      ' each view would give a count of 2 instead of 1.
                      App.UICompanyManager.ShowDetailView()
                      App.UIContactManager.ShowDetailView()
                      Assert.Equal(1, Tools.DropDownItems.Cast(Of ToolStripItem).Count(Function(i) i.Text = "Advanced Field Protection"))
                      App.Logoff()
                      ' The entry is looked up afresh after logoff. Nothing means it left the
                      ' Tools drop-down, and the next logon must put it back.
                      Assert.Null(ToolsEntry(App))
                      App.Logon("admin")
                      Assert.NotNull(ToolsEntry(App))
                  End Sub)
    End Sub

    <Fact>
    Public Sub SettingsOpenThroughTrialAndPasswordAndAWrongPasswordIsRefused()
        Run.Fresh(Sub()
                      ' The password secret is stored before the host starts, so only the second
                      ' login below is expected to pass.
                      Settings.Write("secret", "Sales", List(), List(), List(), List(), List(), False)
                      Dim App As ActApplication = ActHost.Host.Start(Run.Database, "admin")
                      Dim Users As String() = Nothing
                      ' The handlers follow the order in which the forms are expected to open: the
                      ' trial, a refused password, a login after the refusal message, then the
                      ' user list, which is read and cancelled.
                      Dialogs.Answer(Sub() ToolsEntry(App).PerformClick(),
                                     AddressOf Continue_Trial,
                                     Sub(f) Login(f, "wrong"),
                                     Dialogs.AfterMessage(Of frmLogin)(Sub(f) Login(f, "secret")),
                                     Sub(f)
                                         Users = Dialogs.Find(Of ListView)(f, "lstUsers").Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray
                                         Dialogs.Click(f, "btnCancel")
                                     End Sub)
                      ' Single also shows that the trial and the accepted login raised no message
                      ' of their own.
                      Assert.Equal("The password is not correct.", Dialogs.Messages.Single)
                      Assert.Equal(New String() {"Chris Admin", "Ann Lee", "Bob Stone"}, Users)
                  End Sub)
    End Sub

    <Fact>
    Public Sub StandardUserAndMissingDataFileAreRefused()
        Run.Fresh(Sub()
                      Dim App As ActApplication = ActHost.Host.Start(Run.Database, "ann")
                      ' ann is expected to pass the trial form and then be refused as not an
                      ' administrator. The refusal is read as the last message.
                      Dialogs.Answer(Sub() ToolsEntry(App).PerformClick(), AddressOf Continue_Trial, Sub(f) Dialogs.Click(f))
                      Assert.Equal("This program may only be run by one of the administrators of the database.", Dialogs.Messages.Last)
                      ' With Data.dat deleted, the admin logon checks a second refusal: an
                      ' administrator is stopped when the data file is missing.
                      File.Delete(Path.Combine(Run.DataFolder, "Data.dat"))
                      App.Logoff()
                      App.Logon("admin")
                      Dialogs.Answer(Sub() ToolsEntry(App).PerformClick(), AddressOf Continue_Trial, Sub(f) Dialogs.Click(f))
                      Assert.StartsWith("Unable to find", Dialogs.Messages.Last)
                  End Sub)
    End Sub

    <Fact>
    Public Sub ExpiredTrialAndWrongCodeDoNotContinue()
        Run.Fresh(Sub()
                      Dim App As ActApplication = ActHost.Host.Start(Run.Database, "admin")
                      ' The first-run time is written encrypted under this key. Twenty-two days
                      ' back is one day past the 21 days a fresh trial shows, so the form should
                      ' report expiry.
                      Dim Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Identities\{E125C281-A491-4334-86C6-1F129166342O}\Software\Microsoft\Windows\CurrentVersion")
                      Key.SetValue(Crypto.EncryptString("FirstRunAFP"), Crypto.EncryptString(Now.AddDays(-22).ToString))
                      Dim Continued As Boolean = True
                      Dialogs.Answer(Sub() ToolsEntry(App).PerformClick(),
                                     Sub(f)
                                         Assert.Contains("expired", Dialogs.Find(Of Label)(f, "lblTrial").Text)
                                         ' Continue's state is read before a code is tried, so the
                                         ' assert tests the expired form itself.
                                         Continued = Dialogs.Find(Of Button)(f, "btnContinue").Enabled
                                         ' An eleven-digit code is expected to be refused. The
                                         ' trial form stays open after the message and is closed
                                         ' here.
                                         Dialogs.Find(Of TextBox)(f, "txtCode").Text = "12345678901"
                                         Dialogs.Click(f, "btnRegister")
                                     End Sub,
                                     Dialogs.AfterMessage(Of FormTrial)(Sub(f) Dialogs.Click(f, "btnClose")))
                      Assert.False(Continued)
                      Assert.Equal("The registration code is not valid.", Dialogs.Messages.Single)
                  End Sub)
    End Sub
End Class
