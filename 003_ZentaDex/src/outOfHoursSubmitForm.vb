''' <summary>
''' Builds a submission file for a script: header entries for owner, start time (ASAP or the picked
''' date), and priority, followed by the script file's own text. The file is written into the chosen
''' submission folder under the script's file name. A watcher executable is then launched on the
''' matching log file, whose folder comes from swapping "submitted" for "logs" in the submission
''' folder path. The folder, priority and ASAP settings are restored by setvars when the form is
''' shown and stored again when it closes.
''' </summary>
Public Class outOfHoursSubmitForm
    Dim fileName As String = ""
    Dim filePath As String = ""
    Dim fullFilePath As String = ""
    Dim logPath As String = ""
    Public Sub New(script As String)
        MyBase.New()
        InitializeComponent()
        HelpProvider1.HelpNamespace = arHelpFile
        tbScript.Text = script
        fileName = getFileNameOrPath(script, False, False)
        fullFilePath = script
        filePath = getFileNameOrPath(script, True, False)
    End Sub

    Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) Handles cmdBrowse.Click
        Dim browseFailed As Boolean = False
        Dim out As String = browseForFolder(tbSubFolder.Text, "Server Submitted Folder", browseFailed)
        If Not browseFailed Then
            tbSubFolder.Text = out
            logPath = tbSubFolder.Text.Replace("submitted", "logs")
        End If
    End Sub

    ''' <summary>
    ''' With ASAP checked, submit ignores the picker's value, so the picker is disabled.
    ''' </summary>
    Private Sub cbAsap_CheckedChanged(sender As Object, e As EventArgs) Handles cbAsap.CheckedChanged
        If cbAsap.Checked Then
            dtPicker.Enabled = False
        Else
            dtPicker.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' FormClosed passes True and Shown passes False.
    ''' </summary>
    Public Sub setvars(mode As Boolean)
        getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        getSetStrVar("outofhourssub", tbSubFolder.Text, "SubmissionFolder", mode, "", False, Nothing)
        getSetStrVar("outofhourssub", rbHigh.Checked, "High", mode, True, False, Nothing)
        getSetStrVar("outofhourssub", rbLow.Checked, "Low", mode, False, False, Nothing)
        getSetStrVar("outofhourssub", cbAsap.Checked, "ASAP", mode, True, False, Nothing)
    End Sub

    Private Sub outOfHoursForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub

    Private Sub outOfHoursForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        setvars(False)
    End Sub

    Private Sub cmdSubmit_Click(sender As Object, e As EventArgs) Handles cmdSubmit.Click
        ' Header entries take the form Key{value. The owner entry joins userName and revitUserName
        ' with a pipe.
        Dim subText As String = "Owner{" & userName & "|" & myAddRet(revitUserName, 1, False)
        If cbAsap.Checked Then
            subText &= myAddRet("Start{ASAP", 1, False)
        Else
            subText &= "Start{" & myAddRet(dateToString(dtPicker.Value), 1, False)
        End If
        If rbHigh.Checked Then
            subText &= myAddRet("Priority{High", 1, False)
        Else
            subText &= myAddRet("Priority{Low", 1, False)
        End If
        ' If the script file is missing, only the header is written.
        If IO.File.Exists(tbScript.Text) Then
            subText &= textFileRead(tbScript.Text, True)
        End If
        ' Replace is case-sensitive and changes every occurrence, so C:\q\submitted becomes
        ' C:\q\logs.
        Dim logPath As String = tbSubFolder.Text.Replace("submitted", "logs")
        Dim submitName As String = getFileNameOrPath(tbScript.Text, False, False)
        Dim out As String = tbSubFolder.Text & "\" & getFileNameOrPath(tbScript.Text, False, False)
        textFileWrite(out, subText, False, False, False, False, True)
        ' For example, job.dat becomes job.log.
        Dim outLog = getFileNameOrPath(out, False, False).Replace(".dat", ".log")
        ' Shell is told not to wait, so the form stays responsive while the watcher runs.
        Shell(arInstall & "ooWatcher.exe " & wrap(logPath & "\" & outLog, False, False, ","), AppWinStyle.NormalFocus, False, -1)
    End Sub

    ''' <summary>
    ''' Parts are not zero-padded, so a time of 9:05:03 ends in ":9:5:3".
    ''' </summary>
    Public Shared Function dateToString(d As Date) As String
        Return d.Year & ":" & d.Month & ":" & d.Day & ":" & d.Hour & ":" & d.Minute & ":" & d.Second
    End Function

    Private Sub tbSubFolder_doubleClick(sender As Object, e As EventArgs) Handles tbSubFolder.DoubleClick
        ArExplorer(tbSubFolder.Text)
    End Sub
End Class
