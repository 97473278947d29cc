' A dialog that gathers options for copying a view: name prefix, suffix and find/replace text,
' detail and overwrite flags, scale, title block and viewport label. Each option is passed to
' Utils.getSetStrVar under the "viewPar" group, with mode False from the constructor and mode True
' when the form closes. Editing the name fields refreshes a live preview of the resulting view
' name.
Imports Autodesk.Revit.DB

Public Class viewCopyForm
    Private vName As String = ""
    Private localDoc As Document = Nothing
    Public Sub New(ByVal viewName As String, Optional doc As Document = Nothing)

        vName = viewName

        ' With no document supplied, the form works on MYactiveDoc.doc.
        If doc Is Nothing Then
            localDoc = MYactiveDoc.doc
        Else
            localDoc = doc
        End If
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.HelpProvider1.HelpNamespace = Command.arHelpFile
        ' Runs after InitializeComponent because it reads and writes control values, so the
        ' controls must already exist.
        setvars(False)
    End Sub

#Region "Vars Mgmt"
    Public Sub setvars(ByVal mode As Boolean)

        ' Call the general getter setter for form control placement:
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)

        ' Use the general getter and setters for each variable:
        Utils.getSetStrVar("viewPar", Me.tbPrefix.Text, "Pre", mode, "", False, Nothing)
        Utils.getSetStrVar("viewPar", Me.tbSuffix.Text, "Suf", mode, "_Copy", False, Nothing)
        Utils.getSetStrVar("viewPar", Me.tbRepFrm.Text, "Frm", mode, "", False, Nothing)
        Utils.getSetStrVar("viewPar", Me.tbRepTo.Text, "To", mode, "", False, Nothing)

        Utils.getSetStrVar("viewPar", Me.cbWithDetail.Checked, "WithDetails", mode, False, False, Nothing)

        'Overwrite checkbox
        Utils.getSetStrVar("viewPar", Me.cbOverwrite.Checked, "Overwrite", mode, False, False, Nothing)

        ' The list boxes are filled only on the mode False pass, before the TBlock and ViewPort
        ' calls that are handed these list boxes.
        If mode = False Then
            ' Poulate list boxes
            lbTblock.Items.Clear()
            ' The first entry is the same string passed as the TBlock fallback value, and it ends
            ' in a colon like the Family:Type entries.
            lbTblock.Items.Add("<Use Existing>:")
            For Each Block In Utils.getTblockFamilies(localDoc)
                lbTblock.Items.Add(Block.Family.Name & ":" & Block.Name)
            Next
            ' The test always passes, because the first entry was just added.
            If lbTblock.Items.Count > 0 Then lbTblock.SelectedIndex = 0
            lbViewPort.Items.Clear()
            lbViewPort.Items.Add("<Use Existing>:")
            For Each lbl In Utils.getViewportLabelFamilies(localDoc)
                lbViewPort.Items.Add(lbl.Name)
            Next
            'Scale
        End If
        Utils.getSetStrVar("viewPar", Me.tbScale.Text, "Scale", mode, "1", False, Nothing)
        'TblockName
        Utils.getSetStrVar("viewPar", Me.lbTblock.Text, "TBlock", mode, "<Use Existing>:", False, lbTblock)
        'ViewPortLabel
        Utils.getSetStrVar("viewPar", Me.lbViewPort.Text, "ViewPort", mode, "<Use Existing>:", False, lbViewPort)
    End Sub

    Private Sub paramManagerForm_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub
#End Region

    Private Sub tbPrefix_TextChanged(sender As Object, e As EventArgs) Handles tbPrefix.TextChanged, tbSuffix.TextChanged, tbRepFrm.TextChanged, tbRepTo.TextChanged
        ' For example, vName "Level 1", prefix "A-", suffix "_Copy", Frm "Level" and To "L" give
        ' "A-L 1_Copy". The replacement covers the whole composed name, prefix and suffix
        ' included.
        Dim viewName = tbPrefix.Text & vName & tbSuffix.Text
        ' The replacement runs only when both boxes hold non-whitespace text, so it cannot swap
        ' text for an empty string.
        If String.IsNullOrWhiteSpace(tbRepFrm.Text) = False AndAlso String.IsNullOrWhiteSpace(tbRepTo.Text) = False Then
            viewName = viewName.Replace(tbRepFrm.Text, tbRepTo.Text)
        End If
        tbPreview.Text = viewName
    End Sub
End Class
