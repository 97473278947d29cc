''' <summary>
''' The report jobs of BelnoRio-Analyse on logs written in 003's time-tracker format. One class,
''' since AnalyseForm keeps its records and settings in Shared fields.
''' </summary>
Public Class AnalyseTests
    ''' <summary>
    ''' A fresh folder for each test instance, so a report left by one test cannot satisfy another
    ''' test's check.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "lorvera-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(dir)
        ' exportFolder is Shared, so each test points it at its own folder before anything is
        ' written.
        AnalyseForm.exportFolder = dir
    End Sub

    ''' <summary>A log as the tracker names and writes it: event, time, project, seconds, KB, path.</summary>
    Private Function writeLog(name As String, ParamArray rows() As String) As String
        Dim file As String = Path.Combine(dir, name)
        ' The tracker's header row comes first; the rows follow it as given.
        IO.File.WriteAllLines(file, {"Event,Event Time,File / Project,Time / Elapsed Time(secs),Journal Change (bytes),Full File Path"}.Concat(rows))
        ' Backslashes are returned although the temp path uses '/', so readData is exercised with
        ' both separators across the tests.
        Return file.Replace("/", "\")
    End Function

    Private Shared Function row(ev As String, time As Date, project As String, secs As String, file As String) As String
        ' The time is written in the current culture, the one readData parses with; the journal
        ' change column is a fixed 12.
        Return ev & "," & time.ToString(Globalization.CultureInfo.CurrentCulture) & "," & project & "," & secs & ",12," & file
    End Function

    Private Function twoLogs() As String
        ' Two logs joined with "{", the separator logfile uses between files. The first has a
        ' date, then the user, before "-TimeTracker" in its name; its rows are an opening with no
        ' seconds, 240 s and an inactive 0 on one day, and 3725 s the next day.
        Return writeLog("2024-03-04-jdoe-TimeTracker.csv",
                        row("Document Opening", #3/4/2024 8:00:00 AM#, "1234", "", "C:\jobs\a.rvt"),
                        row("ACTIVE Usage of file", #3/4/2024 8:04:00 AM#, "1234", "240", "C:\jobs\a.rvt"),
                        row("INACTIVE", #3/4/2024 8:08:00 AM#, "1234", "0", "C:\jobs\a.rvt"),
                        row("ACTIVE Usage of file", #3/5/2024 9:00:00 AM#, "1234", "3725", "C:\jobs\a.rvt")) & "{" &
               writeLog("asmith-TimeTracker.csv", row("ACTIVE Usage of file", #3/12/2024 10:00:00 AM#, "1234", "600", "C:\jobs\b.rvt"))
    End Function

    Private Function report(name As String) As String()
        Return IO.File.ReadAllLines(Path.Combine(dir, name))
    End Function

    <Fact>
    Sub ReadsOneLogAndSeveral()
        Dim logs As String = twoLogs()
        ' The second path alone gives exactly one record, its user taken from the file name before
        ' the marker.
        AnalyseForm.logfile = logs.Split("{"c)(1).Replace("\", "/") ' a '/' path, as Mono's file dialog gives
        AnalyseForm.readData()
        Dim r As myProjectTimerClass = AnalyseForm.dlis.Single
        Assert.Equal({"asmith", "1234", "600", "C:\jobs\b.rvt"}, {r.User, r.Project, CStr(r.RunTime), r.FilePath})
        Assert.Equal(#3/12/2024 10:00:00 AM#, r.RecordTime)

        AnalyseForm.logfile = logs
        AnalyseForm.readData()
        ' All four rows of the first log become records, the opening and the inactive row
        ' included, so five in all.
        Assert.Equal({"asmith", "jdoe", "jdoe", "jdoe", "jdoe"}, AnalyseForm.dlis.Select(Function(d) d.User).OrderBy(Function(u) u))

        ' A log renamed without the tracker's marker is read under its file name.
        AnalyseForm.logfile = writeLog("jdoe-march.csv", row("ACTIVE Usage of file", #3/12/2024 10:00:00 AM#, "1234", "600", "C:\jobs\b.rvt"))
        ' Without "-TimeTracker" in its name, the whole file name, extension included, is taken as
        ' the user.
        AnalyseForm.readData()
        Assert.Equal("jdoe-march.csv", AnalyseForm.dlis.Single.User)
    End Sub

    <Fact>
    Sub WritesDailyWeeklyAndTotalReportsWithTheDateBeforeOrAfterTheName()
        AnalyseForm.logfile = twoLogs()
        AnalyseForm.readData()
        AnalyseForm.createReports(True, True, True, False, False, True, False, True)
        Dim lines As String() = report(formUtils.dateReversed() & "-ARTT-Report.csv")
        ' Project total: 240 + 3725 + 600 = 4565 s, which is 1 h 16 min 5 s; the first user's
        ' total below is 240 + 3725 = 3965 s = 1:06:05.
        Assert.Contains("1234,1:16:05,C:\jobs\a.rvt,C:\jobs\b.rvt", lines)
        Assert.Contains("jdoe,1234,1:06:05,C:\jobs\a.rvt", lines)
        ' Weekly lines carry the Monday of their week: 4 and 5 March share the week of Monday 4
        ' March, and 12 March falls in the week of Monday 11 March. Dates print through Date's
        ' default conversion, as the report writes them.
        Assert.Contains("jdoe,1234,1:06:05," & #3/4/2024#.Date & ",C:\jobs\a.rvt", lines)
        Assert.Contains("asmith,1234,0:10:00," & #3/11/2024#.Date & ",C:\jobs\b.rvt", lines)
        ' Daily lines split the first user's time by day: 240 s = 0:04:00 on the 4th and 3725 s =
        ' 1:02:05 on the 5th.
        Assert.Contains("jdoe,1234,0:04:00," & #3/4/2024#.Date & ",C:\jobs\a.rvt", lines)
        Assert.Contains("jdoe,1234,1:02:05," & #3/5/2024#.Date & ",C:\jobs\a.rvt", lines)

        ' The logs are read again before the second run, which writes only the daily section and
        ' puts the date after the name.
        AnalyseForm.readData()
        AnalyseForm.createReports(True, False, False, False, False, False, True, True)
        ' The first line is skipped; the next two are the daily section's title and its column
        ' header.
        Assert.Equal({"Total Daily Project Time", "User,Project,Time Spent,Date"}, report("ARTT-Report-" & formUtils.dateReversed() & ".csv").Skip(1).Take(2))
    End Sub

    <Fact>
    Sub OpensTheReportInNotepadAndInTheExcelProgram()
        Dim opened As String = Path.Combine(dir, "opened.txt")
        For Each prog In {"notepad.exe", "excel"}
            ' Shell scripts named after the two programs, each appending its own name and its
            ' arguments to opened.txt; chmod makes them runnable, so this test needs a Unix
            ' system.
            IO.File.WriteAllText(Path.Combine(dir, prog), "#!/bin/sh" & vbLf & "echo " & prog & " ""$@"" >> " & opened & vbLf)
            Process.Start("chmod", "+x " & Path.Combine(dir, prog)).WaitForExit()
        Next
        ' Putting dir first on PATH makes the bare program name resolve to its script; the other
        ' program is reached through the full path in ExcelProg.
        Environment.SetEnvironmentVariable("PATH", dir & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        AnalyseForm.ExcelProg = Path.Combine(dir, "excel")
        AnalyseForm.logfile = twoLogs()
        AnalyseForm.readData()
        AnalyseForm.createReports(False, False, True, True, True, False, False, True)
        Dim reportFile As String = AnalyseForm.exportFolder & "ARTT-Report.csv"
        ' The programs are started without waiting, so the file is polled for up to 50 × 100 ms =
        ' 5 s until both lines are there.
        For i = 1 To 50
            If IO.File.Exists(opened) AndAlso IO.File.ReadAllLines(opened).Length = 2 Then Exit For
            Thread.Sleep(100)
        Next
        ' Sorted because the two scripts may append in either order.
        Assert.Equal({"excel " & reportFile, "notepad.exe " & reportFile}, IO.File.ReadAllLines(opened).OrderBy(Function(l) l))
    End Sub

    <Fact>
    Sub CommandLineRunWritesTheReportsWithoutTheForm()
        Dim logs As String() = twoLogs().Split("{"c)
        Dim exe As String = GetType(AnalyseForm).Assembly.Location
        ' Each log goes in its own "/1" argument, the switches ask for the totals and daily
        ' sections, and "/out" names the folder; the assembly runs under mono as a process of its
        ' own, with no form.
        Dim run As Process = Process.Start("mono", """" & exe & """ ""/1" & logs(0) & """ ""/1" & logs(1) & """ /totals /daily ""/out" & dir & """")
        Assert.True(run.WaitForExit(60000))
        Dim lines As String() = report("ARTT-Report.csv")
        Assert.Contains("asmith,1234,0:10:00,C:\jobs\b.rvt", lines)
        Assert.Contains("Total Daily Project Time", lines)
        Assert.DoesNotContain("Total Weekly Project Time", lines)
    End Sub

    <Fact>
    Sub NoRecordsGivesTheMessagesAndNoReport()
        ' A log holding only the start-up line gives no records.
        AnalyseForm.logfile = writeLog("jdoe-TimeTracker.csv", "Initiating time keeping,03/04/2024 08:00:00")
        Dim messages As Integer = dialogsClosed(Sub()
                                                    AnalyseForm.readData()
                                                    AnalyseForm.createReports(True, True, True, False, False, False, False, True)
                                                End Sub)
        ' The reading and the reporting together show two messages, and no report file is written.
        Assert.Equal(2, messages)
        Assert.False(IO.File.Exists(Path.Combine(dir, "ARTT-Report.csv")))
    End Sub

    <Fact>
    Sub SavesAndRestoresTheSettingsButAFormWithoutLicenceKeepsItsDefaults()
        Dim form As New AnalyseForm(True)
        Dim daily As CheckBox = form.Controls.Find("cbDailyHours", True)(0)
        daily.Checked = True
        AnalyseForm.ExcelProg = "excel-" & dir
        ' setvars(True) stores the current state; the values are then cleared so that
        ' setvars(False) bringing them back is visible.
        form.setvars(True)
        daily.Checked = False
        AnalyseForm.ExcelProg = ""
        AnalyseForm.exportFolder = ""
        form.setvars(False)
        Assert.True(daily.Checked)
        Assert.Equal("excel-" & dir, AnalyseForm.ExcelProg)
        Assert.Equal(dir, AnalyseForm.exportFolder)

        Dim unlicensed As New AnalyseForm()
        ' A form built without the argument leaves authlevel at 0 and does not take the saved
        ' tick.
        Assert.Equal(0, command.authlevel)
        Assert.False(CType(unlicensed.Controls.Find("cbDailyHours", True)(0), CheckBox).Checked)
    End Sub

    ''' <summary>Runs act and closes each message box it shows (MsgBox waits for a click); returns how many.</summary>
    Private Shared Function dialogsClosed(act As Action) As Integer
        Dim count As Integer = 0
        Dim running As Boolean = True
        ' This thread polls every 200 ms and closes each visible modal form through Invoke, on the
        ' thread that owns it; count is changed only on this thread.
        Dim closer As New Thread(Sub()
                                     While running
                                         ' ToArray takes a copy because closing a form changes
                                         ' OpenForms.
                                         For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                             If f.Modal AndAlso f.Visible Then
                                                 f.Invoke(Sub() f.Close())
                                                 count += 1
                                             End If
                                         Next
                                         Thread.Sleep(200)
                                     End While
                                 End Sub)
        closer.Start()
        act()
        running = False
        ' Join waits for the last pass, so count is complete when it is returned.
        closer.Join()
        Return count
    End Function
End Class
