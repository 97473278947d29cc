' Revit external command that sets each room's upper limit offset from whatever closes the room
' above, and stores the measured height in a shared room parameter. Execute puts the UI document
' and application into shared fields, runs RunMain, then resets batch state. RunMain loops on a
' dialog: two buttons flip a per-room ignore flag, one lists a picked room's parameters, and two
' more process either every room or one picked room inside a single transaction. For each room it
' casts rays in a dedicated 3D view that shows floors and ceilings to check the room's base, and
' may rebuild the room on a nearer level. It then takes the top either from the room's own bounds
' or from the lowest ceiling or floor above. Each outcome is added to a text log, which has its
' duplicate lines removed and is shown when the run ends.
Imports ZentaDex.Utils
Imports ZentaDex.MYactiveDoc
Imports ZentaDex.MYactiveUIDoc
Imports ZentaDex.ExtensionsModule
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Exceptions
Imports Autodesk.Revit.UI.Selection

''' <summary>
''' Manual mode means the command opens and closes its own transactions through transStart,
''' transStop and transRollBack, rather than running inside one that Revit supplies.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.UsingCommandData)>
Public Class roomHeights
    Implements IExternalCommand
    ''' <summary>
    ''' Shared UI document, used for every interactive room pick in this class.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    ''' <summary>
    ''' Levels keyed by a Double that closerLevel compares against Z heights. It is filled at the
    ''' start of RunMain, so both closerLevel overloads depend on RunMain having run first.
    ''' </summary>
    Public Shared lvls As SortedList(Of Double, Level)
    Public fdoc As Document
    ''' <summary>
    ''' Yes/No room parameter. A value of "1" marks a room that batch processing skips.
    ''' </summary>
    Dim disablePar As String = "DisableHeightUpdate_ZentaDex"
    ''' <summary>
    ''' Length parameter that receives each room's measured bounding-box height.
    ''' </summary>
    Dim heightPar As String = "RoomHeight_ZentaDex"

    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result _
        Implements IExternalCommand.Execute
        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        ' Runs before RunMain so that the doc and uidoc helpers used throughout the class refer to
        ' this command's document.
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        RunMain()
        ' Reached however RunMain returns, including its early Exit Sub paths. Together with the
        ' batchMode reset it ends the command in the same state every time.
        transStop(True)
        Command.batchMode = False
        Execute = Result.Succeeded
    End Function
    Public Sub RunMain()
        Dim roomHtForm As New roomHeightsForm
        ' Levels are loaded before any room is looked at, because the level-switch check inside
        ' the room loop reads lvls.
        lvls = getLevels(Nothing, Nothing, False, False, False)

        If doc.IsFamilyDocument Then
            MsgBox("This command does not work with Family Files.")
            Exit Sub
        End If
        ' Room heights below are read from the room's 3D bounding box, so volume computation must
        ' be switched on. Declining ends the command without changing anything.
        Dim avSet As AreaVolumeSettings = AreaVolumeSettings.GetAreaVolumeSettings(doc)
        If avSet.ComputeVolumes = False Then
            If MsgBoxResult.Yes = MsgBox("This command requires Volume computation. Enable?", MsgBoxStyle.YesNo) Then
                transStart("Enable Volume Comps")
                avSet.ComputeVolumes = True
                transStop()
            Else
                Exit Sub
            End If
        End If

        ' Each OK closes the form, and the button that caused it is found through ActiveControl.
        ' The ignore, un-ignore and info buttons run their own pick loops and then show the dialog
        ' again. cmdOK and cmdRoom fall through to the height processing.
        While roomHtForm.ShowDialog = System.Windows.Forms.DialogResult.OK
            Select Case roomHtForm.ActiveControl.ToString
                Case roomHtForm.cmdIgnore.ToString
                    Call changeUpdates(True)
                    Continue While
                Case roomHtForm.cmdNoIgnore.ToString
                    Call changeUpdates(False)
                    Continue While
                Case roomHtForm.cmdRmInfo.ToString
                    Call roomInfo()
                    Continue While

            End Select

            ' If ActiveControl matches neither cmdOK nor cmdRoom, rooms stays empty and the
            ' no-rooms check below ends the command.
            Dim rmCollector As New FilteredElementCollector(doc)
            Dim rooms As IList(Of Element) = New List(Of Element)
            If roomHtForm.ActiveControl.Equals(roomHtForm.cmdOK) Then
                ' The category collector returns every room element, including unplaced ones.
                ' These are filtered out later by the Location and boundary checks.
                rooms = rmCollector.OfCategory(BuiltInCategory.OST_Rooms).ToElements
            ElseIf roomHtForm.ActiveControl.Equals(roomHtForm.cmdRoom) Then
                Dim roomSelectFilt As RoomSelectionFilter = New RoomSelectionFilter
' Target of two GoTo jumps: a declined single-room run and the end of a completed single-room run.
' Both send the user back to pick another room.
SingleRoom:
                Try
                    Dim roomRef = mdoc.Selection.PickObject(ObjectType.Element,
                                                            roomSelectFilt,
                                                            "Pick Room")

                    If roomRef IsNot Nothing Then
                        rooms.Clear()
                        rooms.Insert(0, doc.GetElement(roomRef.ElementId))
                    End If

                Catch ex As Exception
                    Continue While
                End Try

            End If
            If rooms.Count = 0 Then
                MsgBox("There are no rooms in this project. Please place rooms and try again.")
                Exit Sub
            End If

            Dim pfm As New ProgressForm
            ' The progress form is always created, so the closing calls later work in both modes,
            ' but it is shown only when more than one room is processed. abort is checked after
            ' every room, and clearing it here stops a leftover value from ending this run.
            If rooms.Count > 1 Then
                pfm.HelpButton = True
                pfm.Show()
                pfm.pBar.Minimum = 0
                pfm.pBar.Maximum = rooms.Count
                pfm.pBar.Step = 1
                myBringToFront(pfm)
                abort = False
            End If
            ' Only the first room is checked. setupParams binds both parameters to the whole Rooms
            ' category, so one room stands for all of them.
            If Not chkParExists(rooms(0), heightPar) Then
                setupParams()
            End If

            Dim viewName As String = "ZentaDex-FloorCeil"
            Dim vu3d As View3D = getViewByName(viewName)

            ' The view is built once and reused. Every category that can be hidden is hidden
            ' except Floors and Ceilings, so the ray casts that use this view hit only what it
            ' shows.
            If vu3d Is Nothing Then
                transStart("FloorCeilView")
                vu3d = CreateView3d(viewName, uidoc, Nothing, Nothing, False)
                transStart("FloorCeilView")
                For Each cat As Category In allCatsBindable
                    ' Categories that throw when their visibility is queried or set are skipped,
                    ' so one bad category does not stop the view setup.
                    Try
                        If cat.AllowsVisibilityControl(vu3d) Then
                            cat.Visible(vu3d) = False
                        End If
                    Catch ex As Exception
                    End Try

                Next
                getCat("Floors").Visible(vu3d) = True
                getCat("Ceilings").Visible(vu3d) = True
                transStop()
            End If
            Dim ignoredRoomMsg As String = ""
            Dim ignoredCount As Integer = 0
            Dim unboundRooms As String = ""
            Dim unboundCount As Integer = 0
            Dim heightCount As Integer = 0
            Dim badResult As String = ""
            ' The key is the phase id text followed by the element id text. Because it starts with
            ' the phase, sorting keeps rooms of the same phase near each other, so the view phase
            ' switch further down runs less often. Example: phase 12 and room 345 give the key
            ' "12345". SortedList.Add throws if a key repeats.
            Dim roomSorted As New SortedList(Of String, Room)
            For Each rm As Room In rooms
                Dim numPar As ElementId = rm.Parameter(BuiltInParameter.ROOM_PHASE_ID).AsElementId

                'need the phase id as integer value here 
                roomSorted.Add(numPar.IntegerValue.ToString & rm.Id.ToString, rm)
            Next
            'setup a transaction to process all rooms

            transStart("Room Height Update")

            ' Rooms replaced on another level are deleted only after the loop. Until then they
            ' stay valid while their parameters are copied.
            Dim deleteRms As New List(Of ElementId)
            Command.batchMode = True

            For nn As Integer = 0 To roomSorted.Count - 1
                Dim curRoom As Room = roomSorted.ElementAt(nn).Value
                ' A non-Nothing message means the room cannot be edited. The room is logged and
                ' skipped.
                Dim msg As String = myIsItemeditable(curRoom)
                If msg IsNot Nothing Then
                    badResult &= msg & vbCrLf
                    Continue For
                Else
                    If rooms.Count > 1 Then
                        ' DoEvents keeps the progress form responsive, which is how a request to
                        ' abort can take effect between rooms.
                        pfm.pBar.PerformStep()
                        pfm.label.Text = curRoom.Name
                        System.Windows.Forms.Application.DoEvents()
                    Else
                        'check if room is set to be ignored
                        If GetSetParVal(curRoom, disablePar, "NotSet") = "1" Then
                            If MsgBox("This room is set to be ignored. Do you wish to include this room in automatic processing?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                Call GetSetParVal(curRoom, disablePar, "0")
                            Else
                                If MsgBox("Process the room anyway", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                    GoTo SingleRoomStart
                                Else
                                    transRollBack(True)
                                    Command.batchMode = False
                                    GoTo SingleRoom
                                End If
                            End If
                        End If

                    End If
                    ' In a multi-room run, ignored rooms are counted and skipped. In single-room
                    ' mode the flag has already been cleared or bypassed by this point.
                    If GetSetParVal(curRoom, disablePar, "NotSet") = "1" Then
                        ignoredRoomMsg &= curRoom.Name & vbCrLf
                        ignoredCount += 1
                        Continue For
                    End If

                    ' A room with no Location has never been placed.
                    If curRoom.Location Is Nothing Then
                        unboundRooms &= curRoom.Name & ", Unplaced room" & vbCrLf
                        unboundCount += 1
                        Continue For
                    End If
                End If
' Entry point for the "process anyway" jump. The boundary check below is the only placement test
' on that path.
SingleRoomStart:
                If curRoom.GetBoundarySegments(New SpatialElementBoundaryOptions) Is Nothing Then
                    unboundRooms &= curRoom.Name & ", Unplaced room" & vbCrLf
                    unboundCount += 1
                    Continue For
                End If

' Re-entered after a room has been rebuilt on another level, so the new room goes through the base
' check again.
RoomLevelStart:
                Dim rlev As Level = curRoom.Level
                Dim roomPhaseID As ElementId = curRoom.Parameter(BuiltInParameter.ROOM_PHASE).AsElementId
                Dim viewphaseID As ElementId = vu3d.Parameter(BuiltInParameter.VIEW_PHASE).AsElementId

                ' The view is switched to the room's phase and regenerated so the ray cast sees
                ' the floors and ceilings of that phase.
                If Not roomPhaseID.Equals(viewphaseID) Then
                    vu3d.Parameter(BuiltInParameter.VIEW_PHASE).Set(roomPhaseID)
                    doc.Regenerate()
                End If
                Dim ri As New ReferenceIntersector(vu3d)
                Dim rmPt = (TryCast(curRoom.Location, LocationPoint)).Point
                ' A ray pointing straight down from the room point finds the nearest visible floor
                ' or ceiling below it, which is taken as the surface the room stands on.
                Dim rctx = ri.FindNearest(rmPt, New XYZ(0, 0, -1))

                If rctx Is Nothing = False Then
                    Dim cflo = myGetElement(rctx.GetReference.ElementId)
                    ' Revit's internal lengths are in feet, so a hit more than 0.01 ft below the
                    ' room point means the surface is not at the room's base. Example: room point
                    ' at 0, floor top at -0.5, so Proximity is 0.5 and this branch runs.
                    If rctx.Proximity > 0.01 Then
                        'see if bounding box is another level
                        Dim bb As BoundingBoxXYZ = cflo.BoundingBox(Nothing)
                        ' The room's level elevation is compared with the top of the hit element's
                        ' bounding box. Example: room level at 10, floor top at 0, levels at 0 and
                        ' 10: the starting difference is 10, level 0 differs by 0, so level 0 is
                        ' returned.
                        Dim bblevel As Level = closerLevel(curRoom.Level.ProjectElevation, bb.Max.Z, roomHtForm.cbHigher.Checked)
                        If bblevel Is Nothing = False Then
                            ' The nearest level is the room's own level, so no move is needed and
                            ' processing goes straight to the height measurement.
                            If bblevel.Id.IntegerValue.Equals(curRoom.LevelId.IntegerValue) Then
                                GoTo cont1
                            End If
                            ' Logged before the user is asked, so the line stays in the log even
                            ' if the switch is declined.
                            badResult &= curRoom.Name & ", has a closer matching Level " & wrap(bblevel.Name) & vbCrLf
                            If Not roomHtForm.cbAuto.Checked Then
                                If MsgBoxResult.Yes <> MsgBox(curRoom.Name & " on level " & myWrap(curRoom.Level.Name, """", False, False) & ", has a closer matching Level " & myWrap(bblevel.Name, """", False, False) & ". Switch level?", MsgBoxStyle.YesNo) Then
                                    GoTo cont1
                                End If
                            End If
                            Dim circ As PlanCircuit = Nothing
                            ' The circuit lookup serves only as a check that a region of the same
                            ' area exists on the target level. Occupied circuits are allowed,
                            ' because the old room is still placed at this point.
                            Dim rmUV As UV = getRoomCircuitUV(curRoom, circ)
                            Dim circ1 = getCircuitbyAreaAndLevel(curRoom.Area, bblevel, curRoom.Parameter(BuiltInParameter.ROOM_PHASE_ID).AsElementId, False)
                            If circ1 Is Nothing Then
                                badResult &= curRoom.Name & ", FAILED to shift room to Level " & wrap(bblevel.Name) & ". Failed to get room circuit." & vbCrLf
                                GoTo cont1
                            End If
                            ' The old room is unplaced before a new room is created at the same XY
                            ' on the target level. The old id is queued for deletion, its
                            ' parameters are copied, and the room number is carried over.
                            curRoom.Unplace()
                            Dim rmname = curRoom.Number
                            Dim newroom = doc.Create.NewRoom(bblevel, rmUV)
                            deleteRms.Add(curRoom.Id)
                            badResult &= "Copy Parameters" & vbCrLf
                            ' The brace characters in copyPars' text are turned into commas and
                            ' line breaks so the output fits the line-per-entry log format.
                            badResult &= copyPars(curRoom, newroom).Replace("{", ",").Replace("}", vbCrLf)
                            curRoom = newroom
                            curRoom.Number = rmname
                            If curRoom Is Nothing Then
                                badResult &= curRoom.Name & ", FAILED to shift room to Level " & wrap(bblevel.Name) & vbCrLf
                                doc.Create.NewRoom(curRoom, circ)
                                GoTo cont1
                            End If
                            badResult &= curRoom.Name & ", has been shifted to closer matching Level " & wrap(bblevel.Name) & vbCrLf
                            ' The new room goes through the phase and base checks again, since its
                            ' level, and possibly its floor, have changed.
                            GoTo RoomLevelStart
                        Else
                            ' No nearer level exists. If the floor top is below the level, the
                            ' lower offset is set to that negative distance. Example: level at 10,
                            ' floor top at 9.5 gives an offset of -0.5. A floor top above the
                            ' level is only logged.
                            Dim floorBB As BoundingBoxXYZ = cflo.BoundingBox(Nothing)
                            If floorBB.Max.Z < curRoom.Level.ProjectElevation Then
                                Dim changeLvlHeight As Double = floorBB.Max.Z - curRoom.Level.ProjectElevation
                                If curRoom.Parameter(BuiltInParameter.ROOM_LOWER_OFFSET).AsDouble <> changeLvlHeight Then
                                    badResult &= curRoom.Name & ", Lower Offset Adjusted " & unitsNativetoProjDisplay(CStr(changeLvlHeight)) & vbCrLf
                                    curRoom.Parameter(BuiltInParameter.ROOM_LOWER_OFFSET).Set(changeLvlHeight)
                                End If
                            Else
                                badResult &= curRoom.Name & ", may require Base adjustment. A floor exists above the bottom level of the room." & vbCrLf
                            End If
                        End If
                    End If
                Else
                    ' No visible floor or ceiling below the room point, so the base is left as it
                    ' is and the height step still runs.
                    badResult &= curRoom.Name & ", unable to find floor at base of room. Could be a phasing issue." & vbCrLf
                End If


' Height measurement: the upper offset is raised to 100 ft and the model is regenerated. The
' room's bounding box then stops at whatever room-bounding element closes it, and only reaches the
' full 100 when nothing does.
cont1:
                Dim rmBaseheight = curRoom.Parameter(BuiltInParameter.ROOM_UPPER_OFFSET)
                Dim currentRmBaseHt = rmBaseheight.AsDouble
                rmBaseheight.Set(100)
                Try
                    doc.Regenerate()
                Catch ex As Exception
                    Debug.Print(ex.Message)
                End Try

                Dim rmBBx = curRoom.BoundingBox(Nothing)
                'check for unbounded room
                If rmBBx Is Nothing Then
                    ' With no bounding box the original offset is put back, so a failed
                    ' measurement leaves the room unchanged.
                    badResult &= curRoom.Name & ", Bounding Box failed." & vbCrLf
                    rmBaseheight.Set(currentRmBaseHt)
                    Continue For
                End If
                ' Measured from the room's own level elevation, so it can be compared directly
                ' with the 100 ft probe value.
                Dim changeLvlHt As Double = rmBBx.Max.Z - curRoom.Level.ProjectElevation

                'is this room free from the influence of the level, if the level is not on exactly, base will be equal to level proj. elev.
                If Math.Abs(changeLvlHt - 100) > 0.0001 Then
                    curRoom.Parameter(BuiltInParameter.ROOM_UPPER_OFFSET).Set(changeLvlHt)

                    ' Counted and logged only when the value actually changes.
                    If changeLvlHt <> currentRmBaseHt Then
                        heightCount += 1
                        badResult &= curRoom.Name & ", Height by Room Bounds Updated to: " & unitsNativetoProjDisplay(changeLvlHt) & vbCrLf
                    End If
                Else

                    ' the level is is found to be ON, so now the room is influenced by the level and we need to find out how far up is surrounded by something


                    Dim roomPt As LocationPoint = TryCast(curRoom.Location, LocationPoint)
                    If roomPt Is Nothing Then
                        Continue For
                    End If
                    ri = New ReferenceIntersector(vu3d)
                    ' The ray starts 1 ft above the room point so that the floor the room stands
                    ' on is not hit. Find returns every hit along the ray, not just the nearest
                    ' one.
                    Dim midPt As XYZ = New XYZ(roomPt.Point.X, roomPt.Point.Y, roomPt.Point.Z + 1)
                    Dim botlvl As Level = curRoom.Level
                    Dim rIns = ri.Find(midPt, New XYZ(0, 0, 1))
                    Dim fceils As SortedList(Of Double, CeilingAndFloor)
                    fceils = New SortedList(Of Double, CeilingAndFloor)
                    Dim roofs As List(Of RoofBase) = New List(Of RoofBase)

                    For v As Integer = 0 To rIns.Count - 1
                        Dim rr = rIns(v)
                        Dim refr As Reference = rr.GetReference
                        Dim el As Element = doc.GetElement(refr.ElementId)

                        ' The type is compared exactly, so only elements whose runtime type is
                        ' Ceiling or Floor go into these branches.
                        If el.GetType.Equals(GetType(Ceiling)) Then
                            Dim ceil As Ceiling = TryCast(el, Ceiling)
                            If ceil Is Nothing Then
                                Continue For
                            End If
                            Dim ceilinglvl As Level = TryCast(myGetElement(ceil.LevelId), Level)
                            Dim ht As Double = ceil.Parameter(BuiltInParameter.CEILING_HEIGHTABOVELEVEL_PARAM).AsDouble
                            'create an updated ht value incase the ceiling is on a different floor
                            If botlvl.Equals(ceilinglvl) = False Then
                                ' Ceiling heights are stored relative to the ceiling's own level,
                                ' so they are moved into the room level's frame. Example: ceiling
                                ' on level 10 at 2.5, room on level 0, gives 12.5.
                                ht += ceilinglvl.ProjectElevation - botlvl.ProjectElevation
                            End If
                            Dim lvlChk As Double = ht
                            ' SortedList keys cannot repeat, so only the first element found at a
                            ' given height is kept.
                            If fceils.ContainsKey(lvlChk) = False Then
                                fceils.Add(lvlChk, ceil)
                            End If

                        ElseIf el.GetType.Equals(GetType(Floor)) Then
                            Dim flr As Floor = TryCast(el, Floor)
                            If flr Is Nothing Then
                                Continue For
                            End If
                            Dim flrlvl As Level = TryCast(myGetElement(flr.LevelId), Level)
                            Dim ht As Double = flr.Parameter(BuiltInParameter.FLOOR_HEIGHTABOVELEVEL_PARAM).AsDouble
                            ' the floor height param already includes the rOffset value
                            ht = ht + flrlvl.ProjectElevation - botlvl.ProjectElevation - flr.Parameter(BuiltInParameter.FLOOR_ATTR_THICKNESS_PARAM).AsDouble
                            If ht > 0 Then
                                Dim lvlChk As Double = ht
                                If fceils.ContainsKey(lvlChk) = False Then
                                    fceils.Add(lvlChk, flr)
                                End If
                            End If
                        Else

                            Dim rroof As RoofBase = TryCast(el, RoofBase)
                            If rroof Is Nothing = False Then
                                roofs.Add(rroof)
                            End If
                        End If

                    Next
                    If fceils.Count > 0 Then
                        ' The keys are sorted in ascending order, so Keys(0) is the lowest ceiling
                        ' or floor underside above the room, which becomes the new offset.
                        rmBaseheight.Set(fceils.Keys(0))
                        If fceils.Keys(0) <> currentRmBaseHt Then
                            heightCount += 1
                            badResult &= curRoom.Name & ", Height by Floor\Ceiling Updated to: " & unitsNativetoProjDisplay(fceils.Keys(0)) & vbCrLf
                        End If
                    Else
                        'may need to revert value to ZentaDexVal
                        rmBaseheight.Set(currentRmBaseHt)
                        unboundCount += 1
                        unboundRooms &= curRoom.Name & ", Has no useable upper limit item" & vbCrLf
                    End If
                End If

                ' The model is regenerated so the bounding box reflects the offset just set.
                Try
                    doc.Regenerate()
                Catch ex As Exception
                    Debug.Print(ex.Message)
                End Try

                Dim rmBBxtop = curRoom.BoundingBox(Nothing)
                If rmBBxtop Is Nothing Then

                    unboundCount += 1
                    unboundRooms &= curRoom.Name & ", Is not enclosed" & vbCrLf

                    Continue For

                End If
                ' The stored height is the full extent of the room's box, so it reflects both the
                ' lower and upper offsets set above.
                Dim rmHeight As Double = rmBBxtop.Max.Z - rmBBxtop.Min.Z
                Dim pFlag As Boolean = False
                ' pFlag is passed in and read back after the call. A True value adds an update
                ' line to the log.
                GetSetParVal(curRoom, heightPar, rmHeight, False, Nothing, True, , , , pFlag)
                If pFlag Then badResult &= curRoom.Name & ", RoomHeight_ZentaDex updated to: " & unitsNativetoProjDisplay(rmHeight) & vbCrLf
                ' Rolls back every room processed so far, not just the current one, because all of
                ' them share one transaction.
                If abort Then
                    transRollBack(True)
                    pfm.Close()
                    abort = False
                    Exit Sub
                End If
            Next


            ' Replaced rooms are deleted inside the same transaction, before the commit.
            If deleteRms.Count > 0 Then
                doc.Delete(deleteRms)
            End If
            transStop(True)
            Command.batchMode = False
            pfm.Close()

            If rooms.Count > 1 Then
                badResult = "Room heights checked for " & rooms.Count.ToString & " rooms." & myRepeat(vbCrLf, 2) & badResult
            End If
            If badResult.Length > 0 Then
                ' The log is split into lines, duplicate lines are removed, and the lines are
                ' joined again.
                badResult = arrayToString(checkForDuplicates(stringToSingleArray(badResult, vbCrLf)), vbCrLf, False)
            End If
            If ignoredCount > 0 Or unboundCount > 0 Or badResult.Length > 0 Then
                advancedErrorlogbox("Ignored " & ignoredCount.ToString & " rooms with DisableFinishUpdate_ZentaDex enabled." & vbCrLf & ignoredRoomMsg & vbCrLf & "Ignored " & unboundCount.ToString & " unbounded rooms." & vbCrLf & unboundRooms & vbCrLf & badResult, "Room Height Log", "OK", ",", vbCrLf, , , "ROOM HEIGHTS")
            Else
                MsgBox("All rooms are up to date")
            End If

            ' In single-room mode the flow returns to picking. A full run ends the dialog loop.
            If roomHtForm.ActiveControl.Equals(roomHtForm.cmdRoom) Then
                GoTo SingleRoom
            Else
                Exit While
            End If
        End While

    End Sub
    ''' <summary>
    ''' Returns the XY of the room's location point as a UV. When the location is not a
    ''' LocationPoint, the null dereference is caught and Nothing is returned.
    ''' </summary>
    Public Shared Function getRoomCircuitUV(room As Autodesk.Revit.DB.Architecture.Room, Optional ByRef retCirc As PlanCircuit = Nothing) As UV
        Try
            Dim rmPt As XYZ = (TryCast(room.Location, LocationPoint)).Point
            Return New UV(rmPt.X, rmPt.Y)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Finds the plan circuit on the level, and in the given phase when it can be resolved, whose
    ''' area is within 0.001 of the target. A circuit is returned only when exactly one matches.
    ''' Example: target 200, circuits of 200.0004 and 150, so only the first matches and is
    ''' returned.
    ''' </summary>
    Public Shared Function getCircuitbyAreaAndLevel(area As Double, level As Level, phaseID As ElementId, Optional ByVal ignoreCircuitswithRooms As Boolean = True) As PlanCircuit
        Dim circs As PlanTopology = Nothing
        If phaseID Is Nothing OrElse phaseID.Equals(ElementId.InvalidElementId) Then
            circs = doc.PlanTopology(level)
        Else
            Dim roomPhase As Phase = myGetElement(phaseID)
            If roomPhase Is Nothing Then
                circs = doc.PlanTopology(level)
            Else
                circs = doc.PlanTopology(level, roomPhase)
            End If
        End If

        Dim rsorted As New SortedList(Of Double, PlanCircuit)
        Dim dupFound As Boolean = False

        For Each circ As PlanCircuit In circs.Circuits

            ' The caller in RunMain passes False, so circuits that already contain a room still
            ' count as candidates there.
            If circ.IsRoomLocated And ignoreCircuitswithRooms Then
                'working with rooms in a host project, probably want to ignore circuits that already have rooms in them.
                Continue For
            End If
            Dim areaDif As Double = Math.Abs(circ.Area - area)
            If Math.Abs(circ.Area - area) < 0.001 Then
                ' Matches are keyed by their area difference. Two matches with an identical
                ' difference are flagged as a duplicate instead of being added twice.
                If rsorted.ContainsKey(areaDif) Then
                    dupFound = True
                Else
                    rsorted.Add(areaDif, circ)
                End If
            End If

        Next
        If rsorted.Count = 0 Then
            Return Nothing
        ElseIf rsorted.Count = 1 AndAlso Not dupFound Then
            Return rsorted.Values(0)
        Else
            MsgBox("Unable to determine a unique area for placing this room. Multiple empty circuits of Area " & unitsNativetoProjDisplay(area) & " found.")
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns the level nearest to rl that is strictly closer than the room's own level. Returns
    ''' Nothing when rl equals the room level or when no level beats it.
    ''' </summary>
    Private Function closerLevel(thisRoom As Room, ByVal rl As Double) As Level
        If thisRoom.Level.ProjectElevation = rl Then
            Return Nothing
        Else
            Dim newLvl As Level = thisRoom.Level
            Dim lvlDif As Double = Math.Abs(thisRoom.Level.ProjectElevation - rl)
            For j As Integer = 0 To lvls.Count - 1
                If Math.Abs(rl - lvls.ElementAt(j).Key) < lvlDif Then
                    lvlDif = Math.Abs(rl - lvls.ElementAt(j).Key)
                    newLvl = lvls.ElementAt(j).Value
                End If
            Next
            If newLvl.Id.Equals(thisRoom.Level.Id) Then
                Return Nothing
            Else
                Return newLvl
            End If
        End If

    End Function
    ''' <summary>
    ''' Returns Nothing when rl is within 0.0001 of planeRL. Otherwise returns the level strictly
    ''' closer to rl than planeRL is, or Nothing when there is none.
    ''' </summary>
    Private Function closerLevel(ByVal planeRL As Double, ByVal rl As Double, Optional ByVal mustBeAbove As Boolean = False) As Level
        If Math.Abs(planeRL - rl) <= 0.0001 Then
            Return Nothing
        End If
        If mustBeAbove = False Then
            Dim newLvl As Level
            Dim lvlDif As Double = Math.Abs(planeRL - rl)
            For j As Integer = 0 To lvls.Count - 1
                If Math.Abs(rl - lvls.ElementAt(j).Key) < lvlDif Then
                    lvlDif = Math.Abs(rl - lvls.ElementAt(j).Key)
                    newLvl = lvls.ElementAt(j).Value
                End If
            Next
            Return newLvl
        Else
            ' In above-only mode, only levels at or above rl count. The starting bound is planeRL
            ' minus rl, or 999 when planeRL is below rl. Example: planeRL at 10, rl at 9.5, bound
            ' 0.5: a level at 9.7 (0.2) wins, while level 10 (0.5) does not.
            Dim lvlDif As Double = planeRL - rl

            If lvlDif < 0 Then
                lvlDif = 999
            End If
            For j As Integer = 0 To lvls.Count - 1
                Dim difVal As Double = lvls.ElementAt(j).Key - rl
                If difVal >= 0 AndAlso difVal < lvlDif Then
                    lvlDif = difVal
                    closerLevel = lvls.ElementAt(j).Value
                End If
            Next
        End If

    End Function
    Private Function setupParams() As Boolean

        ' The ZentaDex shared parameter file is switched in before any definitions are read. The
        ' call near the end of the function passes different flags.
        setSharedParameterFileToZentaDex(False, True, False)
        setSharedParameterFileToZentaDex(False, False, False)
        ' When this check returns True, adding the parameters is skipped and the function goes
        ' straight to the final file switch.
        If chkDeleteProjParameter(disablePar) Then
        Else
            'confirm SPF is not read only


            If getWSIsEditable("Shared Parameters") = False Then
                MsgBox("Shared Parameters are not editable. Currently owned by " & getWSIsEditable("Shared Parameters", True))
                Return False
            End If
            If getWSIsEditable("Project Parameters") = False Then
                MsgBox("Project Parameters are not editable. Currently owned by " & getWSIsEditable("Project Parameters", True))
                Return False

            Else
                MsgBox("Adding the parameter " & wrap(heightPar, , , ",") & " to your project")
                transStart("Add RoomHeight Parameter")
                Dim parFlag As Boolean = False
                ' heightPar is passed twice with different arguments, the second time typed as
                ' Length. disablePar is added as Yes/No.
                ParameterChkAddSharedParamToFileForge(heightPar, "ZentaDex", True, True, Nothing, False, False, parFlag, "")
                parFlag = False
                ParameterChkAddSharedParamToFileForge(heightPar, "ZentaDex", False, True, SpecTypeId.Length, False, False, parFlag, "")
                parFlag = False
                ParameterChkAddSharedParamToFileForge(disablePar, "ZentaDex", False, True, SpecTypeId.[Boolean].YesNo, False, False, parFlag, "")
                Dim bics As Categories = mdoc.Document.Settings.Categories
                Dim catSet As CategorySet = mdoc.Document.Application.Create.NewCategorySet
                ' Both definitions are bound to the Rooms category only, inside the same
                ' transaction as the additions.
                catSet.Insert(bics(BuiltInCategory.OST_Rooms))
                ParameterAssociateToCategories(ParameterGetSharedDefinition(heightPar), catSet, True)
                ParameterAssociateToCategories(ParameterGetSharedDefinition(disablePar), catSet, True)
                transStop(True)

            End If
        End If
        setSharedParameterFileToZentaDex(True, False, False)

        Return True
    End Function
    ''' <summary>
    ''' One transaction wraps any number of picks. Each picked room gets disablePar set to the given
    ''' Boolean. Cancelling the pick ends the loop, and all the changes are then committed together.
    ''' </summary>
    Private Function changeUpdates(disableUpdates As Boolean) As Boolean
        Dim roomSelectFilt As RoomSelectionFilter = New RoomSelectionFilter
        transStart("EnableDisableUpdates")

        While True
            Try
                Dim msgText As String = "Pick room to have height updates disabled"
                If disableUpdates = False Then
                    msgText = "Pick room to have height updates enabled"
                End If
                Dim roomRef = mdoc.Selection.PickObject(ObjectType.Element,
                                                        roomSelectFilt,
                                                        msgText)

                If roomRef Is Nothing Then
                    Exit While
                End If
                Dim sel = CType(doc.GetElement(roomRef.ElementId), Room)
                Call GetSetParVal(sel, disablePar, disableUpdates)
            Catch ex As Exception
                Exit While
            End Try
        End While
        transStop()

    End Function
    ''' <summary>
    ''' Read-only pick loop that shows a listing of each picked room's parameters. It opens no
    ''' transaction because nothing is changed, and cancelling the pick ends it.
    ''' </summary>
    Private Function roomInfo() As Boolean
        Dim roomSelectFilt As RoomSelectionFilter = New RoomSelectionFilter
        While True
            Try
                Dim roomRef = mdoc.Selection.PickObject(ObjectType.Element,
                                                        roomSelectFilt,
                                                        "Pick Room")
                If roomRef Is Nothing Then
                    Exit While
                End If
                Dim sel = CType(doc.GetElement(roomRef.ElementId), Room)
                MsgBox(ListParsPublic(sel.Parameters))
            Catch ex As Exception
                Exit While
            End Try
        End While
    End Function

End Class
