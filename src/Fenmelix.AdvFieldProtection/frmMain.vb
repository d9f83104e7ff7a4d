''' <summary>
''' The settings window: the scheme of each user of the database, chosen among Schemes and cNone,
''' the schemes editor and the protection password. OK writes the assignments to Users.dat;
''' Cancel leaves the file as it was.
''' </summary>
Public Class frmMain
    ''' <summary>The assignments being edited: user display name to scheme name.</summary>
    Private m_Assignments As Hashtable = CType(UsersData.Clone, Hashtable)

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        For Each u As Act.Framework.User In ACTAPP.ActFramework.Users
            lstUsers.Items.Add(New ListViewItem(New String() {u.DisplayName, CStr(m_Assignments(u.DisplayName))}))
        Next
        Populate_cboScheme()
    End Sub

    Private Sub Populate_cboScheme()
        cboScheme.Items.Clear()
        cboScheme.Items.Add(cNone)
        For Each sName As String In Schemes.Keys
            cboScheme.Items.Add(sName)
        Next
    End Sub

    Private Sub lstUsers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstUsers.SelectedIndexChanged
        cboScheme.Enabled = lstUsers.SelectedItems.Count = 1
        If cboScheme.Enabled Then cboScheme.SelectedItem = m_Assignments(lstUsers.SelectedItems(0).Text)
    End Sub

    Private Sub cboScheme_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboScheme.SelectedIndexChanged
        If cboScheme.SelectedItem Is Nothing OrElse lstUsers.SelectedItems.Count <> 1 Then Exit Sub
        SetScheme(lstUsers.SelectedItems(0), CStr(cboScheme.SelectedItem))
    End Sub

    Private Sub SetScheme(ByVal Item As ListViewItem, ByVal Scheme As String)
        m_Assignments(Item.Text) = Scheme
        Item.SubItems(1).Text = Scheme
    End Sub

    Private Sub btnSchemes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSchemes.Click
        Dim f As New frmSchemes
        f.ShowDialog()
        ' frmSchemes' Cancel replaces DataFileData, so the schemes are read from it again.
        Schemes = DataFileData.SchemesData
        For Each Item As ListViewItem In lstUsers.Items
            Dim sScheme As String = CStr(m_Assignments(Item.Text))
            ' colNamesChanged maps new name to old name; a scheme renamed twice is followed to the end.
            For i As Integer = 1 To f.colNamesChanged.Count
                For Each de As DictionaryEntry In f.colNamesChanged
                    If CStr(de.Value) = sScheme Then sScheme = CStr(de.Key) : Exit For
                Next
            Next
            If f.bSchemesDeleted AndAlso sScheme IsNot Nothing AndAlso sScheme <> cNone AndAlso Not Schemes.ContainsKey(sScheme) Then sScheme = cNone
            If sScheme <> CStr(m_Assignments(Item.Text)) Then SetScheme(Item, sScheme)
        Next
        Populate_cboScheme()
        lstUsers_SelectedIndexChanged(Nothing, Nothing)
    End Sub

    Private Sub btnPassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPassword.Click
        If txtPassword1.Text = "" OrElse txtPassword1.Text <> txtPassword2.Text Then
            MessageBox.Show("Please type the same new password in both boxes.", cAppName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        SavePassword(txtPassword1.Text, cSchemesFile, cUsersFile)
        sPassword = txtPassword1.Text
        txtPassword1.Text = ""
        txtPassword2.Text = ""
        MessageBox.Show("The password has been changed.", cAppName, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        UsersData.Clear()
        For Each de As DictionaryEntry In m_Assignments
            UsersData(de.Key) = de.Value
        Next
        UserFileData.Save()
        DialogResult = DialogResult.OK
    End Sub

End Class
