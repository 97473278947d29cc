' Builds Revit floors from room boundaries, either room by room as the user picks them or for
' every room in the view or the model. Execute reads the choices from roomFloorsForm and passes
' the rooms to floorInRooms. floorInRooms picks a floor type for each room, optionally through
' getRoomFlooring, and draws the outline from the room's boundary loops. When door allowance is
' on, doorOffsets reshapes that outline so the floor runs into door openings. All of them add to
' one log string, which uses "{" between fields and "}" after each entry, and advancedErrorlogbox
' shows that log at the end.
Option Strict Off
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.UI.Events
Imports System.Collections.Generic
Imports System.Data

''' <summary>
''' Manual transaction mode means nothing here runs inside a transaction Revit supplies, so
''' floorInRooms opens its own transaction and transaction group for each room.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class roomFloors
    Implements IExternalCommand
    ''' <summary>
    ''' The button that holds focus when the dialog closes picks the mode: repeated single picks,
    ''' all rooms in the view, or all rooms in the model. Command.suspendUpdater stays True for the
    ''' whole run and is set back to False on the normal exit and before any exception is rethrown.
    ''' </summary>
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim uiapp As Autodesk.Revit.UI.UIApplication = commandData.Application
        Dim revitApp As Autodesk.Revit.ApplicationServices.Application = uiapp.Application
        Dim uidoc As UIDocument = uiapp.ActiveUIDocument
        Dim doc As Document = uidoc.Document
        myDocInit(commandData)
        Dim curview As View = setActiveView(Nothing, Nothing)
        Dim activeSketchPlane As SketchPlane = curview.SketchPlane
        Dim activeSkPlane As Plane = Nothing
        mySketchPlane(curview, activeSkPlane)
        Command.suspendUpdater = True
        Dim frm As New roomFloorsForm
        Dim returnMessage As String = ""
        ' Floor types are loaded once here and passed into every floorInRooms call, so the list is
        ' not read again for each pick.
        Dim flrTypes As List(Of FloorType) = myGetFloorTypes(doc, Nothing, True)
        If frm.ShowDialog = DialogResult.OK Then
            Dim rms As New List(Of Element)
            Dim rmsbase As List(Of Element)
            Dim IsPickRoom As Boolean = False
            Dim full As Boolean = frm.cbDoors.Checked
            If frm.ActiveControl.Name = frm.cmdPick.Name Then
                IsPickRoom = True
' Picking loops through GetSpace: each picked room is floored at once, then the user is asked for
' another room.
GetSpace:
                Dim pickedRef As Reference
                Try
                    rms.Clear()
                    pickedRef = MYactiveUIDoc.uidoc.Selection.PickObject(Selection.ObjectType.Element, New RoomSelectionFilter, "Select Room for Flooring")
                Catch ex As Exception
                    ' PickObject throws when the user cancels, for example with Escape, so this
                    ' catch is the normal way out of the picking loop; it jumps to finishme to
                    ' show the log gathered over all picks.
                    transStop(True, False, False)
                    GoTo finishme
                End Try
                If pickedRef Is Nothing Then Exit Function
                rms.Add(MYactiveDoc.doc.GetElement(pickedRef.ElementId))

            Else
                rmsbase = roomData.getrooms(doc, True, Nothing, Nothing, False, True, Nothing, False)
                rms = rmsbase
                IsPickRoom = False
            End If

            If frm.ActiveControl.Name = frm.cmdPick.Name Then
                Try
                    ' In pick mode no outer transaction group is used, so each room's floor
                    ' becomes its own undo step.
                    returnMessage += floorInRooms(rms, frm.comboFloors.Text, frm.comboFinish.Text, frm.cbDoors.Checked, CDbl(frm.tbOffset.Text), frm.cbOffsetbyThickness.Checked, frm.cbUseRoomFloor.Checked, frm.cbUseDefaultFloor.Checked, doc, flrTypes, frm.cbRoomNum.Checked, "RoomNumber_ZentaDex")
                Catch ex As Exception
                    Command.batchMode = False
                    Command.suspendUpdater = False  ' UPDATER
                    Throw
                End Try
                ' Returns to the prompt for the next room; the log keeps growing until the pick is
                ' cancelled.
                If IsPickRoom = True Then GoTo GetSpace
