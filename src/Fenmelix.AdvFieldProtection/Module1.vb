' Holds the add-in's shared state and the launch sequence behind its menu entry. LaunchIt stores
' the host application and checks this user's registration, showing the trial form if the user is
' not registered. It then reads the stored admin password, loads the users and schemes files for
' the open database, and lets only Administrator-role users past a password login into the main
' form. The shared RegistryKey Key is reassigned by most routines here and in the other modules,
' so it holds whatever subkey was opened last. LaunchIt attaches global exception handlers on each
' launch, and they show the error form only for this add-in's own exceptions.
Imports Act.UI
Imports Microsoft.Win32
Imports Act.Framework
Imports Act.Framework.Client
Imports System.Reflection
Imports System.Threading
Imports Fenmelix.ExpRegistration

Module Module1

#Region "Public Variables"

  Public ACTAPP As ActApplication
  Public cAppName As String = "Advanced Field Protection"
  Public cAppVersion As String = "4.4.06"
  Public cSoftwareCode As String = "AFP"
  Public cTrialDays As Integer = 21
  ''' <summary>
  ''' FormTrial receives this shared instance; LaunchIt sets its Username and RegCode before reading
  ''' Registered.
  ''' </summary>
  Public ExpReg As New FenmelixRegistrationInfo(3, 11, 3, "1,?,5,8,4,?,2,6,7,3,?", "FIELDPROTECTION")

  ''' <summary>
  ''' The registry key and data file paths below are all built from cAppName. Renaming it moves
  ''' them, e.g. "Software\Fenmelix\Advanced Field Protection".
  ''' </summary>
  Public cAppKey As String = "Software\Fenmelix\" & cAppName
  Public cAppPath As String = Application.StartupPath & "\Plugins\Fenmelix\" & cAppName
  Public cSchemesFile As String = cAppPath & "\Data.dat"
  Public cUsersFile As String = cAppPath & "\Users.dat"

  Public Key As RegistryKey
  Public IniFile As IniReader


  ''' <summary>
  ''' LaunchIt replaces both tables with the tables held by the file readers; until then, or when a
  ''' file is missing, they stay empty after the Clear calls.
  ''' </summary>
  Public UsersData As New Hashtable
  Public Schemes As New Hashtable
  Public cKeyPassword As String = "Insfp"

  Public frmMain As frmMain

  Public sPassword As String
  Public UserFileData As clsUserFileData
  Public DataFileData As clsDataFileData
  Public sDBName As String

  Private cFileBlockerName As String = Application.StartupPath & "\Plugins\Interop.SHReader.DLL"


  Public cNone As String = "_None"
  Public arrContactCheckBoxes As New ArrayList
  Public arrContactPictureBoxes As New ArrayList

  Public arrCompanyCheckBoxes As New ArrayList
  Public arrCompanyPictureBoxes As New ArrayList

  Public arrGroupCheckBoxes As New ArrayList
  Public arrGroupPictureBoxes As New ArrayList


#End Region

