''' <summary>
''' Chooses the add-in controls of one record type to disable or to hide. Entries are
''' "recordTypeIndex,TypeName,ControlName"; OK rewrites this record type's entries in the lists
''' passed in and keeps the others, Cancel changes nothing.
''' </summary>
Public Class frmFenmelixControls
    Private m_sPrefix As String
    Private m_arrControls As ArrayList
    Private m_arrToFullyProtect As ArrayList
    Private m_arrToHide As ArrayList

    Public Sub New(ByVal RecordTypeIndex As Integer, ByVal Controls As ArrayList, ByVal ToFullyProtect As ArrayList, ByVal ToHide As ArrayList)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        m_sPrefix = RecordTypeIndex & ","
        m_arrControls = Controls
        m_arrToFullyProtect = ToFullyProtect
        m_arrToHide = ToHide
        For Each c As Control In Controls
            lstDisable.Items.Add(c.Name & " (" & c.GetType.Name & ")", ToFullyProtect.Contains(Entry(c)))
            lstHide.Items.Add(c.Name & " (" & c.GetType.Name & ")", ToHide.Contains(Entry(c)))
        Next
    End Sub

    Private Function Entry(ByVal c As Control) As String
        Return m_sPrefix & c.GetType.Name & "," & c.Name
    End Function

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        For Each arr As ArrayList In New ArrayList() {m_arrToFullyProtect, m_arrToHide}
            For i As Integer = arr.Count - 1 To 0 Step -1
                If arr(i).ToString.StartsWith(m_sPrefix) Then arr.RemoveAt(i)
            Next
        Next
        For i As Integer = 0 To m_arrControls.Count - 1
            If lstDisable.GetItemChecked(i) Then m_arrToFullyProtect.Add(Entry(m_arrControls(i)))
            If lstHide.GetItemChecked(i) Then m_arrToHide.Add(Entry(m_arrControls(i)))
        Next
        DialogResult = DialogResult.OK
    End Sub

End Class
