''' <summary>
''' Asks for the protection password. OK closes the form only when the entry equals it; with no
''' password stored yet, an empty entry is let in.
''' </summary>
Public Class frmLogin
    Private m_sPassword As String

    Public Sub New(ByVal Password As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        m_sPassword = Password
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If txtPassword.Text = m_sPassword Then
            DialogResult = DialogResult.OK
        Else
            MessageBox.Show("The password is not correct.", cAppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtPassword.Text = ""
            txtPassword.Focus()
        End If
    End Sub

End Class
