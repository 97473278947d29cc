Public Class batchTextForm
    ''' <summary>
    ''' The constructor passes False and both Replace and Cancel pass True, so the same getsetForm
    ''' call runs however the dialog closes.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeAndLoadData, True, False, False, "", False, Nothing)
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        HelpProvider1.HelpNamespace = arHelpFile
        ' Add any initialization after the InitializeComponent() call.
        setvars(False)
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        setvars(True)
    End Sub

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        setvars(True)
    End Sub

End Class
