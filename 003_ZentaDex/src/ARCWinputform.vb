''' <summary>
''' On load and on close the form passes itself to formControls.getsetForm with mode False, then
''' True, using resize-only handling.
''' </summary>
Public Class ARCWinputform

    Private Sub ARCWinputform_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub

    Private Sub ARCWinputform_Load(sender As Object, e As EventArgs) Handles Me.Load
        setvars(False)

    End Sub
    ''' <summary>
    ''' The only difference between the load and close paths is the mode value.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)
        Call formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly)
    End Sub
End Class
