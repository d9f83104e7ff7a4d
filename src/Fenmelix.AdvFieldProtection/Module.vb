' Three independent helpers for a plug-in to the host Act application. FenmelixControl locates the
' plug-in's own controls on the current detail view through ACTAPP, either one control by name or
' all of them. IniReader keeps section/key/value settings in an XML file and saves it through
' Update. FenmelixRegistrationInfo derives an expected code from a user name and compares it with
' a supplied registration code. The classes share no state; only the control helpers depend on the
' view that ACTAPP currently shows.
Imports Act.UI
Imports Act.Framework
Imports Act.Framework.ComponentModel
Imports Act.Framework.Contacts
Imports Act.UI.ApplicationManagers
Imports Act.UI.Events
Imports Act.UI.IApplicationManager
Imports Act.UI.PickList
Imports Act.UI.PickList.EventHandlerAttributes
Imports Act.UI.PickList.MenuCommandHandlerAttributes
Imports Act.UI.JobProgressDialog
Imports Act.UI.MenuCommandService
Imports Act.Framework.MutableEntities
Imports Act.UI.Command
Imports Act.UI.Designer.Controls
Imports Act.UI.DockingLibrary
Imports Act.UI.GroupView
Imports Act.UI.ListView
Imports Act.UI.ApplicationManagers.ViewManagers.ScriptManagers
Imports Act.UI.ApplicationManagers.ViewManagers
Imports Act.UI.KeyboardShortcutManager
Imports act.ui.IApplicationManager.Events
Imports act.framework.ComponentModel.Core
Imports Fenmelix.Act.Controls
Imports Act.UI.Drivers
Imports Act.UI.Designer.Layout
Imports Act.UI.Designer.Layout.EmbeddedAppManager.Events
Imports System.Net.Sockets
Imports Act.UI.Embedding
''' <summary>
''' The control is looked up once, at construction, so later view changes are not seen. If no
''' control matched, _Control is Nothing: Enabled then reads False and ignores writes, while Value
''' and Visible throw on the late-bound member access.
''' </summary>
Public Class FenmelixControl
    ''' <summary>
    ''' Typed as Object, so Enabled, Visible and ContactFieldDescriptor are resolved by late binding
    ''' at run time and only fail when the call is made.
    ''' </summary>
    Private _Control As Object
    Private _TypeName As String
    Sub New(ByVal ControlType As String, ByVal ControlName As String)
        _TypeName = ControlType
        _Control = GetControl(_TypeName, ControlName)
    End Sub
    Public ReadOnly Property Value() As String
        Get
            ' Works only for wrapped controls that expose a ContactFieldDescriptor; the descriptor
            ' then reads the field from the contact that is current when the property is read, not
            ' when the wrapper was built.
            Dim cfd As ContactFieldDescriptor = _Control.ContactFieldDescriptor
            Return cfd.GetValue(ACTAPP.ApplicationState.CurrentContact)
        End Get
    End Property
    Public Property Enabled() As Boolean
        Get
            ' When the access throws, control leaves the Try without a Return, so the getter
            ' yields the Boolean default, False.
            Try
                Return _Control.Enabled
            Catch ex As Exception
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                _Control.Enabled = value
            Catch ex As Exception
            End Try
        End Set
    End Property
    Public Property Visible() As Boolean
        Get
            Return _Control.Visible
        End Get
        Set(ByVal value As Boolean)
            Try
                _Control.Visible = value
            Catch ex As Exception
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Looks in two places: the direct children of PanelDetail, and each page under PanelTabs/Tabs
    ''' except the built-in tabs skipped below. Only controls whose module name starts with
    ''' "fenmelix", in any case, are considered. Returns Nothing when no control matches.
    ''' </summary>
    Private Function GetControl(ByVal TypeName As String, ByVal Name As String) As Object
        ' TypeName is compared only for controls on tab pages; a control directly under
        ' PanelDetail matches on Name alone. For example, a PanelDetail child named "Field1" is
        ' returned whatever its type.
        Dim wkctrl, tabs As Control
        Dim iPage, iChild, idx As Integer
        ' Only direct children of the view are walked, and below them one level under PanelDetail
        ' and one level under each tab page; deeper nesting is never reached.
        For Each Control As System.Windows.Forms.Control In CType(ACTAPP.CurrentView, System.Windows.Forms.ContainerControl).Controls
            If Control.Name = "PanelDetail" Then
                For iChild = 0 To Control.Controls.Count - 1
                    ' Lower-casing and testing for index 0 makes this a case-insensitive prefix
                    ' test on the defining module's file name, so "FenmelixControls.dll" passes
                    ' and "MyFenmelix.dll" does not.
                    If LCase(Control.Controls(iChild).GetType.Module.Name).IndexOf("fenmelix") = 0 Then
                        If Control.Controls(iChild).Name = Name Then
                            Return Control.Controls(iChild)
                        End If
                    End If
                Next
            ElseIf Control.Name = "PanelTabs" Then
                For iChild = 0 To Control.Controls.Count - 1
                    If Control.Controls(iChild).Name = "Tabs" Then
                        tabs = Control.Controls(iChild)
                        For iPage = 0 To tabs.Controls.Count - 1
                            ' These built-in pages are skipped; every other page under Tabs,
                            ' including added custom tabs, is searched.
                            If tabs.Controls(iPage).Name = "notesTab" Then
                                Continue For
                            ElseIf tabs.Controls(iPage).Name = "contactsTab" Then
                                Continue For
                            ElseIf tabs.Controls(iPage).Name = "historyTab" Then
                                Continue For
                            ElseIf tabs.Controls(iPage).Name = "activitiesTab" Then
                                Continue For
                            ElseIf tabs.Controls(iPage).Name = "notesTab" Then
                                Continue For
                            ElseIf tabs.Controls(iPage).Name = "opportunityTab" Then
                                Continue For
                            ElseIf tabs.Controls(iPage).Name = "groupsTab" Then
                                Continue For
                            ElseIf tabs.Controls(iPage).Name = "secondaryTab" Then
                                Continue For
                            ElseIf tabs.Controls(iPage).Name = "libraryTab" Then
                                Continue For
                            End If

                            wkctrl = tabs.Controls(iPage)
                            For idx = 0 To wkctrl.Controls.Count - 1

                                If LCase(wkctrl.Controls(idx).GetType.Module.Name).IndexOf("fenmelix") = 0 Then

                                    If wkctrl.Controls(idx).GetType.Name = TypeName Then
                                        If wkctrl.Controls(idx).Name = Name Then

                                            ' The first match in collection order wins, so with
                                            ' duplicate names the earlier panel or page hides the
                                            ' later one.
                                            Return wkctrl.Controls(idx)
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    End If


                Next
            End If
        Next
    End Function

    ''' <summary>
    ''' The search reads ACTAPP.CurrentView, so for contact, company and group records the matching
    ''' detail view is shown first unless it is already current; any other RecordType searches
    ''' whatever view is showing.
    ''' </summary>
    Public Shared Function GetControls(ByVal ViewType As RecordType) As ArrayList
        Dim lstctl As New ArrayList
        Select Case ViewType
            Case RecordType.Contact
                If Not ACTAPP.CurrentViewName = "Act.UI.IContactDetailView" Then ACTAPP.UIContactManager.ShowDetailView()
            Case RecordType.Company
                If Not ACTAPP.CurrentViewName = "Act.UI.ICompanyDetailView" Then ACTAPP.UICompanyManager.ShowDetailView()
            Case RecordType.Group
                If Not ACTAPP.CurrentViewName = "Act.UI.IGroupDetailView" Then ACTAPP.UIGroupManager.ShowDetailView()
        End Select

        ' Same walk and page skipping as GetControl, but every control from a prefixed module is
        ' collected, with no name or type filter.
        For Each Control As System.Windows.Forms.Control In CType(ACTAPP.CurrentView, System.Windows.Forms.ContainerControl).Controls
            If Control.Name = "PanelDetail" Then
                For j = 0 To Control.Controls.Count - 1
                    If LCase(Control.Controls(j).GetType.Module.Name).IndexOf("fenmelix") = 0 Then
                        lstctl.Add(Control.Controls(j))
                    End If

                Next
            ElseIf Control.Name = "PanelTabs" Then
                For j = 0 To Control.Controls.Count - 1
                    If Control.Controls(j).Name = "Tabs" Then
                        Dim tabs As Control
                        tabs = Control.Controls(j)
                        For k = 0 To tabs.Controls.Count - 1
                            If tabs.Controls(k).Name = "notesTab" Then
                                Continue For
                            ElseIf tabs.Controls(k).Name = "contactsTab" Then
                                Continue For
                            ElseIf tabs.Controls(k).Name = "historyTab" Then
                                Continue For
                            ElseIf tabs.Controls(k).Name = "activitiesTab" Then
                                Continue For
                            ElseIf tabs.Controls(k).Name = "notesTab" Then
                                Continue For
                            ElseIf tabs.Controls(k).Name = "opportunityTab" Then
                                Continue For
                            ElseIf tabs.Controls(k).Name = "groupsTab" Then
                                Continue For
                            ElseIf tabs.Controls(k).Name = "secondaryTab" Then
                                Continue For
                            ElseIf tabs.Controls(k).Name = "libraryTab" Then
                                Continue For
                            End If

                            Dim wkctrl As Control
                            wkctrl = tabs.Controls(k)
                            For l = 0 To wkctrl.Controls.Count - 1

                                If LCase(wkctrl.Controls(l).GetType.Module.Name).IndexOf("fenmelix") = 0 Then

                                    lstctl.Add(wkctrl.Controls(l))
                                End If
                            Next
                        Next
                    End If


                Next
            End If

        Next

        ' Order follows the view's control collections; the list is empty, not Nothing, when
        ' nothing matches.
        Return lstctl
    End Function

End Class
''' <summary>
''' Each setting is one element under the root Settings, named after its section and carrying Key
''' and Value attributes. For example, SetKeyValue("Options", "Color", "Red") writes &lt;Options
''' Key="Color" Value="Red"/&gt;. Section names must therefore be valid XML element names, and
''' section and key are pasted into XPath text, so a key containing a double quote makes the query
''' fail.
''' </summary>
Public Class IniReader
    Private m_sIniFile As String
    Private m_bLoaded As String
    Private m_xIniDoc As Xml.XmlDocument
    '=======================================================
    ' * New
    Public Sub New(ByVal sFile As String)
        m_sIniFile = sFile
        ' A missing file is first created with an empty Settings root. If that save fails the
        ' constructor stops early, isLoaded reports False, and the in-memory document from
        ' Create_IniFile is kept.
        If Not IO.File.Exists(m_sIniFile) Then
            If Not Create_IniFile() Then
                m_bLoaded = False
                Exit Sub
            End If
        End If

        m_xIniDoc = New Xml.XmlDocument()
        ' With no resolver, Load does not fetch external resources such as DTDs referenced by the
        ' file.
        m_xIniDoc.XmlResolver = Nothing
        ' The file is always read back from disk, so even a just-created file is loaded from what
        ' was saved.
        m_xIniDoc.Load(m_sIniFile)

        m_bLoaded = True

    End Sub

    '=======================================================
    ' * isLoaded()
    Public Function isLoaded() As Boolean
        Return m_bLoaded
    End Function

    '=======================================================
    ' * GetLocation()
    Public Function GetLocation() As String
        Return m_sIniFile
    End Function

    '=======================================================
    ' * GetDirectory()
    Public Function GetDirectory()
        ' Directory part of the stored path, for example "settings" for "settings\app.xml".
        Return (IO.Path.GetDirectoryName(m_sIniFile))
    End Function

    '=======================================================
    ' * Close()
    Public Sub Close(ByVal bSave As Boolean)
        ' Saving happens before the path is cleared; after Close, Update has no path to save to
        ' and reports False.
        If bSave Then Update()
        m_sIniFile = ""
    End Sub

    '=======================================================
    ' * GetKeyValue()
    Public Function GetKeyValue(ByVal sSection As String, ByVal sKey As String, Optional ByVal sDefault As String = "") As String
        ' For section "Options" and key "Color" the query is /Settings/Options[@Key="Color"]; only
        ' the first matching element is read, and sDefault is returned when none exists.
        Dim oKey As Xml.XmlNode = m_xIniDoc.SelectSingleNode("/Settings/" & sSection & "[@Key=""" & sKey & """]")
        If oKey Is Nothing Then
            Return sDefault
        Else
            Return oKey.Attributes("Value").Value
        End If
    End Function

    '=======================================================
    ' * SetKeyValue()
    Public Sub SetKeyValue(ByVal sSection As String, ByVal sKey As String, ByVal sValue As String, Optional ByVal bSaveNow As Boolean = False)
        Dim oAttribute As Xml.XmlAttribute
        Dim oKey As Xml.XmlNode = m_xIniDoc.SelectSingleNode("/Settings/" & sSection & "[@Key=""" & sKey & """]")
        If oKey Is Nothing Then
            ' A new key is appended as the last child of the root, so file order is insertion
            ' order.
            oKey = m_xIniDoc.CreateElement(sSection)
            m_xIniDoc.DocumentElement.AppendChild(oKey)
            oAttribute = m_xIniDoc.CreateAttribute("Key")
            oAttribute.Value = sKey
            oKey.Attributes.Append(oAttribute)
        End If
        ' Appending an attribute whose name is already present replaces the old one, so repeated
        ' calls leave a single Value attribute holding the latest value.
        oAttribute = m_xIniDoc.CreateAttribute("Value")
        oAttribute.Value = sValue
        oKey.Attributes.Append(oAttribute)

        ' Without bSaveNow the change lives only in memory until Update or Close(True) is called.
        If bSaveNow Then Update()
    End Sub

    '=======================================================
    ' * GetSections()
    Public Function GetSections(Optional ByVal sFile As String = "") As String()
        Dim Node As Xml.XmlNode
        Dim asRet(0) As String
        Dim nCheck As String = ""

        ' Every key is its own element named after its section, so section names repeat among the
        ' root's children. The pipe-delimited string records names already taken, so children
        ' Options, Options, Paths give {"Options", "Paths"}.
        For Each Node In m_xIniDoc.DocumentElement.ChildNodes
            ' avoid duplicates: for some reason XmlDocument keeps such
            If nCheck.IndexOf("|" & Node.Name & "|") = -1 Then
                nCheck = nCheck & "|" & Node.Name & "|"


                ' The array is kept one slot longer than the filled part, and the spare slot is
                ' trimmed after the loop.
                asRet(asRet.GetUpperBound(0)) = Node.Name
                ReDim Preserve asRet(asRet.GetUpperBound(0) + 1)
            End If
        Next

        ' An upper bound of 0 means nothing was filled, so an empty root returns Nothing rather
        ' than an empty array.
        If asRet.GetUpperBound(0) = 0 Then Return Nothing

        ReDim Preserve asRet(asRet.GetUpperBound(0) - 1)
        Return asRet
    End Function

    '=======================================================
    ' * GetKeys()
    Public Function GetKeys(ByVal sSection As String) As String()
        Dim asRet(0) As String
        Dim Node As Xml.XmlNode

        ' SelectNodes returns an empty list when the section has no elements. The loop then does
        ' not run, and the trim to upper bound -1 produces a zero-length array, unlike the Nothing
        ' from GetSections.
        Dim Nodes As Xml.XmlNodeList = m_xIniDoc.SelectNodes("/Settings/" & sSection)
        If Nodes Is Nothing Then Return Nothing

        For Each Node In Nodes
            asRet(asRet.GetUpperBound(0)) = Node.Attributes("Key").Value
            ReDim Preserve asRet(asRet.GetUpperBound(0) + 1)
        Next
        ReDim Preserve asRet(asRet.GetUpperBound(0) - 1)

        Return asRet
    End Function

    '=======================================================
    ' * DeleteSection()
    Public Sub DeleteSection(ByVal sSection As String, Optional ByVal bSaveNow As Boolean = False)
        Dim Node As Xml.XmlNode
        ' A section is all elements with that name, so this removes every key in it.
        Dim Nodes As Xml.XmlNodeList = m_xIniDoc.SelectNodes("/Settings/" & sSection)
        If Not Nodes Is Nothing Then
            ' The matches are read in full first, since removing a node moves the lazy list.
            For Each Node In Nodes.Cast(Of Xml.XmlNode).ToList
                m_xIniDoc.DocumentElement.RemoveChild(Node)
            Next
        End If

        If bSaveNow Then Update()
    End Sub

    '=======================================================
    ' * DeleteKey()
    Public Sub DeleteKey(ByVal sSection As String, ByVal sKey As String, Optional ByVal bSaveNow As Boolean = False)
        Dim oKey As Xml.XmlNode
        ' Only the first element with this key is removed; any further duplicates of the same key
        ' remain.
        oKey = m_xIniDoc.SelectSingleNode("/Settings/" & sSection & "[@Key=""" & sKey & """]")
        If Not oKey Is Nothing Then
            m_xIniDoc.DocumentElement.RemoveChild(oKey)
        End If

        If bSaveNow Then Update()
    End Sub

    '=======================================================
    ' * KeyExists()
    Public Function KeyExists(ByVal sSection As String, ByVal sKey As String) As Boolean
        Dim oKey As Xml.XmlNode
        oKey = m_xIniDoc.SelectSingleNode("/Settings/" & sSection & "[@Key=""" & sKey & """]")
        Return Not IsNothing(oKey)
    End Function

    '=======================================================
    ' * SectionExists()
    Public Function SectionExists(ByVal sSection As String) As Boolean
        Dim oKey As Xml.XmlNode
        ' True as soon as the section holds at least one key, since sections exist only as key
        ' elements.
        oKey = m_xIniDoc.SelectSingleNode("/Settings/" & sSection)
        Return Not IsNothing(oKey)
    End Function

    '=======================================================
    ' * Create_IniFile()
    Private Function Create_IniFile() As Boolean
        Dim oIniNode As Xml.XmlNode
        Dim oProcIns As Xml.XmlProcessingInstruction

        m_xIniDoc = New Xml.XmlDocument()
        With m_xIniDoc
            ' The XML declaration is added as a processing instruction before the root so the
            ' saved file starts with it.
            oProcIns = .CreateProcessingInstruction("xml", "version='1.0'")
            .AppendChild(oProcIns)
            oIniNode = .CreateElement("Settings")
            .AppendChild(oIniNode)
        End With

        ' The result of the first save decides whether the constructor goes on to load the file.
        Return Update()
    End Function

    '=======================================================
    ' * Update()
    Public Function Update() As Boolean
        ' Any failure while saving, such as a bad path or denied access, is reported as False
        ' instead of being thrown.
        Try
            m_xIniDoc.Save(m_sIniFile)
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function


End Class

''' <summary>
''' Registered is recomputed on every read from Username, RegCode and the five layout values of the
''' second constructor; the parameterless constructor leaves the order string unset.
''' </summary>
Public Class FenmelixRegistrationInfo

    Public Sub New()


    End Sub
    Public Sub New(ByVal Offset As Integer, ByVal TotalDigits As Integer, ByVal UselessDigits As Integer, ByVal Order As String, ByVal FillString As String)
        m_iOffset = Offset
        m_iDigits = TotalDigits
        m_iUselessDigits = UselessDigits
        m_sFillString = FillString
        m_sOrder = Order

    End Sub
    Private m_sUsername As String
    Private m_iDigits As Integer
    Private m_sCode As String
    Private m_iUselessDigits As Integer
    Private m_iOffset As Integer
    Private m_sOrder As String
    Private m_sFillString As String
    Public Property Username() As String
        Get
            Return m_sUsername
        End Get
        Set(ByVal value As String)
            m_sUsername = value

        End Set
    End Property
    Public ReadOnly Property Registered() As Boolean
        Get

            Return CheckRegistration()

        End Get

    End Property
    Public Property RegCode() As String
        Get
            Return m_sCode

        End Get
        Set(ByVal value As String)
            m_sCode = value

        End Set
    End Property
    ''' <summary>
    ''' The user name is reduced to an expected code and compared with RegCode. Spaces are dropped,
    ''' ASCII A–Z is lowered, and the result is padded and cut to Digits minus UselessDigits
    ''' characters. Each character's code minus Offset keeps only its last decimal digit. Order then
    ''' lists 1-based positions of those digits, or "?" for a free position, to build the expected
    ''' code.
    ''' </summary>
    Private Function CheckRegistration() As Boolean
        Dim Ch As Char
        Dim i As Integer, j As Integer, wbck As Integer
        Dim code As Integer
        Dim wver, wcode As String
        Dim belements(), cvtarray() As String

        Dim vWork As String
        If m_sCode Is Nothing Then Return False
        ' A code of the wrong length is rejected before any work is done.
        If m_sCode.Length <> m_iDigits Then Return False
        For i = 0 To m_sUsername.Length - 1
            Ch = m_sUsername.Substring(i, 1)
            If Not Ch = " " Then
                ' Codes 65 to 90 are A–Z; adding 32 gives the lower-case letter, and all other
                ' characters, including accented ones, pass unchanged.
                If Asc(Ch) > 64 AndAlso Asc(Ch) < 91 Then
                    vWork &= Chr(Asc(Ch) + 32)
                Else
                    vWork &= Ch
                End If
            End If
        Next
        wbck = m_iDigits - m_iUselessDigits

        ' The fill string is added only once, so it must make up the whole shortfall or the
        ' following Substring throws.
        If vWork.Length < wbck Then
            vWork &= m_sFillString
        End If
        vWork = vWork.Substring(0, wbck)

        ReDim cvtarray(wbck - 1)

        For i = 0 To wbck - 1
            code = Asc(vWork.Substring(i, 1)) - m_iOffset
            ' Keeps the last character of the decimal text. For example, with Offset 10 the letter
            ' j (106) gives 96, so "6"; a negative result such as -3 keeps "3".
            cvtarray(i) = code.ToString.Substring(code.ToString.Length - 1, 1)
        Next

        ' Worked through: the name "Jo Bo" with Digits 5 and UselessDigits 1 gives 4 characters,
        ' "jobo". With Offset 10 these become 6, 1, 8, 1, and Order "1,?,2,3,4" gives "6?181".
        belements = m_sOrder.Split(",")
        For i = 0 To (belements.GetUpperBound(0))
            If belements(i) = "?" Then
                wver += "?"
            Else
                ' Subtracting 1 from the string entry converts it to a number, turning the 1-based
                ' position into an array index.
                wver = wver & cvtarray(CInt(belements(i) - 1))
            End If
        Next

        For i = 0 To (belements.GetUpperBound(0))
            If belements(i) = "?" Then

                wcode += "?"

            Else
                ' Order entries line up with RegCode characters by position, so Order may have no
                ' more entries than Digits. Code characters beyond Order's length are never
                ' checked, and those under "?" are replaced on both sides.
                wcode += m_sCode.Substring(i, 1)

            End If
        Next
        ' Plain, case-sensitive string comparison; in the example above any code of the form
        ' "6x181" matches.
        If wver = wcode Then Return True Else Return False
    End Function
End Class
