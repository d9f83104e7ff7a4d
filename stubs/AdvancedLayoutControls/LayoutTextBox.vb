' Stand-in of another product's add-in (Fenmelix.AdvancedLayoutControls.dll): one plain control
' that the database file can place on a detail view. The plug-ins find it by its module name.
Public Class LayoutTextBox
    Inherits TextBox
End Class