finishme:
                ' The "{" and "}" arguments match the field and entry separators that floorInRooms
                ' and getRoomFlooring write, and "Description{Room{Information" names the columns.
                advancedErrorlogbox(returnMessage, "Floor Creation Log", "OK", "{", "}", "Description{Room{Information", False, "ROOM Floors", False, 1.0, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, True, Nothing, False, Nothing, False)
            ElseIf frm.ActiveControl.Name = frm.cmdAllInView.Name Then

                ' The whole batch runs inside one transaction group. Assimilate then merges the
                ' per-room groups from floorInRooms into one undo step, and RollBack undoes them
                ' all if floorInRooms throws.
                rms = getAllofCategoryInstances(getCatbyID(BuiltInCategory.OST_Rooms, Nothing), True, Nothing, Nothing)
                Dim myGroup As TransactionGroup
                myGroup = New TransactionGroup(doc, "Creating " & rms.Count & " floors")
                myGroup.Start()
                Try
                    returnMessage += floorInRooms(rms, frm.comboFloors.Text, frm.comboFinish.Text, frm.cbDoors.Checked, CDbl(frm.tbOffset.Text), frm.cbOffsetbyThickness.Checked, frm.cbUseRoomFloor.Checked, frm.cbUseDefaultFloor.Checked, doc, flrTypes, frm.cbRoomNum.Checked, "RoomNumber_ZentaDex")
                Catch ex As Exception
                    If myGroup.HasStarted Then myGroup.RollBack()
                    Command.batchMode = False
                    Command.suspendUpdater = False  ' UPDATER
                    Throw
                End Try
                advancedErrorlogbox(returnMessage, "Floor Creation Log", "OK", "{", "}", "Description{Room{Information", False, "ROOM Floors", False, 1.0, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, True, Nothing, False, Nothing, False)
                ' The group is assimilated only after the log box is shown, so the floors stay
                ' uncommitted to the undo history while the log is open.
                myGroup.Assimilate()

            ElseIf frm.ActiveControl.Name = frm.cmdAllRooms.Name Then
                Dim myGroup As TransactionGroup
                myGroup = New TransactionGroup(doc, "Creating " & rms.Count & " floors")
                myGroup.Start()
                ' This branch passes False as the second argument where the all-in-view branch
                ' passes True; the room list is read after the group starts.
                rms = getAllofCategoryInstances(getCatbyID(BuiltInCategory.OST_Rooms, Nothing), False, Nothing, Nothing)
                Try
                    returnMessage += floorInRooms(rms, frm.comboFloors.Text, frm.comboFinish.Text, frm.cbDoors.Checked, CDbl(frm.tbOffset.Text), frm.cbOffsetbyThickness.Checked, frm.cbUseRoomFloor.Checked, frm.cbUseDefaultFloor.Checked, doc, flrTypes, frm.cbRoomNum.Checked, "RoomNumber_ZentaDex")
                Catch ex As Exception
                    If myGroup.HasStarted Then myGroup.RollBack()
                    Command.batchMode = False
                    Command.suspendUpdater = False  ' UPDATER
                    Throw
                End Try
                advancedErrorlogbox(returnMessage, "Floor Creation Log", "OK", "{", "}", "Description{Room{Information", False, "ROOM Floors", False, 1.0, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, True, Nothing, False, Nothing, False)
                myGroup.Assimilate()
            End If
        End If
        Command.suspendUpdater = False  ' UPDATER
        Return Autodesk.Revit.UI.Result.Succeeded
    End Function
    ''' <summary>
    ''' Finds the floor type named by the room's Floor Finish parameter. It compares each type first
    ''' by Name and then by its SYMBOL_NAME_PARAM value, and returns the first match. It returns
    ''' Nothing when the finish is blank or no type matches, and in every case it adds a log entry
    ''' to log.
    ''' </summary>
    Public Shared Function getRoomFlooring(rm As Architecture.Room, flrTypes As List(Of FloorType), ByRef log As String) As FloorType
        If flrTypes Is Nothing Then flrTypes = myGetFloorTypes(rm.Document, Nothing, True)
        Dim roomFlooring As String = rm.Parameter(BuiltInParameter.ROOM_FINISH_FLOOR).AsString
        If String.IsNullOrWhiteSpace(roomFlooring) Then
            log &= "Flooring type not set{" & rm.Number & "}"
            Return Nothing
        End If
        ' For a room numbered 101 with finish "Tile" this appends "Room flooring{101{Tile}".
        log &= "Room flooring{" & rm.Number & "{" & roomFlooring & "}"
        For Each flrtyp As FloorType In flrTypes
            If flrtyp.Name = roomFlooring Then
                Return flrtyp
            Else
                If flrtyp.Parameter(BuiltInParameter.SYMBOL_NAME_PARAM).AsString = roomFlooring Then
                    Return flrtyp
                End If
            End If
        Next
        log &= "Flooring type not found{" & roomFlooring & "}"
        Return Nothing
    End Function

    ''' <summary>
    ''' Creates one floor per room and returns the accumulated log. It returns Nothing if the user
    ''' aborts through the progress form. A room that fails with door allowance is queued and run
    ''' again, once, without it. Each room gets its own transaction group, so a failure in one room
    ''' does not undo the floors made for earlier rooms.
    ''' </summary>
    Public Shared Function floorInRooms(rms As List(Of Element), flrTypeName As String, wallBoundaryLoc As String, processDoors As Boolean, flrOffset As Double, offsetbyThickness As Boolean, useRoomFlooring As Boolean, Optional useRoomFlooringUseDefaultIfNotFound As Boolean = True, Optional doc As Document = Nothing, Optional flrTypes As List(Of FloorType) = Nothing, Optional assignRmNums As Boolean = False, Optional RmNumPar As String = "RoomNumber_ZentaDex") As String

        If doc Is Nothing Then doc = MYactiveDoc.doc
        If flrTypes Is Nothing Then flrTypes = myGetFloorTypes(doc, Nothing, True)
        Dim returnmessage As String = ""
        ' Only the first room is checked for the room-number parameter. When it is absent, a
        ' shared text parameter is created and bound to the Floors category before any floor is
        ' made, so GetSetParVal can write to the new floors later.
        If assignRmNums = True AndAlso rms.Count > 0 Then
            Dim rmE As Element
            rmE = rms.First()
            If Not chkParExists(rmE, RmNumPar) Then
                Dim roomNumCatSet As CategorySet = getCatbyID(BuiltInCategory.OST_Floors, doc).myAsCategorySet
                Dim err As String = ""
                If Not chkCreateSharedProjectParameterAndAssociateToProjectOrCatsForge(RmNumPar, True,
                                                                                               SpecTypeId.String.Text,
                                                                                               True,
                                                                                               doc,
                                                                                               False, True, roomNumCatSet, err, False, BuiltInParameterGroup.INVALID, False, "") Then
                    returnmessage &= "Unable to Create RoomNumber association parameter{" & RmNumPar & "}"
                End If
                ' Any error text from the parameter creation is logged as its own entry, even when
                ' that text is empty.
                returnmessage &= err & "}"
            End If
        End If

        setActiveView(Nothing, Nothing)
        Dim flrSymb As FamilySymbol = Nothing
        Dim cnt As Integer = 0
        ' The progress bar is sized to the first pass; the retry pass steps the same bar again.
        Dim pbar As ProgressForm = Utils.progressBar(rms.Count, "Floor Creation", True)
        Dim rmsforRetry As New List(Of Element)
        Dim isRetry As Boolean = False
        Command.batchMode = True
