' Changes the admin password: encrypts it into the registry value that LaunchIt decrypts at
' launch, then writes it into both data files and saves them.
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports System.Reflection

Module modReadSettingsFiles

  Public Sub SavePassword(ByVal NewPassword As String, ByVal SchemeFileLocation As String, ByVal UserFileLocation As String)
    Dim cCryptedPassword As String = Crypto.EncryptString(NewPassword)
    Key = Registry.CurrentUser.CreateSubKey("Software\ACT")
    Key.SetValue(Module1.cKeyPassword, cCryptedPassword)
    ' DataFileData and UserFileData are set only by LaunchIt, so this must run after a launch that
    ' loaded both files.
    DataFileData.Password = NewPassword
    DataFileData.Save()
    UserFileData.Password = NewPassword
    UserFileData.Save()
  End Sub

End Module
