''' <summary>
''' Keeps one workbook path in tbFile. The constructor restores it and the form's size and position
''' through setvars, and FormClosing saves them again through the same method. Double-clicking the
''' box, cmdEdit and cmdDir show, open or replace that workbook.
''' </summary>
Public Class colourFillSchemesForm

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        HelpProvider1.HelpNamespace = Command.arHelpFile
        Dim gf As New growForm(Me, dgv, False, Nothing, True)

        'help file and RMB menu
        Dim ds As New dynamicCMS(dgv, "cmsPurge", True, True)

        dgv.Sort(dgv.Columns(1), System.ComponentModel.ListSortDirection.Ascending)

        setvars(False, False)
    End Sub

    Private Sub ME_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Rows that are not visible are dropped from the selection before the form state is saved
        ' with mode True.
        dgvRemoveNonVisibleRowsfromSelectedRows(dgv)
        setvars(True, False)
    End Sub

    Public Function setvars(mode As Boolean, Optional forceReload As Boolean = False) As Boolean

        ' Both calls get the same mode flag: False from the constructor and True from FormClosing.
        getSetStrVar("ColFilSchm", tbFile.Text, "ViewXLS", mode, Command.arSaveTo & "colFillSchemes.xlsx", False, Nothing)
        getsetForm(Me, mode, setFormLocationType.resizeFormAndControls, False, False, False, "", False, Nothing)

    End Function

    Private Sub tbFile_DoubleClick(sender As Object, e As EventArgs) Handles tbFile.DoubleClick
        ArExplorerSelFile(tbFile.Text, 0)
    End Sub

    Private Sub cmdEdit_Click(sender As Object, e As EventArgs) Handles cmdEdit.Click
        ExcelOpen("""" & tbFile.Text & """", False, False)
    End Sub

    Private Sub cmdDir_Click(sender As Object, e As EventArgs) Handles cmdDir.Click
        Dim x As String = browseForExcelFile(tbFile.Text, Nothing, True, "File for excel import/export", False, False, False)
        ' Nothing means no file was chosen, so the existing path stays.
        If x IsNot Nothing Then
            tbFile.Text = x
        End If
    End Sub
End Class
