''' <summary>
''' The dialog that Utils.advancedErrorlogbox shows: a table (dataGridView) with OK and Cancel.
''' OK sets returnValue to the selected rows, their cells joined by fieldsplitchar and the rows by
''' rowsplitchar; Cancel leaves it Nothing. 003's dataViewGridForm rests on that part's own grid,
''' filter and Excel classes, so this project holds its own.
''' </summary>
Public Class dataviewGridForm
    Inherits Form

    Public Shared returnValue As String
    Public Shared fieldsplitchar As String = ","
    Public Shared rowsplitchar As String = vbNewLine

    Friend WithEvents dataGridView As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .ReadOnly = True, .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
    Friend WithEvents cmdOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
    Friend cmdCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
    Friend HelpProvider1 As New HelpProvider()

    Public Sub New()
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
        buttons.Controls.AddRange({cmdCancel, cmdOK})
        Controls.AddRange({dataGridView, buttons})
        Size = New Size(500, 400)
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        returnValue = Nothing
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Dim rows As New List(Of String)
        For Each row As DataGridViewRow In dataGridView.Rows
            If row.Selected Then rows.Add(String.Join(fieldsplitchar, row.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value))))
        Next
        returnValue = String.Join(rowsplitchar, rows)
    End Sub
End Class
