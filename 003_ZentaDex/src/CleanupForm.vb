' A Revit add-in form whose four delete checkboxes and two text boxes are tied to values in the
' "Cleanup" settings group.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Friend Class CleanupForm
    ''' <summary>
    ''' The mode flag picks the direction for every setting. The constructor calls this with False
    ''' and the FormClosed handler calls it with True, so both directions use the same list of keys.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly)
        getSetIntVar("Cleanup", cbNonSheetViews.Checked, "DeleteNonSheetViews", mode, False)
        getSetIntVar("Cleanup", cbViewsAll.Checked, "DeleteAllViews", mode, False)
        getSetIntVar("Cleanup", cbSheets.Checked, "DeleteSheets", mode, False)
        getSetIntVar("Cleanup", cbSched.Checked, "DeleteSchedules", mode, False)

        getSetStrVar("Cleanup", tbViews.Text, "Exclude", mode, "")
        getSetStrVar("Cleanup", tbIncViews.Text, "Include", mode, "")
    End Sub
    Public Sub New()
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile
        ' Runs after InitializeComponent so the controls exist before the stored values are
        ' applied to them.
        setvars(False)
    End Sub
    Private Sub CleanupForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub
End Class
