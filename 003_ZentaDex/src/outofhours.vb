' Runs an out-of-hours batch job as an external command and supplies shared helpers for model
' maintenance: synchronising with central, loading and reloading families, updating
' project-information parameters, purging, and deleting views and families. Execute records the
' command context in shared fields, logs installed add-in versions, then runs main with
' Command.batchMode set, and always ends any open transaction and clears batch mode. The helpers
' report results as strings whose fields are separated by "{", so several results can be
' concatenated into one log. Option Compare Text makes every "=", "<>", Like and Select Case
' string comparison here case-insensitive.
Option Compare Text

Imports System.IO

Imports System.Security.Cryptography
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB.Events


Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.UI.Events
Imports Autodesk.Revit.Attributes

<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Partial Public Class outofhours

    Implements IExternalCommand


    ''' <summary>
    ''' Shared fields keep their values between command runs in the same session, so anything that
    ''' must start fresh is reset at the top of Execute.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application

    Public Shared abort As Boolean = False

    Public Shared proceed As Boolean = False

    Public Shared mcommandData As ExternalCommandData

    ''' <summary>
    ''' Emptied at the start of each Execute run so that file lists from a previous run are not
    ''' carried over.
    ''' </summary>
    Public Shared copiedFiles As New List(Of String)

    Public Shared processedFiles As New List(Of String)

    Public Shared overWrite As Boolean = True

    ''' <summary>
    ''' Working-set size from the previous logP call, used to log the memory change between calls;
    ''' it starts at 0, so the first logged change equals the whole working set.
    ''' </summary>
    Public Shared lastmem As Long = 0

    ''' <summary>
    ''' Entry point: stores the context, reports mismatched exporter add-in versions, logs the
    ''' add-in list, then runs main in batch mode.
    ''' </summary>
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute

        mcommandData = commandData

        Dim app As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)


        '   Before we start anything, check the Installed Addins and see whether we are likely
        '   to have clashes with other addins. Current culprits are IFCExportUIOverride and
        '   Revit.IFC.Export.dll.

        writelog("OutofHours - Entered Routine", "", False, False, False, False, False, False)
        Dim ret As Result


        Dim addinMsg As String = Nothing
        ' getAddinVersions maps an add-in file name to its version string; a Nothing result skips
        ' both the version warnings and the listing.
        Dim bv As Dictionary(Of String, String) = getAddinVersions(Nothing, addinMsg)
        If bv IsNot Nothing Then
            Dim ValidVersion As String = "21.1.0.0"
            If bv.ContainsKey("IFCExportUIOverride.dll") Then
                If Not bv("IFCExportUIOverride.dll").Equals(ValidVersion) Then
                    MsgBox("This build of ZentaDex relies on build " & ValidVersion & " of the IFCExporterUI." & vbCrLf & "You are using version " & bv("IFCExportUIOverride.dll") & vbCrLf & vbCrLf & "This may or may not cause this routine to fail.")
                End If
            End If
            If bv.ContainsKey("Revit.IFC.Export.dll") Then
                If Not bv("Revit.IFC.Export.dll").Equals(ValidVersion) Then
                    MsgBox("This build of ZentaDex relies on build " & ValidVersion & " of the IFCExporter." & vbCrLf & "You are using version " & bv("Revit.IFC.Export.dll") & vbCrLf & vbCrLf & "This may or may not cause this routine to fail.")
                End If
            End If
        End If


        Dim str As String = ""
        If bv IsNot Nothing Then
            For Each kvp As KeyValuePair(Of String, String) In bv
                ' Each add-in becomes a "name,version" line in the log.
                str &= kvp.Key & "," & kvp.Value & vbCrLf

            Next
        End If
        writelog("Installed Addins: " & vbCrLf & str, "", False, False, False, False, False, False)

        copiedFiles.Clear()
        processedFiles.Clear()
        ' batchMode stays set for the whole of main and is cleared by the inner Finally, so it is
        ' reset even if main or transStop throws.
        Command.batchMode = True
        Try
            main()
        Finally
            Try
                ' Ends any transaction main may have left open before batch mode is turned off.
                transStop(True, False, False)
            Finally
                Command.batchMode = False
            End Try
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Synchronises a workshared local file with its central model; returns Nothing when nothing
    ''' was attempted, otherwise a status string such as "Information{Synchronised with
    ''' Central{Title{path}".
    ''' </summary>
    Public Shared Function SyncWithCentral(doc As Document, Optional relinquish As Boolean = True, Optional keepTrying As Boolean = True, Optional saveLocalAfter As Boolean = False, Optional msg As String = "Automated Synchronise") As String
        Dim ret As String = Nothing
        If doc.IsWorkshared Then
            Try
                ' Reads the file header from disk; a central file or a file that is not workshared
                ' is left alone, because syncing only applies to local copies.
                Dim fileInfo As BasicFileInfo = BasicFileInfo.Extract(getFullRevitProjectPath(doc))
                If fileInfo.IsCentral Or Not fileInfo.IsWorkshared Then
                    Return ret
                End If
            Catch ex As Exception
                ' If the header can't be read, the check is skipped and synchronisation is still
                ' attempted.
                Debug.Print("Not able to find file")
            End Try

            Dim twcOptions As New TransactWithCentralOptions()
            ' keepTrying is passed to the lock callback, which is asked what to do when central is
            ' locked by another user.
            Dim lockCallback As New SynchLockCallback(keepTrying)
            twcOptions.SetLockCallback(lockCallback)
            Dim swcOptions As New SynchronizeWithCentralOptions()
            ' relinquish decides whether borrowed elements and worksets are released after the
            ' sync; SaveLocalAfter and the comment come straight from the arguments.
            Dim relOptions As New RelinquishOptions(relinquish)
            swcOptions.SetRelinquishOptions(relOptions)
            swcOptions.SaveLocalAfter = saveLocalAfter
            swcOptions.Comment = msg
            Try
                doc.SynchronizeWithCentral(twcOptions, swcOptions)
                ret = "Information{Synchronised with Central{" & doc.Title & "{" & getRevitProjectPath(doc, False) & "}"
            Catch ex As Exception
                ret = "Information{Synchronised with Central FAILED{" & doc.Title & "{" & getRevitProjectPath(doc, False) & "{" & ex.Message & "}"
            End Try
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Loads families either from every .rfa under libPath or from the explicit famsList; libPath
    ''' wins when both are given.
    ''' </summary>
    Public Shared Function loadFamilies(localdoc As Document, Optional libPath As String = Nothing, Optional famsList As List(Of String) = Nothing, Optional overwriteFamily As Boolean = False, Optional overwritepars As Boolean = True) As String
        Dim ret As String
        Dim famPaths As New List(Of String)
        If libPath IsNot Nothing Then
            If Not Directory.Exists(libPath) Then
                ' A missing folder or one with no .rfa files ends the call early with an
                ' explanatory status and no transaction.
                ret = "Directory does not exist{" & libPath & "}"
                Return ret
            End If
            Dim files As FileInfo() = findfiles(libPath, "*.rfa", SearchOption.AllDirectories, True, False)
            If files Is Nothing OrElse files.Count() = 0 Then
                ret = "No family files in{" & libPath & "}"
                Return ret
            End If
            For Each famFile As FileInfo In files
                ' Like's "#" matches one digit, so numbered copies such as "Door.0003.rfa" are
                ' skipped while "Door.rfa" is loaded.
                If Not famFile.FullName Like "*.####.rfa" Then
                    famPaths.Add(famFile.FullName)
                End If
            Next
        Else
            famPaths = famsList
        End If
        If famPaths Is Nothing OrElse famPaths.Count = 0 Then
            ret = "No family files for loading}"
        Else
            Dim trans As New Transaction(localdoc, "UpdateFamilies")
            ' A transaction is opened only when the document is not already modifiable; if the
            ' caller has one open, loading joins it and the caller commits.
            Dim started As Boolean = Not localdoc.IsModifiable
            If Not localdoc.IsModifiable Then
                trans.Start()
                started = True
            End If
            Try
                Dim loadResult As String = "" & loadFams(localdoc, famPaths, overwritepars, overwriteFamily)
                If started Then
                    trans.Commit()
                End If
                ret = loadResult
            Finally
                ' Dispose rolls back a transaction that was started and not committed.
                trans.Dispose()
            End Try
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Reloads families already in the document from matching "&lt;name&gt;.rfa" files in libPath,
    ''' always loading over the existing definitions.
    ''' </summary>
    Public Shared Function reloadFamilies(localdoc As Document, libPath As String, Optional famsList As List(Of String) = Nothing, Optional OverWritePars As Boolean = False, Optional subFolders As Boolean = False) As String
        Dim ret As String = ""
        Dim fams As New List(Of Family)
        If famsList Is Nothing Then
            ' With no famsList every family in the document is a candidate; with a list, names not
            ' found in the document are reported and skipped.
            fams = getFamilies(localdoc, False)
        Else
            For Each famName As String In famsList
                Dim fam As Family = getFamilybyName(famName, localdoc)
                If fam IsNot Nothing Then
                    fams.Add(fam)
                Else
                    ret = ret & "Family not found{" & famName & "}"
                End If
            Next
        End If
        If fams.Count = 0 Then
            ret = "No families found{No updates done}"
        Else
            Dim searchOpt As SearchOption = SearchOption.TopDirectoryOnly
            If subFolders Then
                searchOpt = SearchOption.AllDirectories
            End If
            Dim famPaths As New List(Of String)
            For Each fam As Family In fams
                ' Only the first file found is used, so with subFolders on, a duplicate name in
                ' another subfolder may be the one loaded.
                Dim files As FileInfo() = findfiles(libPath, fam.Name & ".rfa", searchOpt, True, False)
                If files Is Nothing OrElse files.Count() = 0 Then
                    ' Missing library files are reported only for explicitly requested families;
                    ' in whole-document mode families with no library file are skipped silently.
                    If famsList IsNot Nothing Then
                        ret = ret & "Family not found{" & fam.Name & "}"
                    End If
                Else
                    famPaths.Add(files(0).FullName)
                End If
            Next
            Dim trans As New Transaction(localdoc, "UpdateFamilies")
            Dim started As Boolean = Not localdoc.IsModifiable
            If Not localdoc.IsModifiable Then
                trans.Start()
                started = True
            End If
            Try
                ret &= loadFams(localdoc, famPaths, OverWritePars, True)
                If started Then
                    trans.Commit()
                End If
            Finally
                ' Dispose rolls back a transaction that was started and not committed.
                trans.Dispose()
            End Try
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Loads each path in turn and appends one status entry per path, so the result always has one
    ''' entry for every input path.
    ''' </summary>
    Public Shared Function loadFams(localdoc As Document, paths As List(Of String), Optional OverWritePars As Boolean = False, Optional loadOverExisting As Boolean = True) As String
        Dim loadedFam As Family = Nothing
        Dim ret As String = ""
        Dim loaded As Boolean = False
        For Each famPath As String In paths
            If File.Exists(famPath) Then
                ' When loadOverExisting is False, a family whose name (derived from the file path)
                ' already exists in the document is left untouched and reported as already loaded.
                If Not loadOverExisting And getFamilybyName(getFileNameOrPath(famPath, False, True), localdoc) IsNot Nothing Then
                    ret = ret & "Family already loaded{" & getFileNameOrPath(famPath, False, True) & "}"
                Else
                    ' OverWritePars selects the load-options object that answers the API's
                    ' questions about an existing family and its parameter values.
                    If OverWritePars Then
                        Dim overwriteOpts As New ArFamilyLoadOptionsOverwritePars()
                        loaded = localdoc.LoadFamily(famPath, overwriteOpts, loadedFam)
                    Else
                        Dim noOverwriteOpts As New ArFamilyLoadOptionsNoOverwrite()
                        loaded = localdoc.LoadFamily(famPath, noOverwriteOpts, loadedFam)
                    End If
                    If loaded Then
                        ret = ret & "Loaded{" & famPath & "}"
                    Else
                        ' A False return covers both a failed load and one the API decided was not
                        ' needed, so the two cases share one message.
                        ret = ret & "Load Failed or Not Necessary{" & famPath & "}"
                    End If
                End If
            Else
                ret = ret & "File not found{" & famPath & "}"
            End If
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Runs, in this fixed order, an optional purge, project-information parameter updates, view
    ''' deletion and family deletion, and returns the collected status entries; linked documents are
    ''' refused.
    ''' </summary>
    Public Shared Function processDeletion(doc As Document, deleteviewsStr As String, deletefamily As List(Of String), excludeViews As String, Optional parList As List(Of myParameterUpdaterClass) = Nothing, Optional purgeFile As Boolean = False) As String
        Dim ret As String
        Dim info As String = ""
        If doc.IsLinked Then
            info = info & "Unable to process linked document{" & doc.PathName & "}"
            ret = info
        Else
            If purgeFile Then
                Dim purgeCount As Integer = 0
                Dim purgeMsg As String = ""
                ' Only the count returned by purgeAll goes into the status; purgeCount and
                ' purgeMsg are not reported.
                Dim purged As Integer = autopurge.purgeAll(doc, True, purgeCount, purgeMsg)
                info = info & "Information{Purged Elements{" & CStr(purged) & "}"
            End If
            If parList IsNot Nothing Then
                Using parTrans As New Transaction(doc, "Update Pars")
                    Dim started As Boolean = False
                    If Not doc.IsModifiable Then
                        parTrans.Start()
                        started = True
                    End If
                    Dim projApp As Autodesk.Revit.ApplicationServices.Application = Nothing
                    Dim projInfo As Element = GetProjectInfoElem(doc, projApp)
                    For i As Integer = 0 To parList.Count - 1
                        Dim parName As String = parList(i).Name
                        Dim parValue As String = parList(i).ValueStr
                        Dim operation As String = parList(i).Operation.ToLower()
                        Dim parChanged As Boolean = False
                        ' Reads the current value of the parameter without setting it; an empty or
                        ' whitespace value is treated as "" so the length and append logic below
                        ' work.
                        Dim currentVal As String = GetSetParVal(projInfo, parName, "NotSet", False, Nothing, False, Nothing, False, -1, parChanged, False, Nothing, False, False)
                        If String.IsNullOrWhiteSpace(currentVal) Then
                            currentVal = ""
                        End If
                        Dim newVal As String = ""
                        ' ToLower makes the operation check case-insensitive, since Equals ignores
                        ' Option Compare Text.
                        If operation.Equals("math") Then
                            ' For "math" the angle brackets are stripped before evaluation, then
                            ' the result is padded to the current value's length, so a number can
                            ' keep the width of the value it replaces.
                            newVal = ImportExportFormatted.complexMath(projInfo, parValue.Replace("<", "").Replace(">", ""))
                            newVal = padStrNum(newVal, currentVal.Length)
                        Else
                            parChanged = False
                            newVal = generateParameterisedName(projInfo, parValue, False, parChanged)
                            If Not String.IsNullOrWhiteSpace(parValue) Then
                                ' A leading "&" appends the new text to the current value: if the
                                ' current value is "A1" and the generated text is "&-B", the new
                                ' value becomes "A1-B".
                                If parValue(0) = "&" Then
                                    newVal = currentVal & newVal.Replace("&", "")
                                End If
                                ' A trailing "&" prepends instead: generated text "X&" with
                                ' current "A1" gives "XA1"; if both ends carry "&", both rules
                                ' apply in turn.
                                If ExtensionsModule.myLastChar(parValue) = "&" Then
                                    newVal = newVal.Replace("&", "") & currentVal
                                End If
                            End If
                        End If
                        Dim updated As Boolean = False
                        Dim setResult As String = GetSetParVal(projInfo, parName, newVal, False, doc, False, Nothing, False, -1, updated, False, Nothing, False, False)
                        ' Not updated and a read-back that differs from the new value counts as a
                        ' failure; not updated but equal means the parameter already held that
                        ' value.
                        If updated Then
                            info = info & "Information{Updated Parameter{" & parName & "{" & newVal & "}"
                        ElseIf setResult <> newVal Then
                            info = info & "Information{Parameter Update FAILED{" & parName & "{" & newVal & "}"
                        Else
                            info = info & "Information{Parameter Up to date{" & parName & "{" & newVal & "}"
                        End If
                    Next
                    If started Then
                        parTrans.Commit()
                    End If
                End Using
            End If
            If Not String.IsNullOrWhiteSpace(deleteviewsStr) Then
                ' Because of Option Compare Text the keywords match in any letter case; any other
                ' value deletes no views, and the text returned by deleteViews is discarded here.
                Select Case deleteviewsStr
                    Case "all"
                        deleteViews(sheetSelection.All, doc, excludeViews)
                    Case "unplaced"
                        deleteViews(sheetSelection.Unplaced, doc, excludeViews)
                    Case "sheets"
                        deleteViews(sheetSelection.Sheets, doc, excludeViews)
                End Select
            End If
            If deletefamily IsNot Nothing AndAlso deletefamily.Count > 0 Then
                Dim fams As List(Of Family) = getFamilies(doc, False)
                Dim famIds As New List(Of ElementId)
                For Each famName As String In deletefamily
                    Dim matches As IEnumerable(Of Family) = Nothing
                    ' Names containing "*" or "?" are matched as Like patterns, so "Old*" removes
                    ' every family whose name starts with "old" in any case; other names must
                    ' match exactly, still ignoring case.
                    If famName.Contains("*") Or famName.Contains("?") Then
                        matches = fams.Where(Function(f) f.Name Like famName)
                    Else
                        matches = fams.Where(Function(f) f.Name = famName)
                    End If
                    If matches IsNot Nothing Then
                        For Each fam As Family In matches
                            famIds.Add(fam.Id)
                        Next
                    End If
                Next
                ' Family deletion always opens its own transaction, unlike the other steps, which
                ' reuse an open one.
                Dim delTrans As New Transaction(doc, "DeleteFamilies")
                delTrans.Start()
                doc.Delete(famIds)
                delTrans.Commit()
            End If
            ret = info
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Deletes views chosen by ss, except those matched by the semicolon-separated Like patterns in
    ''' excludeViews, and returns error lines, a blank line, then one "ViewType,Name" line per
    ''' deleted view.
    ''' </summary>
    Public Shared Function deleteViews(ss As sheetSelection, localDoc As Document, Optional excludeViews As String = Nothing) As String
        Dim errors As String = Nothing
        Dim viewCount As Integer = 0
        Dim viewName As String = ""
        Dim deleted As String = ""
        Dim viewTypeStr As String = ""
        ' As elsewhere, a transaction is started only when none is already open, and it is
        ' committed only if it was started here.
        Dim started As Boolean = Not localDoc.IsModifiable
        Dim trans As New Transaction(localDoc, "DeleteViews")
        If started Then
            trans.Start()
        End If
        Dim sheets As List(Of Element) = CType(New FilteredElementCollector(localDoc).OfClass(GetType(ViewSheet)).ToElements(), List(Of Element))
        Dim placedLegends As New List(Of ElementId)
        Dim vt As ViewType
        ' Collects every legend placed on any sheet; the same legend can sit on several sheets, so
        ' each id is stored once.
        For Each sheet As ViewSheet In sheets
            Dim placed As ISet(Of ElementId) = sheet.GetAllPlacedViews()
            For Each placedId As ElementId In placed
                Dim placedView As View = CType(localDoc.GetElement(placedId), View)
                vt = placedView.ViewType
                If vt.Equals(ViewType.Legend) AndAlso Not placedLegends.Contains(placedView.Id) Then
                    placedLegends.Add(placedView.Id)
                End If
            Next
        Next
        ' Schedules count as placed when any schedule instance on a sheet refers to them.
        Dim schedInstances As List(Of Element) = CType(New FilteredElementCollector(localDoc).OfClass(GetType(ScheduleSheetInstance)).ToElements(), List(Of Element))
        Dim placedSchedules As New List(Of ElementId)
        For Each schedInstance As ScheduleSheetInstance In schedInstances
            placedSchedules.Add(schedInstance.ScheduleId)
        Next
        Dim views As List(Of Element) = CType(New FilteredElementCollector(localDoc).OfClass(GetType(View)).ToElements(), List(Of Element))
        Dim toDelete As New List(Of ElementId)
        For Each vw As View In views
            ' These two browser views are never deleted, and the document's current active view is
            ' skipped because it cannot be deleted while open.
            If vw.Name <> "System Browser" AndAlso vw.Name <> "Project View" Then
                If MYactiveDoc.doc.ActiveView Is Nothing OrElse Not vw.Id = MYactiveDoc.doc.ActiveView.Id Then
                    viewName = vw.Name
                    vt = vw.ViewType
                    viewTypeStr = vt.ToString()
                    ' Views on worksets that can't be edited are reported and left alone rather
                    ' than failing the whole deletion.
                    If Not getWSIsEditable(vw.WorksetId, Nothing) Then
                        errors = errors & "View " & vw.Name & " is currently not editable. Current owner is " & CStr(getWSIsEditable(vw.WorksetId, Nothing)) & vbCrLf
                    Else
                        Dim include As Boolean = False
                        If ss.Equals(sheetSelection.All) Then
                            include = True
                        ElseIf ss.Equals(sheetSelection.Unplaced) And viewTypeStr <> ViewType.DrawingSheet.ToString() Then
                            If viewTypeStr = ViewType.Legend.ToString() Then
                                If Not placedLegends.Contains(vw.Id) Then
                                    include = True
                                End If
                            ElseIf viewTypeStr = ViewType.Schedule.ToString() Then
                                If Not placedSchedules.Contains(vw.Id) Then
                                    include = True
                                End If
                            Else
                                Dim parFound As Boolean = False
                                ' Any other view counts as unplaced when its "Sheet Name"
                                ' parameter is empty and its "Dependency" value does not contain
                                ' "primary", so primary views with dependents are kept.
                                Dim sheetName As String = GetSetParVal(vw, "Sheet Name", "NotSet", False, Nothing, False, Nothing, False, -1, parFound, False, Nothing, False, False)
                                If sheetName.ToString().Length < 1 Then
                                    parFound = False
                                    Dim dependency As String = GetSetParVal(vw, "Dependency", "NotSet", False, Nothing, False, Nothing, False, -1, parFound, False, Nothing, False, False)
                                    If Not dependency.ToLower().Contains("primary") Then
                                        include = True
                                    End If
                                End If
                            End If
                        ElseIf ss.Equals(sheetSelection.Sheets) And vw.ViewType.Equals(ViewType.DrawingSheet) Then
                            include = True
                        End If
                        Dim excluded As Boolean = False
                        If excludeViews IsNot Nothing Then
                            ' Exclusions are Like patterns compared without case, e.g.
                            ' "Level*;Site" protects "Level 1" and "site"; an exclusion overrides
                            ' every selection rule.
                            Dim exclusions As String() = excludeViews.Split(";"c)
                            If exclusions IsNot Nothing Then
                                For j As Integer = 0 To exclusions.GetUpperBound(0)
                                    If viewName Like exclusions(j) Then
                                        excluded = True
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                        If Not excluded Then
                            If include Then
                                If Not toDelete.Contains(vw.Id) Then
                                    toDelete.Add(vw.Id)
                                End If
                                viewCount += 1
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' Deletion happens after selection so the view collection is not changed while it is being
        ' walked.
        For Each delId As ElementId In toDelete
            Try
                ' viewName is first set to the id text so that an error message still identifies
                ' the view if the lookup fails; deleting a view also removes elements that depend
                ' on it, so a later id may already be gone and fall into the Catch.
                viewName = delId.ToString()
                Dim delView As View = CType(localDoc.GetElement(delId), View)
                viewName = delView.Name
                vt = delView.ViewType
                viewTypeStr = vt.ToString()
                localDoc.Delete(delId)
                deleted = deleted & viewTypeStr & "," & viewName & vbCrLf
            Catch ex As Exception
                errors = errors & "Unable to delete view " & viewName & vbCrLf
            End Try
        Next
        If started Then
            trans.Commit()
        End If
        Return errors & vbCrLf & deleted
    End Function

    ''' <summary>
    ''' Logs the given text with the working-set size of the first process named "Revit" and the
    ''' change since the previous call, as "text,bytes,delta".
    ''' </summary>
    Public Shared Function logP(p As Process, str As String) As Object
        Dim mem As Long = Process.GetProcessesByName("Revit")(0).WorkingSet64
        writelog(str & "," & CStr(mem) & "," & CStr(mem - lastmem), "", False, False, False, False, False, False)
        lastmem = mem
        Return Nothing
    End Function


End Class
