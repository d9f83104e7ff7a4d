' Wraps the control that shows one contact field on the contact detail view so the field can be
' locked, unlocked, hidden or shown. Each constructor checks that the detail view is current, then
' finds the control by searching the detail panel and the field tabs for a picklist, check box,
' picture box or memo whose descriptor has the same name. The control is held as Object and used
' late-bound, which Option Strict Off allows, so the same setters work on all four kinds. Locking
' a check box or picture box hides it behind a PictureBox cover tagged with this wrapper and kept
' in a list, so a later change of Enabled can find and remove it.
Option Strict Off

Imports Act.Framework
Imports Act.Framework.Contacts
Imports Act.UI
Imports Act.UI.PickList
Imports Act.UI.Designer.Controls
Imports Act.UI.Designer.Layout
Imports Act.Framework.Database
Imports Act.Framework.ComponentModel
Imports Act.Framework.MutableEntities
Imports Act.Shared.ComponentModel
Imports Act.Shared.UI.Utilities
Imports System
Imports System.Reflection


Public Class ContactComboBox

    ''' <summary>
    ''' Descriptor of the wrapped field; its Name is matched against control descriptors in
    ''' ScanForControl and against the company and contact name constants in Enabled.
    ''' </summary>
    Private _Field As ContactFieldDescriptor
    ''' <summary>
    ''' The found control, typed Object so ForeColor, Visible, Enabled and the rest are resolved at
    ''' run time on whichever of the four control types was found.
    ''' </summary>
    Private _cbo As Object
    ''' <summary>
    ''' Colors read at construction; HideContent restores the foreground from this when content is
    ''' shown again.
    ''' </summary>
    Private _origForeColor As System.Drawing.Color
    Private _OrigBackColor As System.Drawing.Color
    Private _HideContent As Boolean
    ''' <summary>
    ''' Taken from the view current when the wrapper is created; GetCbo and GetSpecialButton search
    ''' this container, not the view current when they run.
    ''' </summary>
    Private cControl As ContainerControl = ACTAPP.CurrentView
    ''' <summary>
    ''' These use the TABLE.COLUMN form that Convert builds, and Enabled compares the field name
    ''' with them.
    ''' </summary>
    Private cCompanyFieldName As String = "TBL_CONTACT.COMPANYNAME"
    Private cContactFieldName As String = "TBL_CONTACT.FULLNAME"
    Private Enum SpecialButton
        CompanyFromContactScreen
        Contact
    End Enum
    Private i As Integer
    Private _FullProtect As Boolean
    Private bSkip As Boolean

    ''' <summary>
    ''' Throws unless the contact detail view is current. The field must have a matching control,
    ''' since GetCbo returns Nothing when none is found and reading ForeColor then fails.
    ''' </summary>
    Public Sub New(ByVal Field As ContactFieldDescriptor, ByVal FullProtect As Boolean)
        If ACTAPP.CurrentViewName <> "Act.UI.IContactDetailView" Then
            Throw New clsLayoutControlsException("Current View is incompatible.") : End If

        Me._Field = Field
        Me._cbo = GetCbo(Me._Field)
        Me._origForeColor = Me._cbo.ForeColor
        Me._OrigBackColor = Me._cbo.BackColor
        Me._FullProtect = FullProtect
    End Sub

    ''' <summary>
    ''' Takes an already found picklist control, so no search is made; the field comes from the
    ''' control's own descriptor.
    ''' </summary>
    Public Sub New(ByVal cbo As NuPicklistControl, ByVal FullProtect As Boolean)
        If ACTAPP.CurrentViewName <> "Act.UI.IContactDetailView" Then
            Throw New clsLayoutControlsException("Current View is incompatible.") : End If

        Me._Field = cbo.ContactFieldDescriptor
        Me._cbo = cbo
        Me._origForeColor = Me._cbo.ForeColor
        Me._OrigBackColor = Me._cbo.BackColor
        Me._FullProtect = FullProtect
    End Sub

    ''' <summary>
    ''' Accepts a general field descriptor and turns it into a contact descriptor through Convert
    ''' before the search.
    ''' </summary>
    Public Sub New(ByVal Field As FieldDescriptor, ByVal FullProtect As Boolean)
        If ACTAPP.CurrentViewName <> "Act.UI.IContactDetailView" Then
            Throw New clsLayoutControlsException("Current View is incompatible.") : End If

        Me._Field = Convert(Field)
        Me._cbo = GetCbo(Me._Field)
        Me._origForeColor = Me._cbo.ForeColor
        Me._OrigBackColor = Me._cbo.BackColor
        Me._FullProtect = FullProtect
    End Sub

    ''' <summary>
    ''' Looks the field up by its full name, such as TBL_CONTACT.COMPANYNAME; FullProtect is True
    ''' when omitted.
    ''' </summary>
    Public Sub New(ByVal FieldName As String, Optional ByVal FullProtect As Boolean = True)
        If ACTAPP.CurrentViewName <> "Act.UI.IContactDetailView" Then
            Throw New clsLayoutControlsException("Current View is incompatible.") : End If

        Me._Field = ACTAPP.ActFramework.Contacts.GetContactFieldDescriptor(FieldName)
        Me._cbo = GetCbo(Me._Field)
        Me._origForeColor = Me._cbo.ForeColor
        Me._OrigBackColor = Me._cbo.BackColor
        Me._FullProtect = FullProtect
    End Sub

    ''' <summary>
    ''' Builds the lookup name from table and column: table TBL_CONTACT with column COMPANYNAME
    ''' gives TBL_CONTACT.COMPANYNAME.
    ''' </summary>
    Private Function Convert(ByVal Field As FieldDescriptor) As ContactFieldDescriptor
        Return ACTAPP.ActFramework.Contacts.GetContactFieldDescriptor(Field.TableName & "." & Field.ColumnName)
    End Function

    ''' <summary>
    ''' Get reads the value from the current contact through the descriptor rather than from the
    ''' control; Set assigns the control's Text.
    ''' </summary>
    Public Property Value() As Object
        Get
            Return Me._Field.GetValue(ACTAPP.ApplicationState.CurrentContact)
        End Get
        Set(ByVal Value As Object)
            Me._cbo.Text = Value
        End Set
    End Property

    ReadOnly Property Name() As String
        Get
            Return Me._Field.Name
        End Get
    End Property

    ReadOnly Property FullProtect() As Boolean
        Get
            Return Me._FullProtect
        End Get
    End Property

    ''' <summary>
    ''' The wrapped control; covers compare their Tag's LayoutControl with it to tell which control
    ''' they belong to.
    ''' </summary>
    ReadOnly Property LayoutControl() As Object
        Get
            Return Me._cbo
        End Get
    End Property

    Public Property Visible() As Boolean
        Get
            Return Me._cbo.Visible
        End Get
        Set(ByVal Value As Boolean)
            Me._cbo.Visible = Value
        End Set
    End Property

    Public Property Enabled() As Boolean
        Get
            Return Me._cbo.Enabled
        End Get
        Set(ByVal Value As Boolean)
            ' Locking a check box hides it and puts a 13 by 13 picture of its current checked or
            ' unchecked state at the same location; the picture is fixed at that moment and only
            ' changes when Enabled is set again.
            If TypeOf Me._cbo Is ContactCheckBox Then
                ' A cover left from an earlier lock goes first, so unlocking shows the box and
                ' locking again leaves one cover.
                RemoveCovers(arrContactCheckBoxes)
                If Not Value Then
                    Dim cContactCheckBox As ContactCheckBox = Me._cbo
                    Dim pic As New PictureBox
                    If cContactCheckBox.Checked Then
                        pic.Image = Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("Interop.SHReader.checked.gif"))
                    Else
                        pic.Image = Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("Interop.SHReader.unchecked.gif"))
                    End If

                    pic.Size = New System.Drawing.Size(13, 13)
                    ' The Tag points back to this wrapper so RemoveCovers can match the cover
                    ' through LayoutControl and GetControlFromArray through Name.
                    pic.Tag = Me
                    pic.Visible = True
                    pic.Location = Me._cbo.Location
                    arrContactCheckBoxes.Add(pic)
                    Me._cbo.visible = False
                    ' The cover goes into the box's own parent and is brought to the front so it
                    ' sits where the hidden box was.
                    Me._cbo.Parent.Controls.Add(pic)
                    pic.BringToFront()
                Else
                    Me._cbo.visible = True
                End If
            ElseIf TypeOf Me._cbo Is ContactMemoControl Then
                ' Memo fields stay visible but become read-only with the Control back color,
                ' matching other locked fields.
                If Not Value Then
                    Dim cContactMemoControl As ContactMemoControl = Me._cbo
                    cContactMemoControl.BackColor = SystemColors.Control
                    cContactMemoControl.ReadOnly = True
                Else
                    Dim cContactMemoControl As ContactMemoControl = Me._cbo
                    cContactMemoControl.BackColor = SystemColors.Window
                    cContactMemoControl.ReadOnly = False
                End If
            ElseIf TypeOf Me._cbo Is ContactPictureBox Then
                ' Picture fields get the same cover treatment as check boxes, but the cover copies
                ' the current image and size.
                RemoveCovers(arrContactPictureBoxes)
                If Not Value Then
                    Dim pic As New PictureBox
                    ' A disabled cover takes no mouse or keyboard input.
                    pic.Enabled = False
                    pic.Image = Me._cbo.image
                    pic.Size = Me._cbo.size
                    pic.Tag = Me
                    pic.Visible = True
                    pic.Location = Me._cbo.Location
                    arrContactPictureBoxes.Add(pic)
                    Me._cbo.visible = False
                    Me._cbo.Parent.Controls.Add(pic)
                    pic.BringToFront()
                Else
                    Me._cbo.visible = True
                End If
            Else
                ' Any other control, such as a picklist, is enabled or disabled directly, with
                ' Window back color when enabled and Control when disabled.
                Me._cbo.enabled = Value
                If Value = True Then
                    Me._cbo.BackColor = SystemColors.Window
                Else
                    Me._cbo.backcolor = SystemColors.Control
                End If
            End If

            ' The company and contact name fields have a companion button that must follow the
            ' same enabled state, where the layout has one.
            If Me._Field.Name = cCompanyFieldName _
                OrElse Me._Field.Name = cContactFieldName Then
                ' GetSpecialButton returns Nothing when no button sits beside the control, and
                ' then no button changes.
                Dim cControl As Control = GetSpecialButton()
                If Not cControl Is Nothing Then cControl.Enabled = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Re-attaches the Click and Paint handlers, removing each first so each stays attached once,
    ''' then disables the box that is painting.
    ''' </summary>
    Private Sub CheckBox_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim cCheckBox As ContactCheckBox = sender
        RemoveHandler cCheckBox.Click, AddressOf CheckBox_Click
        RemoveHandler cCheckBox.Paint, AddressOf CheckBox_Paint
        AddHandler cCheckBox.Click, AddressOf CheckBox_Click
        AddHandler cCheckBox.Paint, AddressOf CheckBox_Paint
        sender.enabled = False
    End Sub

    ''' <summary>
    ''' Flips the Checked state of whichever check box raised Click.
    ''' </summary>
    Private Sub CheckBox_Click(ByVal Sender As Object, ByVal e As System.EventArgs)
        Sender.checked = Not Sender.checked
    End Sub

    ''' <summary>
    ''' Setting this also sets Enabled to the opposite, so hidden content is locked too. For a plain
    ''' control, hiding gives a Control back color from Enabled and a Control fore color here, so
    ''' the text matches the background; showing restores the fore color read at construction.
    ''' </summary>
    Property HideContent() As Boolean
        Get
            Return Me._HideContent
        End Get
        Set(ByVal Value As Boolean)
            Me._HideContent = Value
            Me.Enabled = Not Value

            If Value = False Then
                Me._cbo.ForeColor = Me._origForeColor
            Else
                Me._cbo.ForeColor = SystemColors.Control
            End If
        End Set
    End Property

    ''' <summary>
    ''' Switches to the contact detail view if another view is current, then walks forward in tab
    ''' order from PanelDetail through the view's controls until GetNextControl returns Nothing,
    ''' disabling each picklist; check boxes, memos and pictures are left as they are and no covers
    ''' are made.
    ''' </summary>
    Shared Sub DisableAll()
        If ACTAPP.CurrentViewName <> "Act.UI.IContactDetailView" Then _
            ACTAPP.UIContactManager.ShowDetailView()

        Dim cControl As ContainerControl = CType(ACTAPP.CurrentView, ContainerControl)
        For Each ctl As Control In cControl.Controls
            If ctl.Name = "PanelDetail" Then
                While Not ctl Is Nothing
                    If TypeOf ctl Is NuPicklistControl Then
                        ctl.Enabled = False
                    End If
                    ctl = cControl.GetNextControl(ctl, True)
                End While
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Takes the covers of this wrapper's control off the view and out of the list.
    ''' </summary>
    Private Sub RemoveCovers(ByVal arr As ArrayList)
        ' Runs backwards so RemoveAt does not shift items not yet checked; every cover whose
        ' wrapper points at this control goes, even one added by another wrapper of the same
        ' control.
        For i As Integer = arr.Count - 1 To 0 Step -1
            If arr.Item(i).Tag.LayoutControl Is Me._cbo Then
                arr.Item(i).Dispose()
                arr.RemoveAt(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the first cover in the list whose wrapper has the given field name, or Nothing if
    ''' none matches.
    ''' </summary>
    Private Function GetControlFromArray(ByVal arr As ArrayList, ByVal Name As String) As Object
        For i As Integer = 0 To arr.Count - 1
            If arr.Item(i).Tag.Name = Name Then
                Return arr.Item(i)
            End If
        Next
    End Function

    ''' <summary>
    ''' Finds the companion button by position: same Top as the control and Left two pixels past its
    ''' right edge, so a control at Left 100 with Width 150 needs a button at Left 252. The walk
    ''' follows tab order from PanelDetail and returns Nothing if no button matches.
    ''' </summary>
    Private Function GetSpecialButton() As System.Windows.Forms.Button
        For Each ctl As Control In cControl.Controls
            If ctl.Name = "PanelDetail" Then
                While Not ctl Is Nothing
                    If TypeOf ctl Is System.Windows.Forms.Button Then
                        If ctl.Top = Me._cbo.Top AndAlso ctl.Left = Me._cbo.Left + Me._cbo.Width + 2 Then
                            Return CType(ctl, System.Windows.Forms.Button)
                        End If
                    End If
                    ctl = cControl.GetNextControl(ctl, True)
                End While
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Searches the top-level panels of the view: PanelDetail is scanned directly, and under
    ''' PanelTabs each page of the Tabs control is scanned except the tabs named below. The first
    ''' match is returned, or Nothing when the field has no control there.
    ''' </summary>
    Private Function GetCbo(ByVal Field As Act.Framework.Contacts.ContactFieldDescriptor) As Object
        For Each cControl As Control In Me.cControl.Controls
            If TypeOf cControl Is System.Windows.Forms.Panel Then

                If cControl.Name = "PanelDetail" Then
                    Dim found As Object = ScanForControl(cControl, Field)
                    If Not found Is Nothing Then Return found
                ElseIf cControl.Name = "PanelTabs" Then
                    For i2 As Integer = 0 To cControl.Controls.Count - 1
                        If cControl.Controls.Item(i2).Name = "Tabs" Then
                            cControl = cControl.Controls.Item(i2)
                            For i3 As Integer = 0 To cControl.Controls.Count - 1
                                If cControl.Controls.Item(i3).Name <> "notesTab" _
                                    AndAlso cControl.Controls.Item(i3).Name <> "historyTab" _
                                    AndAlso cControl.Controls.Item(i3).Name <> "activitiesTab" _
                                    AndAlso cControl.Controls.Item(i3).Name <> "notesTab" _
                                    AndAlso cControl.Controls.Item(i3).Name <> "opportunityTab" _
                                    AndAlso cControl.Controls.Item(i3).Name <> "groupsTab" _
                                    AndAlso cControl.Controls.Item(i3).Name <> "secondaryTab" _
                                    AndAlso cControl.Controls.Item(i3).Name <> "libraryTab" Then
                                    Dim found As Object = ScanForControl(cControl.Controls.Item(i3), Field)
                                    If Not found Is Nothing Then Return found
                                End If
                            Next
                        End If
                    Next
                End If

            End If
        Next
    End Function

    ''' <summary>
    ''' Checks the direct children of Container and returns the first of the four field control
    ''' types whose descriptor name equals the field's; a control without a descriptor is passed
    ''' over.
    ''' </summary>
    Private Function ScanForControl(ByVal Container As Control, ByVal Field As Act.Framework.Contacts.ContactFieldDescriptor) As Object
        Dim cFd As Act.Framework.Contacts.ContactFieldDescriptor

        For i As Integer = 0 To Container.Controls.Count - 1
            If TypeOf Container.Controls(i) Is NuPicklistControl Then
                Dim cNuPicklistControl As NuPicklistControl = Container.Controls(i)
                cFd = cNuPicklistControl.ContactFieldDescriptor
                If Not cFd Is Nothing Then
                    If cFd.Name = Field.Name Then
                        Return cNuPicklistControl
                    End If
                End If
            ElseIf TypeOf Container.Controls(i) Is ContactCheckBox Then
                Dim cContactCheckBox As ContactCheckBox = Container.Controls(i)
                cFd = cContactCheckBox.ContactFieldDescriptor
                If Not cFd Is Nothing Then
                    If cFd.Name = Field.Name Then
                        Return cContactCheckBox
                    End If
                End If
            ElseIf TypeOf Container.Controls(i) Is ContactPictureBox Then
                Dim cContactPictureBOx As ContactPictureBox = Container.Controls(i)
                cFd = cContactPictureBOx.ContactFieldDescriptor
                If Not cFd Is Nothing Then
                    If cFd.Name = Field.Name Then
                        Return cContactPictureBOx
                    End If
                End If
            ElseIf TypeOf Container.Controls(i) Is ContactMemoControl Then
                Dim cContactMemoControl As ContactMemoControl = Container.Controls(i)
                cFd = cContactMemoControl.ContactFieldDescriptor
                If Not cFd Is Nothing Then
                    If cFd.Name = Field.Name Then
                        Return cContactMemoControl
                    End If
                End If
            Else
                ' Controls whose assembly reports this company name are treated as hosts: each of
                ' their children is scanned as a container, which reaches field controls placed
                ' one level inside them.
                If Container.Controls(i).CompanyName = "Fenmelix.Tabs.CustomComponent" Then
                    For i2 As Integer = 0 To Container.Controls(i).Controls.Count - 1
                        Dim found As Object = ScanForControl(Container.Controls(i).Controls(i2), Field)
                        If Not found Is Nothing Then Return found
                    Next
                End If
            End If
        Next
    End Function

End Class
