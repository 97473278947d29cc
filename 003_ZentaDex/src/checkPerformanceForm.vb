''' <summary>
''' A form that calls setvars with False when it is built and with True when it closes, and whose
''' All and None buttons set the seventeen boxes cb0 to cb16 together through changeCheck.
''' </summary>
Public Class checkPerformanceForm

    Public Sub setvars(ByVal mode As Boolean)
        ' The mode flag fills two argument positions of getsetForm, so both always carry the same
        ' value.
        Call getsetForm(Me, mode, formControls.setFormLocationType.resizeAndLoadData, mode, False, False, "", False, Nothing)
    End Sub

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile
        ' This runs after InitializeComponent, so the form's controls exist before getsetForm
        ' receives the form.
        setvars(False)
        Me.Refresh()
    End Sub
    Private Sub healthCheckForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Passes True, the counterpart of the False used in the constructor.
        setvars(True)
    End Sub

    Private Sub cmdChkAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChkAll.Click
        changeCheck(True)
    End Sub

    Private Sub cmdChkNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChkNone.Click
        changeCheck(False)
    End Sub
    ''' <summary>
    ''' Any new box must be added here to follow the All and None buttons.
    ''' </summary>
    Private Function changeCheck(ByVal chkSet As Boolean)
        cb0.Checked = chkSet
        cb1.Checked = chkSet
        cb2.Checked = chkSet
        cb3.Checked = chkSet
        cb4.Checked = chkSet
        cb5.Checked = chkSet
        cb6.Checked = chkSet
        cb7.Checked = chkSet
        cb8.Checked = chkSet
        cb9.Checked = chkSet
        cb10.Checked = chkSet
        cb11.Checked = chkSet
        cb12.Checked = chkSet
        cb13.Checked = chkSet
        cb14.Checked = chkSet
        cb15.Checked = chkSet
        cb16.Checked = chkSet
    End Function
End Class
