''' <summary>
''' Dialog for choosing a license level: setvars passes its controls to shared get/set helpers, with
''' False when built and True on OK, and a timer started on load cancels the dialog when it ticks.
''' </summary>
Public Class licensingLevelForm

  Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click

    setvars(True)

  End Sub
  Public Sub setvars(mode As Boolean)

    Dim licenselevel As Integer

    getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)

    getSetStrVar("Licensing", cbDefault.Checked, "Default", mode, False, False, Nothing)

    ' Stays -1 when mode is False or when none of the listed radio buttons is checked.
    licenselevel = -1

    If mode Then
      If rbUser.Checked Then licenselevel = 1
      If rbWork.Checked Then licenselevel = 2
      If rbLeader.Checked Then licenselevel = 3
      If rbHotf.Checked Then licenselevel = 4
      If rbTimeTrack.Checked Then licenselevel = -20
      If rbMelrolin.Checked Then licenselevel = 6
    End If

    getSetStrVar("Licensing", licenselevel, "LicenseLevel", mode, "0", False, Nothing)

  End Sub

  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()

    Me.HelpProvider1.HelpNamespace = arHelpFile

    ' Add any initialization after the InitializeComponent() call.

    setvars(False)

    DateTimePicker.MinDate = Now
    ' Borrow dates are limited to the span from now to three months ahead.
    DateTimePicker.MaxDate = Now.AddMonths(3)

    ' Runs the handler once so the picker and label visibility match the checkbox after setvars.
    cbBorrow_CheckedChanged(Nothing, Nothing)

  End Sub

  Private Sub cbBorrow_CheckedChanged(sender As Object, e As EventArgs) Handles cbBorrow.CheckedChanged
    Dim checked = cbBorrow.Checked

    DateTimePicker.Visible = checked
    lblBorrow.Visible = checked
  End Sub


  Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
    ' Setting DialogResult closes a modal dialog as cancelled.
    DialogResult = DialogResult.Cancel
  End Sub

  Private Sub licensingLevelForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Timer1.Enabled = True
  End Sub
End Class
