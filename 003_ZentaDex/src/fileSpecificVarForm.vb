''' <summary>
''' Dialog that saves which of rbAll, rbFiles and rbFileTypes is checked, under the Families
''' settings section, together with the form size. The constructor restores these through
''' setvars(False), and the OK button stores them through setvars(True).
''' </summary>
Public Class fileSpecificVarForm
    Sub setvars(mode As Boolean)
        getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        getSetStrVar("Families", rbAll.Checked, "fsvAll", mode, False, False, Nothing)
        getSetStrVar("Families", rbFiles.Checked, "fsvFile", mode, False, False, Nothing)
        getSetStrVar("Families", rbFileTypes.Checked, "fsvFileType", mode, True, False, Nothing)

    End Sub
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile
        Call setvars(False)
        ' Add any initialization after the InitializeComponent() call.
    End Sub
    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        Call setvars(True)
    End Sub
End Class
