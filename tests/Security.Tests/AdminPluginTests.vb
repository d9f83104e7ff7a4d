Imports Act.UI
Imports Act.UI.Core

Public Class AdminPluginTests
    Private Const cToolsUrn As String = "act-ui://com.act/application/menu/tools/Advanced Field Protection"

    Private Shared Function ToolsEntry(ByVal App As ActApplication) As CommandBarControl
        Return App.Explorer.CommandBarCollection("Connected Menus").ControlCollection(cToolsUrn)
    End Function

    <Fact>
    Public Sub MenuEntryAfterLogonNotDoubledAndRemovedAtLogoff()
        Run.Fresh(Sub()
                      Dim App As ActApplication = ActHost.Host.Start(Run.Database, "admin")
                      Dim Tools As CommandBarControl = App.Explorer.CommandBarCollection("Connected Menus").ControlCollection("act-ui://com.act/application/menu/tools")
                      App.UICompanyManager.ShowDetailView()
                      App.UIContactManager.ShowDetailView()
                      Assert.Equal(1, Tools.DropDownItems.Cast(Of ToolStripItem).Count(Function(i) i.Text = "Advanced Field Protection"))
                      App.Logoff()
                      Assert.Null(ToolsEntry(App))
                  End Sub)
    End Sub
End Class
