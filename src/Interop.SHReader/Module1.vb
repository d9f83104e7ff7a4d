' Gates and applies per-user field protection inside the ACT application. LaunchIt runs first: it
' stores the application object, checks registration or the trial period, reads an encrypted
' password from the registry, and cross-checks it against the users and schemes data files. It
' then looks up the current user's scheme and fills the module-level protection lists. The other
' subs read those lists and `ACTAPP.CurrentViewName` to disable, hide or restore controls on the
' contact, company or group detail view. Every trace write is wrapped in its own Try, so a missing
' or broken log never changes the control flow.
Option Strict Off
Option Explicit On
Imports Act.Framework

Module Module1

    ''' <summary>
    ''' Set only by LaunchIt. Every other member dereferences it without a Nothing check, so
    ''' LaunchIt must have run before any of them is called.
    ''' </summary>
    Public ACTAPP As Act.UI.ActApplication
    Public cAppName As String = "Advanced Field Protection"
    Public cAppVersion As String = "4.4.06"
    Public cSoftwareCode As String = "AFP"
    ''' <summary>
    ''' Reused for two different registry keys: first the registration subkey, then Software\ACT. It
    ''' ends up holding whichever key LaunchIt opened last.
    ''' </summary>
    Public Key As Microsoft.Win32.RegistryKey
    ''' <summary>
    ''' Registration checker. LaunchIt sets Username and RegCode on it before it reads Registered.
    ''' </summary>
    Public ExpReg As New FenmelixRegistrationInfo(3, 11, 3, "1,?,5,8,4,?,2,6,7,3,?", "FIELDPROTECTION")
    ''' <summary>
    ''' Per-user registry path under HKEY_CURRENT_USER. Registration codes sit in its Registration
    ''' subkey, with one value per ACT logon name.
    ''' </summary>
    Public cAppKey As String = "Software\Fenmelix\" & cAppName
    ''' <summary>
    ''' Trial length compared with clsLock.UsedDays. A result below zero ends the trial.
    ''' </summary>
    Public cTrialDays As Integer = 21
    ''' <summary>
    ''' Built from the host's startup path when the module's fields are initialised. The data files,
    ''' trace log and MyRecord marker file are all resolved under this folder.
    ''' </summary>
    Public cAppPath As String = Application.StartupPath() & "\Plugins\Fenmelix\Advanced Field Protection"
    ''' <summary>
    ''' Name of the registry value under Software\ACT that holds the encrypted password.
    ''' </summary>
    Public cKeyPassword As String = "Insfp"
    ''' <summary>
    ''' Decrypted password. When it is empty, LaunchIt applies no protection and returns False.
    ''' </summary>
    Private sPassword As String
    Public bHideMenuItems As Boolean
    ''' <summary>
    ''' Set when a password is configured but a data file is missing or the passwords disagree.
    ''' LaunchIt never resets it, so a True from an earlier call persists into later calls.
    ''' </summary>
    Public bLockIt As Boolean
    ''' <summary>
    ''' Database name produced by FileInfoExt.CoreFileName. Both data-file readers receive it.
    ''' </summary>
    Public sDBName As String
    ''' <summary>
    ''' Recreated on every LaunchIt. If creation fails it stays Nothing, and each later write throws
    ''' and is swallowed by its own Try.
    ''' </summary>
    Public swTraceFile As System.IO.StreamWriter
    Public UserFileData As clsUserFileData
    Public DataFileData As clsDataFileData


    ''' <summary>
    ''' These three lists belong to the current user's scheme. LaunchIt replaces them with the
    ''' results of GetItemsToProtect.
    ''' </summary>
    Public arrFieldsToFullyProtect As New ArrayList
    Public arrFieldsToInitProtect As New ArrayList
    Public arrTabsToHide As New ArrayList
    Public Schemes As New Hashtable
    ''' <summary>
    ''' Maps a user's ACT display name to a scheme name (see the lookup in LaunchIt).
    ''' </summary>
    Public UsersData As New Hashtable
    Public cSchemesFile As String = cAppPath & "\Data.dat"
    Public cUsersFile As String = cAppPath & "\Users.dat"
    ''' <summary>
    ''' Parallel lists of display controls used by RefreshFakeControls. Each entry's Tag must hold
    ''' the matching field wrapper. The entries are used late-bound, which relies on Option Strict
    ''' Off.
    ''' </summary>
    Public arrContactCheckBoxes As New ArrayList
    Public arrContactPictureBoxes As New ArrayList
    Public arrCompanyCheckBoxes As New ArrayList
    Public arrCompanyPictureBoxes As New ArrayList
    Public arrGroupCheckBoxes As New ArrayList
    Public arrGroupPictureBoxes As New ArrayList
    ''' <summary>
    ''' ID of the current user's own contact record, as returned by GetMyRecord.
    ''' </summary>
    Public cMyRecordID As String
    Public TraceFilePath As String = cAppPath & "\Trace.log"
    Private FileIfExistsBlockMyRecord As IO.FileInfo = New IO.FileInfo(cAppPath & "\MyRecord.txt")
    ''' <summary>
    ''' True when MyRecord.txt exists in the plugin folder. It is checked once, at field
    ''' initialisation, so later creation or deletion of the file is not seen.
    ''' </summary>
    Public bMyRecord As Boolean = FileIfExistsBlockMyRecord.Exists()
    ''' <summary>
    ''' Keyed entries for the extra controls, filled from the ExpoCtrlFull and ExpoCtrlInit
    ''' protection types respectively.
    ''' </summary>
    Public arrFenmelixToFullyProtect As New ArrayList
    Public arrFenmelixToHide As New ArrayList
    ''' <summary>
    ''' The only switch for tracing. It is initialised True and never changed in this module.
    ''' </summary>
    Private bTracingOn As Boolean = True
    ''' <summary>
    ''' Cached wrappers for the My Record fields, created once by ProtectMyRecordFields. ccCompany
    ''' here is a ContactComboBox, which differs from the CompanyComboBox local of the same name in
    ''' ProtectFullFields.
    ''' </summary>
    Public ccContact As ContactComboBox
    Public ccCompany As ContactComboBox
    Public ccAddress1 As ContactComboBox
    Public ccAddress2 As ContactComboBox
    Public ccAddress3 As ContactComboBox
    Public ccCity As ContactComboBox
    Public ccState As ContactComboBox
    Public ccZip As ContactComboBox

    ''' <summary>
    ''' Returns True only when a scheme has been applied, or when bLockIt was already True from an
    ''' earlier call. Every Exit Function path returns the default False. The order of steps
    ''' matters: tracing setup, then registration or trial, then password, then the file checks,
    ''' then the password cross-check, and only then the scheme lookup.
    ''' </summary>
    Public Function LaunchIt(ByVal ACTAPPL As Act.UI.ActApplication) As Boolean

        Try   'Tracing
            If bTracingOn Then
                ' File.Delete does not fail for a missing file, but it throws when the folder is
                ' missing. That skips CreateText and leaves swTraceFile Nothing for this session.
                System.IO.File.Delete(TraceFilePath)
                swTraceFile = System.IO.File.CreateText(TraceFilePath)
                swTraceFile.WriteLine("=======================================")
                swTraceFile.WriteLine(Now())
                swTraceFile.WriteLine(cAppVersion) 'add exp version
                swTraceFile.WriteLine(ACTAPPL.PADFileToOpen)
                swTraceFile.WriteLine("---------------------------------------")
                swTraceFile.Flush()
            End If
        Catch ex As Exception 'Tracing
        End Try
        ACTAPP = ACTAPPL
        Try   'Tracing
            If bTracingOn Then
                swTraceFile.WriteLine("ACTAPP=OK")
                swTraceFile.Flush()
            End If
        Catch ex As Exception 'Tracing
        End Try
        ' Not wrapped in Try, so a failure reading the My Record ID propagates to the caller.
        cMyRecordID = ACTAPP.ActFramework.Contacts.GetMyRecord.ID.ToString
        Try   'Tracing
            If bTracingOn Then
                swTraceFile.WriteLine("cMyRecordID=" & cMyRecordID)
                swTraceFile.Flush()
            End If
        Catch ex As Exception 'Tracing
        End Try
        ExpReg.Username = ACTAPP.ActFramework.CurrentUser.UserLogOn
        ' CreateSubKey opens the key or creates it. A logon name with no stored value gives
        ' Nothing, and CStr turns that into an empty RegCode.
        Key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(cAppKey & "\Registration")
        ExpReg.RegCode = CStr(Key.GetValue(ExpReg.Username))
        Try   'Tracing
            If bTracingOn Then
                swTraceFile.WriteLine("Username=" + ACTAPP.ActFramework.CurrentUser.DisplayName)
                swTraceFile.Flush()
            End If
        Catch ex As Exception 'Tracing
        End Try
        ' Without registration the trial decides. For example, with 21 trial days, UsedDays 21
        ' gives 0 and continues, while UsedDays 22 gives -1 and returns False. Any exception from
        ' clsLock also returns False.
        If Not ExpReg.Registered Then
            Try
                Dim Lock As New clsLock(cAppName, cSoftwareCode)
                If cTrialDays - Lock.UsedDays < 0 Then
                    Try   'Tracing
                        If bTracingOn Then
                            swTraceFile.WriteLine("Trial Expired")
                            swTraceFile.Flush()
                        End If
                    Catch ex As Exception 'Tracing
                    End Try
                    Exit Function
                End If
            Catch ex As Exception
                Try   'Tracing
                    If bTracingOn Then
                        swTraceFile.WriteLine("Error trial")
                        swTraceFile.Flush()
                    End If
                Catch
                End Try

                Exit Function
            End Try
        End If
        Dim fil As New FileInfoExt(ACTAPP.ActFramework.ActDatabase.DatabasePath)
        sDBName = fil.CoreFileName
        Try   'Tracing
            If bTracingOn Then
                swTraceFile.WriteLine("sDBName=" & sDBName)
                swTraceFile.Flush()
            End If
        Catch 'Tracing
        End Try
        ' GetValue falls back to "" when the value is absent, so DecryptString then receives an
        ' empty string.
        Key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\ACT")
        sPassword = Crypto.DecryptString(CStr(Key.GetValue(cKeyPassword, "")))
        Try   'Tracing
            If bTracingOn Then
                swTraceFile.WriteLine("sPassword set=" & CStr(sPassword <> ""))
                swTraceFile.Flush()
            End If
        Catch 'Tracing
        End Try
        ' Protection applies only when a password is configured. The Else branch is empty, so with
        ' no password the function returns False and the protection lists keep their previous
        ' contents.
        If sPassword <> "" Then
            ' Both the users file and the schemes file must exist. A missing file sets bLockIt and
            ' returns False before either file is read.
            Dim fileChk As System.IO.FileInfo = New System.IO.FileInfo(cUsersFile)
            If Not fileChk.Exists Then
                bLockIt = True
                Try   'Tracing
                    If bTracingOn Then
                        swTraceFile.WriteLine("Usersfile.Exists=" + CStr(fileChk.Exists))
                        swTraceFile.Flush()
                    End If
                Catch 'Tracing
                End Try
                Exit Function
            Else
                fileChk = New System.IO.FileInfo(cSchemesFile)
                If Not fileChk.Exists Then
                    bLockIt = True
                    Try   'Tracing
                        If bTracingOn Then
                            swTraceFile.WriteLine("DataFile.Exists=" + CStr(fileChk.Exists))
                            swTraceFile.Flush()
                        End If
                    Catch 'Tracing
                    End Try
                    Exit Function
                End If
            End If

            ' Clearing happens before loading, so every later early exit (password mismatch, empty
            ' tables, no scheme) leaves the protection lists empty. ProtectFullFields and
            ' ProtectInitFields then do nothing on those exits.
            UsersData.Clear()
            Schemes.Clear()
            arrFieldsToFullyProtect.Clear()
            arrFieldsToInitProtect.Clear()
            arrTabsToHide.Clear()
            arrFenmelixToFullyProtect.Clear()
            arrFenmelixToHide.Clear()
            bHideMenuItems = False
            UserFileData = New clsUserFileData(cUsersFile, sDBName)
            UsersData = UserFileData.UsersData
            DataFileData = New clsDataFileData(cSchemesFile, sDBName)
            Schemes = DataFileData.SchemesData
            ' All three passwords must be equal. For example, a registry and data-file value of
            ' "x" with a users-file value of "y" fails the second test and locks.
            If sPassword <> DataFileData.Password OrElse _
               sPassword <> UserFileData.Password OrElse _
               DataFileData.Password <> UserFileData.Password Then
                bLockIt = True
                Try   'Tracing
                    If bTracingOn Then
                        swTraceFile.WriteLine("Password don't match")
                        swTraceFile.Flush()
                    End If
                Catch 'Tracing
                End Try
                Exit Function
            End If
            ' An empty users table or schemes table returns False without setting bLockIt.
            If UsersData.Count = 0 OrElse Schemes.Count = 0 Then
                Try   'Tracing
                    If bTracingOn Then
                        swTraceFile.WriteLine("UsersData.Count=" + CStr(UsersData.Count))
                        swTraceFile.WriteLine("Schemes.Count=" + CStr(Schemes.Count))
                        swTraceFile.Flush()
                    End If
                Catch 'Tracing
                End Try

                Exit Function
            End If
            ' bLockIt can only be True at this point if an earlier call set it, because each
            ' locking path in this call has already exited.
            If bLockIt Then
                Return True
            End If
            ' The lookup uses the display name, not the logon name used for registration.
            ' Hashtable.Item gives Nothing for an unknown user, CStr turns it into "", and the
            ' next branch handles that case.
            Dim schemeName As String = CStr(UsersData.Item(ACTAPP.ActFramework.CurrentUser.DisplayName))
            Try   'Tracing
                If bTracingOn Then
                    swTraceFile.WriteLine("Scheme of current user: " & schemeName)
                    swTraceFile.Flush()
                End If
            Catch 'Tracing
            End Try
            If schemeName = "" Then
                ' A user without a scheme goes to ContactComboBox.DisableAll, and the function
                ' returns False.
                ContactComboBox.DisableAll()
                Exit Function
            End If
            ' Each protection type gets its own list from the same scheme. Only full protection is
            ' applied here. ProtectInitFields, HideTabs and HideMenuItems are not called by
            ' LaunchIt; they read these module fields when invoked.
            arrFieldsToFullyProtect = DataFileData.GetItemsToProtect(schemeName, clsDataFileData.ProtectType.Full)
            arrFieldsToInitProtect = DataFileData.GetItemsToProtect(schemeName, clsDataFileData.ProtectType.Init)
            arrTabsToHide = DataFileData.GetItemsToProtect(schemeName, clsDataFileData.ProtectType.Tabs)
            arrFenmelixToFullyProtect = DataFileData.GetItemsToProtect(schemeName, _
                                                                          clsDataFileData.ProtectType.ExpoCtrlFull)
            arrFenmelixToHide = DataFileData.GetItemsToProtect(schemeName, _
                                                                  clsDataFileData.ProtectType.ExpoCtrlInit)
            bHideMenuItems = DataFileData.IsMenuHide(schemeName)
            ProtectFullFields(arrFieldsToFullyProtect, _
                              arrFenmelixToFullyProtect, arrFenmelixToHide)
            Return True
        Else

        End If
    End Function


    ''' <summary>
    ''' Disables every listed field on the current detail view, then disables or hides the keyed
    ''' extra controls that match that view's record type. Each item has its own Try, so a field
    ''' missing from the layout is skipped and the rest are still processed.
    ''' </summary>
    Public Sub ProtectFullFields(ByVal FieldsToFullyProtect As ArrayList, _
                                 ByVal FenmelixFullyProtect As ArrayList, _
                                 ByVal FenmelixToHide As ArrayList)
        Try   'Tracing
            If bTracingOn Then
                swTraceFile.WriteLine("FieldsToFullyProtect.Count: " & _
                FieldsToFullyProtect.Count)
                swTraceFile.Flush()
            End If
        Catch
        End Try 'Tracing
        ' An empty field list exits before the keyed-control lists are read, so those lists are
        ' only processed when at least one regular field is listed.
        If FieldsToFullyProtect.Count = 0 Then
            Exit Sub
        End If
        Dim ccContact As ContactComboBox
        Dim ccCompany As CompanyComboBox
        Dim ccGroup As GroupComboBox
        Dim Fenmelix As FenmelixControl
        Dim item As String
        Dim KeyArray() As String
        Dim sCurrentViewName As String
        sCurrentViewName = ACTAPP.CurrentViewName
        Try   'Tracing
            If bTracingOn Then
                swTraceFile.WriteLine("sCurrentViewName: " & _
                sCurrentViewName)
                swTraceFile.Flush()
            End If
        Catch
        End Try 'Tracing
        ' CurrentViewName is Nothing when no view is current, and then nothing is protected.
        If sCurrentViewName Is Nothing Then
            Exit Sub
        End If
        ' View selection is a substring test on the view name, checked in the order contact,
        ' company, group. Any other view falls through with no change.
        If sCurrentViewName.IndexOf("ContactDetail") > -1 Then
            'Protect all field in this current view
            For Each item In FieldsToFullyProtect
                Try
                    ' Passes True as the second argument, whereas ProtectInitFields passes False
                    ' for the same field names.
                    ccContact = New ContactComboBox(item.ToString, True)
                    ccContact.Enabled = False
                    Try   'Tracing
                        If bTracingOn Then
                            swTraceFile.WriteLine("e.Current.ToString: " + item.ToString)
                            swTraceFile.WriteLine("contactCbo.Name: " + ccContact.Name)
                            swTraceFile.Flush()
                        End If
                    Catch ex As Exception
                    End Try
                Catch ex As Exception
                    Try   'Tracing
                        If bTracingOn Then
                            swTraceFile.WriteLine(ex.Message)
                            swTraceFile.Flush()
                        End If
                    Catch 'Tracing
                    End Try
                End Try
            Next
            If FenmelixFullyProtect.Count > 0 Then
                For Each item In FenmelixFullyProtect
                    Try

                        ' Each entry must have exactly three comma-separated parts. The first part
                        ' selects the record type: 0 contact, 1 company, 2 group. For example,
                        ' "0,a,b" builds FenmelixControl("a","b") on a contact view, while "1,a,b"
                        ' and "0,a,b,c" are skipped there.
                        KeyArray = item.ToString.Split(New Char() {","c})
                        If KeyArray.GetUpperBound(0) <> 2 Then
                            Continue For
                        End If
                        If KeyArray(0) <> "0" Then
                            Continue For
                        End If
                        Fenmelix = New FenmelixControl(KeyArray(1), KeyArray(2))
                        Fenmelix.Enabled = False
                    Catch ex As Exception
                    End Try
                Next
            End If
            ' Same entry format and record-type filter as the loop above, but the matched control
            ' is hidden rather than disabled.
            If FenmelixToHide.Count > 0 Then
                For Each item In FenmelixToHide
                    Try
                        KeyArray = item.ToString.Split(New Char() {","c})
                        If KeyArray.GetUpperBound(0) <> 2 Then
                            Continue For
                        End If
                        If KeyArray(0) <> "0" Then
                            Continue For
                        End If
                        Fenmelix = New FenmelixControl(KeyArray(1), KeyArray(2))
                        Fenmelix.Visible = False
                    Catch ex As Exception
                    End Try
                Next
            End If
        ElseIf sCurrentViewName.IndexOf("CompanyDetail") > -1 Then
            'Protect all field in this current view
            For Each item In FieldsToFullyProtect
                Try
                    ' Unlike the contact branch, failures here are swallowed without tracing.
                    ccCompany = New CompanyComboBox(item.ToString, True)
                    ccCompany.Enabled = False
                Catch ex As Exception
                End Try
            Next
            If FenmelixFullyProtect.Count > 0 Then
                For Each item In FenmelixFullyProtect
                    Try
                        KeyArray = item.ToString.Split(New Char() {","c})
                        If KeyArray.GetUpperBound(0) <> 2 Then
                            Continue For
                        End If
                        ' Company views accept only entries whose first part is "1".
                        If KeyArray(0) <> "1" Then
                            Continue For
                        End If
                        Fenmelix = New FenmelixControl(KeyArray(1), KeyArray(2))
                        Fenmelix.Enabled = False
                    Catch ex As Exception
                    End Try
                Next
            End If
            If FenmelixToHide.Count > 0 Then
                For Each item In FenmelixToHide
                    Try
                        KeyArray = item.ToString.Split(New Char() {","c})
                        If KeyArray.GetUpperBound(0) <> 2 Then
                            Continue For
                        End If
                        If KeyArray(0) <> "1" Then
                            Continue For
                        End If
                        Fenmelix = New FenmelixControl(KeyArray(1), KeyArray(2))
                        Fenmelix.Visible = False
                    Catch ex As Exception
                    End Try
                Next
            End If
        ElseIf sCurrentViewName.IndexOf("GroupDetail") > -1 Then
            'Protect all field in this current view
            For Each item In FieldsToFullyProtect
                Try
                    ccGroup = New GroupComboBox(item.ToString, True)
                    ccGroup.Enabled = False
                Catch ex As Exception
                End Try
            Next
            If FenmelixFullyProtect.Count > 0 Then
                For Each item In FenmelixFullyProtect
                    Try
                        KeyArray = item.ToString.Split(New Char() {","c})
                        If KeyArray.GetUpperBound(0) <> 2 Then
                            Continue For
                        End If
                        ' Group views accept only entries whose first part is "2".
                        If KeyArray(0) <> "2" Then
                            Continue For
                        End If
                        Fenmelix = New FenmelixControl(KeyArray(1), KeyArray(2))
                        Fenmelix.Enabled = False
                    Catch ex As Exception
                    End Try
                Next
            End If
            If FenmelixToHide.Count > 0 Then
                For Each item In FenmelixToHide
                    Try
                        KeyArray = item.ToString.Split(New Char() {","c})
                        If KeyArray.GetUpperBound(0) <> 2 Then
                            Continue For
                        End If
                        If KeyArray(0) <> "2" Then
                            Continue For
                        End If
                        Fenmelix = New FenmelixControl(KeyArray(1), KeyArray(2))
                        Fenmelix.Visible = False
                    Catch ex As Exception
                    End Try
                Next
            End If
        End If
    End Sub


    ''' <summary>
    ''' Init protection leaves a field editable only while it is still empty. For example, a text
    ''' field with Value Nothing becomes enabled, one holding "Acme" becomes disabled, and a
    ''' checkbox becomes disabled once its Value no longer equals "False".
    ''' </summary>
    Public Sub ProtectInitFields(ByVal FieldsToInitProtect As ArrayList)
        If FieldsToInitProtect.Count = 0 Then
            Exit Sub
        End If
        Dim ccContact As ContactComboBox
        Dim ccCompany As CompanyComboBox
        Dim ccGroup As GroupComboBox
        Dim Fenmelix As FenmelixControl
        Dim item As String
        Dim sCurrentViewName As String
        sCurrentViewName = ACTAPP.CurrentViewName
        If sCurrentViewName Is Nothing Then
            Exit Sub
        End If
        If sCurrentViewName.IndexOf("ContactDetail") > -1 Then
            For Each item In FieldsToInitProtect
                Try
                    ccContact = New ContactComboBox(item.ToString, False)
                    ' Checkboxes always hold a value, so the Nothing test would not work for them.
                    ' Their value is compared with "False" instead.
                    If TypeOf ccContact.LayoutControl Is Act.Framework.ComponentModel.ContactCheckBox Then
                        ccContact.Enabled = ccContact.Value = "False"
                    Else
                        ccContact.Enabled = (ccContact.Value Is Nothing)
                    End If
                Catch ex As Exception
                End Try
            Next
        ElseIf sCurrentViewName.IndexOf("CompanyDetail") > -1 Then
            For Each item In FieldsToInitProtect
                Try
                    ccCompany = New CompanyComboBox(item.ToString, False)
                    If TypeOf ccCompany.LayoutControl Is Act.Framework.ComponentModel.CompanyCheckBox Then
                        ccCompany.Enabled = ccCompany.Value = "False"
                    Else
                        ccCompany.Enabled = (ccCompany.Value Is Nothing)
                    End If
                Catch ex As Exception
                End Try
            Next
        ElseIf sCurrentViewName.IndexOf("GroupDetail") > -1 Then
            For Each item In FieldsToInitProtect
                Try
                    ccGroup = New GroupComboBox(item.ToString, False)
                    If TypeOf ccGroup.LayoutControl Is Act.Framework.ComponentModel.GroupCheckBox Then
                        ccGroup.Enabled = ccGroup.Value = "False"
                    Else
                        ccGroup.Enabled = (ccGroup.Value Is Nothing)
                    End If
                Catch ex As Exception
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Syncs each display control with its field wrapper's value on the current detail view. A set
    ''' value is shown in the display control and the real field is hidden. An unset value either
    ''' restores the real field or, for fully protected fields, keeps the display control showing an
    ''' empty state. One Try covers each whole loop, so the first exception stops the remaining
    ''' entries of that list.
    ''' </summary>
    Public Sub RefreshFakeControls(ByVal FieldsToInitProtect As ArrayList)


        ' Unlike the other subs, the view name is used without a Nothing check.
        Dim sCurrentViewName As String = ACTAPP.CurrentViewName
        If sCurrentViewName.IndexOf("ContactDetail") > -1 Then
            'Hide Checked CheckBoxes
            Dim ValueCbo As Integer
            Try
                For ValueCbo = 0 To arrContactCheckBoxes.Count - 1
                    Dim cbo As ContactComboBox
                    cbo = arrContactCheckBoxes(ValueCbo).Tag
                    ' Late-bound comparison under Option Strict Off. The contact branch shows the
                    ' state through embedded images, while the company and group branches set
                    ' checkstate.
                    If cbo.Value = True Then
                        arrContactCheckBoxes(ValueCbo).Image = _
                            Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Interop.SHReader.checked.gif"))
                        arrContactCheckBoxes(ValueCbo).visible = True
                        cbo.Visible = False
                    Else
                        If Not cbo.FullProtect Then
                            cbo.Visible = True
                            arrContactCheckBoxes(ValueCbo).visible = False
                        Else
                            arrContactCheckBoxes(ValueCbo).visible = True
                            arrContactCheckBoxes(ValueCbo).Image = _
                                Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Interop.SHReader.unchecked.gif"))
                        End If
                    End If
                Next
            Catch ex As Exception
            End Try
            Dim ValuePicture As Integer
            Try
                For ValuePicture = 0 To arrContactPictureBoxes.Count - 1
                    Dim cbo As ContactComboBox
                    cbo = arrContactPictureBoxes(ValuePicture).Tag
                    Dim theImage As Image
                    ' CType throws when Value holds something other than an Image, which ends this
                    ' loop. The company and group branches rely on implicit conversion instead.
                    theImage = CType(cbo.Value, Image)
                    If Not theImage Is Nothing Then
                        arrContactPictureBoxes(ValuePicture).Image = theImage
                        arrContactPictureBoxes(ValuePicture).Visible = True
                        cbo.Visible = False
                    Else
                        If Not cbo.FullProtect Then
                            cbo.Visible = True
                            arrContactPictureBoxes(ValuePicture).Visible = False
                        Else

                            ' Visibility is left unchanged here; only the image is cleared.
                            arrContactPictureBoxes(ValuePicture).Image = Nothing
                        End If
                    End If
                Next
            Catch ex As Exception
            End Try
        ElseIf sCurrentViewName.IndexOf("CompanyDetail") > -1 Then
            Dim ValueCbo As Integer
            Try
                For ValueCbo = 0 To arrCompanyCheckBoxes.Count - 1
                    Dim cbo As CompanyComboBox
                    cbo = arrCompanyCheckBoxes(ValueCbo).Tag
                    If cbo.Value = True Then
                        arrCompanyCheckBoxes(ValueCbo).checkstate = CheckState.Checked
                        arrCompanyCheckBoxes(ValueCbo).visible = True
                        cbo.Visible = False
                    Else
                        If Not cbo.FullProtect Then
                            cbo.Visible = True
                            arrCompanyCheckBoxes(ValueCbo).visible = False
                        Else

                            ' The display checkbox keeps its current visibility and only shows the
                            ' unchecked state.
                            arrCompanyCheckBoxes(ValueCbo).checkstate = CheckState.Unchecked
                        End If
                    End If
                Next
            Catch ex As Exception
            End Try
            Dim ValuePicture As Integer
            Try
                For ValuePicture = 0 To arrCompanyPictureBoxes.Count - 1
                    Dim cbo As CompanyComboBox
                    cbo = arrCompanyPictureBoxes(ValuePicture).Tag
                    Dim theImage As Image
                    theImage = cbo.Value
                    If Not theImage Is Nothing Then
                        arrCompanyPictureBoxes(ValuePicture).Image = cbo.Value
                        arrCompanyPictureBoxes(ValuePicture).Visible = True
                        cbo.Visible = False
                    Else
                        If Not cbo.FullProtect Then
                            cbo.Visible = True
                            arrCompanyPictureBoxes(ValuePicture).Visible = False
                        Else

                            arrCompanyPictureBoxes(ValuePicture).Image = Nothing
                        End If
                    End If
                Next
            Catch ex As Exception
            End Try
        ElseIf sCurrentViewName.IndexOf("GroupDetail") > -1 Then
            Dim ValueCbo As Integer
            Try
                For ValueCbo = 0 To arrGroupCheckBoxes.Count - 1
                    Dim cbo As GroupComboBox
                    cbo = arrGroupCheckBoxes(ValueCbo).Tag
                    If cbo.Value = True Then
                        arrGroupCheckBoxes(ValueCbo).checkstate = CheckState.Checked
                        arrGroupCheckBoxes(ValueCbo).visible = True
                        cbo.Visible = False
                    Else
                        If Not cbo.FullProtect Then
                            cbo.Visible = True
                            arrGroupCheckBoxes(ValueCbo).visible = False
                        Else

                            arrGroupCheckBoxes(ValueCbo).checkstate = CheckState.Unchecked
                        End If
                    End If
                Next
            Catch ex As Exception
            End Try
            Dim ValuePicture As Integer
            Try
                For ValuePicture = 0 To arrGroupPictureBoxes.Count - 1
                    Dim cbo As GroupComboBox
                    cbo = arrGroupPictureBoxes(ValuePicture).Tag
                    Dim theImage As Image
                    theImage = cbo.Value
                    If Not theImage Is Nothing Then
                        arrGroupPictureBoxes(ValuePicture).Image = cbo.Value
                        arrGroupPictureBoxes(ValuePicture).Visible = True
                        cbo.Visible = False
                    Else
                        If Not cbo.FullProtect Then
                            cbo.Visible = True
                            arrGroupPictureBoxes(ValuePicture).Visible = False
                        Else

                            arrGroupPictureBoxes(ValuePicture).Image = Nothing
                        End If
                    End If
                Next
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Removes each listed tab page from its parent TabControl on the current detail view. Each
    ''' removed tab's Text plus "|" is appended to the parent's Tag. For example, hiding "Notes" and
    ''' then "Details" from a Tag that starts as Nothing leaves "Notes|Details|".
    ''' </summary>
    Public Sub HideTabs(ByVal TabsToHide As ArrayList)
        If TabsToHide.Count = 0 Then
            Exit Sub
        End If
        Dim LayoutTabPage As LayoutTabPage
        Dim Tabpage As String
        Dim sCurrentViewName As String
        sCurrentViewName = ACTAPP.CurrentViewName
        If sCurrentViewName Is Nothing Then
            Exit Sub
        End If
        If sCurrentViewName.IndexOf("ContactDetail") > -1 Then

            For Each Tabpage In TabsToHide
                Try
                    LayoutTabPage = New LayoutTabPage(Tabpage.ToString, Act.Framework.RecordType.Contact)
                    Dim ChildControl As System.Windows.Forms.TabControl
                    ' The parent must be a TabControl. Any other parent makes the assignment
                    ' throw, and that tab is skipped.
                    ChildControl = LayoutTabPage.Parent
                    ChildControl.Controls.Remove(LayoutTabPage.TabPage)
                    ' Tag is an Object, so this is a late-bound concatenation. Nothing
                    ' concatenates as an empty string.
                    ChildControl.Tag &= LayoutTabPage.Text & "|"
                Catch ex As Exception
                End Try
            Next
        ElseIf sCurrentViewName.IndexOf("CompanyDetail") > -1 Then

            For Each Tabpage In TabsToHide
                Try
                    LayoutTabPage = New LayoutTabPage(Tabpage.ToString, Act.Framework.RecordType.Company)
                    Dim ChildControl As System.Windows.Forms.TabControl
                    ChildControl = LayoutTabPage.Parent
                    ChildControl.Controls.Remove(LayoutTabPage.TabPage)
                    ChildControl.Tag &= LayoutTabPage.Text & "|"
                Catch ex As Exception
                End Try
            Next
        ElseIf sCurrentViewName.IndexOf("GroupDetail") > -1 Then

            For Each Tabpage In TabsToHide
                Try
                    LayoutTabPage = New LayoutTabPage(Tabpage.ToString, Act.Framework.RecordType.Group)
                    Dim ChildControl As System.Windows.Forms.TabControl
                    ChildControl = LayoutTabPage.Parent
                    ChildControl.Controls.Remove(LayoutTabPage.TabPage)
                    ChildControl.Tag &= LayoutTabPage.Text & "|"
                Catch ex As Exception
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Disables the edit menu's replace, swap and copy data commands by scanning every
    ''' MenuToolbarManager item for an exact, case-sensitive name match. bHideMenuItems is set by
    ''' LaunchIt but not read here.
    ''' </summary>
    Public Sub HideMenuItems()
        Dim MenuCommandsNames As String() = New String() _
                {"act-ui://com.act/application/menu/edit/replacedata", _
                 "act-ui://com.act/application/menu/edit/swapdata", _
                 "act-ui://com.act/application/menu/edit/copydata"}
        Dim MenuCommandsList As ArrayList = New ArrayList
        MenuCommandsList.AddRange(MenuCommandsNames)
        Dim i As Integer
        For i = 0 To ACTAPP.MenuToolbarManager.Items.Count - 1
            If MenuCommandsList.Contains(ACTAPP.MenuToolbarManager.Items(i).Name) Then
                ACTAPP.MenuToolbarManager.Items(i).Enabled = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Locks or unlocks the eight name, company and business-address fields of the My Record
    ''' contact.
    ''' </summary>
    Public Sub ProtectMyRecordFields(ByVal Protect As Boolean)
        Try
            ' The wrappers are built once and cached in the module fields. If a later constructor
            ' throws, ccContact is already set, so the remaining fields stay Nothing and are never
            ' retried.
            If ccContact Is Nothing Then
                ccContact = New ContactComboBox("TBL_CONTACT.FULLNAME")
                ccCompany = New ContactComboBox("TBL_CONTACT.COMPANYNAME")
                ccAddress1 = New ContactComboBox("TBL_CONTACT.BUSINESS_LINE1")
                ccAddress2 = New ContactComboBox("TBL_CONTACT.BUSINESS_LINE2")
                ccAddress3 = New ContactComboBox("TBL_CONTACT.BUSINESS_LINE3")
                ccCity = New ContactComboBox("TBL_CONTACT.BUSINESS_CITY")
                ccState = New ContactComboBox("TBL_CONTACT.BUSINESS_STATE")
                ccZip = New ContactComboBox("TBL_CONTACT.BUSINESS_POSTALCODE")
            End If
        Catch ex As Exception
        End Try
        ' One Try covers all eight assignments, so the first failure, such as a field still
        ' Nothing, leaves the remaining fields unchanged.
        Try
            ccContact.Enabled = Not Protect
            ccCompany.Enabled = Not Protect
            ccAddress1.Enabled = Not Protect
            ccAddress2.Enabled = Not Protect
            ccAddress3.Enabled = Not Protect
            ccCity.Enabled = Not Protect
            ccState.Enabled = Not Protect
            ccZip.Enabled = Not Protect
        Catch ex As Exception

        End Try
        ' Unlocking hands the fields back to the scheme, whose protection holds on them too.
        If Not Protect Then
            ProtectFullFields(arrFieldsToFullyProtect, arrFenmelixToFullyProtect, arrFenmelixToHide)
            ' Init protection runs after full protection, so fields that already hold a value
            ' become read-only again.
            ProtectInitFields(arrFieldsToInitProtect)
        End If
    End Sub
End Module
