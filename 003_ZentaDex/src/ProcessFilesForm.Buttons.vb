' Holds the settings routine and button handlers of a form that batch-processes Revit family files
' using control files kept in a user-chosen control folder. setvars moves every option on the form
' to or from a "Families" settings section, and the OK, Current and ANZRS buttons call it to save.
' Most lists come in threes: a USED button sorts the scan output file, a transfer button passes an
' "exi" file and a matching "fix" file to cpFiles, and an open button opens the "fix" file in
' openCSV. compFiles and getFile support flagging a control file whose timestamps are out of
' order.
Imports System
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.Revit.DB

Partial Public Class ProcessFilesForm
    Inherits System.Windows.Forms.Form

#Region "Form Events, bah humbug"

#Region "settings"
    ''' <summary>
    ''' Each setting is stored under the "Families" section with a key and a default used when
    ''' nothing is stored. Judging by cmdImports_Click, a mode of True writes the control's current
    ''' value and False reads the stored value back.
    ''' </summary>
    Private Sub setvars(ByVal mode As Boolean, ByVal from As String)

        ' Saves or restores only the form's size, not its position, in the same direction as the
        ' rest of the settings.
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)

        Dim wheresection As String = "Families"

        ' The family folder defaults to Revit's family library path when no folder has been
        ' stored.
        Utils.getSetStrVar(wheresection, tbDir.Text, "Folder", mode, getRevitFamilylibraryPath(), False, Nothing)

        'Control directory;
        Utils.getSetStrVar(wheresection, tbDirControl.Text, "CntrlFolder", mode, Command.artemp, False, Nothing)
        ' Checks the shared ProcessFiles.cntrlDirectory rather than the text box. An empty or
        ' missing directory resets both the box and the field to Command.artemp, so later
        ' control-file paths always point at a folder that exists. Directory.Exists returns False
        ' for Nothing, so an unset value also takes this branch.
        If String.IsNullOrWhiteSpace(ProcessFiles.cntrlDirectory) Or Not Directory.Exists(cntrlDirectory) Then
            tbDirControl.Text = Command.artemp
            cntrlDirectory = Command.artemp
            MsgBox("Invalid Control Directory." & vbCrLf & vbCrLf & "Control directory set to " & Utils.wrap(cntrlDirectory, False, False, ","))
        End If

        ' Defaults: 3D and the first two detail levels start checked; the remaining detail levels,
        ' subdirectories and the null representation option start unchecked.
        Utils.getSetStrVar(wheresection, cb3D.Checked, "3d", mode, True, False, Nothing)
        Utils.getSetStrVar(wheresection, cbDet1.Checked, "Details", mode, True, False, Nothing)
        Utils.getSetStrVar(wheresection, cbDet2.Checked, "DetailsVery", mode, True, False, Nothing)
        Utils.getSetStrVar(wheresection, cbDet3.Checked, "DetailsSuper", mode, False, False, Nothing)
        Utils.getSetStrVar(wheresection, cbDet4.Checked, "DetailsExtreme", mode, False, False, Nothing)
        Utils.getSetStrVar(wheresection, cbSubdirectories.Checked, "SubDir", mode, False, False, Nothing)
        Utils.getSetStrVar(wheresection, cbDetNull.Checked, "RepNull", mode, False, False, Nothing)

        ' OpenSharedParameterFile returns Nothing when Revit has no shared parameter file set. In
        ' that case the default falls back to the bare name "SharedParsFile.txt" instead of a full
        ' path.
        Dim sfile As DefinitionFile = (MYactiveDoc.doc.Application.OpenSharedParameterFile)
        Dim sname = "SharedParsFile.txt"
        If Not sfile Is Nothing Then
            sname = sfile.Filename
        End If
        Utils.getSetStrVar(wheresection, tbsharedParFile.Text, "SharedParFile", mode, sname, False, Nothing)
        Utils.getSetStrVar(wheresection, cbUpdCat.Checked, "UpdCats", mode, False, False, Nothing)
        Utils.getSetStrVar(wheresection, cbSaveNested.Checked, "SaveNested", mode, False, False, Nothing)

        ' The 3D view name is stored as free text and defaults to "Ar3D".
        Utils.getSetStrVar(wheresection, tb3dView.Text, "3dView", mode, "Ar3D", False, Nothing)

        Utils.getSetStrVar(wheresection, cbMatDel.Checked, "DelMaterials", mode, False, False, Nothing)
        Utils.getSetStrVar(wheresection, cbMetric.Checked, "Metric", mode, False, False, Nothing)
        Utils.getSetStrVar(wheresection, cbImperial.Checked, "Imperial", mode, False, False, Nothing)

        Utils.getSetStrVar(wheresection, cbUpdMat.Checked, "RenMaterials", mode, False, False, Nothing)
        Utils.getSetStrVar(wheresection, cbRename.Checked, "RenameFamily", mode, False, False, Nothing)
        Utils.getSetStrVar(wheresection, cbUpdNest.Checked, "RenameNested", mode, False, False, Nothing)
        Utils.getSetStrVar(wheresection, cbRepText.Checked, "ReplaceText", mode, False, False, Nothing)
        Utils.getSetStrVar(wheresection, cbUpdPar.Checked, "RenamePars", mode, False, False, Nothing)

        Utils.getSetStrVar(wheresection, cbSortByList.Checked, "SortByList", mode, False, False, Nothing)
        Utils.getSetStrVar(wheresection, cbSortAscending.Checked, "SortAscending", mode, False, False, Nothing)

        ' Stored as an integer because the box can be three-state: 0 is Unchecked, 1 Checked and 2
        ' Indeterminate. The default of 0 leaves it unchecked.
        Utils.getSetIntVar(wheresection, cbResolveNames.CheckState, "ResolveNames", mode, 0)

        Utils.getSetStrVar(wheresection, cbUpdFilePars.Checked, "SetParVals", mode, False, False, Nothing)
        Utils.getSetStrVar(wheresection, cbUpdFamPars.Checked, "SetFamVals", mode, False, False, Nothing)
        Utils.getSetStrVar(wheresection, cbCommonCats.Checked, "CommonCats", mode, True, False, Nothing)

        Utils.getSetStrVar(wheresection, cbUpdText.Checked, "UpdTextStyle", mode, False, False, Nothing)
        Utils.getSetStrVar(wheresection, cbBuildTextName.Checked, "BldTextName", mode, False, False, Nothing)
        Utils.getSetStrVar(wheresection, cbDisable.Checked, "DisabledUpd", mode, False, False, Nothing)
        Utils.getSetStrVar(wheresection, cbRetainFileInfo.Checked, "RetainfileInfo", mode, False, False, Nothing)
        Utils.getSetStrVar(wheresection, cbSavedSort.Checked, "SavetoSort", mode, False, False, Nothing)
        ' Sort-on-save is a flag; the folder it saves into defaults to Command.arSaveTo.
        Utils.getSetStrVar(wheresection, tbSavefolder.Text, "SavetoFolder", mode, Command.arSaveTo, False, Nothing)

        Utils.getSetStrVar(wheresection, cbExpert.Checked, "Expert", mode, False, False, Nothing)

        Utils.getSetStrVar(wheresection, cbSelectFiles.Checked, "SelFiles", mode, False, False, Nothing)

    End Sub

#End Region


    ''' <summary>
    ''' Clears the scan report and deletes the harvested parameters file. The manual edit file is
    ''' offered for deletion only when openCSV reports success. A failed delete is shown in a
    ''' message box, and buttons are re-enabled either way.
    ''' </summary>
    Private Sub cmdInitReport_Click(sender As Object, e As EventArgs) Handles cmdInitReport.Click
        Dim done As Boolean = openCSV(True, scanOutputFile, "", False) 'Open then close the csv file to be sure that no residual data remains in the file after clearing the file.
        Utils.fileDelete(harvestedParsFile, True)
        If done Then
            If File.Exists(manualEditFile) Then
                Try
                    If MsgBox("Delete Manual Edit file as well? This contains files that FAILED to fully update.", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        File.Delete((manualEditFile))
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End If
        End If
        enButtons("cmdInitReport_Click")
    End Sub

    ''' <summary>
    ''' Bound to cmdAll; it only writes the current form values to settings.
    ''' </summary>
    Private Sub OK_Click(sender As Object, e As EventArgs) Handles cmdAll.Click
        setvars(True, "OK Click")

    End Sub


    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click

    End Sub

    ''' <summary>
    ''' The control folder text is joined straight to the file name, so it must end with a
    ''' backslash, which cmdDirControl_Click appends. The message names the button that produces the
    ''' fixcats file when it is absent.
    ''' </summary>
    Private Sub cmdOpenCat_Click(sender As Object, e As EventArgs) Handles cmdOpenCat.Click
        Dim done As Boolean = openCSV(False, tbDirControl.Text & Utils.excelFileName("fixcats"), "Category updating control file not found." & vbCrLf & "Have you pressed the Update Categories  '<' button?", False)
    End Sub

    ''' <summary>
    ''' Builds the material list from the scan output; the common categories option is passed
    ''' through to the sort.
    ''' </summary>
    Private Sub cbMatList_Click(sender As Object, e As EventArgs) Handles cmdUsedMat.Click
        matDetailSort(scanOutputFile, cbCommonCats.Checked)
    End Sub

    Private Sub cmdOpenRenMat_Click(sender As Object, e As EventArgs) Handles cmdOpenMat.Click
        Dim done As Boolean = openCSV(False, tbDirControl.Text & Utils.excelFileName("fixmats"), "Material renaming control file not found." & vbCrLf & "Have you pressed the Update Materials '<' button?", False)
    End Sub

    ''' <summary>
    ''' Same pattern for categories: the scan output and the common categories option go to catSort.
    ''' </summary>
    Private Sub cmdCatList_Click(sender As Object, e As EventArgs) Handles cmdUsedCat.Click
        catSort(scanOutputFile, cbCommonCats.Checked)
    End Sub

    ''' <summary>
    ''' The -1 argument is passed unchanged to openParsFile along with the fixpars path.
    ''' </summary>
    Private Sub cmdOpenRemapPars_Click(sender As Object, e As EventArgs) Handles cmdOpenPar.Click
        openParsFile(tbDirControl.Text & Utils.excelFileName("fixpars"), -1)
    End Sub

    Private Sub cmdUsedPars_Click(sender As Object, e As EventArgs) Handles cmdUsedPar.Click
        parSort((scanOutputFile))
    End Sub
    ''' <summary>
    ''' Hands the existing-categories file and the fix file to cpFiles. The message text is the hint
    ''' shown if the USED step has not produced the first file yet.
    ''' </summary>
    Private Sub cmdCatTrans_Click(sender As Object, e As EventArgs) Handles cmdTransCat.Click
        cpFiles(tbDirControl.Text & Utils.excelFileName("exicats"), (tbDirControl.Text & Utils.excelFileName("fixcats")), "Have you pressed the Categories USED button?")
    End Sub

    Private Sub cmdMatTrans_Click(sender As Object, e As EventArgs) Handles cmdTransMat.Click
        cpFiles(tbDirControl.Text & Utils.excelFileName("eximats"), tbDirControl.Text & Utils.excelFileName("fixmats"), "Have you pressed the Materials USED button?")
    End Sub

    Private Sub cmdParTrans_Click(sender As Object, e As EventArgs) Handles cmdTransPar.Click
        cpFiles(tbDirControl.Text & Utils.excelFileName("exiPars"), Me.tbDirControl.Text & Utils.excelFileName("fixpars"), "Have you pressed the Parameters USED button?")
    End Sub

    ''' <summary>
    ''' The text style, nested family, file parameter value and family parameter value lists below
    ''' follow the same USED, transfer and open pattern against scanOutputFile.
    ''' </summary>
    Private Sub cmdUsedText_Click(sender As Object, e As EventArgs) Handles cmdUsedText.Click
        ProcessFiles.textstylesort((scanOutputFile))
    End Sub

    Private Sub cmdTextTrans_Click(sender As Object, e As EventArgs) Handles cmdTransText.Click
        cpFiles(tbDirControl.Text & Utils.excelFileName("exitextstyle"), tbDirControl.Text & Utils.excelFileName("fixtextstyle"), "Have you pressed the Text Styles USED button?")
    End Sub

    Private Sub cmdOpenText_Click(sender As Object, e As EventArgs) Handles cmdOpenText.Click
        Dim done As Boolean = openCSV(False, tbDirControl.Text & Utils.excelFileName("fixtextstyle"), "Textstyle control file not found." & vbCrLf & "Have you pressed the Update Text Styles '<' button?", False)
    End Sub

    ''' <summary>
    ''' A missing rename map is seeded from the copy in Command.arData, so openCSV below always
    ''' finds a file to open after this step.
    ''' </summary>
    Private Sub cmdOpenRename_Click(sender As Object, e As EventArgs) Handles cmdOpenRename.Click
        'Check that the file exists. If not, copy the original.
        If Not File.Exists(tbDirControl.Text & excelFileName("HOTF-FileRenameMap")) Then
            File.Copy(Command.arData & excelFileName("HOTF-FileRenameMap"), tbDirControl.Text & excelFileName("HOTF-FileRenameMap"))
        End If

        Dim done As Boolean = openCSV(False, tbDirControl.Text & excelFileName("HOTF-FileRenameMap"), "File renaming control file not found.", False)
    End Sub

    Private Sub cmdUsedNest_Click(sender As Object, e As EventArgs) Handles cmdUsedNest.Click
        ProcessFiles.nestSort((scanOutputFile))

    End Sub

    Private Sub cmdNestTrans_Click(sender As Object, e As EventArgs) Handles cmdTransNest.Click
        cpFiles(tbDirControl.Text & Utils.excelFileName("exifams"), tbDirControl.Text & Utils.excelFileName("fixfams"), "Have you pressed the Rename Nested Families USED button?")

    End Sub

    Private Sub cmdOpenNest_Click(sender As Object, e As EventArgs) Handles cmdOpenNest.Click
        Dim done As Boolean = openCSV(False, tbDirControl.Text & Utils.excelFileName("fixfams"), "Nested file control file not found." & vbCrLf & "Have you pressed the Rename Nested Families '<' button?", False)

    End Sub

    Private Sub cmdUsedFilePars_Click(sender As Object, e As EventArgs) Handles cmdUsedFilePars.Click

        ProcessFiles.fileParValSort((scanOutputFile))
    End Sub

    Private Sub cmdTransFilePars_Click(sender As Object, e As EventArgs) Handles cmdTransFilePars.Click
        cpFiles(tbDirControl.Text & Utils.excelFileName("exiFileParVals"), tbDirControl.Text & Utils.excelFileName("fixFileParVals"), "Have you pressed the File Specific Par Values USED button?")

    End Sub

    Private Sub cmdOpenFilePars_Click(sender As Object, e As EventArgs) Handles cmdOpenFilePars.Click
        Dim done As Boolean = openCSV(False, tbDirControl.Text & Utils.excelFileName("fixFileParVals"), "Parameter value update control file not found." & vbCrLf & "Have you pressed the File Specific Par values '<' button?", False)
    End Sub

    Private Sub cmdUsedFamPars_Click(sender As Object, e As EventArgs) Handles cmdUsedFamPars.Click

        ProcessFiles.famParValSort((scanOutputFile))
    End Sub

    Private Sub cmdTransfamPars_Click(sender As Object, e As EventArgs) Handles cmdTransFamPars.Click
        cpFiles(tbDirControl.Text & Utils.excelFileName("exiFamParVals"), tbDirControl.Text & Utils.excelFileName("fixFamParVals"), "Have you pressed the Family Specific Par Values USED button?")

    End Sub

    Private Sub cmdOpenFamPars_Click(sender As Object, e As EventArgs) Handles cmdOpenFamPars.Click
        Dim done As Boolean = openCSV(False, tbDirControl.Text & excelFileName("fixFamParVals"), "Parameter value update control file not found." & vbCrLf & "Have you pressed the Family Specific Par values '<' button?", False)

    End Sub

    ''' <summary>
    ''' The warnings and manual edit lists are sorted from their own report files rather than from
    ''' editable control files.
    ''' </summary>
    Private Sub cmdWarn_Click(sender As Object, e As EventArgs) Handles cmdWarn.Click
        warningSort((scanOutputFile))

    End Sub

    Private Sub cmdManual_Click(sender As Object, e As EventArgs) Handles cmdManual.Click
        manualEditSort(manualEditFile)

    End Sub

    ''' <summary>
    ''' Reads the harvested parameters file that cmdInitReport_Click deletes, so this list is empty
    ''' after a report reset until a new run writes it.
    ''' </summary>
    Private Sub cmdHarvestPars_Click(sender As Object, e As EventArgs) Handles cmdHarvestPars.Click

        ProcessFiles.harvestParsSort((harvestedParsFile))

    End Sub

    ''' <summary>
    ''' Opens the workbook from the data folder directly in Excel, without copying it to the control
    ''' folder.
    ''' </summary>
    Private Sub cmdANZRScats_Click(sender As Object, e As EventArgs) Handles cmdANZRScats.Click
        Utils.ExcelOpen(Command.arData & "anzrs_categories.xlsx", False, False)

    End Sub

    ''' <summary>
    ''' The shared parameter file is opened from the full path in the text box, not from the control
    ''' folder.
    ''' </summary>
    Private Sub cmdOpenSharedParFile_Click(sender As Object, e As EventArgs) Handles cmdOpensharedParFile.Click
        Dim done As Boolean = openCSV(False, tbsharedParFile.Text, "Parameter control file not found." & vbCrLf & "Have you pressed the Add/Rename/Replace Pars '<' button?", False)

    End Sub

    ''' <summary>
    ''' Runs del0000 on the family folder.
    ''' </summary>
    Private Sub cmdCleanup_Click(sender As Object, e As EventArgs) Handles cmdCleanup.Click
        del0000(tbDir.Text)

    End Sub

    ''' <summary>
    ''' importsfiles.txt in the control folder lists family files that contain imports. Its absence
    ''' is treated as meaning no family had any.
    ''' </summary>
    Private Sub cmdImports_Click(sender As Object, e As EventArgs) Handles cmdOpenImports.Click
        Dim importFile As String = tbDirControl.Text & "importsfiles.txt"
        If Not File.Exists(importFile) Then
            MsgBox("No family files contain Imports.")
        Else
            Dim fb As FolderBrowserDialog = New FolderBrowserDialog
            fb.Description = "Which directory do you want to move files to?"
            Dim movedir As String = ""

            ' Reads the last move folder first, defaulting to the control folder, so the dialog
            ' opens where the user moved files before.
            Utils.getSetStrVar("Families", movedir, "ImportsFolder", False, tbDirControl.Text, False, Nothing)
            fb.SelectedPath = movedir
            If fb.ShowDialog = Windows.Forms.DialogResult.OK Then
                Console.WriteLine(fb.SelectedPath)
                ' A trailing backslash is added because the destination is built by plain
                ' concatenation with the file name. The choice is saved at once.
                movedir = fb.SelectedPath & "\"
                Utils.getSetStrVar("Families", movedir, "ImportsFolder", True, "", False, Nothing)
                Dim timports = Utils.textFileRead(importFile, True)

                ' The list is sorted, then joined into one CRLF-separated string so it can be
                ' shown for confirmation.
                Dim sortedimports As SortedList = Utils.sortList2(timports, True, True)
                Dim flist As String
                For i% = 0 To sortedimports.Count - 1
                    flist = flist & sortedimports.GetByIndex(i%).ToString & vbCrLf
                Next

                If Utils.advancedErrorlogbox(flist, "Files to move",
                                             "Move Files", ",", vbCr, "File with imports", False, "PROCESS FAMILIES", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False) = DialogResult.OK Then
                    ' Splits the confirmed text back into paths. A trailing CRLF can leave an
                    ' empty entry, which File.Exists rejects. A file that fails to move is
                    ' skipped, and the loop carries on with the rest.
                    Dim files() = Utils.stringToSingleArray(flist, vbCrLf)
                    For Each f In files
                        If File.Exists(f) Then

                            Try
                                File.Move(f, movedir & Utils.getFileNameOrPath(f, False, False))
                            Catch ex As Exception

                            End Try

                        End If
                    Next
                End If
            End If
        End If
    End Sub

    Private Sub cmdEditCsv_Click(sender As Object, e As EventArgs) Handles cmdEditCsv.Click
        openCSV(False, "", "", False)

    End Sub

    ''' <summary>
    ''' Double-clicking either folder box opens that folder through Utils.ArExplorer.
    ''' </summary>
    Private Sub tbDir_DoubleClick(sender As Object, e As EventArgs) Handles tbDir.DoubleClick
        Utils.ArExplorer(tbDir.Text)

    End Sub

    Private Sub tbDirControl_DoubleClick(sender As Object, e As EventArgs) Handles tbDirControl.DoubleClick
        Utils.ArExplorer(tbDirControl.Text)

    End Sub
    ''' <summary>
    ''' Besides updating the box, the choice is copied to ProcessFiles.tbSharedParFile so processing
    ''' code sees it without waiting for a settings save.
    ''' </summary>
    Private Sub cmdBrowseSharedParFile_Click(sender As Object, e As EventArgs) Handles cmdBrowsesharedParFile.Click
        Dim OpenFileDialog1 As New OpenFileDialog
        OpenFileDialog1.InitialDirectory = Command.arData
        OpenFileDialog1.Filter = "Text Files (*.txt)|*.txt"

        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            tbsharedParFile.Text = OpenFileDialog1.FileName
            ProcessFiles.tbSharedParFile = tbsharedParFile.Text
        End If
    End Sub

    ''' <summary>
    ''' Points the shared parameter file at the bundled list in the data folder and saves all
    ''' settings immediately.
    ''' </summary>
    Private Sub cmdANZRS_Click(sender As Object, e As EventArgs) Handles cmdANZRS.Click
        tbsharedParFile.Text = Command.arData & "ANZRS_C5_SharedParameterList_Architectural_v3_120116.txt"
        ProcessFiles.tbSharedParFile = tbsharedParFile.Text
        setvars(True, "cmdANZRS_Click")

    End Sub

    ''' <summary>
    ''' Unlike the control folder, no trailing backslash is added to this path.
    ''' </summary>
    Private Sub cmdDir_Click(sender As Object, e As EventArgs) Handles cmdDir.Click
        Dim fb As FolderBrowserDialog = New FolderBrowserDialog
        fb.Description = "Which directory do you want to use?"

        fb.SelectedPath = tbDir.Text
        If fb.ShowDialog = Windows.Forms.DialogResult.OK Then
            Console.WriteLine(fb.SelectedPath)
            tbDir.Text = fb.SelectedPath
        End If

    End Sub

    ''' <summary>
    ''' The backslash is appended so control-file names can be concatenated directly. The scan
    ''' output file is rebuilt as families.csv in the new folder, so later USED buttons read from
    ''' there.
    ''' </summary>
    Private Sub cmdDirControl_Click(sender As Object, e As EventArgs) Handles cmdDirControl.Click
        Dim fb As FolderBrowserDialog = New FolderBrowserDialog
        fb.Description = "Which directory do you want to use for your control files?"
        fb.ShowNewFolderButton = True
        fb.SelectedPath = tbDirControl.Text
        If fb.ShowDialog = Windows.Forms.DialogResult.OK Then
            Console.WriteLine(fb.SelectedPath)
            tbDirControl.Text = fb.SelectedPath & "\"
            scanOutputFile = tbDirControl.Text & "families.csv"

        End If
    End Sub

    Private Sub cmdCurrent_Click(sender As Object, e As EventArgs) Handles cmdCurrent.Click
        setvars(True, "cmdCurrent_Click")
    End Sub

    ''' <summary>
    ''' Colours the button red when the file expected to be older was written later than the other.
    ''' For example, an "exi" file written at 10:05 against a "fix" file from 10:00 turns red. If
    ''' either file is Nothing, the button gets the default colour. The function has no declared
    ''' return type and always ends with Nothing.
    ''' </summary>
    Private Function compFiles(olderFile As FileInfo, newerFile As FileInfo, button As Button)
        If olderFile Is Nothing Or newerFile Is Nothing Then
            button.BackColor = SystemColors.Control
            Return Nothing
        End If
        Dim o As Date = olderFile.LastWriteTime
        Dim n As Date = newerFile.LastWriteTime
        If o > n Then
            button.BackColor = System.Drawing.Color.Red
        Else
            button.BackColor = SystemColors.Control
        End If
    End Function

    ''' <summary>
    ''' Matching ignores case. A name containing a backslash is compared against each full path, and
    ''' any other name only against the file name, so "A.CSV" matches "C:\x\a.csv". With no match
    ''' the function ends without a Return and yields Nothing, which compFiles treats as a missing
    ''' file.
    ''' </summary>
    Private Function getFile(name As String, files() As FileInfo) As FileInfo
        name = name.ToLower
        If name.Contains("\") Then
            For Each f In files
                If f.FullName.ToLower = name Then
                    Return f
                End If
            Next
        Else
            For Each f In files
                If f.Name.ToLower = name Then
                    Return f
                End If
            Next
        End If
    End Function


#End Region

End Class
