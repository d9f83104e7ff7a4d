Imports System.IO
Imports System.Reflection
Imports Act.UI

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test body runs in a child process started from this assembly: a new run of the host,
''' whose plug-ins start with fresh module state, on fresh data files and its own registry
''' (Mono keeps it under HOME).
''' </summary>
Public Module Run

    Public ReadOnly Bin As String = Path.GetDirectoryName(New Uri(GetType(Run).Assembly.CodeBase).LocalPath)
    Public ReadOnly DataFolder As String = Path.Combine(Bin, "Plugins", "Fenmelix", "Advanced Field Protection")
    Public ReadOnly Database As String = Path.Combine(Bin, "Test.pad")

    ''' <summary>Body is a lambda that captures nothing.</summary>
    Public Sub Fresh(ByVal Body As Action)
        For Each f As String In Directory.GetFiles(DataFolder)
            File.Delete(f)
        Next
        For Each f As String In New String() {"Users.dat", "Data.dat"}
            File.WriteAllText(Path.Combine(DataFolder, f), "<?xml version=""1.0""?><Settings />")
        Next
        Dim Home As String = Path.Combine(Path.GetTempPath(), "security-tests-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Home)
        Try
            Dim Start As New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}"" ""{2}""", Path.Combine(Bin, "Security.Tests.exe"), Body.Method.DeclaringType.AssemblyQualifiedName, Body.Method.Name)) With {.UseShellExecute = False, .RedirectStandardError = True}
            Start.EnvironmentVariables("HOME") = Home
            Using p As Process = Process.Start(Start)
                Dim Errors As Threading.Tasks.Task(Of String) = p.StandardError.ReadToEndAsync
                If Not p.WaitForExit(60000) Then p.Kill()
                p.WaitForExit()
                Assert.True(p.ExitCode = 0, Errors.Result)
            End Using
        Finally
            Directory.Delete(Home, True)
        End Try
    End Sub

    Public Function Main(ByVal args() As String) As Integer
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolvePlugin
        Dim m As MethodInfo = Type.GetType(args(0)).GetMethod(args(1), BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
        Try
            m.Invoke(If(m.IsStatic, Nothing, Activator.CreateInstance(m.DeclaringType)), Nothing)
            Return 0
        Catch ex As TargetInvocationException
            Console.Error.WriteLine(ex.InnerException.ToString)
            Return 1
        End Try
    End Function

    ''' <summary>The plug-ins are the copies in Plugins that the host loads.</summary>
    Private Function ResolvePlugin(ByVal sender As Object, ByVal e As ResolveEventArgs) As Assembly
        Dim sName As String = New AssemblyName(e.Name).Name & ".dll"
        For Each f As String In Directory.GetFiles(Path.Combine(Bin, "Plugins"))
            If String.Equals(Path.GetFileName(f), sName, StringComparison.OrdinalIgnoreCase) Then Return Assembly.LoadFrom(f)
        Next
        Return Nothing
    End Function
End Module

''' <summary>
''' Answers the modal dialogs that an action opens, in order: each answer gets the next dialog
''' shown and clicks its buttons. The texts of the message boxes are kept in Messages.
''' </summary>
Public Class Dialogs
    Public Shared ReadOnly Messages As New List(Of String)

    Public Shared Sub Answer(ByVal Action As Action, ByVal ParamArray Answers() As Action(Of Form))
        Dim Queue As New Queue(Of Action(Of Form))(Answers)
        Dim Seen As New HashSet(Of Form)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                   If f.Modal AndAlso f.Visible AndAlso Not Seen.Contains(f) Then
                                       Seen.Add(f)
                                       Console.Error.WriteLine("Dialog: " & f.GetType.Name & " " & f.Text)
                                       Dim Text As FieldInfo = f.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                                       If Text IsNot Nothing Then Messages.Add(CStr(Text.GetValue(f)))
                                       If Queue.Count = 0 Then Throw New InvalidOperationException("Unexpected dialog " & f.Text)
                                       ' Posted, so that a dialog the answer opens is seen by the next tick.
                                       f.BeginInvoke(Queue.Dequeue(), f)
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            Action()
        Finally
            t.Stop()
        End Try
        Assert.Empty(Queue)
    End Sub

    ''' <summary>Clicks the named button, or for a message box its only or first button.</summary>
    Public Shared Sub Click(ByVal f As Form, Optional ByVal Name As String = Nothing)
        Dim b As Button = If(Name Is Nothing, f.Controls.OfType(Of Button).First, CType(f.Controls.Find(Name, True)(0), Button))
        b.PerformClick()
    End Sub

    ''' <summary>Answers Yes in a message box.</summary>
    Public Shared Sub Yes(ByVal f As Form)
        f.Controls.OfType(Of Button).Single(Function(b) b.Text.Replace("&", "") = "Yes").PerformClick()
    End Sub

    ''' <summary>Clicks a message box, then answers the dialog of type T that it stood over.</summary>
    Public Shared Function AfterMessage(Of T As Form)(ByVal Answer As Action(Of Form)) As Action(Of Form)
        Return Sub(f)
                   Click(f)
                   Dim d As Form = Application.OpenForms.OfType(Of T).Single
                   d.BeginInvoke(Answer, d)
               End Sub
    End Function

    Public Shared Function Find(Of T As Control)(ByVal f As Control, ByVal Name As String) As T
        Return CType(f.Controls.Find(Name, True)(0), T)
    End Function
End Class

''' <summary>Writes settings through the administrator plug-in's own data classes, as its
''' settings window does, for the database Test.pad.</summary>
Public Module Settings
    Public Function List(ByVal ParamArray Items() As String) As ArrayList
        Return New ArrayList(Items)
    End Function

    ''' <summary>The password in the registry and both files; Users is pairs of user and scheme.</summary>
    Public Sub Write(ByVal Password As String, ByVal Scheme As String, ByVal Full As ArrayList, ByVal Init As ArrayList, ByVal Tabs As ArrayList, ByVal ExpoFull As ArrayList, ByVal ExpoHide As ArrayList, ByVal MenuHide As Boolean, ByVal ParamArray Users() As String)
        Dim d As New Fenmelix.AdvFieldProtection.clsDataFileData(Path.Combine(Run.DataFolder, "Data.dat"), "Test")
        d.AddScheme(Scheme, Full, Init, Tabs, ExpoFull, ExpoHide, MenuHide)
        d.Password = Password
        d.Save()
        Dim u As New Fenmelix.AdvFieldProtection.clsUserFileData(Path.Combine(Run.DataFolder, "Users.dat"), "Test")
        For i As Integer = 0 To Users.Length - 1 Step 2
            u.UsersData(Users(i)) = Users(i + 1)
        Next
        u.Password = Password
        u.Save()
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\ACT").SetValue("Insfp", Fenmelix.AdvFieldProtection.Crypto.EncryptString(Password))
    End Sub
End Module

''' <summary>Reads the example host's current view as a person sees it.</summary>
Public Module View
    Public Function All(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) New Control() {x}.Concat(All(x)))
    End Function

    ''' <summary>The control of the current view bound to the field "TABLE.COLUMN".</summary>
    Public Function Field(ByVal App As ActApplication, ByVal Name As String) As Control
        Return All(App.CurrentView).Single(Function(c) c.GetType.GetProperties.Any(Function(p) p.Name.EndsWith("FieldDescriptor") AndAlso p.GetValue(c, Nothing) IsNot Nothing AndAlso p.GetValue(c, Nothing).Name = Name))
    End Function

    Public Function Named(ByVal App As ActApplication, ByVal Name As String) As Control
        Return All(App.CurrentView).Single(Function(c) c.Name = Name)
    End Function

    Public Function PickLists(ByVal App As ActApplication) As IEnumerable(Of Control)
        Return All(App.CurrentView).Where(Function(c) c.GetType.Name.EndsWith("PickListControl", StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function EditItemsEnabled(ByVal App As ActApplication) As Boolean()
        Return App.MenuToolbarManager.Items.Select(Function(i) i.Enabled).ToArray
    End Function
End Module