#Region "Main Entry Point"

  Sub Main()

  End Sub


  Public Sub LaunchIt(ByVal ACTAPPL As ActApplication)
    ' Removed first, so each error is shown once however many times the entry is clicked.
    RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf UnhandledException
    RemoveHandler Application.ThreadException, AddressOf GlobalExceptionControl
    AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf UnhandledException
    AddHandler Application.ThreadException, AddressOf GlobalExceptionControl

    ACTAPP = ACTAPPL
    ' The logon name doubles as the registry value name holding that user's registration code, so
    ' each host user is registered separately under the Registration subkey.
    ExpReg.Username = ACTAPP.ActFramework.CurrentUser.UserLogOn
    Key = Registry.CurrentUser.CreateSubKey(cAppKey & "\Registration")
    ' GetValue returns Nothing when this user has no stored code.
    ExpReg.RegCode = Key.GetValue(ExpReg.Username)

    If Not ExpReg.Registered Then
      Dim F As New FormTrial(ExpReg, cAppName, cSoftwareCode, cTrialDays, cAppKey)
      ' Any result other than OK from the trial form stops the launch before any file is read.
      If F.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub
    End If

    Dim FileInfo As New FileInfoExt(ACTAPP.ActFramework.ActDatabase.DatabasePath)
    ' Both data file readers are given this core database name along with their file path.
    sDBName = FileInfo.CoreFileName

    Key = Registry.CurrentUser.CreateSubKey("Software\ACT")
    ' Reads the value that SavePassword writes under the same name; the decrypted result is what
    ' frmLogin is given.
    sPassword = Crypto.DecryptString(Key.GetValue(cKeyPassword, ""))

    ' Emptied before reloading so that tables from an earlier launch do not survive when a file
    ' turns out to be missing.
    UsersData.Clear()
    Schemes.Clear()

    Dim F1 As New System.IO.FileInfo(cUsersFile)
    If F1.Exists Then
      UserFileData = New clsUserFileData(cUsersFile, sDBName)
      UsersData = UserFileData.UsersData
    Else
      MessageBox.Show("Unable to find the User's file. please re-install Advanced Field Protection.", cAppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      Exit Sub
    End If

    F1 = New System.IO.FileInfo(cSchemesFile)
    If F1.Exists Then
      DataFileData = New clsDataFileData(cSchemesFile, sDBName)
      Schemes = DataFileData.SchemesData
    Else
      MessageBox.Show("Unable to find the User's file. please re-install Advanced Field Protection.", cAppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      Exit Sub
    End If

    ' The role name is compared exactly, so any role not named exactly "Administrator" is refused.
    If ACTAPP.ActFramework.CurrentUser.Role.Name = "Administrator" Then
      Key = Registry.CurrentUser.CreateSubKey("Software\ACT")
      Dim frmLogin As New frmLogin(sPassword)
      Dim DR As DialogResult = frmLogin.ShowDialog()
      If DR = DialogResult.OK Then
        Dim F01 As New System.IO.FileInfo(cFileBlockerName)
        ' A missing file only shows a warning; the main form still opens after the message.
        If Not F01.Exists Then
          MessageBox.Show("The installation is corrupted. This ACT! install cannot be protected with Advanced Field Protection", cAppName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        frmMain = New frmMain
        frmMain.ShowDialog()
      End If
    Else
      MessageBox.Show("This program may only be run by one of the administrators of the database.", cAppName, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End If
  End Sub

  Public Sub UnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
    Dim ex As Exception = CType(e.ExceptionObject, Exception)
    ' Only exceptions whose text contains "Fenmelix", in any case, are shown, so host and other
    ' add-in errors are left alone.
    If InStr(ex.ToString, "Fenmelix", CompareMethod.Text) > 0 Then
      Dim f As New FormError(cAppName, cAppVersion, "Unhandled Exception" & vbCr & ex.ToString)
      f.ShowDialog()
    End If
  End Sub

  Public Sub GlobalExceptionControl(ByVal sender As Object, ByVal t As System.Threading.ThreadExceptionEventArgs)
    Dim ex As Exception = t.Exception
    If InStr(ex.ToString, "Fenmelix", CompareMethod.Text) > 0 Then
      Dim F As New FormError(cAppName, cAppVersion, "Global Exception" & vbCr & ex.ToString)
      F.ShowDialog()
    End If
  End Sub

  Public Sub Report_Error(ByVal ex As Exception)
    Dim F As New FormError(cAppName, cAppVersion, ex.ToString)
    F.ShowDialog()
  End Sub

  Public Function PrevInstance() As Boolean
    ' GetProcessesByName includes the current process. With one running copy the array has upper
    ' bound 0 and the result is False; with a second copy the upper bound is 1 and the result is
    ' True.
    If UBound(System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName)) > 0 Then
      PrevInstance = True
    Else
      PrevInstance = False
    End If
  End Function

#End Region

#Region "Helper Procedures"

  Private Function GetDatabaseIndex(ByVal Path As String)
    ' Returns the position, in GetValueNames order, of the first value whose data equals Path, or
    ' -1 when none matches.
    Key = Registry.CurrentUser.CreateSubKey("Software\Fenmelix\DBs")
    Dim I As Integer
    Dim sNames() As String = Key.GetValueNames()
    If Not sNames Is Nothing Then
      For I = 0 To sNames.GetUpperBound(0)
        If Key.GetValue(sNames(I)) = Path Then
          Return I
        End If
      Next
    End If
    Return -1
  End Function
  Private Function GetNextIndex() As Integer
    Key = Registry.CurrentUser.CreateSubKey("Software\Fenmelix\DBs")
    Dim sNames() As String = Key.GetValueNames()
    ' With no values, GetValueNames gives an empty array with upper bound -1, so the first index
    ' is 0; with three values it returns 3.
    Return sNames.GetUpperBound(0) + 1
  End Function

#End Region

End Module
