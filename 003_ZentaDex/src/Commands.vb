Imports System.IO
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports Autodesk.Revit.DB.Events

''' <summary>
''' Revit add-in entry points: a help command and four external applications that hook Revit events
''' and share module-level flags such as batchMode, activeCmd and skipViewRename. The dialog handler
''' answers or cancels Revit dialogs whenever a command is named in activeCmd or batchMode is set,
''' and the idling, syncing and synced handlers are what switch batchMode on and off. On each idle
''' tick the add-in checks for an automation file. If the file's first line resolves to an existing
''' folder, the add-in runs as a polling server that executes *.dat scripts dropped into that folder
''' until abort.txt appears. Otherwise it moves the file aside and runs each listed script once. The
''' sync-with-central pair suspends view renaming and the updater for the duration of a sync, then
''' restores them and restarts monitoring triggers.
''' </summary>
<Transaction(TransactionMode.Manual), Journaling(JournalingMode.NoCommandData)>
Public Class Help
    Implements IExternalCommand
    Implements IExternalApplication

    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As Autodesk.Revit.UI.ExternalCommandData

    Public Function OnStartup(ByVal application As UIControlledApplication) As Result Implements IExternalApplication.OnStartup
        Return Result.Succeeded
    End Function

    Public Function OnShutdown(ByVal application As UIControlledApplication) As Result Implements IExternalApplication.OnShutdown
        Return Result.Succeeded
    End Function

    Public Function Execute(commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, elements As Autodesk.Revit.DB.ElementSet) As Result Implements Autodesk.Revit.UI.IExternalCommand.Execute

        Dim s As String = Command.arHelpFile
        ' Shell appends Command.arHelpFile after a single space, unquoted, and does not wait for
        ' the viewer, so the command returns Succeeded as soon as hh.exe is started.
        Shell("hh.exe " & s, AppWinStyle.NormalFocus)

        Return Result.Succeeded
    End Function

End Class

<Transaction(TransactionMode.Manual), Journaling(JournalingMode.NoCommandData)>
Public Class Application_DialogShowing
    Implements IExternalApplication

    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared uiapp As UIControlledApplication
    Public Shared commandData As Autodesk.Revit.UI.ExternalCommandData

    Public Function OnStartup(ByVal application As UIControlledApplication) As Result Implements IExternalApplication.OnStartup
        ' Subscribing here means docshowing sees every dialog Revit raises for the session;
        ' OnShutdown removes the same delegate.
        AddHandler application.DialogBoxShowing, AddressOf docshowing
        Return Result.Succeeded
    End Function

    Public Function OnShutdown(ByVal application As UIControlledApplication) As Result Implements IExternalApplication.OnShutdown
        RemoveHandler application.DialogBoxShowing, AddressOf docshowing
        Return Result.Succeeded
    End Function

    ''' <summary>
    ''' Records the id of every dialog into the shared dialogId, then intervenes only when a command
    ''' is named in activeCmd or batchMode is on; otherwise the user answers the dialog as usual.
    ''' </summary>
    Public Shared Sub docshowing(ByVal sender As Object, ByVal e As DialogBoxShowingEventArgs)
        ' TaskDialogShowingEventArgs and MessageBoxShowingEventArgs both derive from
        ' DialogBoxShowingEventArgs, so de is set for any dialog and both If chains below must
        ' test the two specific types first.
        Dim tde As TaskDialogShowingEventArgs = TryCast(e, TaskDialogShowingEventArgs)
        Dim mde As MessageBoxShowingEventArgs = TryCast(e, MessageBoxShowingEventArgs)
        Dim de As DialogBoxShowingEventArgs = TryCast(e, DialogBoxShowingEventArgs)

        If tde IsNot Nothing Then
            dialogId = tde.DialogId
            ' noGoodView is reset on every task dialog, so it reflects only the most recent one; a
            ' message containing "No good view" anywhere sets it to True.
            If tde.Message.Contains("No good view") Then
                noGoodView = True
            Else
                noGoodView = False
            End If
            ' dialogId and noGoodView are stored before this check, so they stay current even for
            ' dialogs that are left for the user.
            If String.IsNullOrWhiteSpace(activeCmd) AndAlso batchMode = False Then Exit Sub
        ElseIf mde IsNot Nothing Then
            dialogId = mde.DialogId
            If String.IsNullOrWhiteSpace(activeCmd) AndAlso batchMode = False Then Exit Sub
        ElseIf de IsNot Nothing Then
            dialogId = de.DialogId
            If String.IsNullOrWhiteSpace(activeCmd) AndAlso batchMode = False Then Exit Sub
        Else
            Exit Sub
        End If
        ' Among task dialogs only the rename-level-and-views question is answered; any other task
        ' dialog is shown normally. For example, during a sync batchMode is True, so a cancellable
        ' message box is cancelled instead of waiting for input.
        If tde IsNot Nothing Then
            If tde.Message = "Would you like to rename corresponding level and views?" Then
                ' Overrides with result code 7 and returns, so the dialog is dismissed without
                ' being displayed.
                e.OverrideResult(7)
                Exit Sub
            End If
        ElseIf mde IsNot Nothing Then
            ' Cancellable message boxes are cancelled; non-cancellable ones get no override and
            ' are displayed.
            If mde.Cancellable Then
                mde.Cancel()
                Exit Sub
            End If
        ElseIf de IsNot Nothing Then
            If de.Cancellable Then
                de.Cancel()
                Exit Sub
            End If
        ElseIf e IsNot Nothing Then
            e.OverrideResult(6)
        End If
    End Sub

End Class
<Transaction(TransactionMode.Manual), Journaling(JournalingMode.NoCommandData)>
Public Class Application_Idling
    Implements IExternalApplication

    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared uiapp As UIControlledApplication
    Public Shared commandData As Autodesk.Revit.UI.ExternalCommandData

    Public Function OnStartup(ByVal application As UIControlledApplication) As Result Implements IExternalApplication.OnStartup
        If MYactiveApp.app Is Nothing Then MYactiveApp.app = Nothing
        ' uiapp keeps the controlled application, but idling unsubscribes through the sender cast
        ' to UIApplication instead.
        uiapp = application
        ' Idling fires repeatedly while Revit is idle; idling removes itself on most of its exits,
        ' so each subscription normally runs the automation once.
        AddHandler application.Idling, AddressOf idling
        Return Result.Succeeded
    End Function

    Public Function OnShutdown(ByVal application As UIControlledApplication) As Result Implements IExternalApplication.OnShutdown
        RemoveHandler application.Idling, AddressOf idling
        Return Result.Succeeded
    End Function

    ''' <summary>
    ''' FileSystemWatcher raises this on a thread-pool thread, so it can set Utils.Abort while the
    ''' idling loop is busy. Any created file whose name contains "abort" in any letter case counts,
    ''' e.g. "ABORT_now.txt".
    ''' </summary>
    Shared Sub fswEvent(ByVal sender As System.Object, ByVal e As System.IO.FileSystemEventArgs)
        If e.Name.ToLower.Contains("abort") Then Utils.Abort = True
    End Sub
    ''' <summary>
    ''' Entry point on each idle tick while subscribed. With no automation file it just
    ''' unsubscribes. Otherwise it reads the file's lines first, then either runs the folder-polling
    ''' server or moves the file aside and runs each listed script, keeping batchMode on so
    ''' docshowing dismisses dialogs meanwhile.
    ''' </summary>
    Shared Sub idling(ByVal sender As Object, ByVal e As IdlingEventArgs)

        writelog(vbCrLf & "Entering idling routine")

        Dim outOfHoursFile As String = outOfHoursAutomationFile
        If Not File.Exists(outOfHoursFile) Then
            Dim uiapp = TryCast(sender, UIApplication)
            RemoveHandler uiapp.Idling, New EventHandler(Of IdlingEventArgs)(AddressOf idling)
            writelog("Idling event handler removed")
            Exit Sub
        End If
        ' Lines are read before the file is moved or deleted below, so the script list survives
        ' even when only the delete succeeds.
        Dim stringLines() As String = textFileReadLines(outOfHoursFile, False)
        'this code is for out of hours operations
        Dim newDir As String = ""
        ' The first line decides the mode: when findBIM360 maps it to an existing folder, this
        ' branch polls that folder and always exits before the per-line loop at the end.
        If Directory.Exists(findBIM360(stringLines(0))) Then
            newDir = findBIM360(stringLines(0))

            ''check for abort file
            ''if present process scripts
            ''if no processed scripts & no log file monitor the monitoring.txt file
            Dim fsw As New FileSystemWatcher
            ' Watches only the top level of newDir for created files; the watcher is disposed on
            ' every exit from this branch.
            fsw.Path = newDir
            fsw.IncludeSubdirectories = False
            AddHandler fsw.Created, AddressOf fswEvent
            fsw.EnableRaisingEvents = True

            Dim outofhoursLogfile As String = newDir & "\outOfHoursLog.txt"
            Dim completedTextFile As String = newDir & "\completed.txt"

            ' Setting batchMode here makes docshowing handle dialogs for the whole server run;
            ' each exit from this branch sets it back to False.
            batchMode = True

            ' Handshake with the monitor: if monitoring.txt is absent, the monitor is launched (or
            ' a debug message shown) and the loop ends. If it is present, the user is asked; Yes
            ' deletes it and loops, so the second pass finds it gone and launches the monitor,
            ' while No stops the server and unsubscribes.
            Do
                If Not File.Exists(newDir & "\monitoring.txt") Then
                    If Not debugAr Then
                        ' wrap(arData) is passed as the monitor's argument; Shell returns without
                        ' waiting, so the monitor runs alongside Revit.
                        Shell(arInstall & "OutOfHoursMonitor.exe " & wrap(arData), AppWinStyle.NormalNoFocus)
                    Else
                        MsgBox("Start monitor")
                    End If
                    Exit Do
                ElseIf vbYes = MsgBox("Do you wish to start Out Of Hours Server?", vbYesNo) Then
                    Try
                        ' If this delete fails, the file is shown in Explorer and the server is
                        ' abandoned with the watcher disposed, batchMode off and the handler
                        ' removed.
                        File.Delete(newDir & "\monitoring.txt")
                    Catch ex As Exception
                        MsgBox("Failed to delete Monitoring.txt file")
                        ArExplorerSelFile(newDir & "\monitoring.txt")
                        fsw.Dispose()
                        batchMode = False
                        Dim uiappStop = TryCast(sender, UIApplication)
                        RemoveHandler uiappStop.Idling, New EventHandler(Of IdlingEventArgs)(AddressOf idling)
                        Exit Sub
                    End Try
                Else
                    fsw.Dispose()
                    batchMode = False
                    Dim uiappStop = TryCast(sender, UIApplication)
                    RemoveHandler uiappStop.Idling, New EventHandler(Of IdlingEventArgs)(AddressOf idling)
                    Exit Sub
                End If
            Loop


            Dim arProcess As String = "errKiller.exe"
            Dim arProcessArg As String = Nothing
            Dim blnArgIsRegEx As Boolean = False
            Dim OOHcheck As Process = Nothing
            ' errKiller.exe is started only when chkProcessRunning reports it is not already
            ' running, so repeated server starts do not launch a second copy.
            If chkProcessRunning(arProcess, arProcessArg, blnArgIsRegEx, OOHcheck) = False Then
                Shell(arInstall & "errKiller.exe", AppWinStyle.NormalNoFocus)
            End If

            ' Polling loop on Revit's thread: each pass processes every *.dat in newDir, checks
            ' for abort.txt and sleeps one second. Revit stays inside this handler until abort.txt
            ' appears or a processed file can't be cleared.
            Do
                Dim batchfiles As List(Of System.IO.FileInfo) = getFiles(newDir, "*.dat").ToList
                If batchfiles IsNot Nothing AndAlso batchfiles.Count > 0 Then
                    For Each bf As FileInfo In batchfiles
                        Dim scriptFileName As String = bf.FullName
                        ' Each script gets its own log under newDir\logs, e.g. job1.dat is logged
                        ' to newDir\logs\job1.log.
                        Dim scriptLogFileName As String = newDir & "\logs\" & bf.Name.Replace(".dat", ".log")
                        'record processing
                        writelog(myAddRet("#####") & "Processing script:" & scriptFileName, outofhoursLogfile)

                        Try
                            Dim totalScript As String = textFileRead(scriptFileName)
                            ' An empty or whitespace-only script is logged as failed but is still
                            ' moved to completed below, so it is not picked up again.
                            If String.IsNullOrWhiteSpace(totalScript) Then
                                writelog("FAILED:" & scriptFileName & " has no contents", outofhoursLogfile)
                                System.Windows.Forms.Application.DoEvents()
                            Else
                                Dim logCode As String = "Script file contents for: " & scriptFileName & vbCrLf &
                                    "#####" & vbCrLf & totalScript & vbCrLf &
                                    "#####" & vbCrLf & vbCrLf &
                                    "Entering ProcessScript routine" & vbCrLf
                                Dim logRes As String = ""
                                System.Windows.Forms.Application.DoEvents()

                                Dim uiapp = TryCast(sender, UIApplication)
                                ' The Idling handler is removed before each script; removals after
                                ' the first have no effect, and polling continues because this
                                ' call has not returned.
                                RemoveHandler uiapp.Idling, New EventHandler(Of IdlingEventArgs)(AddressOf idling)
                                ' logRes is read after processScript returns and goes to three
                                ' places: a "Completed" line in completed.txt, the per-script log
                                ' and the server log.
                                outofhours.processScript(totalScript, logRes)

                                writelog("Completed", completedTextFile)
                                writelog(logCode & logRes, scriptLogFileName)
                                writelog(logCode & logRes & vbCrLf & "Processed script:" & scriptFileName, outofhoursLogfile)
                                System.Windows.Forms.Application.DoEvents()
                            End If
                        Catch ex As Exception
                            ' Any exception from reading or running a script is logged with its
                            ' stack trace, and the file is still moved, so one bad script does not
                            ' stop the loop.
                            writelog("FAILED Processing script:" & scriptFileName & vbCrLf &
                                ex.Message & vbCrLf & ex.StackTrace, outofhoursLogfile)
                            System.Windows.Forms.Application.DoEvents()
                        End Try

                        'Move du file
                        Dim devTo As String = newDir & "\completed\" & bf.Name
                        If File.Exists(devTo) Then
                            Try
                                File.Delete(devTo)
                            Catch ex As Exception
                                writelog("FAILED rename to:" & devTo & vbCrLf &
                                    ex.Message & vbCrLf & ex.StackTrace, outofhoursLogfile)
                                System.Windows.Forms.Application.DoEvents()
                                ' Exit Do leaves the polling loop, not just this For, so a file
                                ' that can't be cleared ends the server and falls through to
                                ' cleanup rather than being reprocessed every second.
                                Exit Do
                            End Try
                        End If
                        Try
                            File.Move(bf.FullName, devTo)
                        Catch ex As Exception
                            writelog("FAILED moving file to:" & devTo & vbCrLf &
                                ex.Message & vbCrLf & ex.StackTrace, outofhoursLogfile)
                            System.Windows.Forms.Application.DoEvents()
                            Exit Do
                        End Try
                    Next
                End If

                ' abort.txt ends the server: the Utils.Abort flag set by fswEvent is cleared,
                ' batchMode is turned off, the file is deleted with failures ignored, and every
                ' errKiller and OutOfHoursMonitor process is killed.
                If File.Exists(newDir & "\abort.txt") Then
                    Utils.Abort = False
                    batchMode = False
                    Try
                        File.Delete(newDir & "\abort.txt")
                    Catch ex As Exception
                    End Try

                    Dim processes() As Process =
                        Process.GetProcessesByName("errKiller")

                    For Each proc As Process In processes
                        proc.Kill()
                    Next

                    Dim Monitorprocesses() As Process =
                        Process.GetProcessesByName("OutOfHoursMonitor")

                    For Each proc As Process In Monitorprocesses
                        proc.Kill()
                    Next

                    Exit Do
                End If
                Threading.Thread.Sleep(1000)
            Loop

            ' Shared cleanup for the abort exit and the file-failure exits: the watcher is
            ' disposed, the handler removed and batchMode turned off.
            fsw.Dispose()
            'removeHandler
            Dim uiapp2 = TryCast(sender, UIApplication)
            RemoveHandler uiapp2.Idling, New EventHandler(Of IdlingEventArgs)(AddressOf idling)
            batchMode = False
            Exit Sub
        Else
            ' Single-run mode: the automation file is moved to autoOutofHours.tmp in arData so the
            ' next idle tick finds no file; any leftover tmp is deleted first because File.Move
            ' would otherwise throw.
            Dim tmpFileName As String = arData & "autoOutofHours.tmp"
            If File.Exists(tmpFileName) Then
                Try
                    writelog("Deleting " & wrap(tmpFileName))
                    File.Delete(tmpFileName)
                Catch ex As Exception
                    'handle error
                    'can't delete clean up file, but next time program is run it will be deleted.
                    writelog("Failed to delete temporary automation file " & wrap(tmpFileName) & vbCrLf &
                             ex.Message)
                    MsgBox("Failed to delete temporary automation file " & wrap(tmpFileName) & vbCrLf & ex.Message)
                End Try
            Else
                writelog("Temp automation file does not exist")
            End If
            Try
                'create temp copy
                writelog("Moving " & wrap(outOfHoursFile) & " to " & wrap(tmpFileName))
                ' If the move fails, deleting the original is the fallback, and either way the
                ' lines already read are processed. Only when both the move and the delete fail
                ' does the routine stop, leaving the file for manual removal.
                File.Move(outOfHoursFile, tmpFileName)
            Catch ex As Exception
                'handle error
                writelog("Failed to move automation file " & wrap(outOfHoursFile) & " to temporary file " & wrap(tmpFileName) & vbCrLf &
                         ex.Message)
                MsgBox("Failed to MOVE automation file " & wrap(outOfHoursFile) & " to temporary file " & wrap(tmpFileName) & vbCrLf &
                         ex.Message & vbCrLf & vbCrLf &
                         "Attempting to delete " & wrap(outOfHoursFile))
                Try
                    File.Delete(outOfHoursFile)
                Catch ex2 As Exception
                    writelog("Failed to DELETE automation file " & wrap(outOfHoursFile) & vbCrLf & vbCrLf &
                             "You MUST delete the file manually. Check permissions on the zentadex\data folder." & vbCrLf & vbCrLf &
                             "ROUTINE ABORTED.")
                    MsgBox("Failed to DELETE automation file " & wrap(outOfHoursFile) & vbCrLf & vbCrLf &
                             "You MUST DELETE the file manually. Check permissions on the zentadex\data folder." & vbCrLf & vbCrLf &
                             "ROUTINE ABORTED.")
                    ArExplorerSelFile(outOfHoursFile)
                    Exit Sub
                End Try
            End Try
        End If
        ' batchMode stays on for every script in the list so docshowing dismisses dialogs, and is
        ' cleared only after the handler is removed.
        batchMode = True
        For ii As Integer = 0 To stringLines.GetUpperBound(0)
            writelog("Automation: Command line - " & stringLines(ii))
            ' isStringAFile sorts each line: isNotAFile lines are skipped, while isAFile and
            ' isPossiblyAFile lines are both read, the latter only with an extra log note.
            Select Case isStringAFile(stringLines(ii), True)
                Case fileMatch.isAFile
                    writelog(vbTab & "File has been located")
                Case fileMatch.isNotAFile
                    writelog(vbTab & "Comment or Unknow Command")
                    Continue For
                Case fileMatch.isPossiblyAFile
                    writelog(vbTab & "Failed to find what is likely to be a file. Processing will continue.")
            End Select
            Dim totalScript As String = textFileRead(stringLines(ii))
            ' An empty read does not stop the run: the path is copied to the clipboard, revit.log
            ' is opened with ArNotepad, Explorer is pointed at the path, and the loop moves on to
            ' the next line.
            If String.IsNullOrWhiteSpace(totalScript) Then
                System.Windows.Forms.Clipboard.SetText(stringLines(ii))
                MsgBox("Attempt at reading script file: " & vbCrLf &
                       vbTab & wrap(stringLines(ii)) & vbCrLf & " has resulted in no script code." & vbCrLf & vbCrLf &
                       "Please check CAREFULLY that the file exists." & vbCrLf & vbCrLf &
                       "The filepath has been copied to the clipboard." & vbCrLf &
                       "Review the end of the log file " & wrap("revit.log") & " to try and troubleshoot the problem."
                       )
                ArNotepad(arLogfolder & "revit.log")
                MsgBox("Now trying to explore to the missing file or closest matching folder.")
                ArExplorerSelFile(stringLines(ii))
            Else
                writelog("Script file contents for: " & stringLines(ii) & vbCrLf &
                    "#####" & vbCrLf & totalScript & vbCrLf &
                    "#####" & vbCrLf & vbCrLf &
                    "Entering ProcessScript routine")
                ' Unlike server mode, no result text is collected from processScript here; only
                ' the script contents are logged beforehand.
                outofhours.processScript(totalScript)
            End If

        Next ii

        'removeHandler
        Dim uiappEnd = TryCast(sender, UIApplication)
        ' Unsubscribing before clearing batchMode means no later idle tick re-enters this routine
        ' with batchMode still on.
        RemoveHandler uiappEnd.Idling, New EventHandler(Of IdlingEventArgs)(AddressOf idling)
        writelog("Removed Idling handler. Automation routine exitted.")
        batchMode = False
    End Sub
    ''' <summary>
    ''' Same single-run flow as the non-folder path of idling, except each line is trimmed before
    ''' classification and batchMode is cleared before the handler is removed.
    ''' </summary>
    Shared Sub idlingOld(ByVal sender As Object, ByVal e As IdlingEventArgs)
        'Entry point from revit once idling is activated
        writelog(vbCrLf & "Entering idling routine")

        Dim outOfHoursFile As String = outOfHoursAutomationFile
        If Not File.Exists(outOfHoursFile) Then
            Dim uiapp = TryCast(sender, UIApplication)
            RemoveHandler uiapp.Idling, New EventHandler(Of IdlingEventArgs)(AddressOf idling)
            writelog("Idling event handler removed")
            Exit Sub
        End If
        Dim stringLines() As String = textFileReadLines(outOfHoursFile, False)

        Dim tmpFileName As String = arData & "autoOutofHours.tmp"
        If File.Exists(tmpFileName) Then
            Try
                writelog("Deleting " & wrap(tmpFileName))
                File.Delete(tmpFileName)
            Catch ex As Exception
                'handle error
                'can't delete clean up file, but next time program is run it will be deleted.
                writelog("Failed to delete temporary automation file " & wrap(tmpFileName) & vbCrLf &
                         ex.Message)
                MsgBox("Failed to delete temporary automation file " & wrap(tmpFileName) & vbCrLf & ex.Message)
            End Try
        Else
            writelog("Temp automation file does not exist")
        End If
        Try
            'create temp copy
            writelog("Moving " & wrap(outOfHoursFile) & " to " & wrap(tmpFileName))
            File.Move(outOfHoursFile, tmpFileName)
        Catch ex As Exception
            'handle error
            writelog("Failed to move automation file " & wrap(outOfHoursFile) & " to temporary file " & wrap(tmpFileName) & vbCrLf &
                         ex.Message)
            MsgBox("Failed to MOVE automation file " & wrap(outOfHoursFile) & " to temporary file " & wrap(tmpFileName) & vbCrLf &
                         ex.Message & vbCrLf & vbCrLf &
                         "Attempting to delete " & wrap(outOfHoursFile))
            Try
                File.Delete(outOfHoursFile)
            Catch ex2 As Exception
                writelog("Failed to DELETE automation file " & wrap(outOfHoursFile) & vbCrLf & vbCrLf &
                         "You MUST delete the file manually. Check permissions on the zentadex\data folder." & vbCrLf & vbCrLf &
                         "ROUTINE ABORTED.")
                MsgBox("Failed to DELETE automation file " & wrap(outOfHoursFile) & vbCrLf & vbCrLf &
                         "You MUST DELETE the file manually. Check permissions on the zentadex\data folder." & vbCrLf & vbCrLf &
                         "ROUTINE ABORTED.")
                ArExplorerSelFile(outOfHoursFile)
                Exit Sub
            End Try
        End Try

        batchMode = True
        For ii As Integer = 0 To stringLines.GetUpperBound(0)
            writelog("Automation: Command line - " & stringLines(ii))
            ' Trimming lets lines with stray spaces, such as "  C:\a.txt ", resolve as paths; the
            ' command line logged just above is the untrimmed text.
            stringLines(ii) = stringLines(ii).Trim
            Select Case isStringAFile(stringLines(ii),True)
                Case fileMatch.isAFile
                    writelog(vbTab & "File has been located")
                Case fileMatch.isNotAFile
                    writelog(vbTab & "Comment or Unknow Command")
                    Continue For
                Case fileMatch.isPossiblyAFile
                    writelog(vbTab & "Failed to find what is likely to be a file. Processing will continue.")
            End Select
            Dim totalScript As String = textFileRead(stringLines(ii))
            If String.IsNullOrWhiteSpace(totalScript) Then
                System.Windows.Forms.Clipboard.SetText(stringLines(ii))
                MsgBox("Attempt at reading script file: " & vbCrLf &
                       vbTab & wrap(stringLines(ii)) & vbCrLf & " has resulted in no script code." & vbCrLf & vbCrLf &
                       "Please check CAREFULLY that the file exists." & vbCrLf & vbCrLf &
                       "The filepath has been copied to the clipboard." & vbCrLf &
                       "Review the end of the log file " & wrap("revit.log") & " to try and troubleshoot the problem."
                       )
                ArNotepad(arLogfolder & "revit.log")
                MsgBox("Now trying to explore to the missing file or closest matching folder.")
                ArExplorerSelFile(stringLines(ii))
            Else
                writelog("Script file contents for: " & stringLines(ii) & vbCrLf &
                    "#####" & vbCrLf & totalScript & vbCrLf &
                    "#####" & vbCrLf & vbCrLf &
                    "Entering ProcessScript routine")
                outofhours.processScript(totalScript)
            End If

        Next ii

        batchMode = False
        'removeHandler
        Dim uiappEnd = TryCast(sender, UIApplication)
        RemoveHandler uiappEnd.Idling, New EventHandler(Of IdlingEventArgs)(AddressOf idling)
        writelog("Removed Idling handler. Automation routine exitted.")

    End Sub

