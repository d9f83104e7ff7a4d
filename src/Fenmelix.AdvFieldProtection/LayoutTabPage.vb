' Wraps a tab page of the current detail view together with a record type. An instance comes from
' an existing page, from a "Type.TabText" name looked up among the view's controls, or as a new
' unparented page that carries only a name. GetTabPages switches to the matching detail view and
' collects its real pages. It then adds one new, unattached page for each name listed in the tab
' control's Tag.
Imports Act.Framework.ComponentModel
Imports Act.Framework
Imports System.Windows.Forms
Imports System.String
Imports System.Collections
Imports Act.Framework.UI

Public Class LayoutTabPage

    Private _Tab As TabPage
    Private _rType As RecordType
    Private cControl As ContainerControl

    Sub New(ByVal Tab As TabPage, ByVal rType As Act.Framework.RecordType)
        cControl = CType(ACTAPP.CurrentView, ContainerControl)
        _Tab = Tab
        _rType = rType
    End Sub

    ''' <summary>
    ''' The name must split into exactly two parts: "Contact.Notes" gives an upper bound of 1, while
    ''' "Contact.A.B" gives 2 and throws. The prefix only chooses the lookup; _rType comes from the
    ''' parameter. _Tab is Nothing if no page text matches.
    ''' </summary>
    Sub New(ByVal FullName As String, ByVal rType As Act.Framework.RecordType)
        cControl = CType(ACTAPP.CurrentView, ContainerControl)
        Dim a() As String = FullName.Split("."c)
        If a.GetUpperBound(0) <> 1 Then Throw New clsLayoutControlsException("Invalid Tab Name.")
        If a(0) = "Contact" Then
            _Tab = CType(GetTab(a(1), RecordType.Contact), TabPage)
        ElseIf a(0) = "Company" Then
            _Tab = CType(GetTab(a(1), RecordType.Company), TabPage)
        ElseIf a(0) = "Group" Then
            _Tab = CType(GetTab(a(1), RecordType.Group), TabPage)
        Else
            Throw New clsLayoutControlsException("Invalid Tab Name.")
        End If
        _rType = rType
    End Sub

    ''' <summary>
    ''' The page is created here and never added to a tab control, so Parent returns Nothing for it.
    ''' </summary>
    Sub New(ByVal rType As Act.Framework.RecordType, ByVal VirtualTabName As String)
        cControl = CType(ACTAPP.CurrentView, ContainerControl)
        _Tab = New TabPage(VirtualTabName)
        _rType = rType
    End Sub

    ReadOnly Property FullName() As String
        Get
            ' There is no case for Opportunity, so the property returns Nothing for that type.
            Select Case _rType
                Case RecordType.Contact
                    Return "Contact." & _Tab.Text
                Case RecordType.Company
                    Return "Company." & _Tab.Text
                Case RecordType.Group
                    Return "Group." & _Tab.Text
            End Select
        End Get
    End Property

    ReadOnly Property Type() As Act.Framework.RecordType
        Get
            Return _rType
        End Get
    End Property

    ReadOnly Property Parent() As TabControl
        Get
            Return CType(_Tab.Parent, TabControl)
        End Get
    End Property

    ReadOnly Property TabPage() As TabPage
        Get
            Return _Tab
        End Get
    End Property

    ReadOnly Property Text() As String
        Get
            Return _Tab.Text
        End Get
    End Property

    ''' <summary>
    ''' Throws when the current view does not match the record type; Opportunity skips that check.
    ''' The search finds the first top-level control named "PanelDetail". It then walks forward in
    ''' tab order through nested controls and returns the first TabPage whose text matches exactly.
    ''' </summary>
    Private Function GetTab(ByVal Text As String, ByVal ViewType As RecordType) As Object
        Select Case ViewType
            Case RecordType.Contact
                If ACTAPP.CurrentViewName <> "Act.UI.IContactDetailView" Then Throw New clsLayoutControlsException("Current View is incompatible.")
            Case RecordType.Company
                If ACTAPP.CurrentViewName <> "Act.UI.ICompanyDetailView" Then Throw New clsLayoutControlsException("Current View is incompatible.")
            Case RecordType.Group
                If ACTAPP.CurrentViewName <> "Act.UI.IGroupDetailView" Then Throw New clsLayoutControlsException("Current View is incompatible.")
        End Select

        Dim c As Control
        Dim t As TabPage

        For Each c In cControl.Controls
            If c.Name = "PanelDetail" Then
                Do
                    If TypeOf c Is TabPage Then
                        t = CType(c, TabPage)
                        If t.Text = Text Then
                            Return t
                        End If
                    End If
                    c = cControl.GetNextControl(c, True)
                Loop While Not c Is Nothing
                Exit For
            End If
        Next

        Return Nothing
    End Function

    Public Shared Function GetTabPages(ByVal ViewType As Act.Framework.RecordType) As ArrayList
        ' Populate a list of all the Tab Control's Tab Pages
        Dim arReturn As New ArrayList()
        Dim arExclude As New ArrayList()
        Dim tcTabLayout As TabControl

        Select Case ViewType
            Case RecordType.Contact
                ' Unlike GetTab, this switches to the needed detail view instead of throwing.
                If ACTAPP.CurrentViewName <> "Act.UI.IContactDetailView" Then ACTAPP.UIContactManager.ShowDetailView()
            Case RecordType.Company
                If ACTAPP.CurrentViewName <> "Act.UI.ICompanyDetailView" Then ACTAPP.UICompanyManager.ShowDetailView()
            Case RecordType.Group
                If ACTAPP.CurrentViewName <> "Act.UI.IGroupDetailView" Then ACTAPP.UIGroupManager.ShowDetailView()
        End Select

        Dim cControl As ContainerControl = CType(ACTAPP.CurrentView, ContainerControl)
        Dim c As Control
        For Each c In cControl.Controls
            If c.Name = "PanelDetail" Then
                Do
                    If TypeOf c Is TabPage Then
                        arReturn.Add(c)
                        ' This is reassigned on every page found, so it ends up as the parent of
                        ' the last page visited.
                        tcTabLayout = CType(c.Parent, TabControl)
                    End If
                    c = cControl.GetNextControl(c, True)
                Loop While Not c Is Nothing
                Exit For
            End If
        Next c
        ' A view without tab pages has no tab control to read hidden names from.
        If Not tcTabLayout Is Nothing AndAlso Not tcTabLayout.Tag Is Nothing Then
            ' The Tag holds pipe-separated names; "Notes||History" yields three entries, and the
            ' empty one is skipped, adding two pages.
            Dim a() As String = tcTabLayout.Tag.ToString.Split("|"c)
            Dim i As Integer
            For i = 0 To a.GetUpperBound(0)
                If a(i) <> "" Then
                    Dim lt As New LayoutTabPage(ViewType, a(i))
                    ' Only the TabPage is stored, so the list mixes real pages with unattached
                    ' ones and holds no LayoutTabPage objects.
                    arReturn.Add(lt.TabPage)
                End If
            Next
        End If

        Return arReturn
    End Function

#Region "Tab Control Additional Code"

    ''' <summary>
    ''' None of the Select blocks in this class has a branch for Opportunity.
    ''' </summary>
    Public Enum RecordType
        Contact = 0
        Company = 1
        Opportunity = 2
        Group = 3
    End Enum

#End Region

End Class
