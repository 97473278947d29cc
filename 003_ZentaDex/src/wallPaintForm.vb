''' <summary>
''' Keeps the wall-paint options on this form in stored settings and passes the chosen elbow count
''' to wallPaint. The constructor calls setvars with False, and FormClosing calls it again with
''' True, so the same key list is used to restore the fields and to write them back. Picking a
''' family makes wallPaint.reloadCombos refresh the form's combos, and each radio button change
''' updates wallPaint.elbow.
''' </summary>
Public Class wallPaintForm

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile
        setvars(False)
    End Sub

    ''' <summary>
    ''' Each field uses the "WallPaint" key group with its own name and a default value, so a key
    ''' added here is handled in both directions.
    ''' </summary>
    Public Sub setvars(mode As Boolean)
        'set the form position and size
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)

        'set the field values
        Dim ksWallPaint = "WallPaint"
        Utils.getSetStrVar(ksWallPaint, ComboFam.Text, "Family", mode, "GenCode", False, Nothing)
        Utils.getSetStrVar(ksWallPaint, comboType.Text, "FamilyType", mode, "GenCode", False, Nothing)
        ' Only rbNone defaults to True, so on first use the form starts at elbow 0.
        Utils.getSetStrVar(ksWallPaint, rbNone.Checked, "MNone", mode, True, False, Nothing)
        Utils.getSetStrVar(ksWallPaint, rbOne.Checked, "MOne", mode, False, False, Nothing)
        Utils.getSetStrVar(ksWallPaint, rbTwo.Checked, "MTwo", mode, False, False, Nothing)
        Utils.getSetStrVar(ksWallPaint, cbDelete.Checked, "Delete", mode, False, False, Nothing)
        Utils.getSetStrVar(ksWallPaint, comboMatPar.Text, "Par", mode, "Mark", False, Nothing)
        Utils.getSetStrVar(ksWallPaint, ComboFamPar.Text, "FamPar", mode, "Code", False, Nothing)

        'now save or retrieve the form settings that do NOT relate to a project
        Utils.getsetFormValsinProject(Me, mode, "", False, True, False)
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click

    End Sub

    Private Sub ComboFam_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboFam.SelectedIndexChanged
        Call wallPaint.reloadCombos(Me)
    End Sub

    Private Sub rbNone_CheckedChanged(sender As Object, e As EventArgs) Handles rbNone.CheckedChanged
        setElbow()
    End Sub

    Private Sub rbOne_CheckedChanged(sender As Object, e As EventArgs) Handles rbOne.CheckedChanged
        setElbow()
    End Sub

    Private Sub rbTwo_CheckedChanged(sender As Object, e As EventArgs) Handles rbTwo.CheckedChanged
        setElbow()
    End Sub

    ''' <summary>
    ''' Whichever radio button is checked sets elbow. For example, rbTwo gives 2. Unchecking the old
    ''' button also raises an event, but the checked button still sets the final value.
    ''' </summary>
    Private Function setElbow()
        If rbNone.Checked Then wallPaint.elbow = 0
        If rbOne.Checked Then wallPaint.elbow = 1
        If rbTwo.Checked Then wallPaint.elbow = 2
        Return Nothing
    End Function

    Private Sub wallPaintForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub
End Class
