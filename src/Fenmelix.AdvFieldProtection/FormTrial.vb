Imports Microsoft.Win32

''' <summary>
''' Shown to an unregistered user. Continue goes on only while the trial read from clsLock has
''' days left (0 counts); a tampered trial cannot continue. A right registration code is stored
''' under the user's name, where LaunchIt reads it.
''' </summary>
Public Class FormTrial
    Private m_ExpReg As FenmelixRegistrationInfo
    Private m_sAppKey As String
    Private m_iDaysLeft As Integer = -1

    Public Sub New(ByVal ExpReg As FenmelixRegistrationInfo, ByVal AppName As String, ByVal SoftwareCode As String, ByVal TrialDays As Integer, ByVal AppKey As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        m_ExpReg = ExpReg
        m_sAppKey = AppKey
        Me.Text = AppName
        Try
            Dim Lock As New clsLock(AppName, SoftwareCode)
            m_iDaysLeft = TrialDays - Lock.UsedDays
            If m_iDaysLeft >= 0 Then
                lblTrial.Text = "This is a trial version. Days left: " & m_iDaysLeft
            Else
                lblTrial.Text = "The trial period has expired. Please enter a registration code."
            End If
        Catch ex As RegistrationException
            lblTrial.Text = ex.Message
        End Try
        btnContinue.Enabled = m_iDaysLeft >= 0
    End Sub

    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContinue.Click
        If m_iDaysLeft >= 0 Then DialogResult = DialogResult.OK
    End Sub

    Private Sub btnRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegister.Click
        m_ExpReg.RegCode = txtCode.Text
        If m_ExpReg.Registered Then
            Registry.CurrentUser.CreateSubKey(m_sAppKey & "\Registration").SetValue(m_ExpReg.Username, txtCode.Text)
            DialogResult = DialogResult.OK
        Else
            MessageBox.Show("The registration code is not valid.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

End Class
