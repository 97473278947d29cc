'Reference For Autodesk DBLink API File: http://knowledge.autodesk.com/support/revit-products/technical/caas/sfdcarticles/sfdcarticles/Revit-2014-New-API-Functions-Describe-Revit-DBLink-Exports-Parameters-Set-bug.html

Imports System.IO
Imports System.Security.Cryptography
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

''' <summary>
''' Shows a form for editing two text parameters stored on the project information element. Each
''' stored value has the form "export{item{text" or "import{item{text". The constructor first makes
''' sure the parameters exist, calling setupParams when the export one is missing, then splits each
''' stored value on "{" to fill a combo box and a text box. Edits to those controls rebuild a
''' preview string. OK, Export and Import all write both previews back in one transaction. Load and
''' close pass opposite flags to the same formControls call.
''' </summary>
Public Class dbAutoForm
    ''' <summary>
    ''' These names are used both to look up and write the values and to create the shared
    ''' parameters, so renaming one orphans values already stored under the old name.
    ''' </summary>
    Public Shared dbexport As String = "ZentaDex-DBLinkExport"
    Public Shared dbimport As String = "ZentaDex-DBLinkImport"

    ''' <summary>
    ''' Field initializers run before the body of New, so projElem is captured from the active
    ''' document when the form is built and is the element read and written afterwards.
    ''' </summary>
    Dim mdoc As UIDocument = MYactiveUIDoc.uidoc
    Dim projElem As Element = Utils.GetProjectInfoElem(mdoc.Document, MYactiveApp.app) ' fix elem access in 2017

    Private Sub fixRefForm_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        Dim mode As Boolean = True

        setvars(mode)

    End Sub

    Private Sub fixRefForm_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        Dim mode As Boolean = False
        setvars(mode)

    End Sub
    Sub setvars(mode As Boolean)

        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)


    End Sub

    ''' <summary>
    ''' The combo and the text box both feed one preview, e.g. item "A" and text "B" give
    ''' "export{A{B". With no item selected, Convert.ToString(Nothing) gives "", so the preview is
    ''' "export{{B". Text containing "{" adds parts and is not loaded back by New.
    ''' </summary>
    Private Sub tbExportDB_TextChanged(sender As System.Object, e As System.EventArgs) Handles comboExport.TextChanged, tbExportDB.TextChanged

        tbExportPreview.Text = "export{" & Convert.ToString(comboExport.SelectedItem) & "{" & tbExportDB.Text

    End Sub

    Private Sub tbImportDB_TextChanged(sender As System.Object, e As System.EventArgs) Handles comboImport.TextChanged, tbImportDB.TextChanged

        tbImportPreview.Text = "import{" & Convert.ToString(comboImport.SelectedItem) & "{" & tbImportDB.Text

    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()


        HelpProvider1.HelpNamespace = Command.arHelpFile

        ' Add any initialization after the InitializeComponent() call.

        If Utils.chkParExists(projElem, dbexport) OrElse setupParams() Then

            Dim result As String = Utils.GetSetParVal(projElem, dbexport, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

            If Not String.IsNullOrWhiteSpace(result) Then

                ' "export{A{B" splits into "export", "A" and "B" (upper bound 2), so "B" goes to
                ' the text box and "A" to the combo. Setting these controls raises the TextChanged
                ' handlers, which rebuild the preview.
                Dim results As String() = result.Split(New Char() {"{"c})

                If results.GetUpperBound(0) = 2 Then

                    tbExportDB.Text = results(2)
                    comboExport.SelectedItem = results(1)

                Else
                    ' A malformed export value is left unread; the import value is still read.
                End If
            End If


            ' The import value is parsed the same way even when the export value had the wrong
            ' number of parts.
            result = Utils.GetSetParVal(projElem, dbimport, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

            If Not String.IsNullOrWhiteSpace(result) Then

                Dim results As String() = result.Split(New Char() {"{"c})

                If results.GetUpperBound(0) = 2 Then

                    tbImportDB.Text = results(2)
                    comboImport.SelectedItem = results(1)

                End If
            End If
        Else
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' The preview strings, not the raw controls, are what get stored, and both writes share the
    ''' "SavePars" transaction.
    ''' </summary>
    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click

        Utils.transStart("SavePars", False)

        Utils.GetSetParVal(projElem, dbexport, tbExportPreview.Text, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False) ' Assumes SharedParameter
        Utils.GetSetParVal(projElem, dbimport, tbImportPreview.Text, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

        Utils.transStop(False, False, False)
    End Sub

    ''' <summary>
    ''' Returns False, after a message naming the owner, when a needed workset is not editable;
    ''' otherwise returns True. Those early returns skip the final shared parameter file call.
    ''' </summary>
    Private Function setupParams() As Boolean
        'check to if needs setting

        Utils.setActiveDoc()

        Utils.setSharedParameterFileToZentaDex(False, True, False) ' opens appdata version of data file

        Utils.setSharedParameterFileToZentaDex(False, False, False) ' sets the revit file back to orginal

        ' Parameters are created only when this check returns False.
        If Not Utils.chkDeleteProjParameter(dbexport, False, Nothing) Then

            ' All three editability checks run before any transaction opens, so a failure leaves
            ' nothing to roll back.
            If Not Utils.getWSIsEditable("Shared Parameters", False, Nothing) Then
                MsgBox("Shared Parameters are not editable. Currently owned by " & Utils.getWSIsEditable("Shared Parameters", True, Nothing))
                Return False
            End If

            If Not Utils.getWSIsEditable("Project Parameters", False, Nothing) Then
                MsgBox("Project Parameters are not editable. Currently owned by " & Utils.getWSIsEditable("Project Parameters", True, Nothing))
                Return False
            End If

            Dim accessElem As Element = Utils.GetProjectInfoElem(MYactiveDoc.doc, MYactiveApp.app)

            If Not Utils.getWSIsEditable(accessElem.WorksetId, Nothing) Then
                MsgBox("Project Info is not editable and required parameters cannot be assigned. Currently owned by " & Utils.getWSOwnerbyId(accessElem.WorksetId, Nothing))
                Return False
            End If

            Utils.transStart("Updated Paramters", False)

            Utils.ParameterChkAddSharedParamToFileForge(dbexport, "ZentaDex", False, True, Nothing, False, False, False, "")
            Utils.ParameterChkAddSharedParamToFileForge(dbimport, "ZentaDex", False, True, Nothing, False, False, False, "")

            Dim myCategories As Categories = mdoc.Document.Settings.Categories

            Dim currentCatSet As CategorySet = mdoc.Document.Application.Create.NewCategorySet

            ' Both definitions are bound only to the Project Information category, which is what
            ' lets projElem hold them.
            currentCatSet.Insert(myCategories(BuiltInCategory.OST_ProjectInformation))

            Utils.ParameterAssociateToCategories(Utils.ParameterGetSharedDefinition(dbexport, ""), currentCatSet, True, Nothing, BuiltInParameterGroup.INVALID)
            Utils.ParameterAssociateToCategories(Utils.ParameterGetSharedDefinition(dbimport, ""), currentCatSet, True, Nothing, BuiltInParameterGroup.INVALID)

            Utils.transStop(True, False, False)

        End If

        Utils.setSharedParameterFileToZentaDex(True, False, False)

        Return True


    End Function

    Private Sub cmdExport_Click(sender As Object, e As System.EventArgs) Handles cmdExport.Click

        ' cmdOK_Click ignores its arguments, so passing Nothing is enough.
        cmdOK_Click(Nothing, Nothing)

    End Sub


    Private Sub cmdImport_Click(sender As Object, e As System.EventArgs) Handles cmdImport.Click

        cmdOK_Click(Nothing, Nothing)

    End Sub


End Class
