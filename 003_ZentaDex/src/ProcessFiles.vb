' Batch-processes Revit family files from a folder, or the current document, by running the shared
' processes routine inside transactions and then saving, discarding, sorting into category folders
' or renaming each file. procFiles collects .rfa files and lets the user prune them through
' selectFiles. For each file it opens the family, points the shared active-document holders at it,
' runs processes, and then saves or closes it and moves it. A currfile.txt marker in the temp
' folder holds the path of the file in progress, so an interrupted run can be resumed, skipped
' past or opened at the next start. Documents that fail to close are collected and closed again
' after the host document is reopened.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.IO

Partial Public Class ProcessFiles
    Implements IExternalCommand

    'Shared properties to hold the Revit document and app between calls
    Public Shared mdoc As UIDocument
    ''' <summary>
    ''' Revit application used to open families without activating them and to read and restore the
    ''' shared parameters file path.
    ''' </summary>
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    ''' <summary>
    ''' Log text built up during a run. It is reset at the start of procFiles and procCurrentFile
    ''' and shown through Utils.errorLog after failedlogString at the end or on abort.
    ''' </summary>
    Public Shared errlogString As String

    'family specific properties

    Public fdoc_shared As Document
    ''' <summary>
    ''' When set, each saved family is moved into a subfolder of tbSavefolder named after its family
    ''' category.
    ''' </summary>
    Private cbSaveSorted As Boolean
    Private tbSavefolder As String
    ''' <summary>
    ''' FamilyManager of the family being processed, reassigned for each opened file.
    ''' </summary>
    Private m_manager As FamilyManager
    ''' <summary>
    ''' Recreated empty at the start of each run, so parameters gathered in a previous run don't
    ''' carry over.
    ''' </summary>
    Private m_familyParams As Dictionary(Of String, FamilyParam) 'List containing the parameter that will be changed
    ''' <summary>
    ''' Opens documents in the UI: for the aborted-file Open response, when viewDoc is set, and to
    ''' reopen the host document during recovery.
    ''' </summary>
    Private Shared uiapp As UIApplication
    ''' <summary>
    ''' While this is non-Nothing, batch files are opened with uiapp.OpenAndActivateDocument instead
    ''' of app.OpenDocumentFile. After each recovery it is set to any open document whose path
    ''' contains viewseed.
    ''' </summary>
    Public Shared viewDoc As Document

    '''<summary>
    ''' Selects the files to process
    ''' </summary>
    ''' <param name="fil">: Fileinfo's of files to process</param>
    ''' <returns></returns>
    Public Shared Function selectFiles(fil As FileInfo(), Optional pickRVTfiles As Boolean = False) As FileInfo()
        Dim outstrng As String = ""

        ' Nothing or an empty array is returned unchanged, so callers must handle both cases.
        If fil Is Nothing OrElse fil.Count = 0 Then Return fil
        Dim selectstrng As String
        For Each fi As FileInfo In fil
            Dim fiEn As String = "rfa"
            If pickRVTfiles Then fiEn = "rvt"

            ' Names matching *.????.ext, meaning a dotted four-character segment before the
            ' extension (e.g. Door.0001.rfa), are left out. Every other file is appended as
            ' name{directory}, with } closing each row.
            If Not fi.Name Like "*.????." & fiEn Then outstrng += fi.Name & "{" & fi.DirectoryName & "}"
        Next
        Dim retstrng As String = "File Selector"
        Dim succstrng As String = "OK"
        Dim outlbcol As String = "{"
        Dim outlecol As String = "}"
        Dim colname As String = "Name{Directory"
        ' Shows the candidates in two columns, Name and Directory, using the same { and }
        ' separators. The result comes back in that format.
        selectstrng = Utils.advancedErrorlogbox(outstrng, retstrng, succstrng, outlbcol, outlecol, colname, True, Nothing, False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "ProcessFilesSelection", False, False, Nothing, False, Nothing, False)
        If selectstrng = "2" Then Return Nothing 'abort processing
        ' Splits the result on } into rows and on { into columns, so column 0 is the name and
        ' column 1 the directory. They are joined as directory\name to match FileInfo.FullName.
        Dim retfilearray As String(,) = Utils.stringToArray(selectstrng, False, "}", "{", -1, -1)
        Dim retfilelist As New List(Of String)
        For i As Integer = 0 To retfilearray.GetUpperBound(0)
            retfilelist.Add(retfilearray(i, 1) & "\" & retfilearray(i, 0))
        Next
        Dim selcetfillist As New List(Of FileInfo)
        ' Filtering the original array keeps the input order and FileInfo objects. A returned path
        ' that differs in any character, including case, is dropped.
        For Each info As FileInfo In fil
            If retfilelist.Contains(info.FullName) Then selcetfillist.Add(info)
        Next
        Return selcetfillist.ToArray
    End Function
    ''' <summary>
    ''' Main processing method that loops through specified directories and files
    ''' </summary>
    ''' <param name="families">specified directories to scan and Filelist to process</param>
    ''' <returns>True: success</returns>
    ''' <remarks></remarks>
    Private Function procFiles(ByVal families As String, Optional pickFiles As Boolean = True) As Boolean
        errlogString = ""
        ' When the active document is itself a family, the run continues only if the user answers
        ' Yes.
        If MYactiveDoc.doc.IsFamilyDocument Then
            If MsgBox("You currently have a family file open. Really process all files?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                Return False
            End If
        End If

        Dim myreps As New List(Of String)
        ' Saved so the shared parameters file path can be put back at the end or on abort when
        ' cbRenPar is set.
        Dim autoParam As String = app.SharedParametersFilename

        Dim oldTemp As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        Dim doc As Document = MYactiveDoc.doc
        Dim uidoc As UIDocument = MYactiveUIDoc.uidoc

        m_familyParams = New Dictionary(Of String, FamilyParam)

        If Not IO.Directory.Exists(families) Then
            MsgBox("The folder " & families & " doesn't exist." & vbLf)
            Return False
        End If
        Dim di As New DirectoryInfo(families)

        ' cbSubDir decides recursion: subfolders are searched when it is set, and only the top
        ' folder otherwise.
        Dim o As SearchOption = SearchOption.AllDirectories
        If cbSubDir Then
            o = SearchOption.AllDirectories
        Else
            o = SearchOption.TopDirectoryOnly
        End If
        Dim fil() As FileInfo = di.GetFiles("*.rfa", o)
        ' selectFiles returns Nothing on cancel, which ends the run quietly before the empty-list
        ' message below.
        If pickFiles Then
            fil = selectFiles(fil)
        End If
        If fil Is Nothing Then Return False
        If fil.Length = 0 Then
            MsgBox("No family file exists in " & families & " folder.")
            Return False
        End If
        If Not preProcess() Then Return False

        'deal with processing being aborted last time
        Dim contFilePath As String = Command.artemp & "currfile.txt"
        Dim contefile As Boolean = False
        Dim contname As String
        Dim countme As Boolean = False
        ' currfile.txt survives only if an earlier run stopped early. Each file's path is written
        ' to it before opening, and it is deleted only when the loop runs to its end.
        If File.Exists(contFilePath) Then
            contname = Utils.textFileRead(contFilePath, True).Trim
            Dim afrform As New abortedFamilyResponseForm(contname)
            afrform.ShowDialog()
            ' Abort ends the run. Open opens the recorded file in the UI and ends the run. Skip
            ' and Continue both fast-forward to the recorded file, and Skip also passes over it.
            Select Case abortedFamilyResponseForm.response
                Case afResponse.rAbort
                    Command.batchMode = False
                    Return False
                Case afResponse.rOpen
                    Command.batchMode = False
                    Try
                        uiapp.OpenAndActivateDocument(contname)
                    Catch ex As Exception
                        MsgBox("Failed to open: " & contname & vbCrLf & ex.Message)
                    End Try

                    Return False
                Case afResponse.rSkip
                    contefile = True
                    countme = True
                Case afResponse.rContinue
                    contefile = True
            End Select
        End If

        errlogString = errlogString & "Processing " & fil.Length & " files." & vbCrLf
        ZentaDex.Utils.writelog("", scanOutputFile, False, False, True, False, False, False)

        Dim recoverfiles As New List(Of Document)
        Using myform As New ProgressForm
            myform.HelpButton = True
            myform.Show()
            myform.pBar.Minimum = 0
            ' PerformStep runs before any skip test, so skipped files advance the bar too, and a
            ' full loop ends at fil.Length.
            myform.pBar.Maximum = fil.Length
            myform.pBar.Step = 1
            myform.myBringToFront()
            Dim fcount As Integer = 0
            Dim roWarn As Boolean = False

            ' batchMode stays True for the whole loop. Every return path after this point sets it
            ' back to False.
            Command.batchMode = True
            For Each fi As FileInfo In fil
                ' authCounter is given the number of families opened so far. The loop stops as
                ' soon as it returns False.
                If Not Utils.authCounter(4, 10, fcount) Then Exit For
                myform.pBar.PerformStep()
                Application.DoEvents()
                ' With files A, B and C and C recorded, A and B are skipped. At C the flag clears,
                ' and C is then processed on Continue or skipped on Skip. If the recorded path
                ' isn't in the list, every file is skipped.
                If contefile Then
                    If contname.Equals(fi.FullName) Then
                        contefile = False
                        If countme Then
                            Continue For
                        End If
                    Else
                        Continue For
                    End If
                End If

                ' Upper-casing makes the match case-insensitive. A name such as DOOR.0003.RFA
                ' (four digits between dots, then an extension starting with R) is skipped with no
                ' log entry but still reaches the recovery and abort checks.
                If Not UCase(fi.Name) Like "*.####.R??" Then
                    errlogString = errlogString & vbCrLf & "Processing " & fi.FullName & vbCrLf
                    ' Only the first read-only file prompts. Abort jumps straight to the recovery
                    ' and abort checks, while Continue sets roWarn so later read-only files are
                    ' just logged and skipped.
                    If fi.IsReadOnly Then
                        If Not roWarn Then
                            If Utils.errorLog("Family file: """ & fi.FullName & """ is read only. Abort?" & vbLf, "ZentaDex Information", True, False, 20000, "Abort", "Continue") Then
                                Utils.Abort = True
                                GoTo checkRecovery
                            Else
                                roWarn = True
                            End If
                        End If
                        errlogString = errlogString & errFiller & "ERROR: " & fi.FullName & " is READ ONLY" & vbCrLf
                        Continue For
                    End If
                    ' Written before opening, so a crash while this family is being processed
                    ' leaves its path for the resume prompt next run.
                    Utils.textFileWrite(Command.artemp & "currfile.txt", fi.FullName, False, False, False, False, False)

                    Dim fPath As String
                    fPath = fi.FullName
                    ' & is doubled because a single & in a WinForms label marks a mnemonic and
                    ' would not be displayed.
                    myform.label.Text = fi.FullName.Replace("&", "&&")

                    fdoc_shared = Nothing
                    Try
                        ' The active document is reused rather than reopened when it is the same
                        ' file, compared case-insensitively. Every close below compares PathName
                        ' with doc, so that document is never closed.
                        If fPath.ToLower = doc.PathName.ToLower Then
                            fdoc_shared = doc
                        Else
                            If viewDoc Is Nothing Then
                                fdoc_shared = app.OpenDocumentFile(fPath)
                            Else
                                fdoc_shared = uiapp.OpenAndActivateDocument(fPath).Document
                            End If
                        End If

                        ' A non-family is closed unsaved and logged. No transaction has started
                        ' yet, so there is nothing to stop.
                        If Not fdoc_shared.IsFamilyDocument Then
                            errlogString = errlogString & errFiller & fi.FullName & " is not a family file" & vbCrLf
                            fdoc_shared.Close(False)
                            Continue For
                        End If
                        ' From here the shared holders point at this family, so processes and the
                        ' Utils transaction helpers act on it. Both holders are restored to the
                        ' original document at the end and on abort.
                        MYactiveDoc.doc = fdoc_shared
                        MYactiveFam.famDoc = fdoc_shared
                        Utils.initTrans(True)
                        m_manager = fdoc_shared.FamilyManager

                        ' Both transactions are ended through transStop on each path below,
                        ' whether processes succeeds, fails or throws, before the family is saved
                        ' or closed.
                        Utils.transStart("FamProc", False)
                        MYactiveDoc.doc = fdoc_shared
                        ' Counts only families actually opened, so skipped, read-only and
                        ' non-family files don't count toward authCounter.
                        fcount += 1
                        Utils.transStart("ZentaDex", False)
                        ' A 614,400-byte file gives 600 KB. The loop below adds one * for i = 0,
                        ' 250 and 500, giving ***, and because 600 exceeds 500 a purge warning is
                        ' also logged. A zero-byte file still gets one *.
                        Dim fileSizeKB As Int64 = fi.Length / 1024.0
                        Dim fileSizeString As String = ""
                        Dim newname As String

                        ' newname is computed only when renaming or sorting without cbDis, the
                        ' same condition that guards the rename step below.
                        If (cbRename Or cbSaveSorted) And Not cbDis Then
                            Dim nwPath As String = fi.DirectoryName
                            If cbSaveSorted Then
                                nwPath = tbSavefolder & "\" & fdoc_shared.OwnerFamily.FamilyCategory.Name.ToString
                                If Not Directory.Exists(nwPath) Then
                                    Directory.CreateDirectory(nwPath)
                                End If
                            End If
                            If cbRename Then
                                newname = nwPath & "\" & simpleFunctionalTypeFileName(fdoc_shared.OwnerFamily.FamilyCategory.Name.ToString, fi.Name)
                            Else
                                newname = nwPath & "\" & fi.Name
                            End If
                        End If
                        For i As Integer = 0 To fileSizeKB Step 250
                            fileSizeString = fileSizeString & "*"
                        Next
                        ZentaDex.Utils.writelog(fPath & "," & fileSizeKB & "KB," & fileSizeString, scanOutputFile, False, False, True, False, False, False)
                        If fileSizeKB > 500 Then
                            ZentaDex.Utils.writelog(fPath & ",WARNING: family file size is greater then 500KBytes. Check and purge file.", scanOutputFile, False, False, True, False, False, False)
                        End If
                        ' When processes reports failure, the family is closed unsaved and the
                        ' file is neither saved nor moved.
                        If Not processes(Nothing, False, False) Then
                            Utils.transStop(True, False, False)
                            If fdoc_shared.PathName <> doc.PathName Then
                                fdoc_shared.Close(False)
                            End If
                            Continue For
                        End If
                        Utils.transStop(True, False, False)
                        ' With cbDis all changes are discarded: the family is closed without
                        ' saving, and the rename step is skipped.
                        If cbDis Then
                            If fdoc_shared.PathName <> doc.PathName Then
                                fdoc_shared.Close(False)
                            End If
                        Else
                            ' When file properties are kept, the ACL is captured before saving so
                            ' copyFileInfo can reapply it to the saved file.
                            Dim facPre As System.Security.AccessControl.FileSecurity = If(cbRetainfileinfo, fi.GetAccessControl(), Nothing)
                            Dim sfa As New SaveAsOptions()
                            sfa.OverwriteExistingFile = True
                            ' Saves over the file's own path. OverwriteExistingFile is required
                            ' because the target already exists.
                            fdoc_shared.SaveAs(fdoc_shared.PathName, sfa)
                            If fdoc_shared.PathName <> doc.PathName Then
                                Try
                                    fdoc_shared.Close(False)
                                Catch ex As Exception
                                    ' A family that can't be closed after saving is held for
                                    ' recovery instead of stopping the run.
                                    recoverfiles.Add(fdoc_shared)
                                    Debug.Print("hi")
                                End Try
                            End If
                            If cbRetainfileinfo Then
                                Utils.copyFileInfo(fi.FullName, fi, False, False, facPre)
                            End If
                        End If
                        ' Runs of slashes are collapsed before comparing, so C:\Fam\\Door.rfa and
                        ' C:\Fam\Door.rfa count as the same path and no rename is attempted. The
                        ' comparison is case-sensitive.
                        If Not (System.Text.RegularExpressions.Regex.Replace(fi.FullName, "[\\/]+", "\") = System.Text.RegularExpressions.Regex.Replace(newname, "[\\/]+", "\")) And (cbRename Or cbSaveSorted) And Not cbDis Then
                            Try
                                errlogString = errlogString & errFiller & "Renaming " & Utils.wrap(fi.FullName, False, False, ",") & " to " & Utils.wrap(newname, False, False, ",") & vbCrLf
                                Dim facPre As System.Security.AccessControl.FileSecurity = If(cbRetainfileinfo, fi.GetAccessControl(), Nothing)
                                ' An existing target is deleted first because FileSystem.Rename
                                ' throws when the destination exists.
                                If File.Exists(newname) Then
                                    File.Delete(newname)
                                End If
                                FileSystem.Rename(fi.FullName, newname)
                                If cbRetainfileinfo Then
                                    Utils.copyFileInfo(newname, fi, False, True, facPre)
                                End If
                                ' The marker is pointed at the new path, so a later resume prompt
                                ' refers to where the file now lives.
                                Utils.textFileWrite(Command.artemp & "currfile.txt", newname, False, False, False, False, False)
                            Catch ex As Exception
                                errlogString = errlogString & errFiller & "FAILED: Renaming " & Utils.wrap(fi.FullName, False, False, ",") & " to " & Utils.wrap(newname, False, False, ",") & vbCrLf
                            End Try
                            Try
                                ' A sibling file whose name swaps .rfa for .txt is moved along
                                ' with the family, replacing any such file at the target.
                                Dim afname As String = fi.FullName.Replace(".rfa", ".txt")
                                If File.Exists(afname) Then
                                    Dim nafname As String = newname.Replace(".rfa", ".txt")
                                    errlogString = errlogString & errFiller & "Renaming " & Utils.wrap(afname, False, False, ",") & " to " & Utils.wrap(nafname, False, False, ",") & vbCrLf
                                    If File.Exists(nafname) Then
                                        File.Delete(nafname)
                                    End If
                                    FileSystem.Rename(afname, nafname)
                                End If
                            Catch ex As Exception
                                errlogString = errlogString & errFiller & "FAILED: Renaming " & Utils.wrap(fi.FullName, False, False, ",") & " to " & Utils.wrap(newname, False, False, ",") & vbCrLf
                            End Try

                        End If
                        Application.DoEvents()
                    Catch ex As Exception
                        ' Only these two exact Revit exception types, not subclasses, prompt the
                        ' user. Any other exception is written to the log, and the run goes on
                        ' with the next file.
                        If ex.GetType.Equals(GetType(Autodesk.Revit.Exceptions.ApplicationException)) Or ex.GetType.Equals(GetType(Autodesk.Revit.Exceptions.CorruptModelException)) Then
                            If MsgBox("An error has occured with " & fi.FullName & vbCrLf & ex.Message & vbCrLf &
                                      "Do you wish to stop processing", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                Utils.ArExplorerSelFile(fi.FullName, 0)
                                Utils.Abort = True
                                ' Exit Try leaves the Catch at once and skips the cleanup below.
                                ' Control falls through to checkRecovery, where the Abort flag
                                ' ends the run.
                                Exit Try
                            Else
                                Utils.ArExplorerSelFile(fi.FullName, 0)
                            End If
                        Else
                            Utils.writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, False, False)
                        End If
                        Utils.transStop(True, False, False)
                        ' Failure cleanup. With cbDis the family is closed unsaved. Otherwise any
                        ' transaction still open is stopped, and the family is closed with saving.
                        If cbDis Then
                            If Not fdoc_shared Is Nothing Then
                                If fdoc_shared.PathName <> doc.PathName Then
                                    fdoc_shared.Close(False)
                                End If
                            End If
                        ElseIf Not fdoc_shared Is Nothing Then
                            If fdoc_shared.PathName <> doc.PathName Then
                                If fdoc_shared.IsModifiable Then
                                    MsgBox("Unexpected close of file with open transaction")
                                    Command.batchMode = False
                                    Utils.transStop(True, False, False)
                                End If
                                Try
                                    fdoc_shared.Close(True)
                                Catch ex2 As Exception
                                    ' A family that can't be closed here is also held for
                                    ' recovery, and the failure is logged.
                                    recoverfiles.Add(fdoc_shared)
                                    errlogString = errlogString & errFiller & "ERROR: " & fi.FullName & " could not be closed: " & ex2.Message & vbCrLf

                                End Try


                            End If
                            If cbRetainfileinfo Then
                                Utils.copyFileInfo(fi.FullName, fi, False, False, Nothing)
                            End If
                        End If
                        Continue For
                    End Try

                End If
' Reached after every file, whether processed or skipped, and by the read-only Abort jump.
checkRecovery:
                ' Recovery runs once more than five documents are held. The host document is
                ' closed and reopened from its path, then each held document is closed again, and
                ' those that still fail stay held.
                If recoverfiles.Count > 5 Then
                    Dim mpName As String = doc.PathName
                    Try
                        doc.Close(False)
                    Catch ex As Exception
                        Debug.Print(ex.Message)
                    End Try

                    ' doc and the shared holders are repointed to the reopened host, since the
                    ' earlier Document object was closed.
                    MYactiveUIDoc.uidoc = uiapp.OpenAndActivateDocument(mpName)
                    MYactiveDoc.doc = MYactiveUIDoc.uidoc.Document
                    doc = MYactiveDoc.doc
                    Dim newRecoverFiles As New List(Of Document)
                    For Each rdoc As Document In recoverfiles
                        Try
                            rdoc.Close(False)
                        Catch ex As Exception
                            newRecoverFiles.Add(rdoc)
                        End Try
                    Next
                    recoverfiles = newRecoverFiles

                    ' After reopening, viewDoc is set to any open document whose path contains
                    ' viewseed. If several match, the last one wins.
                    Dim Dcum As DocumentSet = MYactiveApp.app.Documents
                    For Each Dcu As Document In Dcum
                        If Dcu.PathName.ToLower.Contains("viewseed") Then
                            viewDoc = Dcu
                        End If
                    Next
                End If
                ' Abort restores the shared parameters path, the active document holders and
                ' transaction state, shows the log and returns. The marker file is kept, so the
                ' next run asks about it.
                If Utils.Abort Then
                    myform.Hide()
                    errlogString = errlogString & errFiller & "Aborted" & vbCrLf
                    If cbRenPar Then app.SharedParametersFilename = autoParam
                    MYactiveDoc.doc = doc
                    MYactiveUIDoc.uidoc = uidoc
                    Utils.initTrans(True)
                    Utils.errorLog(failedlogString & vbCrLf & errlogString, "Processing Log", True, False, 0, Nothing, Nothing)
                    Command.batchMode = False
                    Return False
                End If
            Next
            ' Reached when the loop ends without the abort return, including an authCounter stop.
            ' The marker is removed so the next run starts without a resume prompt.
            File.Delete(contFilePath)
            If cbRenPar Then app.SharedParametersFilename = autoParam
        End Using
        ' Any documents still held get the same reopen-and-close treatment once, whatever their
        ' number.
        If recoverfiles.Count > 0 Then 'problem after saveas in Revit 2012
            Dim mpName As String = doc.PathName
            Try
                doc.Close(False)
            Catch ex As Exception
                Debug.Print(ex.Message)
            End Try

            MYactiveUIDoc.uidoc = uiapp.OpenAndActivateDocument(mpName)
            MYactiveDoc.doc = MYactiveUIDoc.uidoc.Document
            doc = MYactiveDoc.doc
            Dim newRecoverFiles As New List(Of Document)
            For Each rdoc As Document In recoverfiles
                Try
                    rdoc.Close(False)
                Catch ex As Exception
                    newRecoverFiles.Add(rdoc)
                End Try

            Next
            recoverfiles = newRecoverFiles
            Dim Dcum As DocumentSet = MYactiveApp.app.Documents
            For Each Dcu As Document In Dcum
                If Dcu.PathName.ToLower.Contains("viewseed") Then
                    viewDoc = Dcu
                End If
            Next
        End If

        Utils.errorLog(failedlogString & errlogString, "ZentaDex Information", True, False, 0, Nothing, Nothing)
        MYactiveDoc.doc = doc
        MYactiveUIDoc.uidoc = uidoc
        Command.batchMode = False
        ' Transaction state is reset only after the shared holders point back at the original
        ' document.
        Utils.initTrans(True)
        Return True

    End Function
    ''' <summary>
    ''' Runs processes once on mdoc's document inside a single transaction, without opening, saving
    ''' or renaming any file.
    ''' </summary>
    Private Function procCurrentFile() As Boolean
        m_familyParams = New Dictionary(Of String, FamilyParam)
        If Not preProcess() Then Return False
        ' The logs are cleared only after preProcess succeeds, so a failed preProcess leaves the
        ' earlier log text in place.
        errlogString = ""
        failedlogString = ""

        Try
            Utils.transStart("ZentaDex-HOTF", False)


            fdoc_shared = mdoc.Document
            MYactiveDoc.doc = fdoc_shared
            ' Unlike the batch loop, the result of processes is ignored here, and the transaction
            ' is stopped either way.
            processes(Nothing, False, True)
            Utils.transStop(True, False, False)
            MYactiveUIDoc.uidoc.RefreshActiveView()
            Application.DoEvents()
        Catch ex As Exception
            MsgBox(ex.Message & ex.StackTrace)
            Utils.transStop(True, False, False)
        End Try
        ' Returns True whenever preProcess succeeded, even if processing threw.
        Utils.errorLog(failedlogString & vbCrLf & errlogString, "Processing Log", True, False, 0, Nothing, Nothing)
        Return True
    End Function
End Class
