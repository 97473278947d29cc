''' <summary>
''' Stores a code for whichever of three buttons is pressed in the shared result field, so the
''' choice outlives the form. On load and on close the form passes itself to formControls.getsetForm
''' with resizeFormOnly, using False on load and True on close.
''' </summary>
Public Class editOverwriteCancelForm
    ''' <summary>
    ''' Codes are 1 overwrite, 2 append, 4 cancel. Shared, so the last press persists across
    ''' instances until reassigned.
    ''' </summary>
    Public Shared result As Integer = -1

    Private Sub cmdOverwrite_Click(sender As Object, e As EventArgs) Handles cmdOverWrite.Click
        result = 1
    End Sub

    Private Sub cmdEdit_Click(sender As Object, e As EventArgs) Handles cmdEdit.Click
        result = 2
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        result = 4
    End Sub

    Private Sub fixRefForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' True marks the closing call to getsetForm.
        setvars(True)
    End Sub

    Private Sub fixRefForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' False marks the opening call, the counterpart to the True sent on close.
        setvars(False)
    End Sub

    Sub setvars(ByVal mode As Boolean)
        Call formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub

End Class
