' Dialog whose settings persist between uses: the constructor builds the controls and calls
' setvars(False) to restore saved values, and closing the form calls setvars(True) to store them.
' Both directions share one routine, so each control is read and written under the same key within
' the placeElev area.
Imports Autodesk.Revit.DB

Public Class placeElevsForm
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        Dim formSizer As New growForm(Me, dgrid, False, Nothing, True)
        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile
        setvars(False)
    End Sub

    Sub setvars(ByVal mode As Boolean)
        'Setting mode to True stores the control values
        'Setting mode to False restores them into the controls
        Dim area As String = "placeElev"

        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormAndControls, True, False, False, "", False, Nothing)

        'Title Block
        If lbTblock.Items.Count = 0 Then
            For Each ts As FamilySymbol In Utils.getTblockFamilies(Nothing)
                lbTblock.Items.Add(ts.Family.Name & ":" & ts.Name)
            Next
            If lbTblock.Items.Count > 0 Then lbTblock.SelectedIndex = 0
        End If

        'Viewport Type
        If lbViewport.Items.Count = 0 Then
            For Each vp As ElementType In Utils.getViewportLabelFamilies(Nothing)
                lbViewport.Items.Add(vp.Name)
            Next
            If lbViewport.Items.Count > 0 Then lbViewport.SelectedIndex = 0
        End If

        Utils.getSetStrVar(area, lbTblock.Text, "TBlock", mode, "", False, lbTblock)
        Utils.getSetStrVar(area, lbViewport.Text, "ViewPortType", mode, "", False, lbViewport)
        Utils.getSetStrVar(area, rbAutoInc.Checked, "AutoInc", mode, True, False, Nothing)
        Utils.getSetStrVar(area, rbFirstName.Checked, "FirstName", mode, False, False, Nothing)
        Utils.getSetStrVar(area, tbShtNamePrefix.Text, "Prefix", mode, "", False, Nothing)
        Utils.getSetStrVar(area, tbSheetNameSuffix.Text, "Suffix", mode, "", False, Nothing)
        Utils.getSetStrVar(area, tbStartNo.Text, "StartNo", mode, "001", False, Nothing)
        Utils.getSetStrVar(area, tbSpacing.Text, "Spacing", mode, "0.083", True, Nothing)
    End Sub

    Private Sub placeElevsForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' This runs before setvars(True), so hidden rows are no longer in the grid's selection
        ' when the form's state is stored.
        formControls.dgvRemoveNonVisibleRowsfromSelectedRows(dgrid)
        setvars(True)
    End Sub
End Class
