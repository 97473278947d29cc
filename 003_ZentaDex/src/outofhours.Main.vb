' Runs a batch of Revit jobs described by a text control file that has one keyword per row and
' "{"-separated fields. main asks for the control file, parses it into a row-by-column string
' array and walks the rows in order. Definition rows set shared state: export path, file type,
' export configs, parameter and deletion lists, and a timing window. Action rows (update, save,
' compact, set, view, export) set exportGo and currentTask, and a second dispatch then runs that
' task against the current document. An optional timing window holds every row until the start
' time and rolls the window forward a day once it has passed. Every step appends "{"/"}"-delimited
' records to myLog, which is shown and written out at the end; the breakout label is the shared
' exit for aborts and errors. Option Compare Text makes =, Select Case and Like string matches in
' this file case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Math
Imports System.Threading
Imports ADMF
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.ExternalService
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.FileIO.FileIOException
Imports BIM.IFC.Export.UI
Imports System.Windows.Forms.Form

Partial Public Class outofhours
    Implements IExternalCommand

    ''' <summary>
    ''' Modal entry point. A cancelled dialog returns before any state changes, and a missing
    ''' control file ends with a message. Otherwise every path, including aborts and errors, passes
    ''' through the breakout close-down before the log is written.
    ''' </summary>
    Public Sub main()
        writelog("Outofhours / Main Started", "", False, False, False, False, False, False)
        Dim aoutOfHoursForm As New outOfHoursForm

        Dim docReloaded As Boolean = False
        writelog("Outofhours / About to show dialogue", "", False, False, False, False, False, False)
        If aoutOfHoursForm.ShowDialog = System.Windows.Forms.DialogResult.Cancel Then
            writelog("Outofhours / Dialogue cancelled", "", False, False, False, False, False, False)
            Return
        Else
            writelog("Outofhours / Dialogue NOT cancelled", "", False, False, False, False, False, False)
        End If
        ' abort and proceed are not locals; both are polled inside the timing wait loop. Resetting
        ' them here stops a value left over from an earlier run from ending or skipping the first
        ' wait.
        abort = False
        proceed = False

        ' The path is read from the form after it closes; nothing checks it until File.Exists
        ' below.
        Dim controlFile As String = aoutOfHoursForm.tbControlFile.Text
        Dim myLog As String = ""
        ' A kill or quit row only sets this flag. Revit is terminated at the very end, after the
        ' log has been shown and written, so the log survives.
        Dim closeRevit As Boolean = False
        If File.Exists(controlFile) Then
            writelog("Outofhours / Control File Exists : " + wrap(controlFile, False, False, ","), "", False, False, False, False, False, False)

            ' Takes the first process named Revit that the system lists; it serves only as the
            ' target handed to logP at each checkpoint.
            Dim myRevit As System.Diagnostics.Process = Process.GetProcessesByName("Revit")(0)

            ' Set by an audit row and passed to openDocWithWorksets for every later file row, so
            ' it affects only files opened after it.
            Dim audit As Boolean = False
            Dim currentTask As String
            Dim projectPath As String
            ' startTime and EndTime bound the processing window. A timing row sets them, and the
            ' gate below moves both by whole days.
            Dim startTime As Date
            Dim EndTime As Date
            ' Set by an exportpath row. Every export, copy, move, delete and backup row uses the
            ' value current at the time that row runs.
            Dim exportLocation As String
            Dim namingTemplate As String
            Dim exportFiletype As String
            ' Only an addversion row fills this; it is passed to linkcopyold for save rows.
            Dim fileNameSuffix As String
            ' Raw text from deleteviews rows, passed unchanged to processDeletion, linkcopyold and
            ' linkcompact.
            Dim viewsToDelete As String
            Dim filesNotToDelete As String
            Dim myPrintingName As String
            Dim mySettingsName As String
            Dim pdfsettingname As String
            Dim myIFCConfigurationsMap As myIFCExportConfigurationsMapOverrides
            Dim ifcconfig As IFCExportConfiguration

            ' Created now but shown only once a timing row is read; it displays either the time
            ' left to wait or the time left to run.
            Dim mCountDown As New countDownForm

            'variables
            Dim starttiming As Boolean = False
            Dim nextDayFound As Boolean = False

            logP(myRevit, "Routine Start Up")
            ' Rows split on newlines and fields on "{", giving mArray(row, column) with the
            ' keyword in column 0 and arguments from column 1. For example, "exportpath{C:\Out{1"
            ' yields exportpath, C:\Out and 1. The array is rectangular, so its column bound comes
            ' from the widest row.
            Dim mArray(,) As String = stringToArray(textFileRead(controlFile, True), False, vbNewLine, "{", -1, -1)

            Dim imgexpSettings() As String = Nothing
            Dim folderpath As String = ""
            Dim includeSubFolders As Boolean = False
            Dim doViewCleanUp As Boolean = False
            Dim includePurge As Boolean = False
            ' Family names from deletefamily rows. They accumulate until a "deletefamily{clear"
            ' row and reach every later update, save and compact.
            Dim masterFileTypeList As New List(Of String)
            ' Parameter updaters from parameter rows, kept the same way until "parameter{clear".
            Dim masterParameterList As New List(Of myParameterUpdaterClass)
            Dim ignoreLinks As Boolean = False

            ' The document that action rows work on. A file row opens it; otherwise an update row,
            ' or the first action row, falls back to the active document.
            Dim amyDocument As Document = Nothing

            Dim progressDialog As New ProgressForm
            progressDialog.HelpButton = True
            With progressDialog
                .pBar.Minimum = 0
                ' The maximum is fixed at the row count at parse time. Rows that processfolder
                ' inserts later do not raise it, and PerformStep stops at the maximum.
                .pBar.Maximum = mArray.GetUpperBound(0)
                .pBar.Step = 1
            End With
            progressDialog.myBringToFront
            progressDialog.Text = "Exporting Views"

            ' Marks the current row as an action. When it is False after the keyword dispatch, the
            ' row is only a definition and the loop moves on.
            Dim exportGo As Boolean = False
            ' Default DWG and DXF options stay in use until a dwgconfig or dxfconfig row replaces
            ' them.
            Dim dwgo As New DWGExportOptions
            Dim dxfo As New DXFExportOptions

            ' A manual index is used instead of a For loop because processfolder rewrites mArray
            ' and steps back, and several branches skip a row with "i += 1" and Continue While.
            Dim i As Integer = 0
            ' The bound is re-read on every pass, so rows that processfolder inserts are still
            ' reached.
            While i <= mArray.GetUpperBound(0)
                ' A False from authCounter ends the row loop. Execution then falls into the same
                ' close-down code as breakout.
                If Not authCounter(3, 10, i) Then
                    Exit While
                End If


                ' A row is treated as blank when its keyword is whitespace or its column 1 is
                ' Nothing. Such rows are skipped without logging or moving the progress bar.
                If String.IsNullOrWhiteSpace(mArray(i, 0)) Or mArray(i, 1) Is Nothing Then
                    'blank line.
                    'do nothing, don't write to report
                    i += 1
                    Continue While
                Else
                    'write to report
                    progressDialog.label.Text = "Process: " + mArray(i, 0) + ":" + mArray(i, 1)
                    progressDialog.pBar.PerformStep()
                    ' DoEvents lets the progress and countdown forms repaint and take clicks
                    ' between rows, since all of this runs on the UI thread.
                    System.Windows.Forms.Application.DoEvents()
                    exportGo = False
                End If

                ' Timing gate, active only after a timing row. It waits until startTime, then runs
                ' the row if Now is inside the window. If the window has already ended, both ends
                ' move one day and it waits again. Example: with a 19:00 to next-day 07:00 window,
                ' a row reached at 07:30 moves the window to 19:00 that evening until 07:00 the
                ' day after. The check happens between rows only, so a long export is never cut
                ' off.
                While starttiming = True
                    If Now < startTime Then
                        mCountDown.Text = "Waiting"
                        mCountDown.myBringToFront
                    End If
                    '############if the time hasnt come yet, then wait.
                    While Now < startTime
                        progressDialog.Visible = False

                        Dim timeToWait As TimeSpan = startTime.Subtract(Now)
                        ' The "c" format is [d.]hh:mm:ss[.fffffff]; cutting at the last "." drops
                        ' the fractional seconds. For example, "02:15:30.1234567" shows as
                        ' "02:15:30".
                        Dim stw As String = timeToWait.ToString("c")
                        Dim p As Integer = stw.LastIndexOf(".")
                        mCountDown.lblLeft.Text = stw.Substring(0, p)
                        mCountDown.Refresh()

                        If abort = True Then
                            ' Abort while waiting skips all remaining rows and goes straight to
                            ' the close-down code.
                            GoTo breakout
                        End If
                        System.Windows.Forms.Application.DoEvents()
                        ' Proceed starts the window immediately by moving startTime to Now.
                        ' EndTime moves one day forward when it would otherwise fall before the
                        ' new start.
                        If proceed = True Then
                            startTime = Now
                            proceed = False
                            If EndTime < startTime Then
                                EndTime = EndTime.AddDays(1)
                            End If
                        End If

                        ' Sleep blocks the UI thread, so the DoEvents call above is the only
                        ' chance for the countdown form to react.
                        Thread.Sleep(2000)
                    End While
                    ''############ if the set time has come then do the code below this##############################
                    If Now >= startTime And Now <= EndTime Then
                        progressDialog.Visible = True
                        progressDialog.myBringToFront
                        mCountDown.Text = "Processing"

                        Dim timeToRun As TimeSpan = EndTime.Subtract(Now)
                        Dim srr As String = timeToRun.ToString("c")
                        Dim p As Integer = srr.LastIndexOf(".")
                        mCountDown.lblLeft.Text = srr.Substring(0, p)
                        mCountDown.Refresh()

                        If abort = True Then
                            GoTo breakout
                        End If
                        System.Windows.Forms.Application.DoEvents()
                    End If
                    ' A passed window moves forward by exactly one day and the outer loop repeats.
                    ' Anything else exits the gate so the row runs.
                    If Now > EndTime Then
                        startTime = startTime.AddDays(1)
                        EndTime = EndTime.AddDays(1)
                    Else
                        Exit While
                    End If
                End While

                ' First dispatch on the lower-cased keyword. Definition keywords only change
                ' state; action keywords set exportGo and currentTask for the second dispatch
                ' below.
                Select Case mArray(i, 0).ToLower
                    Case "reloadfamilies"
                        ' Family rows need a document that this routine has opened or taken
                        ' (docReloaded). Otherwise the message box appears and Exit While ends the
                        ' whole run, not just this row.
                        If Not docReloaded Then
                            MsgBox("File must be open for family reloading. Aborted!")
                            Exit While
                        End If
                        Dim familyFolder As String = mArray(i, 1)
                        If Not Directory.Exists(familyFolder) Then
                            MsgBox("Reload Families folder does not exist{" + familyFolder)
                            Exit While
                        End If

                        Dim pars As Boolean = False
                        Dim bothSubfolders As Boolean = False
                        Dim excelPath As String = ""

                        ' Optional columns: 2 sets subfolders, 3 sets overwrite parameters, 4
                        ' gives an Excel control file that switches to the class-based reload.
                        If mArray.GetUpperBound(1) >= 2 Then pars = isTrue(mArray(i, 2))
                        ' These bounds checks test the width of the whole array, set by its widest
                        ' row, not the length of this row. A column can therefore exist yet be
                        ' empty for this row, and isTrue decides what that means.
                        If mArray.GetUpperBound(1) >= 3 Then bothSubfolders = isTrue(mArray(i, 3))
                        If mArray.GetUpperBound(1) >= 4 Then excelPath = mArray(i, 4)

                        'reloadFamilies
                        myLog += "Information{Definition{ReloadFamilies{" + _
                            mArray(i, 1) + "{SubFolders: " + CStr(includeSubFolders) + "{Overwrite Pars: " _
                            + CStr(bothSubfolders) + "{Excel Control File: " + myWrap(excelPath, """", False, False) + "}"
                        ' Without an Excel control file, the module-level reloadFamilies runs on
                        ' the folder. With one, the class-based reload runs, and each of its
                        ' "}"-terminated records is tagged below.
                        If String.IsNullOrWhiteSpace(excelPath) Then
                            myLog += reloadFamilies(amyDocument, familyFolder, Nothing, bothSubfolders, pars)
                        Else
                            Dim comres As String = reloadFamiliesClass.reloadFamilies(amyDocument, familyFolder, excelPath, bothSubfolders, , , False, True, pars)
                            comres = "-- Reload Families{" + comres
                            ' Tagging trace: "A{ok}B{ok}" becomes "-- Reload Families{A{ok}--
                            ' Reload Families{B{ok}-- Reload Families{", and trimEnd removes the
                            ' trailing tag left after the last record.
                            myLog += trimEnd(comres.Replace("}", "}-- Reload Families{"), "-- Reload Families{")
                        End If

                    ' Reloads one family: column 1 goes in as a one-item list, the folder argument
                    ' is Nothing, and column 2 optionally sets overwrite.
                    Case "reloadfamily"
                        If Not docReloaded Then
                            MsgBox("File must be open for family reloading. Aborted!")
                            Exit While
                        End If
                        Dim overWrite As Boolean = False

                        If mArray.GetUpperBound(1) >= 2 Then overWrite = isTrue(mArray(i, 2))
                        Dim la As New List(Of String)
                        la.Add(mArray(i, 1))

                        'reloadFamilies
                        myLog += "Information{Definition{Reload Family{" _
                            + mArray(i, 1) + "{Overwrite Pars: " _
                            + CStr(overWrite) + "}"
                        myLog += reloadFamilies(amyDocument, Nothing, la, overWrite, False)

                    ' Loads families from a folder. Columns 2 to 5 are optional: subfolders,
                    ' overwrite existing, overwrite parameters, and an Excel control file that
                    ' switches to the class-based loader.
                    Case "loadfamilies"
                        If Not docReloaded Then
                            MsgBox("File must be open for family loading. Aborted!")
                            Exit While
                        End If
                        Dim familyFolder As String = mArray(i, 1)
                        Dim pars As Boolean = False
                        Dim existing As Boolean = False
                        Dim subFolders As Boolean = False
                        Dim excelPath As String = ""

                        If mArray.GetUpperBound(1) >= 2 Then subFolders = isTrue(mArray(i, 2))
                        If mArray.GetUpperBound(1) >= 3 Then existing = isTrue(mArray(i, 3))
                        If mArray.GetUpperBound(1) >= 4 Then pars = isTrue(mArray(i, 4))
                        If mArray.GetUpperBound(1) >= 5 Then excelPath = mArray(i, 5)

                        'reloadFamilies
                        myLog += "Information{Definition{LoadFamilies{" _
                            + mArray(i, 1) + "{SubFolders: " + subFolders.ToString _
                            + "{Overwrite Existing: " + existing.ToString _
                            + "{Overwrite Pars: " + pars.ToString _
                            + "{Excel Control File: " + myWrap(excelPath, """", False, False) + "}"
                        If String.IsNullOrWhiteSpace(excelPath) Then
                            myLog += loadFamilies(amyDocument, mArray(i, 1), Nothing, existing, pars)
                        Else
                            Dim comres As String = reloadFamiliesClass.reloadFamilies(amyDocument, familyFolder, excelPath, pars, , , False, False, subFolders)
                            comres = "-- Load Families{" + comres
                            ' The class-based loader's records get the same tagging as
                            ' reloadfamilies, here with "-- Load Families{".
                            myLog += trimEnd(comres.Replace("}", "}-- Load Families{"), "-- Load Families{")
                        End If

                    ' Loads one family file. Column 2 sets overwrite existing and column 3 sets
                    ' overwrite parameters.
                    Case "loadfamily"
                        If Not docReloaded Then
                            MsgBox("File must be open for family loading. Aborted!")
                            Exit While
                        End If
                        Dim existing As Boolean = False
                        Dim parameters As Boolean = False

                        If mArray.GetUpperBound(1) >= 2 Then existing = isTrue(mArray(i, 2))
                        If mArray.GetUpperBound(1) >= 3 Then parameters = isTrue(mArray(i, 3))
                        Dim la As New List(Of String)
                        la.Add(mArray(i, 1))

                        'reloadFamilies
                        myLog += "Information{Definition{LoadFamily{" _
                            + mArray(i, 1) + "{Overwrite Existing: " + existing.ToString _
                            + "{Overwrite Pars: " + parameters.ToString + "}"
                        myLog += loadFamilies(amyDocument, Nothing, la, existing, parameters)

                    Case "ignorelinks"
                        ' Stays in force for every later save and compact row until another
                        ' ignorelinks row changes it.
                        ignoreLinks = isTrue(mArray(i, 1))
                        myLog += "Information{Definition{IgnoreLinks{" + ignoreLinks.ToString + "}"

                    ' Update is an action row. It adopts the active document when none is open and
                    ' marks it as held, so later family rows may run against it.
                    Case "update"
                        exportGo = True
                        currentTask = "update"
                        If amyDocument Is Nothing Then amyDocument = MYactiveDoc.doc
                        If Not amyDocument Is Nothing Then docReloaded = True

                    ' A clear row empties the list. Any other row adds an updater named by column
                    ' 1, with an optional value in column 2 and operation in column 3, which later
                    ' update, save and compact rows apply.
                    Case "parameter"
                        If mArray(i, 1).ToLower = "clear" Then
                            myLog += "Information{Definition{Parameters Cleared}"
                            masterParameterList.Clear()
                        Else
                            Dim myparUpdater As New myParameterUpdaterClass
                            myparUpdater.Name = mArray(i, 1)
                            myLog += "Information{Definition{Parameter{" + _
                                mArray(i, 1) + "}"
                            If mArray.GetUpperBound(1) >= 2 Then

                                myparUpdater.ValueStr = mArray(i, 2)
                                myLog += "Information{Definition{ParameterValue{" + _
                                    mArray(i, 2) + "}"
                            End If

                            If mArray.GetUpperBound(1) >= 3 Then

                                myparUpdater.Operation = mArray(i, 3)
                                myLog += "Information{Definition{ParameterValue{" + _
                                    mArray(i, 3) + "}"
                            End If

                            masterParameterList.Add(myparUpdater)
                        End If

                        'string list
                        'string list with exclude list
                    Case "deleteviews"
                        If mArray(i, 1).ToLower.Equals("clear") Then
                            viewsToDelete = ""
                            myLog += "Information{Definition{DeleteViews{Cleared}"
                        Else
                            viewsToDelete = mArray(i, 1)
                            myLog += "Information{Definition{DeleteViews{" + _
                                mArray(i, 1) + "}"
                            If mArray.GetUpperBound(1) >= 2 Then
                                filesNotToDelete = mArray(i, 2)
                                myLog += "Information{Definition{DeleteViews Exclude{" + _
                                    mArray(i, 2) + "}"
                            End If
                        End If

                    ' Family names accumulate across rows. Clear empties the whole list.
                    Case "deletefamily"
                        If mArray(i, 1).ToLower.Equals("clear") Then
                            masterFileTypeList.Clear()
                            myLog += "Information{Definition{DeleteFamily{Cleared}"
                        Else
                            masterFileTypeList.Add(mArray(i, 1))
                            myLog += "Information{Definition{DeleteFamily{" + _
                                mArray(i, 1) + "}"
                        End If

                    ' Expands a folder into per-file blocks. The rows after this one, up to the
                    ' next processfolder row or the end, form a template that is repeated under a
                    ' "file" row for each matching file. The expanded rows then go into mArray in
                    ' place of the block.
                    Case "processfolder"
                        If mArray.GetUpperBound(1) >= 1 Then
                            folderpath = mArray(i, 1)
                            If Not Directory.Exists(folderpath) Then
                                MsgBox("Process Folder: " + folderpath + " does not exist. Aborted.")
                                Exit While
                            End If
                        End If
                        If mArray.GetUpperBound(1) >= 2 Then includeSubFolders = isTrue(mArray(i, 2))
                        ' The default search is for rfa files. A column 3 containing "rvt"
                        ' switches to rvt, and an empty rfa search also falls back to rvt.
                        Dim fileexten As String = "rfa"
                        If mArray.GetUpperBound(1) >= 3 Then
                            If mArray(i, 3).ToLower.Contains("rvt") Then
                                fileexten = "rvt"
                            End If
                        End If

                        ' endLine is exclusive: it points at the next processfolder row, or one
                        ' past the last row. AndAlso stops the index from going past the array.
                        Dim endLine As Integer = i + 1
                        While (endLine < mArray.GetUpperBound(0) + 1) AndAlso mArray(endLine, 0).ToLower() <> "processfolder"
                            endLine += 1
                        End While

                        Dim mycollection() As IO.FileInfo = getFiles(folderpath, "*." + fileexten, includeSubFolders, True, "*.####." + fileexten)
                        If mycollection.Count = 0 Then
                            mycollection = getFiles(folderpath, "*." + "rvt", includeSubFolders, True, "*.####." + "rvt")
                            If mycollection.Count = 0 Then
                                MsgBox("Process Folder: " + folderpath + " contains no family / project files. Aborted.")
                                Exit While
                            End If
                        End If
                        Dim myNumber As Integer = (mycollection.Count() * (endLine - i)) - 1

                        Dim filestring As String = ""
                        ' Builds "file{path}" followed by each template row, rejoined with "{" and
                        ' ended with "}". Two files and a two-row template give six rows: file a,
                        ' row 1, row 2, file b, row 1, row 2.
                        For fs As Integer = 0 To mycollection.GetUpperBound(0)
                            filestring += "file{" + mycollection(fs).FullName + "}"
                            For m As Integer = i + 1 To endLine - 1
                                filestring += myCombine(mArray, m, "{") + "}"
                            Next
                        Next

                        ' The string is re-parsed with "}" as the row separator and "{" as the
                        ' field separator, matching how it was built above.
                        Dim linein(,) As String = stringToArray(filestring, False, "}", "{", -1, -1)

                        mArray = insertArray(mArray, linein, i, endLine)
                        ' Steps back one because the end of this iteration adds one, so the next
                        ' pass reads the first inserted "file" row at index i.
                        i -= 1

                    Case "purge"
                        ' Purge cannot be turned off once set; it is passed to every later update,
                        ' save and compact.
                        includePurge = True
                    Case "viewcleanup"
                        ' Affects only set and view exports, where each view is cleaned up before
                        ' it is exported.
                        If isTrue(mArray(i, 1)) Then
                            doViewCleanUp = True
                        Else
                            doViewCleanUp = False
                        End If

                    Case "kill", "quit"
                        myLog += "Information{Command{Kill Revit Set}"
                        closeRevit = True

                    ' Pauses for column 1 minutes, converted to milliseconds for errorLog; for
                    ' example, 5 becomes 300000. The forms are hidden during the pause and shown
                    ' again afterwards, and any error while changing their visibility is ignored.
                    Case "wait"
                        Try
                            progressDialog.Visible = False
                            If starttiming = True Then
                                mCountDown.Visible = False
                            End If
                        Catch ex As Exception

                        End Try
                        myLog += "Information{Definition{Paused{" _
                            + mArray(i, 1) + " minutes}"
                        errorLog("Out of Hours Paused for " + mArray(i, 1) + " minutes.", _
                                 "ZentaDex Information", True, False, CInt(mArray(i, 1)) * 60000, Nothing, Nothing)
                        Try
                            progressDialog.Visible = True
                            If starttiming = True Then
                                mCountDown.Visible = True
                            End If
                        Catch ex As Exception

                        End Try

                    ' Column 1 is the start as "H:M" or "H:M:D", where D is a day offset; column 2
                    ' is an optional end in the same form. Example: "22:00:1{06:00:1" gives a
                    ' start of tomorrow at 22:00. endD is 1 + 1 = 2, so the end is the day after
                    ' tomorrow at 06:00.
                    Case "timing"
                        Dim startTimeTotal() As String = mArray(i, 1).Split(":")
                        Dim endTimeTotal() As String

                        Dim usingEndTime As Boolean = False
                        If mArray.GetUpperBound(1) > 1 Then
                            If Not String.IsNullOrWhiteSpace(mArray(i, 2)) Then
                                endTimeTotal = mArray(i, 2).Split(":")
                            Else
                                usingEndTime = True
                            End If
                        Else
                            usingEndTime = True
                        End If

                        ' From this row on, every row passes through the timing gate at the top of
                        ' the loop.
                        starttiming = True

                        Dim startD As Integer = 0
                        Dim endD As Integer = 0
                        If startTimeTotal.GetUpperBound(0) > 1 Then
                            startD = CInt(startTimeTotal(2))
                        End If
                        If Not endTimeTotal Is Nothing Then
                            If endTimeTotal.GetUpperBound(0) > 1 Then
                                endD = startD + (CDbl(endTimeTotal(2)))
                            End If
                        End If
                        ' Hours and minutes come from the string parts by implicit conversion.
                        ' Values outside 0–23 or 0–59 make the Date constructor throw.
                        startTime = New Date(Now.Date.Year, Now.Date.Month, Now.Date.Day, startTimeTotal(0), startTimeTotal(1), "0").AddDays(startD)
                        If nextDayFound = True Then
                            If Now > startTime Then
                                startTime = startTime.AddDays(1)
                            End If
                        End If
                        If usingEndTime = False Then
                            EndTime = New Date(Now.Date.Year, Now.Date.Month, Now.Date.Day, endTimeTotal(0), endTimeTotal(1), "0").AddDays(endD)
                        Else
                            'If there's no end time, consider endtime to be ten days on
                            EndTime = startTime.AddDays(10)
                        End If
                        ' Keeps the end after the start. For example, "22:00{06:00" read at 15:00
                        ' gives a 06:00 end today, which this loop moves to 06:00 tomorrow.
                        Do Until EndTime > startTime
                            EndTime = EndTime.AddDays(1)
                        Loop
                        mCountDown.lblStart.Text = startTime.ToShortTimeString + " -- " + startTime.ToShortDateString
                        mCountDown.lblEnd.Text = EndTime.ToShortTimeString + " -- " + EndTime.ToShortDateString
                        mCountDown.Show()
                        mCountDown.Text = "Waiting"
                        mCountDown.myBringToFront
                        myLog += "Information{Definition{Timing{" _
                            + startTime.ToShortDateString + "{" + EndTime.ToShortDateString + "}"
                    ' Sets currentTask without making the row an action. Before any action row
                    ' overrides it, this matters only to a following file row, where "compact" (or
                    ' "compress") changes an argument passed to openDocWithWorksets.
                    Case "process"
                        currentTask = mArray(i, 1)
                        If currentTask = "compress" Then currentTask = "compact"
                        myLog += "Information{Definition{Process{" + _
                            mArray(i, 1) + "}"
                    Case "fileclose"
                        ' Closes without saving, and only a document this routine holds. If
                        ' closing fails, the error is logged and docReloaded stays True.
                        If docReloaded = True Then
                            Try
                                amyDocument.Close(False)
                                myLog += "Information{Command{Document Closed}"
                                docReloaded = False
                            Catch ex As Exception
                                myLog += "Information{" + ex.Message + "}"
                            End Try
                        End If
                    Case "addversion"
                        ' The suffix becomes "-v" followed by the last four characters of the
                        ' application's version name.
                        fileNameSuffix = MYactiveApp.app.VersionName
                        fileNameSuffix = "-v" + fileNameSuffix.Substring(fileNameSuffix.Length - 4)
                    Case "audit"
                        audit = isTrue(mArray(i, 1))
                    ' Opens the project in column 1 after closing, without saving, any document
                    ' the routine still holds. maxindex is the last non-empty column from 1
                    ' onwards and decides which extra columns are passed on.
                    Case "file"
                        logP(myRevit, "Before doc open - " + mArray(i, 1))
                        progressDialog.Text = "Exporting from - " + mArray(i, 1)

                        projectPath = mArray(i, 1)

                        If docReloaded = True Then
                            Try
                                amyDocument.Close(False)
                                myLog += "Information{Command{Document Closed}"
                                docReloaded = False
                            Catch ex As Exception
                                myLog += "Information{" + ex.Message + "}"
                            End Try
                        End If
                        Dim maxindex As Integer = 1
                        For s = 1 To mArray.GetUpperBound(1)
                            If Not String.IsNullOrWhiteSpace(mArray(i, s)) Then maxindex = s
                        Next

                        Dim compact As Boolean = True
                        If currentTask = "compact" Then
                            compact = False
                        End If

                        ' With two arguments, column 2 goes in as the third argument and "default"
                        ' as the second. With three, column 3 goes in as the second argument and
                        ' column 2 as the third. Otherwise both are empty.
                        If maxindex = 2 Then
                            amyDocument = sharedFileOpen.openDocWithWorksets(mArray(i, 1), "default", mArray(i, 2), False, compact, False, True, False, "", audit, True, WorksetConfigurationOption.OpenLastViewed)
                            docReloaded = True
                        ElseIf maxindex = 3 Then
                            amyDocument = sharedFileOpen.openDocWithWorksets(mArray(i, 1), mArray(i, 3), mArray(i, 2), False, compact, False, True, False, "", audit, True, WorksetConfigurationOption.OpenLastViewed)
                            docReloaded = True
                        Else
                            amyDocument = sharedFileOpen.openDocWithWorksets(mArray(i, 1), "", "", False, compact, False, True, False, "", audit, True, WorksetConfigurationOption.OpenLastViewed)
                            docReloaded = True
                        End If
                        ' If the open fails, the routine no longer holds a document. Later action
                        ' rows then fall back to the active document through the Nothing check
                        ' after the dispatch.
                        If amyDocument Is Nothing Then
                            docReloaded = False
                            myLog += "ERROR{Definition{FILE NOT FOUND{" + _
                                mArray(i, 1) + "}"
                        Else
                            myLog += "Information{File Opened{" + _
                                mArray(i, 1) + "}"
                        End If
                        progressDialog.pBar.Value = 0
                        logP(myRevit, "After doc open" + mArray(i, 1))
                        ' processedFiles and copiedFiles are shared lists. Each gets both the
                        ' source path and its expected copy under exportLocation; if no exportpath
                        ' row came first, the Nothing exportLocation adds nothing to the name.
                        processedFiles.Add(projectPath)
                        processedFiles.Add(exportLocation + getFileNameOrPath(projectPath, False, False))
                        copiedFiles.Add(projectPath)
                        copiedFiles.Add(exportLocation + getFileNameOrPath(projectPath, False, False))
                    ' Creates the folder if needed. A non-empty column 2 adds a dated subfolder
                    ' named year_month_day, with month and day padded to two digits (month 3
                    ' becomes "03").
                    Case "exportpath"
                        exportLocation = addSlashtoFolder(mArray(i, 1))
                        If Not Directory.Exists(exportLocation) Then Directory.CreateDirectory(exportLocation)
                        If mArray.GetUpperBound(1) > 1 Then
                            If Not String.IsNullOrWhiteSpace(mArray(i, 2)) Then
                                Dim dateFolder As String = addSlashtoFolder((Today.Year.ToString + "_" + Today.Month.ToString.PadLeft(2, "0"c) + "_" + Today.Day.ToString.PadLeft(2, "0"c)))
                                If Not Directory.Exists(exportLocation + dateFolder) Then Directory.CreateDirectory(exportLocation + dateFolder)
                                exportLocation += dateFolder
                            End If
                        End If
                        myLog += "Information{Definition{Export Path{" _
                            + exportLocation + "}"
                    Case "overwrite"
                        overWrite = mArray(i, 1)
                        myLog += "Information{Definition{Overwrite Existing{" _
                            + mArray(i, 1) + "}"
                    ' A non-blank template replaces every other naming choice for set and view
                    ' exports, through generateParameterisedViewName.
                    Case "name"
                        namingTemplate = mArray(i, 1)
                        myLog += "Information{Definition{Naming Template{" _
                            + mArray(i, 1) + "}"
                    ' Chooses the format for later set, view and export rows. Under Option Compare
                    ' Text, "dwg" matches the "DWG" case.
                    Case "exporttype"
                        exportFiletype = mArray(i, 1)
                        myLog += "Information{Definition{Export file type{" _
                            + mArray(i, 1) + "}"
                    Case "imgconfig"
                        ' The whole row becomes a one-dimensional array, which is passed unchanged
                        ' to localExportImage for IMG exports.
                        imgexpSettings = myrowtoSingleArray(mArray, i, 0, -1)

                    ' Action rows. The second dispatch runs "export", and the keyword in column 0
                    ' then picks whole-model, sheet-set or single-view export.
                    Case "set", "view", "export"
                        exportGo = True
                        currentTask = "export"
                    ' Save runs the backup path through linkcopyold; compact and compress run
                    ' linkcompact.
                    Case "save"
                        exportGo = True
                        currentTask = "backup"

                    Case "compact", "compress"
                        exportGo = True
                        currentTask = "compact"

                    Case "pdfsettings"
                        pdfsettingname = mArray(i, 1)
                        myLog += "Information{Definition{PDF Settings{" + _
                            mArray(i, 1) + "}"
                    Case "pdfprinter"
                        ' The printer and its optional settings name are used only by the PDFOld
                        ' print route.
                        myPrintingName = mArray(i, 1)
                        If mArray.GetUpperBound(1) > 1 Then
                            mySettingsName = mArray(i, 2)
                        Else
                            mySettingsName = ""
                        End If
                        myLog += "Information{Definition{PDF Printer{" + _
                            mArray(i, 1) + "{" + mySettingsName + "}"

                    Case "dxfconfig"
                        dxfo = Nothing
                        ' Looks for the named predefined setup in the current document first, then
                        ' in each open project document, and uses the first match. If none is
                        ' found, the routine shows the names from the current document and ends
                        ' the run.
                        If Not amyDocument Is Nothing Then dxfo = DXFExportOptions.GetPredefinedOptions(amyDocument, mArray(i, 1))

                        If dxfo Is Nothing Then
                            'Search through all open document for DXF Configurations to find this one
                            For Each doc As Document In MYactiveApp.app.Documents()
                                If doc.IsFamilyDocument Then Continue For
                                dxfo = DXFExportOptions.GetPredefinedOptions(doc, mArray(i, 1))
                                If Not dxfo Is Nothing Then GoTo DxfFound
                            Next
                            Dim projectDocumentJustForName As String = ""
                            If Not amyDocument Is Nothing Then projectDocumentJustForName = amyDocument.PathName
                            MsgBox("Unable to find DXF Export config " + wrap(mArray(i, 1), False, False, ",") + _
                                   ". Aborted!" + vbNewLine + vbNewLine + projectDocumentJustForName _
                                   + vbNewLine + vbNewLine + getDXFExportNames(amyDocument))
                            myLog += "FAILURE{DXF Export Config not found{" + mArray(i, 1) + "}"
                            Exit While

                        End If
DxfFound:
                        myLog += "Information{Definition{DWG Export Configuration{" + _
                            mArray(i, 1) + "}"
                    ' Looks up the DWG setup with the same order and failure handling as
                    ' dxfconfig.
                    Case "dwgconfig"
                        dwgo = Nothing
                        If Not amyDocument Is Nothing Then dwgo = DWGExportOptions.GetPredefinedOptions(amyDocument, mArray(i, 1))

                        If dwgo Is Nothing Then
                            'Search through all open document for DWG Configurations to find this one
                            For Each doc As Document In MYactiveApp.app.Documents()
                                If doc.IsFamilyDocument Then Continue For
                                dwgo = DWGExportOptions.GetPredefinedOptions(doc, mArray(i, 1))
                                If Not dwgo Is Nothing Then GoTo DwgFound
                            Next
                            Dim projectDocumentJustForName As String = ""
                            If Not amyDocument Is Nothing Then projectDocumentJustForName = amyDocument.PathName
                            MsgBox("Unable to find DWG Export config " + wrap(mArray(i, 1), False, False, ",") + _
                                   ". Aborted!" + vbNewLine + vbNewLine + projectDocumentJustForName + vbNewLine _
                                   + vbNewLine + getDWGExportNames(amyDocument))
                            myLog += "FAILURE{DWG Export Config not found{" + mArray(i, 1) + "}"
                            Exit While
                        End If
DwgFound:
                        ' The stored MergedViews value of the chosen setup is inverted before it
                        ' is used.
                        dwgo.MergedViews = Not dwgo.MergedViews
                        myLog += "Information{Definition{DWG Export Configuration{" + _
                            mArray(i, 1) + "}"

                    Case "ifcconfig"
                        Dim configName As String = mArray(i, 1)
                        ' Built-in IFC configurations are tried first, then the current
                        ' document's, then every open document's, family documents included. If
                        ' none is found, the run ends.
                        ifcconfig = myIFCExportConfigurationsMapOverrides.getIFCBuiltInConfiguration(configName)
                        If ifcconfig Is Nothing And Not amyDocument Is Nothing Then ifcconfig = myIFCExportConfigurationsMapOverrides.getIFCConfiguration(configName, amyDocument, Nothing)
                        If ifcconfig Is Nothing Then
                            'Search through all open document for IFC Configurations to find this one
                            For Each doc As Document In MYactiveApp.app.Documents()
                                ifcconfig = myIFCExportConfigurationsMapOverrides.getIFCConfiguration(configName, doc, Nothing)
                                If Not ifcconfig Is Nothing Then GoTo IFCFound
                            Next
                            Dim projectDocumentJustForName As String = ""
                            If Not amyDocument Is Nothing Then projectDocumentJustForName = amyDocument.PathName
                            MsgBox("Unable to find IFC config " + wrap(configName, False, False, ",") + _
                                   ". Aborted!" + vbNewLine + vbNewLine + projectDocumentJustForName + vbNewLine + _
                                   vbNewLine + getIFCExportNames(myIFCConfigurationsMap))
                            myLog += "FAILURE{IFC Config not found{" + configName + "}"
                            Exit While
                        End If
IFCFound:
                        myLog += "Information{Definition{IFC Export Configuration{" + mArray(i, 1) + "}"


                    ' Copy or move files. One argument is the destination, taking every file from
                    ' exportLocation. Two arguments add a Like pattern, for example
                    ' "copy{D:\Share{*.pdf". Three arguments give source, destination and pattern.
                    ' Failures on single files are logged and the loop continues.
                    Case "copy", "move"
                        myLog += "Information{Operation{" + mArray(i, 0) + "{" + mArray(i, 1) + "}"

                        Dim passMarker As Integer = 1
                        If mArray.GetUpperBound(1) > 1 Then
                            If Not String.IsNullOrWhiteSpace(mArray(i, 2)) Then
                                passMarker = 2
                            End If
                        End If

                        If mArray.GetUpperBound(1) > 2 Then
                            If Not String.IsNullOrWhiteSpace(mArray(i, 3)) Then
                                passMarker = 3
                            End If
                        End If

                        Dim fromFolder As String = exportLocation
                        Dim toFolder As String = ""
                        Dim filetype As String = "*.*"
                        If passMarker = 2 Then
                            toFolder = mArray(i, 1)
                            filetype = mArray(i, 2)
                        ElseIf passMarker = 3 Then
                            fromFolder = mArray(i, 1)
                            toFolder = mArray(i, 2)
                            filetype = mArray(i, 3)
                        Else
                            toFolder = mArray(i, 1)
                            filetype = "*.*"
                        End If

                        Dim allmessage As String = ""
                        For n = 0 To passMarker
                            allmessage += mArray(i, n) + "{"
                        Next
                        allmessage = trimEnd(allmessage, "{")
                        ' If the destination cannot be created, or the source is missing, only
                        ' this row is skipped and the run goes on.
                        If Not Directory.Exists(toFolder) Then
                            Try
                                Directory.CreateDirectory(toFolder)
                                myLog += "Information{Operation{" + _
                                     mArray(i, 0) + "{Directory Created{" + toFolder + "}"
                            Catch ex As Exception
                                myLog += "ERROR{Operation{" + mArray(i, 0) + _
                                    "{Folder creation failed{" + toFolder + "}"
                                i += 1
                                Continue While
                            End Try
                        End If

                        Try
                            If Not Directory.Exists(fromFolder) Then
                                myLog += "ERROR{Operation{" + mArray(i, 0) + _
                                    "}From folder does not exist{" + fromFolder + "}"
                                i += 1
                                Continue While
                            End If
                            Dim dirInfo As New DirectoryInfo(fromFolder)
                            ' Only files directly in the source folder are listed; subfolders are
                            ' not searched.
                            Dim fileList As System.Collections.Generic.IList(Of System.IO.FileInfo) = dirInfo.GetFiles()

                            For Each foundFile As FileInfo In fileList
                                ' Like supports *, ? and #, and under Option Compare Text it
                                ' ignores case.
                                If foundFile.Name Like filetype Then
                                    Select Case mArray(i, 0).ToLower
                                        Case "move"
                                            Try
                                                'delete file if it exists
                                                Dim destPath As String = toFolder + "\" + foundFile.Name
                                                ' Move deletes any file already at the destination
                                                ' first, because MoveTo would fail onto an existing
                                                ' file. Copy instead overwrites through CopyTo's
                                                ' overwrite flag.
                                                If File.Exists(destPath) Then File.Delete(destPath)
                                                foundFile.MoveTo(toFolder + "\" + foundFile.Name)
                                                myLog += "Information{Operation{" + _
                                                    mArray(i, 0) + "{" + foundFile.Name + "{" + _
                                                    toFolder + "}"

                                            Catch ex As Exception
                                                myLog += "ERROR{Operation{" + _
                                                    mArray(i, 0) + "{" + foundFile.FullName + "{" + _
                                                    toFolder + "{" _
                                                    + ex.Message + "}"

                                            End Try
                                        Case "copy"
                                            Try
                                                foundFile.CopyTo(toFolder + "\" + foundFile.Name, True)
                                                myLog += "Information{Operation{" + _
                                                    mArray(i, 0) + "{" + foundFile.Name + "{" + _
                                                    toFolder + "}"
                                            Catch ex As Exception
                                                myLog += "ERROR{Operation{" + _
                                                    mArray(i, 0) + "{" + foundFile.FullName + "{" + _
                                                    toFolder + "{" _
                                                    + ex.Message + "}"
                                            End Try


                                    End Select
                                End If
                            Next
                        Catch ex As Exception

                            myLog += "ERROR{operation{" + mArray(i, 0) + _
                                "{Failed{" + toFolder + "{" + ex.Message + "}"
                        End Try

                    Case "delete"
                        'delete FileType no filename
                        Dim fileType As String = mArray(i, 1)
                        ' Deletes files matching the pattern in exportLocation; only success or
                        ' failure is logged.
                        If deleteFiles(exportLocation, fileType) Then
                            myLog += "Information{Process{Deleting Files{" + _
                                mArray(i, 1) + "}"
                        Else
                            myLog += "ERROR{Process{Deleting Files{" + _
                                mArray(i, 1) + "}"
                        End If

                    Case Else
                        ' Rows whose keyword starts with ' or # are ignored as comments. Any other
                        ' unknown keyword shows a message and ends the whole run.
                        If Not (String.IsNullOrWhiteSpace(mArray(i, 0)) Or mArray(i, 0)(0) = "'" Or mArray(i, 0)(0) = "#") Then
                            myLog += "ERROR{Definition{Unknown keyword " + mArray(i, 0) + "}"

                            MsgBox("ERROR - Definition - Unknown keyword - " + mArray(i, 0))
                            Exit While
                        End If
                End Select

                ' Definition rows advance here; only action rows go on to the task dispatch.
                If exportGo = False Then
                    i += 1
                    Continue While
                End If
                exportGo = False

                ' An action row with no document open works on the active document and takes its
                ' path as projectPath.
                If amyDocument Is Nothing Then
                    amyDocument = MYactiveDoc.doc
                    projectPath = amyDocument.PathName
                End If

                ' Second dispatch, on the task chosen by the action row. It runs against
                ' amyDocument with all the state gathered so far.
                Select Case currentTask.Trim.ToLower

                    Case "update"
                        myLog += "Information{Command{Update{" + mArray(i, 1) + "}"

                        ' Applies the view deletions, family deletions, parameter updates and
                        ' purge to the open document in place.
                        myLog += processDeletion(amyDocument, viewsToDelete, masterFileTypeList, filesNotToDelete, masterParameterList, includePurge)
                        docReloaded = True
                    Case "backup"
                        myLog += "Information{Command{Backup{" + mArray(i, 1) + "}"
                        ' Hands the document, export folder, suffix and cleanup lists to
                        ' linkcopyold. Afterwards the routine no longer counts the document as
                        ' held, so family rows need another file or update row.
                        myLog += linkcopyold(amyDocument, exportLocation, projectPath, projectPath, fileNameSuffix, False, viewsToDelete, masterFileTypeList, filesNotToDelete, masterParameterList, ignoreLinks, includePurge)
                        docReloaded = False
                    Case "compact", "compress"
                        myLog += "Information{Command{Compacting{" + mArray(i, 1) + "}"
                        ' Compacts with the same cleanup lists and releases the document the same
                        ' way as a backup.
                        myLog += linkcompact(amyDocument, viewsToDelete, masterFileTypeList, filesNotToDelete, masterParameterList, False, ignoreLinks, includePurge)
                        docReloaded = False

                    Case "export"
                        progressDialog.label.Text = "Exporting"
                        System.Windows.Forms.Application.DoEvents()
                        Dim processtype As String = mArray(i, 0)
                        ' Whole-model exports are named after the project file, with invalid
                        ' file-name characters replaced by "-".
                        Dim projectExportName As String = getFullRevitProjectPath(amyDocument)
                        projectExportName = getFileNameOrPath(projectExportName, False, True)

                        projectExportName = myValidFileName(projectExportName, "-")
                        Select Case processtype.ToLower
                            ' Whole-model export supports only NWC and GBXML; any other type is
                            ' logged as unknown.
                            Case "export"

                                Select Case exportFiletype
                                    Case "NWC"
                                        Dim myfilename As String = projectExportName + ".nwc"
                                        Dim newExportOptions As New NavisworksExportOptions

                                        amyDocument.Export(exportLocation, myfilename, newExportOptions)
                                        myLog += "Information{Process{NWC Export{" + _
                                                myfilename + "}"


                                    Case "GBXML"
                                        Dim myfilename As String = projectExportName + ".xml"
                                        Dim newExportOptions As New GBXMLExportOptions

                                        amyDocument.Export(exportLocation, myfilename, newExportOptions)
                                        myLog += "Information{Process{GBXML Export{" + _
                                                myfilename + "}"

                                    Case Else

                                        myLog += "ERROR{Process{Unknown EXPORT TYPE{" + exportFiletype + "}"
                                End Select

                            Case "set"
                                Dim viewsetname As String = mArray(i, 1)
                                ' A missing sheet set is logged and only this row is skipped.
                                Dim vss As ViewSheetSet = getViewSheetSetByName(viewsetname, amyDocument)
                                If vss Is Nothing Then
                                    myLog += "ERROR{Process{Sheet Set not found{" + viewsetname + "}"
                                    i += 1
                                    Continue While
                                End If
                                myLog += "Information{Process{Export Set{" + mArray(i, 1) + "}"
                                progressDialog.pBar.Value = 0
                                progressDialog.pBar.Maximum = vss.Views.Size
                                progressDialog.Show()
                                ' The sorted key of view type, scale, name and id groups views of
                                ' the same type and scale together in the export order. Any Add
                                ' that throws leaves that view out.
                                Dim alist As New SortedDictionary(Of String, View)
                                For Each av As View In vss.Views
                                    Try
                                        alist.Add(av.ViewType.ToString + CStr(av.Scale) + av.Name + av.Id.ToString, av)
                                    Catch ex As Exception

                                    End Try
                                Next
                                Dim pdfSettings As ExportPDFSettings = Nothing
                                Dim pdfOptions As PDFExportOptions = Nothing

                                If exportFiletype = "PDF" Then
                                    ' The PDF settings are looked up in the current document, then
                                    ' in the active one. If they are missing, the row is skipped.
                                    pdfSettings = ExportPDFSettings.FindByName(amyDocument, pdfsettingname)
                                    If pdfSettings Is Nothing Then pdfSettings = ExportPDFSettings.FindByName(MYactiveDoc.doc, pdfsettingname)
                                    If pdfSettings Is Nothing Then
                                        myLog += "FAILED{PDF Settings{" + _
                                            pdfsettingname + "{Not found}"
                                        i += 1
                                        Continue While
                                    End If
                                    pdfOptions = pdfSettings.GetOptions()
                                End If

                                For Each av As View In alist.Values
                                    If Utils.Abort = True Then GoTo breakout

                                    If av Is Nothing Then
                                        myLog += "ERROR{Process{Sheet Set View not found{" + av.Name + "}"
                                        Continue For
                                    End If

                                    ' Naming priority: the cleaned view name, then the PDF naming
                                    ' rule for PDF exports, then the naming template if one is
                                    ' set.
                                    Dim exportName As String = myValidFileName(av.Name, "-")
                                    If exportFiletype = "PDF" Then exportName = myValidFileName(myNameForPDF(pdfOptions.GetNamingRule, av), "-")
                                    If doViewCleanUp = True Then
                                        viewcleanup(av, av.Document)
                                    End If

                                    If Not String.IsNullOrWhiteSpace(namingTemplate) Then
                                        exportName = generateParameterisedViewName(av, namingTemplate, True)
                                    End If

                                    ' A name that chkfileName reports on is logged, and only that
                                    ' view is skipped.
                                    If chkfileName(exportName) IsNot Nothing Then
                                        myLog += "File Name INVALID for: " + av.Name + "{" + exportName + "}"
                                        Continue For
                                    End If
                                    progressDialog.label.Text = "Exporting " + exportFiletype + " " + av.Name _
                                        + " to " + exportName
                                    myLog += "Information{Process{Exporting View{" + av.Name _
                                        + "{to{" + exportName + "}"
                                    progressDialog.pBar.PerformStep()
                                    System.Windows.Forms.Application.DoEvents()
                                    If Utils.Abort = True Then GoTo breakout
                                    ' Both forms are built because the Export overloads differ:
                                    ' DWF, FBX and PDFOld take a ViewSet, while PDF, DWG, SAT and
                                    ' DXF take element ids.
                                    Dim va As New ViewSet
                                    va.Insert(av)
                                    Dim viewSetList As IList(Of ElementId) = New List(Of ElementId)
                                    viewSetList.Add(av.Id)
                                    'view/export method depends on the type of export
                                    Try
                                        Select Case exportFiletype
                                            Case "PDF"
                                                'the actual export happens here.
                                                Using t As New Transaction(amyDocument, "Exporting PDF")
                                                    t.Start()
                                                    ' No file name is passed here, so the PDF name comes
                                                    ' from the settings' own naming rule; exportName
                                                    ' only affects the log.
                                                    amyDocument.Export(exportLocation, viewSetList, pdfSettings.GetOptions())
                                                    t.Commit()
                                                End Using
                                                logP(myRevit, "After PDF Export" + av.Name)

                                            ' Print route. It selects the printer, re-reads the
                                            ' print manager, applies the named print setting if it
                                            ' exists, and asks for separate files and one copy.
                                            ' Errors while setting these are swallowed or shown,
                                            ' and printing still goes ahead.
                                            Case "PDFOld"
                                                Using t As New Transaction(amyDocument, "Exporting PDF")
                                                    t.Start()
                                                    ' get the print manager
                                                    Dim printManager As PrintManager = amyDocument.PrintManager
                                                    ' output to print
                                                    printManager.PrintRange = PrintRange.[Select]

                                                    ' Choose printer
                                                    printManager.SelectNewPrintDriver(myPrintingName)
                                                    printManager.Apply()
                                                    'Re-acquire the Print  Setup object
                                                    printManager = amyDocument.PrintManager
                                                    'We can change the selected print setting at this point and
                                                    'save back to the print manager.
                                                    Dim printStp As New PrintSTP(printManager, mcommandData, Nothing)


                                                    If printStp.PrintSettingNames.Contains(mySettingsName) Then
                                                        printStp.SettingName = mySettingsName
                                                        printStp.Save()
                                                        printManager.Apply()
                                                    End If

                                                    Try
                                                        Try
                                                            If printManager.IsVirtual <> False Then
                                                                printManager.CombinedFile = False
                                                            End If
                                                        Catch ex As Exception

                                                        End Try

                                                        Try
                                                            printManager.CopyNumber = 1
                                                        Catch ex As Exception

                                                        End Try

                                                        printManager.Apply()
                                                    Catch ex As Exception
                                                        MsgBox(ex.Message + vbNewLine + ex.StackTrace)
                                                    End Try
                                                    logP(myRevit, "Before PDF Export" + av.Name)
                                                    PrintMgrForm.printStuff(printManager, myPrintingName, exportLocation, va, amyDocument, True, mySettingsName, namingTemplate, True)
                                                    t.Commit()
                                                End Using
                                                logP(myRevit, "After PDF Export" + av.Name)
                                            Case "IMG"

                                                localExportImage(imgexpSettings, av, exportLocation, exportName, amyDocument)

                                            Case "DWG"
                                                logP(myRevit, "Before DWG Export" + av.Name)
                                                amyDocument.Export(exportLocation, exportName, viewSetList, dwgo)
                                                logP(myRevit, "After DWG Export" + av.Name)

                                            Case "DWF"

                                                Dim dwfExportOptions As New DWFExportOptions()
                                                amyDocument.Export(exportLocation, exportName, va, dwfExportOptions)
                                                'default options are fine
                                            Case "IFC"
                                                ' The IFC configuration from the last ifcconfig row
                                                ' is applied to fresh options for this view, then
                                                ' the export runs inside a transaction.
                                                Using t As New Transaction(amyDocument, "IFC Export")
                                                    Dim ifcOptions As New IFCExportOptions

                                                    ifcconfig.UpdateOptions(ifcOptions, av.Id)
                                                    t.Start()
                                                    logP(myRevit, "Before IFC Export - " + av.Name)
                                                    amyDocument.Export(exportLocation, exportName, ifcOptions)
                                                    logP(myRevit, "After IFC Export - " + av.Name)
                                                    t.Commit()
                                                End Using
                                            Case "FBX"
                                                Dim fbxOptions As New FBXExportOptions
                                                amyDocument.Export(exportLocation, exportName, va, fbxOptions)
                                            Case "SAT"
                                                Dim satOptions As New SATExportOptions
                                                amyDocument.Export(exportLocation, exportName, viewSetList, satOptions)

                                            Case "DXF"
                                                Dim dxfOptions As New DXFExportOptions
                                                ' Uses dxfo, the options chosen by the last
                                                ' dxfconfig row, or the defaults.
                                                amyDocument.Export(exportLocation, exportName, viewSetList, dxfo)

                                            Case Else
                                                myLog += "ERROR{Process{Unknown EXPORT TYPE{" + exportFiletype + "}"
                                        End Select
                                        System.Windows.Forms.Application.DoEvents()
                                        If Utils.Abort = True Then GoTo breakout
                                        myLog += "Information{Process{" _
                                            + exportFiletype + " export to{" _
                                            + exportLocation + "{" + exportName + "}"
                                    Catch ex As Exception
                                        MsgBox(ex.Message + vbNewLine + ex.StackTrace)
                                        GoTo breakout
                                    End Try
                                Next
                                progressDialog.Hide()

                            ' Exports one view found by name. A missing view or invalid name skips
                            ' the row. PDF and PDFOld have no case here, so they are logged as
                            ' unknown types.
                            Case "view"
                                Dim viewName As String = mArray(i, 1)
                                Dim viewSetList As IList(Of ElementId) = New List(Of ElementId)

                                Dim aview As View = getViewByName(viewName, amyDocument, ViewType.Undefined, False, False)

                                If aview Is Nothing Then
                                    myLog += "ERROR{Process{View not found{" + viewName + "}"
                                    i += 1
                                    Continue While
                                End If

                                If doViewCleanUp = True Then
                                    viewcleanup(aview, amyDocument)
                                End If

                                myLog += "Information{Process{Exporting to{" + mArray(i, 1) + "}"
                                Dim exportName As String = myValidFileName(aview.Name, "-")

                                If Not String.IsNullOrWhiteSpace(namingTemplate) Then
                                    exportName = generateParameterisedViewName(aview, namingTemplate, True)
                                End If

                                If chkfileName(exportName) IsNot Nothing Then
                                    myLog += "File Name INVALID for: " + aview.Name + "{" + exportName + "}"
                                    i += 1
                                    Continue While
                                End If
                                Dim va As New ViewSet
                                va.Insert(aview)
                                viewSetList.Add(aview.Id)
                                progressDialog.label.Text = "Exporting " + exportFiletype + " " + aview.Name _
                                    + " to " + exportName
                                System.Windows.Forms.Application.DoEvents()
                                Try
                                    Select Case exportFiletype

                                        Case "IMG"
                                            localExportImage(imgexpSettings, aview, exportLocation, exportName, amyDocument)
                                        Case "DWG"
                                            amyDocument.Export(exportLocation, exportName, viewSetList, dwgo)
                                        Case "DWF"


                                            Dim dwfExportOptions As New DWFExportOptions()
                                            amyDocument.Export(exportLocation, exportName, va, dwfExportOptions)
                                        Case "IFC"
                                            Using t As New Transaction(amyDocument, "IFC Export")
                                                Dim ifcOptions As New IFCExportOptions

                                                ' Same IFC route as in sheet sets, applied to the
                                                ' single view's id.
                                                ifcconfig.UpdateOptions(ifcOptions, aview.Id)
                                                t.Start()

                                                amyDocument.Export(exportLocation, exportName, ifcOptions)
                                                t.Commit()
                                            End Using
                                        Case "FBX"
                                            Dim FBXOptions As New FBXExportOptions
                                            amyDocument.Export(exportLocation, exportName, va, FBXOptions)
                                        Case "SAT"
                                            Dim SATOptions As New SATExportOptions
                                            amyDocument.Export(exportLocation, exportName, viewSetList, SATOptions)
                                        Case "DXF"
                                            Dim DXFOptions As New DXFExportOptions

                                            amyDocument.Export(exportLocation, exportName, viewSetList, dxfo)
                                        Case Else
                                            myLog += "ERROR{Process{Unknown EXPORT TYPE{" + exportFiletype + "}"
                                    End Select
                                    myLog += "Information{Process{" + _
                                        exportFiletype + " export to{" _
                                        + exportLocation + "{" + exportName + "}"
                                    System.Windows.Forms.Application.DoEvents()
                                    If Utils.Abort = True Then GoTo breakout

                                Catch ex As Exception
                                    MsgBox(ex.Message + vbNewLine + ex.StackTrace)
                                    GoTo breakout
                                End Try


                        End Select
                        System.Windows.Forms.Application.DoEvents()
                        If Utils.Abort = True Then GoTo breakout
                End Select
                ' End of an action row: the flag is cleared, the abort flag is checked, and the
                ' loop moves to the next row.
                exportGo = False
                If Utils.Abort = True Then GoTo breakout
                i += 1
            End While

' Reached through abort, errors, Exit While or the normal end. A document the routine holds is
' closed without saving unless it is the active document, which stays open.
breakout:
            If docReloaded Then
                If MYactiveDoc.doc.PathName <> amyDocument.PathName Then
                    amyDocument.Close(False)
                    amyDocument = Nothing
                    myLog += "Information{Document Closed}"
                    docReloaded = False
                    logP(myRevit, "After doc close")
                Else
                    myLog += "Information{Document Remains Open}"
                End If
            End If

            ' Closing a form that is already closed or disposed is ignored.
            Try
                progressDialog.Close()
            Catch ex As Exception

            End Try

            Try
                mCountDown.Close()
            Catch ex As Exception

            End Try
            logP(myRevit, "End of routine")

            ' Reset so the next run does not stop at its first abort check. The log is then shown
            ' with "{" as the field separator and "}" as the record separator under the given
            ' column headings.
            Utils.Abort = False
            advancedErrorlogbox(myLog, "Process Log", "OK", "{", "}", "Message Level{Command Type{Keyword{Inf A{Inf B{Inf C", False, "OUT OF HOURS", False, 2, 0, 60, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
            progressDialog.Dispose()
        Else
            MsgBox(wrap(controlFile, False, False, ",") + " does not exist. Please correct this.")
            Exit Sub
        End If
        ' Writes the log as comma-separated lines: "Information{Definition{Timing{a{b}" becomes
        ' "Information,Definition,Timing,a,b" plus a newline. A missing control file exits
        ' earlier, so nothing is written then.
        writelog(myLog.Replace("{", ",").Replace("}", vbNewLine), "", False, False, False, False, False, False)

        If closeRevit = True Then
            ' Runs killRVT.exe from the arInstall folder with "Revit" as its argument, waiting up
            ' to 1000 ms; this happens only after a kill or quit row.
            Shell(Command.arInstall + "killRVT.exe Revit", AppWinStyle.NormalFocus, True, 1000)
        End If


    End Sub

End Class
