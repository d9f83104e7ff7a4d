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
                Dim Errors As String = p.StandardError.ReadToEnd
                Assert.True(p.WaitForExit(120000), "The run did not end.")
                Assert.True(p.ExitCode = 0, Errors)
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
                                       Dim Text As FieldInfo = f.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                                       If Text IsNot Nothing Then Messages.Add(CStr(Text.GetValue(f)))
                                       If Queue.Count = 0 Then Throw New InvalidOperationException("Unexpected dialog " & f.Text)
                                       Queue.Dequeue().Invoke(f)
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

    Public Shared Function Find(Of T As Control)(ByVal f As Control, ByVal Name As String) As T
        Return CType(f.Controls.Find(Name, True)(0), T)
    End Function
End Class
