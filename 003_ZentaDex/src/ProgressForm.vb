''' <summary>
''' Progress window where Cancel sets the Abort flag, while Load and FormClosed both go through
''' setvars, passing False on load and True on close to getsetForm.
''' </summary>
Public Class ProgressForm


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click

        ' Only the flag is set here; this handler neither closes the form nor stops any work
        ' itself.
        Abort = True

    End Sub

    Private Sub fixRefForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        setvars(True)
    End Sub

    Private Sub fixRefForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        setvars(False)
    End Sub

    Public Sub setvars(mode As Boolean)
        'uses local vals
        getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub
End Class
