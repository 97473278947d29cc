' Runs a batch script of keyword rows against Revit documents, taking the script from the string
' passed in or from a control file picked in a dialog. Each row's first cell is a keyword. Most
' rows only change settings held in locals that persist across rows, while update, set, view,
' export, save and compact rows also run the pending process step on the current document. After a
' timing row, every later row first waits for a start/stop window. Each step appends to a
' brace-delimited log that is written out and, on a normal finish, returned through logStr. Option
' Compare Text makes the string comparisons, Select Case matches and Like filters below
' case-insensitive.
Option Compare Text
#Region "Namespaces"
Imports System.Drawing
Imports System.Windows.Forms
Imports Autodesk.Revit
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports BIM.IFC.Export.UI
Imports BIM.IFC.Export.UI.ControlFileReader
Imports System.Collections.generic
Imports System.Diagnostics
Imports System.IO
Imports System.Math
Imports ZentaDex.ConvertValue
Imports ZentaDex.Utils
Imports ZentaDex.MCommon
Imports ZentaDex.ExtensionMethods
#End Region 'Namespaces

Partial Public Class outofhours
    Implements IExternalCommand


    ''' <summary>
    ''' A controlString of Nothing shows the out-of-hours form and reads the script from the control
    ''' file named there; Cancel leaves at once with the default False. The result stays False
    ''' unless a kill or quit row was seen, in which case it reports whether the Revit shutdown
    ''' helper was still running after its timeout.
    ''' </summary>
    Public Shared Function processScript(Optional controlString As String = Nothing, Optional ByRef logStr As String = "") As Boolean
        ' The raw script is logged before parsing, so the input is on record even if anything
        ' later throws.
        writelog("Outofhours / processScript - Called with: " & vbCrLf & controlString, "", False, False, False, False, False, False)
        ' Batch mode stays on for the whole run. It is cleared at the end only when no kill was
        ' requested, and the Cancel path clears it before leaving.
        Command.batchMode = True
        ' Both shared lists are emptied per run. Each file row then adds its source path and the
        ' same file name under the current export path to each of them.
        processedFiles.Clear()
        copiedFiles.Clear()
        Dim sofh As New outOfHoursForm

        ' Set by a kill or quit row. The rows after it still run, and the shutdown helper is
        ' launched only after the log has been written at the very end.
        Dim kill As Boolean = False

        ' Indexed (row, column) with column 0 holding the keyword. It stays Nothing when the
        ' dialog's control file does not exist, which leads to the empty-string message further
        ' down.
        Dim aScriptArray(,) As String
        If controlString Is Nothing Then
            If sofh.ShowDialog = DialogResult.Cancel Then
                Command.batchMode = False
                Exit Function
            Else
                Dim controlFilePath As String = sofh.tbControlFile.Text
                If File.Exists(controlFilePath) Then
                    Dim aString As String = textFileRead(controlFilePath, True)
                    ' CRLF and "{" are passed as the row and cell delimiters, so a line such as
                    ' file{C:\a.rvt yields a row whose cells are "file" and "C:\a.rvt".
                    aScriptArray = stringToArray(aString, False, vbCrLf, "{", -1, -1)
                End If
            End If
        Else
            aScriptArray = stringToArray(controlString, False, vbCrLf, "{", -1, -1)
        End If
        Dim docIsOpen As Boolean = False
        ' Both flags are reset before the run and polled while waiting for the timing window:
        ' abort leaves via Exit1, and proceed starts the window immediately.
        abort = False
        proceed = False
        ' Log accumulator. Each record ends with "}" and its fields are separated by "{", e.g.
        ' Information{Definition{IgnoreLinks{True}. Every writelog call below turns this into one
        ' comma-separated line per record by replacing "{" with "," and "}" with a line break.
        Dim logdet As String = ""
        Try
            If aScriptArray IsNot Nothing Then
                ' The first process named Revit is passed with a label to logP at checkpoints
                ' around start-up, document opening, exports and the end of the routine.
                Dim ps As Process = Process.GetProcessesByName("Revit")(0)
                Dim audit As Boolean = False

                ' Created up front but shown only once a timing row runs. The same form serves
                ' both the waiting and the processing displays and is disposed in Finally.
                Dim countdown As New countDownForm
                Dim opTime As Date
                Dim stopTime As Date
                Dim processingTime As Boolean = False
                ' opTime and stopTime bound the processing window. processingTime turns on with
                ' the first timing row and is not turned off in this method, so every later row
                ' passes through the window check.
                Dim rollOver As Boolean = False

                logP(ps, "Start Up")

                '----------------------------------------------------------------------------
                'Processing variables that persist over rows and iterations
                Dim imgConfig() As String = Nothing

                ' Set by a processfolder row and kept for later processfolder rows that omit
                ' column 2. doViewCleanup likewise stays as last set and is applied to each view
                ' before export.
                Dim reverse As Boolean = False
                Dim doViewCleanup As Boolean = False

                Dim exporttype As String

                ' The deletion settings accumulate across rows until a clear row empties them, and
                ' are applied by the update, save and compact steps. Once set, purge stays set for
                ' the rest of the run.
                Dim purge As Boolean = False
                Dim delFamilies As New List(Of String)
                Dim delParameters As New List(Of myParameterUpdaterClass)
                Dim ignorelinks As Boolean = False

                ' Chosen by a process row or by the triggering keyword itself, and read only on a
                ' row that sets firstrun. Only the export branch clears it afterwards, so update,
                ' backup and compact keep their value for the next trigger.
                Dim processStep As String
                ' The document every step works on. When a step runs before any file row, it falls
                ' back to the active document.
                Dim newdoc As Document = Nothing


                Dim progForm As New ProgressForm
                Try

                    progForm.HelpButton = True

                    progForm.pBar.Minimum = 0
                    ' Advances one step per row that reaches the keyword switch. The range is
                    ' fixed from the row count at start, before any processfolder expansion adds
                    ' rows.
                    progForm.pBar.Maximum = aScriptArray.GetUpperBound(0)
                    progForm.pBar.Step = 1
                    myBringToFront(progForm)

                    progForm.Text = "Exporting Views"

                    '----------------------------------------------------------------------------
                    Dim firstrun As Boolean = False

                    Dim docfileName As String
                    Dim namingStr As String
                    Dim deleteViews As String
                    Dim excludeviews As String
                    Dim newpath As String
                    Dim sfxstr As String
                    Dim printername As String
                    Dim printersettingname As String
                    Dim PDFSettingName As String

                    ' Both start as defaults and are replaced by dwgconfig and dxfconfig rows. The
                    ' last options found stay in use for all later DWG and DXF exports.
                    Dim DWGOptions As New DWGExportOptions
                    Dim dxfoptions As New DXFExportOptions


                    Dim currentIFCSetting As String
                    Dim currentIfcConfig As IFCExportConfiguration
                    Dim ifcConfigurations As myIFCExportConfigurationsMapOverrides

                    ' Declared once before the loop and handed to every Excel-driven load or
                    ' reload call, so they are shared by all such rows.
                    Dim reloadedFiles() As FileInfo = Nothing
                    Dim reloadTable(,) As String = Nothing

                    ' rownum is advanced by hand, and the upper bound is re-read on every pass,
                    ' because processfolder replaces rows in aScriptArray and steps rownum back to
                    ' run the inserted rows.
                    Dim rownum As Integer = 0
                    Do While rownum <= aScriptArray.GetUpperBound(0)
                        'checked if in authorised Time
                        If Not authCounter(3, 10, rownum) Then
                            ' A False result ends the row loop and drops into the finish-up code,
                            ' which still closes the open document and writes the log.
                            Exit Do
                        End If

                        ' A row with a blank keyword, or with Nothing in its second cell, is
                        ' skipped without counting on the progress bar. Or evaluates both tests,
                        ' which is harmless here because neither can throw.
                        If String.IsNullOrWhiteSpace(aScriptArray(rownum, 0)) Or aScriptArray(rownum, 1) Is Nothing Then
                            rownum += 1
                            Continue Do
                        End If
                        progForm.label.Text = "Process: " & aScriptArray(rownum, 0) & ":" & aScriptArray(rownum, 1)
                        progForm.pBar.PerformStep()
                        Application.DoEvents()

                        'reset for potential repeat of processing
                        firstrun = False


                        ' Window check, run before every row once timing is active. Example:
                        ' timing 19:00 to 07:00 gives opTime at 19:00 on day 1 and stopTime at
                        ' 07:00 on day 2. A row reached at 20:00 runs at once. A row reached at
                        ' 08:00 on day 2 is past stopTime, so both bounds shift a day and it waits
                        ' until 19:00 on day 2.
                        Do While processingTime
                            If Now() < opTime Then

                                countdown.Text = "Waiting"
                                myBringToFront(countdown)


                            End If

                            ' Polls every two seconds until the start time, with the progress form
                            ' hidden. Abort jumps to Exit1 and skips all remaining rows.
                            Do While Now() < opTime
                                progForm.Visible = False
                                Dim dateDiff = opTime.Subtract(Now())
                                ' The TimeSpan "c" format gives e.g. 02:15:30.5000000 for two and
                                ' a quarter hours plus 30.5 seconds; cutting at the last "." shows
                                ' 02:15:30.
                                Dim msgstr = dateDiff.ToString("c")
                                Dim decpt As Integer = msgstr.LastIndexOf(".")

                                countdown.lblLeft.Text = msgstr.Substring(0, decpt)
                                countdown.Refresh()
                                If abort Then GoTo Exit1
                                Application.DoEvents()

                                ' A proceed request moves the start to now. If the stop time has
                                ' already passed, the stop moves a day later so the window is not
                                ' empty.
                                If proceed Then
                                    opTime = Now()
                                    proceed = False
                                    If stopTime < opTime Then
                                        stopTime = stopTime.AddDays(1)
                                    End If
                                End If

                                Threading.Thread.Sleep(2 * 1000)
                            Loop

                            ' Inside the window, the progress form comes back and the countdown
                            ' shows the time left until stopTime instead.
                            If Now() >= opTime And Now() <= stopTime Then
                                progForm.Visible = True
                                myBringToFront(progForm)
                                countdown.Text = "Processing"
                                Dim dateDiff = stopTime.Subtract(Now())
                                Dim msgstr = dateDiff.ToString("c")
                                Dim decpt As Integer = msgstr.LastIndexOf(".")

                                countdown.lblLeft.Text = msgstr.Substring(0, decpt)
                                countdown.Refresh()
                                If abort Then GoTo Exit1
                                Application.DoEvents()
                            End If

                            ' Leaving the loop lets the row run. Past stopTime, both bounds move a
                            ' day later and the loop waits again for the next window.
                            If Now() <= stopTime Then
                                Exit Do

                            Else
                                opTime = opTime.AddDays(1)
                                stopTime = stopTime.AddDays(1)
                            End If
                        Loop

                        ' The keyword is lowered, and each branch either records a setting in the
                        ' log or performs an action. Exit Do in any branch ends the whole script,
                        ' because the window loop has already finished.
                        Select Case aScriptArray(rownum, 0).ToLower
                            ' Header keywords carry no action here; the row is only counted.
                            Case "owner", "priority", "runtime", "start"
                                'do nothing

                            Case "reloadfamilies"
                                ' Family rows need a document opened by a file row or adopted by
                                ' an update row. Without one the script stops here, rather than
                                ' only skipping the row.
                                If Not docIsOpen Then
                                    MsgBox("File must be open for family reloading. Aborted!")
                                    Exit Do
                                End If
                                Dim famFolder As String = aScriptArray(rownum, 1)
                                If Not Directory.Exists(famFolder) Then
                                    MsgBox("Reload Families folder does not exist{" & famFolder)
                                    Exit Do
                                End If

                                ' Defaults apply when the script has fewer columns. The column
                                ' checks test the width of the whole array, not of this row, so a
                                ' short row in a wider script reads its trailing cells as they
                                ' were filled.
                                Dim overwritepars As Boolean = False
                                Dim overwriterfamilies As Boolean = False
                                Dim excelControlFilePath As String = ""

                                If aScriptArray.GetUpperBound(1) >= 2 Then
                                    ' Column 2 includes subfolders and column 3 overwrites
                                    ' parameters; column 4 is an optional Excel control file. The
                                    ' loadfamilies columns are in a different order.
                                    overwriterfamilies = isTrue(aScriptArray(rownum, 2))
                                End If
                                If aScriptArray.GetUpperBound(1) >= 3 Then
                                    overwritepars = isTrue(aScriptArray(rownum, 3))
                                End If
                                If aScriptArray.GetUpperBound(1) >= 4 Then
                                    excelControlFilePath = aScriptArray(rownum, 4)
                                End If

                                logdet &= "Information{Definition{ReloadFamilies{" & aScriptArray(rownum, 1) & "{SubFolders: " & reverse & "{Overwrite Pars: " & overwritepars & "{Excel Control File: " & myWrap(excelControlFilePath, ControlChars.Quote, False, False) & "}"
                                ' Without an Excel control file, every family in the folder goes
                                ' through reloadFamilies. With one, reloadFamiliesClass drives the
                                ' reload from that file.
                                If String.IsNullOrWhiteSpace(excelControlFilePath) Then
                                    logdet &= reloadFamilies(newdoc, famFolder, Nothing, overwritepars, overwriterfamilies)
                                Else
                                    Dim reportStr As String = reloadFamiliesClass.reloadFamilies(newdoc, famFolder, excelControlFilePath, overwritepars, reloadedFiles, reloadTable, False, True, overwriterfamilies)
                                    ' Each report record gets a "-- Reload Families" first field.
                                    ' For a report A}B}, the prefix and the Replace give -- Reload
                                    ' Families{A}-- Reload Families{B}-- Reload Families{, and the
                                    ' trailing prefix left after the last record is trimmed off.
                                    reportStr = "-- Reload Families{" & reportStr
                                    logdet &= trimEnd(reportStr.Replace("}", "}-- Reload Families{"), "-- Reload Families{")
                                End If

                            Case "reloadfamily"
                                If Not docIsOpen Then
                                    MsgBox("File must be open for family reloading. Aborted!")
                                    Exit Do
                                End If
                                Dim overwritepars As Boolean = False
                                If aScriptArray.GetUpperBound(1) >= 2 Then
                                    overwritepars = isTrue(aScriptArray(rownum, 2))
                                End If
                                ' A single family path goes through the same reloadFamilies call
                                ' as the folder case, with Nothing as the folder and the list
                                ' holding just this path.
                                Dim famList As New List(Of String)
                                famList.Add(aScriptArray(rownum, 1))
                                logdet &= "Information{Definition{Reload Family{" & aScriptArray(rownum, 1) & "{Overwrite Pars: " & overwritepars & "}"

                                logdet &= reloadFamilies(newdoc, Nothing, famList, overwritepars, False)

                            Case "loadfamilies"
                                If Not docIsOpen Then
                                    MsgBox("File must be open for family loading. Aborted!")
                                    Exit Do
                                End If
                                ' Column order here is path, include subfolders, overwrite
                                ' families, overwrite parameters, Excel control file; the reload
                                ' rows use a different order.
                                Dim famFolder As String = aScriptArray(rownum, 1)
                                Dim overwriterfamilies As Boolean = False
                                Dim overwriteparameters As Boolean = False
                                Dim includeSubFolders As Boolean = False
                                Dim excelControlFilePath As String = ""

                                If aScriptArray.GetUpperBound(1) >= 2 Then
                                    includeSubFolders = isTrue(aScriptArray(rownum, 2))
                                End If

                                If aScriptArray.GetUpperBound(1) >= 3 Then
                                    overwriterfamilies = isTrue(aScriptArray(rownum, 3))
                                End If
                                If aScriptArray.GetUpperBound(1) >= 4 Then
                                    overwriteparameters = isTrue(aScriptArray(rownum, 4))
                                End If
                                If aScriptArray.GetUpperBound(1) >= 5 Then
                                    excelControlFilePath = aScriptArray(rownum, 5)
                                End If

                                logdet &= "Information{Definition{LoadFamilies{" & aScriptArray(rownum, 1) & "{SubFolders: " & includeSubFolders.ToString & "{Overwrite Existing: " & overwriterfamilies.ToString & "{Overwrite Pars: " & overwriteparameters.ToString & "{Excel Control File: " & myWrap(excelControlFilePath, ControlChars.Quote, False, False) & "}"
                                If String.IsNullOrWhiteSpace(excelControlFilePath) Then
                                    logdet &= loadFamilies(newdoc, aScriptArray(rownum, 1), Nothing, overwriterfamilies, overwriteparameters)
                                Else
                                    ' The same class handles the Excel case for loading. It gets
                                    ' False, False where the reload call passes False, True, and
                                    ' its last argument is includeSubFolders where the reload call
                                    ' passes overwriterfamilies.
                                    Dim reportStr As String = reloadFamiliesClass.reloadFamilies(newdoc, famFolder, excelControlFilePath, overwriteparameters, reloadedFiles, reloadTable, False, False, includeSubFolders)
                                    reportStr = "-- Load Families{" & reportStr
                                    ' Records are prefixed with "-- Load Families" in the same way
                                    ' as for reloading.
                                    logdet &= trimEnd(reportStr.Replace("}", "}-- Load Families{"), "-- Load Families{")
                                End If

                            Case "loadfamily"
                                If Not docIsOpen Then
                                    MsgBox("File must be open for family loading. Aborted!")
                                    Exit Do
                                End If
                                Dim overwriterfamilies As Boolean = False
                                Dim overwriteparameters As Boolean = False
                                If aScriptArray.GetUpperBound(1) >= 2 Then
                                    overwriterfamilies = isTrue(aScriptArray(rownum, 2))
                                End If
                                If aScriptArray.GetUpperBound(1) >= 3 Then
                                    overwriteparameters = isTrue(aScriptArray(rownum, 3))
                                End If
                                ' A one-item list lets a single family reuse loadFamilies, with
                                ' Nothing in place of the folder.
                                Dim famList As New List(Of String)
                                famList.Add(aScriptArray(rownum, 1))
                                logdet &= "Information{Definition{LoadFamily{" & aScriptArray(rownum, 1) & "{Overwrite Existing: " & overwriterfamilies.ToString & "{Overwrite Pars: " & overwriteparameters.ToString & "}"

                                logdet &= loadFamilies(newdoc, Nothing, famList, overwriterfamilies, overwriteparameters)

                            Case "ignorelinks"
                                ' The value is kept and passed to the later backup and compact
                                ' steps.
                                ignorelinks = isTrue(aScriptArray(rownum, 1))
                                logdet &= "Information{Definition{IgnoreLinks{" & ignorelinks.ToString() & "}"

                            Case "update"
                                ' Adopts the active document when no file row has opened one, then
                                ' falls through to the Processes region, which applies the
                                ' accumulated deletion settings.
                                firstrun = True
                                processStep = "update"

                                If newdoc Is Nothing Then
                                    newdoc = MYactiveDoc.doc
                                End If
                                If Not newdoc Is Nothing Then
                                    docIsOpen = True
                                End If
                            Case "parameter"
                                ' clear empties the parameter list. Any other name adds an updater
                                ' entry with an optional value in column 2 and an operation in
                                ' column 3, all applied by later update, save or compact steps.
                                If aScriptArray(rownum, 1).ToLower = "clear" Then
                                    logdet &= "Information{Definition{Parameters Cleared}"
                                    delParameters.Clear()
                                Else
                                    Dim newPar As New myParameterUpdaterClass
                                    newPar.Name = aScriptArray(rownum, 1)
                                    logdet &= "Information{Definition{Parameter{" & aScriptArray(rownum, 1) & "}"

                                    If aScriptArray.GetUpperBound(1) >= 2 Then
                                        newPar.ValueStr = aScriptArray(rownum, 2)
                                        logdet &= "Information{Definition{ParameterValue{" & aScriptArray(rownum, 2) & "}"
                                    End If

                                    If aScriptArray.GetUpperBound(1) >= 3 Then
                                        newPar.Operation = aScriptArray(rownum, 3)
                                        logdet &= "Information{Definition{ParameterValue{" & aScriptArray(rownum, 3) & "}"
                                    End If
                                    delParameters.Add(newPar)
                                End If


                            Case "deleteviews"
                                ' clear resets only the view filter; an exclude value set by an
                                ' earlier row stays in force.
                                If aScriptArray(rownum, 1).ToLower.Equals("clear") Then
                                    deleteViews = ""
                                    logdet &= "Information{Definition{DeleteViews{Cleared}"
                                Else
                                    deleteViews = aScriptArray(rownum, 1)
                                    logdet &= "Information{Definition{DeleteViews{" & aScriptArray(rownum, 1) & "}"
                                    If aScriptArray.GetUpperBound(1) >= 2 Then
                                        excludeviews = aScriptArray(rownum, 2)
                                        logdet &= "Information{Definition{DeleteViews Exclude{" & aScriptArray(rownum, 2) & "}"
                                    End If
                                End If


                            Case "deletefamily"
                                ' Family names accumulate row by row until a clear row.
                                If aScriptArray(rownum, 1).ToLower.Equals("clear") Then
                                    delFamilies.Clear()
                                    logdet &= "Information{Definition{DeleteFamily{Cleared}"
                                Else
                                    delFamilies.Add(aScriptArray(rownum, 1))
                                    logdet &= "Information{Definition{DeleteFamily{" & aScriptArray(rownum, 1) & "}"
                                End If

                            ' Expands the rows between this row and the next processfolder row (or
                            ' the end) into one copy per file found in the folder, each preceded
                            ' by its own file row. Those copies then run in place of the
                            ' originals.
                            Case "processfolder"
                                Dim folder As String
                                If aScriptArray.GetUpperBound(1) >= 1 Then
                                    folder = aScriptArray(rownum, 1)
                                    If Not Directory.Exists(folder) Then
                                        MsgBox("Process Folder: " & folder & " does not exist. Aborted.")
                                        Exit Do
                                    End If
                                End If
                                If aScriptArray.GetUpperBound(1) >= 2 Then
                                    reverse = isTrue(aScriptArray(rownum, 2))
                                End If
                                ' Family files are the default. A column 3 containing rvt switches
                                ' to project files, and when the chosen type finds nothing,
                                ' project files are tried before giving up.
                                Dim type As String = "rfa"
                                If aScriptArray.GetUpperBound(1) >= 3 Then
                                    If aScriptArray(rownum, 3).ToLower.Contains("rvt") Then
                                        type = "rvt"
                                    End If
                                End If

                                ' endCommand ends on the next processfolder row or one past the
                                ' last row. With the keyword on row 4 and commands on rows 5 and 6
                                ' of an 8-row script, it stops at 7.
                                Dim endCommand As Integer = rownum + 1
                                Do While endCommand < aScriptArray.GetUpperBound(0) + 1 AndAlso aScriptArray(endCommand, 0).ToLower <> ("processfolder")
                                    endCommand += 1
                                Loop

                                Dim files() As FileInfo = getFiles(folder, "*." & type, reverse, True, "*.####." & type)
                                If files.Count = 0 Then
                                    files = getFiles(folder, "*.rvt", reverse, True, "*.####.rvt")


                                    If files.Count = 0 Then
                                        MsgBox("Process Folder: " & folder & " contains no family / project files. Aborted.")
                                        Exit Do
                                    End If
                                End If

                                Dim numfilstorerun = files.Count * (endCommand - rownum) - 1

                                ' Builds rows with "}" between rows and "{" between cells. For
                                ' files a.rfa and b.rfa and one command row update{x}, this gives
                                ' file{...a.rfa}update{x}file{...b.rfa}update{x}, four rows in
                                ' all.
                                Dim processFolderStr As String = ""
                                For frType As Integer = 0 To files.GetUpperBound(0)
                                    processFolderStr &= "file{" & files(frType).FullName & "}"
                                    For cmdrow As Integer = rownum + 1 To endCommand - 1
                                        processFolderStr &= myCombine(aScriptArray, cmdrow, "{") & "}"
                                    Next

                                Next

                                Dim fileArr(,) As String = stringToArray(processFolderStr, False, "}", "{", -1, -1)

                                'clear existing main loop commands and insert new commands
                                aScriptArray = insertArray(aScriptArray, fileArr, rownum, endCommand)
                                ' Steps back one so that the shared rownum += 1 after the switch
                                ' lands on the first inserted file row.
                                rownum -= 1

                            Case "purge"
                                ' Once set, purge stays set for the rest of the run.
                                purge = True
                            Case "viewcleanup"
                                doViewCleanup = isTrue(aScriptArray(rownum, 1))
                            Case "kill", "quit"
                                logdet &= "Information{Command{Kill Revit Set}"
                                ' Only records the request. The remaining rows still run, and the
                                ' helper is started after the final log write.
                                kill = True
                            Case "wait"
                                Try
                                    ' Both forms are hidden during the pause, and any failure to
                                    ' hide or show them is ignored so the pause itself still
                                    ' happens.
                                    progForm.Visible = False
                                    If processingTime Then
                                        countdown.Visible = False
                                    End If
                                Catch ex As Exception

                                End Try
                                logdet &= "Information{Definition{Paused{" & aScriptArray(rownum, 1) & " minutes}"

                                ' Minutes in column 1 become milliseconds for errorLog, e.g. 5
                                ' becomes 300000. A non-numeric value throws in CInt and ends the
                                ' run through the outer handler.
                                errorLog("Out of Hours Paused for " & aScriptArray(rownum, 1) & " minutes.", "ZentaDex Information", True, False, CInt(aScriptArray(rownum, 1)) * 60000, Nothing, Nothing)

                                Try
                                    progForm.Visible = True
                                    If processingTime Then
                                        countdown.Visible = True
                                    End If
                                Catch ex2 As Exception

                                End Try

                            Case "timing"
                                ' Times are hour:minute with an optional third part giving a day
                                ' offset. Example: 22:00:1 with 06:00:1 sets earlyDay 1 and
                                ' lateday 1 + 1 = 2, so the window runs from tomorrow 22:00 to
                                ' 06:00 the day after.
                                Dim earlytime() As String = aScriptArray(rownum, 1).Split(":")
                                Dim latetime() As String = Nothing
                                Dim nolatetime As Boolean = False

                                ' A late time is read only if the array has a column 2 and this
                                ' row fills it; otherwise the window is left open-ended.
                                If aScriptArray.GetUpperBound(1) > 1 Then
                                    If Not String.IsNullOrWhiteSpace(aScriptArray(rownum, 2)) Then
                                        latetime = aScriptArray(rownum, 2).Split(":")
                                    Else
                                        nolatetime = True
                                    End If
                                Else
                                    nolatetime = True
                                End If

                                processingTime = True

                                Dim earlyDay As Integer = 0

                                Dim lateday As Integer = 0

                                If earlytime.GetUpperBound(0) > 1 Then
                                    earlyDay = CInt(earlytime(2))
                                End If


                                If Not latetime Is Nothing Then
                                    If latetime.GetUpperBound(0) > 1 Then
                                        lateday = earlyDay + latetime(2)
                                    End If
                                End If

                                ' Built from today's date at the given hour and minute, then moved
                                ' by the day offset.
                                opTime = New DateTime(Now.Date.Year, Now.Date.Month, Now.Date.Day, earlytime(0), earlytime(1), "0").AddDays(earlyDay)
                                If rollOver Then
                                    If Now() > opTime Then
                                        opTime = opTime.AddDays(1)
                                    End If
                                End If

                                If Not nolatetime Then
                                    stopTime = New DateTime(Now.Date.Year, Now.Date.Month, Now.Date.Day, latetime(0), latetime(1), "0").AddDays(lateday)

                                Else
                                    ' Without a late time, processing may run for ten days after
                                    ' the start.
                                    stopTime = opTime.AddDays(10)
                                End If
                                ' Pushes the stop past the start a day at a time. With 19:00 and
                                ' 07:00, the stop moves from today 07:00 to tomorrow 07:00.
                                Do While stopTime <= opTime
                                    stopTime = stopTime.AddDays(1)
                                Loop

                                ' The window is shown in the countdown form, which from here on
                                ' stays up for the rest of the run.
                                countdown.lblStart.Text = opTime.ToShortTimeString & " -- " & opTime.ToShortDateString
                                countdown.lblEnd.Text = stopTime.ToShortTimeString & " -- " & stopTime.ToShortDateString

                                countdown.Show()
                                countdown.Text = "Waiting"
                                myBringToFront(countdown)

                                logdet &= "Information{Definition{Timing{" & opTime.ToShortDateString & "{" & stopTime.ToShortDateString & "}"

                            Case "process"
                                processStep = aScriptArray(rownum, 1)
                                ' compress is kept as an alias of compact, so both names reach the
                                ' same process step.
                                If processStep = "compress" Then processStep = "compact"
                                logdet &= "Information{Definition{Process{" & aScriptArray(rownum, 1) & "}"

                            Case "fileclose"
                                ' Closes without saving, and marks the document closed only when
                                ' the close succeeds. A failed close is only logged.
                                If docIsOpen Then
                                    Try
                                        newdoc.Close(False)
                                        logdet &= "Information{Command{Document Closed}"
                                        docIsOpen = False
                                    Catch ex As Exception
                                        logdet &= "Information{" & ex.Message & "}"
                                    End Try
                                End If

                            Case "addversion"
                                ' The running application's version name is cut to its last four
                                ' characters and prefixed with -v. The result is passed as the
                                ' suffix to the backup step.
                                sfxstr = MYactiveApp.app.VersionName

                                sfxstr = "-v" & sfxstr.Substring(sfxstr.Length - 4)

                            Case "audit"
                                ' Applies to every file opened by a later file row.
                                audit = isTrue(aScriptArray(rownum, 1))

                            Case "file"
                                logP(ps, "Before doc open - " & aScriptArray(rownum, 1))
                                progForm.Text = "Exporting from - " & aScriptArray(rownum, 1)
                                docfileName = aScriptArray(rownum, 1)
                                ' Any document still open is closed without saving before the next
                                ' one opens.
                                If docIsOpen Then
                                    Try
                                        newdoc.Close(False)
                                        logdet &= "Information{Command{Document Closed}"
                                        docIsOpen = False
                                    Catch ex As Exception
                                        logdet &= "Information{" & ex.Message & "}"
                                    End Try
                                End If

                                ' Finds the last non-blank cell in the row, so trailing empty
                                ' columns do not count: file{C:\a.rvt{X gives 2.
                                Dim useCount As Integer = 1
                                For colnum As Integer = 1 To aScriptArray.GetUpperBound(1)
                                    If Not String.IsNullOrWhiteSpace(aScriptArray(rownum, colnum)) Then
                                        useCount = colnum
                                    End If
                                Next


                                Dim pscript As Boolean = True
                                ' A pending compact step changes one flag passed to the open call.
                                If processStep = "compact" Then
                                    pscript = False
                                End If

                                ' With two arguments, column 2 is passed along with "default".
                                ' With three, column 3 takes the place of "default". Every other
                                ' count opens with empty strings for both.
                                Select Case useCount
                                    Case 2
                                        newdoc = sharedFileOpen.openDocWithWorksets(aScriptArray(rownum, 1), "default", aScriptArray(rownum, 2), False, pscript, False, True, False, "", audit, True, WorksetConfigurationOption.OpenLastViewed)
                                        docIsOpen = True
                                    Case 3
                                        newdoc = sharedFileOpen.openDocWithWorksets(aScriptArray(rownum, 1), aScriptArray(rownum, 3), aScriptArray(rownum, 2), False, pscript, False, True, False, "", audit, True, WorksetConfigurationOption.OpenLastViewed)
                                        docIsOpen = True
                                    Case Else
                                        newdoc = sharedFileOpen.openDocWithWorksets(aScriptArray(rownum, 1), "", "", False, pscript, False, True, False, "", audit, True, WorksetConfigurationOption.OpenLastViewed)
                                        docIsOpen = True
                                End Select

                                ' A Nothing result means the file did not open. The row is logged
                                ' as an error, and the file still goes into the processed and
                                ' copied lists below.
                                If newdoc Is Nothing Then
                                    docIsOpen = False
                                    logdet &= "ERROR{Definition{FILE NOT FOUND{" & aScriptArray(rownum, 1) & "}"
                                Else
                                    logdet &= "Information{File Opened{" & aScriptArray(rownum, 1) & "}"
                                End If
                                progForm.pBar.Value = 0
                                logP(ps, "After doc open" & aScriptArray(rownum, 1))

                                ' Each list receives the source path and the same file name under
                                ' the export path current at this row.
                                processedFiles.Add(docfileName)
                                processedFiles.Add(newPath & getFileNameOrPath(docfileName, False, False))
                                copiedFiles.Add(docfileName)
                                copiedFiles.Add(newPath & getFileNameOrPath(docfileName, False, False))

                            Case "exportpath"

                                ' The folder is created when missing. addSlashtoFolder is applied
                                ' to the path so later code can append file names directly.
                                newPath = addSlashtoFolder(aScriptArray(rownum, 1))
                                If Not Directory.Exists(newPath) Then
                                    Directory.CreateDirectory(newPath)
                                End If

                                If aScriptArray.GetUpperBound(1) > 1 Then
                                    If Not String.IsNullOrWhiteSpace(aScriptArray(rownum, 2)) Then
                                        ' Any non-blank column 2 adds a per-day subfolder named
                                        ' from the year, the zero-padded month and the zero-padded
                                        ' day joined by underscores. The subfolder is created if
                                        ' missing and appended to the export path.
                                        Dim dateStr As String = addSlashtoFolder(Date.Today.Year & "_" & Date.Today.Month.ToString.PadLeft(2, "0") & "_" & Date.Today.Day.ToString.PadLeft(2, "0"))
                                        If Not Directory.Exists(newPath & dateStr) Then
                                            Directory.CreateDirectory(newPath & dateStr)
                                        End If
                                        newPath &= dateStr
                                    End If
                                End If
                                logdet &= "Information{Definition{Export Path{" & newPath & "}"

                            Case "overwrite"
                                ' CBool throws on text that is not a Boolean. That ends the run
                                ' through the outer handler, which skips the finish-up steps.
                                overWrite = CBool(aScriptArray(rownum, 1))
                                logdet &= "Information{Definition{Overwrite Existing{" & aScriptArray(rownum, 1) & "}"

                            Case "name"
                                ' A non-blank template replaces the default file name of every
                                ' exported view.
                                namingStr = aScriptArray(rownum, 1)
                                logdet &= "Information{Definition{Naming Template{" & aScriptArray(rownum, 1) & "}"
                            Case "exporttype"
                                ' Under Option Compare Text, the export branches match this value
                                ' regardless of case, so pdf selects the PDF branch.
                                exporttype = aScriptArray(rownum, 1)
                                logdet &= "Information{Definition{Export file type{" & aScriptArray(rownum, 1) & "}"

                            Case "imgconfig"
                                ' Keeps the whole row, keyword cell included.
                                imgConfig = myrowtoSingleArray(aScriptArray, rownum, 0, -1)
                            Case "set"
                                ' set, view and export all trigger the export step; the row's own
                                ' keyword later picks between a sheet set, a single view and a
                                ' whole-model export.
                                firstrun = True
                                processStep = "export"
                            Case "view"
                                firstrun = True
                                processStep = "export"
                            Case "export"
                                firstrun = True
                                processStep = "export"

                            Case "save"
                                ' save runs the backup step on the current document.
                                firstrun = True
                                processStep = "backup"
                            Case "compact", "compress"
                                firstrun = True
                                processStep = "compact"
                            Case "pdfsettings"
                                ' The name is looked up later, first in the export document and
                                ' then in the active document.
                                PDFSettingName = aScriptArray(rownum, 1)
                                logdet &= "Information{Definition{PDF Settings{" & aScriptArray(rownum, 1) & "}"
                            Case "pdfprinter"
                                printername = aScriptArray(rownum, 1)
                                ' The print setting name is optional and becomes empty when the
                                ' array has no column 2.
                                If aScriptArray.GetUpperBound(1) > 1 Then
                                    printersettingname = aScriptArray(rownum, 2)
                                Else
                                    printersettingname = ""
                                End If
                                logdet &= "Information{Definition{PDF Printer{" & aScriptArray(rownum, 1) & "{" & printersettingname & "}"

                            Case "dxfconfig"
                                ' Without an open document, or without the setup in it, the open
                                ' project documents are searched.
                                dxfoptions = Nothing
                                ' The name is looked up first in the current document.
                                If newdoc IsNot Nothing Then
                                    dxfoptions = dxfoptions.GetPredefinedOptions(newdoc, aScriptArray(rownum, 1))
                                End If
                                If dxfoptions Is Nothing Then

                                    For Each evdoc As Document In MYactiveApp.app.Documents
                                        If Not evdoc.IsFamilyDocument Then
                                            dxfoptions = dxfoptions.GetPredefinedOptions(evdoc, aScriptArray(rownum, 1))
                                            If Not dxfoptions Is Nothing Then Exit For

                                        End If
                                    Next
                                    ' When no project document has the setup, a message lists the
                                    ' setup names available to the current document and the script
                                    ' stops.
                                    If dxfoptions Is Nothing Then
                                        Dim failPath As String = ""
                                        If newdoc IsNot Nothing Then
                                            failPath = newdoc.PathName
                                        End If
                                        MsgBox("Unable to find DXF Export config " & wrap(aScriptArray(rownum, 1), False, False, ",") & ". Aborted!" & vbCrLf & vbCrLf & failPath & vbCrLf & vbCrLf & getDXFExportNames(newdoc))

                                        logdet &= "FAILURE{DXF Export Config not found{" & aScriptArray(rownum, 1) & "}"
                                        Exit Do
                                    End If
                                End If
                                logdet &= "Information{Definition{DWG Export Configuration{" & aScriptArray(rownum, 1) & "}"

                            Case "dwgconfig"
                                ' As for DXF.
                                DWGOptions = Nothing
                                ' The name is looked up first in the current document, then in the
                                ' other open project documents.
                                If newdoc IsNot Nothing Then
                                    DWGOptions = DWGExportOptions.GetPredefinedOptions(newdoc, aScriptArray(rownum, 1))
                                End If
                                If DWGOptions Is Nothing Then

                                    For Each evdoc As Document In MYactiveApp.app.Documents
                                        If Not evdoc.IsFamilyDocument Then
                                            DWGOptions = DWGOptions.GetPredefinedOptions(evdoc, aScriptArray(rownum, 1))
                                            If Not DWGOptions Is Nothing Then Exit For

                                        End If
                                    Next
                                    ' When nothing matches, a message lists the available names
                                    ' and the whole script stops.
                                    If DWGOptions Is Nothing Then
                                        Dim failPath As String = ""
                                        If newdoc IsNot Nothing Then
                                            failPath = newdoc.PathName
                                        End If
                                        MsgBox("Unable to find DWG Export config " & wrap(aScriptArray(rownum, 1), False, False, ",") & ". Aborted!" & vbCrLf & vbCrLf & failPath & vbCrLf & vbCrLf & getDWGExportNames(newdoc))

                                        logdet &= "FAILURE{DWG Export Config not found{" & aScriptArray(rownum, 1) & "}"
                                        Exit Do
                                    End If
                                End If
                                DWGOptions.MergedViews = Not DWGOptions.MergedViews
                                logdet &= "Information{Definition{DWG Export Configuration{" & aScriptArray(rownum, 1) & "}"

                            Case "ifcconfig"
                                currentIFCSetting = aScriptArray(rownum, 1)


                                ' Built-in configurations are tried before any named configuration
                                ' in the current document.
                                currentIfcConfig = myIFCExportConfigurationsMapOverrides.getIFCBuiltInConfiguration(currentIFCSetting)
                                If currentIfcConfig Is Nothing AndAlso newdoc IsNot Nothing Then
                                    currentIfcConfig = myIFCExportConfigurationsMapOverrides.getIFCConfiguration(currentIFCSetting, newdoc, Nothing)
                                End If

                                If currentIfcConfig Is Nothing Then

                                    ' Unlike the DXF and DWG lookups, this search does not skip
                                    ' family documents.
                                    For Each evdoc As Document In MYactiveApp.app.Documents

                                        currentIfcConfig = myIFCExportConfigurationsMapOverrides.getIFCConfiguration(currentIFCSetting, evdoc, Nothing)
                                        If Not currentIfcConfig Is Nothing Then Exit For
                                    Next
                                    If currentIfcConfig Is Nothing Then
                                        Dim failPath As String = ""
                                        If newdoc IsNot Nothing Then
                                            failPath = newdoc.PathName
                                        End If
                                        MsgBox("Unable to find IFC config " & wrap(currentIFCSetting, False, False, ",") & ". Aborted!" & vbCrLf & vbCrLf & failPath & vbCrLf & vbCrLf & getIFCExportNames(ifcConfigurations))
                                        logdet &= "FAILURE{IFC Config not found{" & currentIFCSetting & "}"
                                        Exit Do
                                    End If
                                End If
                                logdet &= "Information{Definition{IFC Export Configuration{" & aScriptArray(rownum, 1) & "}"

                            ' One argument copies or moves every file from the export path to that
                            ' folder. Two add a Like filter: copy{D:\Out{*.pdf. Three name source,
                            ' destination and filter: move{C:\In{D:\Out{*.dwg.
                            Case "copy", "move"
                                Dim param As Integer = 1
                                Dim totext As String = ""
                                Dim filter As String = "*.*"
                                logdet &= "Information{Operation{" & aScriptArray(rownum, 0) & "{" & aScriptArray(rownum, 1) & "}"

                                ' param ends up as the highest of columns 2 and 3 that holds text,
                                ' or 1 if neither does.
                                If aScriptArray.GetUpperBound(1) > 1 Then
                                    If Not String.IsNullOrWhiteSpace(aScriptArray(rownum, 2)) Then
                                        param = 2
                                    End If
                                End If
                                If aScriptArray.GetUpperBound(1) > 2 Then
                                    If Not String.IsNullOrWhiteSpace(aScriptArray(rownum, 3)) Then
                                        param = 3
                                    End If
                                End If
                                Dim frFolder As String = newPath
                                Select Case param
                                    Case 2
                                        totext = aScriptArray(rownum, 1)
                                        filter = aScriptArray(rownum, 2)
                                    Case 3
                                        frFolder = aScriptArray(rownum, 1)
                                        totext = aScriptArray(rownum, 2)
                                        filter = aScriptArray(rownum, 3)
                                    Case Else
                                        totext = aScriptArray(rownum, 1)
                                        filter = "*.*"
                                End Select

                                Dim cmdorigin As String = ""
                                For [cType] As Integer = 0 To param
                                    cmdorigin &= aScriptArray(rownum, [cType]) & "{"
                                Next
                                cmdorigin = trimEnd(cmdorigin, "{")


                                ' If the destination cannot be created, only this row is skipped
                                ' and the script carries on.
                                If Not Directory.Exists(totext) Then
                                    Try
                                        Directory.CreateDirectory(totext)
                                        logdet &= "Information{Operation{" & aScriptArray(rownum, 0) & "{Directory Created{" & totext & "}"

                                    Catch ex As Exception
                                        logdet &= "ERROR{Operation{" & aScriptArray(rownum, 0) & "{Folder creation failed{" & totext & "}"
                                        rownum += 1
                                        Continue Do
                                    End Try
                                End If

                                Try
                                    ' A missing source folder likewise skips only this row.
                                    If Not Directory.Exists(frFolder) Then
                                        logdet &= "ERROR{Operation{" & aScriptArray(rownum, 0) & "}From folder does not exist{" & frFolder & "}"
                                        rownum += 1
                                        Continue Do
                                    End If
                                    Dim folderInfo As New DirectoryInfo(frFolder)
                                    Dim dirinfo As IList(Of FileInfo) = folderInfo.GetFiles()
                                    For Each dirFile As FileInfo In dirinfo
                                        ' Like with Option Compare Text matches regardless of
                                        ' case, so *.PDF also picks up a.pdf.
                                        If dirFile.Name Like filter Then
                                            Select Case aScriptArray(rownum, 0).ToLower
                                                Case "move"
                                                    Try
                                                        ' A move deletes any existing file of the same name
                                                        ' first, because MoveTo does not overwrite; a copy
                                                        ' overwrites through CopyTo's True argument.
                                                        If File.Exists(totext & "\" & dirFile.Name) Then
                                                            File.Delete(totext & "\" & dirFile.Name)
                                                        End If
                                                        dirFile.MoveTo(totext & "\" & dirFile.Name)
                                                        logdet &= "Information{Operation{" & aScriptArray(rownum, 0) & "{" & dirFile.Name & "{" & totext & "}"
                                                    Catch ex As Exception
                                                        logdet &= "ERROR{Operation{" & aScriptArray(rownum, 0) & "{" & dirFile.FullName & "{" & totext & "{" & ex.Message & "}"
                                                    End Try
                                                Case "copy"
                                                    Try
                                                        dirFile.CopyTo(totext & "\" & dirFile.Name, True)
                                                        logdet &= "Information{Operation{" & aScriptArray(rownum, 0) & "{" & dirFile.Name & "{" & totext & "}"
                                                    Catch ex As Exception
                                                        logdet &= "ERROR{Operation{" & aScriptArray(rownum, 0) & "{" & dirFile.FullName & "{" & totext & "{" & ex.Message & "}"
                                                    End Try
                                            End Select
                                        End If
                                    Next
                                Catch ex As Exception
                                    logdet &= "ERROR{operation{" & aScriptArray(rownum, 0) & "{Failed{" & totext & "{" & ex.Message & "}"
                                End Try
                            Case "delete"
                                Dim filter As String = aScriptArray(rownum, 1)
                                ' Deletes files matching the column 1 filter from the current
                                ' export path. The Boolean result only decides between an
                                ' information record and an error record.
                                If deleteFiles(newPath, filter) Then
                                    logdet &= "Information{Process{Deleting Files{" & aScriptArray(rownum, 1) & "}"
                                Else
                                    logdet &= "ERROR{Process{Deleting Files{" & aScriptArray(rownum, 1) & "}"
                                End If
                            Case Else
                                ' Rows whose keyword starts with ' or # pass silently as comments.
                                ' Any other unknown keyword is logged, reported and stops the
                                ' script.
                                If Not (String.IsNullOrWhiteSpace(aScriptArray(rownum, 0)) _
                                    Or aScriptArray(rownum, 0)(0) = "'" Or aScriptArray(rownum, 0)(0) = "#") Then
                                    logdet &= "ERROR{Definition{Unknown keyword " & aScriptArray(rownum, 0) & "}"
                                    MsgBox("ERROR - Definition - Unknown keyword - " & aScriptArray(rownum, 0))
                                    Exit Do
                                End If
                        End Select
                        ' A settings-only row advances here; a trigger row goes on to run its
                        ' process step.
                        If Not firstrun Then
                            rownum += 1
                            Continue Do
                        Else
                            firstrun = False

#Region "Processes"

                            ' A step reached without an open document adopts the active one and
                            ' takes its path as the file name for backup naming.
                            If newdoc Is Nothing Then
                                newdoc = MYactiveDoc.doc
                                docfileName = newdoc.PathName
                            End If

                            Select Case processStep.Trim.ToLower

                                Case "update"
                                    logdet &= "Information{Command{Update{" & aScriptArray(rownum, 1) & "}"
                                    ' Applies the deletion and parameter settings gathered so far
                                    ' to the document, which stays open for later rows.
                                    logdet &= processDeletion(newdoc, deleteViews, delFamilies, excludeviews, delParameters, purge)
                                    docIsOpen = True


                                Case "backup"
                                    logdet &= "Information{Command{Backup{" & aScriptArray(rownum, 1) & "}"
                                    ' The document is marked closed afterwards, so the next file
                                    ' row or the finish-up does not close it again.
                                    logdet &= linkcopyold(newdoc, newPath, docfileName, docfileName, sfxstr, False, deleteViews, delFamilies, excludeviews, delParameters, ignorelinks, purge)
                                    docIsOpen = False


                                Case "compact", "compress"
                                    logdet &= "Information{Command{Compacting{" & aScriptArray(rownum, 1) & "}"
                                    ' As with backup, the document is treated as closed
                                    ' afterwards.
                                    logdet &= linkcompact(newdoc, deleteViews, delFamilies, excludeviews, delParameters, False, ignorelinks, purge)

                                    docIsOpen = False

                                Case "export"

                                    progForm.label.Text = "Exporting"
                                    Application.DoEvents()

                                    ' Column 0 of the trigger row decides what is exported: the
                                    ' whole model for export, every view of a named sheet set for
                                    ' set, and one named view for view.
                                    Dim exptype As String = aScriptArray(rownum, 0)

                                    Dim shortFileStr As String = getFullRevitProjectPath(newdoc)

                                    ' The project file name, made valid for file names with "-" as
                                    ' the replacement, names the whole-model exports.
                                    shortFileStr = myValidFileName(getFileNameOrPath(shortFileStr, False, True), "-")


                                    Select Case exptype.ToLower

                                        Case "export"
                                            ' Only NWC and GBXML are whole-model formats here; any
                                            ' other type is logged as unknown and nothing is
                                            ' written.
                                            Select Case exporttype
                                                Case "NWC"
                                                    Dim filenameNWC As String = shortFileStr & ".nwc"
                                                    Dim nwcOptions As New NavisworksExportOptions
                                                    newdoc.Export(newPath, filenameNWC, nwcOptions)
                                                    logdet &= "Information{Process{NWC Export{" & filenameNWC & "}"

                                                Case "GBXML"
                                                    Dim filenamegbxml As String = shortFileStr & ".xml"
                                                    Dim gbxmlOptions As New GBXMLExportOptions
                                                    newdoc.Export(newPath, filenamegbxml, gbxmlOptions)
                                                    logdet &= "Information{Process{GBXML Export{" & filenamegbxml & "}"

                                                Case Else
                                                    logdet &= "ERROR{Process{Unknown EXPORT TYPE{" & exporttype & "}"

                                            End Select

                                        Case "set"
                                            Dim setStr As String = aScriptArray(rownum, 1)
                                            ' A missing sheet set is logged and only this row is
                                            ' skipped.
                                            Dim set_ As ViewSheetSet = getViewSheetSetByName(setStr, newdoc)
                                            If set_ Is Nothing Then
                                                logdet &= "ERROR{Process{Sheet Set not found{" & setStr & "}"
                                                rownum += 1
                                                Continue Do
                                            End If
                                            logdet &= "Information{Process{Export Set{" & aScriptArray(rownum, 1) & "}"

                                            progForm.pBar.Value = 0
                                            ' The progress bar is rescaled to the set's view count
                                            ' for the export loop.
                                            progForm.pBar.Maximum = set_.Views.Size
                                            progForm.Show()

                                            Dim sheetSetViews As New SortedDictionary(Of String, Autodesk.Revit.DB.View)
                                            For Each vw As Autodesk.Revit.DB.View In set_.Views
                                                Try
                                                    ' The sorted key orders the exports by view type,
                                                    ' then scale, name and id, compared as text, so
                                                    ' scale 100 sorts before scale 50. A failed Add is
                                                    ' ignored.
                                                    sheetSetViews.Add(vw.ViewType.ToString & vw.Scale & vw.Name & vw.Id.ToString, vw)
                                                Catch
                                                End Try
                                            Next

                                            Dim esPDF As ExportPDFSettings = Nothing
                                            Dim pdfO As PDFExportOptions = Nothing

                                            ' PDF settings come from the export document or else
                                            ' the active document. If neither has them, the row is
                                            ' skipped with a FAILED record.
                                            If exporttype = "PDF" Then
                                                Dim pdfSettings As ExportPDFSettings
                                                pdfSettings = ExportPDFSettings.FindByName(newdoc, PDFSettingName)
                                                If pdfSettings Is Nothing Then
                                                    pdfSettings = ExportPDFSettings.FindByName(MYactiveDoc.doc, PDFSettingName)
                                                End If
                                                If pdfSettings Is Nothing Then
                                                    logdet = logdet & "FAILED{PDF Settings{" & PDFSettingName & "{Not found}"
                                                    rownum += 1
                                                    Continue Do
                                                End If
                                                esPDF = pdfSettings
                                                pdfO = pdfSettings.GetOptions
                                            End If

                                            For Each vw As Autodesk.Revit.DB.View In sheetSetViews.Values
                                                ' Exit Do here leaves the whole row loop, not just
                                                ' this view loop, so an abort stops the script and
                                                ' goes to finish-up.
                                                If Utils.Abort Then Exit Do
                                                If vw Is Nothing Then
                                                    logdet &= "ERROR{Process{Sheet Set View not found{" & vw.Name & "}"
                                                    Continue For
                                                Else

                                                    ' The name defaults to the view name. For PDF it
                                                    ' comes from the settings' naming rule, and a
                                                    ' non-blank naming template overrides both.
                                                    Dim namestr As String = myValidFileName(vw.Name, "-")
                                                    If exporttype = "PDF" Then
                                                        namestr = myValidFileName(myNameForPDF(pdfO.GetNamingRule, vw), "-")
                                                    End If


                                                    If doViewCleanup Then
                                                        viewcleanup(vw, vw.Document)
                                                    End If


                                                    If Not String.IsNullOrWhiteSpace(namingStr) Then
                                                        namestr = generateParameterisedViewName(vw, namingStr, True)
                                                    End If
                                                    Dim ExportNamecheckStr As String

                                                    ' A non-Nothing result from chkfileName means the
                                                    ' name is unusable, so that view is skipped while
                                                    ' the others in the set still export.
                                                    ExportNamecheckStr = chkfileName(namestr)
                                                    If ExportNamecheckStr IsNot Nothing Then
                                                        logdet &= "File Name INVALID for: " & vw.Name & "{" & namestr & "}"
                                                        Continue For
                                                    End If

                                                    progForm.label.Text = "Exporting " & exporttype & " " & vw.Name & " to " & namestr

                                                    logdet &= "Information{Process{Exporting View{" & vw.Name & "{to{" & namestr & "}"
                                                    progForm.pBar.PerformStep()
                                                    Application.DoEvents()

                                                    If Utils.Abort Then
                                                        Exit Do
                                                    End If

                                                    ' Some exporters take a ViewSet and others a list of
                                                    ' ElementIds, so both are built holding the same
                                                    ' view.
                                                    Dim liVwSet As New ViewSet
                                                    liVwSet.Insert(vw)

                                                    Dim vwID As New List(Of ElementId)
                                                    vwID.Add(vw.Id)
                                                    Try
                                                        Select Case exporttype
                                                            Case "PDF"
                                                                ' Each PDF export is wrapped in its own transaction,
                                                                ' committed right after the export call.
                                                                Using t As New Transaction(newdoc, "Exporting PDF")
                                                                    t.Start()

                                                                    newdoc.Export(newPath, vwID, esPDF.GetOptions)
                                                                    t.Commit()
                                                                End Using
                                                                logP(ps, "After PDF Export" & vw.Name)
                                                            Case "PDFOld"
                                                                ' The older route prints through the document's
                                                                ' print manager with the named printer, using only
                                                                ' the selected views.
                                                                Using t As New Transaction(newdoc, "Exporting PDF")
                                                                    t.Start()
                                                                    'the print manager in Revit
                                                                    Dim pm As PrintManager = newdoc.PrintManager

                                                                    pm.PrintRange = PrintRange.Select

                                                                    pm.SelectNewPrintDriver(printername)
                                                                    pm.Apply()
                                                                    pm = newdoc.PrintManager
                                                                    ' The named print setting is applied only when it
                                                                    ' exists; otherwise the printer's current setup is
                                                                    ' kept.
                                                                    Dim pagesetup As New PrintSTP(pm, mcommandData, Nothing)

                                                                    If pagesetup.PrintSettingNames.Contains(printersettingname) Then
                                                                        pagesetup.SettingName = printersettingname
                                                                        pagesetup.Save()
                                                                        pm.Apply()
                                                                    End If


                                                                    Try

                                                                        ' Each setting is tried on its own, so a driver that
                                                                        ' rejects one still gets the other and the final
                                                                        ' Apply.
                                                                        With pm
                                                                            Try
                                                                                If .IsVirtual <> 0 Then
                                                                                    'if it is a pdf writer set Combined to False
                                                                                    .CombinedFile = False
                                                                                End If
                                                                            Catch ex As Exception
                                                                            End Try
                                                                            Try
                                                                                .CopyNumber = 1
                                                                            Catch ex As Exception
                                                                            End Try
                                                                            .Apply()
                                                                        End With


                                                                    Catch ex As Exception
                                                                        MsgBox(ex.Message & vbCrLf & ex.StackTrace)
                                                                    End Try

                                                                    logP(ps, "Before PDF Export" & vw.Name)

                                                                    ' printStuff receives the printer, the export path,
                                                                    ' the one-view set and the naming template, so each
                                                                    ' view prints as its own file.
                                                                    PrintMgrForm.printStuff(pm, printername, newPath, liVwSet, newdoc, True, printersettingname, namingStr, True)
                                                                    t.Commit()
                                                                End Using
                                                                logP(ps, "After PDF Export" & vw.Name)

                                                            Case "IMG"
                                                                ' Uses the settings held from the last imgconfig
                                                                ' row.
                                                                localExportImage(imgConfig, vw, newPath, namestr, newdoc)


                                                            Case "DWG"
                                                                logP(ps, "Before DWG Export" & vw.Name)
                                                                ' Uses the DWG options from the last dwgconfig row,
                                                                ' or the defaults when there was none.
                                                                newdoc.Export(newPath, namestr, vwID, DWGOptions)
                                                                logP(ps, "After DWG Export" & vw.Name)

                                                            Case "DWF"
                                                                Dim dwfo As New DWFExportOptions
                                                                newdoc.Export(newPath, namestr, liVwSet, dwfo)

                                                            Case "IFC"


                                                                Using t As New Transaction(newdoc, "IFC Export")
                                                                    Dim IfcOpts As New IFCExportOptions
                                                                    ' The configuration's options are filled for this
                                                                    ' view before the transaction starts. The export
                                                                    ' then runs inside the transaction.
                                                                    currentIfcConfig.UpdateOptions(IfcOpts, vw.Id)
                                                                    t.Start()

                                                                    logP(ps, "Before IFC Export - " & vw.Name)
                                                                    newdoc.Export(newPath, namestr, IfcOpts)
                                                                    logP(ps, "After IFC Export - " & vw.Name)

                                                                    t.Commit()
                                                                End Using


                                                            Case "FBX"

                                                                Dim fbxo As FBXExportOptions = New FBXExportOptions
                                                                newdoc.Export(newPath, namestr, liVwSet, fbxo)


                                                            Case "SAT"
                                                                Dim saTo As SATExportOptions = New SATExportOptions

                                                                newdoc.Export(newPath, namestr, vwID, saTo)

                                                            Case "DXF"
                                                                Dim dxfo As New DXFExportOptions

                                                                ' Uses the options found by the last dxfconfig row;
                                                                ' the local dxfo is not passed.
                                                                newdoc.Export(newPath, namestr, vwID, dxfoptions)


                                                            Case Else
                                                                logdet &= "ERROR{Process{Unknown EXPORT TYPE{" & exporttype & "}"

                                                        End Select
                                                        Application.DoEvents()
                                                        If Utils.Abort Then
                                                            Exit Do
                                                        End If

                                                        logdet &= "Information{Process{" & exporttype & " export to{" & newPath & "{" & namestr & "}"
                                                    Catch ex As Exception
                                                        ' Any exporter exception is shown with its stack
                                                        ' trace and stops the whole script, not only this
                                                        ' view.
                                                        MsgBox(ex.Message & ControlChars.NewLine & ex.StackTrace, vbOKOnly)
                                                        Exit Do
                                                    End Try
                                                End If
                                            Next
                                            progForm.Hide()


                                        Case "view"
                                            Dim vwstr As String = aScriptArray(rownum, 1)

                                            ' A missing view is logged and only this row is
                                            ' skipped.
                                            Dim vw As Autodesk.Revit.DB.View = getViewByName(vwstr, newdoc, ViewType.Undefined, False, False)
                                            Dim vwID As New List(Of ElementId)
                                            If vw Is Nothing Then
                                                logdet &= "ERROR{Process{View not found{" & vwstr & "}"
                                                rownum += 1
                                                Continue Do
                                            Else

                                                If doViewCleanup Then
                                                    viewcleanup(vw, newdoc)
                                                End If

                                                logdet &= "Information{Process{Exporting to{" & aScriptArray(rownum, 1) & "}"
                                                ' Naming follows the sheet set case, except that the
                                                ' PDF naming rule is not used here.
                                                Dim namestr As String = myValidFileName(vw.Name, "-")
                                                If Not String.IsNullOrWhiteSpace(namingStr) Then
                                                    namestr = generateParameterisedViewName(vw, namingStr, True)
                                                End If
                                                Dim ExportNamecheckStr As String

                                                ExportNamecheckStr = chkfileName(namestr)
                                                ' An invalid name skips this row, since there is
                                                ' only the one view to export.
                                                If ExportNamecheckStr IsNot Nothing Then
                                                    logdet &= "File Name INVALID for: " & vw.Name & "{" & namestr & "}"
                                                    rownum += 1
                                                    Continue Do
                                                End If

                                                Dim vset As New ViewSet
                                                vset.Insert(vw)
                                                vwID.Add(vw.Id)
                                                progForm.label.Text = "Exporting " & exporttype & " " & vw.Name & " to " & namestr
                                                Application.DoEvents()

                                                Try
                                                    ' The same export types as for a sheet set, except
                                                    ' that PDF and PDFOld are not handled for a single
                                                    ' view and fall to the unknown-type record.
                                                    Select Case exporttype

                                                        Case "IMG"
                                                            localExportImage(imgConfig, vw, newPath, namestr, newdoc)

                                                        Case "DWG"
                                                            newdoc.Export(newPath, namestr, vwID, DWGOptions)

                                                        Case "DWF"
                                                            Dim dwfo As New DWFExportOptions
                                                            newdoc.Export(newPath, namestr, vset, dwfo)

                                                        Case "IFC"

                                                            Using t As New Transaction(newdoc, "IFC Export")
                                                                Dim IfcOpts As New IFCExportOptions
                                                                currentIfcConfig.UpdateOptions(IfcOpts, vw.Id)

                                                                t.Start()
                                                                newdoc.Export(newPath, namestr, IfcOpts)
                                                                t.Commit()
                                                            End Using

                                                        Case "FBX"

                                                            Dim fbxo As FBXExportOptions = New FBXExportOptions
                                                            newdoc.Export(newPath, namestr, vset, fbxo)

                                                        Case "SAT"
                                                            Dim saTo As SATExportOptions = New SATExportOptions
                                                            newdoc.Export(newPath, namestr, vwID, saTo)


                                                        Case "DXF"
                                                            Dim dxfo As New DXFExportOptions

                                                            newdoc.Export(newPath, namestr, vwID, dxfoptions)

                                                        Case Else
                                                            logdet &= "ERROR{Process{Unknown EXPORT TYPE{" & exporttype & "}"

                                                    End Select

                                                    logdet &= "Information{Process{" & exporttype & " export to{" & newPath & "{" & namestr & "}"
                                                    Application.DoEvents()
                                                    If Utils.Abort Then
                                                        Exit Do
                                                    End If

                                                Catch ex As Exception
                                                    MsgBox(ex.Message & ControlChars.NewLine & ex.StackTrace, vbOKOnly)
                                                    Exit Do

                                                End Try
                                            End If
                                            Application.DoEvents()
                                            If Utils.Abort Then
                                                Exit Do
                                            End If

                                    End Select
                                    ' Clearing the step means a later trigger row runs nothing
                                    ' unless a keyword or process row sets it again.
                                    processStep = Nothing
                                    If Utils.Abort Then
                                        Exit Do
                                    End If

                            End Select
#End Region 'Processes


                            ' Reached after a trigger row finishes; the settings-only rows
                            ' advanced earlier.
                            rownum += 1
                        End If

                    Loop
' Reached after the last row, after any Exit Do, or from the abort jump in the timing wait.
Exit1:

                    ' The log so far is written out before the document is closed and the forms
                    ' are torn down.
                    writelog("" & vbCrLf & "Post post errorlog: " & vbCrLf & logdet.Replace("{", ",").Replace("}", vbCrLf), "", False, False, False, False, False, False)

                    ' A document left open by the script is closed without saving.
                    If docIsOpen Then
                        Try
                            newdoc.Close(False)
                            logdet = logdet & "Information{Command{Finish Up - Document Closed}"
                            docIsOpen = False
                        Catch ex As Exception
                            logdet = logdet & "Information{Command{Active Document NOT Closed}"
                        End Try

                    End If

                    Try

                        ' Close failures are logged with the full log so far, and do not stop the
                        ' remaining finish-up.
                        progForm.Close()
                    Catch ex As Exception
                        writelog("" & vbCrLf & "Error" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace & vbCrLf & logdet.Replace("{", ",").Replace("}", vbCrLf), "", False, False, False, False, False, False)

                    End Try
                    Try

                        countdown.Close()
                    Catch ex As Exception
                        writelog("" & vbCrLf & "Error" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace & vbCrLf & logdet.Replace("{", ",").Replace("}", vbCrLf), "", False, False, False, False, False, False)

                    End Try

                    ' The shared abort flag is reset so the next run does not stop at once.
                    Utils.Abort = False
                    ' The caller receives the log converted by myBracksToCRLF. This happens only
                    ' when the loop ends normally, not when an exception reaches the outer
                    ' handler.
                    logStr = myBracksToCRLF(logdet)

                Finally
                    ' Runs even when an exception leaves the row loop, so both forms are always
                    ' disposed.
                    If Not progForm Is Nothing Then
                        progForm.Dispose()
                    End If
                    countdown.Dispose()
                End Try
                logP(ps, "End of routine")
            Else
                ' Reached when the dialog's control file did not exist, or when the parsed script
                ' came back as Nothing.
                MsgBox("Empty string. This should not happen.")
            End If
        Catch ex As Exception
            ' Any exception in the run is shown and logged together with the log gathered so far.
            ' logStr is then left as the caller passed it.
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            writelog("" & vbCrLf & "Error" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace & vbCrLf & logdet.Replace("{", ",").Replace("}", vbCrLf), "", False, False, False, False, False, False)
        End Try
        ' The final log write happens on every path past parsing, so on a normal finish the log
        ' appears twice: once above and once here.
        writelog("" & vbCrLf & logdet.Replace("{", ",").Replace("}", vbCrLf), "", False, False, False, False, False, False)

        If kill Then
            writelog("" & vbCrLf & "Attempting to Kill Revit", "", False, False, False, False, False, False)
            ' Shell waits up to 1000 ms. It returns zero if the helper exits within that time,
            ' otherwise its process ID, so the result is True only when the helper is still
            ' running after a second.
            processScript = Shell(Command.arInstall & "killRVT.exe Revit", AppWinStyle.NormalFocus, True, 1000) <> 0

        Else
            ' Batch mode is cleared only here, so a kill run leaves it set.
            Command.batchMode = False
        End If


    End Function


End Class
