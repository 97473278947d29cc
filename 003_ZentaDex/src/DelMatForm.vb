Imports System.Windows.Forms
Public Class DelMatForm

    Private Sub cbAll_Click(sender As Object, e As EventArgs) Handles cbAll.Click
        ' Selecting every item works because clbMat allows multiple selection; with single
        ' selection each call would clear the previous one.
        For i As Integer = 0 To clbMat.Items.Count - 1
            clbMat.SetSelected(i, True)
        Next
    End Sub

    ''' <summary>
    ''' Clears the selection one item at a time, and an empty list skips the loop.
    ''' </summary>
    Private Sub cbNone_Click(sender As Object, e As EventArgs) Handles cbNone.Click
        For i As Integer = 0 To clbMat.Items.Count - 1
            clbMat.SetSelected(i, False)
        Next
    End Sub

    ''' <summary>
    ''' Runs setvars(True) when the form closes, the counterpart of the setvars(False) call made on
    ''' Load.
    ''' </summary>
    Private Sub fixRefForm_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub

    Private Sub fixRefForm_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        setvars(False)
    End Sub
    ''' <summary>
    ''' The mode flag is the only argument that differs between Load and FormClosed; every call
    ''' passes this form with the resizeFormOnly location type and the same remaining arguments to
    ''' formControls.getsetForm.
    ''' </summary>
    Public Sub setvars(mode As Boolean)
        Dim form As Form = Me
        formControls.getsetForm(form, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub
End Class
