Public Class overwriteMergeForm

    Public Enum overwritemerge
        OverWrite = 1
        Append = 2
        Cancel = 4

    End Enum

    ''' <summary>
    ''' Shared, so the last choice outlives the dialog. It starts at -1 and nothing here resets it,
    ''' so closing without a button can leave an earlier choice.
    ''' </summary>
    Public Shared result As Integer = -1
    Private Sub cmdOverwrite_Click(sender As Object, e As EventArgs) Handles cmdOverWrite.Click

        result = overwritemerge.OverWrite

    End Sub

    Private Sub cmdAppend_Click(sender As Object, e As EventArgs) Handles cmdAppend.Click

        result = overwritemerge.Append

    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        result = overwritemerge.Cancel
    End Sub

#Region "from -ve2"
    ' + it is the forms responsibility for its set up and cleanup, thus the form close and initialize events sort out this form on open and close

    Private Sub fixRefForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub

    Private Sub fixRefForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        setvars(False)

    End Sub

    ''' <summary>
    ''' Passed True on close and False on load; the location type limits this to resizing the form.
    ''' </summary>
    Public Sub setvars(mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub


#End Region

End Class
