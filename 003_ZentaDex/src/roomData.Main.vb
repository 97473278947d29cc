' Runs the room data command: it reads optional annotation crop settings, loads room parameters
' from the host model and, if chosen, from linked models into the form's grid, then shows the form
' again and again. When the dialog returns OK, the button left as ActiveControl picks the action:
' refresh the grid and template lists, build room data sheets or views for the selected rows, do
' the same for rooms picked one at a time, or choose the parameter columns. Every action jumps
' back to RESHOW, which re-adds the filters, recolours the rows, restores the scroll position and
' shows the dialog again. The loop ends when the dialog returns anything but OK, or when OK comes
' with an unrecognised active control. Globals such as selectedRoomPars, annCrop, templateRDSfile
' and batchMode, and locals such as rooms, roomData and allRoomData, carry state from one showing
' to the next.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.Runtime.Remoting
Imports System.Xml
Partial Public Class roomData
    Implements IExternalCommand

    ''' <summary>
    ''' Single entry point of the command. The label-based loop below (getRooms for one retry with
    ''' links, RESHOW for redisplay) lives entirely inside this Sub, so every exit is one of the
    ''' Exit Sub statements.
    ''' </summary>
    Sub main()

        'INITIALISE from annocrop file values
        Dim xref As AreaVolumeSettings = AreaVolumeSettings.GetAreaVolumeSettings(MYactiveDoc.doc)
        ' Family documents are rejected before any setting is changed or any file is read.
        If MYactiveDoc.doc.IsFamilyDocument = True Then
            MsgBox("Unable to process family files.")
            Exit Sub
        End If
        ' The user is asked only when volume computation is off. The change is wrapped in
        ' transStart/transStop because Revit accepts document changes only inside an open
        ' transaction; declining leaves the setting as it is.
        If xref IsNot Nothing AndAlso xref.ComputeVolumes = False Then
            If vbYes = MsgBox("This command benefits from Volume computation. Enable?", MsgBoxStyle.YesNo) Then
                transStart("Enable Volume Comps")
                xref.ComputeVolumes = True
                transStop()
            End If
        End If
        ' Every crop slot starts at -1 and keeps that value unless a line in the file sets it.
        ' Slot 6 defaults to 1.5 and, unlike the others, is stored without unit conversion.
        annCrop(0) = -1 'PLAN
        annCrop(1) = -1 'ELEV
        annCrop(2) = -1 '3D
        annCrop(3) = -1 'RCP
        annCrop(4) = -1 'KEY
        annCrop(5) = -1 'GRID
        annCrop(6) = 1.5 'SQ FACTOR
        ' The file is optional; if it is missing, the defaults above stand and nothing is logged.
        Dim annocropFile As String = arData & "RDS-AnnotationCrop.txt"
        If IO.File.Exists(annocropFile) Then
            ' Each CRLF-separated line becomes a row, split on commas into key and value. For
            ' example, the line "Plan,300" matches "plan" after ToLower and sets annCrop(0) to
            ' unitsProjtoNative("300").
            Dim annoCrops2D(,) As String = stringToArray(textFileRead(annocropFile, True), False, vbCrLf, ",")
            ' Any exception in a row, such as a value that cannot be converted, ends the whole
            ' loop. Rows already read keep their values, and the user gets a message plus an
            ' Explorer window on the file.
            Try
                For i = 0 To annoCrops2D.GetUpperBound(0)
                    Select Case annoCrops2D(i, 0).ToLower
                        Case "plan"
                            annCrop(0) = unitsProjtoNative(annoCrops2D(i, 1))
                        Case "elev"
                            annCrop(1) = unitsProjtoNative(annoCrops2D(i, 1))
                        Case "threed"
                            annCrop(2) = unitsProjtoNative(annoCrops2D(i, 1))
                        Case "rcp"
                            annCrop(3) = unitsProjtoNative(annoCrops2D(i, 1))
                        Case "key"
                            annCrop(4) = unitsProjtoNative(annoCrops2D(i, 1))
                        Case "grid"
                            annCrop(5) = unitsProjtoNative(annoCrops2D(i, 1))
                        Case "sqfactor"
                            annCrop(6) = annoCrops2D(i, 1)
                    End Select
                    ' Logged for every row, including rows whose key matches no case and so change
                    ' nothing.
                    writelog("RDS Annotation crop set:" & annoCrops2D(i, 0) & ", " & annoCrops2D(i, 1))
                Next
            Catch ex As Exception
                MsgBox("There is an error in the " & annocropFile & " definitions.")
                ArExplorerSelFile(annocropFile)
            End Try
        End If

        ' Read once per command run, before the dialog loop starts.
        extraFamPar = extraFamsForm.getExtraFamsPar()

        ' Runs once, before the form is built, so it is not repeated each time the dialog is
        ' redisplayed.
        deleteUnusedElevationMarkers()

        ' The grid's starting location is saved so it can be put back when the dialog is cancelled
        ' (see the exit branch after ShowDialog).
        Dim roomDataF As New RoomDataForm(m_commandData.Application.Application)
        Dim dgvbounds As System.Drawing.Point = roomDataF.dgv.Location

        ' Empty text boxes get default paths. templateRDSfile is read back from the box here and
        ' again after each OK.
        If roomDataF.tbFile.Text = "" Then roomDataF.tbFile.Text = arSaveTo & "rdsTemplate.docx"
        If roomDataF.tbOutFolder.Text = "" Then roomDataF.tbOutFolder.Text = artemp
        templateRDSfile = roomDataF.tbFile.Text

        Dim cat As Category = getCat("Rooms")
        Dim catList As New List(Of Category) From {cat}

        Dim rooms As New List(Of Element)

        'RVT link files if needed
        Dim linklist As List(Of Document) = GetLinkedDocuments(MYactiveDoc.doc).ToList
        ' If the parameter box holds only "UniqueID", it is expanded to a six-parameter default.
        ' setHead then stops the grid's existing headers from overwriting that default below.
        Dim setHead As Boolean = False
        If roomDataF.tbRoomPars.Text = "UniqueID" Then
            roomDataF.tbRoomPars.Text = "UniqueID\Number\Name\Department\Level\Phase"
            setHead = True
        End If
        ' Split on backslash, so "UniqueID\Number\Name" gives three entries. Empty text splits to
        ' a single empty entry, and any one-entry result leaves the global selectedRoomPars
        ' untouched.
        Dim roomParsControlArray() As String = roomDataF.tbRoomPars.Text.Split(New Char() {"\"c})
        If roomParsControlArray.Length > 1 Then 'allow zero for reset of dgv.
            'forcefully over ride  any user changes to the global selectedRoomPars
            selectedRoomPars = roomParsControlArray
        End If

        Dim roomData() As String
        Dim allRoomData(,) As String
        'make sure any changes to column order after running the command are taken into account.
        If roomDataF.dgv.ColumnCount > 0 And setHead = False Then
            Dim roomPars5 As New List(Of String)
            For i As Integer = 0 To roomDataF.dgv.ColumnCount - 1
                roomPars5.Add(roomDataF.dgv.Columns.Item(i).HeaderText)
            Next
            If Not myEquals(selectedRoomPars, roomPars5.ToArray) Then
                selectedRoomPars = roomPars5.ToArray
            End If
        End If
        dgvOrderColumns(roomDataF.dgv, selectedRoomPars)
        ' roomData is local and still unassigned here, so this block runs on each call of main;
        ' the row count does not decide it.
        If roomDataF.dgv.Rows.Count = 0 Or roomData Is Nothing Then
' Retry target: reached again at most once, after the include-links box has been switched on.
getRooms:
            ' rooms starts as an empty list, so the test below is true only when getallRoomPars
            ' replaces it with Nothing. Without links the command retries with links switched on;
            ' with links already on it aborts.
            roomData = getallRoomPars(rooms, roomDataF.cbIncLinks.Checked, True)
            If Nothing Is rooms Then
                If roomDataF.cbIncLinks.Checked = True Then
                    MsgBox("You must have at least one Room defined. Command aborted.")
                    Exit Sub
                Else
                    roomDataF.cbIncLinks.Checked = True
                    GoTo getRooms
                End If
            End If
            ' Both lists go through setFirstVal before use, as every path in this Sub does after
            ' building a parameter list.
            roomData = setFirstVal(roomData)
            selectedRoomPars = setFirstVal(selectedRoomPars)

            ' Builds the 2D table of values for the selected parameters, honouring the zero-area
            ' and include-links options.
            allRoomData = getAllRoomData(selectedRoomPars, roomDataF.cbIgnoreZeroAreaRooms.Checked, rooms, roomDataF.cbIncLinks.Checked)

            ' this order ensures that all columns are stuffed before the filters are used to limit rows in the dgv.
            Dim dgvRowFilter As New List(Of String)
            ' The current selection and sort are captured before the grid is refilled, then
            ' restored afterwards. This keeps the user's selected rows and sorted columns across a
            ' reload.
            Dim selectedrows As String = dgvGetSelectedRows(roomDataF.dgv, "]", "[", dgvRowFilter)
            Dim sortedColumns As New List(Of DataGridComparer.SortColDefn)
            For Each srtCol In roomDataF.dgv.SortedColumns
                sortedColumns.Add(srtCol)
            Next
            ' The captured selection string is passed to the stuffer, and dgvSetSelectedRows then
            ' reapplies the row filter list. This second pass covers headers whose text differs
            ' from the full column names.
            dataGridViewStuffer(allRoomData, roomDataF.dgv, , , True, selectedRoomPars, False, False, , , selectedrows)
            'just in case headertext is different from the _Fullcolumnnames
            dgvSetSelectedRows(roomDataF.dgv, dgvRowFilter)
            ' Filter handlers are switched off while columns are reordered so the reorder does not
            ' trigger them, and switched back on right after. The same pattern appears in every
            ' refill below.
            dgAddFilters.handlersEnabled = False
            dgvOrderColumns(roomDataF.dgv, selectedRoomPars)
            dgAddFilters.handlersEnabled = True
            roomDataF.dgv.SortedColumns = sortedColumns
        End If
        ' Fallback when no parameter list exists. The visible grid headers are used if there are
        ' any; otherwise the full parameter list is requested, passing Nothing instead of the
        ' rooms list.
        If selectedRoomPars Is Nothing OrElse selectedRoomPars.Count = 0 Then
            If roomDataF.dgv.ColumnCount > 0 Then
                'set selected pars from the roomDataF.dgv - could be much reduced from the roomPars list;
                Dim roomPars4 As New List(Of String)
                For Each col As DataGridViewColumn In roomDataF.dgv.Columns
                    roomPars4.Add(col.HeaderText)
                Next
                selectedRoomPars = roomPars4.ToArray
            Else
                'a complete list go and make allRoomdata nothing... (dgv is empty) so ' request new list
                selectedRoomPars = getallRoomPars(Nothing, roomDataF.cbIncLinks.Checked, False)
                selectedRoomPars = setFirstVal(selectedRoomPars)
            End If
        End If
        roomDataF.tbRoomPars.Text = arrayToString(selectedRoomPars)
        ' Scroll position kept across RESHOW passes. Zero means the top, so it is only applied
        ' once a later pass has recorded a row below the top.
        Dim currentFirstDisplayViewIndex As Integer = 0
' Every action branch ends by jumping here, so filters and row colours are rebuilt from the latest
' allRoomData before each showing.
RESHOW:
        dgAddFilters.addFilters(roomDataF.dgv, allRoomData, False, True, 24, True)
        ' Row colouring depends on the current plan template, plan name and sheet name text, so
        ' changing those fields alters the colours on the next pass.
        colorDataGridRows(roomDataF.dgv, roomDataF.lbPlanTemplate.Text, roomDataF.tbPlanName.Text, roomDataF.tbSheetName.Text)

        ' An abort flag left over from the previous action is cleared, so it does not carry into
        ' the next one.
        If Utils.Abort = True Then
            ' no problem continue with button
            Utils.Abort = False
        End If
        If currentFirstDisplayViewIndex > 0 Then
            roomDataF.dgv.FirstDisplayedScrollingRowIndex = currentFirstDisplayViewIndex
        End If

        ' Cancel, or closing the form, is the only normal exit. batchMode is cleared on the way
        ' out. Each showing starts without a result, as under Windows (Mono keeps the last one,
        ' which the close box would then return).
        roomDataF.DialogResult = DialogResult.None
        ' Cancel or close: the grid location is restored, batchMode is cleared and the command
        ' ends. Any other result is OK, and ActiveControl then identifies which button closed the
        ' dialog.
        If DialogResult.OK <> roomDataF.ShowDialog() Then
            roomDataF.dgv.Location = dgvbounds
            batchMode = False
            Exit Sub
        Else
            ' The scroll row and template path are recorded before the action, so the next showing
            ' returns to the same place.
            currentFirstDisplayViewIndex = roomDataF.dgv.FirstDisplayedScrollingRowIndex
            templateRDSfile = roomDataF.tbFile.Text
            ' Update: requery the rooms using the visible columns as the parameter list, refill
            ' and default-sort the grid, then rebuild every template, title block, viewport, fill
            ' and grid list from the current document.
            If roomDataF.ActiveControl.Equals(roomDataF.cmdUpd) Then
                roomData = getallRoomPars(rooms, roomDataF.cbIncLinks.Checked, False)
                roomData = setFirstVal(roomData)
                selectedRoomPars = getDGVvisibleColumnHeaders(roomDataF.dgv)
                selectedRoomPars = setFirstVal(selectedRoomPars)

                allRoomData = getAllRoomData(selectedRoomPars, roomDataF.cbIgnoreZeroAreaRooms.Checked, rooms, roomDataF.cbIncLinks.Checked)

                dataGridViewStuffer(allRoomData, roomDataF.dgv, , , True, selectedRoomPars)
                dgAddFilters.handlersEnabled = False
                dgvOrderColumns(roomDataF.dgv, selectedRoomPars)
                dgAddFilters.handlersEnabled = True
                roomDataF.dgv.defaultSort()

                roomDataF.lbKeyTemplate.Items.Clear()
                roomDataF.lbPlanTemplate.Items.Clear()
                roomDataF.lbRCPTemplate.Items.Clear()
                roomDataF.lbElevTemplate.Items.Clear()
                roomDataF.lb3DTemplate.Items.Clear()
                roomDataF.lb3DTemplate2.Items.Clear()
                roomDataF.lbSchedTemplate.Items.Clear()

                'remember any checkedItems before updating the checklistbox (roomDataF.clbSchedTemplate)
                Dim chkitms As New List(Of String)
                For Each itm In roomDataF.clbSchedTemplate.CheckedItems
                    chkitms.Add(itm)
                Next
                roomDataF.clbSchedTemplate.Items.Clear()

                roomDataF.lbTblock.Items.Clear()
                roomDataF.comboPlanLineStyle.Items.Clear()
                RoomDataForm.lineStylestoCombobox(roomDataF.comboPlanLineStyle)
                roomDataF.comboKeyLineStyle.Items.Clear()
                RoomDataForm.lineStylestoCombobox(roomDataF.comboKeyLineStyle)
                roomDataF.comboElevLineStyle.Items.Clear()
                RoomDataForm.lineStylestoCombobox(roomDataF.comboElevLineStyle)
                roomDataF.combo3DLineStyle.Items.Clear()
                RoomDataForm.lineStylestoCombobox(roomDataF.combo3DLineStyle)

                ' The key-plan and plan lists are both filled from floor plan view family types.
                ' Likewise, the two 3D lists both come from three-dimensional types.
                For Each viewPortType In getviewfamilytypes(ViewFamily.FloorPlan)
                    roomDataF.lbKeyTemplate.Items.Add(viewPortType.Name)
                Next
                For Each viewPortType In getviewfamilytypes(ViewFamily.FloorPlan)
                    'add plan views to the list
                    roomDataF.lbPlanTemplate.Items.Add(viewPortType.Name)
                Next
                For Each viewPortType In getviewfamilytypes(ViewFamily.CeilingPlan)
                    'add RCP views to  the list
                    roomDataF.lbRCPTemplate.Items.Add(viewPortType.Name)
                Next
                For Each viewPortType In getviewfamilytypes(ViewFamily.Elevation)
                    roomDataF.lbElevTemplate.Items.Add(viewPortType.Name)
                Next
                For Each viewPortType In getviewfamilytypes(ViewFamily.ThreeDimensional)
                    ' add 3d views to  the list
                    roomDataF.lb3DTemplate.Items.Add(viewPortType.Name)
                Next
                For Each viewPortType In getviewfamilytypes(ViewFamily.ThreeDimensional)
                    ' add 3d views to  the list
                    roomDataF.lb3DTemplate2.Items.Add(viewPortType.Name)
                Next
                ' Schedule templates are queried twice: once for the plain list and once for the
                ' checked list.
                For Each viewSched As ViewSchedule In RoomDataForm.getScheduleTemplates
                    roomDataF.lbSchedTemplate.Items.Add(viewSched.Name)
                Next
                ' replace the checkedlistbox
                For Each viewSched As ViewSchedule In RoomDataForm.getScheduleTemplates
                    roomDataF.clbSchedTemplate.Items.Add(viewSched.Name)
                Next
                ' Set checked values to previous values
                For i As Integer = 0 To roomDataF.clbSchedTemplate.Items.Count - 1
                    If chkitms.Contains(roomDataF.clbSchedTemplate.Items.Item(i).ToString) Then
                        roomDataF.clbSchedTemplate.SetItemChecked(i, True)
                    Else
                        roomDataF.clbSchedTemplate.SetItemChecked(i, False)
                    End If
                Next

                For Each titleBlock As FamilySymbol In getTblockFamilies()
                    roomDataF.lbTblock.Items.Add(titleBlock.Family.Name & ":" & titleBlock.Name)
                Next
                roomDataF.lbViewport.Items.Clear()
                For Each viewportFam As ElementType In getViewportLabelFamilies()
                    roomDataF.lbViewport.Items.Add(viewportFam.Name)
                Next
                roomDataF.lbGridFillRegionType.Items.Clear()
                ' "<None>" is inserted at index 0 so it stays the first choice ahead of the fill
                ' region types. The grid family and sheet template lists use the same arrangement.
                roomDataF.lbGridFillRegionType.Items.Insert(0, "<None>")
                For Each fri As FilledRegionType In getFillRegionTypes()
                    roomDataF.lbGridFillRegionType.Items.Add(fri.Name)
                Next
                roomDataF.lbGridFam.Items.Clear()
                roomDataF.lbGridFam.Items.Insert(0, "<None>")
                ' getFamilySymbols can return Nothing, so the list is left holding only "<None>"
                ' in that case.
                Dim GridViewFam As FamilySymbol() = getFamilySymbols(gridFam, MYactiveDoc.doc, False)
                If GridViewFam IsNot Nothing Then
                    For Each fri As FamilySymbol In GridViewFam
                        roomDataF.lbGridFam.Items.Add(fri.Name)
                    Next
                End If
                roomDataF.lbSheetTemplate.Items.Clear()
                roomDataF.lbSheetTemplate.Items.Add("<None>")
                For Each viewSht1 As ViewSheet In getAllViewsOfType(GetType(ViewSheet), ViewType.DrawingSheet, "template", Nothing, False, True, False, Nothing, True)
                    roomDataF.lbSheetTemplate.Items.Add(viewSht1.Name)
                Next
                roomDataF.tbRoomPars.Text = arrayToString(selectedRoomPars)

            ElseIf roomDataF.ActiveControl.Equals(roomDataF.cmdRDSCreate) Or
                roomDataF.ActiveControl.Equals(roomDataF.cmdViewCreate) Then

                ' The SortedList is keyed by grid row index, so rooms are processed in row order,
                ' not selection order. Selected rows hidden by filters are skipped. Cell 0
                ' supplies the room's unique id, which GetElement looks up below.
                Dim selrows As New SortedList(Of Integer, String)
                For i As Integer = 0 To roomDataF.dgv.SelectedRows.Count - 1
                    If roomDataF.dgv.SelectedRows(i).Visible Then
                        selrows.Add(roomDataF.dgv.SelectedRows(i).Index, roomDataF.dgv.SelectedRows(i).Cells.Item(0).Value)
                    End If
                Next
                Dim rms As New List(Of Autodesk.Revit.DB.Architecture.Room)
                Dim noBoundsWarning As String = ""
                Dim myRoomList As New List(Of myRoomAndRef)
                Dim rmhostinstance As RevitLinkInstance = Nothing
                Dim myreference As Reference = Nothing
                For y As Integer = 0 To selrows.Count - 1
                    Dim rm As Autodesk.Revit.DB.Architecture.Room = MYactiveDoc.doc.GetElement(selrows.ElementAt(y).Value)

                    ' A link search happens when the id is not in the host and links are included,
                    ' or when the host room has zero area. The first linked document that yields
                    ' the element wins, and that element's first link instance becomes the host of
                    ' its reference.
                    If (rm Is Nothing AndAlso roomDataF.cbIncLinks.Checked) Or (rm IsNot Nothing AndAlso nearlyEquals(rm.Area, 0)) Then
                        For iRmm As Integer = 0 To linklist.Count - 1
                            Try
                                rm = linklist.Item(iRmm).GetElement(selrows.ElementAt(y).Value)
                            Catch ex As Exception
                                If debugAr Then writelog(ex.Message, , , , , , debugVerbose)
                            End Try
                            If Not rm Is Nothing Then
                                rmhostinstance = getRevitLinkInstancesOfElement(rm, MYactiveDoc.doc).First
                                Exit For
                            End If
                        Next
                        ' exit loop late as there should only be one room in the dgv per row
                        If rm Is Nothing Then
                            MsgBox("Unable to identify room correctly. Routine aborted.")
                            GoTo RESHOW
                        End If
                        ' A linked room needs a reference converted into the host's context
                        ' through its link instance; a host room takes a plain reference.
                        myreference = New Reference(rm).CreateLinkReference(rmhostinstance)
                    Else
                        myreference = New Reference(rm)
                    End If
                    ' Unplaced rooms (no Location) are only logged. Placed rooms always go into
                    ' myRoomList, but only rooms with boundary segments go into rms. Warnings use
                    ' the brace-delimited entry form that the log box parses.
                    If rm.Location Is Nothing Then
                        noBoundsWarning &= "UNPLACED Room IGNORED{" & rm.Number & "-" & rm.Name & "}"
                    Else
                        myRoomList.Add(New myRoomAndRef(rm, myreference))
                        Dim opt As New SpatialElementBoundaryOptions
                        If rm.GetBoundarySegments(opt).Count > 0 Then
                            rms.Add(rm)
                        Else
                            'category of room is room - is there an unbounded room that is actually a seperation line? 
                            noBoundsWarning &= "UNBOUNDED Room IGNORED{" & rm.Number & "-" & rm.Name & "}"
                        End If
                    End If
                Next
                ' Room data sheets are generated for the bounded rooms. The boundary warnings are
                ' prepended to the generator's log so one box shows both.
                If roomDataF.ActiveControl.Equals(roomDataF.cmdRDSCreate) Then
                    Dim listOfMasterRFs As List(Of myMasterRoomFamilies) = Nothing
                    Dim rdsLogs As String = genDoc(rms, roomDataF.tbFile.Text, Nothing, roomDataF.cbIgnoreDatalessRooms.Checked,
                                       roomDataF.cbMultiPage.Checked, roomDataF.tbOutFolder.Text, roomDataF.tbRDSName.Text, True, roomDataF.cbIncLinks.Checked, Nothing, listOfMasterRFs)


                    advancedErrorlogbox(noBoundsWarning & rdsLogs, "Room Data Sheet log", "OK", "{", "}", "Info{Room Number{Room Name{Info{Info", False, "ROOM DATA AND VIEWS", False, 3, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, True, Nothing, False)
                Else
                    ' multiview becomes 2 when the multiple-3D option is ticked; otherwise it
                    ' stays 1.
                    Dim multiview As Integer = 1
                    If roomDataF.cbMulti3D.Checked Then multiview = 2
                    Dim keyLineIsModel As Boolean = False
                    Dim planLineIsModel As Boolean = False
                    Dim elevLineIsModel As Boolean = False
                    Dim d3LineIsModel As Boolean = False
                    ' Each Boolean starts False and is handed to getLineStyle with the combo text.
                    ' It is then passed to createViews next to the style it belongs to.
                    Dim keyLineStyles As GraphicsStyle = Utils.getLineStyle(roomDataF.comboKeyLineStyle.Text, Nothing, keyLineIsModel)
                    Dim planLineStyles As GraphicsStyle = Utils.getLineStyle(roomDataF.comboPlanLineStyle.Text, Nothing, planLineIsModel)
                    Dim elevLineStyles As GraphicsStyle = Utils.getLineStyle(roomDataF.comboElevLineStyle.Text, Nothing, elevLineIsModel)
                    Dim d3DLineStyles As GraphicsStyle = Utils.getLineStyle(roomDataF.combo3DLineStyle.Text, Nothing, d3LineIsModel)

                    ' Tag category lists stay empty unless auto-tagging is ticked for that view
                    ' kind.
                    Dim tagElevCats As New List(Of Category)
                    If roomDataF.cbAutoTagElev.Checked Then
                        tagElevCats = getCatsFromListbox(roomDataF.lbTagCatsElevString)
                    End If
                    Dim tagPlanCats As New List(Of Category)
                    If roomDataF.cbAutoTagPlan.Checked Then
                        tagPlanCats = getCatsFromListbox(roomDataF.lbTagCatsPlanString)
                    End If
                    ' Checked schedule template names are joined with a trailing brace, so A and B
                    ' checked give "A{B{".
                    Dim schedStrip As String = ""
                    For Each item In roomDataF.clbSchedTemplate.CheckedItems
                        schedStrip &= item & "{"
                    Next
                    setSubFams(roomDataF) ' addeded for subFamilies in tag Dec 2020

                    ' The batch call passes myRoomList, which holds the host or link references
                    ' built above. The pick-room call passes Nothing in that position. Lengths are
                    ' converted with unitsProjtoNative before the call.
                    Dim viewresults = createViews(rms, roomDataF.cbPlans.Checked, roomDataF.cbElev.Checked, roomDataF.cb3D.Checked, roomDataF.cbSchedule.Checked, roomDataF.tbViewScale.Text,
                                                    roomDataF.lbPlanTemplate.Text, roomDataF.lbElevTemplate.Text, roomDataF.lb3DTemplate.Text, schedStrip,
                                                    roomDataF.tbPlanName.Text, roomDataF.tbElevName.Text, roomDataF.tb3DName.Text, roomDataF.tbSchedName.Text, unitsProjtoNative(roomDataF.tbPlanOffset.Text),
                                                    unitsProjtoNative(roomDataF.tbElevOffset.Text), roomDataF.cbUseNos.Checked, roomDataF.cbRecreateViews.Checked,
                                                     roomDataF.cbShapeCrop.Checked, multiview, unitsProjtoNative(roomDataF.tb3DSkew.Text), roomDataF.cbLeaveOpen.Checked, planLineStyles, elevLineStyles,
                                                     tagElevCats, roomDataF.tbTagOriginElev.Text, roomDataF.tbWithLeaderElev.Text, roomDataF.tbTagRotationElev.Text,
                                                    tagPlanCats, roomDataF.tbTagOriginPlan.Text, roomDataF.tbPlanShtName.Text, roomDataF.tbElevShtName.Text, roomDataF.tbSheetName.Text,
                                                     roomDataF.cbSheet.Checked, roomDataF.tbSheetNum.Text, roomDataF.lbTblock.Text, roomDataF.lbViewport.Text, roomDataF.cbLOH.Checked,
                                                     roomDataF.lbGridFam.Text, roomDataF.lbGridFillRegionType.Text, unitsProjtoNative(roomDataF.tbElevExtend.Text), roomDataF.tbTagMultiCatFamPlan.Text,
                                                     roomDataF.tbTagMultiCatFamElev.Text, roomDataF.tbTagRotationPlan.Text, roomDataF.lbSheetTemplate.Text,
                                                     roomDataF.cbRCPs.Checked, roomDataF.lbRCPTemplate.Text, roomDataF.cbCSheet.Checked, roomDataF.tbTagClashDetectElev.Text, roomDataF.tbTagClashDetectPlan.Text,
                                                      2 / 5, unitsProjtoNative(roomDataF.tbViewSpace.Text), roomDataF.cbPlansFirst.Checked, roomDataF.cbDependent.Checked, roomDataF.cbSingleSheet.Checked,
                                                     roomDataF.cb3DWallsVis.Checked, MYactiveDoc.doc, roomDataF.cbKeyPlan.Checked, roomDataF.lbKeyTemplate.Text, keyLineStyles, roomDataF.tbTagSubFamsPlan.Text,
                                                     roomDataF.tbTagSubFamsElev.Text, unitsProjtoNative(roomDataF.tb3DFloorSkew.Text), roomDataF.cbShtNameInc.Checked, keyLineIsModel, planLineIsModel, elevLineIsModel,
                                                     roomDataF.tbRCPName.Text, roomDataF.tbRCPShtName.Text, d3LineIsModel, d3DLineStyles, roomDataF.cbMulti3DSame.Checked, roomDataF.lb3DTemplate2.Text, roomDataF.cbIncLinks.Checked,
                                                     myRoomList, roomDataF.cbMultiElev.Checked, unitsProjtoNative(roomDataF.cbMinLength.Text), roomDataF.cbProjOrigin.Checked)
                    advancedErrorlogbox(noBoundsWarning & viewresults, "View Creation Log", "OK", "{", "}", "Info 1{Info 2{Info 3{Info 4", False, "ROOM DATA AND VIEWS", False, 2, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, True, Nothing, False)
                End If
                ' =========================================================================================================================
                'PICK SINGLE OR MULTIPLE ROOM OPTION
                ' ========================================================================================================================
            ElseIf roomDataF.ActiveControl.Equals(roomDataF.cmdRDSPickRm) Or
                roomDataF.ActiveControl.Equals(roomDataF.cmdViewPickRm) Then

                ' The log accumulates across every pick and is shown once, when picking stops.
                Dim logmessage As String = "" 'logs rdsFamilUpDate
                ' The view active before picking began. Each pass switches back to it, if needed,
                ' before asking for the next room.
                Dim presentview As View = MYactiveDoc.doc.ActiveView
                Dim keyLineIsModel As Boolean = False
                Dim planLineIsModel As Boolean = False
                Dim elevLineIsModel As Boolean = False
                Dim d3LineIsModel As Boolean = False
                Dim keyLineStyles As GraphicsStyle = Utils.getLineStyle(roomDataF.comboKeyLineStyle.Text, Nothing, keyLineIsModel)
                Dim planLineStyles As GraphicsStyle = Utils.getLineStyle(roomDataF.comboPlanLineStyle.Text, Nothing, planLineIsModel)
                Dim elevLineStyles As GraphicsStyle = Utils.getLineStyle(roomDataF.comboElevLineStyle.Text, Nothing, elevLineIsModel)
                Dim d3DLineStyles As GraphicsStyle = Utils.getLineStyle(roomDataF.combo3DLineStyle.Text, Nothing, d3LineIsModel)

                Dim tagElevCats As New List(Of Category)
                If roomDataF.cbAutoTagElev.Checked Then
                    tagElevCats = getCatsFromListbox(roomDataF.lbTagCatsElevString)
                End If
                Dim tagPlanCats As New List(Of Category)
                If roomDataF.cbAutoTagPlan.Checked Then
                    tagPlanCats = getCatsFromListbox(roomDataF.lbTagCatsPlanString)
                End If
                Dim schedStrip As String = ""
                For Each item As String In roomDataF.clbSchedTemplate.CheckedItems
                    schedStrip &= item & "{"
                Next
                ' The loop never ends on its own; it is left only through the GoTo RESHOW taken
                ' when PickARoom returns Nothing.
                While True

                    Dim rms As New List(Of Autodesk.Revit.DB.Architecture.Room)

                    Dim output As New List(Of String)
                    ' presentviewA records the view active at the start of this pass, before the
                    ' switch back. On exit the user is returned to that view.
                    Dim presentviewA As View = MYactiveDoc.doc.ActiveView
                    If presentview.Id.Equals(MYactiveDoc.doc.ActiveView.Id) = False Then
                        openView(presentview.Id, MYactiveUIDoc.uidoc)
                    End If
                    Dim rm1 As Autodesk.Revit.DB.Architecture.Room =
                PickARoom("Pick a room or linked document", , True)

                    If rm1 Is Nothing Then
                        advancedErrorlogbox(logmessage, "RDS / View Creation Log", "OK", "{", "}", "Info 1{Info 2{Info 3{Info 4", False, "ROOM DATA AND VIEWS", False, 2, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, True, Nothing, False)
                        openView(presentviewA.Id)
                        ' After sheet generation the output folder is opened in Explorer; the view
                        ' branch skips this.
                        If roomDataF.ActiveControl.Name = roomDataF.cmdRDSPickRm.Name Then
                            ArExplorer(roomDataF.tbOutFolder.Text)
                        End If
                        GoTo RESHOW
                    Else

                        ' A fresh list is made each pass, so every action works on exactly one
                        ' picked room.
                        rms.Add(rm1)
                        '-------------------------------------VIEW CREATION PICK ROOM--------------------------------------------------------
                        If roomDataF.ActiveControl.Equals(roomDataF.cmdRDSPickRm) Then  'ACTION IF RDS or ROOM VIEWS
                            ' Multi-page output is switched off on the form itself, so the box
                            ' stays unticked for later actions too.
                            If roomDataF.cbMultiPage.Checked Then
                                MsgBox("Picking rooms does not support Multi Page/Room documents. Each room will have its own Document.")
                                roomDataF.cbMultiPage.Checked = False
                            End If
                            'listOfMasterRFs is only needed here when masterFamilies are to be explored/created outside of a project. No project required = no open docs.
                            Dim listOfMasterRFs As List(Of myMasterRoomFamilies) = Nothing
                            logmessage &= genDoc(rms, roomDataF.tbFile.Text, , roomDataF.cbIgnoreDatalessRooms.Checked, roomDataF.cbMultiPage.Checked,
                                                      roomDataF.tbOutFolder.Text, roomDataF.tbRDSName.Text, False, False, Nothing, listOfMasterRFs)
                        Else    'ACTION IF VIEWS
                            Dim multiview As Integer = 1
                            If roomDataF.cbMulti3D.Checked Then multiview = 2
                            ' Called on every pick, before createViews, as in the batch branch.
                            setSubFams(roomDataF) 'added Dec 2020 to ensure subFams are working in DGV and view creation.
                            logmessage &= createViews(rms, roomDataF.cbPlans.Checked, roomDataF.cbElev.Checked, roomDataF.cb3D.Checked, roomDataF.cbSchedule.Checked, roomDataF.tbViewScale.Text,
                                   roomDataF.lbPlanTemplate.Text, roomDataF.lbElevTemplate.Text, roomDataF.lb3DTemplate.Text, schedStrip,
                                    roomDataF.tbPlanName.Text, roomDataF.tbElevName.Text, roomDataF.tb3DName.Text, roomDataF.tbSchedName.Text, unitsProjtoNative(roomDataF.tbPlanOffset.Text),
                                   unitsProjtoNative(roomDataF.tbElevOffset.Text), roomDataF.cbUseNos.Checked, roomDataF.cbRecreateViews.Checked,
                                    roomDataF.cbShapeCrop.Checked, multiview, unitsProjtoNative(roomDataF.tb3DSkew.Text), roomDataF.cbLeaveOpen.Checked, planLineStyles, elevLineStyles,
                                     tagElevCats, roomDataF.tbTagOriginElev.Text, roomDataF.tbWithLeaderElev.Text, roomDataF.tbTagRotationElev.Text,
                                   tagPlanCats, roomDataF.tbTagOriginPlan.Text, roomDataF.tbPlanShtName.Text, roomDataF.tbElevShtName.Text, roomDataF.tbSheetName.Text,
                                   roomDataF.cbSheet.Checked, roomDataF.tbSheetNum.Text, roomDataF.lbTblock.Text, roomDataF.lbViewport.Text, roomDataF.cbLOH.Checked,
                                   roomDataF.lbGridFam.Text, roomDataF.lbGridFillRegionType.Text, unitsProjtoNative(roomDataF.tbElevExtend.Text), roomDataF.tbTagMultiCatFamPlan.Text,
                                   roomDataF.tbTagMultiCatFamElev.Text, roomDataF.tbTagRotationPlan.Text, roomDataF.lbSheetTemplate.Text,
                                    roomDataF.cbRCPs.Checked, roomDataF.lbRCPTemplate.Text, roomDataF.cbCSheet.Checked, roomDataF.tbTagClashDetectElev.Text, roomDataF.tbTagClashDetectPlan.Text,
                                     2 / 5, unitsProjtoNative(roomDataF.tbViewSpace.Text), roomDataF.cbPlansFirst.Checked, roomDataF.cbDependent.Checked, roomDataF.cbSingleSheet.Checked,
                                    roomDataF.cb3DWallsVis.Checked, MYactiveDoc.doc, roomDataF.cbKeyPlan.Checked, roomDataF.lbKeyTemplate.Text, keyLineStyles, roomDataF.tbTagSubFamsPlan.Text,
                                    roomDataF.tbTagSubFamsElev.Text, unitsProjtoNative(roomDataF.tb3DFloorSkew.Text), roomDataF.cbShtNameInc.Checked, keyLineIsModel, planLineIsModel, elevLineIsModel,
                                                     roomDataF.tbRCPName.Text, roomDataF.tbRCPShtName.Text, d3LineIsModel, d3DLineStyles, roomDataF.cbMulti3DSame.Checked, roomDataF.lb3DTemplate2.Text, roomDataF.cbIncLinks.Checked, Nothing, roomDataF.cbMultiElev.Checked, unitsProjtoNative(roomDataF.cbMinLength.Text), roomDataF.cbProjOrigin.Checked)

                        End If

                    End If
                End While
            ElseIf roomDataF.ActiveControl.Equals(roomDataF.cmdPars) Then
                ' Parameter selection starts from the visible grid columns. array1 keeps the
                ' original so the data is reloaded only when the chooser returns a different list.
                selectedRoomPars = getDGVvisibleColumnHeaders(roomDataF.dgv)
                selectedRoomPars = setFirstVal(selectedRoomPars)
                Dim array1() As String = selectedRoomPars
                selectedRoomPars = (parsSelect(roomData, selectedRoomPars, True, 1, "roomData"))
                If Not myEquals(selectedRoomPars, array1) Then
                    ' Here the text box receives the list before setFirstVal is applied, unlike
                    ' the update branch, which applies setFirstVal first.
                    roomDataF.tbRoomPars.Text = arrayToString(selectedRoomPars)
                    selectedRoomPars = setFirstVal(selectedRoomPars)
                    allRoomData = getAllRoomData(selectedRoomPars, roomDataF.cbIgnoreZeroAreaRooms.Checked, rooms, roomDataF.cbIncLinks.Checked)
                    dataGridViewStuffer(allRoomData, roomDataF.dgv, , , True, selectedRoomPars)
                    dgAddFilters.handlersEnabled = False
                    dgvOrderColumns(roomDataF.dgv, selectedRoomPars)
                    dgAddFilters.handlersEnabled = True
                    roomDataF.dgv.defaultSort()
                End If

            Else
                ' OK with any other active control ends the command, clearing batchMode.
                batchMode = False
                Exit Sub
            End If
            ' Every handled action returns to redisplay the dialog with the refreshed data.
            GoTo RESHOW
        End If
    End Sub

End Class
