' Edits named protection schemes, each a set of fields to fully protect, fields to Init-protect,
' tabs to hide, plugin controls and a menu setting, all held in DataFileData. Picking a scheme in
' cboSchemes loads its five ArrayLists. The three checked lists then show one record type at a
' time, as picked in lstCategories, and an item is checked when its TABLE.COLUMN key or its tab
' FullName is in the matching list. UpdateItemsToProtect folds the visible checks back into the
' lists before a category switch or a save, and SaveChanges replaces the scheme in DataFileData
' and writes it at once. The flags bLoading, bSkip, bSkipIt and bAuto mute event handlers while
' the code itself changes controls.
Imports Act.Framework
Imports Act.Framework.Database

Partial Public Class frmSchemes

    Private Enum FieldType
        Contact = 0
        Company = 1
        Group = 2
    End Enum

    ''' <summary>
    ''' Name of the scheme the lists were loaded from; it is empty while a new or duplicated scheme
    ''' is edited, which SaveChanges uses to tell an add from a rename.
    ''' </summary>
    Private sCurrentScheme As String
    ''' <summary>
    ''' Field keys as TableName.ColumnName for every record type, not just the one displayed; the
    ''' checked lists are rebuilt from these whenever the category or scheme changes.
    ''' </summary>
    Private arrFieldsToFullyProtect As New System.Collections.ArrayList
    Private arrFieldsToInitProtect As New System.Collections.ArrayList
    ''' <summary>
    ''' Tab keys are LayoutTabPage.FullName values rather than field keys.
    ''' </summary>
    Private arrTabsToHide As New System.Collections.ArrayList
    ''' <summary>
    ''' Controls for the displayed record type, passed to frmFenmelixControls; btnALT shows only
    ''' when this list is not empty.
    ''' </summary>
    Private arrFenmelixControls As New System.Collections.ArrayList
    Private arrFenmelixToFullyProtect As New System.Collections.ArrayList
    Private arrFenmelixToHide As New System.Collections.ArrayList
    ''' <summary>
    ''' Marks pending edits that the checked lists cannot reveal: a typed name, checks already
    ''' folded in for another category, or an OK from the controls dialog.
    ''' </summary>
    Private isDirty As Boolean = False
    ''' <summary>
    ''' bSkip mutes cboSchemes_SelectedIndexChanged while the code itself sets the combo; bAuto
    ''' mutes lst_ItemCheck while the lists are refilled; bLoading mutes the combo handler and list
    ''' filling during Load.
    ''' </summary>
    Private bSkip As Boolean = False
    ''' <summary>
    ''' Checked by txtName_Click so that writing the placeholder is not treated as a user edit.
    ''' </summary>
    Private bSkipIt As Boolean = False
    Private bLoading As Boolean = False
    Private bAuto As Boolean = False
    ''' <summary>
    ''' Always the last combo entry; choosing it starts an empty scheme.
    ''' </summary>
    Private cNewItem As String = "Create new scheme"
    ''' <summary>
    ''' Placeholder name; a save is refused while the name box holds it or is empty.
    ''' </summary>
    Private cTypeAName As String = "<Type a name>"
    ''' <summary>
    ''' Set by every SaveChanges; Cancel offers to undo saves only when it is True.
    ''' </summary>
    Private cHasSavedChanges As Boolean = False
    ''' <summary>
    ''' Left untyped so TableName and ColumnName bind late, which lets field descriptors and
    ''' VirtualField items be read by the same code.
    ''' </summary>
    Private FieldDesc
    Private tTabPage As LayoutTabPage
    ''' <summary>
    ''' Menu setting as stored for the loaded scheme; a difference from chkMenus counts as an
    ''' unsaved change.
    ''' </summary>
    Private bMenuDisable As Boolean
    Public bSchemesDeleted As Boolean = False
    ''' <summary>
    ''' Maps each new scheme name to the name it replaced, for the caller to follow renames;
    ''' Hashtable.Add throws if the same new name is added twice.
    ''' </summary>
    Public colNamesChanged As New Hashtable
    Private bFenmelix As Boolean
    ''' <summary>Data.dat as it stood when the form opened, which Cancel puts back.</summary>
    Private OrigDataFileData As clsDataFileData

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub frmSchemes_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Setting bLoading before the lists and combo are filled keeps their handlers from
        ' prompting or building lists before the form is ready.
        bLoading = True
        'See if this DB has access to the advanced layout tools
        'Declare and load a File Info object
        Dim t As New System.IO.FileInfo(Application.StartupPath & "\Plugins\Fenmelix.AdvancedLayoutControls.dll")
        ' Plugin controls are offered only when its DLL sits in the Plugins folder under the
        ' start-up path.
        bFenmelix = t.Exists
        OrigDataFileData = New clsDataFileData(DataFileData.FileLocation, sDBName)
        Populate_lstCategories()
        Populate_cboSchemes(Nothing)
        cboSchemes.Focus()
        btnALT.Visible = False 'only make visible if category is suitable
        bLoading = False
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' Unsaved edits prompt a save; answering No closes without it, while anything saved
        ' earlier stays written.
        If CheckForChanges() Then
            ' Ask if they want to save
            If MessageBox.Show("Do you want to save the changes you made to the current scheme?", cAppName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                ' Save changes made
                If txtName.Text = "" OrElse txtName.Text = cTypeAName Then
                    'Error. Don't allow save
                    MessageBox.Show("Please give a name to your new scheme.", cAppName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' Returning here keeps the form open so a name can be typed.
                    txtName.Text = ""
                    txtName.Focus()
                    Exit Sub
                End If
                ' Passing the new name makes the repopulated combo select the scheme under its
                ' saved name.
                SaveChanges(txtName.Text)
                btnDelete.Enabled = True
            End If
        End If

        DialogResult = DialogResult.OK

        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' When nothing was saved, this handler sets no DialogResult.
        If Me.cHasSavedChanges = True Then
            If MessageBox.Show("Do you want to cancel all changes made?", cAppName, _
                                       MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
                                       MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                ' Each save was written at once, so the data read when the form opened is
                ' written back, and no rename is left for the caller to follow.
                DataFileData = OrigDataFileData
                DataFileData.Save()
                colNamesChanged.Clear()
                DialogResult = DialogResult.Cancel
            Else
                ' Keeping the saves writes the data again and reports OK, so the caller treats the
                ' dialog as accepted.
                DataFileData.Save()
                DialogResult = DialogResult.OK
            End If
        Else
        End If

    End Sub

    ''' <summary>
    ''' Fills cboSchemes from the keys of Schemes; given a name, it selects it and loads that
    ''' scheme's five lists and menu setting from DataFileData, and given Nothing, it leaves no
    ''' selection.
    ''' </summary>
    Private Sub Populate_cboSchemes(ByVal defaultValue As String)
        Dim ix As Integer
        Dim de As DictionaryEntry

        cboSchemes.Items.Clear()
        cboSchemesSorted.Items.Clear()

        If Schemes.Count > 0 Then
            Dim ctr As IDictionaryEnumerator = Schemes.GetEnumerator()
            While ctr.MoveNext
                de = CType(ctr.Current, DictionaryEntry)
                ' Keys go through cboSchemesSorted first and are copied in its order, so
                ' cboSchemes shows them in whatever order that box holds.
                cboSchemesSorted.Items.Add(de.Key.ToString())
            End While
        End If
        For ix = 0 To cboSchemesSorted.Items.Count - 1
            cboSchemes.Items.Add(cboSchemesSorted.Items(ix))
        Next
        ' The new-scheme entry is added after all the names, so it is always last.
        cboSchemes.Items.Add(cNewItem)

        'If defaultValue was passed, select it.
        If defaultValue IsNot Nothing Then
            For ix = 0 To cboSchemes.Items.Count - 1
                If cboSchemes.Items(ix).ToString = defaultValue Then
                    ' Selecting raises cboSchemes_SelectedIndexChanged; SaveChanges sets bSkip
                    ' around this call so the handler does not prompt and reload again.
                    cboSchemes.SelectedIndex = ix
                    ' When the name is cNewItem the name box is left alone.
                    If cboSchemes.Text <> Me.cNewItem Then
                        txtName.Text = defaultValue
                    End If
                    Me.arrFieldsToFullyProtect = DataFileData.GetItemsToProtect(defaultValue, clsDataFileData.ProtectType.Full)
                    Me.arrFieldsToInitProtect = DataFileData.GetItemsToProtect(defaultValue, clsDataFileData.ProtectType.Init)
                    Me.arrTabsToHide = DataFileData.GetItemsToProtect(defaultValue, clsDataFileData.ProtectType.Tabs)
                    Me.arrFenmelixToFullyProtect = DataFileData.GetItemsToProtect(defaultValue, clsDataFileData.ProtectType.ExpoCtrlFull)
                    Me.arrFenmelixToHide = DataFileData.GetItemsToProtect(defaultValue, clsDataFileData.ProtectType.ExpoCtrlInit)
                    Me.bMenuDisable = DataFileData.IsMenuHide(defaultValue)
                    Me.chkMenus.Checked = bMenuDisable
                End If
            Next
        Else
            cboSchemes.SelectedIndex = -1
        End If
    End Sub

    Private Sub Populate_lstCategories()
        ' Index 0 and 1 are later cast straight to RecordType and any higher index maps to
        ' RecordType.tbl_Group, so this order must stay as it is.
        Dim arrList() As String = New String() {"Contact", "Company", "Group"}
        lstCategories.DataSource = arrList

    End Sub

    ''' <summary>
    ''' Lists every field of the record type, checking those whose key is in arrChecked, then
    ''' appends a hierarchy virtual field for Company and Group; on an empty arrChecked the lookups
    ''' are skipped and all items start unchecked.
    ''' </summary>
    Private Sub Populate_lstFields(ByVal lst As CheckedListBox, ByVal arrChecked As ArrayList, ByVal FieldType As RecordType)
        Dim ie As IEnumerator
        If Me.bLoading = True Then
            Exit Sub
        End If
        lst.SuspendLayout()
        lst.Items.Clear()
        lst.DisplayMember = "Name"
        ' lst_ItemCheck relies on both field lists being filled from this collection in the same
        ' order, so index N names the same field in each.
        Dim Fields As FieldDescriptorCollection = ACTAPP.ActFramework.Fields.GetFields(FieldType)
        ie = Fields.GetEnumerator
        If arrChecked.Count = 0 Then

            Do While ie.MoveNext
                lst.Items.Add(ie.Current, False)
            Loop
        Else
            Do While ie.MoveNext
                Me.FieldDesc = ie.Current
                ' Example: a descriptor with TableName "TBL_COMPANY" and ColumnName "NAME" is
                ' checked only if arrChecked holds "TBL_COMPANY.NAME".
                If arrChecked.Contains(FieldDesc.TableName & "." & FieldDesc.ColumnName) Then
                    lst.Items.Add(ie.Current, True)
                Else
                    lst.Items.Add(ie.Current, False)
                End If
            Loop
        End If

        'Add the VirtualFields
        Select Case FieldType
            Case RecordType.tbl_Company
                Dim vf As New VirtualField("TBL_COMPANY.HIERARCHY")
                ' The virtual field is checked by the same TableName.ColumnName key as real
                ' fields.
                lst.Items.Add(vf, arrChecked.Contains(vf.TableName & "." & vf.ColumnName))
            Case RecordType.tbl_Group
                Dim vf As New VirtualField("TBL_GROUP.HIERARCHY")
                lst.Items.Add(vf, arrChecked.Contains(vf.TableName & "." & vf.ColumnName))
        End Select

        lst.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Lists the layout tabs of the record type, each wrapped in a LayoutTabPage and checked when
    ''' its FullName is in arrChecked.
    ''' </summary>
    Private Sub Populate_lstTabs(ByVal lst As CheckedListBox, ByVal arrChecked As ArrayList, ByVal FieldType As RecordType)
        If Me.bLoading = True Then
            Exit Sub
        End If
        Dim Tabs As ArrayList = LayoutTabPage.GetTabPages(FieldType)
        lst.SuspendLayout()
        lst.Items.Clear()
        lst.DisplayMember = "Text"
        Dim ie As IEnumerator = Tabs.GetEnumerator
        If arrChecked.Count = 0 Then
            While ie.MoveNext
                Dim t As TabPage = CType(ie.Current, TabPage)
                Try
                    ' A tab whose LayoutTabPage cannot be built is left out of the list without
                    ' notice, and its entry in arrChecked stays as it was.
                    Dim ltp As New LayoutTabPage(t, FieldType)
                    lst.Items.Add(ltp, False)
                Catch ex As Exception
                End Try
            End While
        Else
            While ie.MoveNext
                Dim t As TabPage = CType(ie.Current, TabPage)
                Try
                    Dim ltp As New LayoutTabPage(t, FieldType)
                    lst.Items.Add(ltp, arrChecked.Contains(ltp.FullName))
                Catch ex As Exception
                End Try
            End While
        End If
        lst.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Runs when another scheme or the new-scheme entry is picked: it offers to save the edits,
    ''' then loads the picked scheme's lists and rebuilds the checked lists for the displayed
    ''' category.
    ''' </summary>
    Private Sub cboSchemes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSchemes.SelectedIndexChanged
        If bSkip = True OrElse Me.bLoading = True Then
            Exit Sub
        End If
        If CheckForChanges() = True Then
            ' Ask if they want to save
            If MessageBox.Show("Do you want to save the changes you made to this scheme?", cAppName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                ' Save changes made
                If txtName.Text = "" OrElse txtName.Text = cTypeAName Then
                    'Error. Don't allow save; the scheme being edited stays selected
                    MessageBox.Show("Please give a name to your new scheme.", cAppName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' The combo is put back to the scheme being edited under bSkip, so the handler
                    ' does not run again and the unsaved checks stay on screen.
                    bSkip = True
                    cboSchemes.Text = IIf(sCurrentScheme = "", cNewItem, sCurrentScheme)
                    bSkip = False
                    txtName.Text = ""
                    txtName.Focus()
                    Exit Sub
                End If
                bSkip = True
                ' cboSchemes.Text is already the newly picked entry, so SaveChanges stores the
                ' edits under txtName and then reselects the picked entry.
                SaveChanges(cboSchemes.Text)
                bSkip = False
            End If
        End If

        If cboSchemes.Text <> Me.cNewItem Then
            sCurrentScheme = cboSchemes.Text
            txtName.Text = sCurrentScheme
            btnDelete.Enabled = True

            ' These lists are replaced with what DataFileData holds, dropping any checks not saved
            ' above.
            arrFieldsToFullyProtect = DataFileData.GetItemsToProtect(sCurrentScheme, clsDataFileData.ProtectType.Full)
            arrFieldsToInitProtect = DataFileData.GetItemsToProtect(sCurrentScheme, clsDataFileData.ProtectType.Init)
            arrTabsToHide = DataFileData.GetItemsToProtect(sCurrentScheme, clsDataFileData.ProtectType.Tabs)
            arrFenmelixToFullyProtect = DataFileData.GetItemsToProtect(sCurrentScheme, clsDataFileData.ProtectType.ExpoCtrlFull)
            arrFenmelixToHide = DataFileData.GetItemsToProtect(sCurrentScheme, clsDataFileData.ProtectType.ExpoCtrlInit)
            btnDuplicate.Enabled = True
            Me.bMenuDisable = DataFileData.IsMenuHide(sCurrentScheme)
        Else
            ' An empty sCurrentScheme makes the next save an add, with no rename recorded.
            sCurrentScheme = ""
            btnDelete.Enabled = False
            btnDuplicate.Enabled = False
            'This was not allowing me to enter a name, so I changed it to use the cTypeAName.
            Me.bSkipIt = True
            txtName.Text = cTypeAName
            Me.bSkipIt = False
            arrFieldsToFullyProtect.Clear()
            arrFieldsToInitProtect.Clear()
            arrFenmelixToFullyProtect.Clear()
            arrFenmelixToHide.Clear()
            arrTabsToHide.Clear()
            ' A new scheme starts with the menu box checked, and bMenuDisable matches it, so this
            ' does not count as a change.
            chkMenus.Checked = True
            Me.bMenuDisable = True
        End If
        ' bAuto stops lst_ItemCheck from cross-unchecking items while the lists are refilled from
        ' the arrays.
        Me.bAuto = True
        'Will still have to be refreshed, in case previous scheme referenced different category
        ' The lists show the record type selected in lstCategories, mapped as its handler does.
        Dim rType As RecordType = IIf(lstCategories.SelectedIndex < 2, lstCategories.SelectedIndex, RecordType.tbl_Group)
        Populate_lstFields(lstFullProtect, arrFieldsToFullyProtect, rType)
        Populate_lstFields(lstInitProtect, arrFieldsToInitProtect, rType)
        Populate_lstTabs(lstTabs, arrTabsToHide, rType)
        'If the Advanced Layout datapak is installed, load the Controls Browser
        If Me.bFenmelix = True Then
            arrFenmelixControls = FenmelixControl.GetControls(rType)
            btnALT.Visible = arrFenmelixControls.Count > 0
        End If

        Me.bAuto = False
        chkMenus.Checked = bMenuDisable
        txtName.Enabled = True
        lstCategories.Enabled = True
        lstFullProtect.Enabled = True
        lstInitProtect.Enabled = True
        lstTabs.Enabled = True
        ' A freshly loaded scheme counts as unchanged, so earlier pending state is cleared.
        isDirty = False

    End Sub

    Private Sub lstCategories_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstCategories.SelectedIndexChanged
        ' The lists show one record type, but the arrays hold checks for every type, keyed as
        ' TABLE.COLUMN. Pending checks must be copied into the arrays before the lists are
        ' refilled, or they would be lost. They, and a rename, stay pending until saved.
        If CheckForChangesInDisplayed() Then
            'Save changes temporarily
            UpdateItemsToProtect()
            isDirty = True
        End If
        If lstCategories.SelectedIndex < 2 Then
            Populate_lstFields(lstFullProtect, arrFieldsToFullyProtect, CType(lstCategories.SelectedIndex, RecordType))
            Populate_lstFields(lstInitProtect, arrFieldsToInitProtect, CType(lstCategories.SelectedIndex, RecordType))
            Populate_lstTabs(lstTabs, arrTabsToHide, CType(lstCategories.SelectedIndex, RecordType))
            'If the Advanced Layout datapak is installed, load the Controls Browser
            If Me.bFenmelix = True Then
                ' arrFenmelixControls is replaced for the new category, so the dialog opened by
                ' btnALT shows that category's controls.
                arrFenmelixControls = FenmelixControl.GetControls(CType(lstCategories.SelectedIndex, RecordType))
                btnALT.Visible = arrFenmelixControls.Count > 0
            End If
        Else
            'Group
            Populate_lstFields(lstFullProtect, arrFieldsToFullyProtect, RecordType.tbl_Group)
            Populate_lstFields(lstInitProtect, arrFieldsToInitProtect, RecordType.tbl_Group)
            Populate_lstTabs(lstTabs, arrTabsToHide, RecordType.tbl_Group)
            'If the Advanced Layout datapak is installed, load the Controls Browser
            If Me.bFenmelix = True Then
                arrFenmelixControls = FenmelixControl.GetControls(RecordType.tbl_Group)
                btnALT.Visible = arrFenmelixControls.Count > 0
            End If
        End If
    End Sub

    Private Sub txtName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtName.Click
        If Me.bLoading = True OrElse Me.bSkipIt = True Then Exit Sub
        ' The placeholder is cleared on the first click so a name can be typed over it.
        If txtName.Text = Me.cTypeAName Then
            txtName.Text = ""
        End If
        ' Clicking alone marks the scheme dirty, even if the name is then left unchanged.
        Me.isDirty = True

    End Sub

    Private Sub txtName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtName.KeyDown
        ' Any key, including arrow or Tab keys, marks the scheme dirty; CheckForChanges then
        ' reports a change without comparing the name.
        Me.isDirty = True
    End Sub

    ''' <summary>
    ''' Whenever an item of one field list changes, the same index is unchecked in the other list if
    ''' it is checked there. Example: checking item 4 of lstFullProtect while item 4 of
    ''' lstInitProtect is checked unchecks the latter. lstTabs passes through with no effect.
    ''' </summary>
    Private Sub lst_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lstFullProtect.ItemCheck, lstInitProtect.ItemCheck, lstTabs.ItemCheck
        If Me.bAuto = True Then
            Exit Sub
        End If
        Dim lst As CheckedListBox = CType(sender, CheckedListBox)
        If lst.Name = "lstFullProtect" Then
            If lstInitProtect.CheckedIndices.Contains(e.Index) Then
                ' ItemCheck fires before the new state is applied, so the nested ItemCheck raised
                ' by this call does not find e.Index checked in lstFullProtect and stops there.
                lstInitProtect.SetItemChecked(e.Index, False)
            End If
        ElseIf lst.Name = "lstInitProtect" Then
            If lstFullProtect.CheckedIndices.Contains(e.Index) Then
                lstFullProtect.SetItemChecked(e.Index, False)
            End If

        End If
    End Sub

    Private Function CheckForChanges() As Boolean

        If isDirty = True Then Return True

        Return CheckForChangesInDisplayed()
    End Function

    ''' <summary>
    ''' Compares each displayed item's check with its key in the matching list and returns True at
    ''' the first mismatch; items of other categories and the plugin lists are not looked at, which
    ''' is what isDirty covers.
    ''' </summary>
    Private Function CheckForChangesInDisplayed() As Boolean

        Dim ix As Integer

        For ix = 0 To lstFullProtect.Items.Count - 1
            Me.FieldDesc = lstFullProtect.Items(ix)
            If lstFullProtect.CheckedItems.Contains(FieldDesc) Then
                '===> Checked in the box right now
                If arrFieldsToFullyProtect.Contains(FieldDesc.TableName & "." & FieldDesc.ColumnName) = False Then
                    '===> But NOT in our array. SO we have to save.
                    Return True
                End If
            Else
                '===> NOT checked in the box right now.
                If arrFieldsToFullyProtect.Contains(FieldDesc.TableName & "." & FieldDesc.ColumnName) Then
                    '===> But IS in our array. SO we have to save.
                    Return True
                End If
            End If
        Next

        For ix = 0 To lstInitProtect.Items.Count - 1
            Me.FieldDesc = lstInitProtect.Items(ix)
            If lstInitProtect.CheckedItems.Contains(FieldDesc) Then
                '===> Checked in the box right now
                If arrFieldsToInitProtect.Contains(FieldDesc.TableName & "." & FieldDesc.ColumnName) = False Then
                    '===> But NOT in our array. SO we have to save.
                    Return True
                End If
            Else
                '===> NOT checked in the box right now.
                If arrFieldsToInitProtect.Contains(FieldDesc.TableName & "." & FieldDesc.ColumnName) Then
                    '===> But IS in our array. SO we have to save.
                    Return True
                End If
            End If
        Next

        For ix = 0 To lstTabs.Items.Count - 1
            Me.tTabPage = lstTabs.Items(ix)
            If lstTabs.CheckedItems.Contains(tTabPage) Then
                '===> Checked in the box right now
                If arrTabsToHide.Contains(tTabPage.FullName) = False Then
                    '===> But NOT in our array. SO we have to save.
                    Return True
                End If
            Else
                '===> NOT checked in the box right now.
                If arrTabsToHide.Contains(tTabPage.FullName) Then
                    '===> But IS in our array. SO we have to save.
                    Return True
                End If
            End If
        Next
        ' Example: a scheme stored with menus hidden loads bMenuDisable True, and unchecking
        ' chkMenus makes this return True; reaching End Function returns the Boolean default,
        ' False.
        If bMenuDisable <> chkMenus.Checked Then Return True
    End Function

    ''' <summary>
    ''' Folds the visible checks into the lists, replaces the scheme in DataFileData under txtName,
    ''' writes the file at once, and reloads the combo with newCboValue selected.
    ''' </summary>
    Private Sub SaveChanges(ByVal newCboValue As String)
        UpdateItemsToProtect()
        ' A rename is recorded only for an existing scheme whose name box now differs: editing "A"
        ' to "B" adds key "B" with value "A".
        If sCurrentScheme <> "" Then
            If sCurrentScheme <> txtName.Text Then
                Me.colNamesChanged.Add(txtName.Text, sCurrentScheme)
            End If
        End If
        ' For a new scheme sCurrentScheme is empty; any exception from the removal is ignored so
        ' the add below still runs.
        Try
            DataFileData.RemoveScheme(sCurrentScheme)
        Catch ex As Exception

        End Try

        ' chkMenus.Checked is saved as the menu setting, whatever bMenuDisable holds.
        DataFileData.AddScheme(txtName.Text, arrFieldsToFullyProtect, arrFieldsToInitProtect, arrTabsToHide, arrFenmelixToFullyProtect, arrFenmelixToHide, chkMenus.Checked)

        ' Writing now is why Cancel has to put back OrigDataFileData to undo it.
        DataFileData.Save()
        cHasSavedChanges = True

        ' bSkip keeps the reselection from running cboSchemes_SelectedIndexChanged, which would
        ' prompt and reload mid-save.
        bSkip = True
        Populate_cboSchemes(newCboValue)
        sCurrentScheme = newCboValue
        bSkip = False
    End Sub

    ''' <summary>
    ''' Makes each list agree with the checks of the displayed category only: checked keys are added
    ''' once, unchecked keys are removed, and keys of other record types are kept. On an empty list
    ''' a checked key is added directly, the same outcome the Contains test gives.
    ''' </summary>
    Private Sub UpdateItemsToProtect()
        Dim ix As Integer

        For ix = 0 To lstFullProtect.Items.Count - 1
            Me.FieldDesc = lstFullProtect.Items(ix)
            If lstFullProtect.CheckedItems.Contains(FieldDesc) Then
                '===> Checked in the box right now
                If arrFieldsToFullyProtect.Count <> 0 Then
                    If arrFieldsToFullyProtect.Contains(FieldDesc.TableName & "." & FieldDesc.ColumnName) = False Then
                        '===> But NOT in our array. SO add it.
                        arrFieldsToFullyProtect.Add(FieldDesc.TableName & "." & FieldDesc.ColumnName)
                    End If
                Else
                    '===> But NOT in our array. SO add it. Array was empty.
                    arrFieldsToFullyProtect.Add(FieldDesc.TableName & "." & FieldDesc.ColumnName)
                End If

            Else
                '===> NOT checked in the box right now.
                If arrFieldsToFullyProtect.Count <> 0 Then
                    If arrFieldsToFullyProtect.Contains(FieldDesc.TableName & "." & FieldDesc.ColumnName) Then
                        '===> But IS in our array. SO take it out.
                        arrFieldsToFullyProtect.Remove(FieldDesc.TableName & "." & FieldDesc.ColumnName)
                    End If
                End If
            End If
        Next

        For ix = 0 To lstInitProtect.Items.Count - 1
            Me.FieldDesc = lstInitProtect.Items(ix)
            If lstInitProtect.CheckedItems.Contains(FieldDesc) Then
                '===> Checked in the box right now
                If arrFieldsToInitProtect.Count <> 0 Then
                    If arrFieldsToInitProtect.Contains(FieldDesc.TableName & "." & FieldDesc.ColumnName) = False Then
                        '===> But NOT in our array. SO add it.
                        arrFieldsToInitProtect.Add(FieldDesc.TableName & "." & FieldDesc.ColumnName)
                    End If
                Else
                    arrFieldsToInitProtect.Add(FieldDesc.TableName & "." & FieldDesc.ColumnName)
                End If
            Else
                '===> NOT checked in the box right now.
                If arrFieldsToInitProtect.Count <> 0 Then
                    If arrFieldsToInitProtect.Contains(FieldDesc.TableName & "." & FieldDesc.ColumnName) Then
                        '===> But IS in our array. SO take it out.
                        arrFieldsToInitProtect.Remove(FieldDesc.TableName & "." & FieldDesc.ColumnName)
                    End If
                End If
            End If
        Next

        For ix = 0 To lstTabs.Items.Count - 1
            Me.tTabPage = lstTabs.Items(ix)
            If lstTabs.CheckedItems.Contains(tTabPage) Then
                '===> Checked in the box right now
                If arrTabsToHide.Count <> 0 Then
                    If arrTabsToHide.Contains(tTabPage.FullName) = False Then
                        '===> But NOT in our array. SO add it.
                        arrTabsToHide.Add(tTabPage.FullName)
                    End If
                Else
                    arrTabsToHide.Add(tTabPage.FullName)
                End If
            Else
                '===> NOT checked in the box right now.
                If arrTabsToHide.Count <> 0 Then
                    If arrTabsToHide.Contains(tTabPage.FullName) Then
                        '===> But IS in our array. SO take it out.
                        arrTabsToHide.Remove(tTabPage.FullName)
                    End If
                End If
            End If
        Next

        ' isDirty is cleared because the lists now hold everything visible; the category handler
        ' sets it again, since those changes are not yet saved.
        isDirty = False

    End Sub

    Private Sub btnUncheck1_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ix As Integer
        For ix = 0 To lstFullProtect.Items.Count - 1
            lstFullProtect.SetItemChecked(ix, False)
        Next
    End Sub

    Private Sub btnUncheck2_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ix As Integer
        For ix = 0 To lstInitProtect.Items.Count - 1
            lstInitProtect.SetItemChecked(ix, False)
        Next
    End Sub

    Private Sub btnUncheck3_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ix As Integer
        For ix = 0 To lstTabs.Items.Count - 1
            lstTabs.SetItemChecked(ix, False)
        Next
    End Sub

    ''' <summary>
    ''' Deletion is written to the file at once and Cancel is disabled, so it cannot be undone from
    ''' this form; bSchemesDeleted tells the caller. lstCategories stays disabled until a scheme is
    ''' picked.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If MessageBox.Show("Are you sure you want to delete the selected scheme? If you say yes, you will have no way to reverse the deletion.", cAppName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            Try
                ' If removal or writing throws, the rest of this block is skipped and the form
                ' stays as it was.
                DataFileData.RemoveScheme(sCurrentScheme)
                DataFileData.Save()
                Me.Populate_cboSchemes(Nothing)
                txtName.Text = ""
                lstCategories.Enabled = False
                lstFullProtect.Items.Clear()
                lstInitProtect.Items.Clear()
                lstTabs.Items.Clear()
                btnDelete.Enabled = False
                btnCancel.Enabled = False
                Me.bSchemesDeleted = True
            Catch ex As Exception

            End Try
        Else
        End If
    End Sub

    ''' <summary>
    ''' Keeps the current lists and checks but forgets the scheme name, so the next save adds a new
    ''' scheme under a typed name rather than replacing the original.
    ''' </summary>
    Private Sub btnDuplicate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDuplicate.Click
        bSkip = True
        sCurrentScheme = ""
        ' bSkip stops the combo handler, which would otherwise clear the lists for the new-scheme
        ' entry.
        cboSchemes.Text = Me.cNewItem
        txtName.Text = Me.cTypeAName
        bSkip = False
        ' sender is late bound; this disables the button that raised the click.
        sender.enabled = False
    End Sub

    ''' <summary>
    ''' Unchecking here changes only the display; the lists change when UpdateItemsToProtect runs,
    ''' and until then CheckForChangesInDisplayed sees the difference.
    ''' </summary>
    Private Sub mnuFullClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFullClear.Click
        Dim ix As Integer
        For ix = 0 To lstFullProtect.Items.Count - 1
            lstFullProtect.SetItemChecked(ix, False)
        Next
    End Sub

    ''' <summary>
    ''' As with the full-protection list, only the display changes until UpdateItemsToProtect runs.
    ''' </summary>
    Private Sub mnuInitClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuInitClear.Click
        Dim ix As Integer
        For ix = 0 To lstInitProtect.Items.Count - 1
            lstInitProtect.SetItemChecked(ix, False)
        Next
    End Sub

    ''' <summary>
    ''' Tab keys leave arrTabsToHide only when UpdateItemsToProtect next runs.
    ''' </summary>
    Private Sub mnuTabClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTabClear.Click
        Dim ix As Integer
        For ix = 0 To lstTabs.Items.Count - 1
            lstTabs.SetItemChecked(ix, False)
        Next
    End Sub

    ''' <summary>
    ''' The dialog gets the category index and the three plugin lists; an OK marks the scheme dirty
    ''' because CheckForChangesInDisplayed does not compare those lists.
    ''' </summary>
    Private Sub btnALT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnALT.Click
        Dim f As New frmFenmelixControls(Me.lstCategories.SelectedIndex, arrFenmelixControls, arrFenmelixToFullyProtect, arrFenmelixToHide)
        If f.ShowDialog = DialogResult.OK Then
            Me.isDirty = True
        End If
    End Sub
End Class
