''' <summary>
''' A list-picking dialog where a double-click on lbMulti accepts with OK and a menu selects all or
''' no items. Load and FormClosed both route through setvars to getsetForm, with False on load and
''' True on close.
''' </summary>
Public Class multipickForm

    Private Sub lbMulti_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lbMulti.MouseDoubleClick
        ' When the form is shown modally, setting DialogResult closes it, so a double-click
        ' accepts the current selection.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub fixRefForm_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Call setvars(True)
    End Sub

    Private Sub fixRefForm_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Call setvars(False)
    End Sub

    Sub setvars(mode As Boolean)
        ' setFormLocationType.resizeFormOnly is the location mode passed in both directions.
        getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub


    Private Sub SelectAllToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SelectAllToolStripMenuItem.Click
        ' Each index is selected in turn; an empty list runs no iterations.
        For x As Integer = 0 To Me.lbMulti.Items.Count - 1
            Me.lbMulti.SetSelected(x, True)
        Next
    End Sub

    Private Sub SelectNone_Click(sender As System.Object, e As System.EventArgs) Handles SelectNone.Click
        For x As Integer = 0 To Me.lbMulti.Items.Count - 1
            Me.lbMulti.SetSelected(x, False)
        Next
    End Sub
End Class
