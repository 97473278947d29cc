' Scans a chosen folder for Revit project, family and template files, lists each in dgFams with
' the Revit build it was saved in, and then acts on the selected rows. setvars(False) restores the
' form's options when it opens, and setvars(True) stores them on close and before each action.
' procFiles fills the grid: cells 0 to 3 hold the file name, the version status, the full path and
' a preview, and cells 4 to 17 hold extended metadata when cbExt has added those columns. Every
' row action reads the full path from cell 2. Family update opens each file in the running Revit
' session, while project update builds a text script for outofhours.processScript.
Imports Autodesk.Revit.DB
Imports ZentaDex.Utils
Imports System.IO
Imports Autodesk.Revit

Public Class RevitFileVersionForm
    ''' <summary>
    ''' exportSelectedIndexes writes the selected row indexes to this file, and the Shown handler
    ''' checks whether it exists.
    ''' </summary>
    Public Shared selectedRowsFile As String = Command.artemp & "saveselected.xlsx"
    Public Shared currentUpdateFile As String = Command.artemp & "currUpdate.txt"
    ''' <summary>
    ''' Built in the constructor as the version name followed by " (Build: " and the build.
    ''' procFiles compares it with each file's stored RevitBuild string, and an exact match marks
    ''' the row "Current".
    ''' </summary>
    Public currentVersion As String
    ''' <summary>
    ''' exportDir and exportFile remember the folder and file name of the last export. setvars
    ''' persists them, and cmdExport_Click overwrites them after each export.
    ''' </summary>
    Public exportDir As String
    Public exportFile As String

    Sub New()
        InitializeComponent()
        Dim formGrower As New growForm(Me, dgFams, False, Nothing, True)
        HelpProvider1.HelpNamespace = Command.arHelpFile

        ' Saved settings must be loaded before cbExt_CheckedChanged runs, so that the extended
        ' columns are added or hidden to match the restored cbExt state.
        Call setvars(False)
        Call cbExt_CheckedChanged(Nothing, Nothing)
        currentVersion = MYactiveApp.app.VersionName & " (Build: " & MYactiveApp.app.VersionBuild & ")"
        Me.Text = "Revit File Scanner - Current Revit Version: " & currentVersion

    End Sub


    ''' <summary>
    ''' With mode False each getSetStrVar call reads its stored value into the control or field, and
    ''' with True it writes the value back. All keys share the "FileVer" section, so renaming a key
    ''' loses the value saved under the old name.
    ''' </summary>
    Sub setvars(mode As Boolean)
        getsetForm(Me, mode, setFormLocationType.resizeAndLoadData)

        Call getSetStrVar("FileVer", tbDir.Text, "Directory", mode)
        Call getSetStrVar("FileVer", cbSub.Checked, "Subdir", mode, False)
        Call getSetStrVar("FileVer", cbExt.Checked, "ExtInf", mode, False)
        Call getSetStrVar("FileVer", cbPreview.Checked, "Preview", mode, False)
        Call getSetStrVar("FileVer", exportDir, "ExportDir", mode)
        Call getSetStrVar("FileVer", exportFile, "ExportFile", mode)
        Call getSetStrVar("FileVer", cbFamilies.Checked, "Families", mode, True)
        Call getSetStrVar("FileVer", cbProjects.Checked, "Projects", mode, True)
        Call getSetStrVar("FileVer", cbNoScan.Checked, "NoInfo", mode, False)
    End Sub

    Private Sub dgFams_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgFams.DataError

    End Sub

    Private Function dgFams_SelectionChanged() Handles dgFams.SelectionChanged

    End Function

    Private Sub exportSelectedIndexes()
        ' The array is declared with an upper bound equal to the selection count, so it holds one
        ' more element than there are rows, and that last element stays Nothing.
        Dim setString(dgFams.SelectedRows.Count) As String
        For i = 0 To dgFams.SelectedRows.Count - 1
            setString(i) = dgFams.SelectedRows(i).Index.ToString
        Next

        Call textFileWrite(selectedRowsFile, setString, False, False, False, False)

    End Sub

    ''' <summary>
    ''' Splits filters on "|" and runs Directory.GetFiles once per pattern, concatenating the
    ''' results. For example, "*.rvt|*.rte" gives two searches. A file that matches two patterns
    ''' appears twice, and a three-letter extension pattern also matches longer extensions that
    ''' begin with it.
    ''' </summary>
    Private Shared Function getFilesByWildCards(sourceFolder As String, filters As String, searchOption As System.IO.SearchOption) As String()
        Return filters.Split("|"c).SelectMany(Function(filter) IO.Directory.GetFiles(sourceFolder, filter, searchOption)).ToArray()
    End Function

    ''' <summary>
    ''' Returns False when the folder is missing, when neither file type is checked, when no files
    ''' match or when the user aborts. The grid is refilled only after these checks pass.
    ''' </summary>
    Private Function procFiles(families As String) As Boolean
        If Not Directory.Exists(families) Then
            MsgBox("The folder " & families & " doesn't exist." & vbLf)
            Return False
        End If

        Dim rvtDirInfo = New DirectoryInfo(families)

        Dim searchDepth As SearchOption = SearchOption.AllDirectories

        ' cbSub alone decides the depth; the AllDirectories default above is always replaced.
        If cbSub.Checked Then
            searchDepth = SearchOption.AllDirectories
        Else
            searchDepth = SearchOption.TopDirectoryOnly
        End If

        Dim searchPattern As String = ""
        ' Both boxes select all four extensions, and a single box selects only its own pair. With
        ' neither box checked, the method stops before any search is made.
        If cbProjects.Checked And cbFamilies.Checked Then
            searchPattern = "*.rvt|*.rfa|*.rte|*.rft"
        ElseIf cbFamilies.Checked Then
            searchPattern = "**.rfa|*.rft"
        ElseIf cbProjects.Checked Then
            searchPattern = "*.rvt|*.rte"
        Else
            MsgBox("Must search for at least families or projects")
            Return False
        End If

        Dim files As String() = getFilesByWildCards(rvtDirInfo.FullName, searchPattern, searchDepth)

        If files.Count = 0 Then
            MsgBox("No Revit files exist in " & families & " folder.")
            Return False
        End If

        Dim s1 As String = ""
        ' The grid is cleared only here, after files were found, so an early return leaves the
        ' previous results on screen.
        dgFams.Rows.Clear()

        ' The progress bar is sized to every found file, and PerformStep runs for each one,
        ' including files that are skipped.
        Dim pBForm As ProgressForm = Utils.progressBar(files.Count, "Processing Files", True)
        Dim authCounter As Integer = 0

        For Each fileName As String In files
            pBForm.pBar.PerformStep()
            pBForm.label.Text = fileName
            ' After UCase, names ending in a dot, four digits, a dot, "R" and two more characters
            ' are skipped without a row. For example, "Wall.0001.rfa" becomes "WALL.0001.RFA",
            ' matches and is skipped, while "Wall.rfa" is processed.
            If Not UCase(fileName) Like "*.####.R??" Then
                ' s1 collects numbered time-of-day checkpoints for the stages of each file.
                s1 &= "1: " & TimeOfDay.ToString() & vbNewLine
                ' When authCounter returns False, the loop ends, the rows added so far stay, the
                ' progress form closes and the method still returns True.
                If Not Utils.authCounter(3, 10, authCounter) Then
                    Exit For
                End If
                s1 &= "2: " & TimeOfDay.ToString() & vbNewLine

                ' With cbNoScan checked, the file contents are never read, and each file gets a
                ' row showing "Unchecked" with only the name and path.
                If Not cbNoScan.Checked Then
                    Dim rStorage = New OpenRevitOleStorage.StructuredStorage.Storage(fileName)
                    s1 &= "3: " & TimeOfDay.ToString() & vbNewLine

                    ' A file whose storage fails to initialise gets no row. Continue For also
                    ' skips the DoEvents and abort check below for that file.
                    If Not rStorage.IsInitialized Then Continue For
                    If rStorage.BasicInfo IsNot Nothing Then

                        Dim row As DataGridViewRow = New DataGridViewRow()

                        ' CreateCells gives the row one cell per current grid column, so cells 4
                        ' to 17 exist only once cbExt has added those columns. Unchecking cbExt
                        ' hides the columns but keeps them.
                        row.CreateCells(dgFams)
                        s1 &= "4: " & TimeOfDay.ToString() & vbNewLine
                        row.Cells(0).Value = getFileNameOrPath(fileName, False)

                        s1 &= "5: " & TimeOfDay.ToString() & vbNewLine

                        ' The exact string match is tried first. Otherwise, the Revit API's
                        ' BasicFileInfo decides. A file saved in another version shows its stored
                        ' build, or the API's Format value when that build is blank, and any
                        ' exception shows "Unknown".
                        If currentVersion = rStorage.BasicInfo.RevitBuild.ToString() Then
                            row.Cells(1).Value = "Current"
                        Else
                            Try
                                Dim fileInfo As BasicFileInfo = BasicFileInfo.Extract(fileName)
                                If fileInfo.IsSavedInCurrentVersion Then
                                    row.Cells(1).Value = "Current"
                                Else
                                    Dim s = rStorage.BasicInfo.RevitBuild.ToString()
                                    If String.IsNullOrWhiteSpace(s) Then
                                        s = fileInfo.Format.ToString
                                    End If
                                    row.Cells(1).Value = s
                                End If
                            Catch ex As Exception
                                row.Cells(1).Value = "Unknown"
                            End Try
                        End If

                        row.Cells(2).Value = fileName
                        ' Errors from the preview are swallowed, so a file without a thumbnail
                        ' still gets its row with cell 3 left empty.
                        Try
                            s1 &= "6: " & TimeOfDay.ToString() & vbNewLine
                            If cbPreview.Checked Then
                                row.Cells(3).Value = getFilePreviewIcon(fileName, 64)
                            End If
                            s1 &= "7: " & TimeOfDay.ToString() & vbNewLine
                        Catch ex As Exception

                        End Try
                        ' The cell order here must match the order in which cbExt_CheckedChanged
                        ' adds columns 4 to 17; changing one list requires changing the other.
                        If cbExt.Checked Then
                            row.Cells(4).Value = rStorage.BasicInfo.BuildTimeStamp.ToString()
                            row.Cells(5).Value = rStorage.BasicInfo.CentralFilePath.ToString()
                            row.Cells(6).Value = rStorage.BasicInfo.DocType.ToString()
                            row.Cells(7).Value = rStorage.BasicInfo.IsCentralFile.ToString()
                            row.Cells(8).Value = rStorage.BasicInfo.IsLocalWorkingFile.ToString()
                            row.Cells(9).Value = rStorage.BasicInfo.LastSavedpath.ToString()
                            row.Cells(10).Value = rStorage.BasicInfo.OpenWorksetDefault.ToString()
                            row.Cells(11).Value = rStorage.BasicInfo.Platform.ToString()
                            row.Cells(12).Value = rStorage.BasicInfo.Product.ToString()
                            row.Cells(13).Value = rStorage.BasicInfo.UserName.ToString()
                            row.Cells(14).Value = rStorage.BasicInfo.WorkSharing.ToString()
                            row.Cells(15).Value = rStorage.BasicInfo.RevitLTFile.ToString()
                            row.Cells(16).Value = rStorage.BasicInfo.CentralModelIdentity.ToString()
                            row.Cells(17).Value = rStorage.BasicInfo.Locale.ToString()

                            s1 &= "8: " & TimeOfDay.ToString() & vbNewLine
                        End If
                        dgFams.Rows.AddRange(row)
                        s1 &= "9: " & TimeOfDay.ToString() & vbNewLine
                    End If
                Else
                    s1 &= "3: " & TimeOfDay.ToString() & vbNewLine

                    Dim row As DataGridViewRow = New DataGridViewRow()

                    row.CreateCells(dgFams)
                    s1 &= "4: " & TimeOfDay.ToString() & vbNewLine
                    row.Cells(0).Value = getFileNameOrPath(fileName, False)
                    row.Cells(1).Value = "Unchecked"
                    row.Cells(2).Value = fileName
                    dgFams.Rows.AddRange(row)

                End If
            End If

            ' DoEvents lets the progress form set Utils.Abort. Abort is reset to False so the next
            ' run starts clean, and the rows added so far stay in the grid.
            System.Windows.Forms.Application.DoEvents()
            If Utils.Abort = True Then
                pBForm.Close()
                Utils.Abort = False
                Return False
            End If
        Next
        pBForm.Close()
        Return True
    End Function

    Private Sub RevitFileVersionForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Call setvars(True)
    End Sub

    ''' <summary>
    ''' Example with "C:\a\b.rvt": the last separator is at position 5. ReturnPath gives "C:\a\"
    ''' with the separator kept, and the default mode gives "b.rvt". With trimFileSuffix, the text
    ''' is first cut to "C:\a\b", so the name becomes "b".
    ''' </summary>
    Private Function getFileNameOrPath(str As String, Optional ReturnPath As Boolean = False, Optional ByVal trimFileSuffix As Boolean = False) As String
        'get the filename from the end of a character string wich contains a pathanem
        If str Is Nothing Or str = "" Then Return ""
        If trimFileSuffix Then
            Dim i As Integer = InStrRev(str, ".")
            str = Strings.Left(str, i - 1)
        End If
        ' The later of the last backslash or last forward slash is used, so paths with mixed
        ' separators still split at the final one.
        Dim j As Integer = Math.Max(InStrRev(str, "\"), InStrRev(str, "/"))
        ' A string without a backslash or slash is returned whole in both modes.
        If j = 0 Then Return str
        If ReturnPath Then
            Return Strings.Left(str, j)
        Else
            Return Strings.Right(str, str.Length - j)
        End If
    End Function

    ''' <summary>
    ''' The dialog opens at the current folder text, and tbDir changes only when the user confirms
    ''' with OK.
    ''' </summary>
    Private Sub cmdDir_Click(sender As Object, e As EventArgs) Handles cmdDir.Click
        Dim folderBrowserDialog1 As New FolderBrowserDialog
        With folderBrowserDialog1
            .Description = "Which directory do you want to use?"
            .SelectedPath = tbDir.Text
            If (.ShowDialog() = DialogResult.OK) Then
                Console.WriteLine(.SelectedPath)
                tbDir.Text = .SelectedPath
            End If
        End With


    End Sub

    ''' <summary>
    ''' Settings are stored before scanning, so the chosen folder and options persist even if
    ''' procFiles returns early. Its result is not used.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Call setvars(True)
        Call procFiles(tbDir.Text)
    End Sub

    ''' <summary>
    ''' Opens each selected file in the running Revit session, sets its preview view to
    ''' getDefaultView's result, forces a preview update and closes with saving. A file that fails
    ''' is closed without saving and listed in the summary. batchMode is set for the whole handler
    ''' and is cleared even when the user answers No.
    ''' </summary>
    Private Sub cmsOpenAndSave_Click(sender As Object, e As EventArgs) Handles cmsOpenAndSave.Click, cmdUpdate.Click
        Call setvars(True)
        Command.batchMode = True
        If vbYes = MsgBox("Really update the selected files", vbYesNo) Then
            Dim updatesucceed As Integer = 0
            Dim updatefailed As Integer = 0
            Dim failedstr As String = ""

            Using pBForm As ProgressForm = Utils.progressBar(dgFams.SelectedRows.Count - 1, "Updating files", True)
                ' The loop walks the selection from the last entry to the first, and the loop
                ' index i is what authCounter receives.
                For i = dgFams.SelectedRows.Count - 1 To 0 Step -1
                    If Not Utils.authCounter(3, 10, i) Then
                        MsgBox("Family updater is limited to updating 10 families in trial mode")
                        Exit For
                    End If
                    ' Cell 2 holds the full path that procFiles stored, and cell 0 holds only the
                    ' file name.
                    Dim arStr As String = dgFams.SelectedRows(i).Cells(2).Value
                    pBForm.label.Text = arStr
                    pBForm.pBar.PerformStep()

                    Dim doc As Document = Nothing

                    Try
                        doc = MYactiveApp.app.OpenDocumentFile(arStr)
                        Dim ARpreviewSettings As DocumentPreviewSettings = doc.GetDocumentPreviewSettings()
                        Dim vid As ElementId = ARpreviewSettings.PreviewViewId
                        Dim preSetIsOK As Boolean = True
                        ' preSetIsOK starts True and no branch sets it False, so the preview view
                        ' is reassigned for every opened document.
                        If vid IsNot Nothing Then
                            If vid.IntegerValue <> -1 Then
                                Dim viu As View = doc.GetElement(vid)
                            Else
                                preSetIsOK = True
                            End If
                        End If
                        If preSetIsOK = True Then
                            Using trans As New Transaction(doc, "ViewUpdate")
                                trans.Start()
                                ' When the document has no printable sheet or floor plan,
                                ' getDefaultView returns Nothing. Reading Id then throws, and the
                                ' file is counted as failed.
                                ARpreviewSettings.PreviewViewId = getDefaultView(doc).Id
                                trans.Commit()
                            End Using
                        End If
                        ARpreviewSettings.ForceViewUpdate(True)
                        ' Close(True) saves the document, so the file is written by the running
                        ' Revit version.
                        doc.Close(True)
                        updatesucceed += 1
                    Catch ex As Exception
                        updatefailed += 1
                        failedstr &= " -- " & arStr & vbNewLine
                        If doc IsNot Nothing Then doc.Close(False)
                    End Try

                    System.Windows.Forms.Application.DoEvents()
                    ' On abort, the loop ends but the summary still reports the files handled so
                    ' far.
                    If Utils.Abort = True Then
                        pBForm.Close()
                        Utils.Abort = False
                        Exit For
                    End If
                Next
                MsgBox("Updated " & updatesucceed & " files." & vbNewLine & "Failed update for " & updatefailed & " files." & vbNewLine & failedstr)
            End Using
        End If
        Command.batchMode = False
    End Sub

    ''' <summary>
    ''' Collects every View element in the document and keeps only printable ones. The first drawing
    ''' sheet found is returned at once; otherwise the last floor plan met is returned, or Nothing
    ''' when there is neither. A Nothing argument falls back to MYactiveDoc.doc.
    ''' </summary>
    Shared Function getDefaultView(ByVal localDoc As Document) As View
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        Dim viewFilter As ElementClassFilter = New ElementClassFilter(GetType(View))
        Dim viewCol As FilteredElementCollector = New FilteredElementCollector(localDoc)
        viewCol.WherePasses(viewFilter)

        Dim viewIter As FilteredElementIterator = viewCol.GetElementIterator()
        Dim defaultDrawingView As View

        While viewIter.MoveNext()
            Dim view As View = TryCast(viewIter.Current, View)
            If view IsNot Nothing AndAlso view.CanBePrinted Then

                ' View types are compared through their ToString names. For example, a printable
                ' sheet encountered after several floor plans still wins, because it returns
                ' immediately.
                If view.ViewType.ToString().Equals(ViewType.DrawingSheet.ToString()) Then Return view

                If view.ViewType.ToString().Equals(ViewType.FloorPlan.ToString()) Then defaultDrawingView = view

            End If

        End While

        Return defaultDrawingView

    End Function

    ''' <summary>
    ''' Files are not opened here. Each selected file adds a block of lines to updatestr, and the
    ''' whole script runs once after the loop. Files whose target already exists, when overwrite is
    ''' off, are logged and left out of the script.
    ''' </summary>
    Private Sub cmdUpdprojects_Click(sender As Object, e As EventArgs) Handles cmdUpdprojects.Click
        Call setvars(True)
        Command.batchMode = True
        Dim f As updateOptionsForm = New updateOptionsForm()

        If Windows.Forms.DialogResult.OK = f.ShowDialog() Then
            '1 = add version to current version
            '2 = add as a subfolder
            '3 = add as a directory
            Dim updateStyle As Integer = 0
            ' With no radio button checked, updateStyle stays 0, no Case matches, and fnp and
            ' expPath stay empty.
            If f.rbAppend.Checked Then updateStyle = 1
            If f.rbSubFolder.Checked Then updateStyle = 2
            If f.rbSaves.Checked Then updateStyle = 3

            Dim updatesucceed As Integer = 0
            Dim updatefailed As Integer = 0
            Dim failedstr As String = ""
            Dim updatestr As String = ""
            ' The trial limit here is 2, against 10 in the family updater, and the loop index i is
            ' again passed as the counter.
            For i = dgFams.SelectedRows.Count - 1 To 0 Step -1
                If Not Utils.authCounter(3, 2, i) Then
                    MsgBox("Project updater is limited to updating 2 projects in trial mode")
                    Exit For
                End If
                Dim arStr As String = dgFams.SelectedRows(i).Cells(2).Value

                Try

                    Dim fnp As String = ""
                    Dim expPath As String = ""

                    Select Case updateStyle
                        ' The version is the last four characters of VersionName, prefixed with
                        ' "-v". For example, "C:\p\house.rvt" gives a folder of "C:\p\", a name of
                        ' "house" and an extension of "rvt", so the target is "house-v" plus those
                        ' four characters plus ".rvt" in that folder. ext takes the last three
                        ' characters of the path, so it fits three-letter extensions.
                        Case 1
                            Dim ver As String = MYactiveApp.app.VersionName
                            ver = "-v" & ver.Substring(ver.Length - 4).ToString
                            Dim pfad As String = getFileNameOrPath(arStr, True)
                            Dim datnam As String = getFileNameOrPath(arStr, False, True)
                            Dim ext As String = arStr.Substring(arStr.Length - 3)
                            expPath = pfad
                            fnp = addSlashtoFolder(pfad) & datnam & ver & "." & ext
                        ' Style 2 targets a subfolder, named in the options form, inside the
                        ' file's own folder, keeping the file name unchanged.
                        Case 2
                            Dim pfad As String = getFileNameOrPath(arStr, True)
                            Dim datnam As String = getFileNameOrPath(arStr, False, True)
                            Dim ext As String = arStr.Substring(arStr.Length - 3)
                            expPath = addSlashtoFolder(pfad) & addSlashtoFolder(f.tbSubFolder.Text)
                            fnp = addSlashtoFolder(pfad) & addSlashtoFolder(f.tbSubFolder.Text) & datnam & "." & ext
                        ' Style 3 targets the folder given in tbSaves, keeping the file name
                        ' unchanged.
                        Case 3
                            If Not IO.Directory.Exists(tbDir.Text) Then IO.Directory.CreateDirectory(tbDir.Text)

                            Dim datnam As String = getFileNameOrPath(arStr, False, True)
                            Dim ext As String = arStr.Substring(arStr.Length - 3)
                            expPath = addSlashtoFolder(f.tbSaves.Text)
                            fnp = addSlashtoFolder(f.tbSaves.Text) & datnam & "." & ext

                    End Select

                    ' fnp is used only for this existence test. The script itself receives expPath
                    ' and, for style 1, the addversion flag, not fnp.
                    If Not f.cbOverwrite.Checked And IO.File.Exists(fnp) Then


                        updatefailed += 1
                        ' Entries are delimited with braces, matching the "{" and "}" markers
                        ' passed to advancedErrorlogbox below.
                        failedstr &= "Output File Exists{" & arStr & "{" & fnp & "}"
                    Else
                        ' Each script line is a keyword, optionally followed by "{" and a value.
                        ' Per file, the lines are: process backup, the file path, the overwrite
                        ' flag as True or False, the export path, addversion for style 1, then
                        ' save and fileclose.
                        updatestr &= "process{backup" & vbNewLine
                        updatestr &= "file{" & arStr & vbNewLine
                        updatestr &= "overwrite{" & f.cbOverwrite.Checked & vbNewLine
                        updatestr &= "exportpath{" & expPath & vbNewLine
                        If updateStyle = 1 Then updatestr &= "addversion{true" & vbNewLine
                        updatestr &= "save" & vbNewLine
                        updatestr &= "fileclose" & vbNewLine
                        updatesucceed += 1

                    End If
                Catch ex As Exception
                    updatefailed += 1
                    failedstr &= "Failed{" & arStr & "}"
                End Try
            Next
            ' The script runs only when at least one file was queued. The log box below is shown
            ' even when there are no failures.
            If Not String.IsNullOrWhiteSpace(updatestr) Then
                Dim scriptLog As String = ""
                Call outofhours.processScript(updatestr, scriptLog)
            End If
            Utils.advancedErrorlogbox(failedstr, "Update Log", "OK", "{", "}", Nothing, False, "REVIT FILE SCANNER", False, 1.0, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
        End If
        Command.batchMode = False
    End Sub

    ''' <summary>
    ''' Deletes each selected file together with a sibling .txt of the same base name, so
    ''' "C:\x\a.rfa" also removes "C:\x\a.txt". Walking the selection backward means removing the
    ''' entry at position i leaves the positions below it unchanged.
    ''' </summary>
    Private Sub cmsDelete_Click(sender As Object, e As EventArgs) Handles cmsDelete.Click, cmdDelete.Click
        If vbYes = MsgBox("Really delete the selected files? There is no undo.", vbYesNo) Then
            Dim deletesucceed As Integer = 0
            Dim deletefailed As Integer = 0
            Dim failedstr As String = ""
            For i = dgFams.SelectedRows.Count - 1 To 0 Step -1
                Dim arStr As String = dgFams.SelectedRows(i).Cells(2).Value
                Try
                    IO.File.Delete(arStr)
                    Dim TXTextensionFile As String = arStr.Substring(0, arStr.LastIndexOf(".")) & ".txt"
                    If IO.File.Exists(TXTextensionFile) Then
                        IO.File.Delete(TXTextensionFile)
                    End If

                    ' The row is removed only after both deletions succeed. A failure keeps the
                    ' row and adds its path to the summary.
                    dgFams.Rows.RemoveAt(dgFams.SelectedRows(i).Index)
                    deletesucceed += 1
                Catch ex As Exception
                    deletefailed += 1
                    failedstr &= " -- " & arStr & vbNewLine
                End Try
            Next
            MsgBox("Deleted " & deletesucceed & " files." & vbNewLine & "Failed deletion for " & deletefailed & " files." & vbNewLine & failedstr)
        End If
    End Sub


    ''' <summary>
    ''' Runs only when exactly one row is selected; any other count does nothing.
    ''' </summary>
    Private Sub cmsExplore_Click(sender As Object, e As EventArgs) Handles cmsExplore.Click, cmdExplore.Click
        If dgFams.SelectedRows.Count = 1 Then

            ArExplorerSelFile(dgFams.SelectedRows(0).Cells(2).Value, 0)
        End If
    End Sub

    ''' <summary>
    ''' The move target is remembered with SaveSetting under "FileVer" and "MovePath", with a
    ''' trailing backslash appended. The initial folder falls back to the scan folder.
    ''' </summary>
    Private Sub cmsMove_Click(sender As Object, e As EventArgs) Handles cmsMove.Click, cmdMove.Click
        If dgFams.SelectedRows.Count > 0 Then
            Dim folderBrowserDialog1 As New FolderBrowserDialog
            With folderBrowserDialog1
                .Description = "Which directory do you want to move files to?"
                Dim dirStr As String = GetSetting("ZentaDex", "FileVer", "MovePath", tbDir.Text)
                .SelectedPath = dirStr
                .Description = "Current Move Directory: " & dirStr
                If (.ShowDialog() = DialogResult.OK) Then
                    dirStr = .SelectedPath & "\"
                    SaveSetting("ZentaDex", "FileVer", "MovePath", dirStr)

                    Dim movesucceed As Integer = 0
                    Dim movefailed As Integer = 0
                    Dim failedstr As String = ""

                    For i = dgFams.SelectedRows.Count - 1 To 0 Step -1
                        Dim arStr As String = dgFams.SelectedRows(i).Cells(2).Value
                        Try
                            ' The new path is the target folder plus the file name from cell 0.
                            ' File.Move throws when the target exists, so that file counts as
                            ' failed and its row stays.
                            IO.File.Move(arStr, dirStr & myValue(dgFams.SelectedRows(i).Cells(0)))
                            dgFams.Rows.RemoveAt(dgFams.SelectedRows(i).Index)
                            movesucceed += 1
                        Catch ex As Exception
                            movefailed += 1
                            failedstr &= " -- " & arStr & vbNewLine
                        End Try
                    Next
                    MsgBox("Moved " & movesucceed & " files." & vbNewLine & "Failed move for " & movefailed & " files." & vbNewLine & failedstr)
                End If
            End With
        End If
    End Sub

    Private Sub tbDir_TextChanged(sender As Object, e As EventArgs) Handles tbDir.TextChanged

    End Sub

    Private Sub cbSub_CheckedChanged(sender As Object, e As EventArgs) Handles cbSub.CheckedChanged

    End Sub

    Private Sub cbPreview_CheckedChanged(sender As Object, e As EventArgs) Handles cbPreview.CheckedChanged

    End Sub

    ''' <summary>
    ''' Passes the folder text to ArExplorer.
    ''' </summary>
    Private Sub tbDirControl_DoubleClick(sender As Object, e As EventArgs) Handles tbDir.DoubleClick
        ArExplorer(tbDir.Text)
    End Sub

    ''' <summary>
    ''' The constructor also calls this handler, passing Nothing for both arguments. Columns past
    ''' the first four are hidden when cbExt is cleared. When it is checked, the 14 metadata columns
    ''' are added once, if the grid still has exactly four columns, and are only re-shown
    ''' afterwards. Rows scanned while cbExt was off keep empty cells there.
    ''' </summary>
    Private Sub cbExt_CheckedChanged(sender As Object, e As EventArgs) Handles cbExt.CheckedChanged
        dgFams.PerformLayout()
        dgFams.SuspendLayout()

        If Not cbExt.Checked Then
            If dgFams.Columns.Count > 4 Then
                For i As Integer = dgFams.Columns.Count - 1 To 4 Step -1
                    dgFams.Columns(i).Visible = False
                Next
            End If
        Else
            If dgFams.Columns.Count = 4 Then
                dgFams.Columns.Add("colBuiltTimeStamp", "Build Time Stamp")
                dgFams.Columns.Add("CentralFilePath", "Central File Path")
                dgFams.Columns.Add("DocType", "Document Type")
                dgFams.Columns.Add("IsCentralFile", "Is Central File")
                dgFams.Columns.Add("IsLocalWorkingFile", "Is Local Working File")
                dgFams.Columns.Add("LastSavedpath", "Last Save Path")
                dgFams.Columns.Add("OpenWorksetDefault", "Open Workset Default")
                dgFams.Columns.Add("Platform", "Platform")
                dgFams.Columns.Add("Product", "Product")
                dgFams.Columns.Add("UserName", "User Name")
                dgFams.Columns.Add("WorkSharing", "Worksharing")
                dgFams.Columns.Add("RevitLTFile", "Revit LT File")
                dgFams.Columns.Add("CentralModelID", "Central Model ID")
                dgFams.Columns.Add("Locale", "Locale when saved")
                For i As Integer = 4 To dgFams.Columns.Count - 1
                    dgFams.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
                Next
            Else
                For i As Integer = dgFams.Columns.Count - 1 To 4 Step -1
                    dgFams.Columns(i).Visible = True
                Next
            End If
        End If
        dgFams.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Copies the grid into a string array and lets the user choose an Excel file. If the dialog
    ''' returns Nothing, nothing happens. Otherwise the chosen folder and name are remembered, the
    ''' file is written and selected in the file browser, and the settings are stored.
    ''' </summary>
    Private Sub cmdExport_Click(sender As Object, e As EventArgs) Handles cmsExport.Click, cmdExport.Click
        Dim setString As String(,) = Nothing

        setString = dataGridViewtoStringArray(dgFams, False, False, False)
        Dim exportFN As String = browseForExcelFile(exportFile, exportDir, False, "File to export to", True, False, False)

        If exportFN IsNot Nothing Then
            exportDir = getFileNameOrPath(exportFN, True)
            exportFile = getFileNameOrPath(exportFN, False)
            ExcelWrite(exportFN, setString, Nothing, True, False, False, Nothing, False, False, True, Nothing, False, False, ":")
            ArExplorerSelFile(exportFN, 0)
            Call setvars(True)
        End If
    End Sub

    ''' <summary>
    ''' Only checks whether the file of saved selection indexes exists; nothing is restored from it.
    ''' </summary>
    Private Sub RevitFileVersionForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If System.IO.File.Exists(selectedRowsFile) Then
        End If
    End Sub
End Class
