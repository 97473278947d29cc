''' <summary>
''' Builds CSV time reports from one or more time-tracker log files, either from the form or from
''' the command line through cmdLine. The shared logfile string holds the log paths joined by "{".
''' readData splits it, keeps the log lines that mention "Document" or "ACTIVE" and turns each into
''' a myProjectTimerClass in the shared dlis list. createReports then sorts and groups dlis into
''' total, per-user, weekly and daily sections and writes them to one file in exportFolder. setvars
''' loads and saves the checkbox choices, log paths, Excel path and export folder; the constructor
''' does this only when licensing succeeds.
''' </summary>
Public Class AnalyseForm
    ''' <summary>
    ''' Shared record list filled by readData and read by createReports. The report sections change
    ''' the TotalTime and FilePaths of these same objects while grouping.
    ''' </summary>
    Public Shared dlis As New List(Of myProjectTimerClass)
    Public Shared servName As String = "BelnoRio"
    ''' <summary>
    ''' Default export folder. setvars replaces it with a stored value, and cmdOutDir_Click replaces
    ''' it with the user's choice.
    ''' </summary>
    Public Shared exportFolder As String = "c:\Program Files\" & servName & "\"
    Public Shared timeSettingsFile As String = "TimeTracker.Config"
    Public Shared timeSettingsFullPath As String

    Public Shared WD_Logfile As String = ""
    Public Shared TT_InstallFolder As String = ""
    Public Shared TT_CentralFolder As String = ""
    ''' <summary>
    ''' Shared initialisers run in order, so this starts as the empty WD_Logfile value. It later
    ''' holds one or more log paths joined by "{".
    ''' </summary>
    Public Shared logfile As String = WD_Logfile

    Public Shared ExcelProg As String = ""

    Public Shared exeFolder As String = ""
    Public Shared softCount As Integer = 0
    ''' <summary>
    ''' Command-line entry point. It joins the given files with the same "{" separator that readData
    ''' splits on, then runs the reports with cmdMode True, which suppresses the completion and
    ''' folder-missing message boxes.
    ''' </summary>
    Public Shared Sub cmdLine(files() As String,
                              vTotals As Boolean,
                              vWeekly As Boolean,
                              vDaily As Boolean,
                              vopenNotepad As Boolean,
                              vopenExcel As Boolean,
                              vDateP As Boolean,
                              vDateS As Boolean)
        logfile = arrayToString(files, "{")
        readData()
        createReports(vDaily, vWeekly, vTotals, vopenNotepad, vopenExcel, vDateP, vDateS, True)
    End Sub
    ''' <summary>
    ''' The same mode flag goes to every call. The constructor passes False before it reads the
    ''' stored values, and passes True after it changes ExcelProg; the form also passes True on
    ''' closing.
    ''' </summary>
    Sub setvars(ByVal mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeAndLoadData, True, False, False, "", False, Nothing)
        getSetStrVar("TimeTracker", cbDailyHours.Checked, "Daily", mode, True)
        getSetStrVar("TimeTracker", cbWeeklyHours.Checked, "Weekly", mode, True)
        getSetStrVar("TimeTracker", cbTotalHours.Checked, "TotalHours", mode, True)
        getSetStrVar("TimeTracker", cbNotepad.Checked, "NotepadOpen", mode, True)
        getSetStrVar("TimeTracker", cbExcel.Checked, "ExcelOpen", mode, True)

        getSetStrVar("TimeTracker", logfile, "LogFile", mode, "")
        getSetStrVar("TimeTracker", ExcelProg, "ExcelProg", mode, "")
        ' The fallback matches the initial exportFolder value, so a first run with no stored
        ' setting keeps the default under Program Files.
        getSetStrVar("TimeTracker", exportFolder, "exportFolder", mode, "c:\Program Files\" & servName & "\")

    End Sub
    Public Sub New(Optional ByVal cmdMode As Boolean = False,
                   Optional ByVal logFolder As String = Nothing)

        InitializeComponent()

        ' In command mode the constructor only builds the controls. Licensing, help and stored
        ' settings are skipped, and cmdLine supplies the log paths itself.
        If cmdMode = False Then
            exeFolder = getFileNameOrPath(Reflection.Assembly.GetExecutingAssembly().Location, True, False)
            If Not initLicensing(True) Then
                MsgBox("Licensing cancelled. Unable to run BelnoRio.")
                Exit Sub
            End If
            ' An authorisation level of zero or below leaves the form without help, settings or
            ' the Excel check. Only -2 shows a message; other levels of zero or below fall through
            ' silently.
            Select Case ZentaDex.Command.authlevel
                Case Is <= 0
                    If ZentaDex.Command.authlevel = -2 Then
                        MsgBox("Awaiting License file for BelnoRio-Analyse")
                        Exit Sub
                    End If
                Case Else
                    HelpProvider1.HelpNamespace = exeFolder & "help\" & LorveRa.AnalyseForm.servName & ".chm"


                    setvars(False)

                    ' A log folder passed by the caller replaces the stored LogFile value for this
                    ' session. The new value is saved when the form closes.
                    If logFolder IsNot Nothing Then
                        LorveRa.AnalyseForm.logfile = logFolder
                    End If

                    ' The Excel path is searched for only when none is stored. The result is saved
                    ' right away, so later runs skip the search.
                    If String.IsNullOrWhiteSpace(LorveRa.AnalyseForm.ExcelProg) Then
                        LorveRa.AnalyseForm.ExcelProg = findExcel()
                        setvars(True)
                    End If
                    ' "NONE" is handled the same as an empty path. In both cases the Excel
                    ' checkbox is cleared and locked, so reports cannot be opened in Excel.
                    If String.IsNullOrWhiteSpace(LorveRa.AnalyseForm.ExcelProg) OrElse LorveRa.AnalyseForm.ExcelProg = "NONE" Then
                        Me.cbExcel.Checked = False
                        Me.cbExcel.Enabled = False
                        Me.ToolTip1.SetToolTip(Me.cbExcel, "Excel.exe not found")
                    End If
            End Select
        End If

    End Sub

    Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        ' Log files are read again on every OK, so changes to the logs since the last read are
        ' included.
        readData()
        createReports(Me.cbDailyHours.Checked, Me.cbWeeklyHours.Checked, Me.cbTotalHours.Checked, Me.cbNotepad.Checked, Me.cbExcel.Checked, Me.cbDateP.Checked, Me.cbDateS.Checked, False)
    End Sub

    Public Shared Sub createReports(ByVal vDailyHours As Boolean,
                             ByVal vWeeklyHours As Boolean,
                             ByVal vTotalHours As Boolean,
                             ByVal vopenNotepad As Boolean,
                             ByVal vopenExcel As Boolean,
                             ByVal vdatep As Boolean,
                             ByVal vdates As Boolean,
                             ByVal cmdMode As Boolean)
        ' With no records there is nothing to sort or take First/Last from. This message shows
        ' even in command mode.
        If dlis.Count = 0 Then
            MsgBox("There are no records for processing. Aborted!")

            Exit Sub
        End If

        Dim headerLine As String = ""
        ' The list is first sorted by time so that the header can show the earliest and latest
        ' record dates. Each section below re-sorts dlis for its own grouping.
        dlis.Sort(New sortByRecordTime)
        headerLine = dlis.First.RecordTime.Date & " to " & dlis.Last.RecordTime.Date & vbCrLf
        exportFolder = addSlashtoFolder(exportFolder)

        Dim db As String = ""
        Dim ds As String = ""
        ' The reversed date becomes a file-name prefix, a suffix, or both. With both flags the
        ' name becomes "<date>-ARTT-Report-<date>.csv", so reports from different days don't
        ' overwrite each other.
        If vdatep Then db = dateReversed() & "-"
        If vdates Then ds = "-" & dateReversed()

        Dim txtarr As String = ""

        If vTotalHours = True Then
            ' Grouping by project. The first record seen for a project becomes that project's
            ' group item: its FilePaths is reset to its own path and its TotalTime to its RunTime.
            ' Later records for the same project add their RunTime to that item and add any new
            ' path. Because group items are the dlis objects themselves, each later section resets
            ' TotalTime on its own group heads before adding to them.
            dlis.Sort(New sortByProject)
            Dim tuser As String = dlis.First.User
            Dim tProject As String = dlis.First.Project
            Dim copylis As New List(Of myProjectTimerClass)
            For c = 0 To dlis.Count - 1
                Dim procDat As myProjectTimerClass = dlis.Item(c)
                ' Contains uses the project comparer to test for an existing group. The inner loop
                ' then finds that group by comparing Project directly.
                If copylis.Contains(procDat, New myProjectTimerProjectComparer) Then
                    For Each lisItem In copylis
                        If lisItem.Project = procDat.Project Then
                            lisItem.TotalTime += procDat.RunTime
                            If Not lisItem.FilePaths.Contains(procDat.FilePath) Then lisItem.FilePaths.Add(procDat.FilePath)
                        End If
                    Next
                Else
                    procDat.FilePaths = New List(Of String) From {procDat.FilePath}
                    procDat.TotalTime = procDat.RunTime
                    copylis.Add(procDat)
                End If
            Next
            For Each litem In copylis
                ' Groups whose total is zero are left out of the report. Each file path is written
                ' as an extra column after the two headed columns.
                If Not litem.TotalTime.Equals(0) Then
                    txtarr &= litem.Project & "," & frmSecstoHours(litem.TotalTime) & "," & myToString(litem.FilePaths, ",") & vbCrLf
                End If
            Next

            ' The header and section title go in front of the project rows. Every later section
            ' appends to this text.
            txtarr = headerLine & "Total Project Time for Period" & vbCrLf & "Project,Time Spent" & vbCrLf & txtarr
        End If

        If vTotalHours = True Then
            ' This second pass runs under the same flag as the project totals and groups by user
            ' and project together. For example, two users working on one project give two rows
            ' here but only one row above.
            dlis.Sort(New sortByUserAndProject)
            Dim tuser As String = dlis.First.User
            Dim tProject As String = dlis.First.Project
            Dim copylis As New List(Of myProjectTimerClass)
            For c = 0 To dlis.Count - 1
                Dim procDat As myProjectTimerClass = dlis.Item(c)
                If copylis.Contains(procDat, New myProjectTimerUserProjectComparer) Then
                    For Each lisItem In copylis
                        If lisItem.User = procDat.User And lisItem.Project = procDat.Project Then
                            lisItem.TotalTime += procDat.RunTime
                            If Not lisItem.FilePaths.Contains(procDat.FilePath) Then lisItem.FilePaths.Add(procDat.FilePath)
                        End If
                    Next
                Else
                    procDat.FilePaths = New List(Of String) From {procDat.FilePath}
                    procDat.TotalTime = procDat.RunTime
                    copylis.Add(procDat)
                End If
            Next
            txtarr &= vbCrLf & "Total Project Time for Period by user" & vbCrLf & "User,Project,Time Spent" & vbCrLf
            For Each litem In copylis
                If Not litem.TotalTime.Equals(0) Then
                    txtarr &= litem.User & "," & litem.Project & "," & frmSecstoHours(litem.TotalTime) & "," & myToString(litem.FilePaths, ",") & vbCrLf
                End If
            Next


        End If

        If vWeeklyHours = True Then
            ' The weekly grouping key is user, project and the week start given by
            ' myGetFirstDayofWeek. The week date in each row comes from firstDayofWeek, using the
            ' group head's RecordTime.
            dlis.Sort(New sortByUserAndProjectandWeeks)
            Dim copylis As New List(Of myProjectTimerClass)
            For c = 0 To dlis.Count - 1
                Dim procDat As myProjectTimerClass = dlis.Item(c)
                If copylis.Contains(procDat, New myProjectTimerUserProjectWeekComparer) Then
                    For Each lisItem In copylis
                        If lisItem.User = procDat.User And lisItem.Project = procDat.Project _
                            And myGetFirstDayofWeek(lisItem.RecordTime) = myGetFirstDayofWeek(procDat.RecordTime) Then
                            lisItem.TotalTime += procDat.RunTime
                            If Not lisItem.FilePaths.Contains(procDat.FilePath) Then lisItem.FilePaths.Add(procDat.FilePath)
                        End If
                    Next
                Else
                    procDat.FilePaths = New List(Of String) From {procDat.FilePath}
                    procDat.TotalTime = procDat.RunTime
                    copylis.Add(procDat)
                End If
            Next

            txtarr &= vbCrLf & "Total Weekly Project Time" & vbCrLf & "User,Project,Time Spent,Week Start Date" & vbCrLf
            For Each litem In copylis
                If Not litem.TotalTime.Equals(0) Then
                    Dim wdate As Date = firstDayofWeek(litem.RecordTime)

                    txtarr &= litem.User & "," & litem.Project & "," & frmSecstoHours(litem.TotalTime) & "," & wdate.Date & "," & myToString(litem.FilePaths, ",") & vbCrLf
                End If
            Next

        End If

        If vDailyHours = True Then
            ' Daily grouping matches on the date part of RecordTime. The inner loop stops at the
            ' first matching group, whether or not the path is new.
            dlis.Sort(New sortByUserAndProjectandDays)
            Dim copylis As New List(Of myProjectTimerClass)
            For c = 0 To dlis.Count - 1
                Dim procDat As myProjectTimerClass = dlis.Item(c)
                If copylis.Contains(procDat, New myProjectTimerUserProjectDateComparer) Then
                    For Each lisItem In copylis

                        If lisItem.User = procDat.User And lisItem.Project = procDat.Project _
                            And lisItem.RecordTime.Date = procDat.RecordTime.Date Then
                            lisItem.TotalTime += procDat.RunTime
                            If lisItem.FilePaths.Contains(procDat.FilePath) Then
                                Exit For
                            Else
                                lisItem.FilePaths.Add(procDat.FilePath)
                                Exit For
                            End If
                        End If

                    Next
                Else

                    procDat.FilePaths = New List(Of String) From {procDat.FilePath}
                    procDat.TotalTime = procDat.RunTime
                    copylis.Add(procDat)
                End If
            Next

            txtarr &= vbCrLf & "Total Daily Project Time" & vbCrLf & "User,Project,Time Spent,Date" & vbCrLf
            For Each litem In copylis
                If Not litem.TotalTime.Equals(0) Then
                    txtarr &= litem.User & "," & litem.Project & "," & frmSecstoHours(litem.TotalTime) & "," & litem.RecordTime.Date & "," & myToString(litem.FilePaths, ",") & vbCrLf
                End If
            Next
        End If

        ' Nothing is written when the folder is missing. The user is told only in form mode.
        If Not IO.Directory.Exists(exportFolder) Then
            If cmdMode = False Then
                MsgBox("Your 'Result Folder' does not exist. Please select your 'Results Folder' and try again.")
            End If
        Else
            Dim reportfile As String = exportFolder & db & "ARTT-Report" & ds & ".csv"
            ' If the first write fails, for example because the file is still open in Excel, the
            ' message box pauses until the user dismisses it. The write and open are then tried
            ' once more. A second failure is reported only in form mode.
            Try
                IO.File.WriteAllText(reportfile, txtarr)
                openFile(reportfile, vopenNotepad, vopenExcel)
                If cmdMode = False Then
                    MsgBox("Report creation completed. Reports are located in: " & myRepeat(vbCrLf, 2) & vbTab & myWrap(exportFolder, Chr(34), False))
                End If
            Catch ex As System.Exception
                MsgBox(ex.Message & vbCrLf & vbCrLf & "Close file and try again")
                Try
                    IO.File.WriteAllText(reportfile, txtarr)
                    openFile(reportfile, vopenNotepad, vopenExcel)
                    If cmdMode = False Then
                        MsgBox("Report creation completed. Reports are located in: " & myRepeat(vbCrLf, 2) & vbTab & myWrap(exportFolder, Chr(34), False))
                    End If
                Catch ex2 As System.Exception
                    If cmdMode = False Then
                        MsgBox(ex2.Message & vbCrLf & vbCrLf & "Analysis of data failed.")
                    End If
                End Try
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Writes project, record time and run time for each record with a nonzero run time to a fixed
    ''' CSV path, then opens that file in Excel.
    ''' </summary>
    Public Shared Function dlisasstring(ByVal dlis As List(Of myProjectTimerClass)) As String
        Dim txtarr As String = ""
        For Each litem In dlis
            If litem.RunTime <> 0 Then txtarr &= litem.Project & "," & litem.RecordTime & "," & litem.RunTime & vbCrLf
        Next
        writelog(txtarr, "C:\zentadex\TimeTracker\results\log.csv", True, True, True, False)
        openFile("C:\zentadex\TimeTracker\results\log.csv", False, True)
    End Function

    ''' <summary>
    ''' The user name comes from the log file's name and is placed in front of every kept line. For
    ''' example, "1234-56-78xbob-TimeTracker.csv" has hyphens at positions 4 and 7, and
    ''' "-timetracker" starts at 14, so Substring(11, 3) gives "bob".
    ''' </summary>
    Public Shared Function getuserNameFromFile(ByVal filename As String) As String

        Dim usr As String

        filename = getFileNameOrPath(filename, False, False)

        Dim index = filename.ToLower.IndexOf("-timetracker")
        ' Names with hyphens at positions 4 and 7 have their first 11 characters skipped. A name
        ' without "-timetracker" gives the user's name up to its end.
        If index < 0 Then index = filename.Length
        ' Both hyphen positions must match before the first 11 characters are skipped. Any other
        ' name is read from position 0.
        If filename.IndexOf("-") = 4 And filename.IndexOf("-", 5) = 7 Then
            usr = filename.Substring(11, index - 11)
        Else
            usr = filename.Substring(0, index)      'username-timetracker.csv
        End If
        Return usr

    End Function
    ''' <summary>
    ''' Rebuilds dlis from the "{"-separated paths in logfile. Paths that don't exist are skipped.
    ''' The list is cleared first, so an empty logfile or a read error leaves no records.
    ''' </summary>
    Public Shared Sub readData()
        Dim dat As String = ""

        dlis.Clear()
        If String.IsNullOrWhiteSpace(logfile) Then
            Exit Sub
        End If
        Dim logf As String()

        logf = logfile.Split("{")
        For Each tlog In logf

            If IO.File.Exists(tlog) Then
                Dim usr As String = getuserNameFromFile(tlog)
                Dim arr0 As String() = Nothing
                Try
                    arr0 = IO.File.ReadAllLines(tlog)
                Catch ex As System.Exception
                    MsgBox(ex.Message)
                    ' A read error stops the whole load. Lines already gathered from earlier files
                    ' are discarded, and dlis stays empty.
                    Exit Sub
                End Try
                For c = 0 To arr0.GetUpperBound(0)
                    ' Only lines containing "Document" or "ACTIVE" are kept. Each is prefixed with
                    ' the user name, so column 0 of the parsed table is the user.
                    If arr0(c).Contains("Document") OrElse arr0(c).Contains("ACTIVE") Then
                        dat &= usr & "," & arr0(c) & vbCrLf

                    End If
                Next
            End If
        Next

        If String.IsNullOrWhiteSpace(dat) Then
            MsgBox("No valid entries in log file(s).")
            Exit Sub
        End If


        Dim tarr As String(,) = stringToArray(dat, False, vbCr, ",", -1, -1)

        Dim projs As New List(Of String)
        Dim datecols As New List(Of String)
        ' After the user column, the log's own columns are read as: 1 description, 2 record time,
        ' 3 project, 4 run time, 5 byte change, 6 file path.
        Dim headeroffset As Integer = 1
        For c = 0 To tarr.GetUpperBound(0)

            Dim dli As New myProjectTimerClass With {.User = tarr(c, 0),
                                                     .Description = tarr(c, 0 + headeroffset),
                                                     .Project = tarr(c, 2 + headeroffset),
                                                     .RunTime = asNumber(tarr(c, (3 + headeroffset))),
                                                     .ByteChange = asNumber(tarr(c, 4 + headeroffset)),
                                                     .FilePath = tarr(c, 5 + headeroffset)}
            ' A record time that can't be converted is ignored. The record is still added with its
            ' default RecordTime, which then falls into that date's daily and weekly groups.
            Try
                dli.RecordTime = tarr(c, 1 + headeroffset)
            Catch ex As System.Exception

            End Try

            dlis.Add(dli)

        Next

    End Sub

    ''' <summary>
    ''' Two records are equal here when both user and project match. Time is ignored.
    ''' </summary>
    Public Shared Function myEquals(ByVal x As myProjectTimerClass, ByVal y As myProjectTimerClass) As Boolean

        Return x.User = y.User And x.Project = y.Project

    End Function

    ''' <summary>
    ''' Notepad gets the path in quotes so that spaces in the path don't split it. Either option,
    ''' both or neither may run.
    ''' </summary>
    Public Shared Function openFile(ByVal fileName As String, ByVal openNotepad As Boolean, ByVal openExcel As Boolean)

        If openNotepad = True Then
            Shell("notepad.exe " & Chr(34) & fileName & Chr(34), AppWinStyle.NormalFocus)
        End If
        If openExcel = True Then

            ExcelOpen(fileName, False, False)
        End If
    End Function
    Public Shared Function myTimeFormat(ByVal t As Long) As String
        ' The value is read as ticks, because the Date constructor taking a Long uses ticks.
        Dim d As Date = New Date(t)
        Return d.ToLongDateString & " " & d.ToLongTimeString
    End Function
    Public Shared Function countAsBar(ByVal cnt As Integer) As String
        Dim rstring As String = ""
        ' Returns cnt dashes. A count of zero or less gives an empty string.
        For c = 1 To cnt
            rstring &= "-"
        Next
        Return rstring
    End Function

    ''' <summary>
    ''' Splits seconds into h:mm:ss. For example, 3725 gives hour 1, then 125 left over, then min 2
    ''' and secs 5, so the result is "1:02:05". With includebar, a tab and one dash per whole hour
    ''' follow, giving "1:02:05" + tab + "-".
    ''' </summary>
    Public Shared Function asTime(ByVal secs As Long, Optional ByVal includebar As Boolean = True) As String
        Dim hour As Integer = secs \ 3600
        Dim min As Integer
        secs = secs Mod 3600
        min = secs \ 60
        secs = secs Mod 60
        Dim bar As String = ""
        If includebar = True Then
            bar = vbTab
            For c = 1 To hour
                bar &= "-"
            Next
        End If

        Return hour & ":" & min.ToString.PadLeft(2, "0") & ":" & secs.ToString.PadLeft(2, "0") & bar
    End Function
    Private Sub cmdOpen_Click(sender As Object, e As EventArgs) Handles cmdOpen.Click
        Me.OpenFileDialog1.AddExtension = True
        Me.OpenFileDialog1.DefaultExt = "csv"
        ' Suggests the usual log name ending. When logs are already set, the first stored log's
        ' file name and folder are suggested instead.
        Me.OpenFileDialog1.FileName = "-TimeTracker.csv"
        If Not String.IsNullOrWhiteSpace(logfile) Then
            Me.OpenFileDialog1.FileName = getFileNameOrPath(logfile.Split("{").First, False, False)
        End If

        Me.OpenFileDialog1.InitialDirectory = getFileNameOrPath(logfile.Split("{").First, True, False)
        Me.OpenFileDialog1.Multiselect = True

        Me.OpenFileDialog1.Title = "Log file(s) to be processed"

        If Me.OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Only the first selected file is checked. All selected files are then joined with "{"
            ' and loaded at once.
            If IO.File.Exists(OpenFileDialog1.FileName) Then
                logfile = arrayToString(Me.OpenFileDialog1.FileNames, "{")
                readData()
            End If
        End If

    End Sub


    Private Sub AnalyseForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Stores the current choices and paths so the next start shows them again.
        setvars(True)

    End Sub

    Private Sub OpenFileDialog1_HelpRequest(sender As Object, e As EventArgs) Handles OpenFileDialog1.HelpRequest
        Shell("hh.exe " & exeFolder & "help\" & servName & ".chm", AppWinStyle.NormalFocus)
    End Sub

    Private Sub AnalyseForm_HelpButtonClicked(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.HelpButtonClicked
        Shell("hh.exe " & exeFolder & "help\" & servName & ".chm", AppWinStyle.NormalFocus)
    End Sub


    Private Sub cmdOutDir_Click(sender As Object, e As EventArgs) Handles cmdOutDir.Click
        If String.IsNullOrWhiteSpace(exportFolder) Then
            exportFolder = "c:\"
        End If
        Me.FolderBrowserDialog1.SelectedPath = exportFolder
        If Me.FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' A trailing backslash is added so that report file names can be appended to the
            ' folder directly.
            exportFolder = Me.FolderBrowserDialog1.SelectedPath + "\"

        End If
    End Sub

    Private Sub tsmOpen_Click(sender As Object, e As EventArgs) Handles tsmOpen.Click
        ' The shared context menu checks which control opened it. It shows the folder of the first
        ' log when opened from the open button, and the export folder from anywhere else.
        If sender.owner.sourcecontrol.name = Me.cmdOpen.Name Then
            ArExplorer(getFileNameOrPath(logfile.Split("{").First, True, False))
        Else
            ArExplorer(exportFolder)
        End If
    End Sub

    Public Shared Function getLicenseFile(ByVal wild As String) As String
        ' Looks only in the program folder's top level for XML files whose names start with wild.
        Dim fInfo As IO.FileInfo() = findfiles(exeFolder, wild & "*.xml", IO.SearchOption.TopDirectoryOnly, True)
        ' When no file or several files are found, callers get the text "False" instead of a path.
        ' With several files, the message names the ZentaDex.Command.arData folder and that folder
        ' is opened.
        If fInfo Is Nothing OrElse fInfo.Count = 0 Then
            Return False
        ElseIf fInfo.Count = 1 Then
            Return fInfo.First.FullName
        Else
            MsgBox("You have multiple " & wild & " files in " & ZentaDex.Command.arData & ". Multiple files are not supported.")
            ArExplorer(ZentaDex.Command.arData)
            Return "False"
        End If

    End Function
End Class
