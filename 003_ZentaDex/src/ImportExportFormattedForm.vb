''' <summary>
''' A settings form for Excel import and export, holding a file path, a checked list of categories
''' and option checkboxes. The constructor calls setvars(False) to fill the controls from the
''' settings file. Closing the form and each of the import, export and template buttons call
''' setvars(True) to write them back. In saving mode, the checked categories are joined into
''' ImportExportFormatted.tickedCats. Menu handlers rebuild the path from the document's folder or
''' central path, and check handlers keep the pick and per-instance options consistent with the
''' current choices.
''' </summary>
Public Class ImportExportFormattedForm
    Private Sub cmdDir_Click(sender As Object, e As EventArgs) Handles cmdDir.Click
        Dim FileDir As String

        Dim f As String = tbFile.Text
        Dim openFiles As Boolean = False
        Dim xtitle As String = "File for excel import/export"
        Dim multiFiles As Boolean = False
        Dim validate As Boolean = True
        Dim oneFileType As Boolean = False
        ' The dialog starts from the current text box value; a Nothing result, such as a cancelled
        ' dialog, leaves the path as it was.
        FileDir = ZentaDex.Utils.browseForExcelFile(f, Nothing, openFiles,
                                          xtitle, multiFiles,
                                          validate, oneFileType)
        If FileDir IsNot Nothing Then tbFile.Text = FileDir
    End Sub
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles cmdEdit.Click
        ' The path is wrapped in double quotes so that a path containing spaces reaches the open
        ' call as one argument.
        Utils.ExcelOpen("""" & tbFile.Text & """", False, False)
    End Sub

    Private Sub AddAll_Click(sender As Object, e As EventArgs) Handles AddAll.Click
        For i As Integer = 0 To comboCat.Items.Count - 1
            comboCat.SetItemChecked(i, True)
        Next
    End Sub

    Private Sub RemoveAll_Click(sender As Object, e As EventArgs) Handles RemoveAll.Click
        For i As Integer = 0 To comboCat.Items.Count - 1
            comboCat.SetItemChecked(i, False)
        Next

    End Sub
    ''' <summary>
    ''' mode False reads each value from the "ImportFormatted" section into its control, and mode
    ''' True writes the control values back; every getSet call takes the key name and a default used
    ''' when no value is stored.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)
        Dim iniFile As String
        'Gets or sets from/to Settings file
        ZentaDex.formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        iniFile = "ImportFormatted"
        ' When nothing is stored, the path defaults to Command.arSaveTo joined to the Excel file
        ' name built for "importFormatted".
        Utils.getSetStrVar(iniFile, tbFile.Text, "RoomXLS", mode, Command.arSaveTo & Utils.excelFileName("importFormatted"), False, Nothing)
        Utils.getSetIntVar(iniFile, rbIns.Checked, "Instances", mode, True)
        Utils.getSetIntVar(iniFile, rbType.Checked, "Types", mode, False)
        If mode = True Then
            Dim ticks As String = ""
            ' Only in saving mode: checked items are joined with "/", so checking Doors and
            ' Windows gives "Doors/Windows/", and the trim leaves "Doors/Windows".
            For Each item In comboCat.CheckedItems
                ticks += item & "/"
            Next
            ImportExportFormatted.tickedCats = ticks.trimEnd("/")
        End If
        ' In loading mode this reads the joined category string, defaulting to "Doors"; in saving
        ' mode it stores the string built just above.
        Utils.getSetStrVar(iniFile, ImportExportFormatted.tickedCats, "Category", mode, "Doors", False, Nothing)
        Utils.getSetIntVar(iniFile, cbWriteOnly.Checked, "WriteOnly", mode, True)
        Utils.getSetIntVar(iniFile, cbNull.Checked, "Null", mode, True)

        Utils.getSetIntVar(iniFile, cbType.Checked, "Type", mode, False)
        Utils.getSetIntVar(iniFile, cbHost.Checked, "Host", mode, False)
        Utils.getSetIntVar(iniFile, cbHostType.Checked, "Hosttype", mode, False)
        Utils.getSetIntVar(iniFile, cbRoom.Checked, "Room", mode, False)
        Utils.getSetIntVar(iniFile, cbCommonPars.Checked, "CommonPars", mode, False)
        Utils.getSetIntVar(iniFile, cbPick.Checked, "Pick", mode, False)
        Utils.getSetIntVar(iniFile, cbPickPar.Checked, "PickPar", mode, False)
        ' The central-path menu items stay visible only for workshared documents; this check runs
        ' in both modes.
        If Not MYactiveDoc.doc.IsWorkshared Then
            UseCentralPathExportsToolStripMenuItem.Visible = False
            UseCentralPathToolStripMenuItem.Visible = False
        End If
    End Sub
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile
        ' Settings are loaded only after InitializeComponent, because setvars writes into the
        ' controls it creates.
        setvars(False)
    End Sub

    Private Sub cmdInit_Click(sender As Object, e As EventArgs) Handles cmdInit.Click
        ' The prompt appears only when the unquoted path names an existing file, and deletion
        ' happens only on a Yes answer.
        If System.IO.File.Exists(Utils.stripQuote(tbFile.Text)) AndAlso MsgBox("Delete " & Utils.wrap(tbFile.Text, False, False, ",") & "?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            Try
                System.IO.File.Delete(Utils.stripQuote(tbFile.Text))  'Try to delete the file to unlock
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
    End Sub

    Private Sub tbFile_TextChanged(sender As Object, e As EventArgs)
        Utils.ArExplorerSelFile(tbFile.Text, 0)
    End Sub

    Private Sub cmdImport_Click(sender As Object, e As EventArgs) Handles cmdImport.Click
        setvars(True)
    End Sub

    Private Sub cmdExportToExcel_Click(sender As Object, e As EventArgs) Handles cmdExportToExcel.Click
        setvars(True)
    End Sub


    Private Sub cmdCreateTemplate_Click(sender As Object, e As EventArgs) Handles cmdCreateTemplate.Click
        setvars(True)
    End Sub
    Private Sub comboCat_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' CurrentValue is the state before the click, so this branch handles an item being
        ' checked. If another item is already checked, pick is cleared and disabled.
        If DirectCast(e, ItemCheckEventArgs).CurrentValue <> CheckState.Checked Then
            If comboCat.CheckedItems.Count > 0 Then
                cbPick.Checked = False
                cbPick.Enabled = False
            End If
        Else
            ' While an item is being unchecked it is still counted, so a count of 2 or fewer means
            ' at most one category will remain and pick can be re-enabled.
            If comboCat.CheckedItems.Count <= 2 Then
                cbPick.Enabled = True
            End If
        End If
        comboCat.Refresh()
    End Sub

    Private Sub cbPick_CheckedChanged(sender As Object, e As EventArgs) Handles cbPick.CheckedChanged
        ' Pick is allowed only with at most one checked category; clearing Checked here raises
        ' this handler again, which reaches the same branch.
        If comboCat.CheckedItems.Count > 1 Then
            cbPick.Enabled = False
            cbPick.Checked = False
        Else
            cbPick.Enabled = True
        End If
    End Sub


    Private Sub ImportExportFormattedForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        setvars(True)
    End Sub
    Private Sub UseProjectFolderToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseProjectFolderToolStripMenuItem.Click
        Dim s1 As String = getFileNameOrPath(MYactiveDoc.doc.PathName, True, False)
        Dim s2 As String = getFileNameOrPath(tbFile.Text, False, False)
        ' The folder of the document path is joined with the file name of the current entry, so
        ' only the folder part of the path changes.
        tbFile.Text = addSlashtoFolder(s1) & s2
    End Sub
    Private Sub UseCentralPathToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseCentralPathToolStripMenuItem.Click
        Dim s1 As String = getFileNameOrPath(Utils.getFullRevitProjectPath(MYactiveDoc.doc), True, False)
        Dim s2 As String = getFileNameOrPath(tbFile.Text, False, False)
        tbFile.Text = addSlashtoFolder(s1) & s2
    End Sub

    Private Sub UseProjectFolderExportsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseProjectFolderExportsToolStripMenuItem.Click
        Dim dir As String = addSlashtoFolder(getFileNameOrPath(MYactiveDoc.doc.PathName, True, False))
        Dim fn As String = getFileNameOrPath(tbFile.Text, False, False)
        ' Exports go into an "exports" subfolder, which is created on demand; the text box is
        ' updated only if the folder exists or was created.
        dir &= "exports\"
        If Not System.IO.Directory.Exists(dir) Then
            Try
                Dim di As System.IO.DirectoryInfo = System.IO.Directory.CreateDirectory(dir)

                If di IsNot Nothing Then
                    'Directory created, lets write to it
                    tbFile.Text = dir & fn
                End If
            Catch ex As Exception
                ' On failure the path in the text box is left unchanged.
                MsgBox("Unable to access/create directory: " & dir)
            End Try
        Else
            tbFile.Text = dir & fn
        End If

    End Sub
    Private Sub UseCentralPathExportsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseCentralPathExportsToolStripMenuItem.Click
        ' Same flow as the project-folder variant, but the folder comes from the document's
        ' central project path.
        Dim dir As String = addSlashtoFolder(getFileNameOrPath(getFullRevitProjectPath(MYactiveDoc.doc), True, False))
        Dim fn As String = getFileNameOrPath(tbFile.Text, False, False)
        dir &= "exports\"
        If Not System.IO.Directory.Exists(dir) Then
            Try
                Dim di As System.IO.DirectoryInfo = System.IO.Directory.CreateDirectory(dir)

                If di IsNot Nothing Then
                    'Directory created, lets write to it
                    tbFile.Text = dir & fn
                End If
            Catch ex As Exception
                MsgBox("Unable to access/create directory: " & dir)
            End Try
        Else
            tbFile.Text = dir & fn
        End If
    End Sub
    Private Sub rbType_CheckedChanged(sender As Object, e As EventArgs) Handles rbType.CheckedChanged
        ' Type mode clears and disables the host, host type, room and type options. Switching back
        ' re-enables them but does not restore their earlier ticks.
        If rbType.Checked Then
            cbType.Enabled = False
            cbType.Checked = False
            cbHost.Enabled = False
            cbHost.Checked = False
            cbHostType.Enabled = False
            cbHostType.Checked = False
            cbRoom.Enabled = False
            cbRoom.Checked = False
        Else
            cbType.Enabled = True
            cbHost.Enabled = True
            cbHostType.Enabled = True
            cbRoom.Enabled = True
        End If
    End Sub
End Class
