' Links each loadable family type in a Revit project to an .rfa file on disk through shared type
' parameters: the file path, a minute-precision last-write stamp and the name of the user who set
' them. The user can turn this monitoring on or off, scan a library folder to fill in those
' parameters, reload families whose files changed, or save project families out to a folder.
' Execute stores the UI document, document and application in shared fields, then main shows a
' dialog in a loop and routes each close to one of these actions. For a reload, reloadFamilies
' compares each file's time with the stored stamp and builds a "}"-separated list of "path{name"
' rows. loadFams loads those rows, and a log dialog then decides whether the single enclosing
' transaction is committed or rolled back. The shared fields mdoc and cbTypes must be set before
' the compare and load helpers run, because those helpers read the document and the per-type or
' per-family mode from them.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.DB.Lighting
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB.Events
Imports proj = ZentaDex.Utils


''' <summary>
''' Manual transaction mode means Revit opens no transaction for the command; every model change
''' here goes through an explicit Transaction object or through transStart and transStop.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.UsingCommandData)>
Public Class FamilyReloader
    Implements IExternalCommand

    ''' <summary>
    ''' Assigned in Execute and read through mdoc.Document by compareFamilytoFile, reloadFamilies,
    ''' loadFams, FindFamilies and setupLoadFamilyParams, so those methods depend on Execute having
    ''' run first.
    ''' </summary>
    Public Shared mdoc As UIDocument
    ''' <summary>
    ''' Set from mdoc in Execute and reassigned from MYactiveDoc.doc when the enable/disable button
    ''' is handled; the transactions in main and setupLoadFamilyParams are created on it.
    ''' </summary>
    Public Shared doc As Document
    Public Shared commandData As ExternalCommandData
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    ''' <summary>
    ''' Copied from the form's checkbox at the start of every dialog pass. When True, reload works
    ''' per type, using "path{type name" rows and LoadFamilySymbol. When False, it works per family,
    ''' using "path{family name" rows and LoadFamily, and each path is listed once.
    ''' </summary>
    Public Shared cbTypes As Boolean

    ''' <summary>
    ''' Row separator for every log and reload string built in this class; fieldSplitChar separates
    ''' the columns inside a row. Values joined into these strings must not contain either
    ''' character, or splitting them yields extra rows or fields.
    ''' </summary>
    Public Shared rowSplitChar As String = "}"
    Public Shared fieldSplitChar As String = "{"
    ''' <summary>
    ''' Instance parameter on Project Information; main treats monitoring as on only when its value
    ''' reads "1".
    ''' </summary>
    Public Shared parFamilyMonitor As String = "FamilyMonitor_ZentaDex"
    ''' <summary>
    ''' Type parameter holding the full path of the .rfa file that the type was matched to by
    ''' FindFamilies.
    ''' </summary>
    Public Shared parOnDisk As String = "OnDisk_ZentaDex"
    ''' <summary>
    ''' Type parameter holding the file's last-write time as "yyyy/MM/dd HH:mm". stringToDate parses
    ''' it back by fixed character positions, so the format must not change.
    ''' </summary>
    Public Shared parRevisedType As String = "RevisedType_ZentaDex"
    ''' <summary>
    ''' Type parameter holding the Revit user name of whoever last resolved the type's file location
    ''' in FindFamilies.
    ''' </summary>
    Public Shared parRevisedByType As String = "RevisedByType_ZentaDex"

    ''' <summary>
    ''' Outcome of comparing a project family with its file, returned by compareFamilytoFile.
    ''' saveFamilies also writes the outcome as text into its results log, and sets
    ''' UnconditionalFileOverwrite itself when it overwrites without a date check.
    ''' </summary>
    Public Enum familyFileComparison
        Identical
        FamilyIsNewer
        FamilyFilePathNotDefined
        FamilyIsNotLoadable
        FamilyIsNoteditable
        FileIsNewer
        FileUnknownIssue
        FileDoesNotExist
        UnconditionalFileOverwrite
    End Enum

    ''' <summary>
    ''' The order matters: app and mdoc must be assigned before myDocInit and before doc is read
    ''' from mdoc, and main relies on all of them. transStop runs after main returns, whichever
    ''' branch main left through.
    ''' </summary>
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute

        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        doc = mdoc.Document
        main()
        transStop(True, False, False)

    End Function

    ''' <summary>
    ''' A shared parameter file must be available; otherwise the command stops after a message. The
    ''' dialog's controls are then enabled or disabled to match the stored monitor flag, and the
    ''' dialog is shown repeatedly until one action ends the command or the dialog is closed.
    ''' </summary>
    Private Sub main()

        Dim sharedParamsFile As DefinitionFile

        '===========
        'Test for SharedParameter file presence.
        '===========
        setSharedParameterFileToZentaDex(False, True, False)
        ' The two calls differ only in the second flag, and both run before
        ' OpenSharedParameterFile is queried, which returns Nothing when Revit has no shared
        ' parameter file set.
        setSharedParameterFileToZentaDex(False, False, False)
        sharedParamsFile = mdoc.Document.Application.OpenSharedParameterFile()

        If IsNothing(sharedParamsFile) Then
            MsgBox("You must first set a shared parameter file.")
            Exit Sub
        End If
        Dim myForm As New FamilyReloaderForm
        doc.Application.Create.NewCategorySet()
        allCatsBindable(False, 3, False)
        'set UI IF:
        '   exists, set enables button name to disable.
        '   does not xists, disable all UI elements
        Dim projectinfoEle As Element = GetProjectInfoElem(doc, app)
        ' Any value other than "1", including the placeholder returned for an unset parameter,
        ' takes the Else branch. That branch disables the reload and find buttons, GroupBox1 and
        ' cbNewerOnly until monitoring is enabled.
        If GetSetParVal(projectinfoEle, parFamilyMonitor, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False) = "1" Then
            'familymonitor is enabled. 
            myForm.cmdEnable.Text = "Disable"
            myForm.ToolTip1.SetToolTip(myForm.cmdEnable, "Disable Family Monitor")
            Command.familyMonitored = True
        Else
            myForm.cmdReload.Enabled = False
            myForm.cmdReloadAll.Enabled = False
            myForm.cmdFindFam.Enabled = False
            myForm.cmdReloadSelect.Enabled = False
            myForm.GroupBox1.Enabled = False
            myForm.cbNewerOnly.Enabled = False
            Command.familyMonitored = False
        End If
        Dim prjParameterworksetName As String = "Project Parameters"
        ' The dialog is reopened after every branch that reaches Continue Do or falls past End
        ' Select. Closing it with any result other than OK ends the loop.
        Do Until myForm.ShowDialog <> DialogResult.OK

            cbTypes = myForm.cbTypes.Checked
            ' The pressed button is found through ActiveControl, the control that had focus when
            ' the dialog closed. The first Case whose comparison is True runs, and a close from
            ' any other control reaches Case Else and leaves main.
            Select Case True
                Case myForm.ActiveControl.Equals(myForm.cmdFindFam)
                    ' When the folder is missing only a message is shown; the Select ends and Loop
                    ' reopens the dialog anyway.
                    If Not Directory.Exists(myForm.tbDir.Text) Then
                        MsgBox("Directory " & myForm.tbDir.Text.myWrap("""", False, False) + " does not exist. Unable to scan for families.")
                    Else
                        FindFamilies(myForm.tbDir.Text, myForm.cbOverwrite.Checked)
                        Continue Do
                    End If
                Case myForm.ActiveControl.Equals(myForm.cmdReload)
                    ' Each of the three reload buttons runs once and then ends main. Exit Sub
                    ' skips the setSharedParameterFileToZentaDex call after the loop, which only
                    ' runs when the loop ends normally.
                    reloadFamilies(myForm.cbOverwrite.Checked)
                    Exit Sub
                Case myForm.ActiveControl.Equals(myForm.cmdReloadAll)
                    reloadFamilies(myForm.cbOverwrite.Checked, True)
                    Exit Sub
                Case myForm.ActiveControl.Equals(myForm.cmdReloadSelect)
                    reloadFamilies(myForm.cbOverwrite.Checked, False, True)
                    Exit Sub
                Case myForm.ActiveControl.Equals(myForm.cmdEnable)
                    doc = MYactiveDoc.doc
                    '===========
                    'Enable Disable family Monitoring.
                    '===========
                    Dim projInfoEle As Element = GetProjectInfoElem(doc, app)
                    ' Written as Not (... = False), so any result from getWSIsEditable other than
                    ' False counts as editable.
                    Dim EnoughWorksets As Boolean = Not (getWSIsEditable(prjParameterworksetName, False, Nothing) = False)
                    Dim projInfoEditable As Boolean = Not (getWSIsEditable(projInfoEle.WorksetId, Nothing) = False)

                    Dim RevisionMonitorStatus As Boolean = False
                    Dim projectinfoEleRM As Element
                    projectinfoEleRM = GetProjectInfoElem(MYactiveDoc.doc, MYactiveApp.app)
                    Dim parRevisionMonitorExists As Boolean = chkParExists(projectinfoEleRM, revisionMonitor.parRevisionMonitor)
                    ' The button caption carries the current state: "Disable" means monitoring is
                    ' on and this click turns it off.
                    If myForm.cmdEnable.Text.Equals("Disable") Then

                        If parRevisionMonitorExists Then
                            ' The parameter value is converted to Boolean by Visual Basic. When it
                            ' is true, both the local status and Command.revisionMonitored record
                            ' that revision monitoring is on, and the deletion prompt below
                            ' depends on that.
                            If GetSetParVal(projInfoEle, revisionMonitor.parRevisionMonitor, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False) Then
                                RevisionMonitorStatus = True
                                Command.revisionMonitored = True
                            End If
                        End If

                        ' Nothing is written unless the Project Information workset is editable.
                        ' Otherwise the owner is reported and the dialog reopens with monitoring
                        ' still on.
                        If Not projInfoEditable Then
                            MsgBox("Project Info workset is currently not editable. Current owner is " & getWSIsEditable("Project Info", True, Nothing))
                            Continue Do
                        End If
                        Dim tRevisionMonitor As New Transaction(doc, "Set FamilyMonitor")
                        tRevisionMonitor.Start()
                        ' The monitor flag is cleared and committed before the Project Parameters
                        ' workset check, so monitoring is already off even when that check sends
                        ' the user back to the dialog.
                        GetSetParVal(projInfoEle, parFamilyMonitor, "False", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        tRevisionMonitor.Commit()
                        Command.familyMonitored = False

                        If Not EnoughWorksets Then
                            MsgBox("Project Parameters workset is currently not editable. Current owner is " & getWSIsEditable("Project Parameters", True, Nothing))
                            Continue Do
                        End If

                        're-run tracker
                        revisionMonitor.StartRevisionAndFamilyTrigger(doc, app, Nothing)
                        ' RevisionMonitorStatus can only be True when the revision parameter
                        ' exists, so these three branches cover every reachable combination. When
                        ' revision monitoring is on, only the two family-monitor parameters are
                        ' removed, because the RevisedType and RevisedByType parameters stay in
                        ' use by revision monitoring.
                        If RevisionMonitorStatus And parRevisionMonitorExists Then
                            If MsgBox("Remove all FamilyMonitor parameters from Project? This includes FamilyMonitor_ZentaDex, OnDisk_ZentaDex", vbYesNo) = vbYes Then
                                ' The transaction object committed above is started again for the
                                ' deletions, so all removals are committed together.
                                tRevisionMonitor.Start()
                                deleteParameter(parFamilyMonitor)
                                deleteParameter(parOnDisk)
                                tRevisionMonitor.Commit()
                                Command.familyMonitored = False
                            End If
                        ElseIf parRevisionMonitorExists And Not RevisionMonitorStatus Then
                            If MsgBox("Remove all FamilyMonitor parameters from Project? This includes".myAddRet(2, True) _
                                      & "FamilyMonitor_ZentaDex,".myAddRet(1, True) _
                                      & "RevisedType_ZentaDex,".myAddRet(1, True) _
                                      & "RevisedByType_ZentaDex,".myAddRet(1, True) _
                                      & "OnDisk_ZentaDex.".myAddRet(2, False) _
                                      & "Note: This will also affect RevisionMonitoring which is currently OFF", vbYesNo) = vbYes Then
                                tRevisionMonitor.Start()
                                deleteParameter(parFamilyMonitor)
                                deleteParameter(parOnDisk)
                                deleteParameter(parRevisedType)
                                deleteParameter(parRevisedByType)
                                tRevisionMonitor.Commit()
                                Command.revisionMonitored = False
                                Command.familyMonitored = False
                            End If
                        ElseIf Not parRevisionMonitorExists And Not RevisionMonitorStatus Then
                            If MsgBox("Remove all FamilyMonitor parameters from Project? This includes".myAddRet(2, True) _
                                      & "FamilyMonitor_ZentaDex,".myAddRet(1, True) _
                                      & "RevisedType_ZentaDex,".myAddRet(1, True) _
                                      & "RevisedByType_ZentaDex,".myAddRet(1, True) _
                                      & "OnDisk_ZentaDex.".myAddRet(2, False), vbYesNo) = vbYes Then
                                tRevisionMonitor.Start()
                                deleteParameter(parFamilyMonitor)
                                deleteParameter(parOnDisk)
                                deleteParameter(parRevisedType)
                                deleteParameter(parRevisedByType)
                                tRevisionMonitor.Commit()
                                Command.revisionMonitored = False
                                Command.familyMonitored = False
                            End If
                        End If
                        MsgBox("FamilyMonitor disabled. Save and reopen project.")
                        ' The form is returned to the disabled state shown when the project was
                        ' not monitored, and the dialog reopens.
                        myForm.cmdEnable.Text = "Enable"
                        myForm.ToolTip1.SetToolTip(myForm.cmdEnable, "Enable Family Monitor")
                        myForm.cmdReload.Enabled = False
                        myForm.cmdReloadAll.Enabled = False
                        myForm.cmdFindFam.Enabled = False
                        myForm.cmdReloadSelect.Enabled = False
                        myForm.GroupBox1.Enabled = False
                        myForm.cbNewerOnly.Enabled = False
                        Continue Do
                    Else
                        ' Enabling needs Project Information to be editable, then the parameters
                        ' created and bound by setupLoadFamilyParams, then an editable Project
                        ' Parameters workset, in that order.
                        If Not projInfoEditable Then
                            MsgBox("Project Info workset is currently not editable. Current owner is " & getWSIsEditable("Project Info", True, Nothing))
                            Continue Do
                        Else
                            ' A False result from setupLoadFamilyParams, whether the user declined
                            ' or a parameter could not be added, ends the command.
                            If Not (setupLoadFamilyParams()) Then
                                Exit Sub
                            Else
                                Dim FamilyMonitorSet As New Transaction(doc, "Set FamilyMonitor")
                                If Not EnoughWorksets Then
                                    MsgBox("Project Parameters workset is currently not editable. Current owner is " & getWSIsEditable("Project Parameters", True, Nothing))
                                    Continue Do
                                End If
                                FamilyMonitorSet.Start()
                                GetSetParVal(projInfoEle, parFamilyMonitor, "True", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                Command.familyMonitored = True
                                FamilyMonitorSet.Commit()

                                'start revision and family tracking.
                                revisionMonitor.StartRevisionAndFamilyTrigger(mdoc.Document, MYactiveApp.app, Nothing)
                                myForm.cmdReload.Enabled = True
                                myForm.cmdReloadAll.Enabled = True
                                myForm.cmdFindFam.Enabled = True
                                myForm.cmdReloadSelect.Enabled = True
                                myForm.GroupBox1.Enabled = True
                                myForm.cmdEnable.Text = "Disable"
                                myForm.cbNewerOnly.Enabled = True
                                myForm.ToolTip1.SetToolTip(myForm.cmdEnable, "Disable Family Monitor")
                                ' Answering No reopens the dialog; answering Yes falls through to
                                ' the folder scan below, which this enable path reaches only
                                ' through that answer.
                                If Not MsgBoxResult.Yes = (MsgBox("Would you like to perform an initial scan to resolve family locations?", vbYesNo)) Then
                                    Continue Do
                                End If
                            End If
                        End If
                    End If
                    ' Shared by the enable path: the scan fills the path and stamp parameters for
                    ' every family whose name matches a file in the folder.
                    If Directory.Exists(myForm.tbDir.Text) Then
                        FindFamilies(myForm.tbDir.Text, myForm.cbOverwrite.Checked)
                    Else
                        MsgBox("Directory " & myForm.tbDir.Text.myWrap("""", False, False) + " does not exist. Unable to scan for families.")
                    End If
                    Continue Do
                Case myForm.ActiveControl.Equals(myForm.cmdSave)
                    If Directory.Exists(myForm.tbDirSave.Text) Then
                        Dim mustBeNewer As Boolean = myForm.cbNewerOnly.Checked
                        ' When monitoring is off the newer-only checkbox is disabled, and its
                        ' checked state is ignored so that every selected family is saved without
                        ' a date comparison.
                        If Not myForm.cbNewerOnly.Enabled Then
                            mustBeNewer = False
                        End If
                        saveFamilies(myForm.tbDirSave.Text, myForm.cbOverwriteFiles.Checked, myForm.cbCatFolders.Checked, mustBeNewer)

                    Else
                        MsgBox("Directory " & myForm.tbDirSave.Text.myWrap("""", False, False) + " does not exist. Please select a save folder and try again.")
                    End If
                    Continue Do
                Case Else
                    Exit Sub
            End Select
        Loop
        'test to set current shared parameter file to AR Utilites.
        setSharedParameterFileToZentaDex(True, False, False)
    End Sub

    ''' <summary>
    ''' Returns True at the first file whose name, after myGetPathlessFileName, equals the given
    ''' family name; returns False for an empty array.
    ''' </summary>
    Public Shared Function fileListContains(fl As FileInfo(), name As String) As Boolean
        For Each fi As FileInfo In fl
            If fi.Name.myGetPathlessFileName(True) = name Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Lists the project's families, lets the user pick which ones to save unless SaveAll is set,
    ''' and saves each pick as "&lt;name&gt;.rfa" into the folder, its category subfolder or its
    ''' stored OnDisk path. Every exit returns False; results are reported only through the log
    ''' dialog, which is shown when SaveAll is False.
    ''' </summary>
    Public Shared Function saveFamilies(
        Optional folder As String = Nothing,
        Optional overWrite As Boolean = False,
        Optional catFolders As Boolean = False,
        Optional mustBeNewer As Boolean = True,
        Optional SaveAll As Boolean = False,
        Optional localDoc As Document = Nothing,
        Optional ignoreTags As Boolean = False,
        Optional libFolder As String = Nothing,
        Optional excludeFamiliesmeetingRule As String = Nothing
        ) As Boolean

        '===========
        'Initialize variables, test directory variables
        '===========

        setToMyActiveDocIfNothing(localDoc)
        Dim collectFamilies As List(Of Family) = getFamilies(localDoc, ignoreTags)
        ' Ensures the folder ends with a separator so the family name can be appended directly.
        folder = addSlashtoFolder(folder)
        Dim libFiles As FileInfo()
        libFiles = Nothing
        ' When a library folder exists, families that already have a same-named .rfa anywhere
        ' beneath it are left out of the list.
        If Not libFolder Is Nothing Then

            If Directory.Exists(libFolder) Then
                libFiles = findfiles(libFolder, "*.rfa", SearchOption.AllDirectories, True, True)
            End If
        End If
        '===========
        'ask to save.
        '===========
        Dim RetStr As String = ""
        For Each fam As Family In collectFamilies
            If libFiles IsNot Nothing Then
                If fileListContains(libFiles, fam.Name) Then
                    Continue For
                End If
            End If
            ' In-place families are left out of the list.
            If fam.IsInPlace Then Continue For
            ' Each row is "id{name{category}", for example "4711{Desk{Furniture}"; column 0 is
            ' read back as the element id below.
            RetStr += fam.Id.ToString & "{" & fam.Name & "{" & fam.FamilyCategory.Name & "}"
        Next
        Dim result As String = ""
        If Not SaveAll Then result = advancedErrorlogbox(RetStr,
                                       "Select families to be saved",
                                       "Save",
                                       "{", "}",
                                       "ID{Name{Category",
                                       True,
                                       "RELOAD/SAVE FAMILIES",
                                       True, 1, 2, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)

        '===============
        'SET RESULTS of Checkbox to update the listvIew into the array of values Temp from export.
        '===============
        If result = "2" Then Return False
        ' With SaveAll the pick dialog is skipped and every listed family is processed.
        If SaveAll Then result = RetStr
        Dim FamFileInfoStr As String = ""
        Dim getFamy As Family

        ' Splits the chosen rows into a two-dimensional array whose column 0 holds the element id
        ' string.
        Dim tempArray As String(,) = stringToArray(result, False, "}", "{", -1, -1)

        Dim length2 As Integer = tempArray.GetUpperBound(0)

        ' Both flags stay raised for the whole loop and are lowered on the directory-failure
        ' return and after the loop.
        Command.batchMode = True
        Command.suspendUpdater = True
        Using f As New ProgressForm
            f.HelpButton = True
            f.Show()

            f.pBar.Minimum = 0
            ' The maximum is the array's upper bound, one less than the row count.
            f.pBar.Maximum = length2
            f.pBar.Step = 1

            f.myBringToFront()
            For i As Integer = 0 To length2

                ' The id is resolved in MYactiveDoc.doc, not in localDoc, although EditFamily
                ' below is called on localDoc.
                getFamy = MYactiveDoc.doc.GetElement(New ElementId(CInt(tempArray(i, 0))))
                '===========
                'test for if file is newer than family
                '===========
                f.pBar.PerformStep()
                f.label.Text = "Processing: " & getFamy.Name
                System.Windows.Forms.Application.DoEvents()
                ' Defaults to FamilyIsNewer so that when mustBeNewer is False the skip test below
                ' never triggers.
                Dim result2 As familyFileComparison = familyFileComparison.FamilyIsNewer
                Dim FileSavePath As String = folder & getFamy.Name & ".rfa"
                Dim newFileSavePath As String = Nothing
                ' When the project family is newer than its file, compareFamilytoFile returns the
                ' stored OnDisk path through newFileSavePath, and that path replaces the
                ' folder-based target.
                If mustBeNewer Then result2 = compareFamilytoFile(getFamy, FamFileInfoStr, False, False, Nothing, newFileSavePath)

                If Not newFileSavePath Is Nothing Then FileSavePath = newFileSavePath

                ' With a date check, only three outcomes proceed to saving: newer in the project,
                ' no path stored, or file missing. For example, an Identical or FileIsNewer family
                ' is logged and skipped.
                If mustBeNewer And Not result2 = familyFileComparison.FamilyIsNewer And
                    Not result2 = familyFileComparison.FamilyFilePathNotDefined And
                    Not result2 = familyFileComparison.FileDoesNotExist Then
                    FamFileInfoStr += FileSavePath & "{" & result2.ToString & "}"
                    Continue For
                End If
                If Not mustBeNewer And overWrite Then
                    result2 = familyFileComparison.UnconditionalFileOverwrite
                End If
                ' Category folders are used only when no stored path was returned. For example,
                ' folder "C:\out\", category "Furniture" and family "Desk" give
                ' "C:\out\Furniture\Desk.rfa".
                If catFolders And String.IsNullOrWhiteSpace(newFileSavePath) Then
                    FileSavePath = folder & getFamy.FamilyCategory.Name & "\" & getFamy.Name & ".rfa"

                    Dim categoryDirectory As String = folder & getFamy.FamilyCategory.Name
                    '==========
                    'Test for a valid directory, try to create if it does not exist.
                    '==========
                    If Not Directory.Exists(categoryDirectory) Then
                        Dim createdDirectory As DirectoryInfo = Nothing
                        Try
                            createdDirectory = Directory.CreateDirectory(categoryDirectory)
                        Catch ex As Exception
                        End Try
                        ' Any exception from CreateDirectory is swallowed, so a Nothing result is
                        ' the only failure signal. It aborts the whole run and lowers both flags
                        ' before returning.
                        If createdDirectory Is Nothing Then
                            MsgBox("Category Directory Creation FAILED{" & categoryDirectory & ". " &
                                   "Routine ABORTED")
                            Command.batchMode = False
                            Command.suspendUpdater = False
                            Return False
                        End If
                    End If
                End If

                '==========
                ' Test for Overwrite permissions.
                '==========

                If Not overWrite And System.IO.File.Exists(FileSavePath) Then
                    '-----::
                    ' REPORT INHIBITED ACTION
                    '-----::
                    FamFileInfoStr += "FILE EXISTS{" & FileSavePath & "{Not Overwritten}"
                Else

                    '==========
                    'Setup save for family and call save.
                    '==========

                    Try

                        ' The exclusion rule is evaluated against the family's first type. A
                        ' nonzero result skips the family without adding a log row.
                        If Not excludeFamiliesmeetingRule Is Nothing Then
                            Dim safetyName As Boolean = getFamy.Name.ToLower.Contains("door")
                            Dim famTypeIDset As ISet(Of ElementId) = getFamy.GetFamilySymbolIds
                            If Not famTypeIDset Is Nothing AndAlso famTypeIDset.Count > 0 Then
                                If ImportExportFormatted.complexRule(famTypeIDset.First.myGetElement(getFamy.Document), excludeFamiliesmeetingRule, Nothing) <> 0 Then
                                    Continue For
                                End If
                            End If
                        End If
                        ' Recorded so that the log row shows that the file did not exist before
                        ' this save.
                        If Not IO.File.Exists(FileSavePath) Then
                            result2 = familyFileComparison.FileDoesNotExist
                        End If
                        ' EditFamily opens the family as a separate document. The Finally block
                        ' closes it without saving even when SaveAs throws, and the outer Catch
                        ' then logs the failure with the exception message.
                        Dim DocOpenFam As Document = localDoc.EditFamily(getFamy)
                        Dim SaveAsOpt As SaveAsOptions = New SaveAsOptions
                        SaveAsOpt.OverwriteExistingFile = overWrite

                        Try
                            DocOpenFam.SaveAs(FileSavePath, SaveAsOpt)
                        Finally
                            DocOpenFam.Close(False) 'dont save the Family Document.
                        End Try
                        FamFileInfoStr += "Saved{" & FileSavePath & "{" & result2.ToString & "}"
                    Catch ex As Exception

                        FamFileInfoStr += "FAILED SAVE{" & getFamy.Name & "{" & ex.Message & "}"

                    End Try
                End If

                System.Windows.Forms.Application.DoEvents()

                ' Checked once per family after DoEvents. When set, it is reset to False so the
                ' next run is not cancelled, and a marker row is appended before the loop stops.
                If Abort Then
                    f.Hide()
                    Abort = False

                    FamFileInfoStr += "}ABORTED ROUTINE}"
                    Exit For
                End If
            Next

        End Using

        Command.batchMode = False
        Command.suspendUpdater = False
        If Not SaveAll Then advancedErrorlogbox(FamFileInfoStr,
                                       "Results Log",
                                       "OK",
                                       "{", "}",
                                       "Process{Family{Information",
                                       False,
                                       "RELOAD/SAVE FAMILIES",
                                       False, 2, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, True, Nothing, False, Nothing, False)
        Return False
    End Function

    ''' <summary>
    ''' Walks the family's types in order and returns the outcome for the first type that decides
    ''' the comparison. It moves to the next type only when the stored path is shorter than three
    ''' characters, or when, in per-family mode, the path is already listed in retFamstoLoad.
    ''' Failures are appended to failed, reload rows to retFamstoLoad and the stored path to
    ''' retSavePath, all through ByRef.
    ''' </summary>
    Public Shared Function compareFamilytoFile(fam As Family, Optional ByRef failed As String = Nothing, Optional reloadAll As Boolean = False, Optional reloadSel As Boolean = False, Optional ByRef retFamstoLoad As String = Nothing, Optional ByRef retSavePath As String = Nothing) As familyFileComparison

        ' The same call is used both as a Boolean test and, in the message, as the text naming the
        ' current owner.
        If Not getWSIsEditable(fam.WorksetId, Nothing) Then
            failed += fam.Name & fieldSplitChar & "Family is not editable. Currently owned by " & getWSIsEditable(fam.WorksetId, Nothing) & rowSplitChar
            Return familyFileComparison.FamilyIsNoteditable
        End If
        Dim famTypeIDset As ISet(Of ElementId) = fam.GetFamilySymbolIds
        For Each ID As ElementId In famTypeIDset
            Dim type As FamilySymbol = mdoc.Document.GetElement(ID)
            Dim onDisk = GetSetParVal(type, parOnDisk, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
            ' A blank path on any type ends the comparison for the whole family, even if later
            ' types have paths.
            If String.IsNullOrWhiteSpace(onDisk) Then
                Return familyFileComparison.FamilyFilePathNotDefined
            End If

            '==========
            'First test if OnDisk Path in on disk
            '==========
            Dim filepath As FileInfo
            Dim onDiskStr As String = onDisk
            If onDiskStr.Length < 3 Then Continue For
            Try
                filepath = New FileInfo(onDiskStr)
            Catch ex As Exception
                MsgBox("Trouble with " & onDiskStr & vbNewLine & ex.Message)
                failed += onDiskStr & fieldSplitChar & ex.Message & rowSplitChar
                Return familyFileComparison.FileUnknownIssue
            End Try
            If filepath Is Nothing OrElse Not filepath.Exists Then
                failed += onDiskStr & fieldSplitChar & type.Name & fieldSplitChar & "File not found." & rowSplitChar
                Return familyFileComparison.FileDoesNotExist
            End If

            ' testString is used only for the debug output.
            Dim testString As String = Format(filepath.LastWriteTime, "yyyy/MM/dd HH:mm")
            Dim revisedtype As String = GetSetParVal(type, parRevisedType, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
            Debug.Print(testString & " : " & revisedtype)
            Dim AccDate = filepath.LastWriteTime
            ' Drops everything below the minute so the file time matches the stored stamp's
            ' precision. For example, a write at 10:42:37.5 becomes 10:42:00 and compares equal to
            ' a stamp of "10:42".
            AccDate = AccDate.AddTicks(-(AccDate.Ticks Mod TimeSpan.TicksPerMinute))
            ' stringToDate throws when the stamp is shorter than 16 characters or not numeric at
            ' its fixed positions; that exception is not caught here.
            Dim revDateStamp As Date = stringToDate(revisedtype)
            '==========
            'Test if file is newer than type stamp. 
            'true= reload ~ false= remain the same.
            '==========

            '==========
            'We have a Newer file. if used in reload all or reload selected do the following
            '==========

            If AccDate.CompareTo(revDateStamp) > 0 Or reloadAll Or reloadSel Then
                If cbTypes Then
                    ' One "path{type name" pair is appended without a trailing row separator.
                    retFamstoLoad += filepath.FullName + fieldSplitChar + type.Name
                    Return familyFileComparison.FileIsNewer
                Else
                    ' In per-family mode a path already queued by an earlier type moves on to the
                    ' next type, so each file appears only once.
                    If Not String.IsNullOrWhiteSpace(retFamstoLoad) Then
                        If retFamstoLoad.Contains(filepath.FullName) Then Continue For
                    End If
                    retFamstoLoad += filepath.FullName + fieldSplitChar + type.Family.Name
                    Return familyFileComparison.FileIsNewer
                End If

                '==========
                'We have a newer project family that what is on disk. Capture this info in the return string.
                '==========
            ElseIf AccDate.CompareTo(revDateStamp) < 0 Then
                ' The stored path is passed back through retSavePath; saveFamilies uses it to
                ' write the family back over its own file.
                failed += onDisk & fieldSplitChar & type.Name & fieldSplitChar & "Project Family is newer than file." & rowSplitChar
                retSavePath += onDisk
                Return familyFileComparison.FamilyIsNewer
            Else
                '==========
                'no action needed.
                '  These should be the same.
                '==========
                Return familyFileComparison.Identical
            End If
        Next
        ' Reached when the family has no types, or when every type was skipped by the Continue For
        ' cases above.
        Return familyFileComparison.Identical
    End Function


    ''' <summary>
    ''' Runs inside one transaction. It queues a row for every type or family whose file is newer
    ''' than the stored stamp (or every row, when ReloadAll or ReloadSel is set), optionally narrows
    ''' the queue with a pick list, and loads the rows through loadFams. The log dialog then commits
    ''' or rolls back all the loads together, and the load log is returned.
    ''' </summary>
    Public Function reloadFamilies(
            Optional OverWritePars As Boolean = False,
            Optional ReloadAll As Boolean = False,
            Optional ReloadSel As Boolean = False) As String


        MYactiveUIDoc.uidoc = mdoc
        Dim fam As Family
        Dim failed As String = ""
        ' A single transaction covers every load, so the rollback below undoes the whole batch.
        transStart("FamilyReLoader", False)


        Dim RetStr As String = ""
        For Each fam In getFamilies(mdoc.Document, False)

            ' chkLoadableFamily drops in-place families, families whose first type lacks the
            ' OnDisk parameter, and families on workspaces that are not editable.
            If Not chkLoadableFamily(fam) Then
                Continue For
            End If
            If Not getWSIsEditable(fam.WorksetId, Nothing) Then
                failed += fam.Name & fieldSplitChar & "Family is not editable. Currently owned by " & getWSIsEditable(fam.WorksetId, Nothing) & rowSplitChar
                Continue For
            End If
            Dim famTypeIDset As ISet(Of ElementId) = fam.GetFamilySymbolIds
            For Each ID As ElementId In famTypeIDset
                Dim type As FamilySymbol = mdoc.Document.GetElement(ID)
                Dim onDisk = GetSetParVal(type, parOnDisk, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                '==========
                'First test if OnDisk Path in on disk
                '==========
                Dim filepath As FileInfo
                Dim onDiskStr As String = onDisk
                ' Blank or very short stored paths are skipped silently here, whereas
                ' compareFamilytoFile stops at a blank path.
                If String.IsNullOrWhiteSpace(onDiskStr) OrElse onDiskStr.Length < 3 Then Continue For
                Try
                    filepath = New FileInfo(onDiskStr)
                Catch ex As Exception
                    MsgBox("Trouble with " & onDiskStr & vbNewLine & ex.Message)
                    failed += onDiskStr & fieldSplitChar & ex.Message & rowSplitChar
                    Continue For
                End Try
                If filepath Is Nothing OrElse Not filepath.Exists Then
                    failed += onDiskStr & fieldSplitChar & type.Name & fieldSplitChar & "File not found." & rowSplitChar
                    Continue For
                End If
                Dim revisedtype As String = GetSetParVal(type, parRevisedType, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

                '==========
                'Test if file is newer than type stamp. 
                'true= reload ~ false= remain the same.
                '==========
                Dim AccDate = filepath.LastWriteTime
                ' Truncated to whole minutes like the stored stamp, so an unchanged file compares
                ' equal.
                AccDate = AccDate.AddTicks(-(AccDate.Ticks Mod TimeSpan.TicksPerMinute))

                Dim revDateStamp As Date = stringToDate(revisedtype)

                '==========
                'We have a Newer file. if used in reload all or reload selected do the following
                '==========

                If AccDate.CompareTo(revDateStamp) > 0 Or ReloadAll Or ReloadSel Then
                    If cbTypes Then
                        RetStr += filepath.FullName + fieldSplitChar + type.Name + rowSplitChar
                    Else
                        ' Contains searches the whole accumulated string, so in per-family mode a
                        ' path queued by an earlier type or family is added only once.
                        If Not RetStr.Contains(filepath.FullName) Then
                            RetStr += filepath.FullName + fieldSplitChar + type.Family.Name + rowSplitChar
                        End If
                    End If

                    '==========
                    'We have a newer project family that what is on disk. Capture this info in the return string.
                    '==========

                ElseIf revDateStamp.CompareTo(AccDate) = 0 Then
                    '==========
                    'no action needed.
                    '  These should be the same.
                    '  then followup with case used. either is the same or the file is newer.
                    '==========
                Else
                    ' A file older than its stamp is only logged; nothing is queued for it.
                    failed += onDisk & fieldSplitChar & type.Name & fieldSplitChar & "Project Family is newer than file." & rowSplitChar
                End If

            Next
        Next

        '==========
        'Complete a picklist graphical window for user to sort through the list of families on 
        'what family files should be reloaded into the system.
        '==========
        If ReloadSel Then
            ' Only the rows the user selects are kept, rejoined with the same separators.
            ' Cancelling returns "", so nothing is reloaded.
            RetStr = mypickListB(RetStr, rowSplitChar, fieldSplitChar)
        End If

        Dim result As String = ""

        ' A queue of two characters or fewer is treated as empty.
        If RetStr.Length > 2 Then

            '===========
            'Iterate through the results and reload the family file into the categorized parameter
            'matching the the file path parameter information to the file path.
            '===========
            result = loadFams(RetStr, OverWritePars)
            ' Accepting the log with Apply commits the loads; any other result rolls back the
            ' whole transaction.
            If DialogResult.OK = advancedErrorlogbox(result & rowSplitChar & failed,
                                           "Reloaded Families Log",
                                           "Apply",
                                           fieldSplitChar, rowSplitChar,
                                           "Location" & fieldSplitChar & "Family" & fieldSplitChar & "Message",
                                           False,
                                           "RELOAD/SAVE FAMILIES",
                                           False, 3, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False) Then

                '===========
                'Record logs to information the user of what was loaded, updated or failed reload entirely.
                '===========

                transStop(True, False, False)
            Else
                transRollBack(True)
            End If
        Else
            MsgBox("No families have newer date on disk. Nothing Reloaded.")
        End If

        ' Runs after either branch, including after the commit or rollback above.
        transStop(True, False, False)
        Return result
    End Function


    ''' <summary>
    ''' Reads the year from characters 0 to 3, the month from 5 and 6, the day from 8 and 9, the
    ''' hour from 11 and 12 and the minute from 14 and 15; seconds are always zero. The separator
    ''' characters are not checked, and input shorter than 16 characters makes Substring throw.
    ''' </summary>
    Public Shared Function stringToDate(str As String) As Date

        Return New Date(CInt(str.Substring(0, 4)),
                        CInt(str.Substring(5, 2)),
                        CInt(str.Substring(8, 2)),
                        CInt(str.Substring(11, 2)),
                        CInt(str.Substring(14, 2)),
                        CInt("00"))
    End Function
    '===========
    'Function to identify what is in the picklist and not. convert to a string seperated by "},{" notation
    'second column is divided with {[column content]
    '=========== 
    Public Shared Function mypickListB(ents As String, Optional sep1 As String = vbNewLine, Optional sep2 As String = ",") As String
        Dim pickList As New pickList

        '===========
        'Create a listview of presorted families and type names
        '=========== 
        ListViewStuffer(ents, pickList.lvGen, False, sep1, sep2, True)


        Dim newString As String = ""
        If DialogResult.OK = pickList.ShowDialog Then

            '===========
            ' Iterate through the listview.
            '===========
            For chk As Integer = 0 To pickList.lvGen.SelectedItems.Count - 1

                '===========
                'Pick the first column
                '=========== 
                Dim tempName As String = pickList.lvGen.SelectedItems(chk).Text
                newString += tempName

                ' Column 0 is taken from the item text and every later column from its subitem,
                ' each preceded by sep2.
                For j As Integer = 1 To pickList.lvGen.Columns.Count - 1

                    '===========
                    'If multiple columns add a notation to seperate and pick the desired column result
                    '=========== 
                    newString = newString & sep2
                    tempName = pickList.lvGen.SelectedItems(chk).SubItems(j).Text
                    newString = newString & tempName


                Next
                newString += sep1
            Next
            If newString.Length > 0 Then
                ' The separator appended after the last row is trimmed so the result has the same
                ' shape as the input.
                Return newString.trimEnd(sep1)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Splits the queue into "path{name" rows and loads each existing file, by type when cbTypes is
    ''' set and as a whole family otherwise. It returns a "path{name{status" log row per processed
    ''' row, or the partial log when Abort is raised.
    ''' </summary>
    Private Function loadFams(str As String, Optional OverWritePars As Boolean = False) As String

        Dim returnSTR As String = ""
        Dim type As Autodesk.Revit.DB.FamilySymbol = Nothing
        Dim fam As Autodesk.Revit.DB.Family = Nothing

        '===========
        'If the file exists this will proceed based upon the settings so save. If no results
        '  then this will skip and simply break
        '===========

        If str.Length > 2 Then
            '===========
            'Separate the reload string into pieces determined by the entities.
            '===========

            Dim str2 As String() = str.Split(CChar(rowSplitChar))
            Using f As New ProgressForm
            f.HelpButton = True
            f.Show()

            f.pBar.Minimum = 0
            f.pBar.Maximum = str2.GetUpperBound(0)
            f.pBar.Step = 1

            f.myBringToFront()
            For i As Integer = 0 To UBound(str2)
                Dim str3() As String = str2(i).Split(CChar(fieldSplitChar))


                ' Rows need at least a path and a name; shorter rows are skipped without a log
                ' entry.
                If UBound(str3) >= 1 Then
                    '============== 
                    ' With this new version the strings are not separated, so cleanup by clearing leading and trailing spaces
                    '============== 
                    str3(0) = str3(0).Trim
                    str3(1) = str3(1).Trim
                    f.label.Text = str3(0)
                    ' A path that no longer exists is logged as "No longer exists" and nothing is
                    ' loaded for it.
                    If File.Exists(str3(0)) Then
                        Dim test As Boolean
                        ' OverWritePars only chooses which IFamilyLoadOptions implementation is
                        ' passed; the load calls are otherwise the same in both branches.
                        If OverWritePars Then
                            Dim arFamilyLoadOptionsOverwritePars As New ArFamilyLoadOptionsOverwritePars()
                            If cbTypes Then
                                ' In type mode field 1 must be a type name that exists in the
                                ' file. In family mode field 1 is only written to the log.
                                test = mdoc.Document.LoadFamilySymbol(str3(0),
                                                                 str3(1),
                                                                 arFamilyLoadOptionsOverwritePars,
                                                                 type)
                            Else
                                test = mdoc.Document.LoadFamily(str3(0), arFamilyLoadOptionsOverwritePars, fam)
                            End If
                        Else
                            '===========
                            'Reload the family by no overwrite toggle
                            '===========
                            Dim arFamilyLoadOptionsNoOverwrite As New ArFamilyLoadOptionsNoOverwrite()
                            If cbTypes Then
                                test = mdoc.Document.LoadFamilySymbol(str3(0),
                                                                 str3(1),
                                                                 arFamilyLoadOptionsNoOverwrite,
                                                                 type)
                            Else
                                test = mdoc.Document.LoadFamily(str3(0), arFamilyLoadOptionsNoOverwrite, fam)
                            End If

                        End If
                        f.pBar.PerformStep()
                        ' The Boolean returned by the load call alone decides whether the row is
                        ' logged as Loaded or Not Loaded.
                        If test Then
                            returnSTR += str3(0) + fieldSplitChar + str3(1) + fieldSplitChar & _
                                         "Loaded" + rowSplitChar
                        Else
                            returnSTR += str3(0) + fieldSplitChar + str3(1) + fieldSplitChar & _
                                         "Not Loaded" + rowSplitChar

                        End If
                    Else
                        returnSTR += str3(0) + fieldSplitChar + str3(1) + fieldSplitChar & _
                                     "No longer exists" + rowSplitChar
                    End If
                    System.Windows.Forms.Application.DoEvents()
                    ' Returning inside the Using block still disposes the progress form; rows
                    ' after the current one are not logged.
                    If Abort Then
                        Abort = False
                        f.Hide()
                        Return returnSTR
                    End If
                End If

            Next

            f.Hide()
            End Using
        End If
        Return returnSTR
    End Function
    ''' <summary>
    ''' Matches every project family to a file named "&lt;family name&gt;.rfa", compared
    ''' case-insensitively, anywhere the file search covers under libpath. For each match it writes
    ''' the path, the minute stamp and the user name into every type of the family, all inside one
    ''' transaction that is always committed. The log text is returned and also shown to the user.
    ''' </summary>
    Public Function FindFamilies(libpath As String, Optional OverWritePars As Boolean = False) As String

        MYactiveUIDoc.uidoc = mdoc
        Dim FilterRule As New ElementClassFilter(GetType(Autodesk.Revit.DB.Family))
        Dim FamColle As New FilteredElementCollector(mdoc.Document)
        FamColle.WherePasses(FilterRule)
        Dim FamiliesInProject As ICollection(Of Element) = FamColle.ToElements


        Dim files As IO.FileInfo()
        Try
            ' A Nothing result or an exception ends the scan before the transaction is started and
            ' before the updater is suspended.
            files = getFiles(libpath, "*.*", True, False, Nothing)
            If files Is Nothing Then Return False
        Catch ex As Exception
            MsgBox("Trouble with " & libpath.myAddRet(2, False) + ex.Message)
            Return False
        End Try
        Dim returnSTR As String = ""
        Dim count As Integer = 0

        Dim fam As Family

        Dim result As Boolean = False

        Dim pBarLabel As String = ""
        '===========
        'start process
        '===========
        Command.suspendUpdater = True
        transStart("FamilyReLoader", False)
        Dim p = Utils.progressBar(FamiliesInProject.Count, "Checking Families", True)

        For Each revFam As Family In FamiliesInProject
            fam = revFam
            '===========
            'update processbar
            '===========
            p.label.Text = fam.Name
            p.pBar.PerformStep()

            ' Families rejected as not editable add a message to pBarLabel, so those messages
            ' appear in the log next to the resolved rows.
            If Not chkLoadableFamily(fam, pBarLabel) Then
                Continue For
            End If
            '===========
            ' test if the family has been linked to a file.
            '===========

            result = False
            ' Every matching file is processed, so when several subfolders hold a file with the
            ' same name, each one rewrites the parameters and the last one wins. count rises once
            ' per file, so two matches for one family count as two.
            For Each filesInTemplate As FileInfo In files.Where(Function(a) a.Name.ToLower.Equals(fam.Name.ToLower + ".rfa"))
                result = True
                Dim famTypeIDset As List(Of ElementId) = fam.myGETFamilySymbolIds
                pBarLabel += "Resolved" + fieldSplitChar + fam.Name + fieldSplitChar + filesInTemplate.FullName + rowSplitChar
                count += 1
                For Each ID As ElementId In famTypeIDset
                    Dim type As FamilySymbol = mdoc.Document.GetElement(ID)
                    '===========
                    'reaffirm that the file path has been set to the new library.
                    '===========

                    GetSetParVal(type, parOnDisk, filesInTemplate.FullName, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                    ' Seconds are removed and the time formatted to the minute, which is exactly
                    ' what compareFamilytoFile rebuilds. A file left untouched after the scan
                    ' therefore compares as Identical.
                    GetSetParVal(type, parRevisedType, Format(filesInTemplate.LastWriteTime.AddSeconds(-filesInTemplate.LastWriteTime.Second), "yyyy/MM/dd HH:mm"), False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                    GetSetParVal(type, parRevisedByType, MYactiveApp.app.Username, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

                Next

            Next
            ' Families with no matching file get a "Not found on disk" row.
            If result = False Then
                returnSTR += "Not found on disk" + fieldSplitChar + fam.Name + rowSplitChar
            End If
        Next
        p.Close()
        ' The summary row comes first, then the resolved rows, then the not-found rows.
        returnSTR = "Family file locations resolved for " & count.ToString & " families" + rowSplitChar + pBarLabel & rowSplitChar & returnSTR
        '===========
        'show log results
        '===========
        advancedErrorlogbox(returnSTR, "Family reloader log", "OK", fieldSplitChar, rowSplitChar, "Description" & fieldSplitChar & "Family" & fieldSplitChar & "Path", False, "RELOAD/SAVE FAMILIES", False, 3, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)

        ' The transaction is stopped without a rollback option, so the resolved parameters are
        ' kept whatever the user does in the log.
        transStop(True, False, False)
        Command.suspendUpdater = False
        Return returnSTR
    End Function

    ''' <summary>
    ''' Accepts a family only when it is not in-place, its first type carries the OnDisk parameter
    ''' and its workset is editable. A family with no types makes First throw, and the Catch returns
    ''' False.
    ''' </summary>
    Public Function chkLoadableFamily(fam As Family, Optional ByRef retMess As String = Nothing) As Boolean
        '===========
        'Remove system families from return query
        '===========
        If fam.IsInPlace Then Return False

        '===========
        'Identify the family contains the monitoring parameters necessary to reload families and has the correct values
        ' based on the workset ownership.
        '===========
        Try
            Dim type As FamilySymbol =
                fam.myGETFamilySymbolIds.First.myGetElement(Nothing)
            If Not chkParExists(type, parOnDisk) Then
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

        '===========
        'Identify location of the family and if we should make edits.
        '===========
        If getWSIsEditable(fam.WorksetId, Nothing) Then
            Return True
        Else
            ' The owner's name is appended to retMess, which FindFamilies shows in its log.
            retMess += "Family " & fam.Name & " is currently not editable. Current owner is " & getWSIsEditable(fam.WorksetId, Nothing) & rowSplitChar
            Return False

        End If
    End Function

    ''' <summary>
    ''' When any of the four parameters is missing from the project, it asks for confirmation, adds
    ''' them to the shared parameter file, binds the three type parameters to the bindable
    ''' categories and binds the monitor flag to Project Information. It returns False only when the
    ''' user declines or a parameter cannot be added; when all four already exist it returns True
    ''' after a message.
    ''' </summary>
    Private Function setupLoadFamilyParams() As Boolean
        If Not chkProjParameter(parOnDisk, False) _
            OrElse Not chkProjParameter(parFamilyMonitor, False) _
            OrElse Not chkProjParameter(parRevisedByType, False) _
            OrElse Not chkProjParameter(parRevisedType, False) Then

            setSharedParameterFileToZentaDex(False, True, False)
            setSharedParameterFileToZentaDex(False, False, False)

            If MsgBoxResult.Yes <> (MsgBox("This command adds the parameters".myAddRet(2, True) _
                          + "'RevisedType_ZentaDex',".myAddRet(1, True) _
                          + "'RevisedByType_ZentaDex' and".myAddRet(1, True) _
                          + "'OnDisk_ZentaDex'".myAddRet(1, True) _
                          + parFamilyMonitor.myWrap("'", False, False).myAddRet(2, False) _
                          + "to your project and then assigns them to many Types of loadable categories." & vbNewLine _
                          + "These values are then updated when the family is reloaded.".myAddRet(2, False) _
                          + "Proceed?",
                          vbYesNo)) Then Return False
            '===========
            'Include: create parameters option
            '===========

            If Not ParameterChkAddSharedParamToFileForge(parRevisedType, "ZentaDex", True, True, Nothing, False, False, False, "") Then Return False
            If Not ParameterChkAddSharedParamToFileForge(parRevisedType, "ZentaDex", False, True, Nothing, False, False, False, "") Then Return False
            If Not ParameterChkAddSharedParamToFileForge(parRevisedByType, "ZentaDex", False, True, Nothing, False, False, False, "") Then Return False
            If Not ParameterChkAddSharedParamToFileForge(parOnDisk, "ZentaDex", False, True, Nothing, False, False, False, "") Then Return False

            ' Only the monitor flag is created as a Yes/No parameter; the other three are added
            ' with the default spec.
            If Not ParameterChkAddSharedParamToFileForge(parFamilyMonitor,
                                                         "ZentaDex",
                                                         False,
                                                         True,
                                                         SpecTypeId.Boolean.YesNo,
                                                         False,
                                                         False,
                                                         False,
                                                         ""
                                                         ) _
                    Then Return False

            '=========== 
            'set a Cateogry Set Reference to the parameter file information. Use the allcatsBindable to collect all parameters
            '=========== 
            Dim cats As CategorySet = doc.Application.Create.NewCategorySet()
            ' Replaces the empty set with the categories returned by allCatsBindable, which are
            ' the targets of the three type parameters.
            cats = allCatsBindable(False, 3, False)

            Dim FamilyMonitorSet As New Transaction(mdoc.Document,
                                                    "FamLoader AddParameters")
            '===========
            'CATEGORY FILTER AND BINDING PROCESSES
            ' Build and set the target categories used on the bound parameters. These categories will allow the ability of
            ' and object to have information POSTED to the parameters.
            '===========
            FamilyMonitorSet.Start()

            Dim paramdef As Definition
            ' Binds the revised stamp, revised-by and OnDisk definitions in that order, each with
            ' the instance argument False, so they become type parameters.
            For i As Integer = 1 To 3
                If i = 1 Then
                    paramdef = ParameterGetSharedDefinition(parRevisedType, "")
                End If
                If i = 2 Then paramdef = ParameterGetSharedDefinition(parRevisedByType, "")
                If i = 3 Then paramdef = ParameterGetSharedDefinition(parOnDisk, "")
                'binding
                ParameterAssociateToCategories(paramdef, cats, False, Nothing, BuiltInParameterGroup.INVALID)
            Next

            '-----::
            ' GET CATEGORIES
            '-----::

            Dim allCats As Categories = mdoc.Document.Settings.Categories
            '===========
            'SET THE PROJECT INFORMATION CATEGORY
            '   The family monitor parameter is bound to the project information category as an instance parameter.
            '===========
            Dim instCatSet As CategorySet = mdoc.Document.Application.Create.NewCategorySet
            ' The monitor flag goes only to Project Information, bound with the instance argument
            ' True, which is where main reads it.
            instCatSet.Insert(allCats.Item(BuiltInCategory.OST_ProjectInformation))
            paramdef = ParameterGetSharedDefinition(parFamilyMonitor, "")
            ParameterAssociateToCategories(paramdef, instCatSet, True, Nothing, BuiltInParameterGroup.INVALID)

            ' The shared parameter file call with its first flag True runs before the binding
            ' transaction commits.
            setSharedParameterFileToZentaDex(True, False, False)
            FamilyMonitorSet.Commit()

        Else
            MsgBox("Project has already had Family Monitor parameters added.")
        End If
        Return True


    End Function

End Class
