' Wraps one control on the company detail view so that field protection can lock, hide or unlock
' it. Each constructor first requires the company detail view to be current. It then finds the
' control by walking the view's tab order, starting from the panel named PanelDetail, and records
' the control's original colours. Enabled locks the control in a way that fits its type: check
' boxes and logos are hidden behind a PictureBox cover kept in a list, memos turn read-only, and
' other controls are disabled. HideContent builds on Enabled, and the shared DisableAll locks the
' pick lists and combo boxes found from the detail panel onward.
Option Explicit On

Imports Act.Framework.Companies
Imports Act.Framework.ComponentModel

Imports Act.UI.PickList
Imports Act.UI.Designer.Controls

Public Class CompanyComboBox
    Private _Field As CompanyFieldDescriptor
    ''' <summary>
    ''' Held as Object so the check box, memo, picture and combo box paths can all call members such
    ''' as image, location and Parent, resolved at run time.
    ''' </summary>
    Private _cbo As Object
    ''' <summary>
    ''' Captured in the constructor and put back when HideContent is turned off.
    ''' </summary>
    Private _origForeColor As Color
    Private _OrigBackColor As Color
    Private _HideContent As Boolean

    ''' <summary>
    ''' Read when the wrapper is created, so every later lookup searches the view that was current
    ''' at that moment.
    ''' </summary>
    Private cControl As System.Windows.Forms.ContainerControl = CType(ACTAPP.CurrentView, System.Windows.Forms.ContainerControl)
    Private i As Integer

    Private _FullProtect As Boolean

    ''' <summary>
    ''' GetCbo matches the control by the descriptor's Name and returns Nothing when no control
    ''' matches, so the colour reads below then throw.
    ''' </summary>
    Public Sub New(ByVal Field As Act.Framework.Companies.CompanyFieldDescriptor, ByVal FullProtect As Boolean)
        If ACTAPP.CurrentViewName <> "Act.UI.ICompanyDetailView" Then
            Throw New clsLayoutControlsException("Current View is incompatible.")
        End If

        _Field = Field
        _cbo = GetCbo(_Field)
        _origForeColor = CType(_cbo.ForeColor, Color)
        _OrigBackColor = CType(_cbo.BackColor, Color)
        _FullProtect = FullProtect
    End Sub
    ''' <summary>
    ''' Takes the control directly and reads its descriptor, so the view is not searched.
    ''' </summary>
    Public Sub New(ByVal cbo As Act.UI.PickList.CompanyPickListControl, ByVal FullProtect As Boolean)
        If ACTAPP.CurrentViewName <> "Act.UI.ICompanyDetailView" Then
            Throw New clsLayoutControlsException("Current View is incompatible.")
        End If

        _Field = cbo.CompanyFieldDescriptor
        _cbo = cbo
        _origForeColor = CType(_cbo.ForeColor, Color)
        _OrigBackColor = CType(_cbo.BackColor, Color)
        _FullProtect = FullProtect
    End Sub
    ''' <summary>
    ''' Turns the general descriptor into a company one through its Table.Column name before
    ''' searching.
    ''' </summary>
    Public Sub New(ByVal Field As Act.Framework.Database.FieldDescriptor, ByVal FullProtect As Boolean)
        If ACTAPP.CurrentViewName <> "Act.UI.ICompanyDetailView" Then
            Throw New clsLayoutControlsException("Current View is incompatible.")
        End If

        _Field = Convert(Field)
        _cbo = GetCbo(_Field)
        _origForeColor = CType(_cbo.ForeColor, Color)
        _OrigBackColor = CType(_cbo.BackColor, Color)
        _FullProtect = FullProtect
    End Sub
    Public Sub New(ByVal FieldName As String, ByVal FullProtect As Boolean)
        If ACTAPP.CurrentViewName <> "Act.UI.ICompanyDetailView" Then
            Throw New clsLayoutControlsException("Current View is incompatible.")
        End If

        ' The name must contain a dot, for example "Company.Hierarchy". Without one, astr(1) throws
        ' IndexOutOfRangeException. The part after the first dot is compared without regard to
        ' case.
        Dim astr() As String = FieldName.Split("."c)

        ' HIERARCHY selects the NavComboBox, which has no field descriptor, so Value then returns
        ' Nothing.
        If UCase(astr(1)) = "HIERARCHY" Then
            ' Hierarchy control
            _Field = Nothing
            _cbo = GetNavComboBox()

        Else
            ' Individual Fields
            _Field = ACTAPP.ActFramework.Companies.GetCompanyFieldDescriptor(FieldName)
            _cbo = GetCbo(_Field)
        End If


        _origForeColor = CType(_cbo.ForeColor, Color)
        _OrigBackColor = CType(_cbo.BackColor, Color)
        _FullProtect = FullProtect
    End Sub

    ''' <summary>
    ''' Get and Set use different sources: Get reads the stored field of the current company and
    ''' ignores the control, while Set only writes the control's Text.
    ''' </summary>
    Public Property Value() As Object
        Get
            If _Field Is Nothing Then
                Return Nothing
            Else
                Return _Field.GetValue(ACTAPP.ApplicationState.CurrentCompany)
            End If
        End Get
        Set(ByVal value As Object)
            _cbo.Text = value
        End Set
    End Property

    Public ReadOnly Property LayoutControl() As Object
        Get
            Return _cbo
        End Get
    End Property

    Public ReadOnly Property FullProtect() As Boolean
        Get
            Return _FullProtect
        End Get
    End Property

    Public Property Visible() As Boolean
        Get
            Return CType(_cbo.visible, Boolean)
        End Get

        Set(ByVal value As Boolean)
            _cbo.visible = value
        End Set
    End Property

    Public Property Enabled() As Boolean
        Get
            ' For check boxes and logos the setter hides the control instead of disabling it, so
            ' this can still report True while a cover is shown.
            Return CType(_cbo.Enabled, Boolean)
        End Get

        Set(ByVal value As Boolean)
            ' If value is false, disable control.
            If TypeOf _cbo Is CompanyCheckBox Then
                ' A cover left from an earlier lock goes first, so enabling shows the box and
                ' disabling again leaves one cover.
                RemoveCovers(arrCompanyCheckBoxes)
                If Not value Then
                    Dim objCbox As CompanyCheckBox = CType(_cbo, CompanyCheckBox)

                    ' Create check box image
                    Dim pic As New PictureBox
                    '--- create the image for comboboxes
                    If objCbox.Checked Then
                        ' The cover is a still image of the current check state, read from a
                        ' resource embedded in this assembly.
                        pic.image = Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("Fenmelix.AdvFieldProtection.checked.gif"))
                    Else
                        pic.image = Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("Fenmelix.AdvFieldProtection.unchecked.gif"))
                    End If
                    pic.Size = New System.Drawing.Size(13, 13)
                    ' Tag points back to this wrapper so that RemoveCovers can tell which control
                    ' the cover belongs to.
                    pic.Tag = Me
                    pic.visible = True
                    pic.Location = _cbo.location
                    arrCompanyCheckBoxes.Add(pic)
                    _cbo.visible = False
                    ' Added to the same parent at the same location and brought to the front, so
                    ' it sits exactly where the hidden check box was.
                    _cbo.Parent.Controls.Add(pic)
                    pic.BringToFront()
                Else
                    _cbo.visible = True
                End If
            ElseIf TypeOf _cbo Is CompanyMemoControl Then
                If Not value Then
                    ' Make memo read-only
                    Dim m As CompanyMemoControl = CType(_cbo, CompanyMemoControl)
                    m.BackColor() = SystemColors.Control
                    m.ReadOnly() = True

                Else
                    Dim m As CompanyMemoControl = CType(_cbo, CompanyMemoControl)
                    ' Unlocking uses the standard Window colour, not the back colour saved at
                    ' construction.
                    m.BackColor() = SystemColors.Window
                    m.ReadOnly() = False

                End If
            ElseIf TypeOf _cbo Is CompanyPictureBox Then
                ' Uses the same cover scheme as check boxes, but this cover copies the logo's
                ' image and size and is disabled so it takes no clicks.
                RemoveCovers(arrCompanyPictureBoxes)
                If Not value Then
                    ' Create logo picturebox
                    Dim pic As New PictureBox
                    pic.Enabled = False
                    pic.Image = _cbo.image
                    pic.Size = _cbo.size
                    pic.Tag = Me
                    pic.Visible = True
                    pic.Location = _cbo.location
                    arrCompanyPictureBoxes.Add(pic)
                    _cbo.visible = False
                    _cbo.Parent.Controls.Add(pic)
                    pic.BringToFront()
                Else
                    _cbo.visible = True
                End If
            Else
                ' Other controls are disabled in place, and the back colour is switched to show
                ' the state.
                _cbo.enabled = value
                If value Then
                    _cbo.BackColor = SystemColors.Window
                Else
                    _cbo.backcolor = SystemColors.Control
                End If
            End If
        End Set
    End Property

    Public Property HideContent() As Boolean
        Get
            Return _HideContent
        End Get
        Set(ByVal value As Boolean)
            _HideContent = value
            ' Hiding locks the control first. The text colour is then set to SystemColors.Control,
            ' which matches the locked back colour, so the text is drawn but cannot be seen.
            ' Turning it off restores the colour saved at construction.
            Enabled = Not value

            If Not value Then
                _cbo.ForeColor = _origForeColor
            Else
                _cbo.ForeColor = SystemColors.Control
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the constructors, this switches to the company detail view instead of throwing when
    ''' another view is current. It then disables each pick list and designer combo box from
    ''' PanelDetail onward in tab order, and leaves back colours as they are.
    ''' </summary>
    Public Shared Sub DisableAll()
        If ACTAPP.CurrentViewName <> "Act.UI.ICompanyDetailView" Then
            ACTAPP.UICompanyManager.ShowDetailView()
        End If

        Dim cControl As System.Windows.Forms.ContainerControl = CType(ACTAPP.CurrentView, System.Windows.Forms.ContainerControl)
        Dim ctrl As System.Windows.Forms.Control
        For Each ctrl In cControl.Controls
            If ctrl.Name = "PanelDetail" Then
                Do
                    If TypeOf ctrl Is CompanyPickListControl OrElse TypeOf ctrl Is Act.UI.Designer.Controls.ComboBox Then
                        ctrl.enabled = False
                    End If

                    ctrl = cControl.GetNextControl(ctrl, True)
                Loop While ctrl IsNot Nothing

                ' Only the first PanelDetail starts a walk, because that walk already runs to the
                ' end of the tab order.
                Exit For
            End If
        Next ctrl
    End Sub

    ''' <summary>
    ''' Takes the covers of this wrapper's control off the view and out of the list.
    ''' </summary>
    Private Sub RemoveCovers(ByVal arr As ArrayList)
        ' Runs backwards so that RemoveAt does not shift the items still to be checked. Covers are
        ' matched through their Tag wrapper's LayoutControl, so covers placed by other wrappers of
        ' the same control are removed too.
        For i As Integer = arr.Count - 1 To 0 Step -1
            If arr(i).Tag.LayoutControl Is _cbo Then
                arr(i).Dispose()
                arr.RemoveAt(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the first item whose Tag has the given name, or Nothing when none does.
    ''' </summary>
    Private Function GetControlFromArray(ByVal arr As ArrayList, ByVal Name As String) As Object
        Dim i As Integer

        For i = 0 To arr.Count - 1
            If arr(i).Tag.name = Name Then
                Return arr(i)
            End If
        Next
    End Function

    Private Function Convert(ByVal Field As Act.Framework.Database.FieldDescriptor) As Act.Framework.Companies.CompanyFieldDescriptor
        ' For example, TableName Company and ColumnName City give the name Company.City.
        Return ACTAPP.ActFramework.Companies.GetCompanyFieldDescriptor(Field.TableName & "." & Field.ColumnName)
    End Function

    Private Function GetCbo(ByVal Field As CompanyFieldDescriptor) As CompanyPickListControl
        Dim ctrl As System.Windows.Forms.Control
        Dim c As CompanyPickListControl

        ' Starts at the PanelDetail control and follows GetNextControl forward through the view's
        ' tab order until it returns Nothing. Pick lists without a descriptor are skipped, and
        ' Nothing is returned if none matches.
        For Each ctrl In cControl.Controls
            If ctrl.Name = "PanelDetail" Then
                Do
                    If TypeOf ctrl Is CompanyPickListControl Then
                        c = CType(ctrl, CompanyPickListControl)
                        If Not c.CompanyFieldDescriptor Is Nothing AndAlso c.CompanyFieldDescriptor.Name = Field.Name Then
                            Return c
                        End If
                    End If

                    ctrl = cControl.GetNextControl(ctrl, True)
                Loop While ctrl IsNot Nothing

                Exit For
            End If
        Next ctrl
    End Function

    Private Function GetNavComboBox() As Act.UI.Designer.Controls.ComboBox
        ' Get the actual comboBox instance from the current View's detail panel.
        Dim ctrl As System.Windows.Forms.Control

        For Each ctrl In cControl.Controls
            If ctrl.Name = "PanelDetail" Then
                Do
                    ' Matched by control name alone, so Nothing is returned when the walk ends
                    ' without finding it.
                    If (ctrl.Name = "NavComboBox") Then
                        Return CType(ctrl, Act.UI.Designer.Controls.ComboBox)
                    End If

                    ctrl = cControl.GetNextControl(ctrl, True)
                Loop While ctrl IsNot Nothing

                Exit For
            End If
        Next ctrl

    End Function
End Class
