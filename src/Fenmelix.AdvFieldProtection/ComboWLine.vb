' Draws each list item itself, filling its background with the highlight or window brush depending
' on whether the item is selected, then writing its text in the control's font. The last item is
' drawn the same way, but also gets a thin line across its top to set it apart from the items
' above it. OnMeasureItem gives each item a height equal to its measured text height, and
' OnDrawItem paints into the bounds that sizing produces.
Imports System.Windows.Forms

Public Class ComboWLine

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        ' If any drawing step fails, execution moves on to the next statement, so
        ' MyBase.OnDrawItem at the end still runs.
        On Error Resume Next

        Dim FirstAttrib As String
        Dim SecondAttrib As String

        ' Covers every item except the last; with 4 items this branch draws indices 0 to 2, and
        ' index 3 falls to the branch below.
        If e.Index > -1 And e.Index < (Items.Count - 1) Then
            FirstAttrib = Items.Item(e.Index).ToString
            ' Checks selection by searching the state's text, e.g. a state of "Selected, Focus"
            ' lowercases to a string containing "selected".
            If InStr(1, e.State.ToString.ToLower(), "selected") > 0 Then
                e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
            Else
                e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds)
            End If
            e.Graphics.DrawString( _
                FirstAttrib, _
                Me.Font, _
                System.Drawing.SystemBrushes.WindowText, _
                e.Bounds.Left, e.Bounds.Top)
        End If
        If e.Index = Items.Count - 1 Then
            SecondAttrib = Items.Item(e.Index).ToString
            If InStr(1, e.State.ToString.ToLower(), "selected") > 0 Then
                e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
            Else
                e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds)
            End If

            ' The separator is drawn only in the dropdown list, not when the item appears in the
            ' edit area of the closed box. It runs from x 0 to the control's full width.
            If InStr(1, e.State.ToString.ToLower(), "comboboxedit") = 0 Then
                e.Graphics.DrawLine(System.Drawing.SystemPens.Control, 0, e.Bounds.Top, Me.Width, e.Bounds.Top)
            End If
            e.Graphics.DrawString( _
                SecondAttrib, _
                Me.Font, _
                System.Drawing.SystemBrushes.WindowText, _
                e.Bounds.Left, e.Bounds.Top)
        End If
        MyBase.OnDrawItem(e)
    End Sub

    Protected Overrides Sub OnMeasureItem(ByVal e As System.Windows.Forms.MeasureItemEventArgs)
        On Error Resume Next

        Dim ItemString As String
        Dim Dimension As System.Drawing.SizeF

        If e.Index > -1 And e.Index < Items.Count Then
            ItemString = Items.Item(e.Index).ToString
            Dimension = e.Graphics.MeasureString(ItemString, Me.Font)
            ' CInt rounds the measured height to whole pixels, e.g. 13.8 becomes 14.
            e.ItemHeight = CInt(Dimension.Height)
        End If

        MyBase.OnMeasureItem(e)
    End Sub

End Class
