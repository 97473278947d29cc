' Records Revit usage as rows in a CSV time sheet, driven by a Windows Forms timer and by callers
' that pass event messages to timesheet. timeTrackerReadConfig must run first: it checks the
' licence level, finds TimeTracker.config, applies its settings to the shared fields, chooses the
' output file and starts the timer. Each tick then calls timesheet("Timer Event"). timesheet
' measures how far the Revit journal file has grown since its baseline and, once the growth
' reaches a threshold, logs the elapsed seconds against the last tracked project. All state lives
' in shared fields, so every caller works on one tracker.
Imports System.IO
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.DB.Structure
Imports System.Diagnostics
Imports System.Text.RegularExpressions

Public Class timetracker
    ''' <summary>
    ''' WithEvents lets the Handles clause on timerEvent bind to whichever timer instance is
    ''' assigned here when the config is read.
    ''' </summary>
    Public Shared WithEvents jrnTimer As System.Windows.Forms.Timer
    Public Shared timeKeepingActive = False
    Public Shared timeKeepingTested As Boolean = False
    Public Shared timeSettingsFile As String = "TimeTracker.config"
    Public Shared timeSettingsFullPath As String = ""
    Public Shared timeFilePath As String = "c:\temp\time.csv"
    Public Shared timeFolderJobDepth As Integer = 0
    ''' <summary>
    ''' Threshold in kilobytes of journal growth; the config key "journalchange" overrides it.
    ''' </summary>
    Public Shared timeJournalChange As Integer = 10
    Public Shared timeVerboseLog As Boolean = False
    Public Shared timeSingleFile As Boolean = False
    Public Shared timeMinimalOutput As Boolean = False
    Public Shared timeActivateFile As String = ""
    ''' <summary>
    ''' Start of the interval being timed; reset each time a row's elapsed seconds are computed.
    ''' </summary>
    Public Shared timeSinceLastCheck As Date = Nothing
    ''' <summary>
    ''' The last project document being timed; family documents are never stored here.
    ''' </summary>
    Public Shared timeDoc As Document = Nothing
    Public Shared timeDocLastPath As String = ""
    Public Shared timeDocLastProject = ""
    ''' <summary>
    ''' Journal size in KB at the last baseline; starting at 0 means the first comparison measures
    ''' the whole journal.
    ''' </summary>
    Public Shared jrnFileSize As Long = 0
    ''' <summary>
    ''' Stays empty until the first timesheet call, and that emptiness is what triggers the CSV
    ''' header.
    ''' </summary>
    Public Shared jrnPath As String = ""

    Public Shared Sub timerEvent(myObject As Object,
                      myEventArgs As EventArgs) Handles jrnTimer.Tick
        timesheet("Timer Event")
    End Sub
    Public Shared Sub timeTrackerReadConfig()
        ' Licence levels -1 and 0 stop any running timer and leave tracking off.
        If Command.authlevel = -1 Or Command.authlevel = 0 Then
            If timeKeepingActive Then
                jrnTimer.Stop()
                jrnTimer.Enabled = False
            End If
            writelog("Time Tracker - Licensing Level Insufficient", "", False, False, False, False, False, False)
            Exit Sub
        End If
        Dim timeSettingsFolder As String = Command.artemp
        ' The ARData folder is searched before the network licensing folder; with no config in
        ' either, tracking stays off without a message.
        If IO.File.Exists(Command.arData & timeSettingsFile) Then
            writelog("Time Tracker - Config File Found in ARData folder", "", False, False, False, False, False, False)
            Dim fileInfo = New IO.FileInfo(Command.arData & timeSettingsFile)
            timeActivateFile = Command.arData & timeSettingsFile
            timeSettingsFolder = Command.arData

        ElseIf IO.File.Exists(Command.netLicenseFolder & timeSettingsFile) Then
            writelog("Time Tracker - Config File Found in Netlicensing folder", "", False, False, False, False, False, False)
            Dim fileInfo = New IO.FileInfo(Command.netLicenseFolder & timeSettingsFile)
            timeActivateFile = Command.netLicenseFolder & timeSettingsFile
            timeSettingsFolder = Command.netLicenseFolder
        Else
            Exit Sub
        End If
        ' Tracking starts only when a Revit application object exists, because the user name and
        ' journal path come from it.
        If IO.File.Exists(timeActivateFile) And Not MYactiveApp.app Is Nothing Then
            writelog("Time Tracker - Reading Config File", "", False, False, False, False, False, False)
            Command.revitUserName = MYactiveApp.app.Username
            timeKeepingActive = True
            jrnTimer = New System.Windows.Forms.Timer
            jrnTimer.Interval = 240000 '4 minutes.
            ' Each row holds a key in column 0 and a value in column 1; keys are lowercased, so
            ' matching ignores case.
            Dim settings As String(,) = stringToArray(textFileRead(timeActivateFile, True), False, vbCr, "{", -1, -1)
            For i = 0 To settings.GetUpperBound(0)
                Try 'Will grab any time number of settings match from any Revit Config File.
                    Select Case settings(i, 0).tolower
                        Case "timer"
                            Dim mytime As String = settings(i, 1)
                            ' A dotted value is minutes.seconds, so "2.30" gives 2*60000 + 30*1000
                            ' = 150000 ms, and "2.5" gives 125000 ms, not two and a half minutes;
                            ' "5" gives 300000 ms.
                            If mytime.contains(".") Then
                                Dim Tsplit = mytime.split(".")
                                Dim milmin = (CDbl(Tsplit(0)) * 60 * 1000) + (CDbl(Tsplit(1)) * 1000)
                                jrnTimer.Interval = milmin
                            Else
                                Dim milmin = CDbl(mytime) * 60 * 1000
                                jrnTimer.Interval = milmin
                            End If
                        Case "outputfolder"
                            ' Without this key, output goes to the folder where the config file
                            ' was found.
                            timeSettingsFolder = addSlashtoFolder(settings(i, 1))
                            If Not Directory.Exists(timeSettingsFolder) Then
                                MsgBox("TimeTracker folder " & timeSettingsFolder & " does not exist." & myRepeat(vbCrLf, 2) & "Time Tracking NOT ACTIVE.")
                                writelog("TimeTracker Output folder " & timeSettingsFolder & " does not exist." & myRepeat(vbCrLf, 2) & "Time Tracking NOT ACTIVE.", "",
                                          False, False, False, False, False, False)
                                jrnTimer.Stop()
                                timeKeepingActive = False
                                timeKeepingTested = True
                                Exit Sub
                            Else
                                writelog("TimeTracker Output folder :" & timeSettingsFolder, "", False, False, False, False, False, False)

                            End If

                        Case "verbose"
                            timeVerboseLog = CBool(settings(i, 1))
                        Case "singlefile"
                            timeSingleFile = CBool(settings(i, 1))
                        Case "folderjobdepth"
                            timeFolderJobDepth = CInt(settings(i, 1))
                        Case "minimaloutput"
                            timeMinimalOutput = CBool(settings(i, 1))
                        Case "journalchange"
                            timeJournalChange = CInt(settings(i, 1))
                        Case Else
                            ' Unknown non-blank keys only raise a message; reading continues.
                            If Not String.IsNullOrWhiteSpace(settings(i, 0)) Then
                                MsgBox("Unknown option in time recording settings file :" & settings(i, 0))
                            End If

                    End Select
                Catch ex As Exception
                    ' Any failed conversion, such as a non-boolean "verbose" value, turns tracking
                    ' off, while settings already read stay applied.
                    MsgBox("Issue caused by Time Recording Item: " & settings(i, 0) & ":" & settings(i, 1) & myRepeat(vbCrLf, 2) & "Time Tracking NOT ACTIVE.")
                    jrnTimer.Stop()
                    timeKeepingActive = False
                    timeKeepingTested = True
                    Exit Sub
                End Try
            Next
            ' Single-file mode appends to one per-user file; otherwise the name is prefixed with
            ' year, month and day, each of the latter two padded to width 2 by myPadNum.
            If timeSingleFile Then
                timeFilePath = timeSettingsFolder & Command.revitUserName & "-TimeTracker.csv"
            Else
                ' The date is fixed when the config is read, so a session that runs past midnight
                ' keeps writing to the same file.
                Dim datestr As String = Date.Now.Year & "-" & myPadNum(Date.Now.Month.ToString, 2) & "-" & myPadNum(Date.Now.Day.ToString, 2)
                timeFilePath = timeSettingsFolder & datestr & "-" & Command.revitUserName & "-TimeTracker.csv"
            End If
            jrnTimer.Enabled = True
            jrnTimer.Start()
        End If
    End Sub
    Public Shared Function timesheet(ByVal mess As String, Optional ByVal forcedWrite As Boolean = False)
        If Command.authlevel = 0 Or Command.authlevel = -1 Then
            Exit Function
        End If
        ' Refreshes MYactiveDoc, which the rest of this method compares against timeDoc.
        setActiveDoc()
        If timeKeepingActive Then
            Dim verbose As Boolean = timeVerboseLog
            Dim journalPath As String = MYactiveApp.app.RecordingJournalFilename
            ' Timestamps use the configured default locale, not the machine's culture.
            Dim ci As New Globalization.CultureInfo(Command.defaultLocale.ToString)
            Dim datetxt As String = Now.ToString(ci)
            Dim mytime As Object = CDate(Now)
            ' First call only: writes the start line and header unless minimal output is set, and
            ' starts the clock.
            If String.IsNullOrWhiteSpace(jrnPath) Then
                If Not timeMinimalOutput Then
                    writelog("Initiating time keeping," & datetxt, timeFilePath, False, False, True, True, False, False)
                    writelog("Event,Event Time,File / Project,Time / Elapsed Time(secs),Journal Change (bytes),Full File Path", timeFilePath, False, False, False, False, False, False)
                End If
                jrnPath = journalPath
                timeSinceLastCheck = CDate(Now)
            End If
            Dim fileInfo = New FileInfo(jrnPath)
            ' Length divided by 1024 is a Double that VB rounds to even when stored in a Long, so
            ' 2560 bytes gives 2 and 3584 bytes gives 4.
            Dim kBtotalBytes As Long = fileInfo.Length / 1024
            Dim kbchange As Long = Math.Abs(kBtotalBytes - jrnFileSize)
            Dim time2Write As Long
            'Check if significance threshold for file change has been met.
            If kbchange >= timeJournalChange Or timeMinimalOutput Or verbose Then
                time2Write = DateDiff(DateInterval.Second, timeSinceLastCheck, CDate(mytime))
                timeSinceLastCheck = CDate(mytime)
                ' A tick while the same document is still active logs active or inactive time for
                ' it.
                If mess = "Timer Event" And myEquals(MYactiveDoc.doc, timeDoc) Then
                    If kbchange >= timeJournalChange Or forcedWrite Then
                        writelog("ACTIVE Usage of file," & datetxt & "," & timeDocLastProject & "," & time2Write & "," & kbchange & "," & timeDocLastPath, timeFilePath, False, False, False, False, False, False)
                    Else
                        If verbose And Not timeMinimalOutput Then
                            writelog("INACTIVE," & datetxt & "," & timeDocLastProject & ",0,0," & timeDocLastPath, timeFilePath, False, False, False, False, False, False)

                        End If
                    End If
                    ' The baseline moves on every tick in this branch, even when only an inactive
                    ' row was written.
                    jrnFileSize = kBtotalBytes
                    jrnPath = journalPath
                Else 'Change of document event.  New Time stamp
                    ' Any other message, or a tick after the active document changed, first closes
                    ' off time for the previous document.
                    If Not timeDoc Is Nothing Then 'Log time spent in document before switching.
                        ' Here the growth must exceed the threshold rather than reach it, and the
                        ' baseline only moves when a row is written.
                        If kbchange > timeJournalChange Or forcedWrite Then
                            Dim pathSuffix As String = ""
                            If timeFolderJobDepth <> 0 Then
                                pathSuffix = "," & timeDocLastPath
                            End If
                            writelog("ACTIVE Usage of file - Open/Close," & datetxt & "," & timeDocLastProject & "," & time2Write & "," & kbchange & pathSuffix, timeFilePath, False, False, False, False, False, False)
                            jrnFileSize = kBtotalBytes
                            jrnPath = journalPath
                        Else
                            If verbose And Not timeMinimalOutput Then
                                writelog("INACTIVE," & datetxt & "," & timeDocLastProject & ",0,0," & timeDocLastPath, timeFilePath, False, False, False, False, False, False)
                            End If
                        End If
                    End If
                    If MYactiveDoc.doc.IsValidObject Then
                        ' Families are logged only in verbose mode and never replace timeDoc, so
                        ' their time counts toward the last project document.
                        If MYactiveDoc.doc.IsFamilyDocument Then
                            If verbose And Not timeMinimalOutput Then
                                If Not String.IsNullOrWhiteSpace(MYactiveDoc.doc.PathName) Then
                                    writelog("Ignoring Family," & MYactiveDoc.doc.PathName, timeFilePath, False, False, False, False, False, False)
                                Else
                                    Dim myproclaunch As Process = Nothing
                                    ' For an unsaved family, the name comes from the Revit window
                                    ' title: the text inside the square brackets after the first "
                                    ' - ". Any failure just skips the row.
                                    chkProcessRunning("revit", Nothing, False, myproclaunch)
                                    If myproclaunch IsNot Nothing Then
                                        Try
                                            Dim obtaintitle As String = myTrimBetween(myproclaunch.MainWindowTitle, "[", "]")
                                            Dim dashLoc As Integer = obtaintitle.IndexOf(" - ")
                                            Dim shortTitle As String = obtaintitle.Substring(dashLoc + 3)
                                            writelog("Ignoring Family," & shortTitle, timeFilePath, False, False, False, False, False, False)
                                        Catch ex As Exception

                                        End Try
                                    End If

                                End If
                            End If
                        Else
                            timeDoc = MYactiveDoc.doc
                        End If
                    Else
                        If verbose And Not timeMinimalOutput Then
                            If Not mess = "Timer Event" Then 'Nothing to check. Ignore.
                                writelog("Error: Active Document is not valid", timeFilePath, False, False, False, False, False, False)
                            End If
                        End If
                        ' Exits before the project lookup; the clock was already reset above.
                        Exit Function
                    End If
                    ' Reached when only family documents have been active since tracking started.
                    If timeDoc Is Nothing Then Exit Function
                    Dim projectPath As String = getRevitProjectPath(timeDoc, True)
                    ' The project number parameter is tried first; the path is used only when it
                    ' is blank and a folder depth is set.
                    Dim jobNumb As String = GetProjectInfoElem(timeDoc, Nothing).Parameter(BuiltInParameter.PROJECT_NUMBER).AsString
                    Dim secondpath As String = projectPath
                    If timeFolderJobDepth <> 0 Then
                        If String.IsNullOrWhiteSpace(jobNumb) Then 'try again
                            ' A path shorter than two characters, or a depth beyond the path's
                            ' folders, throws here and is swallowed, leaving the job number blank.
                            Try
                                secondpath = projectPath
                                If projectPath.Substring(0, 2) = "\\" Then
                                    ' For "\\srv\jobs\P100\m.rvt" the split gives "", "", "srv",
                                    ' "jobs", "P100", ..., so depth 1 reads index 4, "P100", the
                                    ' folder under the share.
                                    jobNumb = projectPath.Split("\")(timeFolderJobDepth + 3)
                                ElseIf projectPath.Contains("\") Then
                                    ' For "C:\Projects\P100\m.rvt", depth 2 reads index 2, "P100".
                                    jobNumb = projectPath.Split("\")(timeFolderJobDepth)
                                ElseIf projectPath.ToLower.Contains("a360://") Then
                                    jobNumb = projectPath.Split("/")(2)
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    End If

                    ' These values label every later row until the next document change.
                    timeDocLastPath = secondpath
                    timeDocLastProject = jobNumb
                    If Not timeMinimalOutput And mess <> "Timer Event" Then
                        writelog(mess & "," & datetxt & "," & jobNumb & ",,," & secondpath, timeFilePath, False, False, True, True, False, False)
                    End If
                End If
                ' Restarts the interval so the next row counts only time after this event.
                timeSinceLastCheck = CDate(mytime)
            End If
        End If
    End Function
End Class
