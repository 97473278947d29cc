' Windows form that holds the settings for a batch family reload: a control spreadsheet path, a
' library folder, and two option checkboxes. setvars reads or writes each field and the form size,
' as chosen by its mode flag, and the constructor calls it with False once the form's controls
' exist. The buttons browse for the spreadsheet or folder, or open the spreadsheet in Excel, and
' double-clicking either path box opens that path.
Imports Autodesk.Revit.DB.Events
Imports System.Windows.Forms
Imports Autodesk.Revit.UI.Selection
Public Class reloadFamiliesForm
    Public Sub setvars(ByVal [mode] As Boolean)

        Dim thisForm As Form = Me

        formControls.getsetForm(thisForm, [mode], formControls.setFormLocationType.resizeFormOnly)

        ' The key includes the Revit version, so each version keeps its own stored values.
        Dim commonStr As String = "reloadFamBatch" & Command.RevitVersion

        Utils.getSetStrVar(commonStr, tbControlFile.Text, "ControlFile", [mode], Command.arSaveTo & "reloadFamilies.xlsx")
        Utils.getSetStrVar(commonStr, tbDir.Text, "Path", [mode], Utils.getLibPaths().First)
        ' Checkbox states go through the string helper, with "False" and "True" as their defaults.
        Utils.getSetStrVar(commonStr, cbOverwrite.Checked, "Overwrite", [mode], "False")
        Utils.getSetStrVar(commonStr, cbExistingOnly.Checked, "ExistingFams", [mode], "True")

    End Sub
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.HelpProvider1.HelpNamespace = Command.arHelpFile
        setvars(False)

    End Sub


    Private Sub cmdBrowseExcel_Click(sender As Object, e As System.EventArgs) Handles cmdBrowseExcel.Click

        Dim res As String = Utils.browseForExcelFile(Utils.getFileNameOrPath(tbControlFile.Text),
                                               Utils.getFileNameOrPath(tbControlFile.Text, True))
        ' A Nothing result leaves the current path unchanged.
        If res IsNot Nothing Then
            If tbControlFile.Text <> res Then tbControlFile.Text = res
        End If
    End Sub

    Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) Handles cmdBrowse.Click
        Dim fbDialog As New FolderBrowserDialog

        fbDialog.Description = "Which directory do you want to use?"
        fbDialog.SelectedPath = tbDir.Text

        If fbDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            Console.WriteLine(fbDialog.SelectedPath)
            tbDir.Text = fbDialog.SelectedPath
        End If
    End Sub

    Private Sub tbControlFile_DblClick(sender As Object, e As EventArgs) Handles tbControlFile.MouseDoubleClick
        Utils.ArExplorer(tbControlFile.Text)
    End Sub
    ''' <summary>
    ''' Despite its name, this handles double-clicks on the folder box, not text changes.
    ''' </summary>
    Private Sub tbDir_TextChanged(sender As Object, e As System.EventArgs) Handles tbDir.MouseDoubleClick
        Utils.ArExplorer(tbDir.Text)
    End Sub

    Private Sub cmdEdit_Click(sender As Object, e As EventArgs) Handles cmdEdit.Click
        ' The path is wrapped in quotes so that a path containing spaces stays one argument.
        Utils.ExcelOpen("""" & tbControlFile.Text & """")
    End Sub
End Class
