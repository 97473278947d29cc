''' <summary>
''' Form that sends both load and close through setvars, with mode False on load and True on close,
''' into formControls.getsetForm with fixed arguments.
''' </summary>
Public Class existingTagsForm
    Private Sub fixRefForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub

    Private Sub fixRefForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        setvars()
    End Sub
    Public Overloads Sub setvars(Optional ByVal mode As Boolean = False)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub
End Class
