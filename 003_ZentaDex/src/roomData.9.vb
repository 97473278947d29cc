Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture

Partial Public Class roomData

    ''' <summary>
    ''' Room Data views: for each room, the views the dialog asks for, each named from its
    ''' template (the room's &lt;parameters&gt;): a plan and a ceiling plan cropped to the room
    ''' (grown by planOffset, to its outline with shapeCrop), elevations of the room's sides (one per
    ''' boundary wall at least minLength long with multiElev, else the four sides of its box), one
    ''' or two 3D views boxed to it, and copies of the ticked schedule templates (schedStrip,
    ''' "A{B{"). Views get the scale, their crop line style and the annotation crops of annCrop,
    ''' and are tagged with the plan and elevation tag settings. With makeSheet they go on a sheet
    ''' per room (one for all with singleSheet), with an optional key plan, in rows viewSpace
    ''' apart, plans first when asked. recreate replaces views of the same name, leaveOpen opens
    ''' the plans. Returns the log rows ("room{view{result}").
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
        Dim sheet As ViewSheet = Nothing
        transStart("Room Views", False)
        For Each rm As Room In rms
            Dim linkTrans As Transform = Transform.Identity
            If roomRefs IsNot Nothing Then
                Dim rr As myRoomAndRef = roomRefs.FirstOrDefault(Function(r) r.Room IsNot Nothing AndAlso r.Room.UniqueId = rm.UniqueId)
                If rr IsNot Nothing Then linkTrans = rr.RevLinkInsTrans
            End If
            Dim lvl As Level = getRoomHostLevel(rm, doc, linkTrans)
            Dim rmViews As New List(Of View)
            Try
                If makePlans Then rmViews.Add(roomPlan(rm, doc, lvl, ViewFamily.FloorPlan, planType, planName, "Plan", planOffset, shapeCrop, linkTrans, recreate, log))
                If makeRCPs Then rmViews.Add(roomPlan(rm, doc, lvl, ViewFamily.CeilingPlan, rcpType, rcpName, "RCP", planOffset, shapeCrop, linkTrans, recreate, log))
                Dim plans As New List(Of View)(rmViews.Where(Function(v) v IsNot Nothing))
                If makeElevs Then rmViews.AddRange(roomElevations(rm, doc, plans.FirstOrDefault, elevType, elevName, elevOffset, elevExtend, useNos, multiElev, minLength, linkTrans, recreate, log))
                If make3D Then
                    rmViews.Add(room3D(rm, doc, threeDType, threeDName, "3D", threeDOffset, threeDFloorOffset, linkTrans, recreate, log))
                    If multiview = 2 Then rmViews.Add(room3D(rm, doc, If(multi3DSame, threeDType, threeDType2), threeDName, "3D2", threeDOffset, threeDFloorOffset, linkTrans, recreate, log))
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
                Select Case True
                    Case TypeOf v Is ViewPlan AndAlso v.ViewType = ViewType.CeilingPlan : ann = annCrop(3) : style = planLineStyle
                    Case TypeOf v Is ViewPlan : ann = annCrop(0) : style = planLineStyle
                    Case TypeOf v Is ViewSection : ann = annCrop(1) : style = elevLineStyle
                    Case TypeOf v Is View3D : ann = annCrop(2) : style = threeDLineStyle
                End Select
                If style IsNot Nothing Then hideCrop(v, False, style)
                If ann >= 0 Then v.mySetAnnotationCrop(ann, ann, ann, ann)
                If TypeOf v Is ViewPlan AndAlso tagPlanCats IsNot Nothing AndAlso tagPlanCats.Count > 0 Then
                    log &= tagRoomView(v, rm, tagPlanCats, tagOriginPlan, "False", tagRotationPlan, tagMultiCatFamPlan, tagClashDetectPlan, tagSubFamsPlan, includeLinks)
                ElseIf TypeOf v Is ViewSection AndAlso tagElevCats IsNot Nothing AndAlso tagElevCats.Count > 0 Then
                    log &= tagRoomView(v, rm, tagElevCats, tagOriginElev, withLeaderElev, tagRotationElev, tagMultiCatFamElev, tagClashDetectElev, tagSubFamsElev, includeLinks)
                End If
                If leaveOpen AndAlso TypeOf v Is ViewPlan Then opened.Add(v.Id)
            Next

            If makeSheet Then
                If keyPlan AndAlso lvl IsNot Nothing Then
                    Dim kp As View = roomPlan(rm, doc, lvl, ViewFamily.FloorPlan, keyType, planName, "Key", -1, False, linkTrans, recreate, log)
                    If kp IsNot Nothing Then
                        If keyLineStyle IsNot Nothing Then hideCrop(kp, False, keyLineStyle)
                        rmViews.Add(kp)
                    End If
                End If
                If plansFirst Then rmViews = rmViews.OrderBy(Function(v) If(TypeOf v Is ViewPlan, 0, 1)).ToList
                If singleSheet Then
                    sheetViews.AddRange(rmViews)
                Else
                    log &= placeRoomSheet(rm, rmViews, sheetName, sheetNumber, tblock, viewportType, viewSpace, recreate)
                End If
            End If
        Next
        If makeSheet AndAlso singleSheet AndAlso sheetViews.Count > 0 Then
            log &= placeRoomSheet(rms.First, sheetViews, sheetName, sheetNumber, tblock, viewportType, viewSpace, recreate)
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

    Private Shared Function roomPlan(rm As Room, doc As Document, lvl As Level, fam As ViewFamily, typeName As String, template As String, kind As String,
                                     offset As Double, shapeCrop As Boolean, linkTrans As Transform, recreate As Boolean, ByRef log As String) As ViewPlan
        If lvl Is Nothing Then
            log &= rm.Number & " " & rm.Name & "{" & kind & "{FAILED: no level}"
            Return Nothing
        End If
        Dim vp As ViewPlan = ViewPlan.Create(doc, getviewfamilytypes(fam, doc, typeName, True).First.Id, lvl.Id)
        If offset >= 0 Then
            cropbox2d(vp, rm, offset, doc, linkTrans)
            vp.CropBoxActive = True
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
    ''' Elevations looking at the room's sides from inside: the boundary walls at least minLength
    ''' long with multiElev, else the four sides of the room's box. Each reaches elevExtend past
    ''' the side's ends and from the floor to the room's top; its marker stands elevOffset in from
    ''' the side.
    ''' </summary>
    Private Shared Function roomElevations(rm As Room, doc As Document, plan As View, typeName As String, template As String, elevOffset As Double, elevExtend As Double,
                                           useNos As Boolean, multiElev As Boolean, minLength As Double, linkTrans As Transform, recreate As Boolean, ByRef log As String) As List(Of View)
        Dim res As New List(Of View)
        Dim vplan As ViewPlan = TryCast(plan, ViewPlan)
        If vplan Is Nothing Then vplan = New FilteredElementCollector(doc).OfClass(GetType(ViewPlan)).Cast(Of ViewPlan).FirstOrDefault(Function(p) Not p.IsTemplate)
        If vplan Is Nothing Then
            log &= rm.Number & " " & rm.Name & "{Elevations{FAILED: no plan view for the markers}"
            Return res
        End If
        Dim bb As BoundingBoxXYZ = rm.BoundingBox(Nothing)
        Dim zMin As Double = linkTrans.OfPoint(bb.Min).Z, zMax As Double = linkTrans.OfPoint(bb.Max).Z
        Dim sides As New List(Of Line)
        If multiElev Then
            For Each seg As BoundarySegment In rm.GetBoundarySegments(New SpatialElementBoundaryOptions).First
                Dim c As Curve = seg.GetCurve.CreateTransformed(linkTrans)
                If c.Length >= Math.Max(minLength, 0.01) Then sides.Add(Line.CreateBound(c.GetEndPoint(0), c.GetEndPoint(1)))
            Next
        Else
            Dim a As XYZ = linkTrans.OfPoint(bb.Min), b As XYZ = linkTrans.OfPoint(bb.Max)
            Dim p1 As New XYZ(a.X, a.Y, zMin), p2 As New XYZ(b.X, a.Y, zMin), p3 As New XYZ(b.X, b.Y, zMin), p4 As New XYZ(a.X, b.Y, zMin)
            sides.AddRange({Line.CreateBound(p1, p2), Line.CreateBound(p2, p3), Line.CreateBound(p3, p4), Line.CreateBound(p4, p1)})
        End If
        Dim ctr As XYZ = linkTrans.OfPoint(XYZMath.Midpoint(bb.Min, bb.Max))
        Dim vft As ViewFamilyType = getviewfamilytypes(ViewFamily.Elevation, doc, typeName, True).First
        Dim n As Integer = 0
        For Each side As Line In sides
            n += 1
            Dim s0 As XYZ = side.GetEndPoint(0), s1 As XYZ = side.GetEndPoint(1)
            Dim along As XYZ = s1.Subtract(s0).Normalize
            ' The side faces into the room: its normal turned towards the room's centre.
            Dim inward As XYZ = XYZMath.vectorNormal(along)
            Dim mid As XYZ = XYZMath.Midpoint(s0, s1)
            If inward.DotProduct(New XYZ(ctr.X - mid.X, ctr.Y - mid.Y, 0)) < 0 Then inward = inward.Negate
            Dim e0 As XYZ = s0.Subtract(along.Multiply(elevExtend)), e1 As XYZ = s1.Add(along.Multiply(elevExtend))
            Dim pts As New List(Of XYZ) From {New XYZ(e0.X, e0.Y, zMin), New XYZ(e1.X, e1.Y, zMin), New XYZ(e1.X, e1.Y, zMax), New XYZ(e0.X, e0.Y, zMax)}
            Dim markerLoc As XYZ = New XYZ(mid.X, mid.Y, zMin).Add(inward.Multiply(Math.Max(elevOffset, 0.5)))
            Dim ev As ViewSection = zoneViews.elevFrmFacePoints(pts, markerLoc, inward, Nothing, vplan, vft, 1 / vplan.Scale, Nothing, False)
            If ev Is Nothing Then Continue For
            Dim suffix As String = n.ToString
            If Not useNos Then suffix = ChrW(AscW("A"c) + (n - 1) Mod 26)
            nameRoomView(ev, rm, template & If(String.IsNullOrWhiteSpace(template), "", "-" & suffix), "Elevation-" & suffix, recreate, log)
            res.Add(ev)
        Next
        Return res
    End Function

    ''' <summary>
    ''' A 3D view whose section box holds the room, grown by offset round it and floorOffset below.
    ''' </summary>
    Private Shared Function room3D(rm As Room, doc As Document, typeName As String, template As String, kind As String, offset As Double, floorOffset As Double,
                                   linkTrans As Transform, recreate As Boolean, ByRef log As String) As View3D
        Dim v3 As View3D = View3D.CreateIsometric(doc, getviewfamilytypes(ViewFamily.ThreeDimensional, doc, typeName, True).First.Id)
        Dim bb As BoundingBoxXYZ = rm.BoundingBox(Nothing)
        Dim a As XYZ = linkTrans.OfPoint(bb.Min), b As XYZ = linkTrans.OfPoint(bb.Max)
        Dim sb As New BoundingBoxXYZ With {
            .Min = New XYZ(Math.Min(a.X, b.X) - offset, Math.Min(a.Y, b.Y) - offset, Math.Min(a.Z, b.Z) - floorOffset),
            .Max = New XYZ(Math.Max(a.X, b.X) + offset, Math.Max(a.Y, b.Y) + offset, Math.Max(a.Z, b.Z))}
        v3.SetSectionBox(sb)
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
    ''' A sheet for the views, named and numbered from the room's templates, with the views in
    ''' rows across the title block's clear area, viewSpace apart.
    ''' </summary>
    Private Shared Function placeRoomSheet(rm As Room, views As List(Of View), sheetName As String, sheetNumber As String, tblock As String, viewportType As String,
                                           viewSpace As Double, recreate As Boolean) As String
        Dim shtName As String = generateParameterisedName(rm, sheetName, True)
        If String.IsNullOrWhiteSpace(shtName) Then shtName = rm.Number & "-" & rm.Name
        Dim sht As ViewSheet = CreateViewSheet(shtName, tblock, False, recreate, True)
        If sht Is Nothing Then Return rm.Number & " " & rm.Name & "{" & shtName & "{FAILED: sheet not created}"
        Dim num As String = generateParameterisedName(rm, sheetNumber, True)
        If Not String.IsNullOrWhiteSpace(num) Then
            Try
                sht.SheetNumber = num
            Catch ex As Exception
            End Try
        End If
        Dim how As zoneViews.SheetSizeDeterminedby
        Dim msg As String = ""
        Dim sz As myTblockSizeClass = zoneViews.getTblockClearAreas(getTblockFamily(tblock, True), how, msg)
        Dim corner As XYZ = sz.topLeftPlacementCorner
        Dim x As Double = 0, y As Double = 0, rowH As Double = 0
        Dim label As ElementType = getViewportLabelFamilies(sht.Document).FirstOrDefault(Function(et) et.Name = viewportType)
        For Each v As View In views
            Dim w As Double = XYZMath.boundingBoxSide(v.Outline, 0), h As Double = XYZMath.boundingBoxSide(v.Outline, 1)
            If x > 0 AndAlso x + w > sz.Width Then
                x = 0
                y += rowH + viewSpace
                rowH = 0
            End If
            Dim ctr As XYZ = corner.Add(New XYZ(x + w / 2, -(y + h / 2), 0))
            If TypeOf v Is ViewSchedule Then
                ScheduleSheetInstance.Create(sht.Document, sht.Id, v.Id, corner.Add(New XYZ(x, -y, 0)))
            Else
                Dim vp As Viewport = Viewport.Create(sht.Document, sht.Id, v.Id, ctr)
                If label IsNot Nothing Then vp.ChangeTypeId(label.Id)
            End If
            x += w + viewSpace
            rowH = Math.Max(rowH, h)
        Next
        Return rm.Number & " " & rm.Name & "{" & sht.SheetNumber & " " & sht.Name & "{Sheet created}"
    End Function

End Class
