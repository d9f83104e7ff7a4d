' Stand-in of the CRM host's API: the field controls of the detail views, and the detail view
' itself, laid out from the database file's fields and add-in controls.
Imports System.IO
Imports System.Reflection
Imports Act.Framework
Imports Act.Framework.Contacts
Imports Act.Framework.Companies
Imports Act.Framework.Groups
Imports Act.Framework.Database
Imports Act.Framework.MutableEntities

Namespace Act.UI.PickList
    Public Class NuPicklistControl
        Inherits TextBox
        Public Property ContactFieldDescriptor As ContactFieldDescriptor
    End Class
    Public Class CompanyPickListControl
        Inherits TextBox
        Public Property CompanyFieldDescriptor As CompanyFieldDescriptor
    End Class
    Public Class GroupPickListControl
        Inherits TextBox
        Public Property GroupFieldDescriptor As GroupFieldDescriptor
    End Class
End Namespace

Namespace Act.UI.Designer.Controls
    Public Class ComboBox
        Inherits System.Windows.Forms.ComboBox
    End Class
End Namespace

Namespace Act.Framework.ComponentModel
    Public Class ContactCheckBox
        Inherits CheckBox
        Public Property ContactFieldDescriptor As ContactFieldDescriptor
    End Class
    Public Class ContactMemoControl
        Inherits TextBox
        Public Property ContactFieldDescriptor As ContactFieldDescriptor
    End Class
    Public Class ContactPictureBox
        Inherits PictureBox
        Public Property ContactFieldDescriptor As ContactFieldDescriptor
    End Class
    Public Class CompanyCheckBox
        Inherits CheckBox
    End Class
    Public Class CompanyMemoControl
        Inherits TextBox
    End Class
    Public Class CompanyPictureBox
        Inherits PictureBox
    End Class
    Public Class GroupCheckBox
        Inherits CheckBox
    End Class
    Public Class GroupMemoControl
        Inherits TextBox
    End Class
    Public Class GroupPictureBox
        Inherits PictureBox
    End Class
End Namespace

