' The form hands its layout and each checkbox's state, keyed under "DupDet", to the formControls
' and Utils helpers: once with mode False when the form is built and again with mode True as it
' closes.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes

Public Class dupviewspecForm
    ''' <summary>
    ''' The mode flag goes unchanged to getsetForm and to every getSetIntVar call, so one flag picks
    ''' the direction for the whole form.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)
        'Set text controls on form
        '
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormAndControls, False, True, False, "", False, Nothing)
        '

        Utils.getSetIntVar("DupDet", cbAnn.Checked, "Ann", mode, True)
        Utils.getSetIntVar("DupDet", cbDet.Checked, "Det", mode, True)
        Utils.getSetIntVar("DupDet", cbDims.Checked, "Dims", mode, True)
        Utils.getSetIntVar("DupDet", cbFills.Checked, "Fills", mode, True)
        Utils.getSetIntVar("DupDet", cbOver.Checked, "Over", mode, True)
        Utils.getSetIntVar("DupDet", cbTags.Checked, "Tags", mode, True)
        Utils.getSetIntVar("DupDet", cbGroups.Checked, "Grps", mode, True)
        Utils.getSetIntVar("DupDet", cbDel.Checked, "Delete", mode, True)
        Utils.getSetIntVar("DupDet", cbOpen.Checked, "Open", mode, True)
        Utils.getSetIntVar("DupDet", cbPlan.Checked, "Plan", mode, True)
        ' Unlike the other ten checkboxes, the one keyed "DetReport" is passed False as the last
        ' argument.
        Utils.getSetIntVar("DupDet", cbCheckDiff.Checked, "DetReport", mode, False)
        '
    End Sub
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        '
        Me.HelpProvider1.HelpNamespace = Command.arHelpFile
        '
        Dim grow As New growForm(Me, Me.dgv, False, Nothing, True)
        '
        setvars(False)
        '
    End Sub
    Private Sub dupviewspecForm_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub
End Class
