' Wraps one field control on the group detail view so callers can read its value and lock, unlock,
' show, hide or blank it. Each constructor first requires that view to be current. It then finds
' the control in one of two ways: by walking the view's PanelDetail in tab order for a
' GroupPickListControl with a matching descriptor, or, for a name whose second part is Hierarchy,
' by taking the NavComboBox. Locking a check box or picture box hides it under a PictureBox cover
' that is kept in a shared list and tagged with the wrapper, and unlocking removes that cover.
' HideContent builds on Enabled and relies on the colors Enabled sets.
Option Explicit On

Imports Act.Framework
Imports Act.UI.PickList
Imports Act.Framework.ComponentModel

Public Class GroupComboBox
    Dim _Field As Act.Framework.Groups.GroupFieldDescriptor
    ''' <summary>
    ''' Held as Object so its members are called late-bound, because it may hold a
    ''' GroupPickListControl, the NavComboBox or one of the control types the Enabled setter tests
    ''' for.
    ''' </summary>
    Dim _cbo As Object
    ''' <summary>
    ''' Captured by each constructor so HideContent can restore it when the content is shown again.
    ''' </summary>
    Dim _origForeColor As System.Drawing.Color
    Dim _OrigBackColor As System.Drawing.Color
    Dim _HideContent As Boolean
    ''' <summary>
    ''' Initialized before any constructor body runs, so GetCbo and GetNavComboBox search the view
    ''' that was current when the wrapper was created.
    ''' </summary>
    Dim cControl As ContainerControl = CType(ACTAPP.CurrentView, ContainerControl)
    Dim i As Integer
    Dim _FullProtect As Boolean


    ''' <summary>
    ''' Each constructor rejects any view other than the group detail view before touching controls,
    ''' because the lookups walk that view's PanelDetail.
    ''' </summary>
    Sub New(ByVal Field As Act.Framework.Groups.GroupFieldDescriptor, ByVal FullProtect As Boolean)
        If Not ACTAPP.CurrentViewName = "Act.UI.IGroupDetailView" Then
            Throw New clsLayoutControlsException("Current View is incompatible.")
        End If
        _Field = Field
        ' GetCbo returns Nothing when no picklist in the panel carries a descriptor with this
        ' name, and the late-bound ForeColor read then throws.
        _cbo = GetCbo(_Field)
        _origForeColor = CType(_cbo.ForeColor, System.Drawing.Color)
        _OrigBackColor = CType(_cbo.BackColor, System.Drawing.Color)
        _FullProtect = FullProtect
    End Sub
    Sub New(ByVal cbo As Act.UI.PickList.GroupPickListControl, ByVal FullProtect As Boolean)
        If Not ACTAPP.CurrentViewName = "Act.UI.IGroupDetailView" Then
            Throw New clsLayoutControlsException("Current View is incompatible.")
        End If
        ' Takes the descriptor from the control itself, so no search is needed.
        _Field = cbo.GroupFieldDescriptor
        _cbo = cbo
        _origForeColor = CType(_cbo.ForeColor, System.Drawing.Color)
        _OrigBackColor = CType(_cbo.BackColor, System.Drawing.Color)
        _FullProtect = FullProtect
    End Sub
    Sub New(ByVal Field As Act.Framework.Database.FieldDescriptor, ByVal FullProtect As Boolean)
        If Not ACTAPP.CurrentViewName = "Act.UI.IGroupDetailView" Then
            Throw New clsLayoutControlsException("Current View is incompatible.")
        End If
        _Field = Convert(Field)
        _cbo = GetCbo(_Field)
        _origForeColor = CType(_cbo.ForeColor, System.Drawing.Color)
        _OrigBackColor = CType(_cbo.BackColor, System.Drawing.Color)
        _FullProtect = FullProtect
    End Sub
    Sub New(ByVal FieldName As String, ByVal FullProtect As Boolean)
        If Not ACTAPP.CurrentViewName = "Act.UI.IGroupDetailView" Then
            Throw New clsLayoutControlsException("Current View is incompatible.")
        End If
        ' Expects a Table.Column name. Only the second dot-separated part is tested, ignoring
        ' case, so for example group.hierarchy selects the NavComboBox.
        Dim astr() As String = FieldName.Split("."c)
        If UCase(astr(1)) = "HIERARCHY" Then
            ' With no descriptor, the Value getter returns Nothing for this wrapper.
            _Field = Nothing
            _cbo = GetNavComboBox()
        Else
            _Field = ACTAPP.ActFramework.Groups.GetGroupFieldDescriptor(FieldName)
            _cbo = GetCbo(_Field)
        End If
        _origForeColor = CType(_cbo.ForeColor, System.Drawing.Color)
        _OrigBackColor = CType(_cbo.BackColor, System.Drawing.Color)
        _FullProtect = FullProtect
    End Sub

    Private Function Convert(ByVal Field As Act.Framework.Database.FieldDescriptor) As Act.Framework.Groups.GroupFieldDescriptor
        ' Rebuilds the Table.Column name from the descriptor's two parts and looks it up through
        ' Groups.GetGroupFieldDescriptor.
        Return ACTAPP.ActFramework.Groups.GetGroupFieldDescriptor(Field.TableName & "." & Field.ColumnName)
    End Function
    ''' <summary>
    ''' Reads the value through the field descriptor for ApplicationState.CurrentGroup. The setter
    ''' only changes the control's text, not the record.
    ''' </summary>
    Public Property Value() As Object
        Get
            If Not _Field Is Nothing Then
                Return _Field.GetValue(ACTAPP.ApplicationState.CurrentGroup)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As Object)
            _cbo.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' RemoveCovers matches each cover to its control through this property, reading it from the
    ''' wrapper held in the cover's Tag.
    ''' </summary>
    Public ReadOnly Property LayoutControl() As Object
        Get
            Return _cbo
        End Get
    End Property

    ReadOnly Property FullProtect() As Boolean
        Get
            Return _FullProtect
        End Get
    End Property
    Public Property Visible() As Boolean
        Get
            ' Reads the control's own Enabled. The check box and picture box paths lock by hiding
            ' the control under a cover, and the memo path uses ReadOnly, so none of them changes
            ' Enabled and this can stay True while the field is locked.
            Return CType(_cbo.Visible, Boolean)
        End Get
        Set(ByVal Value As Boolean)
            _cbo.Visible = Value
        End Set
    End Property
    Public Property Enabled() As Boolean
        Get
            Return CType(_cbo.Enabled, Boolean)
        End Get
        Set(ByVal Value As Boolean)
            If TypeOf _cbo Is GroupCheckBox Then
                ' A cover left from an earlier lock goes first, so unlocking shows the box and
                ' locking again leaves one cover.
                RemoveCovers(arrGroupCheckBoxes)
                If Not Value Then
                    Dim gcb As GroupCheckBox = CType(_cbo, GroupCheckBox)
                    ' The cover is a still image of the box's state at lock time, taken from one
                    ' of two images embedded in the assembly, so later changes to Checked do not
                    ' show until the next lock.
                    Dim c As New PictureBox
                    If gcb.Checked Then
                        c.Image = System.Drawing.Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Fenmelix.AdvFieldProtection.checked.gif"))
                    Else
                        c.Image = System.Drawing.Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Fenmelix.AdvFieldProtection.unchecked.gif"))
                    End If
                    c.Size = New System.Drawing.Size(13, 13)
                    ' Tag holds this wrapper so RemoveCovers can find the cover again by its
                    ' control.
                    c.Tag = Me
                    c.Visible = True
                    c.Location = CType(_cbo.Location, System.Drawing.Point)
                    arrGroupCheckBoxes.Add(c)
                    _cbo.visible = False

                    ' Added to the same parent at the same location and brought to the front, so
                    ' it sits where the hidden box was.
                    _cbo.Parent.Controls.Add(c)
                    c.BringToFront()
                Else
                    _cbo.visible = True
                End If
                Exit Property
            ElseIf TypeOf _cbo Is GroupMemoControl Then
                ' The memo stays enabled but becomes read-only, grey when locked and
                ' window-colored when unlocked.
                If Not Value Then
                    Dim m As GroupMemoControl = CType(_cbo, GroupMemoControl)
                    m.BackColor = System.Drawing.SystemColors.Control
                    m.ReadOnly = True
                Else
                    Dim m As GroupMemoControl = CType(_cbo, GroupMemoControl)
                    m.BackColor = System.Drawing.SystemColors.Window
                    m.ReadOnly = False
                End If
                Exit Property
            ElseIf TypeOf _cbo Is GroupPictureBox Then
                ' As for check boxes, old covers go first so that repeated locks leave a single
                ' cover.
                RemoveCovers(arrGroupPictureBoxes)
                If Not Value Then
                    Dim p As New PictureBox
                    p.Enabled = False
                    ' The cover copies the picture and size, so it shows the image as it was at
                    ' lock time.
                    p.Image = CType(_cbo.image, System.Drawing.Image)
                    p.Size = CType(_cbo.size, System.Drawing.Size)
                    p.Tag = Me
                    p.Visible = True
                    p.Location = CType(_cbo.Location, System.Drawing.Point)
                    arrGroupPictureBoxes.Add(p)
                    _cbo.visible = False

                    _cbo.Parent.Controls.Add(p)
                    p.BringToFront()
                Else
                    _cbo.visible = True
                End If
                Exit Property
            Else
                ' Any other control is truly disabled, and its background switches between the
                ' window and control colors.
                _cbo.enabled = Value
                If Value Then
                    _cbo.BackColor = System.Drawing.SystemColors.Window
                Else
                    _cbo.backcolor = System.Drawing.SystemColors.Control
                End If
            End If
        End Set
    End Property

    Property HideContent() As Boolean
        Get
            Return _HideContent
        End Get
        Set(ByVal Value As Boolean)
            _HideContent = Value
            ' Hiding locks the field through Enabled. In the default path that sets a Control
            ' background, and the Control foreground below makes the text the same color, so it
            ' cannot be read. Showing unlocks the field and restores the color captured at
            ' construction.
            Enabled = Not Value
            If Not Value Then
                _cbo.ForeColor = _origForeColor
            Else
                _cbo.ForeColor = SystemColors.Control
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shared, so it works without a wrapper. It switches to the group detail view if needed, then
    ''' disables every GroupPickListControl and designer ComboBox met in the walk. It makes no
    ''' covers and changes no colors.
    ''' </summary>
    Public Shared Sub DisableAll()
        ' Ensure the current view is the Group Detail view
        If Not ACTAPP.CurrentViewName = "Act.UI.IGroupDetailView" Then
            ' Show the Group Detail view
            ACTAPP.UIGroupManager.ShowDetailView()
        End If


        Dim cControl As ContainerControl = CType(ACTAPP.CurrentView, ContainerControl)
        Dim ctl As Control
        For Each ctl In cControl.Controls
            If ctl.Name = "PanelDetail" Then
                ' Cycle through all child controls
                Dim childControl As Control = ctl
                ' GetNextControl on the view walks forward in tab order through all of the view's
                ' descendants. The walk starts at the panel and ends when it returns Nothing.
                Do
                    ' Process the Control
                    If TypeOf childControl Is GroupPickListControl _
                    Or TypeOf childControl Is Act.UI.Designer.Controls.ComboBox Then
                        childControl.Enabled = False
                    End If
                    ' Get the next Control for processing
                    childControl = cControl.GetNextControl(childControl, True)
                Loop While Not childControl Is Nothing
                Exit For
            End If
        Next
    End Sub


    ''' <summary>
    ''' Takes the covers of this wrapper's control off the view and out of the list.
    ''' </summary>
    Private Sub RemoveCovers(ByVal arr As ArrayList)
        ' Walks backward so that RemoveAt does not shift entries not yet visited. Matching is by
        ' control identity, so covers made by any wrapper of the same control are removed.
        For i As Integer = arr.Count - 1 To 0 Step -1
            If arr.Item(i).Tag.LayoutControl Is _cbo Then
                arr.Item(i).Dispose()
                arr.RemoveAt(i)
            End If
        Next
    End Sub

    Private Function GetControlFromArray(ByVal arr As ArrayList, ByVal Name As String) As Object
        For i As Integer = 0 To arr.Count - 1
            If arr.Item(i).Tag.Name = Name Then
                Return arr.Item(i)
            End If
        Next
    End Function

    ''' <summary>
    ''' Uses the same tab-order walk as DisableAll and returns the first picklist whose descriptor
    ''' name equals Field.Name, or Nothing when none matches.
    ''' </summary>
    Private Function GetCbo(ByVal Field As Act.Framework.Groups.GroupFieldDescriptor) As GroupPickListControl
        For Each ctl As Control In cControl.Controls
            If ctl.Name = "PanelDetail" Then
                ' Cycle through all child controls
                Dim childControl As Control = ctl
                Do
                    If TypeOf childControl Is GroupPickListControl Then
                        Dim gplControl As GroupPickListControl = CType(childControl, GroupPickListControl)
                        Dim fd As Act.Framework.Groups.GroupFieldDescriptor = gplControl.GroupFieldDescriptor
                        If Not fd Is Nothing Then
                            If fd.Name = Field.Name Then
                                Return gplControl
                            End If
                        End If
                    End If
                    ' Get the next Control for processing
                    childControl = cControl.GetNextControl(childControl, True)

                Loop While Not childControl Is Nothing
                Exit For
            End If

        Next

    End Function
    ''' <summary>
    ''' Matches by the control name NavComboBox. The cast throws if the control with that name is
    ''' not a designer ComboBox, and the function returns Nothing when no such control exists.
    ''' </summary>
    Private Function GetNavComboBox() As Act.UI.Designer.Controls.ComboBox
        ' Search for the NavComboBox
        For Each ctl As Control In cControl.Controls
            If ctl.Name = "PanelDetail" Then
                ' Cycle through all child controls
                Dim childControl As Control = ctl
                Do
                    If childControl.Name = "NavComboBox" Then
                        Return CType(childControl, Act.UI.Designer.Controls.ComboBox)
                    End If
                    ' Get the next Control for processing
                    childControl = cControl.GetNextControl(childControl, True)
                Loop While Not childControl Is Nothing
                Exit For
            End If
        Next
    End Function


End Class
