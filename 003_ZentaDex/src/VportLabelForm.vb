Public Class vportLabelForm

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile
        setvars(False)

    End Sub
    Sub setvars(ByVal mode As Boolean)
        'Save last window location and size when closing, set when loading
        'Form and control data in IniFile
        'Deal with TopMost feature in parent form 
        'mode=False if called from command routine, true if called from form_Closing event


        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeAndLoadData, True, False, False, "", False, Nothing)

    End Sub

    Private Sub vportLabelForm_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Saves the window position on close.
        setvars(True)
    End Sub

    ''' <summary>
    ''' Every length option reruns the same check, so the box state follows whichever radio button
    ''' changes; sender and e are never read.
    ''' </summary>
    Private Sub rbNoChange_CheckedChanged(sender As Object, e As EventArgs) Handles rbNoChange.CheckedChanged, rbToCrop.CheckedChanged
        rbFixed_CheckedChanged(Nothing, Nothing)
    End Sub
    Private Sub rbFixed_CheckedChanged(sender As Object, e As EventArgs) Handles rbFixed.CheckedChanged
        ' The length box is read only by Fixed and To Text with Fixed Minimum, so it is enabled
        ' for just those two choices.
        If rbFixed.Checked Or rbToTextMin.Checked Then
            tbLblLength.Enabled = True
        Else
            tbLblLength.Enabled = False
        End If
    End Sub
    Private Sub rbLblText_CheckedChanged(sender As Object, e As EventArgs) Handles rbLblText.CheckedChanged
        rbFixed_CheckedChanged(Nothing, Nothing)
    End Sub
    Private Sub rbToTextMin_CheckedChanged(sender As Object, e As EventArgs) Handles rbToTextMin.CheckedChanged
        rbFixed_CheckedChanged(Nothing, Nothing)
    End Sub
End Class
