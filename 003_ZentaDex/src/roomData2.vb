' Lays out room documentation in Revit: it measures rooms from their boundary segments, crops
' plan, 3D and elevation views around them, builds elevation callouts with annotation families,
' and places the resulting views, schedules and key plan on a sheet. getRoomSize returns a room's
' two dimensions, its wall angle and the wall lines that other room-based helpers consume. The
' crop helpers (simpleRoomCrop, cropbox2d, cropbox3D, rotatedboundingbox, rotateSectionBox,
' rotateCroppedView) each derive a box or crop shape from room geometry mapped through an optional
' link transform. Several methods stop and restart transactions part-way through via
' Utils.transStart/transStop, so the transaction a caller holds on return can differ from the one
' held on entry. The remaining helpers collect room parameters into string tables, colour grid
' rows by which plans and sheets already exist, order lines and sections, offset curve loops and
' manage external processes.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture


''' <summary>
''' Holds only Shared members and no fields, so nothing is kept between calls and every member is
''' reached as roomData2.member.
''' </summary>
Public Class roomData2


    ''' <summary>
    ''' Crops a plan to the room's bounding box grown by planoffset and mapped through linktrans.
    ''' The grown box and the angle of mwdir go back to the caller through bb and ang; ang is
    ''' computed here but not applied to the view. A missing box is only logged, and a box the view
    ''' rejects twice is dropped after an optional debug log entry.
    ''' </summary>
    Public Shared Sub simpleRoomCrop(ByRef p As ViewPlan, room As Room, planoffset As Double, mwdir As XYZ, linktrans As Transform, ByRef log As String, Optional ByRef bb As BoundingBoxXYZ = Nothing, Optional ByRef ang As Double = 0)
        ' Removing any custom crop shape first returns the view to a rectangular crop, so the
        ' CropBox assignment below sets the whole crop region.
        p.GetCropRegionShapeManager().RemoveCropRegionShape()
        '2 Create Dummy Cropbox
        bb = Utils.growBox(room.BoundingBox(Nothing), planoffset, False, True, linktrans)
        ang = XYZMath.vectorToAngle(mwdir, False, True, True, Nothing, False)
        If bb IsNot Nothing Then
            Try
                p.CropBox = bb
            Catch ex As Exception
                Try
                    ' On the retry the box is rebuilt through myOrderBB before it is assigned
                    ' again; if that also throws, the logged message is the first exception's, not
                    ' the second's.
                    bb = myOrderBB(bb)
                    p.CropBox = bb
                Catch ex2 As Exception
                    If Command.debugAr Then Utils.writelog(ex.Message, "", False, False, False, False, Command.debugVerbose, False)
                End Try
            End Try

        Else
            ' Log entries use "{" between fields and "}" to close an entry, the same format the
            ' other methods append to log.
            log &= "FAILED: Bounding Box is nothing{" & p.myName & "{for{" & room.Number & " - " & room.Name & "}"
        End If
    End Sub
    ''' <summary>
    ''' Moves plan views to the front of the list and onto row 0, keeping the others after them in
    ''' their original order. When there are no plans the same list instance comes back untouched.
    ''' </summary>
    Public Shared Function putPlansFirst(vvals As List(Of myViewPortSheetSpacerDataClass)) As List(Of myViewPortSheetSpacerDataClass)
        Dim plansFirst As New List(Of myViewPortSheetSpacerDataClass), others As New List(Of myViewPortSheetSpacerDataClass)
        For Each v As myViewPortSheetSpacerDataClass In vvals
            If v.View IsNot Nothing Then
                ' The type's full name is lowercased and searched for "plan", so any view class
                ' whose name contains that word counts; key plans are excluded explicitly, and
                ' entries with no view always go to the others.
                If v.View.GetType.ToString.ToLower.Contains("plan") And Not v.IsKeyPlan Then
                    plansFirst.Add(v)
                Else
                    others.Add(v)
                End If
            Else
                others.Add(v)
            End If
        Next
        If plansFirst.Count > 0 Then
            'put the fp at the top
            Dim topRw As Integer = plansFirst.First.Row
            For Each plan As myViewPortSheetSpacerDataClass In plansFirst
                plan.Row = 0 'force to be first row so 1d and rcp views don't appear above.
            Next
            ' Others above that row move down one so row 0 stays free for the plans. Example:
            ' first plan on row 2 and others on rows 0, 1 and 3 end up on rows 1, 2 and 3.
            For Each nod As myViewPortSheetSpacerDataClass In others
                If nod.Row < topRw Then nod.Row += 1
            Next
        Else
            Return vvals
        End If
        For Each v As myViewPortSheetSpacerDataClass In others
            plansFirst.Add(v)
        Next
        Return plansFirst


    End Function


    ''' <summary>
    ''' Measures a room from its finish boundary and returns {shorter dimension, longer dimension},
    ''' setting angleOfLengthDegrees from the longest combined segment. Returns Nothing when the
    ''' room has no boundary loops. Boundary lines are merged into segment groups by segs.myAdd, and
    ''' those groups become myRoomLines in wallSegs. Because the branches below add to wallSegs,
    ''' callers need to pass a list for it. requiresAllWalls is set when the walls are not mutually
    ''' square, when allWalls is asked for, or when any boundary curve is not a line; wasEstimated
    ''' flags the bounding-box fallback.
    ''' </summary>
    Public Shared Function getRoomSize(room As Room, ByRef angleOfLengthDegrees As Double, Optional decPlaces As Integer = 2, Optional ByRef wasEstimated As Boolean = False,
                                      Optional linkTrans As Transform = Nothing, Optional ByRef wallSegs As List(Of myRoomLines) = Nothing, Optional minWallLength As Double = 0,
                                          Optional allWalls As Boolean = False, Optional wallGrid As Boolean = False,
                                          Optional ByRef requiresAllWalls As Boolean = False, Optional forCrop As Boolean = False, Optional ByRef rawCurves As List(Of Curve) = Nothing) As String()
        ' Identity leaves host-model rooms in place; for linked rooms every boundary curve is
        ' moved into host coordinates.
        If linkTrans Is Nothing Then linkTrans = Transform.Identity


        Dim optns As New SpatialElementBoundaryOptions
        ' Finish location measures at the room-side faces of bounding elements rather than at wall
        ' centrelines, so the dimensions are clear inside sizes.
        optns.SpatialElementBoundaryLocation = SpatialElementBoundaryLocation.Finish
        Dim blist As IList(Of IList(Of BoundarySegment)) = room.GetBoundarySegments(optns)
        ' There is one inner list per boundary loop, so rooms with holes give more than one
        ' sector; all of them feed the same segment list.
        Dim numSectors As Integer = blist.Count, lengthOfLongestwall As String
        If numSectors = 0 Then
            Return Nothing
        Else
            Dim areas As New SortedList(Of Double, Double)
            Dim lines As New List(Of Line), errMessage As String, lengthOfNextLoingestWall As String
            Dim areasByLen As New List(Of ElementId)
            Dim hasArc As Boolean = False
            Dim segs As New List(Of myRoomSegSorter)
            rawCurves = New List(Of Curve)
            For j As Integer = 0 To numSectors - 1

                Dim segmentCount As Integer = room.GetBoundarySegments(optns)(j).Count
                Dim bs As IList(Of IList(Of BoundarySegment)) = room.GetBoundarySegments(optns)

                'go through each of the segments in bs
                'get the curves from each of the segments
                For i As Integer = 0 To segmentCount - 1
                    ' Each curve is transformed before it is classified, so lines, arcs and
                    ' rawCurves are all in host coordinates.
                    Dim crv2 As Curve = bs(j)(i).GetCurve.CreateTransformed(linkTrans)
                    Dim line2 As Line = TryCast(crv2, Line)
                    If line2 IsNot Nothing Then
                        ' Only straight lines join the segment groups; the 0.05 tolerance and
                        ' minWallLength are passed to myAdd, which decides how lines merge.
                        segs.myAdd(line2, allWalls, minWallLength, 0.05)
                    Else
                        hasArc = True 'this curve is not a line, it's an arc
                    End If
                    rawCurves.Add(crv2)
                Next
            Next

            ' The angle of the longest segment group is the one finally reported in degrees,
            ' whatever the square-angle search below finds.
            Dim lsort As myRoomSegSorter = segs.myLongestSegSorter
            Dim angLongestAsRads As Double = lsort.RadAngle

            Dim areaAndLengthAssigned As Boolean = False

            'first, find the longest wall that is at a square angle
            Dim currentLongestWallLength As Double = -9999
            ' Scans for the longest group whose angle passes isSquareRadianAngle within 0.001 rad,
            ' so walls on a skewed angle cannot set the square length.
            For i As Integer = 0 To segs.Count - 1
                Dim ra1 As Double = segs(i).RadAngle
                If isSquareRadianAngle(ra1, 0.001) Then
                    Dim l1 As Double = segs(i).CombinedLine.Length
                    If l1 > currentLongestWallLength Then
                        currentLongestWallLength = l1
                        angleto0to180range(ra1, False)
                    End If
                End If
            Next
            ' The square length, scaled by roomData.annCrop(6), is compared with the stored
            ' longest length; when larger, the unscaled length is stored.
            If currentLongestWallLength * roomData.annCrop(6) > lengthOfLongestwall Then
                lengthOfLongestwall = currentLongestWallLength
            End If

            lengthOfNextLoingestWall = 0
            ' Looks for a second dimension that, multiplied by the longest group's length, gives
            ' roughly the room area. Example: longest 20, area 200, a group of 9 gives 180, and
            ' |180 - 200| / 200 = 0.1 is under 0.3, so 9 is taken. The first match scanning from
            ' the end of the list wins.
            For i As Integer = segs.Count - 1 To 0 Step -1 'start with shortest line
                Dim l As myRoomSegSorter = segs(i)
                Dim clv As Line = lsort.CombinedLine, largeL As Line = l.CombinedLine
                If Math.Abs(Math.Abs(clv.Length * l.CombinedLine.Length - room.Area) / room.Area) < 0.3 Then
                    lengthOfNextLoingestWall = largeL.Length
                    Exit For
                End If
            Next

            Dim sizes As String() = New String(1) {}

            'some rooms are defined oddly by only linear elements and are only measured from Notch to Notch and not to full scape. in these cases estimate Length and Width based on area
            If lengthOfNextLoingestWall = 0 Then
                lengthOfNextLoingestWall = (room.Area / lengthOfLongestwall)
                wasEstimated = True

                Dim xlen As Double
                Dim ylen As Double
                Dim bb As BoundingBoxXYZ = room.BoundingBox(Nothing)
                If bb IsNot Nothing Then
                    xlen = bb.Max.X - bb.Min.X
                    ylen = bb.Max.Y - bb.Min.Y
                    lengthOfLongestwall = Math.Max(xlen, ylen)
                    lengthOfNextLoingestWall = Math.Min(xlen, ylen)
                    wasEstimated = True

                End If
            End If

            For Each seg As myRoomSegSorter In segs
                For Each ln As Line In seg.sublines
                    lines.Add(ln)
                Next
            Next


            ' Walls that are not mutually square within 0.01 rad, or an allWalls request, keep
            ' every segment group as its own wall, and myLongestMainLine is then run on the list.
            If allWalls OrElse Not linesAreSquare(lines, 0.01) Then

                For Each lsg As myRoomSegSorter In segs
                    wallSegs.Add(New myRoomLines(lsg.sublines, lsg.CombinedLine, room))
                Next
                requiresAllWalls = True
                wallSegs.myLongestMainLine()
            Else
                requiresAllWalls = False


                ' For square rooms, up to four groups are used as they are; more complex outlines
                ' go through roomData.newRoomLines unless the result is for a crop, and otherwise
                ' through myLinesToRoomLines.
                If segs.Count <= 4 Then
                    For Each lsg As myRoomSegSorter In segs
                        wallSegs.Add(New myRoomLines(lsg.sublines, lsg.CombinedLine, room))
                    Next
                ElseIf lines.Count > 4 And Not forCrop Then 'helps show better results for more complex spaces.
                    wallSegs = roomData.newRoomLines(lines, minWallLength, room, forCrop, True)
                Else
                    wallSegs = lines.myLinesToRoomLines(room)
                End If


            End If
            If hasArc Then requiresAllWalls = True 'for complex spaces, we still require all the walls but we just don't know.

            ' Short walls are dropped only when there are more than four, so a simple four-sided
            ' room always keeps all its sides; walls at least minWallLength long, within 1e-8,
            ' survive.
            If wallSegs.Count > 4 Then 'remove all essentially 0 length walls to make geometry simpler.
                Dim wallsKept As New List(Of myRoomLines)
                For Each ln As myRoomLines In wallSegs
                    If myGreaterThanEqualTo(ln.Length, minWallLength, 0.00000001) Then wallsKept.Add(ln)
                Next
                wallSegs = wallsKept
            End If

            sizes(0) = lengthOfNextLoingestWall
            sizes(1) = lengthOfLongestwall
            angleOfLengthDegrees = Utils.rad2deg(angLongestAsRads)
            Return sizes
        End If

    End Function

    ''' <summary>
    ''' Places a room's section or callout views on a sheet around their plan and fills the rest of
    ''' the sheet. Each view is placed just outside its plan line on the side given by the line
    ''' normal, then the plan is added and aligned, and the whole group is moved so its top-left
    ''' corner sits at tlTB. The RCP and 3D views go in a row under that group; schedules stack down
    ''' from trTB and the key plan goes into the bottom-right corner from brTB. Skipped views are
    ''' noted in log, and the method always returns Nothing.
    ''' </summary>
    Public Shared Function arrangeViews(mscs As List(Of mySectClass), mwDir As XYZ, plan As ViewPlan, curSheet As ViewSheet, tlTB As XYZ, vpSym As ElementType, sheetviews As roomViews,
                                        space As Double, shtYBorder As Double, trTB As XYZ, brTB As XYZ,
                                        ByRef log As String)
        ' A transaction is started only when none is open and is not closed here, so the caller
        ' ends it.
        If plan.Document.IsModifiable = False Then
            Utils.transStart("Arrange Views on Sheet", False)
        End If
        ' All plan geometry is rotated by minus this angle so the main wall direction lines up
        ' with sheet X.
        Dim angle As Double = XYZMath.vectorToAngle(mwDir, False, True, True, Nothing, False)
        Dim vps As New List(Of Viewport)
        Dim stPts As New List(Of XYZ)

        For Each m As mySectClass In mscs
            Dim v As ViewSection = m.ViewSect
            Dim addingCallout As Boolean = False
            If m.CallOut IsNot Nothing Then
                v = m.CallOut
                addingCallout = True
            End If
            ' Views that are invalid or already on a sheet are logged and skipped; a skipped view
            ' adds no points to the plan's placement area.
            If Not v.IsValidObject Then
                log &= v.myName & "{Invalid View}"
                Continue For
            End If
            If v.myIsViewOnSheet(False, Nothing, Nothing, False) Then
                log &= v.myName & "{Already on sheet. Not placed}"
                Continue For
            End If

            Dim ln As Line = m.Line
            Dim pt1 As XYZ = ln.GetEndPoint(0)
            Dim pt2 As XYZ = ln.GetEndPoint(1)
            ' Rotates about the model origin and then scales into sheet units. Example: at scale
            ' 50 a 10 ft line becomes 0.2 ft long on the sheet, turned by minus the wall angle.
            Dim inv As Transform = Transform.CreateRotation(XYZ.BasisZ, -angle)

            Dim invScale As Double = 1 / v.Scale

            Dim pt1i As XYZ = inv.OfPoint(pt1).Multiply(invScale)
            Dim pt2i As XYZ = inv.OfPoint(pt2).Multiply(invScale)

            stPts.Add(pt1i) 'get boundary around views
            stPts.Add(pt2i)


            Dim newLn As Line = Line.CreateBound(pt1i, pt2i)
            If Command.debugAr Then Utils.drawDetailLine(pt1i, pt2i, "PT1 to PT2", Nothing, curSheet, 0)
            Dim ctr As XYZ = (pt1i + pt2i) / 2
            Dim lineMidPtToDetailViewPt As XYZ
            Dim nrm As XYZ = XYZMath.Normal(Line.CreateBound(pt1i, pt2i))
            ' The view centre goes out along the line normal by half its sheet height plus the
            ' gap. Example: sheet height 0.3 and space 0.05 put it 0.2 from the line's midpoint.
            lineMidPtToDetailViewPt = ctr + nrm * (m.shtHeight / 2 + space)
            Dim normalLine As Line = Line.CreateBound(ctr, ctr + nrm)

            If Command.debugAr Then
                Dim d As DetailLine = Utils.drawDetailLineUsingDir(ctr, nrm, "Normal", Nothing, curSheet)
            End If

            If addingCallout Then
                Dim crsm As ViewCropRegionShapeManager = v.GetCropRegionShapeManager
                Dim cl As CurveLoop = crsm.GetCropShape()(0)
                Dim lst As List(Of Curve) = faceUtils.curveloopAscurveList(cl)
                Dim angs As New List(Of Double)
                Dim hdAng As Double = XYZMath.vectorToAngle(nrm, False, True, False, Nothing, False)
                Dim maxLen As Double = cropBoxWidth(m.ViewSect)
                Dim minDeltaAngle As Double = 1000
                For Each crv As Line In lst
                    If crv.Length.nearlyequals(maxLen, 0.00000001) Then
                        If crv.Direction.nearlyequals(mwDir, 0.001, False, True, -1) Or XYZMath.Normal(crv.Direction).nearlyequals(mwDir, 0.001, False, True, -1) Then Exit For
                        Dim ang As Double = XYZMath.vectorToAngle(crv.Direction, False, True, False, Nothing, False)
                        If ang < minDeltaAngle Then minDeltaAngle = ang
                        angs.Add(hdAng - ang)
                    End If
                Next
                Dim vp As Viewport = Viewport.Create(curSheet.Document, curSheet.Id, v.Id, lineMidPtToDetailViewPt)
                vps.Add(vp)


                'the following operation may not yield correct results when viewport is created on a working view due to odd result of cropbox
                Dim vcornerPt As XYZ = copyLegend.getviewPortCornerinSheetUnits(vp, copyLegend.VPCorners.middle, False)
                If Command.debugAr Then Utils.drawDetailLine(vcornerPt, Nothing, "CropMidPt", Nothing, curSheet, 0.1)

                Dim projPt As XYZ = XYZMath.projectPointtoLine(vcornerPt, normalLine)
                If Command.debugAr Then Utils.drawDetailLine(projPt, Nothing, "ProjPt", Nothing, curSheet, 0.05)
                Dim delta As XYZ = projPt - vcornerPt
                ElementTransformUtils.MoveElement(curSheet.Document, vp.Id, delta)
                ' The viewport type is set after the alignment move for callouts, while plain
                ' sections get it before they are moved.
                vp.ChangeTypeId(vpSym.Id)

            Else
                Dim vp As Viewport = Viewport.Create(curSheet.Document, curSheet.Id, v.Id, lineMidPtToDetailViewPt)

                vp.ChangeTypeId(vpSym.Id)
                ' Sheet orientation is set from the section record before centring, so the box
                ' used for centring is the rotated one.
                vp.Parameter(BuiltInParameter.VIEWPORT_ATTR_ORIENTATION_ON_SHEET).Set(CInt(m.shtRotationAngle))


                ' The box centre is moved onto the target point first; the projection step below
                ' then removes any remaining sideways offset along the line.
                ElementTransformUtils.MoveElement(vp.Document, vp.Id, lineMidPtToDetailViewPt - vp.GetBoxCenter)
                vps.Add(vp)

                'the following operation may not yield correct results when viewport is created on a working view due to odd result of cropbox
                Dim vcornerPt As XYZ = copyLegend.getviewPortCornerinSheetUnits(vp, copyLegend.VPCorners.middle, False)
                If Command.debugAr Then Utils.drawDetailLine(vcornerPt, Nothing, "CropMidPt", Nothing, curSheet, 0.1)
                Dim projPt As XYZ = XYZMath.projectPointtoLine(vcornerPt, normalLine)
                If Command.debugAr Then Utils.drawDetailLine(projPt, Nothing, "ProjPt", Nothing, curSheet, 0.05)
                Dim delta As XYZ = projPt - vcornerPt
                ElementTransformUtils.MoveElement(curSheet.Document, vp.Id, delta)
            End If
        Next
        ' With no view placed, the plan is not placed either and nothing else on the sheet
        ' changes.
        If vps.Count = 0 Then Return Nothing

        ' The plan starts at the middle of all scaled line end points, then the move below fixes
        ' its exact position.
        Dim vpmidPt As XYZ = myGetMidPt(stPts)

        '########## PLACE PLAN
        plan.myIsViewOnSheet(True, Nothing, Nothing, False)
        Dim VP_plan As Viewport = Viewport.Create(curSheet.Document, curSheet.Id, plan.Id, vpmidPt)
        ' The first section's model line start is projected onto the sheet through the plan
        ' viewport and moved onto that section's ShtLine start, so ShtLine has to be given in
        ' sheet coordinates.
        Dim vpBaseLinePt As XYZ = mscs.First.Line.GetEndPoint(0)
        Dim vpPlanBaseLinePt As XYZ = copyLegend.projectPointToSheet(VP_plan, vpBaseLinePt, False)

        Dim VpBaseLinePt2 As XYZ = mscs.First.ShtLine.GetEndPoint(0)


        ElementTransformUtils.MoveElement(curSheet.Document, VP_plan.Id, (VpBaseLinePt2 - vpPlanBaseLinePt))

        VP_plan.ChangeTypeId(vpSym.Id)
        vps.Add(VP_plan)

        ' The extents are taken over every viewport placed in this call, the plan included, to
        ' move them as one block.
        Dim minX As Double = Double.MaxValue,
                maxX As Double = Double.MinValue,
                minY As Double = Double.MaxValue,
                maxY As Double = Double.MinValue
        Dim vpIDs As New List(Of ElementId)
        For Each port As Viewport In vps
            vpIDs.Add(port.Id)
            Dim bbport As BoundingBoxXYZ = port.BoundingBox(curSheet)
            If bbport.Max.X > maxX Then maxX = bbport.Max.X
            If bbport.Min.X < minX Then minX = bbport.Min.X
            If bbport.Max.Y > maxY Then maxY = bbport.Max.Y
            If bbport.Min.Y < minY Then minY = bbport.Min.Y
        Next

        Dim plankBBpt As New XYZ(minX, maxY, 0), plankBBold As New XYZ(minX, minY, 0)
        ' Example: group top-left at (0.3, 0.5) and tlTB at (0.1, 0.8) give a move of (-0.2, 0.3)
        ' for every viewport.
        Dim delta1 As XYZ = tlTB - plankBBpt

        ElementTransformUtils.MoveElements(plan.Document, vpIDs, delta1)
        ' nextPt is the block's bottom-left corner after the move, lowered by one gap; the
        ' following views are laid out rightwards from it.
        Dim nextPt As XYZ = plankBBold.Add(delta1).Add(New XYZ(0, -space, 0))
        'THEN DO THE REST

        If sheetviews.RCP IsNot Nothing Then
            Dim rcpv As View = myGetElement(sheetviews.RCP, Nothing)
            Dim VP_rcp As Viewport = Nothing
            If Not rcpv.myIsViewOnSheet(False, VP_rcp, Nothing, False) Then
                ' Half the outline width to the right and half the height down places the viewport
                ' with its top-left corner at nextPt.
                Dim rcpvpt As XYZ = nextPt.Add(New XYZ(UVWidth(rcpv.Outline) / 2, UVHeight(rcpv.Outline) / -2, 0))
                VP_rcp = Viewport.Create(curSheet.Document, curSheet.Id, rcpv.Id, rcpvpt)
                VP_rcp.ChangeTypeId(vpSym.Id)
            End If
            ' The cursor advances by the RCP width plus a gap even when the RCP was already on a
            ' sheet.
            nextPt = nextPt.Add(New XYZ(UVWidth(rcpv.Outline) + space, 0, 0))
        End If

        If sheetviews.threeD1 IsNot Nothing Then
            Dim tdv1 As View3D = myGetElement(sheetviews.threeD1, Nothing)
            Dim VP_3D1 As Viewport = Nothing
            If Not tdv1.myIsViewOnSheet(False, VP_3D1, Nothing, False) Then
                Dim vptd1pt As XYZ = nextPt.Add(New XYZ(UVWidth(tdv1.Outline) / 2, UVHeight(tdv1.Outline) / -2, 0))
                VP_3D1 = Viewport.Create(curSheet.Document, curSheet.Id, tdv1.Id, vptd1pt)
                VP_3D1.ChangeTypeId(vpSym.Id)
                ' The second 3D view is placed only when the first was newly placed, one gap to
                ' its right.
                If sheetviews.threeD2 IsNot Nothing Then
                    Dim tdv2 As View3D = myGetElement(sheetviews.threeD2, Nothing)
                    tdv2.myIsViewOnSheet(True, Nothing, Nothing, False)
                    Dim vptd2pt As XYZ = nextPt.Add(New XYZ(UVWidth(tdv1.Outline) + space + UVWidth(tdv2.Outline) / 2, UVHeight(tdv2.Outline) / -2, 0))
                    Dim VP_3D2 As Viewport = Viewport.Create(curSheet.Document, curSheet.Id, tdv2.Id, vptd2pt)
                    VP_3D2.ChangeTypeId(vpSym.Id)
                End If
            End If

        End If

        Dim tbInst As FamilyInstance = Utils.getTblockFamily(curSheet, False)

        If sheetviews.Schedule IsNot Nothing AndAlso sheetviews.Schedule.Count > 0 Then
            ' Schedules start one gap in from the top-right corner; each one is moved so its box
            ' maximum lands on schval, and the next one starts a gap below its bottom edge.
            Dim schval As XYZ = trTB.Add(New XYZ(-space, -space, 0))
            For Each sch As ElementId In sheetviews.Schedule
                Dim schView As View = myGetElement(sch, Nothing)
                Dim vp As Viewport = Nothing
                If Not schView.myIsViewOnSheet(False, vp, Nothing, False) Then
                    Dim sched As ViewSchedule = TryCast(schView, ViewSchedule)
                    ' Schedule instances are created in MYactiveDoc.doc, so the sheet needs to
                    ' belong to the active document.
                    Dim schInst As ScheduleSheetInstance = ScheduleSheetInstance.Create(MYactiveDoc.doc, curSheet.Id, sched.Id, schval)
                    Dim bblower As BoundingBoxXYZ = schInst.BoundingBox(curSheet)
                    ElementTransformUtils.MoveElement(tbInst.Document, schInst.Id, schval.Subtract(bblower.Max))
                    bblower = schInst.BoundingBox(curSheet)
                    schval = New XYZ(bblower.Max.X, bblower.Min.Y - space, 0)
                End If
            Next
        End If


        If sheetviews.KeyPlan IsNot Nothing Then
            Dim kpv As View = myGetElement(sheetviews.KeyPlan, Nothing)
            Dim VP_kp As Viewport = Nothing
            If Not kpv.myIsViewOnSheet(False, VP_kp, Nothing, False) Then
                midPtUV(kpv.Outline)
                Dim kpvwidth As Double = UVWidth(kpv.Outline)

                ' The key plan centre goes left by half the border plus half its width and up by
                ' half the border plus half its height. Example: border 0.1, width 0.3, height 0.2
                ' give (-0.2, 0.15) from brTB.
                Dim trkppt As XYZ = brTB.Add(New XYZ(-(shtYBorder / 2 + (kpvwidth / 2)), (shtYBorder / 2) + (UVHeight(kpv.Outline) / 2), 0))
                VP_kp = Viewport.Create(curSheet.Document, curSheet.Id, kpv.Id, trkppt)


            End If

        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Colours each grid row by what already exists for its room: green when both the generated
    ''' plan name and sheet name are found, orange when only the plan exists, white otherwise. Rows
    ''' whose room cannot be found in the document or any link keep their colour.
    ''' </summary>
    Public Shared Function colorDataGridRows(dg As System.Windows.Forms.DataGridView, planType As String, planNameStr As String, shtNameStr As String, Optional localDoc As Document = Nothing)

        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Dim existingPlans As List(Of View) = roomData2.getViewsOfTypeName(planType, localDoc),
           allSheets As List(Of View) = Utils.getViewsByName(Nothing, localDoc, ViewType.DrawingSheet, True),
           linkedDocs As List(Of Document) = Utils.GetLinkedDocuments(localDoc, "").ToList,
           vcmp As New viewNameComparer
        If existingPlans Is Nothing Then existingPlans = New List(Of View)
        If allSheets Is Nothing Then allSheets = New List(Of View)
        For Each row As System.Windows.Forms.DataGridViewRow In dg.Rows
            Dim roomID As String = row.Cells(0).Value,
                    rm As Room = localDoc.GetElement(roomID)
            If rm Is Nothing Then
                ' The first linked document that resolves the id wins; later links are not
                ' checked.
                For i As Integer = 0 To linkedDocs.Count - 1
                    rm = linkedDocs(i).GetElement(roomID)
                    If rm IsNot Nothing Then Exit For

                Next
                If rm Is Nothing Then Continue For
            End If
            ' The plan and sheet names are generated from the room's parameters with the given
            ' patterns and made valid view names with "-" replacements, so they match names
            ' created elsewhere with the same patterns.
            Dim str As String = Utils.generateParameterisedName(rm, planNameStr, False, False).myValidViewName("-", True, True)
            Dim dgvStyle As System.Windows.Forms.DataGridViewCellStyle = row.DefaultCellStyle
            If existingPlans IsNot Nothing AndAlso existingPlans.myContains(str, False) Then
                Dim str2 As String = Utils.generateParameterisedName(rm, shtNameStr, False, False).myValidViewName("-", True, True)
                If allSheets IsNot Nothing AndAlso allSheets.myContains(str2, True) Then
                    dgvStyle.BackColor = System.Drawing.Color.Green
                Else
                    dgvStyle.BackColor = System.Drawing.Color.Orange
                End If
            Else
                dgvStyle.BackColor = System.Drawing.Color.White
            End If
            row.DefaultCellStyle = dgvStyle

        Next

    End Function

    ''' <summary>
    ''' Collects every View whose type element is named exactly typeName. An empty result returns
    ''' Nothing rather than an empty list, which is why colorDataGridRows replaces Nothing with a
    ''' new list.
    ''' </summary>
    Public Shared Function getViewsOfTypeName(typeName As String, Optional localDoc As Document = Nothing) As List(Of View)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Dim f As New ElementClassFilter(GetType(View))
        Dim col1 As New FilteredElementCollector(localDoc)
        col1.WherePasses(f)

        Dim fcol = col1.Where(Function(ByVal elem As Element) myGetTypeId(elem, typeName)).Select(Function(ByVal elem As Element) elem)
        Dim vlist As New List(Of View)
        If fcol IsNot Nothing AndAlso fcol.Count > 0 Then
            For Each vw As View In fcol

                vlist.Add(vw)
            Next
            Return vlist
        Else
            Return Nothing
        End If


    End Function
    ''' <summary>
    ''' Views without a type, or with an invalid type id, never match.
    ''' </summary>
    Public Shared Function myGetTypeId(e As Element, typeName As String) As Boolean
        If e Is Nothing Then Return False
        Dim tID As ElementId = e.GetTypeId
        If tID = ElementId.InvalidElementId Then Return False
        Return tID.myGetElement(Nothing).Name = typeName

    End Function
    ''' <summary>
    ''' Headers come back in on-screen DisplayIndex order, not column index order, and hidden
    ''' columns are left out.
    ''' </summary>
    Public Shared Function getDGVvisibleColumnHeaders(dg As System.Windows.Forms.DataGridView) As String()
        Dim hdng As New SortedList(Of Integer, String)
        For j As Integer = 0 To dg.Columns.Count - 1
            If dg.Columns.Item(j).Visible Then hdng.Add(dg.Columns(j).DisplayIndex, dg.Columns(j).HeaderText)
        Next
        Return hdng.Values.ToArray


    End Function
    ''' <summary>
    ''' Lists the parameter names of the first room found, sorted by the SortedList keys. Values are
    ''' gathered too, keeping the first non-blank value per name, but only the names are returned.
    ''' With no rooms it returns Nothing and, unless silent, tells the user whether links were
    ''' searched.
    ''' </summary>
    Public Shared Function getallRoomPars(Optional ByRef refrooms As List(Of Element) = Nothing,
                                    Optional includeLinks As Boolean = False,
                                    Optional silent As Boolean = False) As String()
        Dim rooms As List(Of Element) = getrooms(MYactiveDoc.doc, False, Nothing, Nothing, includeLinks, True, Nothing, True)

        If rooms.Count = 0 Then
            Dim durt As String = " Links NOT checked."
            If includeLinks Then durt = " Links CHECKED."
            If Not silent Then MsgBox("You have no rooms in your project." & durt)
            Return Nothing
        End If

        Dim rm As Room = rooms.First

        ' In a single-line If every statement after Then belongs to it, so the room is added only
        ' when a new list was created.
        If refrooms Is Nothing Then refrooms = New List(Of Element) : refrooms.Add(rm)

        Dim parsAndValues As New SortedList(Of String, String), PName As String = "", PValue As String = ""
        For Each p As Parameter In rm.Parameters
            PName = p.Definition.Name
            PValue = p.AsValueString
            If parsAndValues.ContainsKey(PName) = False Then
                parsAndValues.Add(PName, PValue)
            Else
                If Not String.IsNullOrWhiteSpace(PValue) AndAlso String.IsNullOrWhiteSpace(parsAndValues(PName)) Then
                    parsAndValues(PName) = PValue
                End If
            End If
        Next

        Return parsAndValues.Keys.ToArray
    End Function
    ''' <summary>
    ''' Builds a rooms-by-parameters string table with one row per qualifying room and one column
    ''' per entry of pars. refrooms receives the same rooms in row order, so a row index maps back
    ''' to its room.
    ''' </summary>
    Public Shared Function getAllRoomData(pars() As String, Optional ignore0Area As Boolean = True,
                                    Optional ByRef refrooms As List(Of Element) = Nothing, Optional includeLinks As Boolean = True) As String(,)
        Dim rooms As List(Of Element) = getrooms(MYactiveDoc.doc, True, Nothing, Nothing, includeLinks, ignore0Area, Nothing, True)
        ' VB array bounds are upper indexes, so counting from -1 gives the right size. Example: 3
        ' rooms and 4 names give refstr(2, 3), a 3 by 4 table; no rooms gives an empty first
        ' dimension.
        Dim rmCount As Integer = -1
        For Each rm As Room In rooms
            ' The counting pass and the filling pass use the same area test, so the row count
            ' always matches the rows written.
            If Not ignore0Area OrElse Not nearlyequals(rm.Area, 0, 0.00000001) Then rmCount += 1
        Next
        Dim refstr(rmCount, pars.Count - 1) As String
        Dim row As Integer = 0, col As Integer = 0
        If refrooms Is Nothing Then refrooms = New List(Of Element)
        For Each rm As Room In rooms
            If Not ignore0Area OrElse Not nearlyequals(rm.Area, 0, 0.00000001) Then
                refrooms.Add(rm)
                For Each p As String In pars
                    ' "UniqueID" is not a parameter name; the column receives the room's UniqueId,
                    ' which colorDataGridRows later reads from cell 0.
                    If p.Equals("UniqueID") Then
                        refstr(row, col) = rm.UniqueId.ToString
                    Else
                        Dim parameters As List(Of Parameter) = rm.GetParameters(p)
                        If parameters IsNot Nothing Then
                            If parameters.Count = 1 Then
                                Dim par As Parameter = parameters.First
                                Select Case par.StorageType
                                    ' Numbers use AsValueString, so the cell holds the formatted
                                    ' display value with project units rather than the raw
                                    ' internal number.
                                    Case StorageType.Integer, StorageType.Double
                                        refstr(row, col) = par.AsValueString


                                    Case StorageType.ElementId
                                        Dim e As ElementId = par.AsElementId
                                        ' Only non-negative ids are resolved to their element's
                                        ' name; the cell stays Nothing otherwise.
                                        If e.IntegerValue > -1 Then
                                            refstr(row, col) = rm.Document.GetElement(e).Name
                                        End If

                                    Case Else
                                        refstr(row, col) = par.AsString

                                End Select


                            Else
                                ' When several parameters share the name, the first non-blank
                                ' display value is used and GoTo x skips the rest, landing on the
                                ' column increment.
                                For Each par As Parameter In parameters
                                    If Not String.IsNullOrWhiteSpace(par.AsValueString) Then refstr(row, col) = par.AsValueString : GoTo x
                                Next
                            End If

                        Else
                            Utils.writelog(p & " : Failed", "", False, False, False, False, False, False)
                        End If
                    End If
x:
                    col += 1

                Next
                ' row advances only for rooms that passed the area test, keeping rows dense.
                row += 1
                col = 0
            End If
        Next
        Return refstr

    End Function
    ''' <summary>
    ''' Rebuilds a section view's crop shape by removing and re-applying its first crop loop, each
    ''' step committed in its own transaction with regenerations in between. Returns False for views
    ''' that are not sections and True otherwise.
    ''' </summary>
    Public Shared Function resetCropBox(av As View) As Boolean
        Dim v As ViewSection = TryCast(av, ViewSection)
        If v Is Nothing Then Return False
        Utils.transStart("ResetCrop", False)


        Dim crsm As ViewCropRegionShapeManager = v.GetCropRegionShapeManager
        ' The loop is captured before removal so the identical boundary can be set back
        ' afterwards.
        Dim crvL As CurveLoop = crsm.GetCropShape()(0)

        Dim szg As Boolean = crsm.IsCropRegionShapeValid(crvL) 'this line seems to force the cropbox to sync with the perim crvl
        crsm.RemoveCropRegionShape()
        Utils.transStop(True, False, False)
        Utils.transStart("ReApply", False)
        v.Document.Regenerate()
        Utils.transStop(True, False, False)
        Utils.transStart("Again", False)
        crsm.SetCropShape(crvL)
        Utils.transStop(True, False, False)
        Utils.transStart("Regen", False)
        v.Document.Regenerate()
        Utils.transStop(True, False, False)
        Return True

    End Function

    ''' <summary>
    ''' Creates or updates an elevation callout of vs named vs.Name &amp; "-Callout" and dresses it
    ''' with optional grid trims, a line family, grid families, rotation, border lines and a filled
    ''' region. Returns Nothing when msc does not require a callout. With elevExists and recreate
    ''' set, earlier instances of each annotation are deleted before new ones are placed so repeated
    ''' runs do not stack. The callout returned still has the transaction opened near the end
    ''' running.
    ''' </summary>
    Public Shared Function createCallOut(vs As ViewSection, room As Room, vTypeElev As ViewFamilyType, ByRef newViews As List(Of ElementId),
                                   annCrop() As Double, elevLOH As Boolean, lohFam As String, lohSym As FamilySymbol, gridSym As FamilySymbol, elevGridFam As String, fillRegType As FilledRegionType,
                                         elevLineStyle As GraphicsStyle, elevExists As Boolean, elHideCrop As Boolean, recreate As Boolean,
                                    ByRef log As String,
                                    ByVal rotang As Double, msc As mySectClass,
                                    ByVal sthCSheet As Boolean, gridProjOrigin As Boolean,
                                          eleXtn As Double) As ViewSection

        Dim bbWidthMargin As Double = 0
        If Not msc.requiresCallout Then Return Nothing

        Dim crvLoop As CurveLoop = vs.myCurveloop()
        '####################################################  CREATE CALLOUTS

        Dim cropPlaneBB As BoundingBoxXYZ = Nothing
        ' cropPlaneBB is the view's crop box and fixes the callout corners; grownBB, widened by
        ' eleXtn, supplies bbMin, w and h for the annotation families placed later.
        Dim viewMidPt As XYZ = myViewMidPtandBB(vs, "", cropPlaneBB, 0)
        Dim w As Double = cropPlaneBB.myBBWidth(False)
        Dim h As Double = cropPlaneBB.myBBHeight(False)
        Dim bbMin As XYZ = cropPlaneBB.Min

        Dim grownBB As BoundingBoxXYZ = Nothing
        myViewMidPtandBB(vs, "", grownBB, eleXtn)
        bbMin = grownBB.Min

        w = grownBB.myBBWidth(False)
        h = grownBB.myBBHeight(False)

        ' The crop loop grown by eleXtn is kept for the filled region created at the end.
        Dim curveloop2 As CurveLoop = curveloopGrow(crvLoop, eleXtn, False, False, False)


        Dim doc As Document = vs.Document


        Dim vsCallout As ViewSection = Utils.getViewByName(vs.Name & "-Callout", doc, ViewType.Elevation, False, False)
        Dim newView As Boolean = True
        If vsCallout Is Nothing Then
            ' A fresh callout is recorded in newViews, and newView turns False so the name is
            ' assigned below.
            vsCallout = ViewSection.CreateCallout(doc, vs.Id, vTypeElev.Id, cropPlaneBB.Min.Subtract(vs.RightDirection.Multiply(bbWidthMargin)), cropPlaneBB.Max.Add(vs.RightDirection.Multiply(bbWidthMargin)))
            newViews.Add(vsCallout.Id) : newView = False
        Else
            Dim x As XYZ = cropPlaneBB.Min.Subtract(vs.RightDirection.Multiply(bbWidthMargin)),
                    y As XYZ = cropPlaneBB.Max.Add(vs.RightDirection.Multiply(bbWidthMargin))
            ' For an existing callout, a temporary callout with the same corners supplies the crop
            ' shape, which is copied over before the temporary view is deleted.
            Dim newVs As ViewSection = ViewSection.CreateCallout(doc, vs.Id, vTypeElev.Id, x, y)
            Dim newvscl1 As CurveLoop = newVs.GetCropRegionShapeManager.GetCropShape()(0)
            vsCallout.GetCropRegionShapeManager().SetCropShape(newvscl1)
            If vsCallout.GetTypeId.IntegerValue <> vTypeElev.Id.IntegerValue Then vsCallout.ChangeTypeId(vTypeElev.Id)
            newViews.Add(vsCallout.Id)
            doc.Delete(newVs.Id)


        End If


        Try
            ' A failed rename, such as a name already in use, is ignored and the view keeps the
            ' name Revit gave it.
            If newView = False Then vsCallout.Name = vs.Name & "-Callout"
        Catch ex As Exception

        End Try

        ' annCrop(5) of -1 turns trimming off; any other value is a height margin. Example: view
        ' plane box Z from 0 to 10 with annCrop(5) 1 trims grids with lines at Z 11 and Z -1.
        If annCrop(5) <> -1 Then
            'Trim The Grids
            'First Top Line SECOND BOTTOM LINE
            Dim lineStart As XYZ, lineEnd As XYZ
            Dim vsbb As BoundingBoxXYZ = vsCallout.getElevSectViewPlaneAsBoundingBox

            Dim topLine As Line
            lineStart = vsbb.Max
            ' The top trim line runs from the box maximum to the opposite plan corner at the same
            ' top Z, so it spans the whole view width.
            lineEnd = New XYZ(vsbb.Min.X, vsbb.Min.Y, vsbb.Max.Z)


            topLine = Line.CreateBound(lineStart.Add(XYZ.BasisZ.Multiply(annCrop(5))), lineEnd.Add(XYZ.BasisZ.Multiply(annCrop(5))))
            Utils.transStop(True, False, False)
            Utils.transStart("TrimGrids", False)
            gridsAndLevels.trimGridsinElevation(vsCallout, topLine, Nothing, Nothing)
            Utils.transStop(False, False, False)
            Dim bottomLine As Line
            lineStart = vsbb.Min
            lineEnd = New XYZ(vsbb.Max.X, vsbb.Max.Y, vsbb.Min.Z)


            bottomLine = Line.CreateBound(lineStart.Subtract(XYZ.BasisZ.Multiply(annCrop(5))), lineEnd.Subtract(XYZ.BasisZ.Multiply(annCrop(5))))
            Utils.transStart("TrimGrids", False)
            gridsAndLevels.trimGridsinElevation(vsCallout, bottomLine, Nothing, Nothing)
            Utils.transStop(False, False, False)
            ' The "ZentaDex" transaction is reopened so the rest of the method runs inside one.
            Utils.transStart("ZentaDex", False)
        End If

        Dim elevLOH_Sym As FamilySymbol
        If elevLOH AndAlso cropPlaneBB IsNot Nothing Then

            ' A line family type named after the room number is preferred, falling back to the
            ' type named like lohSym; the lookup is repeated below with the third argument True if
            ' both fail.
            elevLOH_Sym = Utils.getFamilybyNameandType(lohFam, room.Parameter(BuiltInParameter.ROOM_NUMBER).AsString, False, True)

            If elevLOH_Sym Is Nothing Then elevLOH_Sym = Utils.getFamilybyNameandType(lohFam, lohSym.Name, False, True)

            If elevExists And recreate And elevLOH_Sym IsNot Nothing Then
                Dim fams As List(Of FamilyInstance) = Utils.getFamilyInstances(doc, vsCallout, elevLOH_Sym)
                If fams.Count > 0 Then
                    Dim toDel As New List(Of ElementId)
                    For Each f As FamilyInstance In fams
                        toDel.Add(f.Id)
                    Next
                    vs.Document.Delete(toDel)

                End If
            End If


            If elevLOH_Sym Is Nothing Then elevLOH_Sym = Utils.getFamilybyNameandType(lohFam, room.Parameter(BuiltInParameter.ROOM_NUMBER).AsString, True, True)
            If elevLOH_Sym IsNot Nothing Then lohSym = elevLOH_Sym

            Dim loh As FamilyInstance = vsCallout.Document.Create.NewFamilyInstance(bbMin, lohSym, vsCallout)


            ' Line Length is given in paper units. Example: w of 12 ft at scale 48 gives 0.25.
            Utils.GetSetParVal(loh, "Line Length", w / vsCallout.Scale, False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)

            ' The instance is flipped 180 degrees about the view direction through bbMin only when
            ' its hand direction differs from the view's right direction and its box middle is
            ' more than half a width from the view middle.
            If Not nearlyequals(loh.HandOrientation.AngleOnPlaneTo(vsCallout.RightDirection, vsCallout.ViewDirection), 0, 0.00000001) AndAlso
                    XYZMath.FindDistance(loh.BoundingBox(vsCallout).myMidPoint, viewMidPt, False) > w / 2 Then

                ElementTransformUtils.RotateElement(vsCallout.Document, loh.Id, Line.CreateBound(bbMin, bbMin + vsCallout.ViewDirection), Math.PI)
            End If


            log &= "Applied LOH Family to view}"
            myZeroAnnotationCrop(vs, annCrop(1))

        End If


        If gridSym IsNot Nothing Then
            If cropPlaneBB IsNot Nothing Then
                Dim gridFam As FamilyInstance
                If elevExists And recreate And gridSym IsNot Nothing Then
                    Dim fams As List(Of FamilyInstance) = Utils.getFamilyInstances(doc, vsCallout, gridSym)
                    If fams.Count > 0 Then
                        Dim toDel As New List(Of ElementId)
                        For Each f As FamilyInstance In fams
                            toDel.Add(f.Id)
                        Next
                        vs.Document.Delete(toDel)

                    End If
                End If

                ' One grid instance spans the whole width when grids follow the project origin or
                ' the section has at most one sub line; otherwise one instance is placed per sub
                ' line.
                If gridProjOrigin Or (msc.SubLines Is Nothing OrElse msc.SubLines.Count = 1) Then
                    gridFam = vs.Document.Create.NewFamilyInstance(bbMin, gridSym, vsCallout)
                    ' Committing right after placement lets the validity check below see whether
                    ' the instance survived; an invalid one is placed once more before the failure
                    ' is logged.
                    Utils.transStop(True, False, False)
                    Utils.transStart("Grid", False)
                    If Not gridFam.IsValidObject Then
                        gridFam = vsCallout.Document.Create.NewFamilyInstance(bbMin, gridSym, vsCallout)
                        Utils.transStop(True, False, False)
                        Utils.transStart("Grid", False)
                    End If
                    If Not gridFam.IsValidObject Then
                        log &= "FAILED applying grid}"
                    Else
                        If Not nearlyequals(gridFam.HandOrientation.AngleOnPlaneTo(vsCallout.RightDirection, vsCallout.ViewDirection), 0, 0.00000001) Then
                            ElementTransformUtils.RotateElement(vsCallout.Document, gridFam.Id, Line.CreateBound(bbMin, bbMin + vsCallout.ViewDirection), Math.PI)
                        End If

                        ' Grid height comes from the room's bounding box height and length from w,
                        ' both in model units, unlike the paper-scaled line length above.
                        Dim bbH As Double = myBBHeight(room.BoundingBox(Nothing), False)
                        Utils.GetSetParVal(gridFam, "Length", w, False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)

                        Utils.GetSetParVal(gridFam, "Height", bbH, False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)


                        Utils.transStop(True, False, False)
                        Utils.transStart("Grid", False)
                        If gridProjOrigin Then
                            Dim gridSp As Double = Utils.GetSetParVal(gridSym, "GridSpacing", "NotSet", False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)
                            If vsCallout.RightDirection.nearlyequals(XYZ.BasisX, 0.001, False, False, -1) Or vsCallout.RightDirection.nearlyequals(XYZ.BasisX.Negate, 0.001, False, False, -1) Then
                                ' The offset shifts the grid so its lines fall on multiples of
                                ' GridSpacing measured from the project origin. VB Mod keeps the
                                ' dividend's sign. Example: spacing 4, bbMin.X -10 gives -2;
                                ' facing +X that becomes 4 - (-2) = 6 and the loops bring it to 2.
                                ' Facing -X, -2 is raised to 2.
                                Dim xOffset As Double = bbMin.X Mod gridSp
                                If vsCallout.RightDirection.nearlyequals(XYZ.BasisX, 0.001, False, False, -1) Then
                                    xOffset = gridSp - xOffset
                                End If

                                ' The two loops normalise the offset into the range 0 up to, but
                                ' not including, one spacing.
                                Do While xOffset >= gridSp : xOffset -= gridSp : Loop
                                Do While xOffset < 0 : xOffset += gridSp : Loop

                                Utils.GetSetParVal(gridFam, "GridOffset", xOffset, False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)
                            ElseIf vsCallout.RightDirection.nearlyequals(XYZ.BasisY, 0.001, False, False, -1) Or vsCallout.RightDirection.nearlyequals(XYZ.BasisY.Negate, 0.001, False, False, -1) Then
                                Dim yOffset As Double = bbMin.Y Mod gridSp
                                If vsCallout.RightDirection.nearlyequals(XYZ.BasisY, 0.001, False, False, -1) Then
                                    yOffset = gridSp - yOffset
                                End If

                                Do While yOffset >= gridSp : yOffset -= gridSp : Loop
                                Do While yOffset < 0 : yOffset += gridSp : Loop

                                Utils.GetSetParVal(gridFam, "GridOffset", yOffset, False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)
                            End If
                            log &= "Applied Project Grid Family to view}"

                        End If

                    End If


                Else
                    Dim fm As List(Of XYZ) = New List(Of XYZ)
                    For Each l As Line In msc.SubLines


                        Dim ep0 As XYZ = l.GetEndPoint(0), ep1 As XYZ = l.GetEndPoint(1)
                        fm.Add(ep0)
                        fm.Add(ep1)
                        gridFam = vsCallout.Document.Create.NewFamilyInstance(ep1, gridSym, vsCallout)
                        Utils.transStop(True, False, False)
                        Utils.transStart("Grid", False)
                        If Not gridFam.IsValidObject Then
                            gridFam = vsCallout.Document.Create.NewFamilyInstance(ep1, gridSym, vsCallout)
                            Utils.transStop(True, False, False)
                            Utils.transStart("Grid", False)
                        End If
                        If Not gridFam.IsValidObject Then
                            log &= "FAILED applying grid}"
                        Else
                            If Not nearlyequals(gridFam.HandOrientation.AngleOnPlaneTo(vsCallout.RightDirection, vsCallout.ViewDirection), 0, 0.00000001) Then
                                ElementTransformUtils.RotateElement(vs.Document, gridFam.Id, Line.CreateBound(ep1, ep1 + vsCallout.ViewDirection), Math.PI)
                            End If

                            Dim bbH As Double = myBBHeight(room.BoundingBox(Nothing), False)
                            Utils.GetSetParVal(gridFam, "Length", l.Length, False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)

                            Utils.GetSetParVal(gridFam, "Height", bbH, False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)


                            Utils.transStop(True, False, False)
                            Utils.transStart("Grid", False)

                            Dim gridSp As Double = Utils.GetSetParVal(gridSym, "GridSpacing", "NotSet", False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)

                            log &= "Applied Project Grid Family to view}"
                        End If

                    Next
                End If
            End If

        Else
            ' "<None>" marks that no grid family was chosen, so only a named but missing family is
            ' logged.
            If elevGridFam <> "<None>" Then log &= "Grid Family Not in project}"
        End If

        Utils.transStop(True, False, False)
        If elevExists = False Then
            Utils.transStart("Rotate", False)
            ' Example: right direction at 90 degrees (pi/2) and rotang 0 give angle3 = 2pi - pi/2
            ' = 3pi/2. The crop shape follows the sheet line's angle when the section has one.
            Dim delta As Double = myAngle(vs.RightDirection, True)
            Dim angle3 As Double = myPIZeroTo2PI((2 * Math.PI) - delta + rotang)
            Dim angleShtA As Double = angle3
            If msc.ShtLine IsNot Nothing Then angleShtA = myPIZeroTo2PI(XYZMath.vectorToAngle(msc.ShtLine.Direction, False, True, False, Nothing, False))
            ' With sthCSheet the callout is turned by rotang for both the view and its crop shape
            ' instead of the computed angles.
            If sthCSheet Then
                rotateCroppedView(vsCallout, rotang, False, Nothing, rotang)
            Else
                rotateCroppedView(vsCallout, angle3, False, Nothing, angleShtA)
            End If
        End If

        Utils.transStop(True, False, False)
        'Set line style to wall core centreline
        Utils.transStart("Rotate", False)
        If elevLineStyle IsNot Nothing Then

            ' Border lines follow the first crop loop of the callout; on recreate, earlier detail
            ' curves in this line style are deleted first so the border is not drawn twice.
            Dim viewCurveLoop As CurveLoop = vsCallout.GetCropRegionShapeManager().GetCropShape()(0)
            If elevExists And recreate Then

                Dim clist As List(Of CurveElement) = CType(Utils.getAllInstancesOfType(GetType(CurveElement), vsCallout.Id), IEnumerable).Cast(Of CurveElement).ToList
                If clist.Count > 0 Then
                    Dim toDel As New List(Of ElementId)
                    For Each ce As CurveElement In clist
                        Dim ce2 As DetailCurve = TryCast(ce, DetailCurve)
                        If ce2 IsNot Nothing AndAlso ce2.LineStyle.Id = elevLineStyle.Id Then
                            toDel.Add(ce2.Id)
                        End If
                    Next
                    If toDel.Count > 0 Then vs.Document.Delete(toDel)
                End If
            End If

            Dim curveList As List(Of Curve) = faceUtils.curveloopAscurveList(viewCurveLoop)

            For Each l As Curve In curveList
                ' Drawing stops at the first segment that fails.
                If ARcreateDetailLine(l.GetEndPoint(0), l.GetEndPoint(1), vsCallout, elevLineStyle) Is Nothing Then
                    log &= vsCallout.Name & "{Failed applying view border backline}"
                    Exit For
                End If
            Next
            log &= vsCallout.Name & "{Applied view border backlining}"

        End If
        ' No graphics style is passed, so hideCrop only sets the crop box visibility here.
        hideCrop(vsCallout, elHideCrop, Nothing)
        myZeroAnnotationCrop(vsCallout, annCrop(1))


        ' The filled region is drawn from the crop loop grown by eleXtn, and regions of the same
        ' type from earlier runs are removed first on recreate.
        If fillRegType IsNot Nothing Then

            If elevExists And recreate Then

                Dim crvs As List(Of FilledRegion) = CType(Utils.getAllInstancesOfType(GetType(FilledRegion), vsCallout.Id), IEnumerable).Cast(Of FilledRegion).ToList

                If crvs.Count > 0 Then
                    Dim toDel As New List(Of ElementId)

                    For Each ce As FilledRegion In crvs
                        If ce.GetTypeId.Equals(fillRegType.Id) Then
                            toDel.Add(ce.Id)
                        End If
                    Next
                    If toDel.Count > 0 Then vs.Document.Delete(toDel)
                End If
            End If


            Dim l As New List(Of CurveLoop)
            l.Add(curveloop2)
            Try
                FilledRegion.Create(vsCallout.Document, fillRegType.Id, vsCallout.Id, l)
                log &= vsCallout.Name & "{Created Filled Region}"

            Catch ex As Exception
                log &= vsCallout.Name & "{FAILED Filled Region Creation}"

            End Try

        End If

        Return vsCallout

    End Function

    ''' <summary>
    ''' Accepts val when it is at most maxVal. A larger value triggers a Yes/No prompt: Yes clamps
    ''' val to maxVal through ByRef and returns True, No returns False and leaves val as entered.
    ''' The prompt shows the quoted name and the maximum in project display units to 2 places.
    ''' </summary>
    Public Shared Function isOffsetOK(ByRef val As Double, message As String, Optional maxVal As Double = 4) As Boolean


        If val > (maxVal) Then

            If MsgBoxResult.Yes = MsgBox(message.myWrap(Chr(34), False, False) & " exceeds recommended maximum. Set value to " & Utils.unitsNativetoProjDisplay(maxVal, Nothing, 2).myWrap(Chr(34), False, False) & "?", MsgBoxStyle.YesNo) Then
                val = maxVal : Return True
            Else
                Return False
            End If
        End If
        Return True

    End Function
    ''' <summary>
    ''' Sets crop box visibility and, when showing with a style given, overrides the crop box
    ''' element's projection colour and weight with those of the style's category. Returns True only
    ''' when the override was applied; any exception in that path gives False.
    ''' </summary>
    Public Shared Function hideCrop(v As View, hide As Boolean, Optional gStyle As GraphicsStyle = Nothing) As Boolean 'color the cropbox as the same as whatever category the line style belongs to. This should usually be red but could vary

        v.CropBoxVisible = Not hide

        If hide = False AndAlso gStyle IsNot Nothing Then
            Dim cat As Category = gStyle.GraphicsStyleCategory, ovrds As OverrideGraphicSettings = Nothing
            If cat IsNot Nothing Then

                ovrds = New OverrideGraphicSettings
                Try
                    ovrds.SetProjectionLineColor(cat.LineColor)
                    ovrds.SetProjectionLineWeight(cat.GetLineWeight(GraphicsStyleType.Projection).Value)

                    Dim revVer = Command.RevitVersion

                    ' The running transaction is committed and a new one opened before the crop
                    ' box element is looked up for the override.
                    Utils.transStop(True, False, False)
                    Utils.transStart("hideCrop", False)
                    Dim cb As Element = Utils.getCropBox(v)
                    If cb IsNot Nothing Then
                        v.SetElementOverrides(cb.Id, ovrds)
                        Return True

                    End If
                Catch ex As Exception
                End Try
            End If

        End If
        Return False
    End Function
    ''' <summary>
    ''' Orders room lines to start at a chosen line and then walk backwards cyclically. The start is
    ''' the line running along zeroAngle nearest a far reference point; if no line runs that way, it
    ''' is the line whose negated normal angle is closest to 270 degrees.
    ''' </summary>
    Public Shared Function sortLines(lines As List(Of myRoomLines), Optional zeroAngle As XYZ = Nothing) As List(Of myRoomLines)
        If zeroAngle Is Nothing Then zeroAngle = XYZ.BasisX
        Dim newList As List(Of myRoomLines)
        Dim strtVectorIsAZeroLine As Boolean = False
        Dim zeroLine As XYZ = XYZ.BasisY.Negate
        Dim newDir As XYZ = angletoVector(zeroAngle.myAngle(True) + (2 * Math.PI) * 3 / 4, False)
        Dim joinOnlyIfPoint As Boolean = False
        Dim y As Integer = 0, zeroLineIndex As Integer = -1, zeroLinesAll As New List(Of myRoomLines), zeroLineIndexes As New List(Of Integer)
        For Each l As myRoomLines In lines
            If l.MainLine.Direction.nearlyequals(zeroAngle, 0.001, False, True, -1) Then
                zeroLineIndexes.Add(y)
                zeroLinesAll.Add(l)
            End If
            y += 1
        Next

        Dim zeroVec As XYZ = XYZMath.Normal(zeroAngle).Negate
        ' The reference point lies 500 units from the first line's start along the negated normal
        ' of zeroAngle, so the matching line on that side of the room is nearest.
        Dim referencePt As XYZ = lines.First.MainLine.GetEndPoint(0) + (zeroVec * 500)

        Dim minLen As Double = Double.MaxValue
        y = 0
        For Each l As myRoomLines In zeroLinesAll

            Dim dist As Double = XYZMath.FindDistance(referencePt, l.MainLine.Evaluate(0.5, True), False)
            If dist < minLen Then
                zeroLineIndex = zeroLineIndexes(y)
                minLen = dist
            End If
            y += 1

        Next
        'test if strtVector is one of the sorting lines
        If zeroLineIndex = -1 Then
            Dim minDeltaToHd As Double = 1000
            Dim hd As Double = 270
            y = 0
            For Each l As myRoomLines In lines
                ' myAngle with False is compared with 270, so this fallback works in degrees while
                ' the direction matching above uses tolerances on vectors.
                Dim delta As Double = Math.Abs(myAngle(XYZMath.Normal(l.MainLine).Negate, False) - hd)
                If delta < minDeltaToHd Then
                    zeroLineIndex = y
                    minDeltaToHd = delta
                End If
                y += 1

            Next
        End If

        newList = New List(Of myRoomLines)
        ' Output is the input in reverse cyclic order starting at the chosen line. With 5 lines
        ' and zeroLineIndex 2 the order is 2, 1, 0, 4, 3.
        For i As Integer = zeroLineIndex To 0 Step -1
            newList.Add(lines(i))
        Next
        For i As Integer = lines.Count - 1 To zeroLineIndex + 1 Step -1
            newList.Add(lines(i))
        Next
        Return newList

    End Function
    ''' <summary>
    ''' Same start selection and reverse cyclic order as the myRoomLines overload, reading Direction
    ''' and Normal directly from each Line.
    ''' </summary>
    Public Shared Function sortLines(lines As List(Of Line), Optional zeroAngle As XYZ = Nothing) As List(Of Line)
        If zeroAngle Is Nothing Then zeroAngle = XYZ.BasisX
        Dim newList As List(Of Line)
        Dim strtVectorIsAZeroLine As Boolean = False
        Dim zeroLine As XYZ = XYZ.BasisY.Negate
        Dim newDir As XYZ = angletoVector(zeroAngle.myAngle(True) + (2 * Math.PI) * 3 / 4, False)
        Dim joinOnlyIfPoint As Boolean = False
        Dim y As Integer = 0, zeroLineIndex As Integer = -1, zeroLinesAll As New List(Of Line), zeroLineIndexes As New List(Of Integer)
        For Each l As Line In lines
            If l.Direction.nearlyequals(zeroAngle, 0.001, False, True, -1) Then
                zeroLineIndexes.Add(y)
                zeroLinesAll.Add(l)
            End If
            y += 1
        Next
        Dim zeroVec As XYZ = XYZMath.Normal(zeroAngle).Negate
        Dim referencePt As XYZ = lines.First.GetEndPoint(0) + (zeroVec * 500)

        Dim minLen As Double = Double.MaxValue
        y = 0
        For Each l As Line In zeroLinesAll

            Dim dist As Double = XYZMath.FindDistance(referencePt, l.Evaluate(0.5, True), False)
            If dist < minLen Then
                zeroLineIndex = zeroLineIndexes(y)
                minLen = dist
            End If
            y += 1

        Next
        'test if strtVector is one of the sorting lines
        If zeroLineIndex = -1 Then
            Dim minDeltaToHd As Double = 1000
            Dim hd As Double = 270
            y = 0
            For Each l As Line In lines
                Dim delta As Double = Math.Abs(myAngle(XYZMath.Normal(l).Negate, False) - hd)
                If delta < minDeltaToHd Then
                    zeroLineIndex = y
                    minDeltaToHd = delta
                End If
                y += 1

            Next
        End If

        newList = New List(Of Line)
        For i As Integer = zeroLineIndex To 0 Step -1
            newList.Add(lines(i))
        Next
        For i As Integer = lines.Count - 1 To zeroLineIndex + 1 Step -1
            newList.Add(lines(i))
        Next
        Return newList

    End Function


    ''' <summary>
    ''' Reorders sections to start at the first one whose view direction is -Y and continue
    ''' backwards cyclically. Example: four sections with that match at index 1 become 1, 0, 3, 2.
    ''' With no match an empty list is returned.
    ''' </summary>
    Public Shared Function sortVSectList(vSectList As List(Of mySectClass)) As List(Of mySectClass)
        Dim counter As Integer = 0, zeroLineIndex As Integer = -1
        For Each sec As mySectClass In vSectList
            If sec.ViewSect.ViewDirection.nearlyequals(XYZ.BasisY.Negate, 0.001, False, False, -1) Then
                zeroLineIndex = counter : Exit For
            End If
            counter += 1
        Next

        Dim newList As New List(Of mySectClass)
        If zeroLineIndex <> -1 Then
            For i As Integer = zeroLineIndex To 0 Step -1
                newList.Add(vSectList(i))
            Next
            For i As Integer = vSectList.Count - 1 To zeroLineIndex + 1 Step -1
                newList.Add(vSectList(i))
            Next
        End If

        Return newList

    End Function
    ''' <summary>
    ''' Widens an elevation or section crop box in X by xyGrow on both sides after turning the view
    ''' square. A crop box with a non-identity transform is first rotated back by its X axis angle
    ''' with its translation reset, and the original box is put back; then the view is rotated by
    ''' its right-direction angle. Example: X from -5 to 5 with xyGrow 1 becomes -6 to 6, Y and Z
    ''' unchanged. The "RDS" transaction is left running.
    ''' </summary>
    Public Shared Function growElevSectViewboundingBox(v As View, xyGrow As Double) As BoundingBoxXYZ
        If v Is Nothing Then Return Nothing

        XYZMath.vectorToAngle(v.RightDirection, False, True, False, Nothing, False)

        Utils.transStop(True, False, False)
        Dim resetBBtransform As Boolean = False
        Dim originalCB As BoundingBoxXYZ = v.CropBox


        If Not v.CropBox.Transform.Equals(Transform.Identity) Then
            Utils.transStop(True, False, False)

            rotateCroppedView(v, -CDbl(XYZMath.vectorToAngle(v.CropBox.Transform.BasisX, False, True, False, Nothing, False)), True, Nothing, -1000)
            Utils.transStart("RDS", False)

            v.CropBox = originalCB
        End If
        Dim ang As Double = XYZMath.vectorToAngle(v.RightDirection, True, True, True, Nothing, resetBBtransform)

        rotateCroppedView(v, ang, False, Nothing, -1000)

        Utils.transStart("RDS", False)

        Dim elevW As Double = myBBWidth(v.CropBox, False)
        Dim elevH As Double = myBBHeight(v.CropBox, False)

        Dim minbb As New XYZ(v.CropBox.Min.X - xyGrow, v.CropBox.Min.Y, v.CropBox.Min.Z),
            maxbb As New XYZ(v.CropBox.Max.X + xyGrow, v.CropBox.Max.Y, v.CropBox.Max.Z)
        Dim bbNew As New BoundingBoxXYZ With {.Min = minbb, .Max = maxbb}
        v.CropBox = bbNew

    End Function
    ''' <summary>
    ''' Creates the curve in MYactiveDoc.doc, so v has to belong to the active document.
    ''' Line.CreateBound runs before the Try, so a too-short segment raises to the caller, while a
    ''' failure creating or styling the curve returns Nothing.
    ''' </summary>
    Public Shared Function ARcreateDetailLine(p1 As XYZ, p2 As XYZ,
                                     v As View, lStyle As GraphicsStyle) As DetailCurve
        Dim l As Line = Line.CreateBound(p1, p2)

        Try
            Dim dl As DetailCurve = MYactiveDoc.doc.Create.NewDetailCurve(v, l)
            If lStyle IsNot Nothing Then dl.LineStyle = lStyle

            Return dl
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Every direction's angle is compared with the first line's, and each difference must pass
    ''' isSquareRadianAngle within tol. Nothing or an empty list counts as square.
    ''' </summary>
    Public Shared Function linesAreSquare(ll As List(Of Line), Optional tol As Double = 0.001) As Boolean

        If ll Is Nothing OrElse ll.Count = 0 Then Return True
        Dim los As New List(Of Double)
        For Each l As Line In ll
            los.Add(l.Direction.myAngle(True))
        Next
        Dim l1 As Double = los.First
        For Each l2 As Double In los

            If Not isSquareRadianAngle(Math.Abs(l1 - l2), tol) Then
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Same square test for room lines, with at most four walls allowed and, when wallGrid is set,
    ''' each wall limited to a single sub line.
    ''' </summary>
    Public Shared Function linesAreSquare(mrll As List(Of myRoomLines), wallGrid As Boolean, Optional tol As Double = 0.01) As Boolean

        If mrll Is Nothing OrElse mrll.Count = 0 Then Return True 'in which case, all walls is invalid
        If mrll.Count > 4 Then Return False 'there can only at maximum, 4 walls per gridline
        Dim los As New List(Of Double)
        For Each l As myRoomLines In mrll
            If wallGrid AndAlso l.Sublines.Count > 1 Then Return False 'the wall is made of more than one sub line
            los.Add(l.MainLine.Direction.myAngle(True))
        Next
        Dim l1 As Double = los.First
        For Each l2 As Double In los

            If Not isSquareRadianAngle(Math.Abs(l1 - l2), tol) Then
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Rotates the list so the longest line comes first; ties go to the earliest. It then walks
    ''' back from the end over lines at least minlength long that match the longest line's
    ''' direction, stopping at the first that does not, and rotates again so that run comes first.
    ''' Example: lengths 4, 10, 2 where 4 runs the same way as 10 become 10, 2, 4 and then 4, 10, 2.
    ''' </summary>
    Public Shared Function sortLinesbyLongest(ll As List(Of Line), minlength As Double) As List(Of Line)
        Dim maxLn As Double = 0
        Dim longestIndex As Integer = 0
        Dim index As Integer = 0
        For Each ln As Line In ll
            If ln.Length > maxLn Then
                maxLn = ln.Length
                longestIndex = index

            End If
            index += 1
        Next

        Dim sorted As New List(Of Line)
        For i As Integer = longestIndex To ll.Count - 1
            sorted.Add(ll(i))
        Next

        For i As Integer = 0 To longestIndex - 1
            sorted.Add(ll(i))
        Next

        Dim firstLn As Integer = -1
        For i As Integer = sorted.Count - 1 To 0 Step -1
            Dim l As Line = sorted(i)
            If l.Length < minlength Then Continue For
            If Not l.Direction.nearlyequals(sorted.First.Direction, 0.001, False, False, -1) Then

                Exit For
            Else
                firstLn = i
            End If
        Next

        If firstLn = -1 Then Return sorted

        Dim sorted2 As New List(Of Line)
        For i As Integer = firstLn To sorted.Count - 1
            sorted2.Add(sorted(i))
        Next
        For i As Integer = 0 To firstLn - 1
            sorted2.Add(sorted(i))
        Next
        Return sorted2

    End Function
    ''' <summary>
    ''' Sets a 3D view's section box to a box of the room's size, centred on the room's bounding box
    ''' and turned by angle about Z through that centre. lw holds two numeric strings with lw(1)
    ''' along X and lw(0) along Y; the array is shared with the caller, so any swap made here is
    ''' visible there. The method uses its own Transaction, so no other transaction may be open.
    ''' </summary>
    Public Shared Sub rotateSectionBox(view As View3D, angle As Double, ByVal lw() As String, rm As Room,
                                       adj As Double, reverse3D As Boolean, frontWallVisible As Boolean, Optional linkTrans As Transform = Nothing)
        If linkTrans Is Nothing Then linkTrans = Transform.Identity

        Using trans As New Transaction(view.Document)


            Dim bbX As BoundingBoxXYZ = rm.BoundingBox(Nothing)
            ' Both corners are moved through linkTrans; the transform set here is replaced by the
            ' rotation below before the box is applied.
            bbX = New BoundingBoxXYZ With {.Max = linkTrans.OfPoint(bbX.Max), .Min = linkTrans.OfPoint(bbX.Min), .Transform = linkTrans}
            'need to rotate the section box to start with so the rm.longestSegWall angle is treated with respect to the rotated view.
            Dim bb As BoundingBoxXYZ = bbX
            Dim BBmaxPoint As XYZ = bb.Max
            Dim BBminPoint As XYZ = bb.Min
            Dim orgBB As BoundingBoxXYZ = bb
            Dim centerPoint As XYZ = 0.5 * (BBmaxPoint + BBminPoint)
            Dim newBBmaxPoint As XYZ, newBBminPoint As XYZ
            Dim xLgth As Double = BBmaxPoint.X - BBminPoint.X
            Dim yLgth As Double = BBmaxPoint.Y - BBminPoint.Y
            ' When the box is not wider in X and lw(1) is the larger value, the two swap so the
            ' longer side runs along Y. Example: box 8 by 20 with lw {"8","20"} becomes
            ' {"20","8"}, giving half-extents 4 in X and 10 in Y.
            If Not (xLgth > yLgth) AndAlso CDbl(lw(1)) > CDbl(lw(0)) Then
                Dim h As String = lw(1)
                lw(1) = lw(0)
                lw(0) = h
            End If


            newBBminPoint = New XYZ(centerPoint.X - (lw(1) / 2), centerPoint.Y - (lw(0) / 2), orgBB.Min.Z)
            ' adj extends the box at the minimum corner only when frontWallVisible, and always at
            ' the maximum corner; angles above 45 degrees drop adj entirely, and reverse3D
            ' replaces both cases.
            If frontWallVisible Then newBBminPoint = New XYZ(centerPoint.X - (lw(1) / 2) - adj, centerPoint.Y - (lw(0) / 2) - adj, orgBB.Min.Z)
            newBBmaxPoint = New XYZ(centerPoint.X + (lw(1) / 2) + adj, centerPoint.Y + (lw(0) / 2) + adj, orgBB.Max.Z)
            If (angle + (Math.PI / 4)) > Math.PI / 2 Then
                newBBminPoint = New XYZ(centerPoint.X - (lw(1) / 2), centerPoint.Y - (lw(0) / 2), orgBB.Min.Z)
                newBBmaxPoint = New XYZ(centerPoint.X + (lw(1) / 2), centerPoint.Y + (lw(0) / 2), orgBB.Max.Z)
            End If
            If reverse3D Then
                newBBminPoint = New XYZ(centerPoint.X - (lw(1) / 2) - adj, centerPoint.Y - (lw(0) / 2) - adj, orgBB.Min.Z)
                newBBmaxPoint = New XYZ(centerPoint.X + (lw(1) / 2), centerPoint.Y + (lw(0) / 2), orgBB.Max.Z)
                If frontWallVisible Then
                    newBBmaxPoint = New XYZ(centerPoint.X + (lw(1) / 2) + adj, centerPoint.Y + (lw(0) / 2) + adj, orgBB.Max.Z)
                End If
            End If

            orgBB.Min = newBBminPoint
            orgBB.Max = newBBmaxPoint
            Dim transform1 As Transform = Transform.CreateRotationAtPoint(New XYZ(0, 0, 1), angle, centerPoint)
            trans.Start("Rotate crop box element")
            orgBB.Transform = transform1
            view.SetSectionBox(orgBB)


            trans.Commit()
        End Using


    End Sub

    ''' <summary>
    ''' Rotates a view's crop box element about an axis through the crop middle along the view
    ''' direction. The crop box element is found as the element in the view named like the view
    ''' itself; if none is found nothing happens. A zero angle exits unless a translation reset is
    ''' asked for, which moves the element back by the crop box origin inside a subtransaction.
    ''' </summary>
    Public Shared Sub rotateCroppedViewOld(ByRef view As View, angle As Double, Optional resetTranslation As Boolean = False, Optional midpt As XYZ = Nothing)

        If view Is Nothing OrElse Not view.IsValidObject Then
            MsgBox("View is nothing. Should not happen.")
            Exit Sub
        End If
        If nearlyequals(angle, 0, 0.00000001) And resetTranslation = False Then Exit Sub

        Dim cl As Element = Nothing
        Dim col0 As New FilteredElementCollector(view.Document, view.Id)
        Try

            Dim collection As List(Of Element) = col0.WhereElementIsNotElementType.ToElements()

            For Each el As Element In collection
                If el.Name = view.Name Then
                    cl = el
                    Exit For
                End If
            Next
        Catch ex As Exception

        End Try

        If cl Is Nothing Then Exit Sub

        Using trans As New Transaction(view.Document)


            Dim bb As BoundingBoxXYZ = view.CropBox
            Dim minPoint As XYZ = 0.5 * (bb.Max + bb.Min)
            If TypeOf view Is ViewSection Then
                minPoint = myViewMidPtandBB(TryCast(view, ViewSection), "", Nothing, 0)
            End If
            Dim maxPoint2 As XYZ = minPoint + view.ViewDirection

            Dim zl As Line = Line.CreateBound(minPoint, maxPoint2)
            Dim structureDelta As Boolean = False
            ' A transaction is started only when the document is not already modifiable; otherwise
            ' the caller's transaction is used.
            If Not view.Document.IsModifiable Then
                trans.Start("Rotate crop box element")
                structureDelta = True
            End If
            ElementTransformUtils.RotateElement(view.Document, cl.Id, zl, angle)
            If structureDelta Then
                trans.Commit()
                trans.Start()
            End If


            If resetTranslation AndAlso view.CropBox.Transform.Origin.Equals(New XYZ) = False Then

                Try
                    Dim subT As New SubTransaction(view.Document)
                    subT.Start()
                    ElementTransformUtils.MoveElement(view.Document, cl.Id, view.CropBox.Transform.Origin.Negate)
                    subT.Commit()

                    If view Is Nothing OrElse Not view.IsValidObject Then trans.RollBack()

                Catch ex As Exception

                End Try
            End If
            If structureDelta AndAlso trans.HasStarted Then trans.Commit()


        End Using



    End Sub

    ''' <summary>
    ''' Rotates a view's crop box element like rotateCroppedViewOld, then turns the crop shape back
    ''' about the same point so the visible boundary keeps the wanted orientation. A near-zero angle
    ''' returns immediately, even when a translation reset is asked for.
    ''' </summary>
    Public Shared Sub rotateCroppedView(ByRef view As View, angle As Double, Optional resetTranslation As Boolean = False, Optional midpt As XYZ = Nothing, Optional cropBoxAngle As Double = -1000)

        If view Is Nothing Then
            MsgBox("View is nothing. Should not happen.")
            Exit Sub
        End If
        If nearlyequals(angle, 0, 0.00000001) Then Exit Sub

        Dim cl As Element = Nothing
        Dim col0 As New FilteredElementCollector(view.Document, view.Id)
        Try

            Dim collection As List(Of Element) = col0.WhereElementIsNotElementType.ToElements()

            For Each el As Element In collection
                ' The crop box element is picked as the element in the view that carries the
                ' view's own name.
                If el.Name = view.Name Then
                    cl = el
                    Exit For
                End If
            Next
        Catch ex As Exception

        End Try

        If cl Is Nothing Then Exit Sub

        Using trans As New Transaction(view.Document)


            Dim bb As BoundingBoxXYZ = view.CropBox
            Dim minPoint As XYZ = 0.5 * (bb.Max + bb.Min)
            If TypeOf view Is ViewSection Then
                minPoint = myViewMidPtandBB(TryCast(view, ViewSection), "", Nothing, 0)
            End If
            Dim maxPoint2 As XYZ = minPoint + view.ViewDirection

            Dim zl As Line = Line.CreateBound(minPoint, maxPoint2)
            Dim structureDelta As Boolean = False
            If Not view.Document.IsModifiable Then
                trans.Start("Rotate crop box element")
                structureDelta = True
            End If
            ElementTransformUtils.RotateElement(view.Document, cl.Id, zl, angle)

            If resetTranslation AndAlso view.CropBox.Transform.Origin.Equals(New XYZ) = False Then
                ElementTransformUtils.MoveElement(view.Document, cl.Id, view.CropBox.Transform.Origin.Negate)


            End If
            Dim crsm As ViewCropRegionShapeManager = view.GetCropRegionShapeManager
            Dim crvL As CurveLoop = crsm.GetCropShape()(0)
            ' -1000 means no crop angle was given, so the rotation angle is used.
            If cropBoxAngle = -1000 Then cropBoxAngle = angle
            Dim cropBoxAngle2 As Double = angle
            ' Square rotations turn the shape back by the same angle; others use cropBoxAngle.
            ' Example: angle pi/2 turns the shape by -pi/2, while angle 0.3 with cropBoxAngle 0.5
            ' turns it by -0.5.
            If isSquareRadianAngle(angle, 0.001) = False Then cropBoxAngle2 = cropBoxAngle
            Dim moveTransRef As Transform = Transform.CreateRotationAtPoint(view.ViewDirection, -cropBoxAngle2, minPoint)

            Dim lines As List(Of Curve) = faceUtils.curveloopAscurveList(crvL)

            crvL.Transform(moveTransRef)
            lines = faceUtils.curveloopAscurveList(crvL)

            ' The rotated loop is applied only when the shape manager accepts it; otherwise the
            ' rotated crop box is left as it is.
            If crsm.IsCropRegionShapeValid(crvL) Then crsm.SetCropShape(crvL)

            If structureDelta Then
                trans.Commit()
            End If


        End Using



    End Sub

    ''' <summary>
    ''' Turns a closed curve list into lines, merging runs of consecutive lines with the same
    ''' direction into one line from the run's first start to its last end. Curves that are not
    ''' lines are replaced by chords between their tessellation points. When the last and first
    ''' lines match in direction, the runs on both sides of the wrap point are joined into a single
    ''' line across it.
    ''' </summary>
    Public Shared Function combineCurves(cl As List(Of Curve)) As List(Of Line)
        Dim lines As New List(Of Line)
        Dim combinedLines As New List(Of Line)
        Dim lin As Line
        For x As Integer = 0 To cl.Count - 1
            lin = TryCast(cl(x), Line)
            If lin IsNot Nothing Then
                lines.Add(lin)
            Else
                Dim ls As List(Of XYZ) = CType(cl(x).Tessellate, List(Of XYZ))
                For i As Integer = 0 To ls.Count - 2
                    Dim ln As Line = mycreateline(ls(i), ls(i + 1))
                    If ln IsNot Nothing Then lines.Add(ln)
                Next
            End If


        Next

        Dim startPtNext As Integer = -1, endPtNext As Integer = lines.Count - 1
        If nearlyequals(lines.Last.Direction, lines.First.Direction, 0.001, False, False, -1) Then
            ' startPtNext advances over the run at the head and endPtNext retreats over the run at
            ' the tail; the joined line goes from the tail run's first start to the head run's
            ' last end.
            Do While nearlyequals(lines(startPtNext + 1).Direction, lines(startPtNext + 2).Direction, 0.001, False, False, -1)
                startPtNext += 1
            Loop
            Do While nearlyequals(lines(endPtNext).Direction, lines(endPtNext - 1).Direction, 0.001, False, False, -1)
                endPtNext -= 1
            Loop

            Dim ll As Line = mycreateline(lines(endPtNext).GetEndPoint(0), lines(startPtNext + 1).GetEndPoint(1))
            If ll IsNot Nothing Then combinedLines.Add(ll)
            startPtNext += 1
            endPtNext -= 1
        End If

        For i As Integer = startPtNext + 1 To endPtNext

            Dim p0 As XYZ = lines(i).GetEndPoint(0)
            Dim y As Integer = 0
            ' y counts how many following lines share the current direction; assigning i = i + y
            ' at the end of the loop body skips the merged lines on the next pass.
            Do While i + y < endPtNext AndAlso nearlyequals(lines(i + y + 1).Direction, lines(i).Direction, 0.001, False, False, -1)
                y += 1
            Loop

            Dim p1 As XYZ = lines(i + y).GetEndPoint(1)
            ' A run whose end lands back on its start would give a zero-length line, so the inner
            ' end points are used instead.
            If nearlyequals(p0, p1, 0.001, False, False, -1) Then
                p0 = lines(i + y).GetEndPoint(0)
                p1 = lines(i).GetEndPoint(1)
            End If
            Dim ll As Line = mycreateline(p0, p1)
            If ll IsNot Nothing Then combinedLines.Add(ll)
            i = i + y
        Next
        Return combinedLines
    End Function
    ''' <summary>
    ''' Offsets a closed outline: the curves are merged into lines, each line is offset by offset,
    ''' and neighbouring offset lines are intersected to find the new corners. The corner between
    ''' the last and first lines is added at both ends so the rebuilt line list closes; corners that
    ''' do not intersect and segments that cannot be built are left out.
    ''' </summary>
    Public Shared Function offsetCurveLoop(crvlist As List(Of Curve), offset As Double) As List(Of Curve)
        If crvlist Is Nothing Then Return Nothing

        Dim offsetcrvlst As New List(Of Curve)

        For Each l As Curve In combineCurves(crvlist)
            offsetcrvlst.Add(textOnCurve.offsetCurve(l, offset, False))
        Next

        Dim offsetVertices As New List(Of XYZ)

        Dim leadingLine As Line = offsetcrvlst.Last, firstLine As Line = offsetcrvlst.First
        Dim ptfirstLeadLines As XYZ = XYZMath.intersectLines(leadingLine, firstLine)
        If ptfirstLeadLines IsNot Nothing Then offsetVertices.Add(ptfirstLeadLines)

        For i As Integer = 0 To offsetcrvlst.Count - 2
            Dim l0 As Line = offsetcrvlst(i), l1 As Line = offsetcrvlst(i + 1)
            Dim pt As XYZ = XYZMath.intersectLines(l0, l1)
            If pt IsNot Nothing Then offsetVertices.Add(pt)

        Next


        If ptfirstLeadLines IsNot Nothing Then offsetVertices.Add(ptfirstLeadLines)

        offsetcrvlst.Clear()
        For i As Integer = 0 To offsetVertices.Count - 2
            Try
                ' Debug.Print writes only in debug builds.
                Debug.Print(Utils.strXYZ(offsetVertices(i), False, ",", True) & " : " & Utils.strXYZ(offsetVertices(i + 1), False, ",", True))
                offsetcrvlst.Add(Line.CreateBound(offsetVertices(i), offsetVertices(i + 1)))
            Catch ex As Exception

            End Try
        Next

        Return offsetcrvlst
    End Function
    ''' <summary>
    ''' Offsets an elevation outline drawn in a vertical plane. With sidesOnly, only vertical edges
    ''' starting at the box minimum or ending at the box maximum move horizontally away from the box
    ''' middle; other edges are copied. Otherwise each edge moves away from the middle along the
    ''' direction to where the up or right axis through the middle meets it. Corners are then
    ''' rebuilt by intersecting neighbours, as in offsetCurveLoop.
    ''' </summary>
    Public Shared Function offsetElevCurveLoop(crvlist As List(Of Curve), offset As Double, sidesOnly As Boolean, v As View) As List(Of Curve)
        If crvlist Is Nothing Then Return Nothing

        Dim offsetcrvlst As New List(Of Curve)
        Dim bb As BoundingBoxXYZ = Utils.curveListasBoundingbox(crvlist)
        Dim midPt As XYZ = (bb.Max + bb.Min) / 2
        Dim p0 As XYZ = Nothing, p1 As XYZ = Nothing
        Dim ln As Line = Nothing
        Dim tol As Double = 0.1

        For Each crv As Curve In crvlist
            p0 = crv.GetEndPoint(0)
            p1 = crv.GetEndPoint(1)
            ln = Line.CreateBound(p0, p1)
            If sidesOnly Then
                'offset only the vertical sides that start at the bottom or end at the top
                If (nearlyequals(ln.Direction, XYZ.BasisZ, tol, False, False, -1) Or nearlyequals(ln.Direction.Negate.Normalize, XYZ.BasisZ, tol, False, False, -1)) And
                        (nearlyequals(p0, bb.Min, tol, True, False, -1) Or nearlyequals(p1, bb.Max, tol, True, False, -1)) Then
                    ' The move is horizontal because the middle is taken at the edge's own height.
                    ' Example: middle X 5, side at X 0, offset 1 gives a move of (-1, 0, 0), so
                    ' the side ends at X -1.
                    Dim flatMid As New XYZ(midPt.X, midPt.Y, p0.Z)
                    Dim sideVec As XYZ = p0.Subtract(flatMid).Normalize.Multiply(offset)
                    Dim sideStart As XYZ = p0.Add(sideVec)
                    Dim sideEnd As XYZ = New XYZ(p0.X, p0.Y, p1.Z).Add(sideVec)
                    offsetcrvlst.Add(Line.CreateBound(sideStart, sideEnd))
                Else
                    offsetcrvlst.Add(Line.CreateBound(p0, p1))
                End If
            Else
                Dim moveVec As New XYZ
                Dim upInt As XYZ = XYZMath.int3dLines(midPt, v.UpDirection, p0, ln.Direction, False)
                If upInt IsNot Nothing Then
                    moveVec = upInt.Subtract(midPt).Normalize.Multiply(offset)
                Else
                    Dim rightInt As XYZ = XYZMath.int3dLines(midPt, v.RightDirection, p0, ln.Direction, False)
                    If rightInt IsNot Nothing Then
                        moveVec = rightInt.Subtract(midPt).Normalize.Multiply(offset)
                    End If
                End If
                Dim newP0 As XYZ = p0.Add(moveVec)
                Dim newP1 As XYZ = p1.Add(moveVec)
                Try
                    offsetcrvlst.Add(Line.CreateBound(newP0, newP1))
                Catch ex As Exception

                End Try
            End If
        Next

        Dim offsetVertices As New List(Of XYZ)
        Dim leadingLine As Line = offsetcrvlst.Last, firstLine As Line = offsetcrvlst.First
        Dim ptfirstLeadLines As XYZ = XYZMath.int3dLines(leadingLine, firstLine, False)
        If ptfirstLeadLines IsNot Nothing Then offsetVertices.Add(ptfirstLeadLines)

        For i As Integer = 0 To offsetcrvlst.Count - 2
            Dim l0 As Line = offsetcrvlst(i), l1 As Line = offsetcrvlst(i + 1)
            Dim pt As XYZ = XYZMath.int3dLines(l0, l1, False)
            If pt IsNot Nothing Then offsetVertices.Add(pt)
        Next

        p0 = offsetVertices(0)
        p1 = offsetVertices(offsetVertices.Count - 1)
        Try
            ln = Line.CreateBound(p0, p1)
        Catch ex As Exception

        End Try
        ' VB evaluates And before Or, so an upward closing edge qualifies without the corner test,
        ' while a downward one must also touch the box corner; a qualifying edge has its last
        ' vertex snapped over the first so it stays plumb.
        If nearlyequals(ln.Direction, XYZ.BasisZ, tol, False, False, -1) Or nearlyequals(ln.Direction.Negate.Normalize, XYZ.BasisZ, tol, False, False, -1) And
                (nearlyequals(p0, bb.Min, tol, True, False, -1) Or nearlyequals(p1, bb.Max, tol, True, False, -1)) Then
            offsetVertices(offsetVertices.Count - 1) = New XYZ(offsetVertices(0).X, offsetVertices(0).Y, offsetVertices(offsetVertices.Count - 1).Z)
        End If

        For i As Integer = 0 To offsetVertices.Count - 2
            p0 = offsetVertices(i)
            p1 = offsetVertices(i + 1)
            ln = Line.CreateBound(p0, p1)
            ' The same test keeps each vertical edge plumb by copying the lower vertex's X and Y
            ' to the next vertex.
            If nearlyequals(ln.Direction, XYZ.BasisZ, tol, False, False, -1) Or nearlyequals(ln.Direction.Negate.Normalize, XYZ.BasisZ, tol, False, False, -1) And
                    (nearlyequals(p0, bb.Min, tol, True, False, -1) Or nearlyequals(p1, bb.Max, tol, True, False, -1)) Then
                offsetVertices(i + 1) = New XYZ(offsetVertices(i).X, offsetVertices(i).Y, offsetVertices(i + 1).Z)
            End If
        Next

        If ptfirstLeadLines IsNot Nothing Then offsetVertices.Add(ptfirstLeadLines)

        offsetcrvlst.Clear()
        For i As Integer = 0 To offsetVertices.Count - 2
            Try
                offsetcrvlst.Add(Line.CreateBound(offsetVertices(i), offsetVertices(i + 1)))
            Catch ex As Exception

            End Try
        Next

        Return offsetcrvlst
    End Function
    ''' <summary>
    ''' Makes value the first entry. Nothing or empty gives {value}, an array already starting with
    ''' it is returned as is, and anything else gets a new array with value prepended, so a later
    ''' copy is kept. Example: {"Name", "UniqueID"} becomes {"UniqueID", "Name", "UniqueID"}.
    ''' </summary>
    Public Shared Function setFirstVal(str() As String, Optional value As String = "UniqueID") As String()
        If str Is Nothing OrElse str.Count = 0 Then
            Return {value}
        ElseIf str(0).Equals(value) Then
            Return str
        Else
            Dim l1 As List(Of String) = str.ToList
            l1.Insert(0, value)
            Return l1.ToArray
        End If


    End Function
    Public Shared Function getRunningIds(name As String) As List(Of Process)

        ' The process list is a single snapshot; processes started after this call are not in the
        ' result.
        Dim prs() As Process = System.Diagnostics.Process.GetProcesses()
        Dim pr As New List(Of Process)

        For Each p As Process In prs
            ' Process names match exactly and with case, without the .exe extension. A process that has
            ' ended since the list was taken is left out (Mono reads its name only now, and throws).
            Try
                If p.ProcessName.Equals(name) Then pr.Add(p)
            Catch ex As InvalidOperationException
            End Try

        Next
        Return pr

    End Function

    ''' <summary>
    ''' Ends every process called name whose Id is not in pKeep; a pKeep taken earlier with
    ''' getRunningIds means only instances started since then are ended. Failed kills are ignored,
    ''' and the returned list holds every matching process, kept or killed.
    ''' </summary>
    Public Shared Function killNewIds(name As String, pKeep As List(Of Process)) As List(Of Process)

        Dim pr As List(Of Process) = getRunningIds(name)

        For Each p As Process In pr
            For Each sp As Process In pKeep
                If sp.Id = p.Id Then

                    ' Jumping to x skips Kill and moves on to the next process.
                    GoTo x
                End If
            Next
            Try
                p.Kill()
            Catch ex As Exception

            End Try
x:
        Next

        Return pr

    End Function
    ''' <summary>
    ''' Sets a 3D view's section box that encloses the room in a frame turned by angleAsRadians. The
    ''' room shell's edge points, moved through linkTrans, are rotated by minus the angle about the
    ''' bounding box centre; their extents plus offsets give the box, whose transform rotates it
    ''' back by the angle. Z runs from the room box bottom less floorOffset to its top. Setting the
    ''' section box needs the caller's transaction to be open.
    ''' </summary>
    Public Shared Function rotatedboundingbox(view3D As View3D, room As Room, angleAsRadians As Double, wallOffset As Double, floorOffset As Double, minimumExtend As Boolean, Optional linkTrans As Transform = Nothing) As Boolean
        If linkTrans Is Nothing Then linkTrans = Transform.Identity
        'orientate the bounding box to that of the angle of the longest wall.
        Dim boundingbox2 As BoundingBoxXYZ = room.BoundingBox(view3D)
        boundingbox2 = New BoundingBoxXYZ With {.Max = linkTrans.OfPoint(boundingbox2.Max), .Min = linkTrans.OfPoint(boundingbox2.Min), .Transform = linkTrans}
        Dim transform0 As Transform = boundingbox2.Transform
        ' C2 and C3 are the same centre, so the forward and reverse rotations undo each other
        ' exactly.
        Dim C2 As XYZ = XYZMath.FindMidPoint(boundingbox2.Max, boundingbox2.Min), C3 As XYZ = XYZMath.FindMidPoint(boundingbox2.Max, boundingbox2.Min)
        Dim fwd0 As Transform = Transform.CreateRotationAtPoint(New XYZ(0, 0, 1), -angleAsRadians, C2) 'rotate the corner points the amount by which the room is rotated
        Dim rev45 As Transform = Transform.CreateRotationAtPoint(New XYZ(0, 0, 1), angleAsRadians, C3) 'rotate the corner points back

        Dim inverse As Transform = transform0.Inverse

        Dim geom As GeometryElement = room.ClosedShell

        Dim ptsInitial As New List(Of XYZ)
        For Each geomObj As GeometryObject In geom
            Dim sld As Solid = TryCast(geomObj, Solid)
            If sld IsNot Nothing Then
                For Each edg As Edge In sld.Edges
                    For Each pt As XYZ In edg.Tessellate()
                        ptsInitial.Add(linkTrans.OfPoint(pt))
                    Next
                Next

            End If
        Next

        Dim pts As New List(Of XYZ)
        For Each ptOrg As XYZ In ptsInitial
            pts.Add(fwd0.OfPoint(ptOrg))
        Next

        ' Extents start from the first point; if the shell yields no points they stay 0.
        Dim minX As Double = 0, minY As Double = 0, maxX As Double = 0, maxY As Double = 0
        Dim isFirstIteration As Boolean = True

        For Each pt As XYZ In pts

            If isFirstIteration Then
                minX = pt.X
                minY = pt.Y
                maxX = pt.X
                maxY = pt.Y
                isFirstIteration = False
            Else
                If minX > pt.X Then minX = pt.X
                If minY > pt.Y Then minY = pt.Y
                If maxX < pt.X Then maxX = pt.X
                If maxY < pt.Y Then maxY = pt.Y
            End If
        Next


        Dim offset As Double = wallOffset
        If Not minimumExtend Then
            ' Net effect of the offsets, with offset 1 and minimumExtend False. Below 45 degrees
            ' only the maximum X and Y grow by 1. From 45 to 135 degrees the maximum X grows by 1
            ' and the minimum Y moves -1, so the room keeps its whole box. At 135 degrees and above
            ' only the minimum X and Y move -1. With minimumExtend True each of these is mirrored.
            maxX = maxX + offset
            maxY = maxY + offset
        Else
            minX -= offset
            minY -= offset
        End If
        If angleAsRadians > Math.PI / 4 And angleAsRadians < (Math.PI * 3 / 4) Then
            If Not minimumExtend Then
                minY -= 1 * offset
                maxY -= 1 * offset
            Else
                minY += 1 * offset
                maxY += 1 * offset
            End If

        End If
        If angleAsRadians >= (Math.PI * 3 / 4) Then
            If Not minimumExtend Then
                maxX -= 1 * offset
                maxY -= 1 * offset
                minX -= 1 * offset
                minY -= 1 * offset
            Else
                maxX += 1 * offset
                maxY += 1 * offset
                minX += 1 * offset
                minY += 1 * offset
            End If
        End If

        boundingbox2.Max = New XYZ(maxX, maxY, boundingbox2.Max.Z)

        boundingbox2.Min = New XYZ(minX, minY, boundingbox2.Min.Z - floorOffset)
        ' Min and max were found in the rotated frame, so this transform places the box back in
        ' world orientation around the same centre.
        boundingbox2.Transform = rev45


        view3D.SetSectionBox(boundingbox2)

    End Function
    ''' <summary>
    ''' Collects rooms from linked documents first, when asked, and then from docIn, filling refLis
    ''' in step with the result. Link rooms get link references that resolve from the host document.
    ''' With placedOnly False and no mark every room is taken unfiltered; otherwise rooms need a
    ''' location, pass the area test and, with a mark, match Number, and each document stops at its
    ''' first match.
    ''' </summary>
    Public Shared Function getrooms(docIn As Document, Optional placedOnly As Boolean = False, Optional v As View = Nothing, Optional mark As String = Nothing,
                              Optional getLinkedRooms As Boolean = False, Optional ignoreZeroArea As Boolean = True,
                              Optional ByRef refLis As List(Of Reference) = Nothing, Optional returnFirstInstanceOfRoom As Boolean = False) As List(Of Element)
        Dim docs As New List(Of Document)
        If refLis Is Nothing Then refLis = New List(Of Reference)
        docs.Insert(0, docIn)
        Dim rms As New List(Of Element)

        If getLinkedRooms Then
            For Each li As RevitLinkInstance In Utils.GetLinkedInstances(docIn, v, Nothing, returnFirstInstanceOfRoom)
                Dim ldoc As Document = li.GetLinkDocument()

                If ldoc Is Nothing Then Continue For

                Dim rmFilter As New RoomFilter
                Dim collector As FilteredElementCollector
                Dim filterByHeigth As Boolean = False
                Dim viewmin As Double = 0, viewmax As Double = 0

                If v Is Nothing Then
                    collector = New FilteredElementCollector(ldoc)

                ElseIf v.Document.PathName <> ldoc.PathName Then  'viewSpecific is not in the document we are looking for.

                    collector = New FilteredElementCollector(ldoc)
                    ' When v belongs to another document, rooms are instead kept by height; v then
                    ' has to be a plan with a level, since it is cast to ViewPlan and its level
                    ' read.
                    viewmin = DirectCast(myGetElement(myViewplanLevelID(v), Nothing), Level).ProjectElevation

                    Dim vr As PlanViewRange = TryCast(v, ViewPlan).GetViewRange
                    ' The accepted band starts at the level elevation and spans the distance
                    ' between the top and bottom clip offsets. Example: level at 100, bottom
                    ' offset 0, top offset 10 accept location Z from 100 to 110.
                    viewmax = vr.GetOffset(PlanViewPlane.TopClipPlane) - vr.GetOffset(PlanViewPlane.BottomClipPlane)
                    filterByHeigth = True
                Else
                    collector = New FilteredElementCollector(ldoc, v.Id)
                End If


                Dim rms2 As IList(Of Element) = collector.WherePasses(rmFilter).ToElements

                If placedOnly = False And mark Is Nothing Then


                    For Each rm As Room In rms2
                        rms.Add(rm)
                        Dim r As Reference = New Reference(rm).CreateLinkReference(li)
                        refLis.Add(r)
                    Next
                Else
                    For Each rm As Room In rms2
                        If rm.Location IsNot Nothing Then
                            If ignoreZeroArea = False OrElse nearlyequals(rm.Area, 0, 0.00000001) = False Then
                                If filterByHeigth Then
                                    Dim v3 As Object = rm.myLocation
                                    Dim v4 As XYZ = li.GetTotalTransform.OfPoint(v3)

                                    If Not v4.Z.myGreaterThanEqualTo(viewmin, 0.00000001) OrElse Not v4.Z.myLessThanEqualTo(viewmin + viewmax, 0.00000001) Then
                                        Continue For
                                    End If
                                End If
                                If mark Is Nothing Then
                                    rms.Add(rm)
                                    Dim r As Reference = New Reference(rm).CreateLinkReference(li)
                                    refLis.Add(r)
                                ElseIf rm.Number.Equals(mark) Then
                                    rms.Add(rm)
                                    Dim r As Reference = New Reference(rm).CreateLinkReference(li)
                                    refLis.Add(r)
                                    ' GoTo exitFor leaves only the current link, so each link can
                                    ' still contribute its own matching room.
                                    GoTo exitFor
                                End If
                            End If
                        End If
                    Next
                End If
exitFor:
            Next
        End If


        'this next part gets rooms in current document.
        For Each doc As Document In docs
            Dim rmFilter As New RoomFilter
            Dim collector As FilteredElementCollector

            ' The host collector is limited to the view only when the view's document has the same
            ' PathName.
            If v Is Nothing OrElse v.Document.PathName <> doc.PathName Then  'viewSpecific is not in active Document
                collector = New FilteredElementCollector(doc)
            Else
                collector = New FilteredElementCollector(doc, v.Id)
            End If

            Dim rms2 As IList(Of Element) = collector.WherePasses(rmFilter).ToElements

            If placedOnly = False And mark Is Nothing Then


                For Each rm As Room In rms2
                    rms.Add(rm)
                    refLis.Add(New Reference(rm))
                Next
            Else
                For Each rm As Room In rms2
                    If rm.Location IsNot Nothing Then
                        If ignoreZeroArea = False OrElse nearlyequals(rm.Area, 0, 0.00000001) = False Then

                            If mark Is Nothing Then
                                rms.Add(rm)
                                refLis.Add(New Reference(rm))
                            ElseIf rm.Number.Equals(mark) Then
                                rms.Add(rm)
                                refLis.Add(New Reference(rm))
                                GoTo exitFor1
                            End If
                        End If
                    End If
                Next
            End If
exitFor1:
        Next

        Return rms
    End Function

    ''' <summary>
    ''' Crops a 3D view tightly around the room in the crop box's own coordinates, with 0.5 ft added
    ''' on each side in X and Y and the Z range kept. The new box is first tried on a duplicate
    ''' inside a subtransaction that is rolled back, and is applied only if the duplicate kept it
    ''' within tolerance 10. The crop is switched on and shown either way, so an open transaction is
    ''' needed.
    ''' </summary>
    Public Shared Function cropbox3D(ByRef view3d As View3D, room As Room, Optional doc As Document = Nothing, Optional linkTrans As Transform = Nothing) As Boolean

        If doc Is Nothing Then doc = MYactiveDoc.doc
        If linkTrans Is Nothing Then linkTrans = Transform.Identity

        Dim boundingbox1 As BoundingBoxXYZ = view3d.CropBox, orgBB As BoundingBoxXYZ = view3d.CropBox
        ' Shell points are mapped into the crop box frame with the inverse transform, so the min
        ' and max below are in that frame.
        Dim transform0 As Transform = boundingbox1.Transform.Inverse
        Dim geom As GeometryElement = room.ClosedShell

        Dim ptsInitial As New List(Of XYZ)
        For Each geomObj As GeometryObject In geom
            Dim sld As Solid = TryCast(geomObj, Solid)
            If sld IsNot Nothing Then
                For Each edg As Edge In sld.Edges
                    For Each pt As XYZ In edg.Tessellate()
                        ptsInitial.Add(linkTrans.OfPoint(pt))
                    Next
                Next

            End If
        Next

        Dim pts As New List(Of XYZ)
        For Each ptOrg As XYZ In ptsInitial
            pts.Add(transform0.OfPoint(ptOrg))
        Next

        Dim minX As Double = 0, minY As Double = 0, maxX As Double = 0, maxY As Double = 0
        Dim isFirstIteration As Boolean = True

        For Each pt As XYZ In pts
            If isFirstIteration Then
                minX = pt.X
                minY = pt.Y
                maxX = pt.X
                maxY = pt.Y
                isFirstIteration = False
            Else
                If minX > pt.X Then minX = pt.X
                If minY > pt.Y Then minY = pt.Y
                If maxX < pt.X Then maxX = pt.X
                If maxY < pt.Y Then maxY = pt.Y
            End If
        Next
        Dim wallOffset As Double = 0.5
        minX -= wallOffset : maxX += wallOffset
        wallOffset = 0.5
        minY -= wallOffset : maxY += wallOffset
        boundingbox1.Max = New XYZ(maxX, maxY, boundingbox1.Max.Z)
        boundingbox1.Min = New XYZ(minX, minY, boundingbox1.Min.Z)

        'test the crop box on a throwaway duplicate first
        Dim tr As New SubTransaction(view3d.Document) : tr.Start()
        Dim dup As View3D = view3d.Duplicate(ViewDuplicateOption.Duplicate).myGetElement(Nothing)
        dup.CropBox = boundingbox1
        Dim bb2 As BoundingBoxXYZ = dup.CropBox
        Dim ok As Boolean = False
        If nearlyequals(bb2.Max, boundingbox1.Max, 10, False, False, -1) AndAlso nearlyequals(bb2.Min, boundingbox1.Min, 10, False, False, -1) Then ok = True
        tr.RollBack()
        If ok Then view3d.CropBox = boundingbox1


        view3d.CropBoxActive = True
        view3d.CropBoxVisible = True

    End Function

    ''' <summary>
    ''' Crops a 2D view around the room like cropbox3D, in the crop box's own frame with border
    ''' added on all four sides, but assigns the box directly without testing it on a duplicate.
    ''' </summary>
    Public Shared Function cropbox2d(view2D As View, room As Room, border As Double, Optional doc As Document = Nothing, Optional linkTrans As Transform = Nothing) As Boolean

        If doc Is Nothing Then doc = MYactiveDoc.doc
        If linkTrans Is Nothing Then linkTrans = Transform.Identity

        Dim boundingbox1 As BoundingBoxXYZ = view2D.CropBox, transform0 As Transform = boundingbox1.Transform.Inverse
        Dim geom As GeometryElement = room.ClosedShell


        Dim ptsInitial As New List(Of XYZ)
        For Each geomObj As GeometryObject In geom
            Dim sld As Solid = TryCast(geomObj, Solid)
            If sld IsNot Nothing Then
                For Each edg As Edge In sld.Edges
                    For Each pt As XYZ In edg.Tessellate()
                        ptsInitial.Add(linkTrans.OfPoint(pt))
                    Next
                Next

            End If
        Next

        Dim pts As New List(Of XYZ)
        For Each ptOrg As XYZ In ptsInitial
            pts.Add(transform0.OfPoint(ptOrg))
        Next

        Dim minX As Double = 0, minY As Double = 0, maxX As Double = 0, maxY As Double = 0
        Dim isFirstIteration As Boolean = True

        For Each pt As XYZ In pts
            If isFirstIteration Then
                minX = pt.X
                minY = pt.Y
                maxX = pt.X
                maxY = pt.Y
                isFirstIteration = False
            Else
                If minX > pt.X Then minX = pt.X
                If minY > pt.Y Then minY = pt.Y
                If maxX < pt.X Then maxX = pt.X
                If maxY < pt.Y Then maxY = pt.Y
            End If
        Next

        Dim wallOffset As Double = border



        minX -= wallOffset : maxX += wallOffset
        minY -= wallOffset
        maxY += wallOffset

        boundingbox1.Max = New XYZ(maxX, maxY, boundingbox1.Max.Z)
        boundingbox1.Min = New XYZ(minX, minY, boundingbox1.Min.Z)
        view2D.CropBox = boundingbox1

        view2D.CropBoxActive = True
        view2D.CropBoxVisible = True

    End Function

End Class
