' Hooks the add-in into the host's plug-in lifecycle and puts its entry under the Tools menu.
' OnLoad only subscribes to logon and logoff. After logon the menu item is added and view changes
' are watched, and each view change adds the item again; AddMenuItem removes any existing copy
' first, so no duplicates build up. Before logoff the item and those handlers are removed.
' Clicking the entry runs Module1's LaunchIt with this class's application reference.
Imports Act.UI
Imports Microsoft.Win32
Imports Act.Framework.Schema

Public Class Plugin
  Implements IPlugin

  ''' <summary>
  ''' Shadows the module-level ACTAPP inside this class; the module's copy is set only when LaunchIt
  ''' runs.
  ''' </summary>
  Dim ACTAPP As ActApplication
  Public Sub OnLoad(ByVal App As ActApplication) Implements IPlugin.OnLoad
    Try
      Key = Registry.CurrentUser.CreateSubKey("Software\Fenmelix\" & cAppName & "\Application")
      Key.SetValue("Loaded", "0")

      ACTAPP = App

      AddHandler ACTAPP.AfterLogon, AddressOf ACTAPP_AfterLogon
      AddHandler ACTAPP.BeforeLogoff, AddressOf ACTAPP_BeforeLogoff

    Catch ex As Exception
      Dim f As New FormError(ex.ToString)
      f.ShowDialog()
    End Try
  End Sub

  Public Sub OnUnLoad() Implements IPlugin.OnUnLoad
  End Sub

  Public Sub ACTAPP_AfterLogon(ByVal Sender As Object, ByVal e As System.EventArgs)
    Try
      AddMenuItem("act-ui://com.act/application/menu/tools/" & cAppName, cAppName, AddressOf MenuClicked)

      ' Attached here and detached in ACTAPP_BeforeLogoff, so each subscription spans one logon
      ' session.
      AddHandler ACTAPP.ActFramework.Database.BeforeDatabaseLock, AddressOf ACTAPP_BeforeDatabaseLock

      AddHandler ACTAPP.CurrentViewChanged, AddressOf ACTAPP_CurrentViewChanged

    Catch ex As Exception
      Dim f As New FormError(ex.ToString)
      f.ShowDialog()
    End Try
  End Sub

  Public Sub ACTAPP_CurrentViewChanged(ByVal Sender As Object, ByVal e As System.EventArgs)
    Try
      ' Exceptions that escape AddMenuItem are ignored here, but AddMenuItem still reports its own
      ' failures with the error form.
      AddMenuItem("act-ui://com.act/application/menu/tools/" & cAppName, cAppName, AddressOf MenuClicked)
    Catch ex As Exception
    End Try
  End Sub

  Public Sub ACTAPP_BeforeDatabaseLock(ByVal obj As Object, ByVal LockInfo As Act.Framework.Database.DatabaseLockInformation)
  End Sub

  Public Sub ACTAPP_BeforeLogoff(ByVal Sender As Object, ByVal e As System.EventArgs)
    Try
      RemoveMenuItem("act-ui://com.act/application/menu/tools/" & cAppName)
      ' The next logon adds them again; no view change re-adds the item in between.
      RemoveHandler ACTAPP.ActFramework.Database.BeforeDatabaseLock, AddressOf ACTAPP_BeforeDatabaseLock
      RemoveHandler ACTAPP.CurrentViewChanged, AddressOf ACTAPP_CurrentViewChanged

    Catch ex As Exception
      Dim f As New FormError(ex.ToString)
      f.ShowDialog()
    End Try
  End Sub

  Public Sub MenuClicked(ByVal [Text] As String)
    Try

      LaunchIt(ACTAPP)

    Catch ex As System.Reflection.TargetInvocationException
      Report_Error(ex)
    End Try
  End Sub

  Private Sub AddMenuItem(ByVal urn As String, ByVal MenuText As String, ByVal Handler As CommandHandler)
    Try
      ' Removing an existing item first keeps the repeated calls from CurrentViewChanged from
      ' stacking duplicate entries and re-registering the command.
      If MenuItemExists(urn) Then
        RemoveMenuItem(urn)
      End If

      ' The parent is found by cutting the urn at its last slash, so the item lands in the menu
      ' named by the urn's path.
      Dim ParentMenu As Act.UI.Core.CommandBarControl = ACTAPP.Explorer.CommandBarCollection("Connected Menus").ControlCollection(GetParentControlURN(urn))
      Dim NewMenu As New Act.UI.Core.CommandBarButton(MenuText, MenuText, Nothing, urn, Nothing, Nothing)
      NewMenu.DisplayStyle = Act.UI.Core.CommandBarControl.ItemDisplayStyle.Text

      ' The command is registered under the same urn the button carries, which is how a click on
      ' the button reaches Handler.
      ACTAPP.RegisterCommand(urn, Handler, CType(0, RegisterType))
      ParentMenu.AddSubItem(NewMenu)
    Catch ex As Exception
      Dim f As New FormError(ex.ToString)
      f.ShowDialog()
    End Try
  End Sub

  Function MenuItemExists(ByVal urn As String) As Boolean
    Dim RetVal As Boolean
    Try
      ' Returns True only when the lookup yields an object; if the lookup throws, the error form
      ' is shown and False is returned.
      Dim MenuItem As Act.UI.Core.CommandBarControl = ACTAPP.Explorer.CommandBarCollection("Connected Menus").ControlCollection(urn)
      If MenuItem IsNot Nothing Then
        RetVal = True
      End If
    Catch ex As Exception
      Dim f As New FormError(ex.ToString)
      f.ShowDialog()
    End Try
    Return RetVal
  End Function

  Function GetParentControlURN(ByVal urn As String) As String
    Return urn.Substring(0, urn.LastIndexOf("/"))
  End Function

  Public Sub RemoveMenuItem(ByVal urn As String)
    Try
      ACTAPP.RevokeCommand(urn)
      Dim I As Integer
      '' This routine removes the command button everywhere it has been added.
      Dim TBMenu As Act.UI.Core.CommandBarControl = ACTAPP.Explorer.CommandBarCollection("Connected Menus").ControlCollection(urn)
      ACTAPP.Explorer.CommandBarCollection("Connected Menus").ControlCollection(GetParentControlURN(urn)).RemoveSubItem(TBMenu)

      Dim sScreens() As String = New String() {"Contact Detail Toolbar", _
                                             "Company Detail Toolbar", _
                                             "Group Detail Toolbar", _
                                             "Contact List Toolbar", _
                                             "Opportunity List Toolbar", _
                                             "Calendar Toolbar"}
      For I = 0 To sScreens.GetUpperBound(0)
        ' Each toolbar has its own Try, so a toolbar that lacks the button does not stop removal
        ' from the rest.
        Try
          Dim TBButton As Act.UI.Core.CommandBarControl = ACTAPP.Explorer.CommandBarCollection(sScreens(I)).ControlCollection(urn)
          ACTAPP.Explorer.CommandBarCollection(sScreens(I)).ControlCollection.Remove(TBButton)

        Catch ex As Exception

        End Try

      Next

    Catch ex As Exception
      Dim f As New FormError(ex.ToString)
      f.ShowDialog()
    End Try
  End Sub


End Class
