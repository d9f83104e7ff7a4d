''' <summary>
''' Shows an error text, read-only and scrollable, with the add-in's name and version where given.
''' </summary>
Public Class FormError

    Public Sub New(ByVal ErrorText As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        txtError.Text = ErrorText
    End Sub

    Public Sub New(ByVal AppName As String, ByVal Version As String, ByVal ErrorText As String)
        Me.New(ErrorText)
        Me.Text = AppName
        lblApp.Text = AppName & " " & Version
    End Sub

End Class
