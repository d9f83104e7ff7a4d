' An Act plugin that, once a logon passes LaunchIt, reruns a protection pass over detail-view
' fields whenever the view changes, a layout loads or the current record changes. OnLoad only
' stores the application and attaches the logon and logoff handlers. AfterLogon attaches the
' remaining handlers, and each one is removed before it is added. The view-change handler follows
' one of two paths. When bLockIt is set, it disables the combo boxes of the current detail view
' and hides menu items. Otherwise it clears the cover controls, then rebuilds field protection,
' hidden tabs and covers from the field lists. Logoff closes the trace writer.
Imports System.Drawing
Imports System.Windows.Forms

Imports Act.Framework
Imports Act.UI
Imports Act.UI.VsForms
Imports Act.Framework.SysActEngine

Imports Act.Framework.Database
Imports Act.Framework.MutableEntities
Imports Act.Framework.MutableEntities.Core
Imports Act.Framework.Security

Public Class Plugin
    Implements IPlugin
#Region "Variables"

    ''' <summary>
    ''' Set once in OnLoad and used by every handler without a null check, so all handlers rely on
    ''' OnLoad having run first.
    ''' </summary>
    Private ACTAPP As ActApplication

#End Region

#Region "Plugin constructor"

    Public Sub New()

    End Sub

#End Region

#Region "IPlug"

    Public Sub OnLoad(ByVal App As Act.UI.ActApplication)Implements IPlugin.OnLoad
        Try
            ACTAPP = App

            ' Exceptions in OnLoad are swallowed, so a failure here leaves the plugin loaded but
            ' with no handlers attached.
            AddHandler ACTAPP.AfterLogon, New EventHandler(AddressOf Me.ACTAPP_AfterLogon)
            AddHandler ACTAPP.BeforeLogoff, New EventHandler(AddressOf Me.ACTAPP_BeforeLogoff)

        Catch ex As Exception
        End Try

    End Sub

    Public Sub OnUnLoad()Implements IPlugin.OnUnLoad
    End Sub

#End Region

