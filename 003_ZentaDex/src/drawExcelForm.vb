' A Windows Forms dialog that gathers options for drawing spreadsheet data: the workbook path, the
' sheet, the first and last rows, header rows, automatic splitting and sheet creation. The options
' are loaded from stored settings when the form is built and written back when it closes, both
' through setvars. Changing the path refills the sheet list from the workbook. Three check-box
' handlers keep the dependent controls enabled or disabled.
Imports System.Windows.Forms
Imports DocumentFormat.OpenXml.Spreadsheet

Public Class drawExcelForm

    Private Sub cmdDir_Click(sender As Object, e As EventArgs) Handles cmdDir.Click
        Dim f As String
        ' A Nothing result means the dialog was cancelled, so the current path is kept.
        f = Utils.browseForExcelFile(tbFile.Text, Nothing, False, "File for excel import/export", False, False, False)
        If Not (f Is Nothing) Then tbFile.Text = f
    End Sub
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles cmdEdit.Click
        Utils.ExcelOpen("""" + tbFile.Text + """", False, False)
    End Sub

    ''' <summary>
    ''' Each call pairs a control value with a key under the drawExcel section. A mode of False
    ''' (from the constructor) reads the stored values, and True (on close) saves them.
    ''' </summary>
    Sub setvars(mode As Boolean)
        Dim fname As String
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)

        ' The default path is the arSaveTo folder joined with a generated drawExcel file name.
        fname = Command.arSaveTo & Utils.excelFileName("drawExcel")
        Utils.getSetStrVar("drawExcel", tbFile.Text, "XLS", mode, fname, False, Nothing)
        ' Sheet is handled after the path. Setting the path raises tbFile_TextChanged, which
        ' refills the list and selects the first sheet, and the stored sheet name then replaces
        ' that choice.
        Utils.getSetStrVar("drawExcel", cbSheets.Text, "Sheet", mode, "Sheet1", False, cbSheets)
        Utils.getSetStrVar("drawExcel", numRowLast.Value, "LastRow", mode, "0", False, Nothing)
        Utils.getSetStrVar("drawExcel", numRowFirst.Value, "FirstRow", mode, "0", False, Nothing)
        Utils.getSetStrVar("drawExcel", cbHeaders.Checked, "IncludeHeaders", mode, "0", False, Nothing)
        Utils.getSetStrVar("drawExcel", tbHeaderRows.Text, "HeaderRows", mode, "0", False, Nothing)
        Utils.getSetStrVar("drawExcel", cbPickPt.Checked, "PickPoint", mode, "0", False, Nothing)
        Utils.getSetStrVar("drawExcel", cbAutosplit.Checked, "AutoSplit", mode, "0", False, Nothing)
        Utils.getSetStrVar("drawExcel", tbSplitRows.Text, "SplitRows", mode, "10", False, Nothing)
        Utils.getSetStrVar("drawExcel", cbCreateSheets.Checked, "CreateSheets", mode, 0, False, Nothing)
        Utils.getSetStrVar("drawExcel", tbNameTemplate.Text, "NameTemplate", mode, "XL-<FileName>-<Sheet>", False, Nothing)

        ' The handlers are called directly because CheckedChanged fires only on a real change, so
        ' a restored value equal to the designer value would leave the enabled states stale.
        cbHeaders_CheckedChanged(Nothing, Nothing)
        cbAutosplit_CheckedChanged(Nothing, Nothing)
        cbCreateSheets_CheckedChanged(Nothing, Nothing)
    End Sub

    Public Sub New()
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile
        setvars(False)
    End Sub

    Private Sub tbFile_DoubleClick(sender As Object, e As EventArgs) Handles tbFile.MouseDoubleClick
        Utils.ArExplorerSelFile(tbFile.Text, 0)
    End Sub

    Private Sub cmdExport_Click(sender As Object, e As EventArgs)
        If tbFile.Text = "" Then
            MsgBox("You have not set your import file. ")
            cmdDir_Click(Nothing, Nothing)
            ' If the file is still empty after browsing, setting DialogResult on a modal form
            ' closes it with Abort.
            If tbFile.Text = "" Then DialogResult = DialogResult.Abort
        End If
    End Sub

    Private Sub drawExcel_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub

    Private Sub tbFile_TextChanged(sender As Object, e As EventArgs) Handles tbFile.TextChanged
        ' The sheet list is refreshed only for a path to an existing file, so typing part of a
        ' path leaves the list as it was.
        If System.IO.File.Exists(tbFile.Text) Then
            Me.cbSheets.Items.Clear()
            Dim fsheets = ExcelUtils.getExcelSheets(tbFile.Text, Nothing)
            If Not fsheets Is Nothing Then
                For Each sht As Sheet In fsheets
                    cbSheets.Items.Add(sht.Name)
                Next
                cbSheets.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub cmdInfo_Click(sender As Object, e As EventArgs) Handles cmdInfo.Click
        drawExcel.getSheetInfo(tbFile.Text, cbSheets.Text)
    End Sub

    Private Sub cbHeaders_CheckedChanged(sender As Object, e As EventArgs) Handles cbHeaders.CheckedChanged
        If cbHeaders.Checked Then
            tbHeaderRows.Enabled = True
        Else
            tbHeaderRows.Enabled = False
        End If
    End Sub

    Private Sub cbAutosplit_CheckedChanged(sender As Object, e As EventArgs) Handles cbAutosplit.CheckedChanged
        If cbAutosplit.Checked Then
            tbSplitRows.Enabled = True
        Else
            tbSplitRows.Enabled = False
        End If
    End Sub

    Private Sub cbCreateSheets_CheckedChanged(sender As Object, e As EventArgs) Handles cbCreateSheets.CheckedChanged
        If cbCreateSheets.Checked Then
            ' Creating sheets and picking a point are mutually exclusive. Unchecking this box
            ' re-enables the pick-point box but does not re-check it.
            cbPickPt.Checked = False
            cbPickPt.Enabled = False
        Else
            cbPickPt.Enabled = True
        End If

    End Sub
End Class
