' Runs a Revit command that manages ghost families: family types listed in a spreadsheet, and
' named groups of those types that can be attached to rooms. The spreadsheet rows are parsed by
' readExtraFamsNew into three things: a group dictionary keyed by names containing "*", a header
' list of parameter names, and one myFam per family row. Each press of a form button then does one
' of several things. It can write a group name or source room number into a room parameter, add
' selected family instances to the sheet, reload the sheet or resolve family file paths. It can
' also unghost rooms by placing a group's families or copying the source room's families, or drop
' a group at picked points. Every edit to the sheet goes through myfamstoArray and ExcelWrite, and
' the same array is passed back to readExtraFamsNew so the in-memory collections match the file.
' Model changes are made through transStart and transStop, and multi-step placements are wrapped
' in TransactionGroups.
Imports System.Windows.Forms
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection

''' <summary>
''' Manual mode means Revit opens no transaction for the command, so each model change below runs
''' inside a transStart/transStop pair or a TransactionGroup.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class extraFams
    Implements IExternalCommand

    ''' <summary>
    ''' Stores the command data in shared state, runs the interactive loop in main, and then calls
    ''' transStop to close anything a branch of main left open. It reports Succeeded whether the
    ''' user finished, cancelled or lacked the spreadsheet.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData,
                            ByRef message As String,
                            ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute

        ' The command data and application go into roomData before main runs, because the helpers
        ' main calls reach the Revit session through that shared state.
        roomData.m_commandData = commandData
        roomData.app = commandData.Application.Application
        Call myDocInit(commandData)
        Call regularCheckLicense()

        Call main()

        Call transStop()
        Return Result.Succeeded
    End Function

    ''' <summary>
    ''' Shows the palette form again after every action until it closes with something other than OK
    ''' or through an unhandled control. The spreadsheet collections are shared across all actions
    ''' in the loop, and each sheet-editing action reparses them after writing.
    ''' </summary>
    Private Sub main()

        ' Nothing here means the file was missing and the user declined the sample copy, or the
        ' copy failed.
        Dim extraFamFile As String = getExtrasFile()
        If extraFamFile Is Nothing Then
            MsgBox("This routine requires an extra families file.")
            Exit Sub
        End If
        ' These are filled ByRef by readExtraFamsNew. reftype maps each "*" group name to its row
        ' cells: item 0 is the description and later items are type marks. refpars holds the
        ' header names, and reffams holds one myFam per family row.
        Dim reftype As SortedList(Of String, List(Of String)) = Nothing
        Dim refpars As List(Of String) = Nothing
        Dim reffams As List(Of myFam) = Nothing
        Dim refGF As List(Of myExtraFamType) = readExtraFamsNew(extraFamFile, reftype, refpars, reffams)

        Dim paletteForm As extraFamsForm = New extraFamsForm
        With paletteForm

            ' With no search folder entered, the folder of the active project is the default place
            ' to look for family files.
            If String.IsNullOrWhiteSpace(.tbDir.Text) Then
                .tbDir.Text = getFileNameOrPath(MYactiveDoc.doc.PathName, True)
            End If

            ' The button that closed the dialog is found from the focused control's name, so each
            ' button must close the form with OK to be acted on.
            While .ShowDialog() = DialogResult.OK

                ' The room parameter that stores the ghost value is read from the combo box on
                ' every pass, so later actions use whatever name is shown now.
                roomData.extraFamPar = .comboGhostPar.Text
                Dim ctrlname As String = .ActiveControl.Name
                If ctrlname = .cmdAssignRoom.Name OrElse ctrlname = .cmdAssignType.Name Then
                    ' The same branch serves two buttons. One copies a source room's number into
                    ' other rooms; the other copies a chosen group name.
                    Dim assignType As Boolean = .ActiveControl.Name.Equals(.cmdAssignType.Name)
                    Dim logstr As String = ""
                    Dim ghosttype As String = ""
                    ' Each pass picks one ghost value, then the inner loop assigns it to rooms
                    ' until a pick is cancelled. Cancelling the source pick or the group choice
                    ' shows the log and returns to the form.
                    While True
                        If Not assignType Then
                            Dim srcRoom As Room = pickARoom("Select source room for ghosting")
                            If srcRoom Is Nothing Then
                                advancedErrorlogbox(logstr, "Ghost log", "OK", "{", "}", "Information", False, "GHOST FAMILIES")
                                Exit While
                            Else
                                ' In room mode the ghost value is the source room's number, which
                                ' unghosting later uses to find that room again.
                                ghosttype = srcRoom.Number.ToString
                                logstr &= "Assigning room number: " & myWrap(ghosttype, """") & " to rooms." & lineSeparator
                            End If
                        Else
                            Dim GFNnames = ""
                            ' Each group becomes one row of "Name{Description", matching the
                            ' two-column header passed to the selection box.
                            For Each eFamType As myExtraFamType In refGF
                                GFNnames &= eFamType.Name & "{" & eFamType.Description & lineSeparator
                            Next

                            ' A return of "2" is handled as a cancel. Any other text is the
                            ' selection, split back into a table with the same "{" and "}"
                            ' separators, and its first cell is taken as the group name.
                            Dim k As String = CStr(advancedErrorlogbox(GFNnames, "Select Ghost Type to Assign to Rooms", "OK", "{", "}", "Type{Description", True, "GHOST FAMILIES"))
                            If k = "2" Then
                                advancedErrorlogbox(logstr, "Ghost log", "OK", "{", "}", "Information", False, "GHOST FAMILIES")
                                Exit While
                            End If
                            ghosttype = stringToArray(k, False, "}", "{")(0, 0)

                        End If
                        ' Every picked room gets its own short transaction, so rooms already
                        ' assigned keep their value when the user later cancels.
                        While True
                            Dim srcRoom2 As Room = pickARoom("Select room to have ghost value " & myWrap(ghosttype) & " assigned")

                            If srcRoom2 Is Nothing Then
                                Exit While
                            Else
                                transStart("Ghost " & srcRoom2.Name)
                                GetSetParVal(srcRoom2, roomData.extraFamPar, ghosttype)
                                transStop()
                                logstr &= "Assigned ghost room value " & myWrap(ghosttype, """") & " to room " & myWrap(srcRoom2.Name, """") & lineSeparator
                            End If
                        End While
                    End While
                ElseIf ctrlname = .cmdExportFams.Name OrElse ctrlname = .cmdCreateType.Name Then

                    Dim createType As Boolean = False
                    If .ActiveControl.Name.Equals(.cmdCreateType.Name) Then
                        createType = True
                    End If

                    Dim newtype As String = ""
                    Dim typedesc As String = Nothing
                    If createType Then
                        ' The prompt repeats while the name is empty, already a group key, or
                        ' lacks "*". The asterisk is required because readExtraFamsNew only reads
                        ' rows whose first cell contains "*" as groups. Cancelling jumps back to
                        ' the form loop, so no type is created.
                        Do Until Not (String.IsNullOrEmpty(newtype) OrElse reftype.Keys.Contains(newtype) OrElse Not newtype.Contains("*"))
                            Dim df As DialogResult = DialogResult.OK
                            newtype = getUserInput("Ghost Type Name", "Name for new type", "*New Type", df)

                            If df.Equals(DialogResult.Cancel) Or df.Equals(DialogResult.Abort) Then
                                Continue While
                            ElseIf reftype.Keys.Contains(newtype) Then
                                MsgBox("Name is already in use.")
                            End If
                        Loop
                        Dim df2 As DialogResult = DialogResult.OK
                        ' The description defaults to the type name with its asterisks removed,
                        ' e.g. "*New Type" gives "New Type".
                        typedesc = getUserInput("Ghost Type Description", "Description for: " & newtype, newtype.Replace("*", ""), df2)

                    End If

                    ' Nothing means the pick was cancelled, and control returns to the form
                    ' without touching the sheet.
                    Dim selected As List(Of Element) = selectFamilies(MYactiveUIDoc.uidoc)
                    If selected Is Nothing Then Continue While
                    Dim selectedTypeIDs As List(Of ElementId) = New List(Of ElementId)
                    ' Type ids are de-duplicated, so placing five instances of one type still
                    ' yields a single sheet row for that type.
                    For Each famInstance As FamilyInstance In selected
                        Dim symb As FamilySymbol = famInstance.Symbol
                        If Not selectedTypeIDs.Contains(symb.Id) Then
                            selectedTypeIDs.Add(symb.Id)
                        End If
                    Next

                    Dim selectedtypes As List(Of Element) = New List(Of Element)
                    For Each symId As ElementId In selectedTypeIDs
                        selectedtypes.Add(myGetElement(symId))
                    Next
                    Dim selectedfamilies As List(Of myFam) = New List(Of myFam)
                    If selectedtypes.Count > 0 Then

                        Dim tempdir As String = Nothing
                        ' Reads the header parameters of each selected type into a string table.
                        ' The loop below treats it as one row per type and one column per entry of
                        ' refpars, in the same order.
                        Dim tempvals(,) As String = CType(tableParVals(Nothing, False, True, False, refpars.ToArray, False, Nothing, False, False, ":", True, Nothing, False, selectedtypes, tempdir), String(,))

                        Dim selectedfamiliesNew As List(Of myFam) = New List(Of myFam)
                        For iRow = 0 To tempvals.GetUpperBound(0)
                            Dim newmf As myFam = New myFam With {
                                    .ParameterValues = New List(Of String),
                                .InExcel = True,
                                .InProject = False,
                                .OnDisk = False,
                                .ParameterNames = refpars
                            }
                            ' Header names are matched case-insensitively to fill the known
                            ' fields. Every column is also appended to ParameterValues so the full
                            ' row can be written back.
                            For iCol = 0 To refpars.Count - 1
                                Select Case refpars.Item(iCol).ToLower
                                    Case "type mark"
                                        newmf.TypeMark = tempvals(iRow, iCol)
                                    Case "path"
                                        newmf.Path = tempvals(iRow, iCol)
                                    Case "category"
                                        newmf.Category = getCat(tempvals(iRow, iCol))
                                    Case "family"
                                        newmf.FamilyName = tempvals(iRow, iCol)
                                    Case "name"
                                        newmf.FamilyType = tempvals(iRow, iCol)
                                End Select
                                newmf.ParameterValues.Add((tempvals(iRow, iCol)))
                            Next
                            selectedfamiliesNew.Add(newmf)
                        Next
                        Dim newtypelog As String = ""
                        ' A new group counts instances rather than types. Three selected instances
                        ' of type mark "A1" give one myFam with Count 3, and myfamstoArray then
                        ' writes "A1" three times in the group row.
                        If createType Then
                            Dim newmet As myExtraFamType = New myExtraFamType With {
                                .Name = newtype,
                                .Description = typedesc,
                                .ParNames = refpars
                            }
                            For Each fi As FamilyInstance In selected
                                Dim symb As Element = fi.Symbol 'get the symbol:
                                Dim gv As String = GetSetParVal(symb, "Type Mark", "NotSet")

                                Dim fs As FamilySymbol = symb
                                Dim st As String = gv
                                ' famsContains matches the type mark exactly. A mark seen before
                                ' only raises the count of the existing entry instead of adding a
                                ' second one.
                                Dim idx = famsContains(newmet.families, st)
                                If idx > -1 Then
                                    Dim mf As myFam = newmet.families.ElementAt(idx)
                                    mf.Count += 1
                                Else
                                    Dim myfam As myFam = New myFam() With {
                                            .TypeMark = st,
                                            .ParameterValues = refpars,
                                            .Count = 1,
                                            .ParameterNames = refpars
                                        }
                                    newmet.families.Add(myfam)
                                End If
                            Next

                            newtypelog &= "Added new Type: " & newtype & lineSeparator
                            refGF.Add(newmet)
                        End If
                        ' Rows that myfamEqualityComparer finds already in reffams are left out
                        ' and only logged, so the sheet keeps a single row per family type.
                        For Each mf In selectedfamiliesNew
                            If Not reffams.Contains(mf, New myfamEqualityComparer) Then
                                reffams.Add(mf)
                                newtypelog &= "Added Family: " & mf.TypeMark & lineSeparator
                            Else
                                Debug.Print("Family Already included.")
                                newtypelog &= "Duplicate Family not added: " & mf.TypeMark & lineSeparator
                            End If
                        Next

                        ' The whole sheet is rebuilt from the groups, header and family rows and
                        ' then written out. It is reparsed from this same array so reftype,
                        ' refpars and reffams match the file without reading Excel again.
                        tempvals = myfamstoArray(refGF, refpars, reffams)

                        ExcelWrite(extraFamFile, tempvals)

                        advancedErrorlogbox(newtypelog, "Ghost families log", "OK", "{", "}", "Information", False, "GHOST FAMILIES")

                        'updates the dictionaries being referenced.
                        readExtraFamsNew(extraFamFile, reftype, refpars, reffams, tempvals)

                    End If

                ElseIf ctrlname = .cmdEditExcel.Name Then
                    ' Answering Yes rereads the sheet from disk, so edits made in Excel take
                    ' effect. Answering No ends the command loop.
                    Dim res = MsgBox("Reload Excel File?", MsgBoxStyle.YesNo)
                    If res = MsgBoxResult.Yes Then
                        refGF = readExtraFamsNew(extraFamFile, reftype, refpars, reffams)
                        MsgBox("Reloaded Extra Families file.")
                    Else
                        Exit While
                    End If
                ElseIf ctrlname = .cmdFindPaths.Name Then
                    Dim logstr2 As String = ""
                    Dim nf As String = Nothing
                    ' With findfamilyOnly set, findfamily only reports a file path through nf.
                    ' When that path differs from the stored one, the row is updated and the
                    ' change is logged.
                    For i = 0 To reffams.Count - 1

                        Dim fm As myFam = reffams.ElementAt(i)

                        findfamily(fm, .tbDir.Text, logstr2, nf, True, True)
                        If Not reffams.ElementAt(i).Path.Equals(nf) Then
                            logstr2 &= "Updated path for " & reffams.ElementAt(i).TypeMark & "{" & nf & lineSeparator
                            reffams.ElementAt(i).Path = nf
                        End If
                    Next
                    advancedErrorlogbox(logstr2, "Ghost families log", "OK", "{", "}", "Information", False, "GHOST FAMILIES")
                    ' The updated paths are written to the sheet and reparsed, exactly as in the
                    ' export branch.
                    Dim fldvals(,) As String = myfamstoArray(refGF, refpars, reffams)

                    ExcelWrite(extraFamFile, fldvals)
                    readExtraFamsNew(extraFamFile, reftype, refpars, reffams, fldvals)
                ElseIf ctrlname = .cmdUnGhost.Name OrElse ctrlname = .cmdUnghostRoom.Name Then
                    ' The unghost-room button works on one picked room at a time and repeats until
                    ' a pick is cancelled. The other button processes every room returned by
                    ' getrooms in a single pass.
                    Dim ghoststate As Boolean = .ActiveControl.Name.Equals(.cmdUnghostRoom.Name)
                    Dim logstr3 As String = ""

                    ' The group holds every transaction of this action, and Assimilate merges them
                    ' into one undo step.
                    Dim tg1 As TransactionGroup = New TransactionGroup(MYactiveDoc.doc, "UnGhost Families")
                    tg1.Start()
                    Call transStart("Unghost Families")
                    Dim Rooms As List(Of Element) = New List(Of Element)
                    Do
                        If ghoststate Then
                            Dim pickedRoom As Room = pickARoom("Pick a room or linked document")
                            If pickedRoom Is Nothing Then
                                Exit Do
                            Else
                                Rooms.Clear()
                                Rooms.Add(pickedRoom)
                            End If
                        Else
                            Rooms = getrooms(MYactiveDoc.doc, True, , , False, True)
                        End If

                        For Each rm As Room In Rooms
                            ' A blank value means the room has no ghosting, and it is skipped.
                            ' That is reported only in the pick-one-room mode.
                            Dim ghostFamilyType As String = GetSetParVal(rm, roomData.extraFamPar, "NotSet")
                            If Not String.IsNullOrWhiteSpace(ghostFamilyType) Then
                                ' Families are placed at the centre of the room's bounding box,
                                ' dropped to the elevation of the room's level.
                                Dim p As XYZ = myMidPoint(rm.BoundingBox(Nothing))
                                Dim lvl As Double = rm.Level.ProjectElevation
                                p = New XYZ(p.X, p.Y, lvl)


                                Call transStart("UnGhost")
                                ' The ghost value is cleared before placing, so running the
                                ' command again on the same room does not place the families a
                                ' second time.
                                Call GetSetParVal(rm, roomData.extraFamPar, "")
                                ' A leading "*" marks a group name. Any other value is treated as
                                ' a room number and passed to getrooms to find the source room.
                                If ghostFamilyType.Substring(0, 1) = "*" Then
                                    ' Item 0 of the group entry is the description, which is why
                                    ' the loop starts at index 1.
                                    Dim dupsGFT As List(Of String) = reftype(ghostFamilyType)
                                    Dim famNames As List(Of String) = New List(Of String)
                                    Dim fc As Integer = 0
                                    For i = 1 To dupsGFT.Count - 1
                                        Dim gft = dupsGFT(i)
                                        Dim fampath As String = Nothing
                                        ' famNames collects type marks and family names that could
                                        ' not be found. Later entries with the same mark or family
                                        ' are then skipped instead of being searched for again.
                                        If Not famNames.Contains(gft) Then
                                            Dim t As myFam = reffams.Where(Function(a) a.TypeMark.Equals(gft)).First
                                            If Not famNames.Contains(t.FamilyName) Then

                                                ' With findfamilyOnly False, findfamily returns a
                                                ' symbol already in the project, or else whatever
                                                ' its helper loads from disk.
                                                Dim famsymb As FamilySymbol = findfamily(t, .tbDir.Text, fampath, Nothing, False, True)

                                                If Not famsymb Is Nothing Then
                                                    Try
                                                        Call transStart("Place Family")
                                                        Dim nfi As FamilyInstance = MYactiveDoc.doc.Create.NewFamilyInstance(p, myActivateAndReturn(famsymb), Autodesk.Revit.DB.Structure.StructuralType.NonStructural)

                                                        fc += 1
                                                        Call transStop()
                                                    Catch ex As Exception
                                                        logstr3 &= "Family insertion has failed for{" & famsymb.Name & "{" & ex.Message & lineSeparator

                                                    End Try
                                                Else
                                                    famNames.Add(gft)
                                                    famNames.Add(t.FamilyName)
                                                End If
                                                logstr3 &= fampath
                                                ' The point moves 0.1 in X and Y after each family
                                                ' attempted, so instances do not sit on top of each
                                                ' other. The third family lands at the start point
                                                ' plus (0.2, 0.2, 0).
                                                p = p.Add(New XYZ(0.1, 0.1, 0))
                                            End If
                                        End If
                                    Next
                                    logstr3 &= "Inserted " & fc & " families from GhostType " & myWrap(ghostFamilyType) & " to " & myWrap(rm.Name, """") & lineSeparator
                                Else
                                    Dim grm As Room = getrooms(MYactiveDoc.doc, False, , ghostFamilyType, False, True).FirstOrDefault
                                    If Not grm Is Nothing Then
                                        ' The source room's reference point is its bounding-box
                                        ' centre at its own level elevation, so the copy vector
                                        ' also covers any difference in level.
                                        Dim rmp As XYZ = myMidPoint(grm.BoundingBox(Nothing))

                                        lvl = grm.Level.ProjectElevation
                                        rmp = New XYZ(rmp.X, rmp.Y, lvl)

                                        Dim famIDs As List(Of ElementId) = New List(Of ElementId)
                                        Dim fis As SortedList(Of FamilySymbol, Integer) = New SortedList(Of FamilySymbol, Integer)(New familySymbolComparer)
                                        Dim fil As SortedList(Of String, FamilyInstance) = roomData.getfamiliesInRoom(grm, "", fis)

                                        ' Instances inside a model group are represented by their
                                        ' group id, added once, so whole groups are copied rather
                                        ' than their members.
                                        For Each fi As FamilyInstance In fil.Values
                                            Dim groupId As ElementId = fi.GroupId
                                            If groupId.Equals(ElementId.InvalidElementId) Then
                                                famIDs.Add(fi.Id)
                                            Else
                                                If Not famIDs.Contains(groupId) Then
                                                    famIDs.Add(groupId)
                                                End If
                                            End If
                                        Next

                                        lvl = rm.Level.ProjectElevation
                                        p = New XYZ(p.X, p.Y, lvl)

                                        Call transStart("Copy Fams")
                                        ' Copies by the vector from the source point to the target
                                        ' point. A source at (10, 20, 0) and a target at (40, 20,
                                        ' 12) move the copies by (30, 0, 12).
                                        ElementTransformUtils.CopyElements(MYactiveDoc.doc, famIDs, p.Subtract(rmp))
                                        Call transStop()
                                        logstr3 &= "Copied families from " & myWrap(grm.Name, """") & " to " & myWrap(rm.Name, """") & lineSeparator

                                    End If
                                End If
                            ElseIf ghoststate Then
                                MsgBox("No ghosting set for " & rm.Name)
                            End If
                        Next
                        Call transStop("True")
                    Loop While ghoststate
                    Call transStop()
                    tg1.Assimilate()
                    advancedErrorlogbox(logstr3, "Ghost results", "OK", "{", "}", "Information", False, "GHOST FAMILIES")
                ElseIf ctrlname = .cmdDumpAType.Name Then
                    Dim dumptypes = ""
                    For Each et As myExtraFamType In refGF
                        dumptypes &= et.Name & "{" & et.Description & lineSeparator
                    Next

                    ' Uses the same cancel code "2" and the same first-cell convention as the
                    ' assign-type branch to get the group name.
                    Dim tdump As String = CStr(advancedErrorlogbox(dumptypes, "Select Type to dump in room", "Dump", "{", "}", Nothing, True, "GHOST FAMILIES"))
                    If tdump = "2" Then Continue While
                    Dim ativals(,) As String = stringToArray(tdump)
                    Dim loc As XYZ = Nothing
                    ' Any open transaction is closed before the group starts, so the placements
                    ' that follow fall inside the group.
                    transStop()
                    Dim tg As TransactionGroup = New TransactionGroup(MYactiveDoc.doc, "Family Dumper")
                    tg.Start()
                    Dim activeGhostType As List(Of ElementId) = Nothing


                    Dim logstr As String = ""
                    Dim fs As String = ""
                    Dim ignore As List(Of String) = New List(Of String)
                    Dim dumppoint As XYZ
                    ' On the first pick, each family of the group is placed and its new instance
                    ' id is remembered. Every later pick copies that set by the offset from the
                    ' first pick to the new one.
                    Do
                        dumppoint = pickapoint("Location for families")
                        If dumppoint Is Nothing Then
                            Exit Do
                        Else
                            If activeGhostType Is Nothing Then
                                Dim ags As List(Of String) = reftype.Item(ativals(0, 0))
                                ' The first picked point becomes the reference that later copies
                                ' are offset from.
                                If loc Is Nothing Then loc = dumppoint
                                For i = 1 To ags.Count - 1
                                    Dim ag As String = ags(i)
                                    If Not ignore.Contains(ag) Then
                                        Dim iam As myFam = reffams.Where(Function(a) a.TypeMark.Equals(ag)).First
                                        If Not ignore.Contains(iam.FamilyName) Then
                                            ' Family files are searched in the folder from the
                                            ' form's folder box, and silent is False here, so the
                                            ' user may be asked before a disk search.
                                            Dim famsymb As FamilySymbol = findfamily(iam, .tbDir.Text, fs, Nothing, False, False)

                                            If Not famsymb Is Nothing Then
                                                Try
                                                    Call transStart("Place Family")
                                                    Dim nfi As FamilyInstance = MYactiveDoc.doc.Create.NewFamilyInstance(dumppoint, myActivateAndReturn(famsymb), Autodesk.Revit.DB.Structure.StructuralType.NonStructural)
                                                    Call transStop()
                                                    If activeGhostType Is Nothing Then activeGhostType = New List(Of ElementId)
                                                    activeGhostType.Add(nfi.Id)
                                                Catch ex As Exception
                                                    logstr &= "Family insertion has failed for{" & famsymb.Name & "{" & ex.Message & lineSeparator

                                                End Try
                                            Else
                                                ' A family that cannot be found is recorded by type
                                                ' mark and by family name, so later entries sharing
                                                ' either are skipped.
                                                ignore.Add(ag)
                                                ignore.Add(iam.FamilyName)

                                            End If
                                            logstr &= fs
                                            ' Placements are spaced 0.2 apart in X and Y, so the
                                            ' families in the group stay distinguishable at one
                                            ' pick.
                                            dumppoint = dumppoint.Add(New XYZ(0.2, 0.2, 0))
                                        End If
                                    End If
                                Next
                                ' When nothing was placed, the group is closed and control returns
                                ' to the form rather than offering further picks.
                                If activeGhostType Is Nothing Then
                                    MsgBox("No families were placed. Aborting Location pick.")
                                    transStop()
                                    tg.Assimilate()
                                    Continue While
                                End If

                            Else
                                transStart("Place Families")
                                ' With the first pick at (0, 0, 0) and a new pick at (50, 10, 0),
                                ' the placed set is copied by (50, 10, 0).
                                ElementTransformUtils.CopyElements(MYactiveDoc.doc, activeGhostType, dumppoint.Subtract(loc))
                                logstr &= "Placed families" & lineSeparator
                                transStop()
                            End If
                        End If
                    Loop
                    advancedErrorlogbox(logstr, "Ghost results", "OK", "{", "}", "Information", False, "GHOST FAMILIES")
                    transStop()
                    tg.Assimilate()
                Else
                    Exit While
                End If

            End While

        End With
    End Sub

    ''' <summary>
    ''' Resolves a sheet family to a path or a symbol. In find-only mode, an existing stored file
    ''' simply returns its path with no symbol. Otherwise the project is searched by family and type
    ''' name, and a match is returned at once unless only a path is wanted. Failing that,
    ''' loadZentaDexFamily is asked to locate and load it.
    ''' </summary>
    Private Function findfamily(mf As myFam,
                        Optional searchDir As String = Nothing,
                        Optional ByRef logstr As String = "",
                        Optional ByRef familyPath As String = Nothing,
                        Optional findfamilyOnly As Boolean = False,
                        Optional silent As Boolean = False) As FamilySymbol
        ' And, not AndAlso, so the file check runs even when findfamilyOnly is False, though only
        ' their combination returns early.
        If findfamilyOnly And IO.File.Exists(mf.Path) Then
            familyPath = mf.Path
            Return Nothing
        Else
            Dim fs1 As FamilySymbol = getFamilybyNameandType(mf.FamilyName, mf.FamilyType, False, True)
            If Not fs1 Is Nothing Then
                logstr &= "Family " & mf.FamilyName & " -  found in project." & lineSeparator
                If Not findfamilyOnly Then
                    Return fs1
                End If
            End If

            ' Searches the folder of the stored path when it exists. Otherwise it falls back to
            ' the caller's search folder.
            Dim newDir As String = getFileNameOrPath(mf.Path, True)
            If String.IsNullOrWhiteSpace(newDir) OrElse Not IO.Directory.Exists(newDir) Then
                newDir = searchDir
            End If
            ' fs1 is handed to the helper and returned afterwards, so whatever the helper leaves
            ' in it is the result. familyPath and logstr collect its path and messages for the
            ' caller.
            loadZentaDexFamily(mf.FamilyName, newDir, mf.FamilyType, fs1, "Search for family " & myWrap(mf.FamilyName, """") & " on disk?", silent, True, logstr, familyPath, findfamilyOnly, True)
            Return fs1
        End If

    End Function

    ''' <summary>
    ''' Lets the user pick family instances. A cancelled pick raises OperationCanceledException and
    ''' returns Nothing. main iterates the result as FamilyInstance, relying on the selection filter
    ''' to keep it to instances.
    ''' </summary>
    Private Function selectFamilies(mDoc As UIDocument,
                                   Optional ByVal mes1 As String = "Select Family Instances") As List(Of Element)
        Dim refs As IList(Of Reference) = Nothing
        Try
            refs = mDoc.Selection.PickObjects(ObjectType.Element, New FamilyInstanceSelectionFilter, mes1)
        Catch ex As Autodesk.Revit.Exceptions.OperationCanceledException
            Return Nothing
        End Try
        If Not refs Is Nothing Then
            Dim elems As List(Of Element) = New List(Of Element)
            For Each ref As Reference In refs
                elems.Add(myGetElement(ref.ElementId))
            Next
            Return elems
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The sheet sits in the project folder under the file name in roomData.extrasfile. If it is
    ''' missing, the user may copy the sample from the add-in data folder. A declined or failed copy
    ''' returns Nothing.
    ''' </summary>
    Private Function getExtrasFile() As String
        Dim f As String = getRevitProjectPath() & roomData.extrasfile
        If Not IO.File.Exists(f) Then
            If vbYes = MsgBox("Extra Families file does not exist. Copy sample file to project folder?", MsgBoxStyle.YesNo) Then
                Try
                    IO.File.Copy(Command.arData & "sample" & roomData.extrasfile, f)
                    MsgBox("Created file " & myWrap(f))
                Catch ex As Exception
                    MsgBox("File copy failed." & myRepeat(vbCrLf, 2) & ex.Message)
                    ' Exit Function leaves the return value at its default of Nothing, which main
                    ' treats as having no sheet.
                    Exit Function
                End Try
                Return f
            Else
                Return Nothing
            End If
        End If
        Return f
    End Function

    ''' <summary>
    ''' Parses the sheet by the first cell of each row, and that cell must not be blank. A cell
    ''' containing "*" starts a group row: column 1 is the description and the later non-blank cells
    ''' are type marks. "type mark" in any case starts the header row, read until its first blank
    ''' cell. Any other value starts a family row keyed by that cell. When vals is passed in, the
    ''' file is not read.
    ''' </summary>
    Public Shared Function readExtraFamsNew(ByVal path As String,
                                          Optional ByRef retType As SortedList(Of String, List(Of String)) = Nothing,
                                          Optional ByRef retPars As List(Of String) = Nothing,
                                          Optional ByRef retFams As List(Of myFam) = Nothing,
                                          Optional ByVal vals(,) As String = Nothing) As List(Of myExtraFamType)

        If vals Is Nothing Then
            If Not IO.File.Exists(path) Then Return Nothing
            vals = ExcelRead(path)
            If vals Is Nothing Then Return Nothing
        End If
        Dim types As SortedList(Of String, List(Of String)) = New SortedList(Of String, List(Of String))
        Dim pars As List(Of String) = New List(Of String)
        Dim fams As SortedList(Of String, List(Of String)) = New SortedList(Of String, List(Of String))
        For i As Integer = 0 To vals.GetUpperBound(0)
            Dim r1 As String = vals(i, 0)
            ' Rows with a blank first cell are ignored, so spacer rows between sections are
            ' allowed.
            If Not String.IsNullOrWhiteSpace(r1) Then
                If r1.Contains("*") Then
                    Dim pds As List(Of String) = New List(Of String)
                    For j As Integer = 1 To vals.GetUpperBound(1)
                        If Not String.IsNullOrWhiteSpace(vals(i, j)) Then
                            pds.Add(vals(i, j))
                        End If
                    Next
                    ' SortedList.Add throws on a repeated key, so each group name and each family
                    ' type mark may appear only once in the first column.
                    types.Add(r1, pds)
                ElseIf r1.ToLower.Equals("type mark") Then
                    For j As Integer = 0 To vals.GetUpperBound(1)
                        If String.IsNullOrWhiteSpace(vals(i, j)) Then Exit For
                        pars.Add(vals(i, j))
                    Next
                Else
                    Dim ss As List(Of String) = New List(Of String)
                    ' A family row takes as many columns as the header has names. A family row
                    ' placed above the header row therefore reads no columns, because pars is
                    ' still empty.
                    For j As Integer = 0 To pars.Count - 1
                        ss.Add(vals(i, j))
                    Next
                    fams.Add(r1, ss)
                End If
            End If
        Next

        retFams = New List(Of myFam)
        ' fams is a SortedList, so retFams comes back ordered by type mark, not by sheet row.
        For Each fam As KeyValuePair(Of String, List(Of String)) In fams
            Dim mf As myFam = New myFam With {
                    .ParameterValues = New List(Of String),
                    .InExcel = True,
                    .InProject = False,
                    .OnDisk = False,
                    .ParameterNames = pars
                }
            ' Fills the known fields from the header names and keeps every column in
            ' ParameterValues, as in the export branch of main.
            For i = 0 To pars.Count - 1
                Select Case pars.Item(i).ToLower
                    Case "type mark"
                        mf.TypeMark = fam.Value(i)
                    Case "path"
                        mf.Path = fam.Value(i)
                    Case "category"
                        mf.Category = getCat(fam.Value(i))
                    Case "family"
                        mf.FamilyName = fam.Value(i)
                    Case "name"
                        mf.FamilyType = fam.Value(i)
                End Select
                mf.ParameterValues.Add(fam.Value(i))
            Next
            retFams.Add(mf)
        Next


        Dim retG As List(Of myExtraFamType) = New List(Of myExtraFamType)
        For i As Integer = 0 To types.Count - 1
            Dim k As String = types.ElementAt(i).Key
            Dim items As List(Of String) = types.ElementAt(i).Value
            Dim eft As myExtraFamType = New myExtraFamType With {
                                        .Name = k,
                                        .Description = items(0),
                        .ParNames = pars
                        }
            Dim fms As List(Of myFam) = New List(Of myFam)

            ' Index 0 is the description, so the type marks start at 1. A mark listed twice in one
            ' group row ends up as a single myFam with Count 2.
            For j As Integer = 1 To items.Count - 1
                Dim s2 As String = items(j)
                If String.IsNullOrWhiteSpace(s2) Then Continue For
                Dim idx As Integer = fams.IndexOfKey(s2)
                Dim s1 As List(Of String) = fams.ElementAt(idx).Value
                Dim index As Integer = famsContains(fms, s2)
                If index > -1 Then
                    Dim ssff As myFam = fms.ElementAt(index)
                    ssff.Count += 1
                Else
                    Dim newff As myFam = New myFam With {
                            .TypeMark = s2,
                                .ParameterValues = s1,
                                .Count = 1,
                        .ParameterNames = pars
                            }
                        fms.Add(newff)
                End If
            Next

            eft.families = fms
            retG.Add(eft)
        Next

        ' retFams was already set above. The group dictionary and header list are handed back
        ' last.
        retType = types
        retPars = pars
        Return retG
    End Function

    ''' <summary>
    ''' Builds the sheet array in this order: group rows first, then the header row, then one row
    ''' per family. It is sized so that the widest group row and the header both fit.
    ''' </summary>
    Public Shared Function myfamstoArray(types As List(Of myExtraFamType), pars As List(Of String), fams As List(Of myFam)) As String(,)

        Dim MaxRowChildren As Integer = 0
        ' A group row needs the name, the description and one cell per counted family. Counts 2
        ' and 1 give kids 3, MaxRowChildren 4, and columns 0 to 4.
        For i = 0 To types.Count - 1
            Dim iGft As myExtraFamType = types.ElementAt(i)
            Dim kids As Integer = 0
            For j As Integer = 0 To iGft.families.Count - 1
                kids += iGft.families.ElementAt(j).Count
            Next
            If kids + 1 > MaxRowChildren Then MaxRowChildren = kids + 1
        Next
        ' The header needs its last index to be pars.Count - 1. Six names therefore need an upper
        ' bound of 5.
        If pars.Count - 1 > MaxRowChildren Then MaxRowChildren = pars.Count - 1

        ' The upper bound gives types.Count group rows, one header row and fams.Count family rows.
        Dim tempvals(types.Count + 1 + fams.Count - 1, MaxRowChildren) As String
        Dim skipRows As Integer = 0
        For i = 0 To types.Count - 1
            Dim iGft As myExtraFamType = types.ElementAt(i)
            tempvals(i, 0) = iGft.Name
            tempvals(i, 1) = iGft.Description
            Dim col As Integer = 2
            For j As Integer = 0 To iGft.families.Count - 1
                ' Each type mark is written Count times, which is how readExtraFamsNew rebuilds
                ' the same counts.
                For c As Integer = 0 To iGft.families(j).Count - 1
                    tempvals(i, col) = iGft.families(j).TypeMark
                    col += 1
                Next
            Next
            skipRows += 1
        Next
        'write out the parameters to the next row:
        For i = 0 To pars.Count - 1
            ' skipRows equals types.Count here, so the header lands directly under the last group
            ' row.
            tempvals(skipRows, i) = pars.Item(i)
        Next
        skipRows += 1
        For i = 0 To fams.Count - 1
            Dim iFam As myFam = fams.ElementAt(i)
            For j = 0 To iFam.ParameterValues.Count - 1
                ' Columns 0 and 1 come from the TypeMark and Path fields regardless of header
                ' names. A path changed by the find-paths action is therefore what gets written.
                ' The remaining columns come from ParameterValues.
                Select Case j
                    Case 0
                        tempvals(skipRows, j) = iFam.TypeMark
                    Case 1
                        tempvals(skipRows, j) = CStr(iFam.Path)
                    Case Else
                        tempvals(skipRows, j) = iFam.ParameterValues.Item(j)
                End Select
            Next
            skipRows += 1
        Next
        Return tempvals
    End Function

    ''' <summary>
    ''' Parses the same sheet layout as readExtraFamsNew, and also accepts "id" as the header
    ''' marker. It returns the groups in a dictionary keyed by group name, and passes out the raw
    ''' family rows keyed by type mark instead of myFam objects.
    ''' </summary>
    Public Shared Function readExtraFams(ByVal path As String,
                                          Optional ByRef retType As SortedList(Of String, List(Of String)) = Nothing,
                                          Optional ByRef retPars As List(Of String) = Nothing,
                                          Optional ByRef retFams As SortedList(Of String, List(Of String)) = Nothing) As SortedList(Of String, myExtraFamType)
        If Not IO.File.Exists(path) Then Return Nothing
        Dim vals(,) As String = ExcelRead(path)
        If vals Is Nothing Then Return Nothing
        Dim types As SortedList(Of String, List(Of String)) = New SortedList(Of String, List(Of String))
        Dim pars As List(Of String) = New List(Of String)
        Dim fams As SortedList(Of String, List(Of String)) = New SortedList(Of String, List(Of String))
        For i As Integer = 0 To vals.GetUpperBound(0)
            Dim r1 As String = vals(i, 0)
            If Not String.IsNullOrWhiteSpace(r1) Then
                If r1.Contains("*") Then
                    Dim pds As List(Of String) = New List(Of String)
                    For j As Integer = 1 To vals.GetUpperBound(1)
                        If Not String.IsNullOrWhiteSpace(vals(i, j)) Then
                            pds.Add(vals(i, j))
                        End If
                    Next
                    types.Add(r1, pds)
                ElseIf r1.ToLower.Equals("id") Or r1.ToLower.Equals("type mark") Then
                    For j As Integer = 0 To vals.GetUpperBound(1)
                        If String.IsNullOrWhiteSpace(vals(i, j)) Then
                            Exit For
                        End If
                        pars.Add(vals(i, j))
                    Next
                Else
                    Dim ss As List(Of String) = New List(Of String)
                    For j As Integer = 0 To pars.Count - 1
                        ss.Add(vals(i, j))
                    Next
                    fams.Add(r1, ss)
                End If
            End If
        Next

        Dim retG As SortedList(Of String, myExtraFamType) = New SortedList(Of String, myExtraFamType)
        For i As Integer = 0 To types.Count - 1
            Dim k As String = types.ElementAt(i).Key
            Dim items As List(Of String) = types.ElementAt(i).Value
            Dim eft As myExtraFamType = New myExtraFamType With {
                        .Name = k,
            .Description = items(0),
            .ParNames = pars
                        }
            Dim fms As List(Of myFam) = New List(Of myFam)

            For j As Integer = 1 To items.Count - 1
                Dim s2 As String = items(j)
                If String.IsNullOrWhiteSpace(s2) Then Continue For
                Dim idx As Integer = fams.IndexOfKey(s2)
                Dim s1 As List(Of String) = fams.ElementAt(idx).Value
                Dim index As Integer = famsContains(fms, s2)
                If index > -1 Then
                    Dim ssff As myFam = fms.ElementAt(index)
                    ssff.Count += 1
                Else
                    Dim newff As myFam = New myFam With {
                        .TypeMark = s2,
            .ParameterValues = s1,
            .Count = 1,
            .ParameterNames = pars
                    }
                    fms.Add(newff)
                End If
            Next

            eft.families = fms
            retG.Add(eft.Name, eft)
        Next
        retType = types
        retFams = fams
        retPars = pars
        Return retG
    End Function
    ''' <summary>
    ''' Linear, case-sensitive search on TypeMark that returns the index of the first match, or -1
    ''' when none matches.
    ''' </summary>
    Public Shared Function famsContains(mfl As List(Of myFam), str As String) As Integer
        For i As Integer = 0 To mfl.Count - 1
            If mfl.ElementAt(i).TypeMark.Equals(str) Then
                Return i
            End If
        Next
        Return -1
    End Function


End Class
