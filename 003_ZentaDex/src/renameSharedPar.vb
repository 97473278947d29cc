' Renames shared parameters in the active Revit document so their names match the current shared
' parameter file, pairing each project SharedParameterElement with a file definition of the same
' GUID but a different name. Execute checks the settings, optionally writes a suffixed copy of the
' file, calls main, then restores the original file. In a project, main edits every family that
' uses an old name, saves and reloads it under a temporary name, and swaps instances onto it. It
' also snapshots and rebuilds project parameter values and schedule fields, with every step inside
' one TransactionGroup that is rolled back when Abort is set. resolveAllPars and
' changeParameterGroup do the per-family rename through FamilyManager.ReplaceParameter.
Imports System.Windows.Forms
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes

''' <summary>
''' Manual transaction mode means Revit opens no transaction for the command, so every model change
''' here must sit inside transStart/transStop pairs, explicit Transactions or the TransactionGroup
''' in main.
''' </summary>
<Transaction(TransactionMode.Manual)> <Journaling(JournalingMode.UsingCommandData)>
Public Class renameSharedPar
    Implements IExternalCommand

    ''' <summary>
    ''' Set from the command data on every run; being Shared, it keeps the application of the most
    ''' recent run.
    ''' </summary>
    Private Shared uiapp As UIApplication
    ''' <summary>
    ''' Appended to new names in trial mode. main also compares project names with this suffix
    ''' passed through trimEnd, so a parameter already carrying it is not reported as a conflict
    ''' again.
    ''' </summary>
    Const trialAddon As String = "-ZentaDex"

    ''' <summary>
    ''' Order of work: license check, validate and record the shared parameter file, confirm with
    ''' the user, build the trial copy if needed, run main, restore the original file, close any
    ''' open transaction. A No answer or a failed check ends the command before anything is changed.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim app As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        uiapp = commandData.Application
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        myDocInit(commandData)

        timedLicenseCheck.regularCheckLicense()

        ' The path Revit uses now. main and resolveAllPars switch Revit to other files, so this
        ' value is what setSharedParameterFile puts back after main returns.
        Dim oriSPFile As String = doc.Application.SharedParametersFilename
        Dim trialSPFile As String = ""
        ' A name containing temppars.txt means Revit still points at the trial copy this command
        ' writes. getSetStrVar is called with key "renSP", and if oriSPFile still names the
        ' temporary file afterwards the command stops, so the copy is never used as the source.
        If oriSPFile.Contains("temppars.txt") Then
            getSetStrVar("renSP", oriSPFile, "SP File", False, "", False, Nothing)
            If oriSPFile.Contains("temppars") Then
                MsgBox("Shared Pars File is set to the temporary SharedPars File. Please correct.")
                Exit Function
            End If
        End If
        ' The question shows the file path after two line breaks so the user can check which file
        ' drives the renaming.
        If vbYes = MsgBox("Sync parameter names to those in shared parameter file?" & myRepeat(vbCrLf, 2) & oriSPFile, MsgBoxStyle.YesNo) Then
            ' Stores the path under the same "renSP" key read above, which is how a later run can
            ' get back to the real file.
            getSetStrVar("renSP", oriSPFile, "SP File", True, oriSPFile, False, Nothing)
            If Not String.IsNullOrEmpty(oriSPFile) Then
                ' At authlevel 4 the branch is empty and trialSPFile stays "", so main uses the
                ' names in the file as written. Any other level builds the suffixed copy.
                If Command.authlevel = 4 Then
                Else
                    MsgBox("Trial software. '-ZentaDex' will be added to all new parameter names.")
                    Dim lOutLines As New List(Of String)
                    ' The whole file is read as lines. The suffixing below works on the
                    ' tab-separated fields of each line.
                    Dim inlines As String() = textFileReadLines(oriSPFile, False)
                    ' Lines up to and including the "*PARAM" header are copied unchanged. Every
                    ' later line gets trialAddon on its third tab field (the name), so "PARAM guid
                    ' Width ..." becomes "Width-ZentaDex". Each such line needs at least three
                    ' tab-separated fields.
                    For i = 0 To inlines.GetUpperBound(0)
                        ' The current line is copied before the header test, so the "*PARAM"
                        ' header line itself appears once in the output, unchanged.
                        lOutLines.Add(inlines(i))
                        If inlines(i).Contains("*PARAM") Then
                            ' The inner loop handles every remaining line, and the Exit For below
                            ' ends the outer loop. A file with no "*PARAM" line is therefore
                            ' copied unchanged.
                            For j = i + 1 To inlines.GetUpperBound(0)
                                Dim strings As String() = inlines(j).Split(vbTab)
                                ' The Contains test keeps a name that already has the suffix from
                                ' getting it twice, so "Width-ZentaDex" stays as it is.
                                If Not strings(2).Contains(trialAddon) Then strings(2) = strings(2) & trialAddon
                                Dim outStr As String = arrayToString(strings, vbTab, False)
                                lOutLines.Add(outStr)
                            Next
                            Exit For
                        End If
                    Next
                    ' Uses the same temppars.txt name that Execute tests for on entry, which is
                    ' how a run left pointing at this copy is detected.
                    trialSPFile = Command.artemp & "temppars.txt"
                    textFileWrite(trialSPFile, lOutLines.ToArray, False, False, False, False)
                End If
            Else
                MsgBox("This command requires you have a Shared Parameter File set.")
                Exit Function
            End If
            ' Abort is cleared before and after main. main reads it at every stage and sets it on
            ' any exception.
            Abort = False
            ' main uses trialSPFile only when conflicts exist. An empty value means the original
            ' names are used.
            main(oriSPFile, trialSPFile)
            Abort = False
            ' Runs whether main succeeded or rolled back, because main and resolveAllPars leave
            ' Revit pointing at whichever file they set last.
            setSharedParameterFile(oriSPFile)
            ' Closes any transaction main left open on an early exit.
            transStop(False, False, False)
        End If
    End Function

    ''' <summary>
    ''' Snapshots every schedule field bound to a SharedParameterElement: its index, field type,
    ''' formatting, heading and layout settings, plus encoded copies of any filters and sort groups
    ''' that use it. main calls this before the elements are deleted so setParsUsedinScheds can
    ''' rebuild each field under its new name. Returns an empty list when no schedule has such
    ''' fields.
    ''' </summary>
    Public Shared Function getParsUsedinSched() As List(Of mySchedFix)
        Dim SchedSfixes As New List(Of mySchedFix)

        Dim schedules = getSchedules(Nothing, Nothing, False)
        Dim mylog As String = ""
        For Each Schedule As ViewSchedule In schedules
            Dim schedDef As ScheduleDefinition = Schedule.Definition
            Dim iCount = schedDef.GetFieldCount
            For i = 0 To iCount - 1
                Dim myscheduleField As ScheduleField = schedDef.GetField(i)
                Dim item As Element = Nothing
                ' Built-in parameters have negative ids, so no element is found for them. The id
                ' test below excludes them before the type test is trusted.
                item = myGetElement(myscheduleField.ParameterId, Nothing)
                Dim schedDfD As ScheduleDefinition = myscheduleField.Definition

                ' Only positive ids bound to a SharedParameterElement are recorded. Built-in
                ' fields (negative ids) and non-parameter fields such as counts are skipped.
                If myscheduleField.ParameterId.IntegerValue > 0 AndAlso TypeOf (item) Is SharedParameterElement Then
                    Dim newschedFix As New mySchedFix
                    newschedFix.View = Schedule
                    newschedFix.ParName = item.Name
                    ' The field position is stored so the replacement can be inserted at the same
                    ' column. It is also later used to look up the new field's id.
                    newschedFix.ParIndex = i

                    newschedFix.SchedFieldType = myscheduleField.FieldType
                    newschedFix.SchedField = myscheduleField

                    newschedFix.FormatOptions = myscheduleField.GetFormatOptions
                    newschedFix.TableCellStyle = myscheduleField.GetStyle

                    newschedFix.ColumnHeading = myscheduleField.ColumnHeading
                    newschedFix.DisplayType = myscheduleField.DisplayType
                    newschedFix.GridColumnWidth = myscheduleField.GridColumnWidth
                    newschedFix.HeadingOrientation = myscheduleField.HeadingOrientation
                    newschedFix.HorizontalAlignment = myscheduleField.HorizontalAlignment
                    newschedFix.IsHidden = myscheduleField.IsHidden
                    newschedFix.PercentageBy = myscheduleField.PercentageBy
                    newschedFix.PercentageOf = myscheduleField.PercentageOf
                    newschedFix.SheetColumnWidth = myscheduleField.SheetColumnWidth
                    newschedFix.TotalbyAssemblyType = myscheduleField.TotalByAssemblyType
                    ' All filters of the schedule are scanned, and a filter belongs to this field
                    ' when its own field has the same ParameterId.
                    Dim schedfilters As List(Of ScheduleFilter) = schedDfD.GetFilters

                    For iFilt = 0 To schedfilters.Count - 1
                        Dim currFilt As ScheduleFilter = schedfilters(iFilt)
                        Dim fieldID As ScheduleFieldId = currFilt.FieldId

                        If schedDfD.GetField(fieldID).ParameterId.IntegerValue = myscheduleField.ParameterId.IntegerValue Then
                            newschedFix.isUsedasFilter = True
                            ' Stored as the filter position followed by myAsString output. It is
                            ' read back split on commas as position, filter type name, value kind
                            ' and value, with the value taken as everything after the third comma.
                            newschedFix.FilterString.Add(iFilt.ToString & "," & myAsString(currFilt))
                        End If
                    Next

                    Dim schedSortGroup As List(Of ScheduleSortGroupField) = schedDfD.GetSortGroupFields()
                    For iSort = 0 To schedSortGroup.Count - 1
                        Dim currSG As ScheduleSortGroupField = schedSortGroup(iSort)
                        Dim fieldID As ScheduleFieldId = currSG.FieldId
                        If schedDfD.GetField(fieldID).ParameterId.IntegerValue = myscheduleField.ParameterId.IntegerValue Then
                            newschedFix.isUsedforSorting = True
                            ' Replace inserts the sort position and a comma after every "}". With
                            ' iSort = 2, "...}..." becomes "...}2,...", so setParsUsedinScheds,
                            ' splitting on "}" and then ",", reads the position as element 0 of
                            ' the second part.
                            newschedFix.SortingString.Add(myAsString(currSG).Replace("}", "}" & iSort.ToString & ","))
                        End If
                    Next
                    SchedSfixes.Add(newschedFix)
                    mylog &= item.Name & vbCrLf
                End If
            Next
        Next
        Return SchedSfixes
    End Function

    ''' <summary>
    ''' Runs in two passes. First, each fix inserts a field for the new shared parameter at its old
    ''' index and copies the saved settings onto it. Then, per fix, the saved filter and sort
    ''' strings are decoded and re-added. Each fix needs NewParName set and a SharedParameterElement
    ''' of that name present; otherwise First throws, which main's Try turns into Abort and a
    ''' rollback.
    ''' </summary>
    Public Shared Function setParsUsedinScheds(fixes As List(Of mySchedFix))
        transStart("Fix Schedules", False)
        For Each fix As mySchedFix In fixes
            Dim schedDfD As ScheduleDefinition = fix.View.Definition
            ' Takes the first element whose name matches. Names alone identify the new parameter
            ' here, not GUIDs.
            Dim myNewSharedDef As SharedParameterElement = getallSharedparameterelements(fix.NewParName, Nothing).First
            ' Same field type as before, but pointing at the new parameter's id, so the column
            ' keeps its role while reading the renamed parameter.
            Dim myschedableField As SchedulableField = New SchedulableField() With {.FieldType = fix.SchedFieldType, .ParameterId = myNewSharedDef.Id}
            Dim myscheduleField As ScheduleField = schedDfD.InsertField(myschedableField, fix.ParIndex)

            Dim schedfild As ScheduleField = fix.SchedField
            myscheduleField.SetFormatOptions(fix.FormatOptions)
            myscheduleField.SetStyle(fix.TableCellStyle)
            ' A custom heading is kept. A heading that equalled the old name follows the rename,
            ' so heading "Width" with ParName "Width" becomes the new name.
            If Not fix.ParName = fix.ColumnHeading Then
                myscheduleField.ColumnHeading = fix.ColumnHeading
            Else
                myscheduleField.ColumnHeading = fix.NewParName
            End If
            ' Exceptions from these setters are swallowed, leaving the inserted field's own
            ' default for that property.
            Try
                myscheduleField.DisplayType = fix.DisplayType
            Catch ex As Exception

            End Try
            myscheduleField.GridColumnWidth = fix.GridColumnWidth
            myscheduleField.HeadingOrientation = fix.HeadingOrientation
            myscheduleField.HorizontalAlignment = fix.HorizontalAlignment
            myscheduleField.IsHidden = fix.IsHidden

            Try
                myscheduleField.PercentageBy = fix.PercentageBy
            Catch ex As Exception
            End Try
            Try
                myscheduleField.PercentageOf = fix.PercentageOf
            Catch ex As Exception
            End Try
            myscheduleField.SheetColumnWidth = fix.SheetColumnWidth
            Try
                ' TotalByAssemblyType is only assigned when the field reports it can take it.
                If myscheduleField.CanTotalByAssemblyType Then myscheduleField.TotalByAssemblyType = fix.TotalbyAssemblyType
            Catch ex As Exception
            End Try

        Next
        ' Field insertion is closed off before any filter or sort is added, each of those getting
        ' its own transaction below.
        transStop(True, False, False)

        For Each fix As mySchedFix In fixes

            Dim schedDfD As ScheduleDefinition = fix.View.Definition
            For Each filterString In fix.FilterString
                If Not String.IsNullOrEmpty(filterString) Then
                    ' Relies on the new field sitting at ParIndex, where InsertField put it in the
                    ' first pass.
                    Dim fieldID As ScheduleFieldId = schedDfD.GetFieldId(fix.ParIndex)
                    ' The limit of 4 keeps commas inside a string filter value intact in the last
                    ' element.
                    Dim dstrings As String() = filterString.Split(New Char() {","c}, 4)

                    ' The stored filter type is matched by enum name. When no name matches, Equal
                    ' is used.
                    Dim dArr() As ScheduleFilterType = [Enum].GetValues(GetType(ScheduleFilterType))
                    transStart("Add Filter", False)
                    Dim type As ScheduleFilterType = ScheduleFilterType.Equal
                    For Each val As ScheduleFilterType In dArr
                        Try
                            If [Enum].GetName(GetType(ScheduleFilterType), val) = dstrings(1) Then
                                type = val
                                Exit For
                            End If
                        Catch ex As Exception
                        End Try
                    Next

                    ' The value kinds double, string, integer and elementid carry a value; other filters have none.
                    Dim myFilter As ScheduleFilter
                    ' A missing third element gives "", so a filter saved without a value kind
                    ' becomes a value-less filter. The four value kinds need the value in element
                    ' 3.
                    Select Case If(dstrings.Length > 2, dstrings(2), "").ToLower
                        Case "double"
                            myFilter = New ScheduleFilter(fieldID, type, CDbl(dstrings(3)))
                        Case "string"
                            myFilter = New ScheduleFilter(fieldID, type, dstrings(3))
                        Case "integer"
                            myFilter = New ScheduleFilter(fieldID, type, CInt(dstrings(3)))
                        Case "elementid"
                            myFilter = New ScheduleFilter(fieldID, type, New ElementId(myStringasInteger(dstrings(3))))
                        Case Else
                            myFilter = New ScheduleFilter(fieldID, type)
                    End Select
                    ' The saved position is tried first. If InsertFilter throws, for example
                    ' because the schedule now has fewer filters than that index, the filter is
                    ' appended instead.
                    Dim iNosort As Integer = myStringasInteger(dstrings(0))
                    Try
                        schedDfD.InsertFilter(myFilter, iNosort)
                    Catch ex As Exception
                        schedDfD.AddFilter(myFilter)
                    End Try
                    transStop(True, False, False)
                End If
            Next
            For Each sortString In fix.SortingString
                If Not String.IsNullOrEmpty(sortString) Then
                    Dim oldSortGroup As ScheduleSortGroupField = fix.ScheduleSortGroupField
                    Dim schedSortGroup As ScheduleSortGroupField

                    Dim fieldID As ScheduleFieldId = schedDfD.GetFieldId(fix.ParIndex)
                    ' After the split, mysort2 holds the position at 0, the flags for blank line,
                    ' footer, footer count, footer title and header at 1 to 5, with "-" meaning
                    ' off, and the sort order text at 6.
                    Dim sstrings As String() = sortString.Split("}")
                    Dim mysort1 As String() = sstrings(0).Split(",")
                    Dim mysort2 As String() = sstrings(1).Split(",")
                    transStart("Add Sorting", False)
                    Dim substr As Integer
                    Select Case mysort2(6).ToString.ToLower
                        Case "ascending"
                            schedSortGroup = New ScheduleSortGroupField(fieldID, ScheduleSortOrder.Ascending)
                        Case "descending"
                            schedSortGroup = New ScheduleSortGroupField(fieldID, ScheduleSortOrder.Descending)
                    End Select
                    ' A new ScheduleSortGroupField starts with these flags off, so only values
                    ' other than "-" need setting.
                    If Not mysort2(1) = "-" Then
                        schedSortGroup.ShowBlankLine = True
                    End If
                    If Not mysort2(2) = "-" Then
                        schedSortGroup.ShowFooter = True
                    End If
                    If Not mysort2(3) = "-" Then
                        schedSortGroup.ShowFooterCount = True
                    End If
                    If Not mysort2(4) = "-" Then
                        schedSortGroup.ShowFooterTitle = True
                    End If
                    If Not mysort2(5) = "-" Then
                        schedSortGroup.ShowHeader = True
                    End If
                    substr = myStringasInteger(mysort2(0))

                    ' As with filters, the original position is tried first, with a fallback to
                    ' appending at the end.
                    Try
                        schedDfD.InsertSortGroupField(schedSortGroup, substr)
                    Catch ex As Exception
                        schedDfD.AddSortGroupField(schedSortGroup)
                    End Try
                    transStop(True, False, False)
                End If
            Next
        Next
        transStop(True, False, False)
    End Function
    ''' <summary>
    ''' Runs the sync in stages, each marked by a progress label and an Abort check that jumps to
    ''' finishSync. In a family document only resolveAllPars runs. In a project the order matters:
    ''' values are read before the SharedParameterElements are deleted, families are saved as temp
    ''' files before being loaded, instances are swapped before old families are deleted, and
    ''' schedules are rebuilt last. All work sits in one TransactionGroup, assimilated at the end or
    ''' rolled back when Abort is set.
    ''' </summary>
    Public Shared Sub main(oriSPFile As String, trialSPFile As String)

        Dim doc As Document = MYactiveDoc.doc
        Dim logstring As String = "Processing{" & doc.Title & "}"
        ' Without an active shared parameter file there are no definitions to compare against, so
        ' the method returns before the group starts.
        Dim myDefFile As DefinitionFile = getSharedParsFile(Nothing, False)
        If myDefFile Is Nothing Then
            MsgBox("No 'Shared Parameters Definition' file is active. Rectify and try again.")
            Exit Sub
        End If
        Dim oriDefFile As String = myDefFile.Filename
        Dim parDefs As List(Of Definition) = parameterRenamer.getAllSharedParameterDefinitionsFromCurrentSharedParFile()
        Dim allSpes As List(Of SharedParameterElement) = getallSharedparameterelements("", Nothing)
        Dim flist As New List(Of Family)
        ' Stages update this form's label, then call Application.DoEvents so it repaints and Abort
        ' can change before it is tested.
        Dim pBar As ProgressForm = Utils.progressBar(8, "Sync Progress", True)
        pBar.label.Text = "Checking for conflicts"
        myPerformStep(pBar.pBar)

        ' Every transaction opened below belongs to this group, so the whole sync becomes one undo
        ' step or is rolled back as a unit.
        Dim tg As New TransactionGroup(doc, "Parameter Sync")
        tg.Start()
        Try
        Dim confs As New List(Of mySPConf)
        ' A conflict is a project SharedParameterElement with the same GUID as a file definition
        ' but a different name. For example, file "Width" and project "Wdth" with equal GUIDs give
        ' oldName "Wdth" and newName "Width". A project name that matches once trimEnd strips
        ' trialAddon from the file name is not a conflict.
        For Each parDef As Definition In parDefs
            Dim pDef As ExternalDefinition = TryCast(parDef, ExternalDefinition)
            Dim guid As String
            If Not pDef.GUID.ToString Is Nothing Then
                guid = pDef.GUID.ToString
                For Each pspec As SharedParameterElement In allSpes
                    If pspec.GuidValue.ToString = guid Then
                        If Not pspec.Name = pDef.Name AndAlso Not pspec.Name = trimEnd(pDef.Name, trialAddon) Then
                            Dim tempConf As New mySPConf
                            tempConf.GUIDStr = guid
                            tempConf.newName = pDef.Name
                            tempConf.oldName = pspec.Name
                            tempConf.SPEId = pspec.Id
                            confs.Add(tempConf)
                            logstring &= "Old Name:" & pspec.Name & "{Resolved To:" & pDef.Name & "}"
                        End If
                    End If
                Next
            End If
        Next
        ' With no conflicts only the log line is added, and the group is still assimilated at the
        ' end.
        If confs.Count = 0 Then
            logstring &= "No conflicting parameters found"
        Else
            ' In trial mode Revit is switched to the suffixed copy and every newName gets the
            ' suffix, so lookups by new name later find the definitions in that copy. oriDefFile
            ' follows so resolveAllPars also uses it.
            If Not String.IsNullOrEmpty(trialSPFile) Then
                setSharedParameterFile(trialSPFile)
                For Each conf As mySPConf In confs
                    conf.newName &= trialAddon
                Next
                oriDefFile = trialSPFile
            End If
            ' When the active document is itself a family, its parameters are renamed in place
            ' with no save, reload or instance swap.
            If doc.IsFamilyDocument Then
                pBar.label.Text = "Resolving Open Family"
                myPerformStep(pBar.pBar)
                Application.DoEvents()
                If Abort Then GoTo finishSync

                Dim failedresolve As Boolean = False
                Dim logfileReport As New List(Of myResolvedPars)
                Dim res As Boolean = resolveAllPars(doc, oriDefFile, confs, ProcessFiles.myParameterSort.ByList, CheckState.Unchecked, failedresolve, logfileReport)

                Dim tagfamfail As Boolean = False
                ' In a tag family, a SharedParameterElement still carrying an old name is reported
                ' for manual fixing. The check runs only when the project list from before was
                ' non-empty.
                If doc.OwnerFamily.FamilyCategory.IsTagCategory AndAlso allSpes.Count > 0 Then

                    Dim docSpes As List(Of SharedParameterElement) = getallSharedparameterelements("", doc)
                    For Each conf As mySPConf In confs
                        For Each spe As SharedParameterElement In docSpes
                            If conf.oldName = spe.Name Then
                                MsgBox("Tag Family uses '" & conf.oldName & "'. Requires manual rectification.")
                                tagfamfail = True
                            End If
                        Next
                    Next
                End If
                If tagfamfail Then
                    MsgBox("Unable to sync parameters in a tag family")
                ElseIf res = True And failedresolve = False Then
                    MsgBox("Resolved Parameters")
                Else
                    MsgBox("Nothing To Do")
                End If
            Else
                pBar.label.Text = "Checking Families for Parameter Conflicts"
                myPerformStep(pBar.pBar)
                Application.DoEvents()
                If Abort Then GoTo finishSync

                logstring &= "Searching Families for Conflicting Parameters}"
                ' Collects family parameters across the project. Only those whose name equals a
                ' conflict's oldName are kept in parametersFiltered and logged with their family
                ' and type/instance kind.
                Dim parameters As List(Of projParClass) = parameterRenamer.getfamilyPars(Nothing, "{", "}", Nothing, False, False, Nothing, False)
                Dim parametersFiltered As New List(Of projParClass)
                Dim str As String = ""
                For Each param As projParClass In parameters
                    Dim sname As String = param.Name
                    For Each conf As mySPConf In confs
                        If conf.oldName = sname Then
                            parametersFiltered.Add(param)
                            Dim tistring As String = "Instance"
                            If param.isType Then tistring = "Type"
                            str &= param.Name & "{Used Family:" & param.Family.Name & "{" & tistring & "}"
                        End If
                    Next
                Next
                If String.IsNullOrEmpty(str) Then str = "No Conflicting parameters found in families}"
                logstring &= str

                Dim tempFolder As String = Command.artemp
                Dim resolvedFamilies As New List(Of projParClass)
                Dim myRepFamilies As New List(Of myRepFams)
                Dim oildvals As New List(Of idAndVal)
                Dim logFileReport As New List(Of myResolvedPars)
                Command.batchMode = True

                pBar.label.Text = "Getting Instance Values"
                myPerformStep(pBar.pBar)
                Application.DoEvents()
                If Abort Then GoTo finishSync

                ' For each family using an old name, instance ids are recorded first and the
                ' family is edited after. Instance parameters also keep their current value and
                ' old name for restoring later.
                For Each pps As projParClass In parametersFiltered

                    Dim fams As List(Of FamilyInstance) = getAllFamilyInstances(MYactiveDoc.doc, Nothing, pps.Family, Nothing)
                    If Not pps.isType Then
                        logstring &= "Instance Values Recorded{" & pps.Family.Name & "}"
                        For Each inst As FamilyInstance In fams
                            oildvals.Add(New idAndVal With {.ID = inst.Id, .val = GetSetParVal(inst, pps.Name, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False), .oldParName = pps.Name})
                        Next
                    Else
                        For Each inst As FamilyInstance In fams
                            ' Type parameters record only the id, with val and oldParName left
                            ' Nothing, so the later loop swaps the type but sets no value.
                            oildvals.Add(New idAndVal With {.ID = inst.Id, .val = Nothing, .oldParName = Nothing})
                        Next
                    End If

                    ' Contains compares projParClass references. It stops an entry from being
                    ' edited and saved twice once it is in resolvedFamilies.
                    If Not resolvedFamilies.Contains(pps) Then
                        ' EditFamily opens a separate family document. It is always closed without
                        ' saving below, because the edited copy is kept through SaveAs.
                        Dim fdoc As Document = pps.Family.Document.EditFamily(pps.Family)
                        Dim failedresolve As Boolean = False
                        Dim res As Boolean = resolveAllPars(fdoc, oriDefFile, confs, ProcessFiles.myParameterSort.None,
                                                            resolveNames:=CheckState.Indeterminate, failedResolve:=failedresolve, resPars:=logFileReport)
                        Dim tagfamfail As Boolean = False
                        If fdoc.OwnerFamily.FamilyCategory.IsTagCategory Then
                            If allSpes.Count > 0 Then
                                For Each conf As mySPConf In confs
                                    For Each spe As SharedParameterElement In getallSharedparameterelements("", fdoc)
                                        If conf.oldName = spe.Name Then
                                            logstring &= "Tag Family uses '" & conf.oldName & "'. Requires manual rectification." & vbCrLf
                                            tagfamfail = True
                                        End If
                                    Next
                                Next
                            End If
                            If tagfamfail Then
                                logstring &= "Unable to sync parameters in a tag family{" & pps.Family.Name & "}"
                                flist.Add(pps.Family)
                            Else
                                logstring &= "Nothing To Do}"
                            End If
                        Else
                            If failedresolve Then
                                logstring &= "FAILED to resolve shared parameter name}"
                            Else
                                logstring &= "Resolved Names for{" & pps.Family.Name & "}"
                                Dim oriFamName = fdoc.Title
                                ' The temp file is "tmp" plus the family title in the temp folder,
                                ' so title "Door" gives "tmpDoor.rfa". After SaveAs the document's
                                ' title is that of the temp file, and it is stored as newName.
                                Dim newfilename As String = tempFolder & "tmp" & fdoc.Title & ".rfa"
                                ' A leftover temp file is deleted first. If that fails, the family
                                ' is closed unsaved and skipped, so it is neither reloaded nor
                                ' swapped.
                                If IO.File.Exists(newfilename) Then
                                    Try
                                        IO.File.Delete(newfilename)
                                    Catch ex As Exception
                                        MsgBox("Failed to delete " & newfilename)
                                        fdoc.Close(False)
                                        Continue For
                                    End Try
                                End If
                                resolvedFamilies.Add(pps)
                                fdoc.SaveAs(newfilename)
                                logstring &= "Saved family{" & pps.Family.Name & "}"
                                myRepFamilies.Add(New myRepFams With {.newFilePath = newfilename, .oldFam = pps.Family, .oldName = oriFamName, .newName = fdoc.Title})
                            End If
                        End If
                        fdoc.Close(False)
                    End If
                Next

                pBar.label.Text = "Checking for Project Parameters"
                myPerformStep(pBar.pBar)
                Application.DoEvents()
                If Abort Then GoTo finishSync

                Command.batchMode = False

                Dim LprojParlogreport As New List(Of idAndVal)
                ' Project parameters named like a conflict are read for every element of their
                ' bound categories before the SharedParameterElements are deleted, since their
                ' values cannot be read afterwards.
                Dim lProjPars As List(Of projParClass) = parameterRenamer.getProjPars(Nothing, "{", "}", Nothing, "Project", Nothing)
                If Not lProjPars Is Nothing AndAlso lProjPars.Count > 0 Then
                    Dim str2 As String = ""
                    For Each instPar As projParClass In lProjPars
                        For Each conf As mySPConf In confs
                            If instPar.Name.Equals(conf.oldName) Then
                                str2 &= "Gathering Values for{" & conf.oldName & "}"
                                Dim cats As CategorySet = instPar.Categories
                                Dim catList As New List(Of ElementId)
                                For Each cat As Category In cats
                                    catList.Add(cat.Id)
                                Next
                                Dim elems As List(Of Element) = getAllItemsOfCategory(catList, False, instPar.isType, Nothing, False, Nothing)
                                For Each elem As Element In elems
                                    Dim sval As String = GetSetParVal(elem, conf.oldName, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                    ' Empty and "0" values are only left out of the log. Every
                                    ' element's value is still recorded for restoring.
                                    If Not String.IsNullOrEmpty(sval) AndAlso Not sval = "0" Then
                                        str2 &= "{" & sval & "}"
                                    End If
                                    LprojParlogreport.Add(New idAndVal With {.ID = elem.Id, .oldParName = conf.oldName, .newParName = conf.newName, .val = sval})
                                Next
                            End If
                        Next
                    Next
                    If String.IsNullOrEmpty(str2) Then
                        logstring &= "No Conflicting Shared PROJECT parameters found}"
                    Else
                        logstring &= "Shared PROJECT parameters}" & str2
                    End If
                End If
                Dim ParsInSchedList As List(Of mySchedFix) = getParsUsedinSched()
                Dim schedList As New List(Of ViewSchedule)
                For Each schedFix In ParsInSchedList
                    If schedFix.isUsedasFilter Or schedFix.isUsedforSorting Then
                        schedList.Add(schedFix.View)
                        logstring &= schedFix.View.Name & " uses Shared Parameter for Sorting / Filtering{May require manual update}"
                    End If
                Next

                pBar.label.Text = "Deleting Project Shared Parameter Elements"
                myPerformStep(pBar.pBar)
                Application.DoEvents()
                If Abort Then GoTo finishSync

                ' Several conflicts can share one SharedParameterElement, so ids are deduplicated
                ' before one Delete call.
                Dim idlist As New List(Of ElementId)
                For Each conf As mySPConf In confs
                    If Not idlist.Contains(conf.SPEId) Then idlist.Add(conf.SPEId)
                    logstring &= "Deleting{" & conf.oldName & "}"
                Next
                transStart("Delete SPE", False)
                Dim succs As List(Of ElementId) = doc.Delete(idlist)
                transStop(False, False, False)
                If Not LprojParlogreport Is Nothing AndAlso LprojParlogreport.Count > 0 Then
                    pBar.label.Text = "Recreating Shared Project Parameters"
                    myPerformStep(pBar.pBar)
                    Application.DoEvents()
                    If Abort Then GoTo finishSync

                    logstring &= "Recreating Shared PROJECT Parameters}"
                    ' Each project parameter with a new name from myGetNewName is bound again to
                    ' the same categories, the same instance or type kind and the same group. The
                    ' definition comes from the current file, which is the suffixed copy in trial
                    ' mode.
                    For Each conf As projParClass In lProjPars
                        transStart("Update Project Parameters", False)
                        Dim oldName As String = conf.Name
                        Dim newname As String = myGetNewName(confs, oldName)
                        If Not String.IsNullOrEmpty(newname) Then
                            logstring &= "Creating Parameter{" & newname & "}"
                            Dim newdef As Definition = ProcessFiles.getSharedParameterDefinitionFromCurrentSharedParFile(newname, "")
                            If Not newdef Is Nothing Then
                                Dim pg As BuiltInParameterGroup = getBuiltInParameterGroup(conf.ParameterGroup)
                                ParameterAssociateToCategories(newdef, conf.Categories, Not conf.isType, Nothing, pg)
                                transStop(False, False, False)
                            End If
                        End If
                    Next

                    transStart("Restore Proj Par Vals", False)
                    logstring &= "Restoring PROJECT Parameter Values}"
                    ' Values are written back by element id under the new name. Elements that no
                    ' longer exist are skipped.
                    For Each idans As idAndVal In LprojParlogreport
                        Dim elemToset As Element = doc.GetElement(idans.ID)
                        If Not elemToset Is Nothing Then
                            logstring &= idans.newParName & "}" & idans.newParName & "{" & idans.val & "}"
                            GetSetParVal(elemToset, idans.newParName, idans.val, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        End If
                    Next
                    transStop(False, False, False)
                End If

                transStart("Load Temp Families", False)
                logstring &= "Loading SYNCED families}"
                pBar.label.Text = "Loading resolved Families"
                myPerformStep(pBar.pBar)
                Application.DoEvents()
                If Abort Then GoTo finishSync

                ' Several entries can point at one temp file, so each path is loaded once.
                Dim loadStrings As New List(Of String)
                For Each mrf As myRepFams In myRepFamilies
                    If Not loadStrings.Contains(mrf.newFilePath) Then
                        loadStrings.Add(mrf.newFilePath)
                        logstring &= "{" & mrf.newFilePath & "}"
                        doc.LoadFamily(mrf.newFilePath)
                    End If
                Next
                transStop(False, False, False)

                Dim loadedFamilies As New List(Of myRepFams)
                For Each mrf As myRepFams In myRepFamilies
                    Dim newfam = getFamilybyName(mrf.newName, Nothing)
                    Dim repFam As Object = mrf
                    repFam.newFam = newfam
                    loadedFamilies.Add(repFam)
                Next
                transStart("UpdVal", False)

                Dim holdFamIDs As New List(Of ElementId)
                Dim swappedIDs As New List(Of ElementId)
                logstring &= "Updating types for families}"
                pBar.label.Text = "Updating Types for Families"
                myPerformStep(pBar.pBar)
                Application.DoEvents()
                If Abort Then GoTo finishSync

                ' Each recorded instance moves to the same type name in the "tmp" family, or else
                ' to a type named "tmp" plus that name. Instances with neither are skipped. For
                ' example, "Door : 900x2100" looks first for family "tmpDoor", type "900x2100".
                ' The original family id goes into holdFamIDs so the emptied family can be deleted
                ' afterwards.
                For Each idt As idAndVal In oildvals
                    Dim myInstance As FamilyInstance = TryCast(doc.GetElement(idt.ID), FamilyInstance)
                    logstring &= "Updating{" & myInstance.Symbol.Family.Name & " : " & myInstance.Symbol.Name & "}"
                    Dim typeTochangeTo As String = myInstance.Symbol.Name
                    If Not swappedIDs.Contains(idt.ID) AndAlso Not holdFamIDs.Contains(myInstance.Symbol.Family.Id) Then holdFamIDs.Add(myInstance.Symbol.Family.Id)
                    Dim tempfam As FamilySymbol = getFamilybyNameandType("tmp" & myGetFamilyName(myInstance, "NotSet", False), typeTochangeTo, False, True)
                    ' An instance already swapped keeps its current type instead of being looked
                    ' up again.
                    If swappedIDs.Contains(idt.ID) Then tempfam = myInstance.Symbol
                    If tempfam Is Nothing Then
                        tempfam = getFamilybyNameandType("tmp" & myGetFamilyName(myInstance, "NotSet", False), "tmp" & typeTochangeTo, False, True)
                        If tempfam Is Nothing Then
                            Continue For
                        End If
                    End If
                    transStart("Change Type", False)
                    myInstance.Symbol = tempfam
                    transStop(False, False, False)
                    swappedIDs.Add(idt.ID)
                    ' Only instance entries carry oldParName. The new name comes from the
                    ' old-to-new pairs changeParameterGroup added to logFileReport, and the saved
                    ' value is written under it.
                    If Not idt.oldParName Is Nothing Then
                        Dim newParName As String = Nothing
                        transStart("Update Val", False)
                        For Each nv As myResolvedPars In logFileReport
                            If nv.oldName.Equals(idt.oldParName) Then
                                newParName = nv.newName
                                If Not String.IsNullOrEmpty(newParName) Then
                                    GetSetParVal(myInstance, newParName, idt.val, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                End If
                            End If
                        Next
                        transStop(False, False, False)
                    End If
                Next
                transStop(False, False, False)

                'Get rid of any empty families in old Families
                Command.batchMode = True
                transStart("Delete Old Fams", False)
                pBar.label.Text = "Deleting Old Families"
                myPerformStep(pBar.pBar)
                Application.DoEvents()
                If Abort Then GoTo finishSync

                logstring &= "Delete Old Families{" & holdFamIDs.Count & "}"
                ' The families in holdFamIDs have had their recorded instances moved to the temp
                ' families, so these are the originals being dropped.
                doc.Delete(holdFamIDs)
                transStop(False, False, False)


                Command.batchMode = False

                pBar.label.Text = "Renaming Temporary Families to former Name"
                myPerformStep(pBar.pBar)
                Application.DoEvents()
                If Abort Then GoTo finishSync

                transStart("Rename New Fams", False)
                logstring &= "Rename SYNCED Families{" & myRepFamilies.Count & "}"

                Dim renamedFamilies As New List(Of String)
                For Each mrf As myRepFams In myRepFamilies
                    If Not renamedFamilies.Contains(mrf.newName) Then
                        renamedFamilies.Add(mrf.newName)
                        Dim newFam As Family = getFamilybyName(mrf.newName, Nothing)
                        If Not newFam Is Nothing Then
                            logstring &= "Renaming{" & newFam.Name & "{" & mrf.oldName.Replace(".rfa", "") & "}"
                            ' The temp family takes back the original name, with ".rfa" removed,
                            ' so "tmpDoor" becomes "Door" when oldName was "Door.rfa".
                            newFam.Name = mrf.oldName.Replace(".rfa", "")
                        Else
                            logstring &= "Failed Rename{" & mrf.newName & "{" & mrf.oldName.Replace(".rfa", "") & "}"
                        End If
                    End If
                Next
                transStop(True, False, False)

                transStart("Fix Scheds", False)
                'schedules
                If ParsInSchedList.Count > 0 Then
                    Dim renamedSchedFixes As New List(Of mySchedFix)
                    For Each schedFix In ParsInSchedList
                        ' Only schedule fields whose old name maps to a new one are rebuilt. The
                        ' others are left untouched.
                        Dim newName As String = myGetNewName(confs, schedFix.ParName)
                        schedFix.NewParName = newName
                        If Not String.IsNullOrEmpty(newName) Then renamedSchedFixes.Add(schedFix)
                    Next
                    setParsUsedinScheds(renamedSchedFixes)
                End If
            End If
        End If
        Catch ex As Exception
            ' Any exception marks the run as aborted, and the code after finishSync then rolls
            ' back the whole group.
            Abort = True
        End Try
' Every Abort jump lands here. The progress form is disposed and any open transaction closed
' before the group is assimilated or rolled back.
finishSync:
        pBar.Dispose()
        transStop(True, False, False)

        If Not Abort Then
            tg.Assimilate()
            advancedErrorlogbox(logstring, "Synchronisation Results", "OK", "{", "}", "Inf 1{Inf 2", False, Nothing, False, 1.0, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, True, Nothing, False, Nothing, False)
            If flist.Count > 0 Then
                Dim logstrings As String = ""
                For Each fam As Family In flist
                    logstrings &= fam.Name & vbCrLf
                Next
                ' Lists the tag families that need manual work. A result of "2" ends the method,
                ' and any other result opens each listed family.
                Select Case CStr(advancedErrorlogbox(logstrings, "Tag Families for manual update",
                                        "Open Tags", ",", vbCr, "Family", True, Nothing, False, 1.0, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False))
                    Case "2"
                        Exit Sub
                    Case Else
                        For Each fam As Family In flist
                            openFamily(fam, Nothing)
                        Next
                End Select
            End If
        Else
            tg.RollBack()
            MsgBox("All changes rolled back")
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Points Revit at sharedParsFile, then renames every shared family parameter whose name is a
    ''' conflict's oldName through changeParameterGroup with an empty group name, which keeps each
    ''' parameter's group. Returns True when any call returned True. failedResolve is never reset
    ''' here, so one failure stays True for the caller, and resPars gathers the old-to-new pairs
    ''' main uses to restore values.
    ''' </summary>
    Public Shared Function resolveAllPars(doc As Document, sharedParsFile As String, confs As List(Of mySPConf),
                                          Optional sortPars As ProcessFiles.myParameterSort = ProcessFiles.myParameterSort.None,
                                          Optional resolveNames As CheckState = CheckState.Unchecked, Optional ByRef failedResolve As Boolean = False,
                                          Optional ByRef resPars As List(Of myResolvedPars) = Nothing) As Boolean
        setSharedParameterFile(sharedParsFile)
        If resPars Is Nothing Then resPars = New List(Of myResolvedPars)
        'define some variables
        Dim changesMade As Boolean = False
        Dim FailedChName As Boolean = False

        For Each riFamPar As FamilyParameter In doc.FamilyManager.Parameters
            If riFamPar.IsShared AndAlso myContainsOldName(confs, riFamPar.Definition.Name) Then
                ' errlogString is passed ByRef, so each call's messages are appended to the shared
                ' ProcessFiles log.
                If changeParameterGroup(doc, sharedParsFile, riFamPar.Definition.Name, "", failedResolve, resPars, ProcessFiles.errlogString) Then changesMade = True
                If failedResolve Then FailedChName = True
            End If
        Next

        If FailedChName Then ProcessFiles.errlogString &= ProcessFiles.errFiller & "FAILED: Name Resolve: " & doc.Title & vbCrLf &
           "Open family from Manual Edit, Reload All families, Try Resolve again using 'Process Current'." & vbCrLf
        Return changesMade
    End Function
    ''' <summary>
    ''' Moves a family parameter to a group, or with an empty group name keeps the group and only
    ''' re-links it. A non-shared parameter goes through a temporary shared definition and back. A
    ''' shared one becomes a temporary family parameter, its SharedParameterElements are deleted,
    ''' and it is replaced by the file definition found by name or GUID. Early exits return False,
    ''' and the end returns True even after a caught exception. failedResolve and resolvedPars
    ''' report the actual rename result.
    ''' </summary>
    Public Shared Function changeParameterGroup(fDoc_shared As Document, sharedParsFiles As String, parName As String, parGroupName As String, Optional ByRef failedResolve As Boolean = False,
                                               Optional ByRef resolvedPars As List(Of myResolvedPars) = Nothing, Optional ByRef log As String = "") As Boolean
        'parGroupName can be either a Built in parameter group or a new group name in which case the built int Group is Common
        Dim silentMode As Boolean = False
        'This sub is to resolve parameter groupings on shared parameters that are dumped in the Common default by the Revit API.

        If String.IsNullOrWhiteSpace(parGroupName) Then silentMode = True

        If resolvedPars Is Nothing Then resolvedPars = New List(Of myResolvedPars)

        Dim fdm2 As FamilyManager = fDoc_shared.FamilyManager
        Try
            If fdm2 Is Nothing Then fdm2 = fDoc_shared.FamilyManager
            ' The parameter is found by name in the document's FamilyManager. An unknown name
            ' returns False before anything changes.
            Dim parameterA As FamilyParameter = getFamilyParameter(parName, fDoc_shared.FamilyManager.Parameters, False)
            If parameterA Is Nothing Then Return False
            'unable to change built in shared parameters
            Dim InterDef As InternalDefinition = TryCast(parameterA.Definition, InternalDefinition)
            If Not InterDef Is Nothing Then
                ' A BuiltInParameter other than -1 (INVALID) marks a built-in parameter, which
                ' cannot be regrouped.
                If Not InterDef.BuiltInParameter = -1 Then
                    If Not silentMode Then log &= ProcessFiles.errFiller & "Unable to change BuiltIn parameter group for: " & parName & " to " & parGroupName & vbCrLf
                    Return False
                End If
            End If

            ' An empty group name becomes the parameter's current group, so the later group lookup
            ' keeps it where it is.
            If String.IsNullOrEmpty(parGroupName) Then parGroupName = parameterA.Definition.ParameterGroup.ToString
            'unable to change FamilyType Parameters
            If Category.IsBuiltInCategory(parameterA.Definition.GetDataType) AndAlso Not silentMode Then
                log &= ProcessFiles.errFiller & "Unable to change parameter group for: " & parName & " to " & parGroupName & vbCrLf
                log &= ProcessFiles.errFiller & "Unhandled Parameter type is 'FamilyType'" & vbCrLf
                Return False
            End If

            Dim grp As BuiltInParameterGroup = Nothing
            If Not String.IsNullOrWhiteSpace(parGroupName) Then
                grp = getBuiltInParameterGroup(parGroupName)
            Else
                silentMode = True
                grp = parameterA.Definition.ParameterGroup
            End If

            ' A group the FamilyManager cannot assign to user parameters ends the method with
            ' False.
            If Not fdm2.IsUserAssignableParameterGroup(grp) Then
                If Not silentMode Then log &= ProcessFiles.errFiller & "Parameter group is not user assignable for: " & parName & " to " & parGroupName & vbCrLf
                Return False
            End If
            ' The temp name is "Tmp_" plus the spec's label and, for measurable specs, the type
            ' catalog unit string, with colons turned into dashes. A failed unit lookup leaves
            ' just "Tmp_" plus the label.
            Dim gorDef As ForgeTypeId = parameterA.Definition.GetDataType()
            Dim unitString As String = ""
            If UnitUtils.IsMeasurableSpec(gorDef) Then
                Try
                    unitString = UnitUtils.GetTypeCatalogStringForUnit(gorDef)
                Catch ex As Exception
                End Try
            End If

            Dim tempName As String = "Tmp_" & LabelUtils.GetLabelForSpec(parameterA.Definition.GetDataType()) & unitString
            tempName = tempName.Replace(":", "-")

            If Not silentMode Then log &= ProcessFiles.errFiller & "Changing parameter group for: " & parName & " to " & parGroupName & vbCrLf


            If parameterA.IsShared = False Then
                'not shared: create dummy parameter > switch grp value to dummy > change parameter > switch back grp value
                setSharedParameterFileToZentaDex(False, True, False)
                setSharedParameterFileToZentaDex(False, False, False)

                ParameterChkAddSharedParamToFileForge("dummy", "TMP", True, True, Nothing, False, False, False, "")

                If Not ParameterChkAddSharedParamToFileForge(tempName, "TMP", False, True, parameterA.Definition.GetDataType(), True, False, False, "") Then
                    log &= ProcessFiles.errFiller & "Error: Unable to create temporary parameter " & tempName & vbCrLf
                    setSharedParameterFileToZentaDex(True, False, False)
                    Return False
                End If
                Dim tempDef As ExternalDefinition = ParameterGetSharedDefinition(tempName, "")
                ' Replacing with the temporary shared definition and then back with a family
                ' parameter named parName puts the parameter into grp while keeping its name and
                ' instance setting.
                Dim tempFd As FamilyParameter = fdm2.ReplaceParameter(parameterA, tempDef, grp, parameterA.IsInstance)
                parameterA = fdm2.ReplaceParameter(tempFd, parName, grp, tempFd.IsInstance)
                setSharedParameterFileToZentaDex(True, False, False)
            Else
                'shared: this only works if parameter isn't used anywhere - delets the parameter if it's used
                Dim sharedParDef As ExternalDefinition = ParameterGetSharedDefinition(parName, "")
                'backup no ID check - if name exists in newFile but with a different id, use other shared parameter
                If sharedParDef Is Nothing Then
                    ' Conflicts differ in name by definition, so the old name is usually absent
                    ' from the file. The GUID lookup then finds the definition that carries the
                    ' new name.
                    sharedParDef = ParameterGetSharedDefinitionbyGuid(parameterA.GUID, sharedParsFiles)
                    If Not sharedParDef Is Nothing Then log &= ProcessFiles.errFiller & "Attempting Name Change: Shared parameter named " & parName & " to " & sharedParDef.Name & vbCrLf
                End If

                If sharedParDef Is Nothing Then
                    If Not silentMode Then log &= ProcessFiles.errFiller & "Error: Shared parameter " & parName & " does not exist in Shared Parameter file." & vbCrLf
                    Return False
                End If

                ' Revit allows one open transaction per document, so any open one is closed before
                ' this local Transaction starts.
                transStop(False, False, False)
                Dim tempTrans As New Autodesk.Revit.DB.Transaction(fDoc_shared, "Trans")
                tempTrans.Start()

                ' A parameter left over under the temp name would clash with the rename below, so
                ' it is removed first.
                Dim tParA As FamilyParameter = fdm2.Parameter(tempName)
                If Not tParA Is Nothing Then fdm2.RemoveParameter(tParA)
                Dim tPar As FamilyParameter = fdm2.ReplaceParameter(parameterA, tempName, grp, parameterA.IsInstance) 'this works
                Dim dbg As String = fDoc_shared.PathName & ":" & fDoc_shared.IsModifiable
                fdm2.RemoveParameter(parameterA)
                tempTrans.Commit()
                tempTrans.Start()

                ' Each SharedParameterElement named parName is deleted in its own committed
                ' transaction. This leaves the family with no element of that name before the
                ' shared definition is applied to the temp parameter.
                Dim sharedPars As List(Of SharedParameterElement) = getallSharedparameterelements(parName, fDoc_shared)
                Dim stp As New Autodesk.Revit.DB.SubTransaction(fDoc_shared)
                If Not sharedPars Is Nothing Then
                    For Each spe As SharedParameterElement In sharedPars
                        tempTrans.Commit()
                        tempTrans.Start()
                        fDoc_shared.Delete(spe.Id)
                        tempTrans.Commit()
                        tempTrans.Start()
                    Next
                End If

                Try
                    ' A failed replacement is logged and flagged rather than thrown, so the name
                    ' check below still runs and the method still reaches its final return.
                    parameterA = fdm2.ReplaceParameter(tPar, sharedParDef, grp, tPar.IsInstance)
                Catch ex As Exception
                    log &= ex.Message & vbCrLf
                    failedResolve = True
                End Try
                tempTrans.Commit()

                ' Success is judged by the resulting name as well as by the call above, since a
                ' failed ReplaceParameter is logged and flagged. The caller reads failedResolve.
                If parameterA.Definition Is Nothing OrElse Not parameterA.Definition.Name = sharedParDef.Name Then
                    log &= ProcessFiles.errFiller & "FAILED: Name Change: Shared parameter named " & parName & " failed rename to " & sharedParDef.Name & vbCrLf
                    failedResolve = True
                Else
                    log &= ProcessFiles.errFiller & "SUCCESS: Name Change: Shared parameter named " & parName & " to " & sharedParDef.Name & vbCrLf
                    ' Each successful rename adds an old-to-new pair. main reads these pairs to
                    ' write saved instance values under the new name.
                    resolvedPars.Add(New myResolvedPars With {.oldName = parName, .newName = sharedParDef.Name})
                End If
            End If
        Catch ex As Exception
            ' Caught errors are logged only outside silent mode, and the method still returns
            ' True.
            If Not silentMode Then log &= ProcessFiles.errFiller & "Error: " & ex.Message & vbCrLf
            If Command.debugAr Then MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        End Try
        Return True
    End Function
End Class
