' Keeps the batch-processing form's buttons and option checkboxes consistent with the files in the
' control folder and with the expert, disable and update-list checkboxes. enButtons is the central
' refresh. In expert mode it enables everything; otherwise it lists the control folder once and
' turns each workbook pair's buttons on or off. Folder changes, the expert toggle, the form being
' shown and successful copies all call enButtons. The refresh then re-runs
' cbDisable_CheckedChanged and cbUpdFilePars_CheckedChanged with Nothing arguments, so their rules
' are applied last and can override the file-based enables. The file also deletes numbered family
' copies and copies or appends one workbook into another.
Imports System.IO
Partial Public Class ProcessFilesForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lets enButtons re-run itself on the UI thread through Me.Invoke when it is called from
    ''' another thread.
    ''' </summary>
    Public Delegate Sub enableButtonsCallback()
    ''' <summary>
    ''' Returns False in expert mode or when the control folder is missing. Otherwise it returns
    ''' Nothing, which becomes False for a Boolean, so callers always get False. The from argument
    ''' is not read by the code below.
    ''' </summary>
    Private Function enButtons(Optional from As String = "") As Boolean
        'used to enable all buttons when expert is selected
        If cbExpert.Checked Then
            ' Me.Controls holds only the form's direct children, so the controls inside the three
            ' group boxes need the separate loops that follow.
            For Each ctrl As Control In Me.Controls
                ctrl.Enabled = True ' Enable the control
                ' Every control is first reset to the Control colour, and text boxes are then
                ' switched to Window, so the TextBox check must stay after this line.
                ctrl.BackColor = SystemColors.Control  ' Reset the background color
                ' Optionally, reset other properties affected by disabling
                If ctrl.GetType = GetType(TextBox) Then
                    ctrl.BackColor = SystemColors.Window  ' Reset the background color
                End If
            Next
            For Each ctrl As Control In gbAdvanced.Controls
                ctrl.Enabled = True ' Enable the control
                ' In the advanced and simple groups, controls whose name contains "seed" in any
                ' case keep their current background colour; only text boxes among them are still
                ' recoloured.
                If Not ctrl.Name.ToLower.Contains("seed") Then
                    ctrl.BackColor = SystemColors.Control  ' Reset the background color
                End If
                ' Optionally, reset other properties affected by disabling
                If ctrl.GetType = GetType(TextBox) Then
                    ctrl.BackColor = SystemColors.Window  ' Reset the background color
                End If
            Next
            For Each ctrl As Control In gbSimple.Controls
                ctrl.Enabled = True ' Enable the control
                If Not ctrl.Name.ToLower.Contains("seed") Then
                    ctrl.BackColor = SystemColors.Control  ' Reset the background color
                End If
                ' Optionally, reset other properties affected by disabling
                If ctrl.GetType = GetType(TextBox) Then
                    ctrl.BackColor = SystemColors.Window  ' Reset the background color
                End If
            Next
            For Each ctrl As Control In gbFile.Controls
                ctrl.Enabled = True ' Enable the control
                ctrl.BackColor = SystemColors.Control  ' Reset the background color
                ' Optionally, reset other properties affected by disabling
                If ctrl.GetType = GetType(TextBox) Then
                    ctrl.BackColor = SystemColors.Window  ' Reset the background color
                End If
            Next
            ' These run after the blanket enable so the disable and update-list rules can switch
            ' group boxes and detail checkboxes off again.
            cbDisable_CheckedChanged(Nothing, Nothing)
            cbUpdFilePars_CheckedChanged(Nothing, Nothing)
            Return False
        End If
        ' cmdOpenCat is used only to test the thread. Invoke blocks until the UI-thread run
        ' finishes, and this call then falls through to Return Nothing.
        If cmdOpenCat.InvokeRequired Then
            Dim d As New enableButtonsCallback(Sub()
                                                   enButtons()
                                               End Sub)
            Me.Invoke(d)
        Else
            ' Applied first so the group-box states are set before the per-file enables below
            ' adjust individual controls.
            cbDisable_CheckedChanged(Nothing, Nothing)
            ' Clearing the text raises tbDirControl_TextChanged, which does nothing because an
            ' empty path does not exist.
            If Not Directory.Exists(tbDirControl.Text) Then
                tbDirControl.Text = ""
                Return False
            End If
            Dim dinfo As New DirectoryInfo(tbDirControl.Text)
            Dim srchopt As SearchOption = SearchOption.TopDirectoryOnly
            ' Only the top level of the control folder is listed; getFile is checked against this
            ' one listing for every workbook below.
            Dim fils = dinfo.GetFiles("*.*", srchopt)

            ' The plain concatenation assumes the folder text already ends with a separator, as
            ' tbDirControl_TextChanged arranges before it calls here.
            manualEditFile = tbDirControl.Text & "manualEdit.txt"
            If Not getFile(manualEditFile, fils) Is Nothing Then
                cmdManual.Enabled = File.Exists(manualEditFile)
                cmdManual.BackColor = Color.LightGreen
            Else
                cmdManual.Enabled = False
                cmdManual.BackColor = SystemColors.Control
            End If

            ' harvestedParsFile is not tied to this folder listing, so it is tested directly on
            ' disk.
            If File.Exists(harvestedParsFile) Then
                cmdHarvestPars.Enabled = True
            Else
                cmdHarvestPars.Enabled = False
            End If

            Dim checkfile As String

            checkfile = tbDirControl.Text & "importsfiles.txt"
            cmdOpenImports.Enabled = File.Exists(checkfile)

            ' scanOutputFile is families.csv in the control folder, set in
            ' tbDirControl_TextChanged; every report and edit button depends on that one file.
            Dim explist As String = scanOutputFile
            Dim ok As Boolean = File.Exists(explist)
            cmdInitReport.Enabled = ok
            cmdEditCsv.Enabled = ok
            cmdWarn.Enabled = ok
            cmdUsedMat.Enabled = ok
            cmdUsedCat.Enabled = ok
            cmdUsedText.Enabled = ok
            cmdUsedNest.Enabled = ok
            cmdUsedPar.Enabled = ok
            cmdUsedFilePars.Enabled = ok
            cmdUsedFamPars.Enabled = ok

            'cats
            Dim excats As Boolean = Not getFile(excelFileName("exicats"), fils) Is Nothing
            ' Each section follows one pattern. The exi workbook enables the Trans button. The fix
            ' workbook enables the Open button and its update checkbox. compFiles gets both
            ' lookups, either of which may be Nothing, together with the Open button it adjusts.
            cmdTransCat.Enabled = excats
            Dim fixcats As Boolean = Not getFile(excelFileName("fixcats"), fils) Is Nothing
            cmdOpenCat.Enabled = fixcats
            cbUpdCat.Enabled = fixcats
            compFiles(getFile(excelFileName("exicats"), fils), getFile(excelFileName("fixcats"), fils), cmdOpenCat)

            'mats
            Dim exmats As Boolean = Not getFile(excelFileName("eximats"), fils) Is Nothing
            cmdTransMat.Enabled = exmats
            Dim fixmats As Boolean = Not getFile(excelFileName("fixmats"), fils) Is Nothing
            cmdOpenMat.Enabled = fixmats
            cbUpdMat.Enabled = fixmats
            compFiles(getFile(excelFileName("eximats"), fils), getFile(excelFileName("fixmats"), fils), cmdOpenMat)

            'text
            Dim exitext As Boolean = Not getFile(excelFileName("exitextstyle"), fils) Is Nothing
            cmdTransText.Enabled = exitext
            Dim fixText As Boolean = Not getFile(excelFileName("fixtextstyle"), fils) Is Nothing
            cmdOpenText.Enabled = fixText
            cbUpdText.Enabled = fixText
            compFiles(getFile(excelFileName("exitextstyle"), fils), getFile(excelFileName("fixtextstyle"), fils), cmdOpenText)

            'nest
            Dim exinest As Boolean = Not getFile(excelFileName("exifams"), fils) Is Nothing
            cmdTransNest.Enabled = exinest
            Dim fixnest As Boolean = Not getFile(excelFileName("fixfams"), fils) Is Nothing
            cmdOpenNest.Enabled = fixnest
            cbUpdNest.Enabled = fixnest
            ' The text-replacement checkbox is enabled by the families fix workbook here, but
            ' cbUpdFilePars_CheckedChanged only touches it when cmdOpenReplaceText is enabled.
            cbRepText.Enabled = fixnest
            compFiles(getFile(excelFileName("exifams"), fils), getFile(excelFileName("fixfams"), fils), cmdOpenNest)

            'Params
            Dim exipars As Boolean = Not getFile(excelFileName("exiPars"), fils) Is Nothing
            cmdTransPar.Enabled = exipars
            Dim fixpars As Boolean = Not getFile(excelFileName("fixpars"), fils) Is Nothing
            cmdOpenPar.Enabled = fixpars
            cbSortAscending.Enabled = fixpars
            cbSortByList.Enabled = fixpars
            ' Resolve Names also stays available without a fix parameter workbook when parameter
            ' updating is already checked.
            cbResolveNames.Enabled = fixpars Or cbUpdPar.Checked
            compFiles(getFile(excelFileName("exiPars"), fils), getFile(excelFileName("fixpars"), fils), cmdOpenPar)

            'FilePars
            Dim exipfv As Boolean = Not getFile(excelFileName("exiFileParVals"), fils) Is Nothing
            cmdTransFilePars.Enabled = exipfv
            Dim fixpfv As Boolean = Not getFile(excelFileName("fixFileParVals"), fils) Is Nothing
            cmdOpenFilePars.Enabled = fixpfv
            cbUpdFilePars.Enabled = fixpfv
            compFiles(getFile(excelFileName("exiFileParVals"), fils), getFile(excelFileName("fixFileParVals"), fils), cmdOpenFilePars)
            ' Single-family processing is only offered when the active document is a family
            ' document.
            cmdCurrent.Enabled = MYactiveDoc.doc.IsFamilyDocument
            ' Re-applied so that the update-list rule can disable the scan options and other
            ' update checkboxes after the enables set above.
            cbUpdFilePars_CheckedChanged(Nothing, Nothing)

            'FamPars
            Dim exifamPV As Boolean = Not getFile(excelFileName("exiFamParVals"), fils) Is Nothing
            cmdTransFamPars.Enabled = exifamPV
            Dim fixfamPV As Boolean = Not getFile(excelFileName("fixFamParVals"), fils) Is Nothing
            cmdOpenFamPars.Enabled = fixfamPV
            cbUpdFamPars.Enabled = fixfamPV
            compFiles(getFile(excelFileName("exiFamParVals"), fils), getFile(excelFileName("fixFamParVals"), fils), cmdOpenFamPars)
            cmdCurrent.Enabled = MYactiveDoc.doc.IsFamilyDocument
            cbUpdFilePars_CheckedChanged(Nothing, Nothing)

        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' The detail levels nest: Det1 is below Det2, which is below Det3. Checking Det2 forces Det1
    ''' on, and unchecking it clears the higher and related levels.
    ''' </summary>
    Private Sub cbDetailsVery_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbDet2.CheckedChanged
        If cbDet2.Checked Then
            cbDet1.Checked = True
        Else
            cbDet3.Checked = False
            cbDetNull.Checked = False
            cbDet4.Checked = False

        End If

    End Sub
    ''' <summary>
    ''' Unchecking Det1 clears Det2, and that change raises cbDetailsVery_CheckedChanged, so the
    ''' clearing cascades through the events.
    ''' </summary>
    Private Sub cbDetails_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbDet1.CheckedChanged
        If Not cbDet1.Checked Then
            'If canceling
            cbDet2.Checked = False
            cbDet3.Checked = False
            cbDetNull.Checked = False
            cbDet4.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Example: checking Det3 sets Det1 and then Det2, so all three end up checked.
    ''' </summary>
    Private Sub cbSuperDet_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbDet3.CheckedChanged
        If cbDet3.Checked Then
            cbDet1.Checked = True
            cbDet2.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Shared by both list-update checkboxes. clear is True only when neither is checked. When
    ''' either is checked, both turn green and stay enabled, and the scan-detail and other update
    ''' options are disabled.
    ''' </summary>
    Private Sub cbUpdFilePars_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbUpdFilePars.CheckedChanged, cbUpdFamPars.CheckedChanged
        Dim clear As Boolean = True
        If cbUpdFilePars.Checked Or cbUpdFamPars.Checked Then
            clear = False
            ' The caption that finally shows comes from cbDisable_CheckedChanged below, which sets
            ' cmdAll.Text on every path.
            cmdAll.Text = "Process List"
            cbUpdFilePars.BackColor = Color.Green
            cbUpdFamPars.BackColor = Color.Green
            cbUpdFilePars.Enabled = True
            cbUpdFamPars.Enabled = True
        Else
            cmdAll.Text = "Process All"
            cbUpdFilePars.BackColor = SystemColors.Control
            cbUpdFamPars.BackColor = SystemColors.Control
        End If
        cbDisable_CheckedChanged(Nothing, Nothing)
        ' Runs after cbDisable_CheckedChanged, so this line decides cmdCurrent's final state.
        cmdCurrent.Enabled = MYactiveDoc.doc.IsFamilyDocument
        cb3D.Enabled = clear
        cbCommonCats.Enabled = clear
        cbDet1.Enabled = clear
        cbDet2.Enabled = clear
        cbDet3.Enabled = clear
        cbDet4.Enabled = clear
        cbMatDel.Enabled = clear
        cbImperial.Enabled = clear
        cbMetric.Enabled = clear
        cbDetNull.Enabled = clear

        ' Each checkbox is changed only when its Open button is enabled. A checkbox left disabled
        ' for lack of its fix workbook therefore stays disabled when clear is True.
        If cmdOpenRename.Enabled Then cbRename.Enabled = clear
        cbSaveNested.Enabled = clear
        If cmdOpenMat.Enabled Then cbUpdMat.Enabled = clear
        If cmdOpenReplaceText.Enabled Then cbRepText.Enabled = clear
        If cmdOpenNest.Enabled Then cbUpdNest.Enabled = clear
        If cmdOpenPar.Enabled Then
            cbUpdPar.Enabled = clear
            cbSortByList.Enabled = clear
            cbSortAscending.Enabled = clear
        End If
        If cmdOpenCat.Enabled Then cbUpdCat.Enabled = clear
        If cmdOpenText.Enabled Then cbUpdText.Enabled = clear
    End Sub
    ''' <summary>
    ''' Checked means scan mode: the three option groups are disabled, detail levels are enabled and
    ''' the captions say Scan. Unchecked means process mode, where a checked list-update box
    ''' disables current-family processing and the detail levels.
    ''' </summary>
    Private Sub cbDisable_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbDisable.CheckedChanged
        Dim clear As Boolean = True
        If cbDisable.Checked Then
            ' clear is True on both branches until the update-list test below sets it False.
            clear = True
            cmdCurrent.Enabled = MYactiveDoc.doc.IsFamilyDocument
            cbDet1.Enabled = clear
            cbDet2.Enabled = clear
            cbDet3.Enabled = clear
            cbDet4.Enabled = clear
            cbDetNull.Enabled = clear
            cmdAll.Text = "Scan All"
            Me.ToolTip1.SetToolTip(Me.cmdAll, "Scan all families for information")
            cmdCurrent.Text = "Scan Current"
            Me.ToolTip1.SetToolTip(Me.cmdCurrent, "Scan current family for information")
            gbAdvanced.Enabled = False
            gbSimple.Enabled = False
            gbFile.Enabled = False
        Else
            gbAdvanced.Enabled = True
            gbSimple.Enabled = True
            gbFile.Enabled = True
            cmdAll.Text = "Process All"
            Me.ToolTip1.SetToolTip(Me.cmdAll, "Update all families")
            cmdCurrent.Text = "Process Current"
            Me.ToolTip1.SetToolTip(Me.cmdCurrent, "Update current family")

            If cbUpdFilePars.Checked Or cbUpdFamPars.Checked Then
                clear = False
                cmdCurrent.Enabled = clear
                cbDet1.Enabled = clear
                cbDet2.Enabled = clear
                cbDet3.Enabled = clear
                cbDet4.Enabled = clear
                cbDetNull.Enabled = clear
                cmdAll.Text = "Process List"
                Me.ToolTip1.SetToolTip(Me.cmdAll, "Process all families in control file")
            End If

        End If
    End Sub

    ''' <summary>
    ''' Saving nested families is offered only while category updating is checked.
    ''' </summary>
    Private Sub cbUpdCat_CheckedChanged(sender As System.Object, e As System.EventArgs)
        If Not cbUpdCat.Checked Then
            cbSaveNested.Enabled = False
        Else
            cbSaveNested.Enabled = True
        End If
    End Sub

    Private Sub tbsharedParFile_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbsharedParFile.TextChanged
        ' Copies the path into ProcessFiles on every text change, so partial typing is copied too.
        ProcessFiles.tbSharedParFile = tbsharedParFile.Text
    End Sub
    Private Sub tbDirControl_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbDirControl.TextChanged
        ' Adding the trailing separator changes Text and raises this handler again. The nested
        ' call then does the full refresh, and the outer call repeats the remaining steps.
        If Directory.Exists(tbDirControl.Text) Then
            tbDirControl.Text = addSlashtoFolder(tbDirControl.Text)
            cntrlDirectory = tbDirControl.Text
            scanOutputFile = tbDirControl.Text & "families.csv"

            'need to be in cntrlDirectory for excel stuff
            createWatchers()
            enButtons("dir Changed")
            cbDisable_CheckedChanged(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Expert mode removes the watchers. Leaving it creates them again before enButtons applies the
    ''' file-based rules.
    ''' </summary>
    Private Sub cbExpert_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbExpert.CheckedChanged
        If cbExpert.Checked Then
            removeWatchers()
        Else
            createWatchers()
        End If
        enButtons("Expert changed")
    End Sub

    ''' <summary>
    ''' Deletes .rfa files whose upper-cased name matches "*.####.R??". For example DOOR.0003.RFA is
    ''' deleted, while DOOR.RFA and DOOR.03.RFA are kept because exactly four digits are required.
    ''' The function always returns True.
    ''' </summary>
    Private Function del0000(families As String) As Boolean
        Dim selDirectory As New DirectoryInfo(families)
        Dim searchOption As SearchOption
        If cbSubdirectories.Checked Then
            searchOption = SearchOption.AllDirectories
        Else
            searchOption = SearchOption.TopDirectoryOnly
        End If

        ' cbSubdirectories decides whether nested folders are searched.
        Dim files() As FileInfo : files = selDirectory.GetFiles("*.rfa", searchOption)
        ' An empty folder only gets a message box; no log is shown.
        If files.Length = 0 Then
            MsgBox("No family file exists in " & families & " folder.")
            Return True
        End If
        Dim delcount = 0
        Dim ay As String = ""
        For Each file As FileInfo In files
            If UCase(file.Name) Like "*.####.R??" Then
                If file.IsReadOnly Then
                    ' Each failure is wrapped in the "{" and "}" delimiters that are passed to
                    ' advancedErrorlogbox below.
                    ay &= "Unable to delete{" & file.FullName & "{is read only.}"
                Else
                    Try
                        file.Delete()
                        delcount += 1
                    Catch ex As Exception
                        ay &= "Unable to delete{" & file.FullName & "{" & ex.Message & "}"
                    End Try
                End If
            End If
        Next
        ' The count line is added even when nothing failed, so the log box appears after every run
        ' that found .rfa files.
        ay &= vbCrLf & "Deleted " & delcount.ToString & " files, from " & families

        advancedErrorlogbox(ay, "Deletion Failures", "OK", "{", "}", "Deleted files log", False, "PROCESS FAMILIES", False, 1.0, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
        Return True
    End Function
    ''' <summary>
    ''' Copies workbook f1 over f2. If f2 exists, the user chooses: Ok overwrites, Cancel appends
    ''' one chosen sheet of f1 to f2, and any other answer returns False. Success refreshes the
    ''' buttons through enButtons; a missing f1 shows addhelp.
    ''' </summary>
    Private Function cpFiles(ByVal f1 As String, ByVal f2 As String, Optional addhelp As String = "") As Boolean
        Dim exif As Boolean = IO.File.Exists(f1)
        If exif Then
            Dim fixf As Boolean = IO.File.Exists(f2)
            If fixf Then
                Dim res = getOverwriteMergeResponse(False)
                Select Case res
                    Case MsgBoxResult.Ok
                        Try
                            File.Copy(f1, f2, True)
                            MsgBox("Copied " & wrap(f1, False, False, ",") & " to " & wrap(f2, False, False, ","))
                            enButtons("cpFiles case1")
                            Return True
                        Catch ex As Exception
                            MsgBox(ex.Message)
                            Return False
                        End Try

                    Case MsgBoxResult.Cancel
                        ' A Nothing result, for example when no sheet is chosen, returns False
                        ' without changing f2.
                        Dim vals As String(,) = ExcelRead(f1, 0, 0, False, -1, "", False, False, False, False, "Select Sheet")
                        If Not vals Is Nothing Then
                            ExcelAddToVals(f2, vals, True)
                            MsgBox("Appended " & wrap(f1, False, False, ",") & " to " & wrap(f2, False, False, ","))
                            enButtons("cpFiles case2")
                            Return True
                        Else
                            Return False
                        End If

                    Case Else
                        Return False
                End Select

            Else
                Try
                    ' f2 does not exist on this path, so the overwrite flag only matters if it
                    ' appears in the meantime.
                    File.Copy(f1, f2, True)
                    MsgBox("Copied " & wrap(f1, False, False, ",") & " to " & wrap(f2, False, False, ","))
                    enButtons("cpfiles next")
                    Return True
                Catch ex As Exception
                    MsgBox(ex.Message)
                    Return False
                End Try
            End If
        Else
            MsgBox("File " & wrap(f1, False, False, ",") & " does not exist." & vbCrLf & addhelp)
            Return False
        End If

    End Function

    Private Sub ProcessFilesForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' setvars runs before the watchers created by createWatchers are removed.
        setvars(True, "Closing")
        removeWatchers()
    End Sub

    Private Sub ProcessFilesForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' The first button refresh happens once the form is visible.
        enButtons("processfilesform_shown")

    End Sub

    Private Sub cmdSortedSavefolder_Click(sender As Object, e As EventArgs) Handles cmdSortedSavefolder.Click
        tbSavefolder.Text = browseForFolder(tbSavefolder.Text, "Select the folder to be used", False)
    End Sub

    ''' <summary>
    ''' Despite its name, this handler is wired to DoubleClick and opens the folder in ArExplorer.
    ''' </summary>
    Private Sub tbSavefolder_TextChanged(sender As Object, e As EventArgs) Handles tbSavefolder.DoubleClick
        ArExplorer(tbSavefolder.Text)
    End Sub

    Private Sub tbDir_TextChanged(sender As Object, e As EventArgs) Handles tbDir.TextChanged
        ' Same pattern as the control folder: only an existing folder is normalised and stored in
        ' familyDir.
        If Directory.Exists(tbDir.Text) Then
            tbDir.Text = addSlashtoFolder(tbDir.Text)
            familyDir = tbDir.Text
        End If
    End Sub

    Private Sub cmdOpenReplaceText_Click(sender As Object, e As EventArgs) Handles cmdOpenReplaceText.Click
        ' The first time, the template replacetext.xlsx is copied from Command.arData under the
        ' fixtext name. An existing file is never overwritten.
        If Not File.Exists(tbDirControl.Text & excelFileName("fixtext")) Then
            File.Copy(Command.arData & "replacetext.xlsx", tbDirControl.Text & excelFileName("fixtext"))
        End If
        openCSV(False, tbDirControl.Text & excelFileName("fixtext"), "Text replacement file not found.", False)
    End Sub
    Private Sub cbResolveNames_CheckedChanged(sender As Object, e As EventArgs)
        ' The three states give three captions; Indeterminate is shown as "Resolve All".
        Select Case cbResolveNames.CheckState
            Case CheckState.Unchecked
                cbResolveNames.Text = "Resolve Names"
            Case CheckState.Checked
                cbResolveNames.Text = "Resolve Named"
            Case CheckState.Indeterminate
                cbResolveNames.Text = "Resolve All"
        End Select
    End Sub
    ''' <summary>
    ''' Metric and imperial are mutually exclusive. Click is used because setting Checked in code
    ''' does not raise Click, so the two handlers cannot trigger each other.
    ''' </summary>
    Private Sub cbMetric_CheckedChanged(sender As Object, e As EventArgs) Handles cbMetric.Click
        If cbImperial.Checked Then cbImperial.Checked = False
    End Sub
    Private Sub cbImperial_CheckedChanged(sender As Object, e As EventArgs) Handles cbImperial.Click
        If cbMetric.Checked Then cbMetric.Checked = False
    End Sub
    Private Sub cbUpdPar_CheckedChanged(sender As Object, e As EventArgs) Handles cbUpdPar.CheckedChanged
        ' enButtons may enable Resolve Names from the fix parameter workbook as well; whichever of
        ' the two runs later decides the state.
        If cbUpdPar.Checked Then
            cbResolveNames.Enabled = True
        Else
            cbResolveNames.Enabled = False
        End If
    End Sub

End Class
