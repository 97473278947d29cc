Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture

Partial Public Class roomData

    ''' <summary>
    ''' Room Data views: for each room, the views the dialog asks for, each named from its
    ''' template (the room's &lt;parameters&gt;): a plan and a ceiling plan cropped to the room
    ''' (grown by planOffset, to its outline with shapeCrop; with dependent, dependents of the
    ''' level's uncropped plan of their type), elevations of the room's walls (each boundary
    ''' segment at least minLength long with multiElev), one or two 3D views boxed to it (its near
    ''' walls in the box too with threeDWallsVis), and copies of the ticked schedule templates
    ''' (schedStrip, "A{B{"). Plans, ceiling plans and the elevations' sheet views take their title
    ''' on sheet from planShtName, rcpShtName and elevShtName. Views get the scale,
    ''' their crop line style (or none, "&lt;HideCrop&gt;") and the annotation crops of annCrop. An
    ''' elevation that no viewport turns into place round the plan (the one below it, one at an
    ''' angle) gets its callout, with the level-of-heights marker (loh), the grid type and the
    ''' filled region type, and the callout takes its place. Plans
    ''' and elevations are tagged with the plan and elevation tag settings. With makeSheet they go
    ''' on a sheet per room, the elevations round the plan, with an optional key plan; a room
    ''' without plan or elevations, and all rooms with singleSheet, in rows viewSpace apart,
    ''' plans first when asked; the sheet's name ends with its views' types with
    ''' sheetNameIncludesViews. A template sheet (sheetTemplate) instead gives each room a sheet
    ''' laid out as it is, through createRoomLayoutSheet. recreate replaces views of the same name,
    ''' leaveOpen opens the plans. Returns the log rows ("room{view{result}").
    ''' </summary>
    Public Shared Function createViews(rms As List(Of Room), makePlans As Boolean, makeElevs As Boolean, make3D As Boolean, makeSchedules As Boolean, viewScale As String,
                                       planType As String, elevType As String, threeDType As String, schedStrip As String,
                                       planName As String, elevName As String, threeDName As String, schedName As String, planOffset As Double,
                                       elevOffset As Double, useNos As Boolean, recreate As Boolean,
                                       shapeCrop As Boolean, multiview As Integer, threeDOffset As Double, leaveOpen As Boolean, planLineStyle As GraphicsStyle, elevLineStyle As GraphicsStyle,
                                       tagElevCats As List(Of Category), tagOriginElev As String, withLeaderElev As String, tagRotationElev As String,
                                       tagPlanCats As List(Of Category), tagOriginPlan As String, planShtName As String, elevShtName As String, sheetName As String,
                                       makeSheet As Boolean, sheetNumber As String, tblock As String, viewportType As String, loh As Boolean,
                                       gridFamily As String, gridFillRegionType As String, elevExtend As Double, tagMultiCatFamPlan As String,
                                       tagMultiCatFamElev As String, tagRotationPlan As String, sheetTemplate As String,
                                       makeRCPs As Boolean, rcpType As String, cSheet As Boolean, tagClashDetectElev As String, tagClashDetectPlan As String,
                                       minScale As Double, viewSpace As Double, plansFirst As Boolean, dependent As Boolean, singleSheet As Boolean,
                                       threeDWallsVis As Boolean, doc As Document, keyPlan As Boolean, keyType As String, keyLineStyle As GraphicsStyle, tagSubFamsPlan As String,
                                       tagSubFamsElev As String, threeDFloorOffset As Double, sheetNameIncludesViews As Boolean, keyLineIsModel As Boolean, planLineIsModel As Boolean, elevLineIsModel As Boolean,
                                       rcpName As String, rcpShtName As String, threeDLineIsModel As Boolean, threeDLineStyle As GraphicsStyle, multi3DSame As Boolean, threeDType2 As String, includeLinks As Boolean,
                                       Optional roomRefs As List(Of myRoomAndRef) = Nothing, Optional multiElev As Boolean = False, Optional minLength As Double = 0, Optional projOrigin As Boolean = False) As String
        If rms Is Nothing OrElse rms.Count = 0 Then Return "Rooms{None to make views for{}"
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim log As String = ""
        Dim opened As New List(Of ElementId)
        Dim sheetViews As New List(Of View)
        transStart("Room Views", False)
        ' What the elevations' callouts take: the level-of-heights marker, the grid type and the
        ' filled region type that the dialog names.
        Dim lohSym As FamilySymbol = Nothing
        If loh AndAlso makeElevs Then lohSym = getFamilySymbols(lohFam, doc, True)?.FirstOrDefault
        Dim gridSym As FamilySymbol = Nothing
        If makeElevs AndAlso Not String.IsNullOrWhiteSpace(gridFamily) AndAlso gridFamily <> "<None>" Then gridSym = getFamilySymbols(gridFam, doc, True, gridFamily)?.FirstOrDefault
        Dim fillType As FilledRegionType = Nothing
        If makeElevs AndAlso Not String.IsNullOrWhiteSpace(gridFillRegionType) AndAlso gridFillRegionType <> "<None>" Then fillType = getFillRegionTypes(doc, gridFillRegionType).FirstOrDefault
        Dim vpSym As ElementType = getViewportLabelFamily(viewportType, True, doc)
        Dim tmplSheet As ViewSheet = If(String.IsNullOrWhiteSpace(sheetTemplate), Nothing, getViewByName(sheetTemplate, Nothing, ViewType.DrawingSheet, False, False))
        For Each rm As Room In rms
            Dim linkTrans As Transform = Transform.Identity
            If roomRefs IsNot Nothing Then
                Dim rr As myRoomAndRef = roomRefs.FirstOrDefault(Function(r) r.Room IsNot Nothing AndAlso r.Room.UniqueId = rm.UniqueId)
                If rr IsNot Nothing Then linkTrans = rr.RevLinkInsTrans
            End If
            Dim lvl As Level = getRoomHostLevel(rm, doc, linkTrans)
            ' The room's walls (each boundary segment with multiElev) and the direction of its
            ' longest, which plans, 3D boxes and the sheet are turned to.
            Dim walls As New List(Of myRoomLines)
            Dim angDeg As Double = 0
            roomData2.getRoomSize(rm, angDeg, 2, False, linkTrans, walls, minLength, multiElev)
            Dim mwDir As XYZ = angletoVector(angDeg, True)
            Dim ang As Double = XYZMath.vectorToAngle(mwDir, False, True, True)
            Dim sv As New roomViews
            Dim mscs As New List(Of mySectClass)
            Dim plan As ViewPlan = Nothing
            Dim rmViews As New List(Of View)
            Try
                If makePlans Then plan = roomPlan(rm, doc, lvl, ViewFamily.FloorPlan, planType, planName, "Plan", planOffset, shapeCrop, mwDir, linkTrans, recreate, log, dependent) : rmViews.Add(plan)
                If makeRCPs Then rmViews.Add(roomPlan(rm, doc, lvl, ViewFamily.CeilingPlan, rcpType, rcpName, "RCP", planOffset, shapeCrop, mwDir, linkTrans, recreate, log, dependent))
                If makeElevs Then mscs = roomElevations(rm, doc, plan, walls, mwDir, elevType, elevName, elevOffset, elevExtend, useNos, linkTrans, recreate, log) : rmViews.AddRange(mscs.Select(Function(m) m.ViewSect))
                If make3D Then
                    rmViews.Add(room3D(rm, doc, threeDType, threeDName, "3D", threeDOffset, threeDFloorOffset, ang, False, linkTrans, recreate, log, threeDWallsVis))
                    If multiview = 2 Then rmViews.Add(room3D(rm, doc, If(multi3DSame, threeDType, threeDType2), threeDName, "3D2", threeDOffset, threeDFloorOffset, ang, True, linkTrans, recreate, log, threeDWallsVis))
                End If
                If makeSchedules Then rmViews.AddRange(roomSchedules(rm, doc, schedStrip, schedName, recreate, log))
            Catch ex As Exception
                log &= rm.Number & " " & rm.Name & "{Views{FAILED: " & ex.Message & "}"
            End Try
            rmViews.RemoveAll(Function(v) v Is Nothing)

            For Each v As View In rmViews
                If IsNumeric(viewScale) AndAlso Not TypeOf v Is ViewSchedule Then v.Scale = CInt(viewScale)
                Dim ann As Double = -1
                Dim style As GraphicsStyle = Nothing
                Dim hide As Boolean = False
                Select Case True
                    Case TypeOf v Is ViewPlan AndAlso v.ViewType = ViewType.CeilingPlan : ann = annCrop(3) : style = planLineStyle : hide = planLineIsModel
                    Case TypeOf v Is ViewPlan : ann = annCrop(0) : style = planLineStyle : hide = planLineIsModel
                    Case TypeOf v Is ViewSection : ann = annCrop(1) : style = elevLineStyle : hide = elevLineIsModel
                    Case TypeOf v Is View3D : ann = annCrop(2) : style = threeDLineStyle : hide = threeDLineIsModel
                End Select
                If style IsNot Nothing OrElse hide Then hideCrop(v, hide, style)
                If ann >= 0 Then v.mySetAnnotationCrop(ann, ann, ann, ann)
                If leaveOpen AndAlso TypeOf v Is ViewPlan Then opened.Add(v.Id)
            Next

            ' Each elevation's callout, with the marker, grid and filled region, in the order of
            ' the room's sides; the callout stands for its elevation on the sheet.
            Dim sorted As List(Of mySectClass) = roomData2.sortVSectList(mscs)
            If sorted.Count > 0 Then mscs = sorted
            Dim newViews As New List(Of ElementId)
            For Each m As mySectClass In mscs
                m.CallOut = roomData2.createCallOut(m.ViewSect, rm, getviewfamilytypes(ViewFamily.Elevation, doc, elevType, True).First, newViews, annCrop, lohSym IsNot Nothing, lohFam, lohSym,
                                                    gridSym, gridFamily, fillType, elevLineStyle, False, elevLineIsModel, recreate, log, ang, m, cSheet, projOrigin, elevExtend)
            Next
            Dim onSheet As New List(Of View)
            For Each v As View In rmViews
                Dim m As mySectClass = mscs.FirstOrDefault(Function(x) x.ViewSect.Id = v.Id)
                If m IsNot Nothing AndAlso m.CallOut IsNot Nothing Then v = m.CallOut
                onSheet.Add(v)
                Dim title As String = If(v.ViewType = ViewType.CeilingPlan, rcpShtName, If(TypeOf v Is ViewPlan, planShtName, If(TypeOf v Is ViewSection, elevShtName, "")))
                If Not String.IsNullOrWhiteSpace(title) Then v.Parameter(BuiltInParameter.VIEW_DESCRIPTION).Set(generateParameterisedName(rm, title, True))
                If TypeOf v Is ViewPlan AndAlso tagPlanCats IsNot Nothing AndAlso tagPlanCats.Count > 0 Then
                    log &= tagRoomView(v, rm, tagPlanCats, tagOriginPlan, "False", tagRotationPlan, tagMultiCatFamPlan, tagClashDetectPlan, tagSubFamsPlan, includeLinks)
                ElseIf TypeOf v Is ViewSection AndAlso tagElevCats IsNot Nothing AndAlso tagElevCats.Count > 0 Then
                    log &= tagRoomView(v, rm, tagElevCats, tagOriginElev, withLeaderElev, tagRotationElev, tagMultiCatFamElev, tagClashDetectElev, tagSubFamsElev, includeLinks)
                End If
            Next

            If makeSheet Then
                If keyPlan AndAlso lvl IsNot Nothing Then
                    Dim kp As View = roomPlan(rm, doc, lvl, ViewFamily.FloorPlan, keyType, If(String.IsNullOrWhiteSpace(planName), "", planName & "-KeyPlan"), "KeyPlan", -1, False, mwDir, linkTrans, recreate, log)
                    If kp IsNot Nothing Then
                        If keyLineStyle IsNot Nothing OrElse keyLineIsModel Then hideCrop(kp, keyLineIsModel, keyLineStyle)
                        onSheet.Add(kp)
                        sv.KeyPlan = kp.Id
                    End If
                End If
                If tmplSheet IsNot Nothing Then
                    ' The template sheet's views laid out again with this room's views (it commits the transaction).
                    Dim tsht As ViewSheet = copyLegend.createRoomLayoutSheet(tmplSheet, rm, sheetName, sheetNumber, Nothing, False, includeLinks, viewSpace)
                    If tsht IsNot Nothing Then log &= rm.Number & " " & rm.Name & "{" & tsht.SheetNumber & " " & tsht.Name & "{Sheet created}"
                    transStart("Room Views", False)
                ElseIf singleSheet Then
                    sheetViews.AddRange(onSheet)
                Else
                    Dim sz As myTblockSizeClass = Nothing
                    Dim sht As ViewSheet = roomSheet(rm, sheetName, sheetNumber, tblock, recreate, sz, log, If(sheetNameIncludesViews, onSheet, Nothing))
                    If sht IsNot Nothing AndAlso plan IsNot Nothing AndAlso mscs.Count > 0 Then
                        ' The plan with its elevations round it, then the ceiling plan, 3D views,
                        ' schedules and key plan, as roomViews lists them.
                        sv.RCP = onSheet.FirstOrDefault(Function(v) v.ViewType = ViewType.CeilingPlan)?.Id
                        Dim threeDs As List(Of View) = onSheet.Where(Function(v) TypeOf v Is View3D).ToList
                        If threeDs.Count > 0 Then sv.threeD1 = threeDs(0).Id
                        If threeDs.Count > 1 Then sv.threeD2 = threeDs(1).Id
                        sv.Schedule.AddRange(onSheet.Where(Function(v) TypeOf v Is ViewSchedule).Select(Function(v) v.Id))
                        Dim tl As XYZ = sz.topLeftPlacementCorner
                        ' The views round the plan stand viewSpace clear of its crop (planOffset past the
                        ' walls) and of each other (elevExtend past the walls' ends).
                        roomData2.arrangeViews(mscs, mwDir, plan, sht, tl, vpSym, sv, viewSpace + Math.Max(planOffset, elevExtend) / plan.Scale, sz.YBorder, tl.Add(New XYZ(sz.Width, 0, 0)), tl.Add(New XYZ(sz.Width, -sz.Height, 0)), log)
                    ElseIf sht IsNot Nothing Then
                        spaceOnSheet(sht, onSheet, sz, viewSpace, vpSym, plansFirst)
                    End If
                End If
            End If
        Next
        If makeSheet AndAlso singleSheet AndAlso sheetViews.Count > 0 Then
            Dim sz As myTblockSizeClass = Nothing
            Dim sht As ViewSheet = roomSheet(rms.First, sheetName, sheetNumber, tblock, recreate, sz, log, If(sheetNameIncludesViews, sheetViews, Nothing))
            If sht IsNot Nothing Then spaceOnSheet(sht, sheetViews, sz, viewSpace, vpSym, plansFirst)
        End If
        transStop(True, False, False)
        For Each id As ElementId In opened
            openView(id, Nothing, "", False)
        Next
        Return log
    End Function

    ''' <summary>
    ''' The level the room stands on, in the host model: the room's own level for host rooms, the
    ''' host level at the same height for linked ones.
    ''' </summary>
    Private Shared Function getRoomHostLevel(rm As Room, doc As Document, linkTrans As Transform) As Level
        If rm.Document.Equals(doc) Then Return rm.Level
        Dim z As Double = linkTrans.OfPoint(New XYZ(0, 0, rm.Level.Elevation)).Z
        Return getLevels(Nothing, doc).Values.OrderBy(Function(l) Math.Abs(l.Elevation - z)).FirstOrDefault
    End Function

    ''' <summary>
    ''' A view name from a room's template, with its kind added when the template gives none.
    ''' recreate deletes a view of the same name first.
    ''' </summary>
    Private Shared Sub nameRoomView(v As View, rm As Room, template As String, kind As String, recreate As Boolean, ByRef log As String)
        Dim nm As String = generateParameterisedName(rm, template, True)
        If String.IsNullOrWhiteSpace(nm) Then nm = rm.Number & "-" & rm.Name & "-" & kind
        If recreate Then chkViewExists_Delete(nm, True, Nothing, v.ViewType, v.Document)
        Try
            v.Name = nm
        Catch ex As Exception
            log &= rm.Number & " " & rm.Name & "{" & nm & "{Name in use, kept " & v.Name & "}"
        End Try
        log &= rm.Number & " " & rm.Name & "{" & v.Name & "{Created}"
    End Sub

    ''' <summary>
    ''' A plan of the room's level cropped to the room grown by offset (none below 0) and turned to
    ''' its main wall, to its outline with shapeCrop; with dependent, a dependent of the level's
    ''' uncropped plan of that type (made when there is none).
    ''' </summary>
    Private Shared Function roomPlan(rm As Room, doc As Document, lvl As Level, fam As ViewFamily, typeName As String, template As String, kind As String,
                                     offset As Double, shapeCrop As Boolean, mwDir As XYZ, linkTrans As Transform, recreate As Boolean, ByRef log As String, Optional dependent As Boolean = False) As ViewPlan
        If lvl Is Nothing Then
            log &= rm.Number & " " & rm.Name & "{" & kind & "{FAILED: no level}"
            Return Nothing
        End If
        Dim vft As ViewFamilyType = getviewfamilytypes(fam, doc, typeName, True).First
        Dim vp As ViewPlan = Nothing
        If dependent Then vp = New FilteredElementCollector(doc).OfClass(GetType(ViewPlan)).Cast(Of ViewPlan).FirstOrDefault(Function(p) Not p.IsTemplate AndAlso Not p.CropBoxActive AndAlso p.GetTypeId = vft.Id AndAlso p.GenLevel IsNot Nothing AndAlso p.GenLevel.Id = lvl.Id AndAlso p.GetPrimaryViewId = ElementId.InvalidElementId)
        If vp Is Nothing Then vp = ViewPlan.Create(doc, vft.Id, lvl.Id)
        If dependent Then vp = CType(doc.GetElement(vp.Duplicate(ViewDuplicateOption.AsDependent)), ViewPlan)
        If offset >= 0 Then
            Dim ang As Double = 0
            roomData2.simpleRoomCrop(vp, rm, offset, mwDir, linkTrans, log, Nothing, ang)
            vp.CropBoxActive = True
            vp.CropBoxVisible = True
            roomData2.rotateCroppedView(vp, ang)
            ' The box round the room in the plan's turned frame (rotateCroppedView keeps the room's
            ' model box, askew in a plan turned to a room at an angle).
            roomData2.cropbox2d(vp, rm, offset, doc, linkTrans)
            If shapeCrop Then
                Dim outline As New List(Of Curve)
                For Each seg As BoundarySegment In rm.GetBoundarySegments(New SpatialElementBoundaryOptions).First
                    outline.Add(seg.GetCurve.CreateTransformed(linkTrans))
                Next
                Try
                    vp.GetCropRegionShapeManager.SetCropShape(CurveLoop.Create(offsetCurveLoop(outline, offset)))
                Catch ex As Exception
                    log &= rm.Number & " " & rm.Name & "{" & kind & "{Outline crop not possible, box crop kept}"
                End Try
            End If
        End If
        nameRoomView(vp, rm, template, kind, recreate, log)
        Return vp
    End Function

    ''' <summary>
    ''' Elevations of the room's walls from inside, each its own marker elevOffset in from the
    ''' wall and cropped to the wall, elevExtend past its ends, below the floor and above the
    ''' room's top (the callouts' marker and grid keep to the wall and the floor). Each comes with
    ''' the wall's line, run so that its normal points out of the room, its sub-lines and the main
    ''' wall direction, as callouts and sheets take them.
    ''' </summary>
    Private Shared Function roomElevations(rm As Room, doc As Document, plan As View, walls As List(Of myRoomLines), mwDir As XYZ, typeName As String, template As String,
                                           elevOffset As Double, elevExtend As Double, useNos As Boolean, linkTrans As Transform, recreate As Boolean, ByRef log As String) As List(Of mySectClass)
        Dim res As New List(Of mySectClass)
        Dim vplan As ViewPlan = TryCast(plan, ViewPlan)
        If vplan Is Nothing Then vplan = New FilteredElementCollector(doc).OfClass(GetType(ViewPlan)).Cast(Of ViewPlan).FirstOrDefault(Function(p) Not p.IsTemplate)
        If vplan Is Nothing Then
            log &= rm.Number & " " & rm.Name & "{Elevations{FAILED: no plan view for the markers}"
            Return res
        End If
        Dim bb As BoundingBoxXYZ = rm.BoundingBox(Nothing)
        Dim zMin As Double = linkTrans.OfPoint(bb.Min).Z, zMax As Double = linkTrans.OfPoint(bb.Max).Z
        Dim off As Double = Math.Max(elevOffset, 0.5)
        Dim vft As ViewFamilyType = getviewfamilytypes(ViewFamily.Elevation, doc, typeName, True).First
        Dim n As Integer = 0
        For Each w As myRoomLines In walls
            n += 1
            Dim ln As Line = w.MainLine
            Dim mid As XYZ = myMidPoint(myLongestLine(w.Sublines))
            ' The marker stands before the longest of the wall's sub-lines (the one on its line), on
            ' the side that has the room behind it: looking away from the wall, findwallbyRoomBoundary
            ' meets the room's far side there and none outside.
            If findwallbyRoomBoundary(rm, mid.Subtract(XYZMath.Normal(ln).Multiply(off)), XYZMath.Normal(ln).Negate, linkTrans:=linkTrans) Is Nothing Then ln = Line.CreateBound(ln.GetEndPoint(1), ln.GetEndPoint(0))
            Dim outward As XYZ = XYZMath.Normal(ln)
            ' The line through the outermost of the wall's sub-lines (an L's outer wall, not its notch),
            ' where the room ends on the sheet and as far as the view looks.
            ln = ln.myProjectLineToPoint(myMidPoint(w.Sublines.OrderBy(Function(l) myMidPoint(l).DotProduct(outward)).Last))
            Dim s0 As XYZ = ln.GetEndPoint(0), s1 As XYZ = ln.GetEndPoint(1)
            Dim pts As New List(Of XYZ) From {New XYZ(s0.X, s0.Y, zMin - elevExtend), New XYZ(s1.X, s1.Y, zMin - elevExtend), New XYZ(s1.X, s1.Y, zMax + elevExtend), New XYZ(s0.X, s0.Y, zMax + elevExtend)}
            Dim markerLoc As XYZ = New XYZ(mid.X, mid.Y, zMin).Subtract(outward.Multiply(off))
            Dim marker As ElevationMarker = Nothing
            Dim ev As ViewSection = zoneViews.elevFrmFacePoints(pts, markerLoc, outward.Negate, Nothing, vplan, vft, 1 / vplan.Scale, marker, False)
            If ev Is Nothing Then Continue For
            roomData2.growElevSectViewboundingBox(ev, elevExtend)
            Dim suffix As String = n.ToString
            If Not useNos Then suffix = ChrW(AscW("A"c) + (n - 1) Mod 26)
            nameRoomView(ev, rm, template & If(String.IsNullOrWhiteSpace(template), "", "-" & suffix), "Elevation-" & suffix, recreate, log)
            res.Add(New mySectClass With {.ViewSect = ev, .EleMarker = marker, .Line = ln, .SubLines = w.Sublines, .mwDir = mwDir})
        Next
        Return res
    End Function

    ''' <summary>
    ''' A 3D view whose section box holds the room turned to its main wall, grown by offset on
    ''' its far sides (near sides with reverse) and floorOffset below, cropped to the room. With
    ''' wallsVis, rotateSectionBox grows its near sides too, so the front walls stay in view.
    ''' </summary>
    Private Shared Function room3D(rm As Room, doc As Document, typeName As String, template As String, kind As String, offset As Double, floorOffset As Double,
                                   ang As Double, reverse As Boolean, linkTrans As Transform, recreate As Boolean, ByRef log As String, wallsVis As Boolean) As View3D
        Dim v3 As View3D = View3D.CreateIsometric(doc, getviewfamilytypes(ViewFamily.ThreeDimensional, doc, typeName, True).First.Id)
        If wallsVis Then
            ' rotateSectionBox sizes the box lw(1) along X by lw(0) about the room's model box centre (swapped where lw(1) is larger
            ' and that box not wider than deep), turns it and grows it up to 45 degrees: it gets the main wall's angle within 45
            ' degrees (X across where lw would swap) and lw twice the farthest the room's outline reaches from that centre each way.
            Dim bb As BoundingBoxXYZ = rm.BoundingBox(Nothing), mn As XYZ = linkTrans.OfPoint(bb.Min), mx As XYZ = linkTrans.OfPoint(bb.Max), c As XYZ = 0.5 * (mx + mn), sz As XYZ = mx - mn
            Dim pts As List(Of XYZ) = rm.GetBoundarySegments(New SpatialElementBoundaryOptions).First.SelectMany(Function(s) s.GetCurve.CreateTransformed(linkTrans).Tessellate).ToList
            Dim ext As Func(Of Double, Double) = Function(a) 2 * pts.Max(Function(p) Math.Abs((p.X - c.X) * Math.Cos(a) + (p.Y - c.Y) * Math.Sin(a)))
            ang -= Math.Round(ang / (Math.PI / 2)) * Math.PI / 2
            If ext(ang) > ext(ang + Math.PI / 2) AndAlso sz.X <= sz.Y Then ang -= Math.PI / 2
            ' rotateSectionBox runs its own transaction, so the room views' one is committed first.
            transStop(True, False, False)
            roomData2.rotateSectionBox(v3, ang, New String() {ext(ang + Math.PI / 2), ext(ang)}, rm, offset, reverse, True, linkTrans)
            transStart("Room Views", False)
        Else
            roomData2.rotatedboundingbox(v3, rm, ang, offset, floorOffset, reverse, linkTrans)
        End If
        roomData2.cropbox3D(v3, rm, doc, linkTrans)
        nameRoomView(v3, rm, template & If(kind = "3D2" AndAlso Not String.IsNullOrWhiteSpace(template), "2", ""), kind, recreate, log)
        Return v3
    End Function

    ''' <summary>
    ''' Copies of the named schedule templates, named from the room's template and the
    ''' template's own name.
    ''' </summary>
    Private Shared Function roomSchedules(rm As Room, doc As Document, schedStrip As String, template As String, recreate As Boolean, ByRef log As String) As List(Of View)
        Dim res As New List(Of View)
        If String.IsNullOrWhiteSpace(schedStrip) Then Return res
        For Each sName As String In schedStrip.Split(New Char() {"{"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim src As ViewSchedule = New FilteredElementCollector(doc).OfClass(GetType(ViewSchedule)).Cast(Of ViewSchedule).FirstOrDefault(Function(s) s.Name = sName)
            If src Is Nothing Then
                log &= rm.Number & " " & rm.Name & "{" & sName & "{FAILED: schedule not found}"
                Continue For
            End If
            Dim cp As View = CType(doc.GetElement(src.Duplicate(ViewDuplicateOption.Duplicate)), View)
            nameRoomView(cp, rm, template & If(String.IsNullOrWhiteSpace(template), "", "-" & sName), "Schedule-" & sName, recreate, log)
            res.Add(cp)
        Next
        Return res
    End Function

    ''' <summary>
    ''' Tags a room view with one set of the dialog's tag settings (text as the dialog holds it).
    ''' </summary>
    Private Shared Function tagRoomView(v As View, rm As Room, cats As List(Of Category), origin As String, withLeader As String, rotation As String,
                                        multiCat As String, clashDetect As String, subFams As String, includeLinks As Boolean) As String
        Dim o As tagView.textOrigin = tagView.textOrigin.None
        [Enum].TryParse(origin, True, o)
        Dim r As Utils.tagRot = Utils.tagRot.Horizontal
        [Enum].TryParse(rotation, True, r)
        If String.IsNullOrWhiteSpace(multiCat) Then multiCat = "<None>"
        Dim clash As Boolean = False
        Return tagView.tagAllItemsinView(v, cats, o, isTrue(withLeader), r, 0.4, rm, clash, multiCat, isTrue(clashDetect), False, isTrue(subFams), includeLinks)
    End Function

    ''' <summary>
    ''' A sheet for a room's views, named and numbered from the room's templates (the name followed
    ''' by the types of the views given, a number in use logged); sz gets its title block's clear
    ''' area.
    ''' </summary>
    Private Shared Function roomSheet(rm As Room, sheetName As String, sheetNumber As String, tblock As String, recreate As Boolean,
                                      ByRef sz As myTblockSizeClass, ByRef log As String, views As List(Of View)) As ViewSheet
        Dim shtName As String = generateParameterisedName(rm, sheetName, True)
        If String.IsNullOrWhiteSpace(shtName) Then shtName = rm.Number & "-" & rm.Name
        If views IsNot Nothing AndAlso views.Count > 0 Then shtName &= " - " & String.Join(", ", views.Select(Function(v) v.Document.GetElement(v.GetTypeId)?.Name).Where(Function(n) n IsNot Nothing).Distinct)
        Dim sht As ViewSheet = CreateViewSheet(shtName, tblock, False, recreate, True)
        If sht Is Nothing Then
            log &= rm.Number & " " & rm.Name & "{" & shtName & "{FAILED: sheet not created}"
            Return Nothing
        End If
        Dim num As String = generateParameterisedName(rm, sheetNumber, True)
        If Not String.IsNullOrWhiteSpace(num) Then
            Try
                sht.SheetNumber = num
            Catch ex As Exception
                log &= rm.Number & " " & rm.Name & "{" & num & "{Sheet number in use, kept " & sht.SheetNumber & "}"
            End Try
        End If
        Dim how As zoneViews.SheetSizeDeterminedby
        Dim msg As String = ""
        sz = zoneViews.getTblockClearAreas(getTblockFamily(tblock, True), how, msg)
        log &= rm.Number & " " & rm.Name & "{" & sht.SheetNumber & " " & sht.Name & "{Sheet created}"
        Return sht
    End Function

    ''' <summary>
    ''' The views in the rows that spaceViews gives them across the title block's clear area
    ''' (plans first when asked), viewSpace apart; schedules in a row below.
    ''' </summary>
    Private Shared Sub spaceOnSheet(sht As ViewSheet, views As List(Of View), sz As myTblockSizeClass, viewSpace As Double, vpSym As ElementType, plansFirst As Boolean)
        Dim ids As List(Of ElementId) = views.Where(Function(v) Not TypeOf v Is ViewSchedule).Select(Function(v) v.Id).ToList
        Dim corner As XYZ = sz.topLeftPlacementCorner
        Dim y As Double = 0
        If ids.Count > 0 Then
            Dim spaced As List(Of myViewPortSheetSpacerDataClass) = spaceViews(ids, viewSpace, sz.Width, sht.Id, vpSym.Id)
            If plansFirst Then spaced = roomData2.putPlansFirst(spaced)
            For Each row In spaced.GroupBy(Function(s) s.Page * 1000 + s.Row).OrderBy(Function(g) g.Key)
                Dim x As Double = 0, rowH As Double = 0
                For Each s As myViewPortSheetSpacerDataClass In row
                    Dim w As Double = XYZMath.boundingBoxSide(s.View.Outline, 0), h As Double = XYZMath.boundingBoxSide(s.View.Outline, 1)
                    Dim vp As Viewport = Viewport.Create(sht.Document, sht.Id, s.View.Id, corner.Add(New XYZ(x + w / 2, -(y + h / 2), 0)))
                    vp.ChangeTypeId(vpSym.Id)
                    x += w + viewSpace
                    rowH = Math.Max(rowH, h)
                Next
                y += rowH + viewSpace
            Next
        End If
        Dim sx As Double = 0
        For Each v As View In views.Where(Function(vw) TypeOf vw Is ViewSchedule)
            Dim si As ScheduleSheetInstance = ScheduleSheetInstance.Create(sht.Document, sht.Id, v.Id, corner.Add(New XYZ(sx, -y, 0)))
            Dim bb As BoundingBoxXYZ = si.BoundingBox(sht)
            If bb IsNot Nothing Then sx += bb.Max.X - bb.Min.X + viewSpace
        Next
    End Sub

End Class
