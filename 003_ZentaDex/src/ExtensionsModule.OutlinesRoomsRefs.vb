' Geometry, reference and list helpers for a Revit add-in, most of them extension methods on Revit
' API types. They measure viewports, outlines and crop shapes, and they find the top or bottom
' faces of ceilings, floors and rooms so that a vertical probe can test whether a ceiling or floor
' lies over a room. References are turned into "ElementId:LinkedElementId" strings by
' myrefasstring, and myGetElementFromRefString reads that same form back, resolving linked
' elements through their link instance. The myAdd overloads merge lists in place, skipping items
' that their matching contains-helper already finds, and several helpers rely on myGetElement and
' the active document held in MYactiveDoc.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI

Partial Module ExtensionsModule
    ''' <summary>
    ''' Returns a width taken either from the viewport's box outline on the sheet or from the view's
    ''' crop shape; usesVPort reports that the outline was used. For a rotated viewport the
    ''' outline's height is returned instead, since a quarter turn swaps the sheet axes.
    ''' </summary>
    Public Function myViewPortWidth(vp As Viewport, Optional useAnnCrop As Boolean = False, Optional useDefault As Boolean = False, Optional ByRef usesVPort As Boolean = False) As Double

        Dim vw = CType(myGetElement(vp.ViewId, Nothing), View)
        Dim clr = vw.GetCropRegionShapeManager
        Dim ol As Outline
        ' The outline path is taken when asked for or when the view has no crop shape at all.
        If useDefault Or clr.GetCropShape.Count = 0 Then
            ol = vp.GetBoxOutline
            usesVPort = True
            If vp.Rotation = ViewportRotation.None Then
                Return myOutLineWidth(ol)
            Else
                Return myOutLineHeight(ol)
            End If
        Else

            ' Only the first crop loop is measured; with useAnnCrop the annotation crop shape is
            ' measured instead.
            Dim cl = clr.GetCropShape.First
            If useAnnCrop Then cl = clr.GetAnnotationCropShape
            Dim lis = curveloopAscurveList(cl)
            ' Curves are combined before measuring, so the lengths compared are those of the
            ' combined curves.
            combineCurvesInCurvelist(lis)
            Dim ldl As New List(Of Double)
            For Each cv In lis
                ' Only edges whose direction matches the view's RightDirection within 0.001
                ' contribute, so the result is a horizontal extent of the crop.
                If nearlyequals(TryCast(cv, Line).Direction, vw.RightDirection, 0.001, False, False, -1) Then
                    ' Lengths within 0.001 of one already stored jump to nxt, so ldl holds
                    ' distinct lengths; e.g. edges of 10.0 and 10.0004 give one entry, and Max
                    ' returns 10.0.
                    For Each dbl In ldl
                        If myNearlyEquals(cv.Length, dbl, 0.001) Then GoTo nxt
                    Next
                    ldl.Add(cv.Length)
                End If
nxt:        Next
            ' If no edge matched, ldl is empty and Max throws InvalidOperationException.
            Return ldl.Max
        End If
    End Function

    ''' <summary>
    ''' True only when the category allows visibility control in this view and the view lets the
    ''' category be hidden; And evaluates both calls.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myCatVisCanBeChanged(view As View, cat As Category) As Boolean
        Return cat.AllowsVisibilityControl(view) And view.CanCategoryBeHidden(cat.Id)
    End Function

    ''' <summary>
    ''' An id of -1 means the view has no template, giving False. If VIS_GRAPHICS_MODEL is among the
    ''' template's non-controlled parameters, the template does not control visibility, so the
    ''' function returns False before retNotControlled is filled. Otherwise retNotControlled gets
    ''' every name, each followed by ", ".
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function isControlledByTemplate(vtemp As View, Optional ByRef retNotControlled As String = "") As Boolean
        If vtemp.ViewTemplateId.IntegerValue <> -1 Then
            Dim parT As List(Of ElementId) = CType(myGetElement(vtemp.ViewTemplateId, vtemp.Document), View).GetNonControlledTemplateParameterIds
            Dim pname As String = ""
            For Each par In parT
                Dim p = getBuiltInParameterName(par.IntegerValue)
                pname &= p & ", "
                If "VIS_GRAPHICS_MODEL" = p Then
                    Return False
                End If
            Next
            retNotControlled = pname
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Copies the list, not the lines: both lists share the same Line instances.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myDuplicate(ll As List(Of Line)) As List(Of Line)
        If ll Is Nothing Then Return Nothing
        Dim ll2 As New List(Of Line)
        For Each l In ll
            ll2.Add(l)
        Next
        Return ll2
    End Function

    ''' <summary>
    ''' Wraps val into the inclusive range min..max in steps of the range size, e.g. min 1, max 12,
    ''' val 14 gives 2, and min 0, max 3, val -3 gives 1.
    ''' </summary>
    Public Function myMaxMin(val As Int32, min As Int32, max As Int32) As Int32
        Dim cycl As Int32 = max - min + 1
        ' max = min - 1 would give a zero step, and the loops below would then never change val.
        If cycl = 0 Then cycl = 1
        While val < min
            val += cycl
        End While
        While val > max
            val -= cycl
        End While
        Return val
    End Function

    ''' <summary>
    ''' Keeps only outlines whose X extent is under 100 units; wider or missing outlines become
    ''' Nothing.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myOutLineCheck(ol As Outline) As Outline
        If ol Is Nothing Then Return Nothing
        If myOutLineWidth(ol) < 100.0 Then Return ol
        Return Nothing
    End Function

    ''' <summary>
    ''' Width here, and height (Y) and depth (Z) below, is the absolute coordinate difference of the
    ''' corners, so corner order does not matter; a Nothing outline returns Nothing, which as a
    ''' Double is 0.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myOutLineWidth(ol As Outline) As Double
        If ol Is Nothing Then Return Nothing
        Return Math.Abs(ol.MaximumPoint.X - ol.MinimumPoint.X)
    End Function

    Public Function myOutLineHeight(ol As Outline) As Double
        If ol Is Nothing Then Return Nothing
        Return Math.Abs(ol.MaximumPoint.Y - ol.MinimumPoint.Y)
    End Function

    Public Function myOutLineDepthZ(ol As Outline) As Double
        If ol Is Nothing Then Return Nothing
        Return Math.Abs(ol.MaximumPoint.Z - ol.MinimumPoint.Z)
    End Function

    ''' <summary>
    ''' Gives the first crop loop only while the crop box is active, otherwise Nothing.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myCurveloop(vs As ViewSection) As CurveLoop
        Dim csm = vs.GetCropRegionShapeManager
        If vs.CropBoxActive Then Return csm.GetCropShape.First
        Return Nothing
    End Function

    ''' <summary>
    ''' The point is the surface point at the centre of the face's UV bounding box, not an area
    ''' centroid.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myCentroid(pf As PlanarFace) As XYZ
        If pf Is Nothing Then Return Nothing
        Dim bb = pf.GetBoundingBox
        Return pf.ComputeDerivatives(New UV((bb.Min.U + bb.Max.U) / 2, (bb.Min.V + bb.Max.V) / 2)).Origin
    End Function

    ''' <summary>
    ''' Keys are scanned one by one with a tolerance, because SortedList.ContainsKey matches only
    ''' exact doubles.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myNearlyContainsKey(ld As SortedList(Of Double, Face), val As Double, Optional diff As Double = 0.001) As Boolean
        For Each d As Double In ld.Keys
            If nearlyequals(d, val, diff) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Parses "id" or "hostId:linkedId" as written by myrefasstring. "345" or "345:-1" gives
    ''' element 345 in the active document with a plain reference. "200:78" reads 200 as a
    ''' RevitLinkInstance and returns element 78 of its link document, with retRef as a link
    ''' reference through that instance. CInt throws on non-numeric parts.
    ''' </summary>
    Public Function myGetElementFromRefString(str As String, Optional ByRef retRef As Reference = Nothing) As Element
        Dim strar = str.Split(":")
        If strar.Count = 1 OrElse strar(1) = "-1" Then
            Dim elz = myGetElement(New ElementId(CInt(strar(0))), Nothing)
            retRef = New Reference(elz)
            Return elz
        Else
            Dim rli = CType(myGetElement(New ElementId(CInt(strar(0))), Nothing), RevitLinkInstance)
            Dim elz = myGetElement(New ElementId(CInt(strar(1))), rli.GetLinkDocument)
            retRef = New Reference(elz).CreateLinkReference(rli)
            Return elz
        End If
    End Function

    ''' <summary>
    ''' Gives the element's LocationPoint in host coordinates; points of linked elements are moved
    ''' through the link instance's total transform.
    ''' </summary>
    Public Function myLocalLocation(ref As Reference) As XYZ
        Dim ele As Element = myGetElement(ref, Nothing)
        If Not ele.Document.IsLinked Then Return myLocation(ele)
        Dim locLnk = myLocation(ele)
        Return myGetLinkInstance(ref).GetTotalTransform.OfPoint(locLnk)
    End Function

    ''' <summary>
    ''' Same conversion for an arbitrary point given in the element's own document.
    ''' </summary>
    Public Function myLocalLocationOfPoint(ref As Reference, pt As XYZ) As XYZ
        If Not myGetElement(ref, Nothing).Document.IsLinked Then Return pt
        Return myGetLinkInstance(ref).GetTotalTransform.OfPoint(pt)
    End Function

    ''' <summary>
    ''' Only point-based locations are returned; elements located by a curve, or with no location,
    ''' give Nothing.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myLocation(ele As Element) As XYZ
        Dim loc = ele.Location
        If loc IsNot Nothing Then
            Dim lp = TryCast(loc, LocationPoint)
            If lp IsNot Nothing Then Return lp.Point
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Matches by integer id and returns the first match's reference, or Nothing.
    ''' </summary>
    Public Function myRoomRef(rmrl As List(Of myRoomAndRef), rm As Room) As Reference
        For Each r In rmrl
            If r.Room.Id.IntegerValue = rm.Id.IntegerValue Then Return r.Ref
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Missing inputs count as overlapping. A 20-unit vertical probe starts at the centre of the
    ''' room's bounding box: it points up and is tested against the ceiling's bottom face, or it
    ''' points down and is tested against the floor's top face. Only a Disjoint result means no
    ''' overlap.
    ''' </summary>
    Public Function myCeilFloorOverlapsRoom(ceilFloor As CeilingAndFloor, rm As Room) As Boolean
        If ceilFloor Is Nothing Or rm Is Nothing Then Return True
        Dim topface As Face = Nothing
        Dim roomface As Face = Nothing
        Dim midpt = myMidPoint(rm.BoundingBox(Nothing))
        Dim l As Line = Nothing
        If TypeOf ceilFloor Is Ceiling Then
            topface = myCeilingFloorTopFace(ceilFloor, True)
            roomface = myRoomTopFace(rm)
            l = Line.CreateBound(midpt, myAddZ(midpt, 20))
        Else
            topface = myCeilingFloorTopFace(ceilFloor)
            roomface = myRoomTopFace(rm, True)
            l = Line.CreateBound(midpt, myAddZ(midpt, -20))
        End If
        Dim setcom = topface.Intersect(l)
        If setcom = SetComparisonResult.Disjoint Then Return False ' No overlap
        Return True
    End Function

    ''' <summary>
    ''' Returns the first face of the element's solid whose normal at UV (0.5, 0.5) matches +Z, or
    ''' -Z when bottomFace is set; Nothing if none matches.
    ''' </summary>
    Public Function myCeilingFloorTopFace(CeilFloor As CeilingAndFloor, Optional bottomFace As Boolean = False) As Face
        Dim zz = XYZ.BasisZ
        If bottomFace Then zz = XYZ.BasisZ.Negate
        For Each f As Face In GetSolid(CeilFloor, Nothing, Nothing, Nothing, False, Nothing).Faces
            Dim norm = f.ComputeNormal(New UV(0.5, 0.5))
            If nearlyequals(norm, zz, 0.001, False, False, -1) Then Return f
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Same face search, run on the room's closed shell.
    ''' </summary>
    Public Function myRoomTopFace(rm As Room, Optional bottomFace As Boolean = False) As Face
        Dim zz = XYZ.BasisZ
        If bottomFace Then zz = XYZ.BasisZ.Negate
        Dim ge = rm.ClosedShell
        For Each f As Face In GetSolid(ge, Nothing, Nothing, Nothing).Faces
            Dim norm = f.ComputeNormal(New UV(0.5, 0.5))
            If nearlyequals(norm, zz, 0.001, False, False, -1) Then Return f
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Total thickness is the sum of all compound-structure layer widths.
    ''' </summary>
    Public Function myThickness(hObjType As HostObjAttributes) As Double
        Dim thick = 0.0
        Dim cmpstr = hObjType.GetCompoundStructure
        For Each l In cmpstr.GetLayers
            thick += l.Width
        Next
        Return thick
    End Function

    ''' <summary>
    ''' Links are matched by link type, so two instances of the same file count as the same
    ''' link.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myContains(rlil As List(Of RevitLinkInstance), rli As RevitLinkInstance) As Boolean
        For Each rl In rlil
            If rl.GetTypeId.IntegerValue = rli.GetTypeId.IntegerValue Then Return True
        Next
        Return False
    End Function

    Public Function myIsLinked(e As Element) As Boolean
        Return e.Document.IsLinked
    End Function

    ''' <summary>
    ''' Host elements get a plain reference. A linked element gets a link reference through rli, or,
    ''' when rli is omitted, through the first instance that getRevitLinkInstancesOfElement finds in
    ''' the active document. It gives Nothing when no instance is found.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myGetReference(e As Element, Optional rli As RevitLinkInstance = Nothing) As Reference
        If myIsLinked(e) Then
            Dim ref = New Reference(e)
            If rli Is Nothing Then
                Dim rlil As List(Of RevitLinkInstance) = getRevitLinkInstancesOfElement(e, MYactiveDoc.doc)
                If rlil.Count > 0 Then rli = rlil.First
                If Not rli Is Nothing Then
                    ref.CreateLinkReference(rli)
                    Return ref.CreateLinkReference(rli)
                End If
            Else
                Return ref.CreateLinkReference(rli)
            End If
        Else
            Return New Reference(e)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' True for every ViewSection; Nothing gives False.
    ''' </summary>
    Public Function isElev(v As View) As Boolean
        If v Is Nothing Then Return False
        Return TypeOf v Is ViewSection
    End Function

    <System.Runtime.CompilerServices.Extension()> Public Function myGetFamilyInstances(eles As List(Of Element)) As List(Of FamilyInstance)
        Dim fil As New List(Of FamilyInstance)
        For Each e In eles
            Dim fi As FamilyInstance = TryCast(e, FamilyInstance)
            If fi IsNot Nothing Then fil.Add(fi)
        Next
        Return fil
    End Function

    ''' <summary>
    ''' Because pts is ByRef, the caller's variable is pointed at the new transformed list; the
    ''' original list object is left as it was.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myApplyTransform(ByRef pts As List(Of XYZ), trans As Transform) As List(Of XYZ)
        Dim newpts As New List(Of XYZ)
        For Each pt In pts
            newpts.Add(trans.OfPoint(pt))
        Next
        pts = newpts
        Return pts
    End Function

    ''' <summary>
    ''' Appends to ref1 in place each reference of ref2 whose id string is not already there. Since
    ''' ref1 grows during the loop, duplicates within ref2 are added once.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myAdd(ByRef ref1 As List(Of Reference), ref2 As List(Of Reference)) As List(Of Reference)
        Dim refla As New List(Of Reference)
        For Each fi In ref2
            If myContains(ref1, fi) = False Then ref1.Add(fi)
        Next
        Return ref1
    End Function

    ''' <summary>
    ''' Equality is by "ElementId:LinkedElementId", so two references to different faces of one
    ''' element count as equal.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myContains(ByRef ref1 As List(Of Reference), ref As Reference) As Boolean
        Dim strref = myrefasstring(ref)
        For Each r In ref1
            If myrefasstring(r) = strref Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Packs two absolute elevations into an XYZ: X is the cut plane and Y the bottom clip plane,
    ''' with Z always 0. An offset becomes absolute when its plane has a level, e.g. a level at 10
    ''' with cut offset 4 gives X = 14.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myViewPlanTopandBottomRL(vp As ViewPlan) As XYZ
        Dim bvr = vp.GetViewRange
        Dim levId = bvr.GetLevelId(PlanViewPlane.CutPlane)
        Dim cutoff = bvr.GetOffset(PlanViewPlane.CutPlane)
        If levId.IntegerValue > 0 Then
            Dim lev = TryCast(vp.Document.GetElement(levId), Level)
            If lev IsNot Nothing Then cutoff = lev.ProjectElevation + cutoff
        End If
        levId = bvr.GetLevelId(PlanViewPlane.BottomClipPlane)
        Dim botoff = bvr.GetOffset(PlanViewPlane.BottomClipPlane)
        If levId.IntegerValue > 0 Then
            Dim lev = TryCast(vp.Document.GetElement(levId), Level)
            If lev IsNot Nothing Then botoff = lev.ProjectElevation + botoff
        End If
        Return New XYZ(cutoff, botoff, 0)
    End Function

    ''' <summary>
    ''' Element version of the in-place merge, matching by element id.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myAdd(ByRef fi1 As List(Of Element), fi2 As List(Of Element)) As List(Of Element)
        Dim fila As New List(Of Element)
        For Each fi In fi2
            If myContainsElement(fi1, fi) = False Then fi1.Add(fi)
        Next
        Return fi1
    End Function

    ''' <summary>
    ''' A Nothing list or element gives False, and Nothing entries in the list are skipped.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myContainsElement(fl As List(Of Element), fi As Element) As Boolean
        If fl Is Nothing OrElse fi Is Nothing Then Return False
        For Each f In fl
            If f IsNot Nothing Then If f.Id.IntegerValue = fi.Id.IntegerValue Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Family-instance version of the merge, matching through myContainsFamily.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myAdd(ByRef fi1 As List(Of FamilyInstance), fi2 As List(Of FamilyInstance)) As List(Of FamilyInstance)
        Dim fila As New List(Of FamilyInstance)
        For Each fi In fi2
            If myContainsFamily(fi1, fi) = False Then fi1.Add(fi)
        Next
        Return fi1
    End Function

    ''' <summary>
    ''' Instances from other documents, compared by path, are always kept; instances of the active
    ''' document are kept only if they also appear in visFiL.
    ''' </summary>
    Public Function myMustBeIn(fil As List(Of FamilyInstance), visFiL As List(Of FamilyInstance)) As List(Of FamilyInstance)
        Dim nfil As New List(Of FamilyInstance)
        For Each fi In fil
            If fi.Document.PathName <> MYactiveDoc.doc.PathName OrElse myContainsFamily(visFiL, fi) Then nfil.Add(fi)
        Next
        Return nfil
    End Function

    ''' <summary>
    ''' Matches by the same id string that myrefasstring produces.
    ''' </summary>
    Public Function myContainsRef(idl As List(Of mylinkedID), ref As Reference) As Boolean
        For Each r In idl
            If myrefasstring(r.reference) = myrefasstring(ref) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Instances of topDoc match on element id. For linked instances the reference from mylinkedID
    ''' is tried once for each link instance of their document, and any entry whose reference has
    ''' the same ElementId and LinkedElementId counts as a match.
    ''' </summary>
    Public Function myContainsID(idl As List(Of mylinkedID), fi As FamilyInstance, topDoc As Document) As Boolean
        If fi.Document.PathName = topDoc.PathName Then
            For Each l In idl
                If l.ElementId.IntegerValue = fi.Id.IntegerValue Then Return True
            Next
        Else
            Dim myl = New mylinkedID(fi)
            Dim ref = myl.reference
            Dim rlil = GetLinkedInstances(topDoc, setActiveView(Nothing, Nothing), fi.Document)
            For Each rli As RevitLinkInstance In rlil
                Dim ref4 = ref.CreateLinkReference(rli)
                For Each id In idl
                    Dim sref4 = myrefasstring(ref4)
                    Dim srefID = myrefasstring(id.reference)
                    If ref.ElementId.IntegerValue = id.reference.ElementId.IntegerValue AndAlso
                        ref.LinkedElementId.IntegerValue = id.reference.LinkedElementId.IntegerValue Then Return True
                Next
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Key format, e.g. "345:-1" for a host element and "200:78" for element 78 seen through link
    ''' instance 200.
    ''' </summary>
    Public Function myrefasstring(ref As Reference) As String
        If ref Is Nothing Then Return Nothing
        Return ref.ElementId.IntegerValue & ":" & ref.LinkedElementId.IntegerValue
    End Function

    ''' <summary>
    ''' Inactive symbols are activated before use, which the Revit API allows only inside an open
    ''' transaction.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myActivateAndReturn(famsym As FamilySymbol) As FamilySymbol
        If famsym Is Nothing Then Return Nothing
        If Not famsym.IsActive Then famsym.Activate()
        Return famsym
    End Function

End Module