' The retry pass re-enters the loop at this label with only the queued rooms.
trans1:
        For Each rmE As Element In rms
            Dim rm As Architecture.Room = rmE
            pbar.label.Text = "Processing: " & rm.Name
            pbar.pBar.PerformStep()
            ' Rooms with no location or a perimeter of almost zero have no usable boundary, so
            ' they are skipped without a log entry.
            If rm.Location Is Nothing Then GoTo skiproom
            If nearlyequals(rm.Perimeter, 0, 0.00000001) Then GoTo skiproom

            Dim rgGeoElem As GeometryElement = rm.ClosedShell
            Dim pLine As List(Of Line) = Nothing
            Dim pts As List(Of XYZ) = Nothing
            Dim lns As SortedList(Of String, List(Of XYZ)) = Nothing
            faceUtils.GetSolid(rgGeoElem, pLine, pts, lns)
            ' The combo text decides which face of the bounding walls the outline follows; any
            ' text not listed keeps Finish.
            Dim rmBdLoc As SpatialElementBoundaryLocation = SpatialElementBoundaryLocation.Finish
            Select Case wallBoundaryLoc
                Case "Center"
                    rmBdLoc = SpatialElementBoundaryLocation.Center
                Case "Core Center"
                    rmBdLoc = SpatialElementBoundaryLocation.CoreCenter
                Case "Finish"
                    rmBdLoc = SpatialElementBoundaryLocation.Finish
                Case "Core Faces"
                    rmBdLoc = SpatialElementBoundaryLocation.CoreBoundary
            End Select
            Dim fl As FloorType = Nothing
            ' If no type has the name flrTypeName, First throws. That happens before the Try
            ' below, so it ends the run and reaches the catch in Execute.
            If useRoomFlooring Then
                fl = getRoomFlooring(rm, flrTypes, returnmessage)
                If fl Is Nothing Then
                    If useRoomFlooringUseDefaultIfNotFound Then
                        fl = flrTypes.Where(Function(a) a.Name = flrTypeName).ToList.First
                        returnmessage &= "Using default flooring{" & rm.Name & "{" & flrTypeName & "}"
                    Else
                        ' With default fallback off, a room without a matching type is logged and
                        ' skipped before any transaction starts.
                        returnmessage &= "Floor type not found. No floor created.{" & rm.Name & "}"
                        Continue For
                    End If
                End If
            Else
                fl = flrTypes.Where(Function(a) a.Name = flrTypeName).ToList.First
                returnmessage &= "Using default flooring{" & rm.Name & "{" & flrTypeName & "}"
            End If
            Dim rmFloorCurves As New CurveArray
            Dim sbop As New SpatialElementBoundaryOptions With {
                                        .SpatialElementBoundaryLocation = rmBdLoc,
                                        .StoreFreeBoundaryFaces = True
                                    }
            Dim bdrys As IList(Of IList(Of BoundarySegment)) = rm.GetBoundarySegments(sbop)
            Dim rmboundarycurve As IList(Of BoundarySegment)
            Dim rmProcessedBoundaries As New List(Of ElementId)
            ' Only the first boundary loop, the outer one, builds the floor outline here. Any
            ' later loops become openings once the floor exists.
            For bd As Integer = 0 To 0
                rmboundarycurve = bdrys.ElementAt(bd)

                If processDoors = True Then
                    ' The door outline is built inside the Try below, which falls back to the room
                    ' boundary. Only the active-view check that doorOffsets starts with is made here,
                    ' once per room and outside the room's transaction, so it can still switch away
                    ' from a view that has no type.
                    Try
                        setActiveView(Nothing, Nothing)
                    Catch ex As Exception
                    End Try
                Else
                    For Each bdseg As BoundarySegment In rmboundarycurve
                        rmFloorCurves.Append(bdseg.GetCurve)
                    Next
                End If
            Next
            ' The transaction sits inside a per-room group so that the floor and its openings,
            ' which need several commits, collapse into one step when the group is assimilated.
            Dim trans As Transaction = New Transaction(doc, "Place Floor - " & rm.Name)
            Dim myGroup As TransactionGroup
            myGroup = New TransactionGroup(doc, "Create Floor - " & rm.Name)
            myGroup.Start()
            trans.Start()
            Command.batchMode = True

            Dim flr As Floor = Nothing
            Try
                If processDoors Then
                    Dim rmCurves As CurveArray = Nothing
                    Try
                        ' doorOffsets gets the same first loop, with door notches added. On
                        ' success the jump skips the plain outline below. If it fails, the plain
                        ' outline is rebuilt from bdrys(0) and the floor is created from that.
                        rmCurves = doorOffsets(rm, bdrys(0))
                        flr = Floor.Create(doc, rmCurves.myCrvArrayasCrvLoop, fl.Id, rm.Level.Id)
                        GoTo floorCreated
                    Catch ex As Exception
                        returnmessage &= "Failed creating door outline{" & rm.Name & "{Using room boundary}"
                        rmFloorCurves = New CurveArray
                        For Each bdseg As BoundarySegment In bdrys(0)
                            rmFloorCurves.Append(bdseg.GetCurve)
                        Next
                    End Try
                End If
                flr = Floor.Create(doc, rmFloorCurves.myCrvArrayasCrvLoop, fl.Id, rm.Level.Id)
