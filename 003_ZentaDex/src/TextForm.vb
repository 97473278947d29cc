''' <summary>
''' A settings dialog for text case and renaming options. setvars moves every control's value to or
''' from the stored settings, along with the form's size. The constructor loads the stored values,
''' OK saves the current ones, and Cancel reloads them. The click handlers keep related checkboxes
''' consistent while the user edits.
''' </summary>
Public Class TextForm

    ''' <summary>
    ''' Each setting is stored under the "TextCase" group. The constructor and Cancel call this with
    ''' False to load the stored values, and only OK calls it with True to store them.
    ''' </summary>
    Sub setvars(ByVal mode As Boolean)
        getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        getSetIntVar("TextCase", rbCaseLower.Checked, "LowerCase", mode, False)
        getSetIntVar("TextCase", rbCaseProper.Checked, "ProperCase", mode, False)
        getSetIntVar("TextCase", rbCaseUpper.Checked, "UpperCase", mode, False)
        getSetIntVar("TextCase", rbCaseNone.Checked, "NoCase", mode, True)
        getSetIntVar("TextCase", cbNotes.Checked, "Notes", mode, True)
        getSetIntVar("TextCase", cbSelectViews.Checked, "SelViews", mode, False)
        getSetIntVar("TextCase", cbMaterials.Checked, "Materials", mode, True)
        getSetIntVar("TextCase", cbFamilyNames.Checked, "FamNames", mode, True)
        getSetIntVar("TextCase", cbRooms.Checked, "Rooms", mode, True)
        getSetIntVar("TextCase", cbViews.Checked, "Views", mode, True)
        getSetIntVar("TextCase", cbPrefix.Checked, "Prefix", mode, True)
        getSetStrVar("TextCase", tbPrefix.Text, "PrefixVal", mode, "ARM_", False, Nothing)
        getSetStrVar("TextCase", tbSepCnt.Text, "SepCnt", mode, "1", False, Nothing)
        getSetStrVar("TextCase", tbSepChars.Text, "SepChar", mode, "_-", False, Nothing)
        getSetIntVar("TextCase", cbAddMatCode.Checked, "AddMatcode", mode, False)
        getSetIntVar("TextCase", cbStartUpper.Checked, "StartToUpper", mode, False)
        getSetIntVar("TextCase", cbReplace.Checked, "ReplaceText", mode, False)
        getSetIntVar("TextCase", cbMM.Checked, "Keepmm", mode, False)
        getSetStrVar("TextCase", tbFrom.Text, "repFrom", mode, "", False, Nothing)
        getSetStrVar("TextCase", tbTo.Text, "repTo", mode, "", False, Nothing)
        getSetIntVar("TextCase", cbMatName.Checked, "MatName", mode, False)
        getSetIntVar("TextCase", cbScale.Checked, "IncScale", mode, False)
        getSetIntVar("TextCase", cbViewType.Checked, "IncType", mode, False)
        getSetIntVar("TextCase", cbPars.Checked, "DoPars", mode, False)
    End Sub
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile
        ' The form opens showing the last values saved through OK.
        setvars(False)
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        ' Reloading puts the controls back to their stored values, so edits made since the last OK
        ' are dropped.
        setvars(False)
    End Sub

    Private Sub OK_Click(sender As Object, e As EventArgs) Handles OK.Click
        ' Only this path writes the current control values back to storage.
        setvars(True)
    End Sub

    ''' <summary>
    ''' These handlers are wired to Click, not CheckedChanged, so they run only on user clicks.
    ''' Setting Checked in code, as below, does not start another handler.
    ''' </summary>
    Private Sub cbAddMatCode_CheckedChanged(sender As Object, e As EventArgs) Handles cbAddMatCode.Click
        ' For example, checking material code clears prefix and material name and turns on
        ' materials. Unchecking it changes nothing else.
        If Me.cbAddMatCode.Checked Then
            Me.cbPrefix.Checked = False
            Me.cbMaterials.Checked = True
            Me.cbMatName.Checked = False
        End If
    End Sub

    Private Sub cbPrefix_CheckedChanged(sender As Object, e As EventArgs) Handles cbPrefix.Click
        ' Prefix and material code exclude each other. Unchecking prefix leaves material code as
        ' it is.
        If Me.cbPrefix.Checked Then
            Me.cbAddMatCode.Checked = False
        End If
    End Sub

    Private Sub cbMatName_CheckedChanged(sender As Object, e As EventArgs) Handles cbMatName.Click
        ' Material name needs materials on and cannot be combined with material code.
        If Me.cbMatName.Checked Then
            Me.cbMaterials.Checked = True
            Me.cbAddMatCode.Checked = False
        End If
    End Sub

    Private Sub cbScale_CheckedChanged(sender As Object, e As EventArgs) Handles cbScale.Click
        ' Scale depends on views, so checking it turns views on. Unchecking it leaves views
        ' unchanged.
        If Me.cbScale.Checked Then
            Me.cbViews.Checked = True
        End If
    End Sub

    Private Sub cbViewType_CheckedChanged(sender As Object, e As EventArgs) Handles cbViewType.Click
        ' View type works the same way: it turns views on but never turns them off.
        If Me.cbViewType.Checked Then
            Me.cbViews.Checked = True
        End If
    End Sub
End Class
