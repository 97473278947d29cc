' Moves the program's registry settings and data files between a user's machine and control
' folders under Command.netLicenseFolder. Export runs regedit into a fixed temp .reg file and
' copies it into whichever of the RunOnce, Update and Force folders are checked. Each folder name
' has Command.RevitVersion appended when Global is unchecked. The shared applyZentaDexSettings is
' the receiving side: it copies each folder's files into Command.arData with xcopy and imports any
' ZentaDex.reg found there, with RunOnce guarded by stored markers. The form's own settings are
' loaded in the constructor and saved on closing through setvars.
Imports System.IO

Public Class registryExpImpForm
    Public Const ZentaDexRegKey As String = "HKEY_CURRENT_User\software\VB and VBA Program Settings\ZentaDex"
    Public Const defaultZentaDexRegFile As String = "ZentaDex.reg"
    ''' <summary>
    ''' Shared fields are built once, when the type initializes, by plain concatenation, so they
    ''' name subfolders only if netLicenseFolder ends with a separator, and later changes to
    ''' netLicenseFolder do not reach them.
    ''' </summary>
    Public Shared runOnceFolder As String = Command.netLicenseFolder & "RunOnce"
    Public Shared updateFolder As String = Command.netLicenseFolder & "Update"
    Public Shared forceFolder As String = Command.netLicenseFolder & "Force"
    ''' <summary>
    ''' Called with False from the constructor and True from FormClosing, so the same calls both
    ''' restore and persist the form's state.
    ''' </summary>
    Public Sub setvars(mode As Boolean)
        getsetForm(Me, mode, setFormLocationType.resizeAndLoadData, True, False, False, "", False, Nothing)
        ' Only on load and only when no network license folder is set, every network-related
        ' control is unchecked and disabled; nothing re-enables them while the form is open.
        If Not mode And String.IsNullOrWhiteSpace(Command.netLicenseFolder) Then
            cbForce.Checked = False
            cbForce.Enabled = False
            cbUpdate.Checked = False
            cbUpdate.Enabled = False
            cbRunOnce.Checked = False
            cbRunOnce.Enabled = False
            cmdCopyDataFiles.Enabled = False
            cmdBrowseLic.Enabled = False
            cmdSimulate.Enabled = False
        End If
        ' Persists cbGlobal under section "RegImpExp", key "Global", which decides whether folder
        ' names get the version suffix.
        getSetStrVar("RegImpExp", cbGlobal.Checked, "Global", mode, False, False, Nothing)
    End Sub
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile
        setvars(False)
    End Sub

    Private Sub registryExpImpForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub
    Private Sub cmdExport_Click(sender As Object, e As EventArgs) Handles cmdExport.Click
        Dim expfile = Command.artemp & defaultZentaDexRegFile
        ' The old export is removed first, so the existence test after regedit proves this run
        ' produced the file rather than a stale one passing.
        If File.Exists(expfile) Then
            Try
                File.Delete(expfile)
            Catch ex As Exception
                MsgBox("File deletion of " & myWrap(expfile, Chr(34), False, False) & " FAILED. Check permissions.")
                Exit Sub
            End Try
        End If
        ' regedit /E writes the whole ZentaDex key and its subkeys to the temp file.
        Shell("regedit /E " & myWrap(expfile, Chr(34), False, False) & " " & myWrap(ZentaDexRegKey, Chr(34), False, False), AppWinStyle.Hide, True, -1)
        ' regedit is waited on with no timeout (-1), so a missing file here means the export
        ' itself did not happen.
        If Not File.Exists(expfile) Then
            MsgBox("Registry Export FAILED")
            Exit Sub
        End If
        ' Network ---------------
        If Not String.IsNullOrWhiteSpace(Command.netLicenseFolder) Then
            Dim RevitVersionApp = ""
            ' With Global unchecked the suffix is Command.RevitVersion, so the Force target
            ' becomes netLicenseFolder & "Force" & that version string; with Global checked the
            ' suffix is empty and the plain folder is used.
            If Not cbGlobal.Checked Then
                RevitVersionApp = Command.RevitVersion
            End If
            ' These names match the shared fields plus RevitVersion, which is where
            ' applyZentaDexSettings reads from at startup.
            Dim runOnceFolderNetwork = Command.netLicenseFolder & "RunOnce" & RevitVersionApp
            Dim updateFolderNetwork = Command.netLicenseFolder & "Update" & RevitVersionApp
            Dim forceFolderNetwork = Command.netLicenseFolder & "Force" & RevitVersionApp
            ' Each checked box gets its own copy, in the order Force, RunOnce, Update; each copy
            ' may prompt before overwriting and opens Explorer on the result.
            If cbForce.Checked Then
                copyFileToFolder(expfile, forceFolderNetwork, True)
            End If
            If cbRunOnce.Checked Then
                copyFileToFolder(expfile, runOnceFolderNetwork, True)
            End If
            If cbUpdate.Checked Then
                copyFileToFolder(expfile, updateFolderNetwork, True)
            End If
        End If
    End Sub
    Private Sub cmdCopyDataFiles_Click(sender As Object, e As EventArgs) Handles cmdCopyDataFiles.Click
        Dim revAppD = Command.RevitVersion
        ' The message always names the version-suffixed folders, while createFolders creates plain
        ' or suffixed ones depending on cbGlobal.
        MsgBox("To copy ZentaDex data files when a user logs on use Explorer to copy the files from your DATA folder to the control folder under the network license folder." _
               & myRepeat(vbCrLf, 2) _
               & "Use the RunOnce, Update, or Force folders for global data files," _
               & " or use the Runonce" & revAppD & ", Update" & revAppD & ", Force" & revAppD & " folders for version specific control." _
               & myRepeat(vbCrLf, 2) _
               & "Appropriate folders will be created and Explorer opened to the network license and data folders.")
        createFolders()
        ArExplorer(Command.netLicenseFolder)
        ArExplorer(Command.arData)
    End Sub

    ''' <summary>
    ''' Creates only the checked control folders, collects one log across them through makeFolder's
    ''' ByRef argument, and shows it in a single message; it does nothing when no network folder is
    ''' set.
    ''' </summary>
    Private Sub createFolders()
        If String.IsNullOrWhiteSpace(Command.netLicenseFolder) Then Exit Sub
        Dim revAppD = ""
        If Not cbGlobal.Checked Then
            revAppD = Command.RevitVersion
        End If
        Dim netRunOnceF = Command.netLicenseFolder & "RunOnce" & revAppD
        Dim netUpdateF = Command.netLicenseFolder & "Update" & revAppD
        Dim netForceF = Command.netLicenseFolder & "Force" & revAppD
        Dim log = ""
        If cbForce.Checked Then
            makeFolder(netForceF, log)
        End If
        If cbRunOnce.Checked Then
            makeFolder(netRunOnceF, log)
        End If
        If cbUpdate.Checked Then
            makeFolder(netUpdateF, log)
        End If
        If Not String.IsNullOrWhiteSpace(log) Then MsgBox(log)
    End Sub
    ''' <summary>
    ''' Appends one line per folder to the caller's log: created, already existing, or failed with
    ''' the exception message.
    ''' </summary>
    Private Function makeFolder(toPath As String, ByRef log As String) As Boolean
        If Not Directory.Exists(toPath) Then
            Try
                Directory.CreateDirectory(toPath)
                log &= "Created folder: " & myWrap(toPath, Chr(34), False, False) & vbCrLf
            Catch ex As Exception
                log &= "Unable to create directory: " & myAddRet(myWrap(toPath, Chr(34), False, False), 2, False) & ex.Message & vbCrLf
                Return False
            End Try
        Else
            log &= "Folder exists: " & myWrap(toPath, Chr(34), False, False) & vbCrLf
        End If
    End Function
    ''' <summary>
    ''' Ensures the destination folder exists, then copies the file in under its own name. It
    ''' returns True on a completed copy, or when exiFile is blank after only the folder step;
    ''' declines and errors return False.
    ''' </summary>
    Private Function copyFileToFolder(exiFile As String, toPath As String, Optional openFolder As Boolean = False) As Boolean
        If Not Directory.Exists(toPath) Then
            Try
                Directory.CreateDirectory(toPath)
            Catch ex As Exception
                MsgBox("Unable to create directory: " & myAddRet(myWrap(toPath, Chr(34), False, False), 2, False) & ex.Message)
                Return False
            End Try
        End If
        ' A blank source makes this a folder-creation call only.
        If String.IsNullOrWhiteSpace(exiFile) Then
            Return True
        End If
        ' The copy keeps the source file name, so an export lands as ZentaDex.reg, the only name
        ' applyReg looks for.
        Dim copiedFileExis = getFileNameOrPath(exiFile, False, False)
        Dim entryInToPath = addSlashtoFolder(toPath) & copiedFileExis
        If File.Exists(entryInToPath) Then
            ' Overwrite happens only after the user confirms; declining copies nothing.
            If vbYes = MsgBox("File exists: " & myWrap(entryInToPath, Chr(34), False, False) & ". Overwrite?", vbYesNo) Then

                Try
                    File.Copy(exiFile, entryInToPath, True)
                    MsgBox("Copied file: " & myAddRet(myWrap(exiFile, Chr(34), False, False), 2, False) & myAddRet(" to ", 2, False) & myWrap(entryInToPath, Chr(34), False, False))
                    If openFolder Then ArExplorerSelFile(entryInToPath, 0)
                    Return True
                Catch ex As Exception
                    MsgBox("Unable to overwrite file: " & myAddRet(myWrap(entryInToPath, Chr(34), False, False), 2, False) & ex.Message)
                    Return False
                End Try
            Else
                MsgBox("Opening folder to Temporary registry export file")
                ' Shows the temp export so the user can place it by hand.
                ArExplorerSelFile(exiFile, 0)
                Return False
            End If
        Else
            Try
                File.Copy(exiFile, entryInToPath)
                MsgBox("Copied file: " & myAddRet(myWrap(exiFile, Chr(34), False, False), 2, False) & myAddRet(" to ", 2, False) & myWrap(entryInToPath, Chr(34), False, False))
                If openFolder Then ArExplorerSelFile(entryInToPath, 0)
                Return True
            Catch ex As Exception
                MsgBox("Unable to create file: " & myAddRet(myWrap(entryInToPath, Chr(34), False, False), 2, False) & ex.Message)
                ' On failure the source is revealed in Explorer so it can still be copied
                ' manually.
                ArExplorerSelFile(exiFile, 0)
                Return False
            End Try
        End If

    End Function


    Private Sub cmdBrowseLic_Click(sender As Object, e As EventArgs) Handles cmdBrowseLic.Click
        ArExplorer(Command.netLicenseFolder)
    End Sub
    Private Sub cmdOpenData_Click(sender As Object, e As EventArgs) Handles cmdOpenData.Click
        ArExplorer(Command.arData)
    End Sub
    Private Sub cmdImport_Click(sender As Object, e As EventArgs) Handles cmdImport.Click
        ' The file dialog starts in the network license folder with a .reg filter; a cancelled
        ' dialog yields a path that does not exist, which takes the "Import cancelled" branch.
        Dim inifullname = browseForFile(Nothing, Command.netLicenseFolder, "Select file", True, False, "Registry", "reg", False, Nothing)
        If File.Exists(inifullname) Then
            If vbYes = MsgBox("Import settings from: " & myWrap(inifullname, Chr(34), False, False), vbYesNo) Then
                ' regedit runs without /s, so regedit asks for its own confirmation; Shell waits
                ' up to 20000 ms before returning.
                Shell("cmd /c regedit " & myWrap(inifullname, Chr(34), False, False), vbNormalFocus, True, 20000)
            End If
        Else
            MsgBox("Import cancelled")
        End If
    End Sub
    ''' <summary>
    ''' Runs the logon-side sequence: global RunOnce, versioned RunOnce, global Update and Force,
    ''' then versioned Update and Force. Messages go into str (ByRef) and the result is True if any
    ''' step reported work. Nothing happens without a network license folder.
    ''' </summary>
    Public Shared Function applyZentaDexSettings(ByRef str As String) As Boolean
        If String.IsNullOrWhiteSpace(Command.netLicenseFolder) Then Return False
        Dim copied = False
        Dim ftr As String
        'RunOnce ------------------
        getSetStrVar("Init", ftr, "RunOnce", False, "NotRun", False, Nothing)
        If ftr = "NotRun" Then
            copyFilestoFolder(runOnceFolder, Command.arData, fileCopyOptions.Newer)
            applyReg(runOnceFolder)
            str &= myAddRet("Applied RunOnce settings", 1, False)
            ftr = "Applied"
            getSetStrVar("Init", ftr, "RunOnce", True, "NotRun", False, Nothing)
            copied = True
        End If
        'RunOnce Version ------------------
        getSetStrVar("Init", ftr, "RunOnce" & Command.RevitVersion, False, "NotRun", False, Nothing)
        If ftr = "NotRun" Then
            copyFilestoFolder(runOnceFolder & Command.RevitVersion, Command.arData, fileCopyOptions.Newer)
            applyReg(runOnceFolder & Command.RevitVersion)
            str &= "Applied RunOnce Version " & Command.RevitVersion & myAddRet(" settings", 1, False)
            ftr = "Applied"
            getSetStrVar("Init", ftr, "RunOnce" & Command.RevitVersion, True, "NotRun", False, Nothing)
            copied = True
        End If

        'UPDATE ------------------------------------
        If copyFilestoFolder(updateFolder, Command.arData, fileCopyOptions.Newer) Then
            str &= myAddRet("Copied Updated Files", 1, False)
            copied = True
        End If
        If applyReg(updateFolder) Then
            str &= myAddRet("Applied Updated Registry", 1, False)
            copied = True
        End If
        'FORCE folder
        If copyFilestoFolder(forceFolder, Command.arData, fileCopyOptions.All) Then
            str &= myAddRet("Copied Forced Files", 1, False)
            copied = True
        End If
        If applyReg(forceFolder) Then
            str &= myAddRet("Applied Forced Registry", 1, False)
            copied = True
        End If


        'UPDATE ------------------------------------
        If copyFilestoFolder(updateFolder & Command.RevitVersion, Command.arData, fileCopyOptions.Newer) Then
            str &= "Copied Updated Version " & Command.RevitVersion & myAddRet(" Files", 1, False)
            copied = True
        End If
        If applyReg(updateFolder & Command.RevitVersion) Then
            str &= "Applied Updated Version " & Command.RevitVersion & myAddRet(" Registry", 1, False)
            copied = True
        End If
        'FORCE folder
        If copyFilestoFolder(forceFolder & Command.RevitVersion, Command.arData, fileCopyOptions.All) Then
            str &= "Copied Forced Version " & Command.RevitVersion & myAddRet(" Files", 1, False)
            copied = True
        End If
        If applyReg(forceFolder & Command.RevitVersion) Then
            str &= "Applied Forced Version " & Command.RevitVersion & myAddRet(" Registry", 1, False)
            copied = True
        End If
        Return copied
    End Function
    Public Enum fileCopyOptions
        All = 1
        Newer = 2
        NonExisting = 3
    End Enum
    ''' <summary>
    ''' Copy files to folder using XCOPY
    ''' </summary>
    Public Shared Function copyFilestoFolder(frmPath As String, toPath As String, copyOption As fileCopyOptions) As Boolean
        ' A missing source folder is the only case that reports False.
        If Not Directory.Exists(frmPath) Then Return False
        ' /Y no prompts, /S /E subfolders including empty ones, /C continue past errors, /I treat
        ' target as a folder, /Q quiet, /H hidden and system files, /R overwrite read-only files.
        Dim parms = "/Y /S /E /C /I /Q /H /R"
        Select Case copyOption
            Case fileCopyOptions.Newer
                parms &= " /D"
            Case fileCopyOptions.NonExisting
                ' Lists every file name already in the destination into excludelis.txt; xcopy's
                ' /EXCLUDE skips any source path containing one of these strings, which keeps
                ' existing files untouched.
                Dim fil = findfiles(toPath, "", SearchOption.AllDirectories, True, False)
                Dim log = ""
                For Each f In fil
                    log &= f.Name & vbCrLf
                Next
                writelog(log, Command.artemp & "excludelis.txt", False, False, False, False, False, False)
                parms &= " /EXCLUDE:" & myWrap(Command.artemp & "excludelis.txt", Chr(34), False, False)
            Case fileCopyOptions.All
        End Select
        ' Wait is False, so xcopy runs in the background and True is returned before the copy
        ' finishes, with no check of its result.
        Shell("xcopy " & myWrap(frmPath, Chr(34), False, False) & " " & myWrap(toPath, Chr(34), False, False) & " " & parms, AppWinStyle.Hide, False, -1)
        Return True
    End Function
    ''' <summary>
    ''' Apply registry file. Tests for [path]\[zentadex.reg]
    ''' </summary>
    Public Shared Function applyReg(path As String) As Boolean
        ' Only ZentaDex.reg directly inside the folder is checked. /s imports it with no prompt.
        Dim regf As String = addSlashtoFolder(path) & defaultZentaDexRegFile
        ' Wait is False, so True means the file was found and regedit started, not that the import
        ' finished.
        If File.Exists(regf) Then
            Shell("regedit /s " & myWrap(regf, Chr(34), False, False), AppWinStyle.Hide, False, -1)
            Return True
        End If
        Return False
    End Function
    Private Sub cmdSimulate_Click(sender As Object, e As EventArgs) Handles cmdSimulate.Click
        ' Runs the real logon routine, so files are copied, registry imported and RunOnce markers
        ' set, exactly as at startup; the collected log is then shown.
        Dim log = ""
        applyZentaDexSettings(log)
        MsgBox(log)
    End Sub
End Class
