' Opens a Revit model with a chosen set of worksets listed in an Excel workset control file,
' optionally detaching it or first copying the central file to a local copy. Execute stores the
' command data, calls myDocInit, runs main and then transStop. main takes the path, control file,
' set name and options from sharedFileOpenForm and passes them to openDocWithWorksets.
' openDocWithWorksets reads the control sheet into the shared controlVals array, finds the column
' of the chosen set, and asks useWSP about each workset of the model. Option Compare Text makes
' plain = and <> string tests here ignore case, so "<LastViewed>" matches in any case.
Option Compare Text
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit


<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Public Class sharedFileOpen
    Implements Autodesk.Revit.UI.IExternalCommand
    ''' <summary>
    ''' Shared so other code can reach the active document, application and command data of the last
    ''' run. Execute sets mdoc and mcommandData on every call, but app is not assigned here.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared mcommandData As ExternalCommandData
    Private lastmem As Long = 0
    ''' <summary>
    ''' Shared grid read from the control sheet. Row 0 holds set names from column 1 on, column 0
    ''' holds workset names from row 1 on, and each other cell says whether that workset opens in
    ''' that set. It keeps its value between calls.
    ''' </summary>
    Public Shared controlVals(,) As String
    Public Shared abort As Boolean = False
    Public Shared proceed As Boolean = False


    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute

        mcommandData = commandData

        Dim docapp = commandData.Application.Application
        Dim doc1 = commandData.Application.ActiveUIDocument.Document

        mdoc = commandData.Application.ActiveUIDocument
        Dim Log As Boolean = True
        Dim transGroupStart As Boolean = False
        Dim res As Autodesk.Revit.UI.Result
        Dim errmsg As Boolean = False
        ' myDocInit runs before main, and transStop runs after main returns, whatever the dialog
        ' outcome.
        myDocInit(commandData)
        main()

        transStop(Log, transGroupStart, errmsg)
        Return res
    End Function

    Public Sub main()
        Dim myform As New sharedFileOpenForm

        Dim pathfile As String = ""
        ' Cancelling the dialog skips everything, and any other result goes on to open the file.
        If myform.ShowDialog() <> DialogResult.Cancel Then
            pathfile = myform.tbRvtPath.Text
            Dim wets As String = myform.comboWorksetSet.Text

            Dim lastviewed As Boolean = False
            ' lastviewed is passed in the ignoreErrors slot, so a missing control file or an
            ' undefined set does not stop the open, and then opens the last viewed worksets.
            If wets = "<LastViewed>" Then lastviewed = True
            Dim doc As UIDocument
            ' This call always activates and runs interactively. When the last viewed set is
            ' chosen, OpenLastViewed replaces OpenAllWorksets as the configuration used when no
            ' set column applies.
            doc = openDocWithWorksets(pathfile, myform.tbControlFile.Text, wets, True, myform.cbDetach.Checked, True, lastviewed, myform.cbLocal.Checked, myform.tbLocalFolder.Text, openWorksetsConfigOptions:=If(lastviewed, WorksetConfigurationOption.OpenLastViewed, WorksetConfigurationOption.OpenAllWorksets))
            ' Nothing with an existing file means openDocWithWorksets stopped on a check or caught
            ' an exception. The user may then open the path plainly, with default options and no
            ' workset control.
            If doc Is Nothing AndAlso System.IO.File.Exists(pathfile) Then
                If MsgBox("File is not workshared. Open anyway?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    Dim uiapp As New UIApplication(MYactiveApp.app)
                    uiapp.OpenAndActivateDocument(pathfile)
                End If
            End If


        End If
    End Sub

    ''' <summary>
    ''' Returns a UIDocument when activateDoc is set, a background Document otherwise, and Nothing
    ''' when the path is missing, a control check fails or an exception is caught. Control file and
    ''' set checks apply only to central or workshared files, and any other file goes straight to
    ''' opening with default options.
    ''' </summary>
    Public Shared Function openDocWithWorksets(path As String, cntrlFile As String, wsSet As String, Optional activateDoc As Boolean = False, Optional detachFromCentral As Boolean = False, Optional interactive As Boolean = True, Optional ignoreErrors As Boolean = False, Optional createLocal As Boolean = False, Optional localpath As String = "", Optional audit As Boolean = False, Optional reloadLatest As Boolean = True, Optional openWorksetsConfigOptions As WorksetConfigurationOption = WorksetConfigurationOption.OpenAllWorksets) As Object
        Try
            Dim vpath As String = path
            Dim doc As Document = Nothing
            If Not System.IO.File.Exists(vpath) Then
                writelog("Shared File Open: Failure: Document does not exist: " & vpath, "", False, False, False, False, False, False)
                If interactive Then MsgBox("Shared File Open: Failure: Document does not exist: " & vpath)
                Return Nothing
            End If

            Dim msgtext As String = ""
            Dim opts As OpenOptions = New OpenOptions
            Dim partPath As ModelPath
            partPath = ModelPathUtils.ConvertUserVisiblePathToModelPath(vpath)
            Dim lFile As String = Nothing
            Dim desiredLocalPath As String = Nothing
            Dim fileinfo As BasicFileInfo
            fileinfo = BasicFileInfo.Extract(vpath)
            If fileinfo.IsCentral Or fileinfo.IsWorkshared Then
                Dim controlfound As Boolean = False
                ' "default" in any case is replaced by a control file name that the form's helper
                ' derives from the model's file info.
                If cntrlFile.ToLower = "default" Then
                    cntrlFile = sharedFileOpenForm.controlFileName(fileinfo)
                End If
                ' With ignoreErrors a missing control file is tolerated and controlfound stays
                ' False, so the fallback configuration is used.
                If Not System.IO.File.Exists(cntrlFile) And Not ignoreErrors Then
                    writelog("Shared File Open: Failure: Workset Control File does not exist: " & cntrlFile, "", False, False, False, False, False, False)
                    If interactive Then MsgBox("Shared File Open: Failure: Workset Control File does not exist: " & cntrlFile)
                    Return Nothing
                End If

                If System.IO.File.Exists(cntrlFile) Then
                    Dim ctrlsheetName As String = cntrlFile
                    controlVals = ExcelRead(ctrlsheetName, 0, 0, False, -1, "", False, False, False, False, "Select Sheet")
                    controlfound = True
                End If
                ' Because controlVals is shared, when no file was read in this call, this test
                ' sees whatever an earlier call left in it.
                If controlVals Is Nothing And Not ignoreErrors Then
                    writelog("Shared File Open: Failure: Workset Control File does not contain any values: " & cntrlFile, "", False, False, False, False, False, False)
                    If interactive Then MsgBox("Shared File Open: Failure: Workset Control File does not contain any values: " & cntrlFile)
                    Return Nothing

                End If
                'Find the column for our selected SET of worksets
                Dim wscol As Integer = 0
                If controlfound Then
                    ' Scans header row 0 from column 1. Column 0 holds workset names, so wscol 0
                    ' means not found. For example, if controlVals(0,2) is "Arch" and wsSet is
                    ' "arch", wscol becomes 2.
                    For j = 1 To controlVals.GetUpperBound(1)
                        If controlVals(0, j).ToLower = wsSet.ToLower Then
                            wscol = j
                            Exit For
                        End If
                    Next
                    If wscol = 0 And Not ignoreErrors Then
                        writelog("Shared File Open: Failure: Non defined workset Set: " & wsSet, "", False, False, False, False, False, False)
                        If interactive Then MsgBox("Shared File Open: Failure: Non defined workset Set: " & wsSet)
                        Return Nothing
                    End If
                    ' With ignoreErrors an unknown set is treated like a missing control file, so
                    ' openWorksetsConfigOptions decides which worksets open.
                    If wscol = 0 Then controlfound = False
                End If
                ' DetachAndPreserveWorksets keeps the workset structure in the detached copy.
                If detachFromCentral Then opts.DetachFromCentralOption = DetachFromCentralOption.DetachAndPreserveWorksets

                If audit Then opts.Audit = True

                If controlfound Then
                    msgtext = msgtext & "Shared File open: Using workset SET: " & wsSet & vbCrLf
                    Dim userWorksets As IList(Of WorksetPreview)
                    userWorksets = WorksharingUtils.GetUserWorksetInfo(partPath)
                    Dim worksets As New List(Of WorksetId)
                    For Each ws As WorksetPreview In userWorksets
                        If useWSP(ws, controlVals, wscol) Then worksets.Add(ws.Id)
                    Next
                    ' Starting from CloseAllWorksets and opening only the collected ids leaves
                    ' closed every workset that is absent from the sheet or not marked true for
                    ' the set.
                    Dim configuration As New WorksetConfiguration(WorksetConfigurationOption.CloseAllWorksets)
                    configuration.Open(worksets)
                    opts.SetOpenWorksetsConfiguration(configuration)
                Else
                    Dim configuration As New WorksetConfiguration(openWorksetsConfigOptions)
                    opts.SetOpenWorksetsConfiguration(configuration)
                End If
                ' A local copy is planned only for files that are not already local. It gets a
                ' target path only when a folder was given; otherwise desiredLocalPath stays
                ' Nothing.
                If createLocal And fileinfo.IsLocal = False Then
                    lFile = sharedFileOpenForm.localFileName(fileinfo)
                    If Not String.IsNullOrWhiteSpace(localpath) Then
                        desiredLocalPath = addSlashtoFolder(localpath) & lFile
                    End If
                End If
            End If
            If activateDoc Then
                ' OrElse short-circuits, so the original path is opened and activated whenever no
                ' local target path exists.
                If Not createLocal OrElse desiredLocalPath Is Nothing Then
                    msgtext = msgtext & "Shared File open: " & vpath & vbCrLf
                    writelog(msgtext, "", False, False, False, False, False, False)
                    Dim uiapp As New UIApplication(MYactiveApp.app)
                    Return uiapp.OpenAndActivateDocument(partPath, opts, False)
                Else
                    ' Only an interactive caller is asked before overwriting an existing local
                    ' file. Answering No skips the copy, but the existing local file is still
                    ' opened below. A non-interactive caller always overwrites.
                    If System.IO.File.Exists(desiredLocalPath) And interactive = True Then
                        If MsgBox("File " & desiredLocalPath & " exists. Overwrite?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            System.IO.File.Copy(vpath, desiredLocalPath, True)
                            msgtext = msgtext & "Shared File open: Copying central to local: " & vpath & " : " & desiredLocalPath & vbCrLf
                        End If
                    Else
                        System.IO.File.Copy(vpath, desiredLocalPath, True)
                        msgtext = msgtext & "Shared File open: Copying central to local: " & vpath & " : " & desiredLocalPath & vbCrLf
                    End If
                    partPath = ModelPathUtils.ConvertUserVisiblePathToModelPath(desiredLocalPath)
                    ' batchMode is raised for the open and cleared in Finally, so it does not stay
                    ' set if OpenAndActivateDocument throws.
                    Command.batchMode = True
                    Dim uiapp As New UIApplication(MYactiveApp.app)
                    Dim uidoc As UIDocument
                    Try
                        uidoc = uiapp.OpenAndActivateDocument(partPath, opts, False)
                    Finally
                        Command.batchMode = False
                    End Try
                    msgtext = msgtext & "Shared File open: " & desiredLocalPath & vbCrLf
                    writelog(msgtext, "", False, False, False, False, False, False)
                    Return uidoc
                End If
            Else

                ' The background open uses the original path when no local copy is wanted or the
                ' file is not workshared. Otherwise the central file is first copied to
                ' desiredLocalPath.
                If (Not createLocal) Or (Not fileinfo.IsWorkshared) Then
                    msgtext = msgtext & "Shared File open: " & vpath & vbCrLf
                    writelog(msgtext, "", False, False, False, False, False, False)
                    doc = myActiveApp.app.OpenDocumentFile(partPath, opts)
                    ' A local file is synchronized only when it lacks changes from central,
                    ' reloadLatest is on and it was not detached. The sync compacts when audit is
                    ' set and saves the local file neither before nor after.
                    If fileinfo.IsLocal And reloadLatest And Not detachFromCentral Then
                        If Not doc.HasAllChangesFromCentral() Then
                            doc.SynchronizeWithCentral(New TransactWithCentralOptions(), New SynchronizeWithCentralOptions With {.Comment = "ZentaDex - Sync", .Compact = audit, .SaveLocalAfter = False, .SaveLocalBefore = False})
                        End If
                    End If
                    Return doc
                Else
                    System.IO.File.Copy(vpath, desiredLocalPath, True)
                    msgtext = msgtext & "Shared File open: Copying central to local: " & vpath & " : " & desiredLocalPath & vbCrLf
                    partPath = ModelPathUtils.ConvertUserVisiblePathToModelPath(desiredLocalPath)
                    Command.batchMode = True
                    doc = myActiveApp.app.OpenDocumentFile(partPath, opts)
                    If fileinfo.IsLocal And reloadLatest Then
                        If Not doc.HasAllChangesFromCentral() Then
                            doc.SynchronizeWithCentral(New TransactWithCentralOptions(), New SynchronizeWithCentralOptions With {.Comment = "ZentaDex - Sync", .Compact = audit, .SaveLocalAfter = False, .SaveLocalBefore = False})
                        End If
                    End If
                    msgtext = msgtext & "Shared File open: " & desiredLocalPath & vbCrLf
                    Command.batchMode = False
                    writelog(msgtext, "", False, False, False, False, False, False)

                    Return doc
                End If
            End If
        Catch ex As Exception
            ' The exception is shown with its stack trace, and the function then ends without a
            ' Return, so it yields Nothing.
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' Looks up the workset by name, ignoring case, in column 0 from row 1 down, and the first
    ''' matching row decides through isTrue on its cell in column col. For example, a workset "Site"
    ''' matching "SITE" in row 3 returns isTrue(vals(3, col)). A workset with no row ends the loop
    ''' and returns False, the Boolean default.
    ''' </summary>
    Shared Function useWSP(wsp As WorksetPreview, vals As String(,), col As Integer) As Boolean
        Dim wsname As String = wsp.Name.ToLower
        For i = 1 To vals.GetUpperBound(0)
            If vals(i, 0).ToLower = wsname Then
                If isTrue(vals(i, col)) Then
                    Return True
                Else
                    Return False
                End If
            End If
        Next


    End Function

End Class