floorCreated:
                ' The offset typed in project units is converted to internal units. With
                ' offsetbyThickness on, the type's default thickness replaces it, so a 0.5 ft
                ' thick type is raised by 0.5 ft.
                Dim FlrOffs As Double = unitsProjtoNative(flrOffset, Nothing)
                If offsetbyThickness = True Then FlrOffs = fl.Parameter(BuiltInParameter.FLOOR_ATTR_DEFAULT_THICKNESS_PARAM).AsDouble
                ' For a Double, Nothing is 0, so an offset of exactly 0 leaves the floor's height
                ' above level unchanged.
                If Not FlrOffs = Nothing Then
                    flr.Parameter(BuiltInParameter.FLOOR_HEIGHTABOVELEVEL_PARAM).Set(FlrOffs)
                End If

                cnt += 1
                ' The floor must be committed before NewOpening can cut it. Each inner loop, for
                ' example a column or shaft hole, then gets its own commit, and a new transaction
                ' is started for the steps after it.
                If bdrys.Count > 1 Then
                    trans.Commit()
                    For rmb = 1 To bdrys.Count - 1  'multiple boundaries
                        rmboundarycurve = bdrys.ElementAt(rmb)
                        rmFloorCurves.Clear()
                        For Each bdseg As BoundarySegment In rmboundarycurve
                            rmFloorCurves.Append(bdseg.GetCurve)

                        Next
                        If Not trans.HasStarted Then trans.Start()
                        doc.Create.NewOpening(flr, rmFloorCurves, False)
                        trans.Commit()
                        trans.Start()
                    Next
                End If
                ' The room number is copied onto the floor so the floor can be matched back to its
                ' room.
                If assignRmNums = True Then
                    GetSetParVal(flr, RmNumPar, rm.Number, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                End If
                returnmessage &= "Created floor for{" & rm.Name & "}"

            Catch ex As Exception

                ' On the first pass, a failure with door allowance before a floor exists queues the
                ' room for a retry without doors. Otherwise, failures are logged as final.
                If processDoors And isRetry = False And flr Is Nothing Then
                    returnmessage &= "FAILED: Floor Curveloop with Doors failed{Trying without door allowance}"
                    rmsforRetry.Add(rm)
                Else

                    returnmessage &= "FAILED: Floor creation for{" & rm.Name & "}"
                End If

            End Try
            ' Commits whatever is still open, whether the floor succeeded or failed, and then
            ' folds the room's transactions into one undo step.
            If trans.HasStarted Then trans.Commit()
            If myGroup.HasStarted Then myGroup.Assimilate()

            ' Pumping window messages lets the progress form's cancel set Abort. The flag is reset
            ' here, so the next run starts clean, and the rooms already done are kept.
            System.Windows.Forms.Application.DoEvents()
            If Abort = True Then
                pbar.Close()
                Abort = False
                Command.batchMode = False
                If trans.HasStarted Then trans.Commit()
                If myGroup.HasStarted Then myGroup.Commit()
                Return Nothing
            End If
skiproom:
        Next
        ' The retry runs only once: isRetry stops a second pass, and turning off processDoors
        ' makes the queued rooms take the plain-boundary path.
        If (rmsforRetry.Count > 0 And processDoors And isRetry = False) Then
            returnmessage &= "}Processing FAILED rooms without Door allowance}"
            Dim curRMs As New List(Of Element)
            For Each rm As Element In rmsforRetry
                curRMs.Add(rm)
            Next
            rmsforRetry.Clear()
            rms = curRMs
            processDoors = False
            isRetry = True
            GoTo trans1
        End If
        pbar.Dispose()
        Command.batchMode = False
        Return returnmessage
    End Function

    ''' <summary>
    ''' Returns the room's outer boundary as a CurveArray in which every boundary segment next to a
    ''' door that serves this room is notched out to the wall's location line across the door width.
    ''' Segments without such doors are copied unchanged. flpt keeps the first point added and slpt
    ''' the last, and they are used to close the loop at the end.
    ''' </summary>
    Public Shared Function doorOffsets(ByVal myspace As Architecture.Room, rmbil As IList(Of BoundarySegment)) As CurveArray
        Dim checkcurves As New List(Of Curve)
        Dim prevCurve As Curve = Nothing
        Dim doorOffs1 As List(Of XYZ)
        Dim myarray As CurveArray = New CurveArray
        Dim i As Integer = 0
        Dim doors As New List(Of ElementId)
        Dim localview As View = setActiveView(Nothing, Nothing)
        Dim myspaces = myRemoveBoundarySegmentsAsList(rmbil)

        Dim flpt As XYZ = Nothing
        Dim slpt As XYZ = Nothing

        ' doors collects door ids across all segments, so a door seen from two segments, such as
        ' at a wall join, is applied only once.
        For Each curve As myRoomFloorLinesandWalls In myspaces
            Dim curveLen As Double = curve.Line.Length
            Dim cwall As Wall = Nothing
            Dim currWalls As New List(Of Wall)
            Dim currWallDoors As New List(Of ElementId)
            For Each wallid As ElementId In curve.WallIDs
                cwall = TryCast(myGetElement(wallid, Nothing), Wall)
                If cwall IsNot Nothing Then
                    currWalls.Add(cwall)
                    Dim thisWallDoors As List(Of ElementId) = cwall.FindInserts(True, False, False, False)
                    If thisWallDoors IsNot Nothing AndAlso thisWallDoors.Count <> Nothing Then
                        For Each door As ElementId In thisWallDoors
                            Dim currDoor As FamilyInstance = TryCast(myGetElement(door, Nothing), FamilyInstance)
                            If currDoor IsNot Nothing Then
                                Dim doorctr As XYZ = myMidPoint(currDoor.BoundingBox(Nothing))
                                doorctr = TryCast(currDoor.Location, LocationPoint).Point
                                Dim curvestart As Line = Line.CreateBound(curve.Line.GetEndPoint(0).myZeroZ, doorctr.myZeroZ)
                                Dim curveend As Line = Line.CreateBound(curve.Line.GetEndPoint(1).myZeroZ, doorctr.myZeroZ)
                                ' The door is kept only if its plan position lies between the
                                ' segment's ends. For a segment from (0,0) to (10,0), a door at
                                ' (4,0) gives directions (1,0) and (-1,0), which differ, so it is
                                ' kept. A door at (12,0) gives (1,0) twice, so it is dropped.
                                If Not nearlyequals(curvestart.Direction, curveend.Direction, 0.2, False, False, -1.0) Then
                                    currWallDoors.Add(door)
                                End If
                            End If
                        Next
                    End If
                End If

            Next

            ' Segments with no wall, or no door within their span, are copied as they are.
            If currWalls Is Nothing OrElse currWalls.Count = Nothing Then

                myarray.Append(curve.Line)
                If flpt Is Nothing Then flpt = curve.Line.GetEndPoint(0)
                slpt = curve.Line.GetEndPoint(1)
                GoTo nextcurve
            End If
            If currWallDoors Is Nothing OrElse currWallDoors.Count = Nothing Then
                myarray.Append(curve.Line)
                If flpt Is Nothing Then flpt = curve.Line.GetEndPoint(0)
                slpt = curve.Line.GetEndPoint(1)
                GoTo nextcurve
            End If

            Dim wlDoors As New List(Of FamilyInstance)

            Dim wiDoors As New List(Of ElementId)
            Dim thisdoorLoc As New List(Of Reference)
            Dim thisdoorloc2 As New List(Of ReferencePlane)
            Dim wldoorlin As New List(Of Line)
            For Each fiId As ElementId In currWallDoors
                Dim wlDoor As Element = myGetElement(fiId, Nothing)
                Dim fi As FamilyInstance = TryCast(wlDoor, FamilyInstance)
                Dim doorthick As Double = 0

                If fi IsNot Nothing Then
                    ' The type's width parameter is used as the door's opening length; openings
                    ' hosted in walls are skipped.
                    doorthick = fi.Symbol.Parameter(BuiltInParameter.FAMILY_WIDTH_PARAM).AsDouble
                Else
                    If TypeOf (wlDoor) Is Opening Then GoTo fin1

                End If


                If fi IsNot Nothing Then
                    Dim catID As Integer = fi.Category.Id.IntegerValue
                    ' Only family instances of the one category checked here are used as doors,
                    ' and only when this room is their from-room or to-room. This stops a door in
                    ' a shared wall from notching both rooms unless it serves both.
                    If catID.Equals(-2000023) Then
                        Dim fromRm As Architecture.Room = fi.myGetRoom(roomType.FromRoom, False, False)
                        Dim toRm As Architecture.Room = fi.myGetRoom(roomType.ToRoom, False, False)
                        If ((fromRm IsNot Nothing AndAlso fromRm.Id = myspace.Id) OrElse (toRm IsNot Nothing AndAlso toRm.Id = myspace.Id)) AndAlso
                            Not doors.Contains(fi.Id) Then
                            doors.Add(fi.Id)
                            wlDoors.Add(fi)
                            wiDoors.Add(fiId)
                            Dim wall As Wall = TryCast(fi.Host, Wall)
                            Dim wallline As Line = myWallCurveAsLine(wall, 0, False)
                            Dim ThckInt = TryCast(myGetElement(wall.GetTypeId, Nothing), WallType).Width
                            ' The door's opening edges are found on the wall's interior side
                            ' faces, where an edge whose length matches the door width marks the
                            ' top or bottom of the opening.
                            Dim sidefaces As List(Of Reference) = HostObjectUtils.GetSideFaces(wall, ShellLayerType.Interior)
                            For Each sideface In sidefaces
                                If sideface.ElementReferenceType = ElementReferenceType.REFERENCE_TYPE_SURFACE Then
                                    Dim geofac As PlanarFace = TryCast(fi.Host.GetGeometryObjectFromReference(sideface), PlanarFace)
                                    If geofac IsNot Nothing Then
                                        Dim geofacLn As List(Of Curve) = Nothing
                                        faceUtils.getFaceasCurveloop(geofac, geofacLn, Nothing)

                                        For Each curveLn As Line In geofacLn
                                            If nearlyequals(doorthick, curveLn.ApproximateLength, 0.001) Then
                                                Dim dctr As XYZ = myMidPoint(fi.BoundingBox(localview))
                                                Dim fc As XYZ = XYZMath.Midpoint(curveLn.GetEndPoint(0), curveLn.GetEndPoint(1))
                                                ' The edge must sit within one door width, measured
                                                ' flat, of the door's bounding-box centre in the
                                                ' view, so edges of other openings in the same wall
                                                ' are ignored.
                                                If XYZMath.FindDistance(dctr, fc.mySetZ(dctr.Z), False) < doorthick Then
                                                    Try
                                                        Dim u As XYZ, vl As XYZ
                                                        u = curveLn.GetEndPoint(0).mySetZ(wallline.GetEndPoint(0).Z)
                                                        vl = curveLn.GetEndPoint(1).mySetZ(wallline.GetEndPoint(0).Z)
                                                        ' Both edge ends are set to the wall line's height
                                                        ' and projected onto that line. This gives the
                                                        ' door's span on the wall's location line, usually
                                                        ' set off from the room boundary.
                                                        Dim i0 As XYZ = XYZMath.projectPointtoLine(u, wallline)
                                                        Dim i1 As XYZ = XYZMath.projectPointtoLine(vl, wallline)
                                                        wldoorlin.Add(Line.CreateBound(i0, i1))
                                                    Catch ex As Exception
                                                    End Try
                                                End If
                                            End If


                                        Next
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
fin1:
            Next

            ' If no door passed the room and face tests, the segment is copied unchanged.
            If wlDoors.Count = Nothing Then
                myarray.Append(curve.Line)
                If flpt Is Nothing Then flpt = curve.Line.GetEndPoint(0)
                slpt = curve.Line.GetEndPoint(1)
                GoTo nextcurve
            End If
            Dim hostLine As Line = TryCast(curve.Line, Line)
            If hostLine Is Nothing Then
                myarray.Append(curve.Line)
                If flpt Is Nothing Then flpt = curve.Line.GetEndPoint(0)
                slpt = curve.Line.GetEndPoint(1)
            Else
                Dim fullepts As List(Of XYZ) = Nothing
                Dim flines As List(Of Line) = Nothing
                Dim orgpl As Line = curve.Line

                Dim orgv1 As XYZ = orgpl.GetEndPoint(0)
                Dim orgv2 As XYZ = orgpl.GetEndPoint(1)
                flines = New List(Of Line)
                fullepts = New List(Of XYZ)
                ' The segment ends and every door-span end are sorted along the segment. The walk
                ' below then meets each door span as two neighbouring off-line points between the
                ' segment's own ends.
                fullepts.Add(orgv1)
                fullepts.Add(orgv2)
                For Each cl As Line In wldoorlin
                    fullepts.Add(cl.GetEndPoint(0))
                    fullepts.Add(cl.GetEndPoint(1))
                    If nearlyequals(cl.Direction, orgpl.Direction, 0.001, False, False, -1.0) Then
                        flines.Add(cl)
                    Else
                        flines.Add(Line.CreateBound(cl.GetEndPoint(1), cl.GetEndPoint(0)))
                    End If
                Next
                fullepts.Sort(New myXYZSorter(orgpl))
                Dim vplanes As XYZ = XYZMath.vectorNormal(orgpl.Direction)
                Dim ptstoPlace As New List(Of XYZ)
                ' Each off-line point is bracketed by the point myIsOnline gives back on the
                ' boundary, and the next point is taken with it. With a boundary from (0,0) to
                ' (10,0) and a door span from (4,-0.5) to (7,-0.5), the points are
                ' (0,0),(4,0),(4,-0.5),(7,-0.5),(7,0),(10,0), which is a rectangular notch.
                For e = 0 To fullepts.Count - 1
                    Dim cpt As XYZ = fullepts(e)
                    Dim ptc As XYZ = Nothing
                    If myIsOnline(cpt, orgpl, ptc) = True Then
                        ptstoPlace.Add(cpt)
                    Else
                        ptstoPlace.Add(ptc)
                        ptstoPlace.Add(cpt)
                        ptstoPlace.Add(fullepts(e + 1))
                        Dim ptc1 As XYZ = Nothing
                        myIsOnline(fullepts(e + 1), orgpl, ptc1)
                        ptstoPlace.Add(ptc1)
                        e += 1
                    End If
                Next
                ' Neighbouring points within 0.001 of each other are skipped, because
                ' Line.CreateBound rejects curves that short.
                For e = 0 To ptstoPlace.Count - 2
                    Dim pt1 As XYZ = ptstoPlace(e)
                    Dim pt2 As XYZ = ptstoPlace(e + 1)
                    If Not nearlyequals(pt1, pt2, 0.001, False, False, -1.0) Then
                        myarray.Append(Line.CreateBound(ptstoPlace(e), ptstoPlace(e + 1)))
                        If flpt Is Nothing Then flpt = ptstoPlace(e)
                        slpt = ptstoPlace(e + 1)
                    End If
                Next
            End If

nextcurve:
        Next
        ' If the last point does not meet the first one, a closing line is added so the array
        ' forms a loop that Floor.Create can take.
        If Not nearlyequals(slpt, flpt, 0.001, False, False, -1.0) Then
            myarray.Append(Line.CreateBound(slpt, flpt))

        End If
        Return myarray

    End Function
    ''' <summary>
    ''' Returns Nothing for every argument without looking at the object.
    ''' </summary>
    Public Shared Function getGeomObjectType(geomobj As GeometryObject) As Object
        Return Nothing
    End Function
End Class
