Imports System.IO
Imports Act.UI
Imports Fenmelix.AdvFieldProtection

''' <summary>The settings window and the schemes editor, opened from the Tools entry.</summary>
Public Class SettingsWindowTests
    ''' <summary>
    ''' These are the files that Run.Fresh resets and Settings.Write fills. The tests read them back
    ''' after the windows close.
    ''' </summary>
    Private Shared ReadOnly UsersFile As String = Path.Combine(Run.DataFolder, "Users.dat")
    Private Shared ReadOnly DataFile As String = Path.Combine(Run.DataFolder, "Data.dat")

    ''' <summary>
    ''' The first two answers always go to the trial dialog and the login. The caller's answers
    ''' follow in the order their dialogs open. Dialogs.Answer fails if any answer is left unused.
    ''' </summary>
    Private Shared Sub OpenSettings(ByVal App As ActApplication, ByVal Password As String, ByVal ParamArray Answers() As Action(Of Form))
        ' PerformClick returns only after the modal settings window closes. The dialog timer
        ' answers every window while that click waits.
        Dialogs.Answer(Sub() AdminPluginTests.ToolsEntry(App).PerformClick(),
                       New Action(Of Form)() {AddressOf AdminPluginTests.Continue_Trial, Sub(f) AdminPluginTests.Login(f, Password)}.Concat(Answers).ToArray)
    End Sub

    ''' <summary>
    ''' The user row must be selected first, because the scheme combo acts on the user selected at
    ''' the time.
    ''' </summary>
    Private Shared Sub GiveScheme(ByVal f As Form, ByVal User As Integer, ByVal Scheme As String)
        Dialogs.Find(Of ListView)(f, "lstUsers").Items(User).Selected = True
        Dialogs.Find(Of ComboBox)(f, "cboScheme").SelectedItem = Scheme
    End Sub

    Private Shared Function SchemeOf(ByVal f As Form, ByVal User As Integer) As String
        ' The second column of the users list shows each user's scheme.
        Return Dialogs.Find(Of ListView)(f, "lstUsers").Items(User).SubItems(1).Text
    End Function

    Private Shared Sub SetPasswords(ByVal f As Form, ByVal First As String, ByVal Second As String)
        Dialogs.Find(Of TextBox)(f, "txtPassword1").Text = First
        Dialogs.Find(Of TextBox)(f, "txtPassword2").Text = Second
        ' If the two boxes differ, the button brings up a message box instead of changing the
        ' password.
        Dialogs.Click(f, "btnPassword")
    End Sub

    <Fact>
    Public Sub UsersGetSchemesThePasswordChangesAndOnlyOkSavesTheUsers()
        Run.Fresh(Sub()
                      ' With an empty password, the login answer types nothing. Row 1 is Ann Lee
                      ' and row 2 is Bob Stone, as the asserts below show.
                      Settings.Write("", "Sales", List(), List(), List(), List(), List(), False)
                      Dim App As ActApplication = ActHost.Host.Start(Run.Database, "admin")
                      OpenSettings(App, "",
                                   Sub(f)
                                       GiveScheme(f, 1, "Sales")
                                       Assert.Equal("Sales", SchemeOf(f, 1))
                                       ' The mismatch opens a message box over frmMain.
                                       ' AfterMessage clicks it, then answers frmMain again with
                                       ' the matching pair.
                                       SetPasswords(f, "new", "other")
                                   End Sub,
                                   Dialogs.AfterMessage(Of frmMain)(Sub(f) SetPasswords(f, "new", "new")),
                                   Dialogs.AfterMessage(Of frmMain)(Sub(f) Dialogs.Click(f, "btnOK")))
                      ' Dialogs.Messages keeps the text of each message box in the order they were
                      ' shown.
                      Assert.Equal({"Please type the same new password in both boxes.", "The password has been changed."}, Dialogs.Messages)
                      Dim Users As New clsUserFileData(UsersFile, "Test")
                      Assert.Equal("Sales", Users.UsersData("Ann Lee"))
                      Assert.Equal("new", Users.Password)
                      Assert.Equal("new", New clsDataFileData(DataFile, "Test").Password)
                      ' The new password reaches all three stores: the users file, the data file
                      ' and the registry value.
                      Assert.Equal("new", Crypto.DecryptString(Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\ACT").GetValue("Insfp")))
                      ' The second login uses the new password, which proves it was really saved.
                      OpenSettings(App, "new",
                                   Sub(f)
                                       Assert.Equal("Sales", SchemeOf(f, 1))
                                       GiveScheme(f, 2, "Sales")
                                       ' Cancel drops the scheme just given to Bob Stone, so the
                                       ' users file never gets him.
                                       Dialogs.Click(f, "btnCancel")
                                   End Sub)
                      Assert.False(New clsUserFileData(UsersFile, "Test").UsersData.ContainsKey("Bob Stone"))
                  End Sub)
    End Sub

    <Fact>
    Public Sub SchemesAreMadeRenamedAndDeletedAndTheUsersFollow()
        Run.Fresh(Sub()
                      Dim App As ActApplication = ActHost.Host.Start(Run.Database, "admin")
                      Dim Renamed As ArrayList = Nothing
                      OpenSettings(App, "",
                                   Sub(f)
                                       ' Each btnSchemes click runs the schemes editor modally,
                                       ' and the next queued answer handles it. This lambda
                                       ' resumes only after that editor closes. The three clicks
                                       ' create, rename and then delete the scheme.
                                       Dialogs.Click(f, "btnSchemes")
                                       GiveScheme(f, 1, "Sales")
                                       Dialogs.Click(f, "btnSchemes")
                                       Assert.Equal("Sales team", SchemeOf(f, 1))
                                       ' This read happens while the settings window is still
                                       ' open. It shows that the editor's own OK already wrote the
                                       ' renamed scheme to the data file.
                                       Renamed = New clsDataFileData(DataFile, "Test").GetItemsToProtect("Sales team", clsDataFileData.ProtectType.Full)
                                       Dialogs.Click(f, "btnSchemes")
                                       ' Deleting the scheme sends its user back to "_None".
                                       Assert.Equal("_None", SchemeOf(f, 1))
                                       Dialogs.Click(f, "btnOK")
                                   End Sub,
                                   Sub(f)
                                       ' A new scheme: a contact and a company field fully protected, one tab hidden.
                                       Dim cbo As ComboBox = Dialogs.Find(Of ComboBox)(f, "cboSchemes")
                                       ' The last entry of the combo starts a new scheme.
                                       cbo.SelectedIndex = cbo.Items.Count - 1
                                       Dialogs.Find(Of TextBox)(f, "txtName").Text = "Sales"
                                       Check(Dialogs.Find(Of CheckedListBox)(f, "lstFullProtect"), "Phone")
                                       Check(Dialogs.Find(Of CheckedListBox)(f, "lstTabs"), "Salary")
                                       ' Category 1 switches the field list to company fields.
                                       ' Phone is saved as TBL_CONTACT.PHONE and Revenue as
                                       ' TBL_COMPANY.REVENUE.
                                       Dialogs.Find(Of ListBox)(f, "lstCategories").SelectedIndex = 1
                                       Check(Dialogs.Find(Of CheckedListBox)(f, "lstFullProtect"), "Revenue")
                                       Dialogs.Click(f, "btnOK")
                                   End Sub,
                                   AddressOf Dialogs.Yes,
                                   Sub(f)
                                       Dialogs.Find(Of ComboBox)(f, "cboSchemes").SelectedItem = "Sales"
                                       Dim Name As TextBox = Dialogs.Find(Of TextBox)(f, "txtName")
                                       ' Control.OnClick is protected, so reflection is used to
                                       ' raise Click on the name box, as a user's click would,
                                       ' before the new name is typed.
                                       GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Name, {EventArgs.Empty})
                                       Name.Text = "Sales team"
                                       Dialogs.Click(f, "btnOK")
                                   End Sub,
                                   AddressOf Dialogs.Yes,
                                   Sub(f)
                                       Dialogs.Find(Of ComboBox)(f, "cboSchemes").SelectedItem = "Sales team"
                                       ' Delete opens a message box over frmSchemes. AfterMessage
                                       ' clicks it, then OKs the editor.
                                       Dialogs.Click(f, "btnDelete")
                                   End Sub,
                                   Dialogs.AfterMessage(Of frmSchemes)(Sub(f) Dialogs.Click(f, "btnOK")))
                      Assert.Equal({"TBL_CONTACT.PHONE", "TBL_COMPANY.REVENUE"}, Renamed.ToArray)
                      Assert.Empty(New clsDataFileData(DataFile, "Test").SchemesData)
                      ' The users file keeps Ann Lee, now on "_None", after her scheme was
                      ' deleted.
                      Assert.Equal("_None", New clsUserFileData(UsersFile, "Test").UsersData("Ann Lee"))
                  End Sub)
    End Sub

    <Fact>
    Public Sub SchemesEditorAsksBeforeLosingEditsAndItsCancelPutsTheSchemesBack()
        Run.Fresh(Sub()
                      ' The administrator's own scheme hides every tab of the company view.
                      Settings.Write("pw", "Sales", List("TBL_CONTACT.PHONE"), List(), List("Company.Notes", "Company.History"), List(), List(), False, "Chris Admin", "Sales")
                      ' The administrator is logged in under the scheme that hides every company
                      ' tab. The editor must still reach the company fields.
                      Dim App As ActApplication = ActHost.Host.Start(Run.Database, "admin")
                      Dim Saved As clsDataFileData = Nothing
                      OpenSettings(App, "pw",
                                   Sub(f)
                                       Dialogs.Click(f, "btnSchemes")
                                       ' This snapshot is taken between the two editor sessions.
                                       ' So it holds what the first session saved, whatever the
                                       ' second one does.
                                       Saved = New clsDataFileData(DataFile, "Test")
                                       Dialogs.Click(f, "btnSchemes")
                                       ' The settings window is cancelled, yet the editor's saves
                                       ' stay in the data file, as the final assert checks.
                                       Dialogs.Click(f, "btnCancel")
                                   End Sub,
                                   Sub(f)
                                       Dim cbo As ComboBox = Dialogs.Find(Of ComboBox)(f, "cboSchemes")
                                       cbo.SelectedItem = "Sales"
                                       ' Sales is edited and then left for a new scheme. The first
                                       ' Yes answers the prompt about the unsaved edits, and they
                                       ' are kept, as Referred By in the snapshot shows.
                                       Check(Dialogs.Find(Of CheckedListBox)(f, "lstFullProtect"), "Referred By")
                                       Dialogs.Find(Of ListBox)(f, "lstCategories").SelectedIndex = 1
                                       ' A new scheme, not named: its lists keep to the company fields.
                                       cbo.SelectedIndex = cbo.Items.Count - 1
                                       Check(Dialogs.Find(Of CheckedListBox)(f, "lstFullProtect"), "Revenue")
                                       cbo.SelectedItem = "Sales"
                                       ' Leaving the new, unnamed scheme for Sales brings a
                                       ' message asking for a name. That message is answered by
                                       ' Click, and the combo stays on the new entry.
                                       Assert.Equal("Create new scheme", cbo.Text)
                                       Dialogs.Find(Of TextBox)(f, "txtName").Text = "Accounts"
                                       Dialogs.Click(f, "btnOK")
                                   End Sub,
                                   AddressOf Dialogs.Yes, AddressOf Dialogs.Yes, AddressOf Dialogs.Click, AddressOf Dialogs.Yes,
                                   Sub(f)
                                       Dialogs.Find(Of ComboBox)(f, "cboSchemes").SelectedItem = "Accounts"
                                       ' Phone is checked for Accounts, then the editor switches
                                       ' away and cancels. Both prompts are answered Yes.
                                       Check(Dialogs.Find(Of CheckedListBox)(f, "lstFullProtect"), "Phone")
                                       Dialogs.Find(Of ComboBox)(f, "cboSchemes").SelectedItem = "Sales"
                                       Dialogs.Click(f, "btnCancel")
                                   End Sub,
                                   AddressOf Dialogs.Yes, AddressOf Dialogs.Yes)
                      Assert.Equal("Please give a name to your new scheme.", Dialogs.Messages(2))
                      ' The schemes are sorted first, because the test does not rely on the order
                      ' the keys come out in.
                      Assert.Equal({"Accounts", "Sales"}, Saved.SchemesData.Keys.Cast(Of String).OrderBy(Function(s) s).ToArray)
                      Assert.Equal({"TBL_CONTACT.PHONE", "TBL_CONTACT.REFERREDBY"}, Saved.GetItemsToProtect("Sales", clsDataFileData.ProtectType.Full).ToArray)
                      Assert.Equal({"TBL_COMPANY.REVENUE"}, Saved.GetItemsToProtect("Accounts", clsDataFileData.ProtectType.Full).ToArray)
                      ' Read after the second session's Cancel, Accounts still lacks Phone. The
                      ' Cancel restored the schemes even though Yes had been answered when
                      ' switching.
                      Assert.Equal({"TBL_COMPANY.REVENUE"}, New clsDataFileData(DataFile, "Test").GetItemsToProtect("Accounts", clsDataFileData.ProtectType.Full).ToArray)
                  End Sub)
    End Sub

    <Fact>
    Public Sub AdvancedLayoutToolsChooseAddInControlsToDisableAndHide()
        Run.Fresh(Sub()
                      Dim App As ActApplication = ActHost.Host.Start(Run.Database, "admin")
                      OpenSettings(App, "",
                                   Sub(f)
                                       Dialogs.Click(f, "btnSchemes")
                                       ' The settings window is cancelled, yet the editor has
                                       ' already saved the Layout scheme.
                                       Dialogs.Click(f, "btnCancel")
                                   End Sub,
                                   Sub(f)
                                       Dim cbo As ComboBox = Dialogs.Find(Of ComboBox)(f, "cboSchemes")
                                       cbo.SelectedIndex = cbo.Items.Count - 1
                                       Dialogs.Find(Of TextBox)(f, "txtName").Text = "Layout"
                                       ' The Advanced Layout Tools button is shown for a new
                                       ' scheme. It opens its own dialog, which the next answer
                                       ' handles before the editor's OK.
                                       Assert.True(Dialogs.Find(Of Button)(f, "btnALT").Visible)
                                       Dialogs.Click(f, "btnALT")
                                       Dialogs.Click(f, "btnOK")
                                   End Sub,
                                   Sub(f)
                                       ' The item checked in lstDisable comes back under
                                       ' ExpoCtrlFull, and the one checked in lstHide under
                                       ' ExpoCtrlInit. Each is stored as the text asserted below.
                                       Dialogs.Find(Of CheckedListBox)(f, "lstDisable").SetItemChecked(0, True)
                                       Dialogs.Find(Of CheckedListBox)(f, "lstHide").SetItemChecked(1, True)
                                       Dialogs.Click(f, "btnOK")
                                   End Sub,
                                   AddressOf Dialogs.Yes)
                      Dim Data As New clsDataFileData(DataFile, "Test")
                      Assert.Equal({"0,LayoutTextBox,fxRating"}, Data.GetItemsToProtect("Layout", clsDataFileData.ProtectType.ExpoCtrlFull).ToArray)
                      Assert.Equal({"0,LayoutTextBox,fxRegion"}, Data.GetItemsToProtect("Layout", clsDataFileData.ProtectType.ExpoCtrlInit).ToArray)
                  End Sub)
    End Sub

    Private Shared Sub Check(ByVal List As CheckedListBox, ByVal Text As String)
        ' Single finds the one item whose shown text matches. It throws if no item matches or if
        ' two items share that text, and the test fails either way.
        List.SetItemChecked(Enumerable.Range(0, List.Items.Count).Single(Function(i) List.GetItemText(List.Items(i)) = Text), True)
    End Sub
End Class
