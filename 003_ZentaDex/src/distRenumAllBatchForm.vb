''' <summary>
''' Runs a batch renumber dialog whose form layout and the tbParameter and tbInc texts all pass
''' through setvars. The constructor calls it with False, while Close and Process call it with True,
''' so Process does nothing more here.
''' </summary>
Public Class distRenumAllBatchForm

    Sub setvars(mode As Boolean)
        getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        dgvRemoveNonVisibleRowsfromSelectedRows(dgNos)
        getSetStrVar("batchrenum", tbParameter.Text, "Par", mode, "Mark", False, Nothing)
        getSetStrVar("batchrenum", tbInc.Text, "IncDec", mode, "1", False, Nothing)
    End Sub


    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile
        ' Runs after InitializeComponent, so the text boxes already exist when setvars uses them.
        setvars(False)
    End Sub

    Private Sub cbCancel_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        setvars(True)

    End Sub

    Private Sub cmdProcess_Click(sender As Object, e As EventArgs) Handles cmdProcess.Click

        setvars(True)
    End Sub
End Class