#Region "ActApp Events"

    Public Sub ACTAPP_AfterLogon(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Nothing is attached when LaunchIt returns False, so the plugin stays inert for that
            ' logon.
            If LaunchIt(ACTAPP) Then

                ' The view-change handler is attached only when there are fields to init-protect,
                ' but a layout load still runs the full rule pass through
                ' ACTAPP_CurrentViewChanged.
                ' Each is removed first, so a later logon of the run does not attach it twice.
                RemoveHandler ACTAPP.CurrentViewChanged, AddressOf Me.ACTAPP_CurrentViewChanged
                If arrFieldsToInitProtect.Count > 0 Then
                    AddHandler ACTAPP.CurrentViewChanged, AddressOf Me.ACTAPP_CurrentViewChanged
                End If

                RemoveHandler Me.ACTAPP.ApplicationState.LayoutLoaded, AddressOf ACTAPP_LayoutChanged
                AddHandler Me.ACTAPP.ApplicationState.LayoutLoaded, AddressOf ACTAPP_LayoutChanged
                RemoveHandler Me.ACTAPP.ViewLoaded, AddressOf ACTAPP_ViewLoaded
                AddHandler Me.ACTAPP.ViewLoaded, AddressOf ACTAPP_ViewLoaded

            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs on every view load, apart from the rule pass. It always passes True, whereas the
    ''' view-change and record-change paths pass whether the current contact's ID matches
    ''' cMyRecordID.
    ''' </summary>
    Public Sub ACTAPP_ViewLoaded(ByVal sender As System.Object, ByVal e As Act.UI.ViewEventArgs)
        If bMyRecord Then ProtectMyRecordFields(True)
    End Sub
    ''' <summary>
    ''' The layout file argument is ignored, and Nothing is passed for sender and args, which the
    ''' view-change handler never reads.
    ''' </summary>
    Public Sub ACTAPP_LayoutChanged(ByVal layoutfile As Act.UI.LayoutDesigner.LayoutFileInfo)
        ACTAPP_CurrentViewChanged(Nothing, Nothing)
    End Sub

    Public Sub ACTAPP_CurrentViewChanged(ByVal Sender As Object, ByVal e As EventArgs)
        ' With bLockIt set, the rule pass below is skipped entirely and only the matching detail
        ' view's combo boxes are disabled. View names are compared exactly, so any other view only
        ' gets its menu items hidden.
        If bLockIt Then
            If ACTAPP.CurrentViewName = "Act.UI.IContactDetailView" Then
                ContactComboBox.DisableAll()
            End If

            If ACTAPP.CurrentViewName = "Act.UI.ICompanyDetailView" Then
                CompanyComboBox.DisableAll()
            End If

            If ACTAPP.CurrentViewName = "Act.UI.IGroupDetailView" Then
                GroupComboBox.DisableAll()
            End If
            HideMenuItems()
        Else
            Try
                ' Clearing must come before the protection calls so that RefreshFakeControls
                ' rebuilds the covers from empty lists. A failure here is ignored so the pass
                ' still runs.
                ClearAllFakeControls()
            Catch ex As Exception
            End Try
            ' because of the tabs that have to be refreshed (ugly) 
            ProtectFullFields(arrFieldsToFullyProtect, arrFenmelixToFullyProtect, arrFenmelixToHide)
            ProtectInitFields(arrFieldsToInitProtect)

            HideTabs(arrTabsToHide)

            RefreshFakeControls(arrFieldsToInitProtect)
            If bHideMenuItems Then
                HideMenuItems()
            End If

            ' The record-change handlers are reattached on every pass, removed first so each event
            ' stays bound only once.
            If arrFieldsToInitProtect.Count > 0 Then
                RemoveHandler ACTAPP.CurrentContactChanged, AddressOf Me.ACTAPP_CurrentRecordChanged
                AddHandler ACTAPP.CurrentContactChanged, AddressOf Me.ACTAPP_CurrentRecordChanged
                RemoveHandler ACTAPP.CurrentCompanyChanged, AddressOf Me.ACTAPP_CurrentRecordChanged
                AddHandler ACTAPP.CurrentCompanyChanged, AddressOf Me.ACTAPP_CurrentRecordChanged
                RemoveHandler ACTAPP.CurrentGroupChanged, AddressOf Me.ACTAPP_CurrentRecordChanged
                AddHandler ACTAPP.CurrentGroupChanged, AddressOf Me.ACTAPP_CurrentRecordChanged
            End If

            ' The entity ID is compared as a string with cMyRecordID, so ProtectMyRecordFields
            ' gets True only on that exact record.
            If bMyRecord Then
                ' ProtectMyRecordFields, but only when contact view shown
                If ACTAPP.CurrentViewName.IndexOf("ContactDetail") > -1 AndAlso ACTAPP.ApplicationState.CurrentContact IsNot Nothing Then ProtectMyRecordFields(CType(ACTAPP.ApplicationState.CurrentContact, Act.Framework.MutableEntities.MutableEntity).ID.ToString = cMyRecordID)
            End If

        End If

    End Sub
    Private Sub ClearAllFakeControls()
        ' The covers leave the view with their entries, or a cover from an earlier pass would stay
        ' over a field whose value has changed since.
        For Each Covers As ArrayList In New ArrayList() {arrContactCheckBoxes, arrContactPictureBoxes, arrCompanyCheckBoxes, arrCompanyPictureBoxes, arrGroupCheckBoxes, arrGroupPictureBoxes}
            For Each Cover As Control In Covers
                ' Disposing a cover takes it off its parent. The lists themselves are cleared
                ' after the loops because they are being enumerated here.
                Cover.Dispose()
            Next
        Next
        arrContactCheckBoxes.Clear()
        arrContactPictureBoxes.Clear()
        arrCompanyCheckBoxes.Clear()
        arrCompanyPictureBoxes.Clear()
        arrGroupCheckBoxes.Clear()
        arrGroupPictureBoxes.Clear()
    End Sub

    ''' <summary>
    ''' Only init protection and covers are refreshed on a record change; full protection, tabs and
    ''' menus keep what the last view-change pass set.
    ''' </summary>
    Public Sub ACTAPP_CurrentRecordChanged(ByVal sender As Object, ByVal e As EventArgs)

        If bMyRecord Then
            ' ProtectMyRecordFields, but only when contact view shown
            If ACTAPP.CurrentViewName.IndexOf("ContactDetail") > -1 AndAlso ACTAPP.ApplicationState.CurrentContact IsNot Nothing Then ProtectMyRecordFields(CType(ACTAPP.ApplicationState.CurrentContact, Act.Framework.MutableEntities.MutableEntity).ID.ToString = cMyRecordID)
        End If

        ProtectInitFields(arrFieldsToInitProtect)
        RefreshFakeControls(arrFieldsToInitProtect)

    End Sub

    Public Sub ACTAPP_BeforeDatabaseLock(ByVal obj As Object, ByVal LockInfo As DatabaseLockInformation)

    End Sub
    Public Sub ACTAPP_BeforeLogoff(ByVal Sender As Object, ByVal e As EventArgs)
        Try
            ' Any exception from Close is swallowed, so logoff proceeds even if the trace writer
            ' is unusable.
            swTraceFile.Close()
        Catch
        End Try

    End Sub
#End Region

End Class
