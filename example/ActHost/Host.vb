Imports System.IO
Imports System.Reflection
Imports Act.UI

''' <summary>
''' The example host: ActHost.exe DATABASE-FILE USER-LOGON. It opens the database as that user,
''' loads every plug-in DLL from Plugins beside the program, and shows the window.
''' </summary>
Public Module Host

    Public Sub Main(ByVal args() As String)
        Application.Run(Start(args(0), args(1)).Explorer)
    End Sub

    ''' <summary>Creates each class of the Plugins folder's DLLs that implements IPlugin, calls
    ''' OnLoad, then logs on (AfterLogon, then the contact detail view shown) and shows the window.</summary>
    Public Function Start(ByVal DatabaseFile As String, ByVal UserLogOn As String) As ActApplication
        Dim App As New ActApplication(DatabaseFile)
        For Each sFile As String In Directory.GetFiles(Path.Combine(Application.StartupPath, "Plugins"))
            If Path.GetExtension(sFile).ToLower <> ".dll" Then Continue For
            For Each t As Type In Assembly.LoadFrom(sFile).GetTypes()
                If GetType(IPlugin).IsAssignableFrom(t) AndAlso Not t.IsAbstract Then
                    CType(Activator.CreateInstance(t), IPlugin).OnLoad(App)
                End If
            Next
        Next
        App.Logon(UserLogOn)
        App.Explorer.Show()
        Return App
    End Function

End Module