End Class


<Transaction(TransactionMode.Manual),Journaling(JournalingMode.NoCommandData)>
Public Class Application_DocumentSyncing
    Implements IExternalApplication

    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared uiapp As UIControlledApplication
    Public Shared commandData As Autodesk.Revit.UI.ExternalCommandData

    Public Function OnStartup(ByVal application As UIControlledApplication) As Result Implements IExternalApplication.OnStartup
        ' Subscribes to the pre-sync event of the controlled application, so AppDocSyncing runs
        ' before every sync with central for any open document.
        AddHandler application.ControlledApplication.DocumentSynchronizingWithCentral, AddressOf AppDocSyncing
        Return Result.Succeeded
    End Function

    Public Function OnShutdown(ByVal application As UIControlledApplication) As Result Implements IExternalApplication.OnShutdown
        RemoveHandler application.ControlledApplication.DocumentSynchronizingWithCentral, AddressOf AppDocSyncing
        Return Result.Succeeded
    End Function

    ''' <summary>
    ''' Runs before a sync with central: suppresses view renaming and the updater, and sets
    ''' batchMode so docshowing dismisses dialogs during the sync. In this file only AppDocSynced
    ''' restores these flags, so the two applications work as a pair.
    ''' </summary>
    Shared Sub AppDocSyncing(ByVal sender As Object, ByVal args As Autodesk.Revit.DB.Events.DocumentSynchronizingWithCentralEventArgs)
        skipViewRename = True
        batchMode = True
        suspendUpdater = True
    End Sub
End Class
<Transaction(TransactionMode.Manual), Journaling(JournalingMode.NoCommandData)>
Public Class Application_DocumentSynced
    Implements IExternalApplication

    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared uiapp As UIControlledApplication
    Public Shared commandData As Autodesk.Revit.UI.ExternalCommandData

    Public Function OnStartup(ByVal application As UIControlledApplication) As Result Implements IExternalApplication.OnStartup
        ' Subscribes to the post-sync event, which is where the flags set by AppDocSyncing are
        ' undone.
        AddHandler application.ControlledApplication.DocumentSynchronizedWithCentral, AddressOf AppDocSynced
        Return Result.Succeeded
    End Function

    Public Function OnShutdown(ByVal application As UIControlledApplication) As Result Implements IExternalApplication.OnShutdown
        RemoveHandler application.ControlledApplication.DocumentSynchronizedWithCentral, AddressOf AppDocSynced
        Return Result.Succeeded
    End Function

    Shared Sub AppDocSynced(ByVal sender As Object, ByVal args As Autodesk.Revit.DB.Events.DocumentSynchronizedWithCentralEventArgs)
        ' skipViewRename returns to the viewRenameEnabled setting rather than to False, while
        ' batchMode and suspendUpdater are cleared outright; a sync that finishes during an idling
        ' batch run therefore also leaves batchMode False.
        skipViewRename = viewRenameEnabled
        batchMode = False
        suspendUpdater = False
        ' The revision trigger starts after every sync; the protection trigger starts only when
        ' getProtectedIDs returns True for the synced document.
        revisionMonitor.StartRevisionAndFamilyTrigger(args.Document, sender, Nothing)
        If deleteProtect.getProtectedIDs(args.Document, sender) Then
            deleteProtect.StartProtectionTrigger(args.Document, sender, False)
        End If
    End Sub
End Class
