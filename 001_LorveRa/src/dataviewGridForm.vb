''' <summary>
''' The grid dialog of formUtils.advancedErrorlogbox: shows rows in DataGridView; OK puts the
''' selected rows in returnValue, cells joined by fieldsplitchar and rows by rowsplitchar. 003's
''' dataViewGridForm needs the host's API, so this holds only what formUtils calls.
''' </summary>
Public Class dataviewGridForm
    Inherits Form
    Public Shared returnValue As String = ""
    Public Shared fieldsplitchar As String = ","
    Public Shared rowsplitchar As String = vbNewLine
    Friend DataGridView As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False}
    Friend WithEvents cmdOK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
    Friend HelpProvider1 As New HelpProvider
    Private WithEvents Timer1 As New Timer

    Public Sub New(Optional ByVal timerSecs As Integer = 0, Optional ByVal addFilters As Boolean = True, Optional ByVal sortSelection As Boolean = True)
        Controls.Add(DataGridView)
        Controls.Add(cmdOK)
        returnValue = ""
        If timerSecs > 0 Then
            Timer1.Interval = timerSecs * 1000
            Timer1.Enabled = True
        End If
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        returnValue = String.Join(rowsplitchar, DataGridView.SelectedRows.Cast(Of DataGridViewRow).Select(
            Function(r) String.Join(fieldsplitchar, r.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)))))
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        DialogResult = DialogResult.Cancel
    End Sub
End Class