Namespace Act.UI
    ''' <summary>
    ''' A detail view: Panel "PanelDetail" with the detail fields (and a button right of the contact
    ''' and company name fields, and "NavComboBox" on the company and group views), then Panel
    ''' "PanelTabs" with the TabControl "Tabs" holding the tab pages, their fields and add-in controls.
    ''' </summary>
    Friend Class DetailView
        Inherits UserControl
        Private ReadOnly Bound As New Dictionary(Of Control, FieldDescriptor)

        Public Sub New(ByVal Framework As ActFramework, ByVal Type As RecordType)
            Dim PanelDetail As New Panel With {.Name = "PanelDetail", .Dock = DockStyle.Top, .TabIndex = 0}
            Dim PanelTabs As New Panel With {.Name = "PanelTabs", .Dock = DockStyle.Fill, .TabIndex = 1}
            Dim Tabs As New TabControl With {.Name = "Tabs", .Dock = DockStyle.Fill}
            ' Every view has the host's own tabs, which the plug-ins pass over by name.
            Tabs.TabPages.Add(New TabPage("Notes") With {.Name = "notesTab"})
            Tabs.TabPages.Add(New TabPage("History") With {.Name = "historyTab"})
            PanelTabs.Controls.Add(Tabs)
            Controls.Add(PanelTabs)
            Controls.Add(PanelDetail)
            If Type <> RecordType.Contact Then
                Dim nav As New Designer.Controls.ComboBox With {.Name = "NavComboBox", .DropDownStyle = ComboBoxStyle.DropDownList, .Width = 200}
                nav.Items.AddRange(Framework.Records(Type).Select(Function(r) If(Framework.Fields.GetFields(Type)(0).GetValue(r), "")).ToArray)
                Place(PanelDetail, "Hierarchy", nav)
            End If
            For Each f As FieldDescriptor In Framework.Fields.GetFields(Type)
                Dim c As Control = MakeControl(f)
                Bound(c) = f
                Place(If(f.Tab = "", PanelDetail, Page(Tabs, f.Tab)), f.Name, c)
                If f.RecordType = RecordType.Contact AndAlso (f.ColumnName = "FULLNAME" OrElse f.ColumnName = "COMPANYNAME") Then
                    c.Parent.Controls.Add(New Button With {.Text = "...", .Left = c.Left + c.Width + 2, .Top = c.Top, .Size = New Size(24, c.Height), .TabIndex = c.TabIndex + 1})
                End If
            Next
            Dim AddInFile As String = Path.Combine(Path.Combine(Application.StartupPath, "Plugins"), "Fenmelix.AdvancedLayoutControls.dll")
            For Each e As Xml.XmlElement In Framework.AddIns.Where(Function(x) [Enum].Parse(GetType(RecordType), x.GetAttribute("Record")) = Type)
                If Not File.Exists(AddInFile) Then Exit For
                Dim t As Type = Assembly.LoadFrom(AddInFile).GetTypes().First(Function(x) x.Name = e.GetAttribute("Type"))
                Dim c As Control = CType(Activator.CreateInstance(t), Control)
                c.Name = e.GetAttribute("Name")
                Place(If(e.GetAttribute("Tab") = "", PanelDetail, Page(Tabs, e.GetAttribute("Tab"))), c.Name, c)
            Next
            PanelDetail.Height = PanelDetail.Controls.Cast(Of Control).Select(Function(c) c.Bottom).DefaultIfEmpty(0).Max + 8
        End Sub

        Private Function MakeControl(ByVal f As FieldDescriptor) As Control
            If f.RecordType = RecordType.Company Then Return New PickList.CompanyPickListControl With {.CompanyFieldDescriptor = New CompanyFieldDescriptor(f)}
            If f.RecordType = RecordType.Group Then Return New PickList.GroupPickListControl With {.GroupFieldDescriptor = New GroupFieldDescriptor(f)}
            Dim d As New ContactFieldDescriptor(f)
            Select Case f.Kind
                Case "CheckBox"
                    Return New ComponentModel.ContactCheckBox With {.ContactFieldDescriptor = d, .Size = New Size(13, 13)}
                Case "Memo"
                    Return New ComponentModel.ContactMemoControl With {.ContactFieldDescriptor = d, .Multiline = True, .Height = 48}
                Case "Picture"
                    Return New ComponentModel.ContactPictureBox With {.ContactFieldDescriptor = d, .Size = New Size(48, 48), .SizeMode = PictureBoxSizeMode.Zoom, .BorderStyle = BorderStyle.FixedSingle}
            End Select
            Return New PickList.NuPicklistControl With {.ContactFieldDescriptor = d}
        End Function

        Private Shared Function Page(ByVal Tabs As TabControl, ByVal Text As String) As TabPage
            Dim p As TabPage = Tabs.TabPages.Cast(Of TabPage).FirstOrDefault(Function(t) t.Text = Text)
            If p Is Nothing Then
                p = New TabPage(Text) With {.Name = "tab" & Tabs.TabPages.Count, .TabIndex = Tabs.TabPages.Count}
                Tabs.TabPages.Add(p)
            End If
            Return p
        End Function

        ''' <summary>A label and the control below the container's last control, in tab order.</summary>
        Private Shared Sub Place(ByVal Container As Control, ByVal Caption As String, ByVal c As Control)
            Dim top As Integer = Container.Controls.Cast(Of Control).Select(Function(x) x.Bottom).DefaultIfEmpty(0).Max + 6
            Container.Controls.Add(New Label With {.Text = Caption, .Left = 8, .Top = top + 3, .Width = 110, .TabIndex = Container.Controls.Count})
            If c.Width = 100 Then c.Width = 200
            c.Left = 120 : c.Top = top : c.TabIndex = Container.Controls.Count
            Container.Controls.Add(c)
        End Sub

        ''' <summary>Shows a record's values in the bound controls.</summary>
        Friend Sub Fill(ByVal Record As MutableEntity)
            For Each p As KeyValuePair(Of Control, FieldDescriptor) In Bound
                Dim v As Object = p.Value.GetValue(Record)
                If TypeOf p.Key Is CheckBox Then
                    CType(p.Key, CheckBox).Checked = (v = "True")
                ElseIf TypeOf p.Key Is PictureBox Then
                    CType(p.Key, PictureBox).Image = v
                Else
                    p.Key.Text = If(v, "")
                End If
            Next
        End Sub

        ''' <summary>Writes the edited values of the bound controls back to a record.</summary>
        Friend Sub Store(ByVal Record As MutableEntity)
            If Record Is Nothing Then Exit Sub
            For Each p As KeyValuePair(Of Control, FieldDescriptor) In Bound
                If TypeOf p.Key Is CheckBox Then
                    Record.Values(p.Value.ColumnName.ToUpper) = CStr(CType(p.Key, CheckBox).Checked)
                ElseIf Not TypeOf p.Key Is PictureBox Then
                    Record.Values(p.Value.ColumnName.ToUpper) = p.Key.Text
                End If
            Next
        End Sub
    End Class
End Namespace
