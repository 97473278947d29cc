Imports ZentaDex.Command
Imports ZentaDex.Utils
Imports ZentaDex.XYZMath
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture

''' <summary>
''' Holds only Shared functions, so callers use it as a plain function library and no instance state
''' has to be set up first.
''' </summary>
Public Class faceUtils

    ''' <summary>
    ''' Extrudes the loop along extrudeDir (default +Z) by extrudeDist (default 9, in Revit internal
    ''' length units) and returns the face of the new solid whose normal matches faceDir (default
    ''' +Z). For example, a 10 by 4 rectangle drawn at Z 0 and extruded 9 up yields a box, and
    ''' faceDir +Z picks its top cap at Z 9. Any failure, including an exception while building the
    ''' solid, ends in Nothing.
    ''' </summary>
    Public Shared Function faceFromCurveloopOrListofcurve(cl As CurveLoop, faceDir As XYZ, Optional crvlist As List(Of Curve) = Nothing, Optional extrudeDir As XYZ = Nothing, Optional extrudeDist As Double = 9) As PlanarFace
        If extrudeDir Is Nothing Then extrudeDir = XYZ.BasisZ
        ' A given loop wins over the curve list; the list is turned into a loop only when no loop
        ' was passed.
        If (crvlist IsNot Nothing) And (cl Is Nothing) Then
            cl = CurveLoop.Create(crvlist)
        End If
        If faceDir Is Nothing Then faceDir = XYZ.BasisZ
        Try
            If cl IsNot Nothing Then
                Dim crvLoops As New List(Of CurveLoop)({cl})
                ' Any exception raised while building the solid lands in the Catch below, which
                ' logs it when debugAr is on and then falls through to Return Nothing.
                Dim slid As Solid = GeometryCreationUtilities.CreateExtrusionGeometry(crvLoops, extrudeDir, extrudeDist)
                If slid IsNot Nothing Then
                    ' GetFaces returns a Face only when exactly one face matches, or when the
                    ' fallback pass resolves a single face, so a solid with two or more faces
                    ' facing faceDir makes this function return Nothing.
                    Return GetFaces(slid, faceDir)
                End If
            End If
        Catch ex As Exception
            If debugAr Then writelog(ex.Message, "", False, False, False, False, debugVerbose, False)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Collects the distinct materials shown on the given faces of ownerElement, sorted with
    ''' materialNameComparerSorter. For each face or region, a painted material takes precedence
    ''' over the face's own MaterialElementId. Faces split into regions are examined region by
    ''' region, while an unsplit face contributes one material.
    ''' </summary>
    Public Shared Function getMaterialsFromFaces(faces As List(Of Face), ownerElement As Element) As List(Of Material)
        Dim doc As Document = ownerElement.Document
        Dim retlist As New List(Of Material)

        ' paintedMats is created once for the whole call and never cleared, so ids found on
        ' earlier faces are added again when a later face with regions is processed; the comparer
        ' check before adding to retlist keeps the result free of repeats.
        Dim paintedMats As New List(Of ElementId)

        For Each f As Face In faces
            If f.HasRegions Then
                For i As Integer = 0 To f.GetRegions.Count - 1
                    ' Each region is checked for paint separately, because paint can be applied to
                    ' one region of a split face without the others.
                    If doc.IsPainted(ownerElement.Id, f.GetRegions()(i)) Then
                        Dim matId As ElementId = doc.GetElement(doc.GetPaintedMaterial(ownerElement.Id, f.GetRegions()(i))).Id
                        If Not paintedMats.Contains(matId) Then paintedMats.Add(matId)
                    Else
                        ' An unpainted region reports its own material id, so painted and
                        ' unpainted region materials end up in the same id list.
                        Dim matId As ElementId = f.GetRegions()(i).MaterialElementId
                        If Not paintedMats.Contains(matId) Then paintedMats.Add(matId)
                    End If
                Next
                Dim mats As New List(Of Material)
                For Each mid As ElementId In paintedMats
                    mats.Add(doc.GetElement(mid))
                Next
                For Each mat As Material In mats
                    ' Equality is decided by materialNameComparer, so two Material objects that
                    ' this comparer treats as equal count once even when they are distinct
                    ' elements.
                    If Not retlist.Contains(mat, New materialNameComparer) Then retlist.Add(mat)
                Next
            Else
                ' Faces without regions are handled directly: the painted material when IsPainted
                ' is true, else the face's MaterialElementId.
                If doc.IsPainted(ownerElement.Id, f) Then
                    Dim mat As Material = doc.GetElement(doc.GetPaintedMaterial(ownerElement.Id, f))
                    If Not retlist.Contains(mat, New materialNameComparer) Then retlist.Add(mat)
                Else
                    Dim mat As Material = doc.GetElement(f.MaterialElementId)
                    If Not retlist.Contains(mat, New materialNameComparer) Then retlist.Add(mat)
                End If
            End If
        Next

        ' The result is ordered with materialNameComparerSorter, independent of the order in which
        ' faces were visited.
        retlist.Sort(New materialNameComparerSorter)
        Return retlist

    End Function

    ''' <summary>
    ''' Returns the first horizontal straight edge of the multi-face's reference face, mapped into
    ''' model space by f.Transform. Nothing input gives Nothing. The edge comes from the Face
    ''' overload of getHorizontalFaceEdge, so it is found in the reference face's own coordinates
    ''' before the transform is applied to both endpoints.
    ''' </summary>
    Public Shared Function getFaceVector(f As myMultiFace) As Line
        If f Is Nothing Then Return Nothing
        Dim l As Line = getHorizontalFaceEdge(f.ReferenceFace)
        Dim p0 As XYZ = f.Transform.OfPoint(l.GetEndPoint(0))
        Dim p1 As XYZ = f.Transform.OfPoint(l.GetEndPoint(1))
        Return Line.CreateBound(p0, p1)
    End Function
    ''' <summary>
    ''' Walks every edge loop of the reference face and returns the first straight edge whose two
    ''' endpoints have exactly equal Z, rebuilt with both ends passed through mmf.Transform.
    ''' Equality is exact: endpoints at Z 0 and 1E-12 do not count as horizontal. When no edge
    ''' qualifies, the result is the last edge tried if it was a line (untransformed), or Nothing.
    ''' </summary>
    Public Shared Function getHorizontalFaceEdge(mmf As myMultiFace) As Line
        Dim faceCL As New List(Of Curve)
        Dim pntList As New List(Of XYZ)
        Dim l As Line = Nothing
        For Each el As EdgeArray In mmf.ReferenceFace.EdgeLoops
            For Each e As Edge In el
                l = TryCast(e.AsCurve, Line)
                If l IsNot Nothing Then
                    If l.GetEndPoint(0).Z = l.GetEndPoint(1).Z Then
                        Dim p0 As XYZ = mmf.Transform.OfPoint(l.GetEndPoint(0))
                        Dim p1 As XYZ = mmf.Transform.OfPoint(l.GetEndPoint(1))
                        Return Line.CreateBound(p0, p1)
                    End If
                End If
            Next
        Next
        Return l
    End Function
    ''' <summary>
    ''' Same search as the myMultiFace overload, but the edge is returned as-is in the face's
    ''' coordinates with no transform. With no exactly level straight edge, the last edge tried (or
    ''' Nothing) comes back.
    ''' </summary>
    Public Shared Function getHorizontalFaceEdge(f As Face) As Line
        Dim faceCL As New List(Of Curve)
        Dim pntList As New List(Of XYZ)
        Dim l As Line = Nothing
        For Each el As EdgeArray In f.EdgeLoops
            For Each e As Edge In el
                l = TryCast(e.AsCurve, Line)
                If l IsNot Nothing Then
                    If l.GetEndPoint(0).Z = l.GetEndPoint(1).Z Then
                        Return l
                    End If
                End If
            Next
        Next
        Return l
    End Function
    ''' <summary>
    ''' Same exact-Z search restricted to one edge loop; isCurveOnFace uses it to get a reference
    ''' line for a loop.
    ''' </summary>
    Public Shared Function getHorizontalFaceEdge(ea As EdgeArray) As Line
        Dim faceCL As New List(Of Curve)
        Dim pntList As New List(Of XYZ)
        Dim l As Line = Nothing

        For Each e As Edge In ea
            l = TryCast(e.AsCurve, Line)
            If l IsNot Nothing Then
                If l.GetEndPoint(0).Z = l.GetEndPoint(1).Z Then
                    Return l
                End If
            End If
        Next

        Return l
    End Function

    ''' <summary>
    ''' Numbers the faces 0, 1, 2... in the order solid.Faces enumerates them, so a key is the
    ''' face's position in that collection. A Nothing solid gives Nothing; a solid without faces
    ''' gives an empty list.
    ''' </summary>
    Public Shared Function GetFaces(solid As Solid) As SortedList(Of Integer, Face)
        If solid Is Nothing Then Return Nothing
        Dim ret As New SortedList(Of Integer, Face)
        Dim counter As Integer = 0
        For Each face As Face In solid.Faces
            ret.Add(counter, face)
            counter += 1
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Returns the vertical extent of a solid as the highest minus the lowest Z among all edge
    ''' endpoints. For a box from Z 0 to Z 10 this is 10. Only endpoints are read, so an arc edge
    ''' that bulges above its endpoints adds nothing. A Nothing solid or one with no faces returns
    ''' 0.
    ''' </summary>
    Public Shared Function GetHeightFromSolid(solid As Solid) As Double
        If solid Is Nothing Then Return 0
        Dim edgeFaces As New Dictionary(Of Face, Integer)
        Dim pointsFromEdges As New Dictionary(Of Integer, Integer)

        If solid.Faces.Size = 0 Then Return 0

        Dim minZ As Double = Double.MaxValue
        Dim maxZ As Double = Double.MinValue
        For Each face As Face In solid.Faces
            For Each el As EdgeArray In face.EdgeLoops
                For Each e As Edge In el
                    Dim curve As Curve = e.AsCurve
                    Dim p1 As XYZ = curve.GetEndPoint(0)
                    Dim p2 As XYZ = curve.GetEndPoint(1)
                    If p1.Z < minZ Then minZ = p1.Z
                    If p2.Z < minZ Then minZ = p2.Z
                    If p1.Z > maxZ Then maxZ = p1.Z
                    If p2.Z > maxZ Then maxZ = p2.Z
                Next
            Next
        Next
        Return maxZ - minZ
    End Function
    ''' <summary>
    ''' Chooses the face of a solid whose normal matches dir within tol. Exactly one match returns
    ''' that face. With no match, a second pass (nearlyEquals with its fourth flag set) returns its
    ''' first hit, else the face whose ettdist was smallest. With two or more matches the return
    ''' value is Nothing and the results travel through the ByRef arguments: altFace gets the
    ''' largest-area match and retCurveLoop a merged outline. retBB is handed to stitchfaces in the
    ''' two-face case, and multiface is set True only in the three-or-more case, so callers must
    ''' read these when the function returns Nothing.
    ''' </summary>
    Public Shared Function GetFaces(solid As Solid, dir As XYZ, Optional ByRef retCurveLoop As CurveLoop = Nothing, Optional ByRef multiface As Boolean = False, Optional ByRef retBB As BoundingBoxXYZ = Nothing, Optional ByRef altFace As Face = Nothing, Optional ByVal tol As Double = 0.001, Optional ByVal vs As ViewSection = Nothing) As Face
        If solid Is Nothing Then Return Nothing
        Dim edgeFaces As New Dictionary(Of Face, Integer)
        Dim pointsFromEdges As New Dictionary(Of Integer, Integer)
        If solid.Faces.Size = 0 Then Return Nothing

        ' lastDistance starts at 999 and only a smaller ettdist replaces it, so lastFace stays
        ' Nothing unless some face reports a distance under 999.
        Dim lastDistance As Double = 999
        Dim lastFace As Face = Nothing

        For Each face As Face In solid.Faces
            ' The normal is sampled at UV (0.5, 0.5); on a planar face the normal is the same
            ' everywhere, but on a curved face the result depends on how that point falls in the
            ' face's parameter range.
            Dim tempNorm As XYZ = face.ComputeNormal(New UV(0.5, 0.5))
            Dim ettdist As Double = 0
            If tempNorm.nearlyEquals(dir, tol, False, False, ettdist) Then
                ' edgeFaces is used as a set of matching faces; the Integer value is never read.
                edgeFaces.Add(face, 0)
            End If
            ' The closest face is tracked whether or not it matched, to serve as the last fallback
            ' when both passes find nothing.
            If ettdist < lastDistance Then
                lastDistance = ettdist
                lastFace = face
            End If
        Next
        If edgeFaces.Count = 1 Then
            Return edgeFaces.Keys.First
        ElseIf edgeFaces.Count = 0 Then
            ' Fallback pass: the comparison repeats with the fourth nearlyEquals flag set, and the
            ' first face it accepts is returned.
            For Each face As Face In solid.Faces
                Dim tempNorm As XYZ = face.ComputeNormal(New UV(0.5, 0.5))
                If tempNorm.nearlyEquals(dir, tol, False, True) Then
                    edgeFaces.Add(face, 0)
                End If
            Next
            If edgeFaces.Count >= 1 Then
                Return edgeFaces.Keys.First
            Else
                Return lastFace
            End If
        ElseIf edgeFaces.Count = 2 Then
            ' Two matches: altFace receives the larger face, and stitchfaces merges the two
            ' outlines into one loop, filling retBB when the faces share no edge. multiface is
            ' left as it was in this branch.
            Dim xyzList As New List(Of XYZ)
            Dim areaFace As Double = 0
            Dim largeFace As Face = Nothing
            For Each f As Face In edgeFaces.Keys
                If f.Area > areaFace Then
                    largeFace = f
                    areaFace = f.Area
                End If
            Next
            altFace = largeFace
            retCurveLoop = stitchfaces(edgeFaces.Keys.ElementAt(0), edgeFaces.Keys.ElementAt(1), Nothing, retBB)
        Else
            ' Three or more matches: the outline becomes a vertical rectangle whose base is the
            ' longest run of edges parallel to be, and whose height spans the lowest to the
            ' highest edge endpoint among all matching faces.
            Dim xyzList As New List(Of XYZ)
            Dim areaFace As Double = 0
            Dim largeFace As Face = Nothing
            For Each f As Face In edgeFaces.Keys
                If f.Area > areaFace Then
                    largeFace = f
                    areaFace = f.Area
                End If
            Next
            altFace = largeFace
            Dim bottomEdgeLargeFace As Line = bottomEdgeofFaceAsCurve(largeFace, 0)


            Dim cl As New List(Of Curve)
            Dim AllCurveLines As New List(Of Curve)
            Dim allXYZs As New List(Of XYZ)

            ' All matching faces' curves are pooled with myCombine, so the longest-line search
            ' below sees edges from every face.
            For Each f As Face In edgeFaces.Keys
                cl = myFaceAsCurveList(f)
                AllCurveLines = myCombine(AllCurveLines, cl)
            Next

            Dim theLines As List(Of Line) = myCurvesAsLines(AllCurveLines)

            For Each ln As Line In theLines
                allXYZs.Add(myEp(ln, 0))
                allXYZs.Add(myEp(ln, 1))
            Next

            Dim be As XYZ = myNormal(dir)

            Dim betterLines As New List(Of Line)

            ' Only lines whose direction matches be within tol are candidates for the rectangle's
            ' base.
            For Each ln As Line In theLines
                If nearlyEquals(ln.Direction, be, tol, False, False) Then
                    betterLines.Add(ln)
                End If
            Next
            Dim longestLine As Line = myMakeLongestLine(betterLines, tol, 4, lineLocation.Longest, Nothing)


            ' With no parallel candidate the function stops here; altFace is already set but
            ' retCurveLoop and multiface are left unchanged.
            If longestLine Is Nothing Then Return Nothing

            Dim maxZ As Double = myGetMaxXYZ(allXYZs).Z
            Dim minZ As Double = myGetMinXYZ(allXYZs).Z

            ' The base is dropped to minZ and lifted by the full height. For a longest line from
            ' (0,0,3) to (10,0,3) and endpoint Z from 0 to 12, the loop runs (0,0,0), (10,0,0),
            ' (10,0,12), (0,0,12) and back.
            Dim sp As XYZ = mySetZ(myEp(longestLine, 0), minZ)
            Dim ep As XYZ = mySetZ(myEp(longestLine, 1), minZ)
            Dim ep2 As XYZ = ep.Add(New XYZ(0, 0, maxZ - minZ))
            Dim sp2 As XYZ = sp.Add(New XYZ(0, 0, maxZ - minZ))
            Dim pls As New List(Of Curve)
            pls.Add(mycreateline(sp, ep))
            pls.Add(mycreateline(ep, ep2))
            pls.Add(mycreateline(ep2, sp2))
            pls.Add(mycreateline(sp2, sp))

            ' With a section view given, the four lines go to myProjectLinestoViewPlane together
            ' with retCurveLoop instead of being turned straight into a CurveLoop.
            If vs IsNot Nothing Then
                myProjectLinestoViewPlane(vs, pls, retCurveLoop)
            Else
                retCurveLoop = CurveLoop.Create(pls)
            End If
            ' multiface marks that retCurveLoop holds a synthesized outline covering several
            ' faces.
            multiface = True
        End If
        ' Reached by both the two-face and the three-or-more branches, so in those cases the
        ' answer is only in the ByRef outputs.
        Return Nothing
    End Function
    ''' <summary>
    ''' Variant of GetFaces without the section-view option and without the closest-face fallback.
    ''' Exactly one match returns that face, and the second-pass tolerance rule returns its first
    ''' hit. Otherwise two matches are stitched, and three or more become a rectangle fitted to all
    ''' matching faces' points. When neither pass finds any face, edgeFaces stays empty and control
    ''' falls into the many-face branch, which ends with "Failed" and Nothing because no points are
    ''' collected.
    ''' </summary>
    Public Shared Function GetFacesOld(solid As Solid, dir As XYZ, Optional ByRef retCurveLoop As CurveLoop = Nothing, Optional ByRef multiface As Boolean = False, Optional ByRef retBB As BoundingBoxXYZ = Nothing, Optional ByRef altFace As Face = Nothing, Optional ByVal tol As Double = 0.001) As Face
        If solid Is Nothing Then Return Nothing
        Dim edgeFaces As New Dictionary(Of Face, Integer)
        Dim pointsFromEdges As New Dictionary(Of Integer, Integer)
        If solid.Faces.Size = 0 Then Return Nothing

        Dim lastDistance As Double = 999

        For Each face As Face In solid.Faces
            Dim tempNorm As XYZ = face.ComputeNormal(New UV(0.5, 0.5))
            Dim ettdist As Double = 0
            If tempNorm.nearlyEquals(dir, tol, False, False, ettdist) Then
                edgeFaces.Add(face, 0)
            End If
            If ettdist < lastDistance Then
                lastDistance = ettdist
            End If
        Next
        If edgeFaces.Count = 1 Then
            Return edgeFaces.Keys.First
        Else
            If edgeFaces.Count = 0 Then
                For Each face As Face In solid.Faces
                    Dim tempNorm As XYZ = face.ComputeNormal(New UV(0.5, 0.5))
                    If tempNorm.nearlyEquals(dir, tol, False, True) Then
                        edgeFaces.Add(face, 0)
                    End If
                Next
                If edgeFaces.Count >= 1 Then
                    Return edgeFaces.Keys.First
                End If
            End If
            ' Two matches are handled as in GetFaces: the larger face goes to altFace and
            ' stitchfaces builds the merged loop.
            If edgeFaces.Count = 2 Then
                Dim xyzList As New List(Of XYZ)
                Dim areaFace As Double = 0
                Dim largeFace As Face = Nothing
                For Each f As Face In edgeFaces.Keys
                    If f.Area > areaFace Then
                        largeFace = f
                        areaFace = f.Area
                    End If
                Next
                altFace = largeFace
                retCurveLoop = stitchfaces(edgeFaces.Keys.ElementAt(0), edgeFaces.Keys.ElementAt(1), Nothing, retBB)
            Else
                ' Three or more matches: every matching face's points are gathered into one list,
                ' either as they are or projected onto the plane of the largest face, and an
                ' axis-aligned rectangle is then fitted to them.
                Dim xyzList As New List(Of XYZ)
                Dim areaFace As Double = 0
                Dim largeFace As Face = Nothing
                For Each f As Face In edgeFaces.Keys
                    If f.Area > areaFace Then
                        largeFace = f
                        areaFace = f.Area
                    End If
                Next
                altFace = largeFace
                Dim bottomEdgeLargeFace As Line = bottomEdgeofFaceAsCurve(largeFace, 0)


                Dim CurveLists As New List(Of Curve)
                ' For each face, d measures how far the point where the line through its
                ' bottom-edge start, along its normal, meets largeFace's plane (largeFace's normal
                ' through its bottom-edge start) lies from its bottom edge.
                For Each f As Face In edgeFaces.Keys


                    Dim bottomEdgeTempFac As Curve = bottomEdgeofFaceAsCurve(f, 0)
                    Dim intResult As myIntersectResult
                    Dim d As Double = DistToSegment(intLineandplane(largeFace.ComputeNormal(New UV), bottomEdgeLargeFace.GetEndPoint(0), bottomEdgeTempFac.GetEndPoint(0), bottomEdgeTempFac.GetEndPoint(0).Add((f.ComputeNormal(New UV))), intResult, 0), bottomEdgeTempFac)
                    ' A face that shares largeFace's bottom edge, or whose bottom edge meets that
                    ' plane at distance about 0, contributes its own points; any other face's
                    ' points are first projected onto largeFace's plane.
                    If bottomEdgeTempFac.myEquals(bottomEdgeLargeFace) OrElse d.nearlyEquals(0, 0.00000001) Then
                        Dim PntList As List(Of XYZ) = getListFacePoints(f)
                        For Each pnt As XYZ In PntList
                            ' Points within 0.001 of one already collected are skipped, so shared
                            ' corners of adjacent faces appear once.
                            If myContains(xyzList, pnt, 0.001) = False Then
                                xyzList.Add(pnt)
                            End If
                        Next
                    Else
                        Dim pntList As List(Of XYZ) = getProjectedListFacePoints(f, largeFace)
                        For Each pnt As XYZ In pntList
                            If myContains(xyzList, pnt, 0.001) = False Then
                                xyzList.Add(pnt)
                            End If
                        Next
                    End If
                Next

                ' An empty point list, which happens when no face matched in either pass, ends the
                ' call with Nothing.
                If xyzList.Count = 0 Then
                    Debug.Print("Failed")
                    Return Nothing
                End If

                ' Seeds the per-axis minimum and maximum with the first point so the scan below
                ' needs no sentinel values.
                Dim xMinMax As New maxMinY With {.max = xyzList(0).X, .min = xyzList(0).X}
                Dim yMinMax As New maxMinY With {.max = xyzList(0).Y, .min = xyzList(0).Y}
                Dim zMinMax As New maxMinY With {.max = xyzList(0).Z, .min = xyzList(0).Z}

                For Each pnt As XYZ In xyzList
                    If pnt.X > xMinMax.max Then xMinMax.max = pnt.X
                    If pnt.X < xMinMax.min Then xMinMax.min = pnt.X
                    If pnt.Y > yMinMax.max Then yMinMax.max = pnt.Y
                    If pnt.Y < yMinMax.min Then yMinMax.min = pnt.Y
                    If pnt.Z > zMinMax.max Then zMinMax.max = pnt.Z
                    If pnt.Z < zMinMax.min Then zMinMax.min = pnt.Z
                Next

                Dim maxP As New XYZ(xMinMax.max, yMinMax.max, zMinMax.max)
                Dim minP As New XYZ(xMinMax.min, yMinMax.min, zMinMax.min)

                ' sameX, sameY and sameZ stay True only if, within each face's projected point
                ' list, every pair of consecutive points agrees on that coordinate within 1E-8;
                ' this detects faces lying in a plane perpendicular to an axis.
                Dim sameZ As Boolean = True
                Dim sameY As Boolean = True
                Dim sameX As Boolean = True

                For Each f As Face In edgeFaces.Keys
                    Dim pntList As List(Of XYZ) = getProjectedListFacePoints(f, largeFace)

                    For i As Integer = 0 To pntList.Count - 2
                        Dim pnt1 As XYZ = pntList(i)
                        Dim pnt2 As XYZ = pntList(i + 1)
                        If nearlyEquals(pnt1.X, pnt2.X, 0.00000001) = False Then
                            sameX = False
                        End If
                        If nearlyEquals(pnt1.Y, pnt2.Y, 0.00000001) = False Then
                            sameY = False
                        End If
                        If nearlyEquals(pnt1.Z, pnt2.Z, 0.00000001) = False Then
                            sameZ = False
                        End If

                    Next
                Next
                ' The constant coordinate for an aligned case is taken from the first collected
                ' point.
                Dim samePoint As XYZ = xyzList(0)

                ' All faces at a single X: the rectangle lies in the plane X = samePoint.X and
                ' spans the Y and Z ranges. For X 5, Y 0 to 4 and Z 0 to 10 it runs (5,0,0),
                ' (5,4,0), (5,4,10), (5,0,10).
                If sameX Then
                    maxP = New XYZ(samePoint.X, maxP.Y, maxP.Z)
                    minP = New XYZ(samePoint.X, minP.Y, minP.Z)
                    Dim curveList As New List(Of Curve)
                    Dim p1 As New XYZ(minP.X, maxP.Y, minP.Z)
                    Dim p2 As New XYZ(minP.X, minP.Y, maxP.Z)
                    addCurvetoList(curveList, minP, p1)
                    addCurvetoList(curveList, p1, maxP)
                    addCurvetoList(curveList, maxP, p2)
                    addCurvetoList(curveList, p2, minP)
                    retCurveLoop = orderCurvesasCurveloop(curveList)
                End If
                ' All faces at a single Y: the rectangle lies in Y = samePoint.Y and spans X and
                ' Z. If more than one of the three flags is set, the branch checked later
                ' overwrites retCurveLoop, so sameZ wins.
                If sameY Then
                    maxP = New XYZ(maxP.X, samePoint.Y, maxP.Z)
                    minP = New XYZ(minP.X, samePoint.Y, minP.Z)
                    Dim curveList As New List(Of Curve)
                    Dim p1 As New XYZ(maxP.X, minP.Y, minP.Z)
                    Dim p2 As New XYZ(minP.X, minP.Y, maxP.Z)
                    addCurvetoList(curveList, minP, p1)
                    addCurvetoList(curveList, p1, maxP)
                    addCurvetoList(curveList, maxP, p2)
                    addCurvetoList(curveList, p2, minP)
                    retCurveLoop = orderCurvesasCurveloop(curveList)
                End If
                ' All faces at one Z: a horizontal rectangle spanning the X and Y ranges at Z =
                ' samePoint.Z.
                If sameZ Then
                    maxP = New XYZ(maxP.X, maxP.Y, samePoint.Z)
                    minP = New XYZ(minP.X, minP.Y, samePoint.Z)
                    Dim curveList As New List(Of Curve)
                    Dim p1 As New XYZ(maxP.X, minP.Y, minP.Z)
                    Dim p2 As New XYZ(minP.X, maxP.Y, minP.Z)
                    addCurvetoList(curveList, minP, p1)
                    addCurvetoList(curveList, p1, maxP)
                    addCurvetoList(curveList, maxP, p2)
                    addCurvetoList(curveList, p2, minP)
                    retCurveLoop = orderCurvesasCurveloop(curveList)
                End If
                ' No axis-aligned plane: the quadrant of dir's angle chooses which diagonal of the
                ' bounding box is used. Its two corners and two corners with swapped Z are
                ' projected along largeFace's normal onto its plane, giving a four-sided loop in
                ' that plane.
                If Not sameX And Not sameY And Not sameZ Then
                    Dim quadFactor As Integer = quadrantOfRadianAngle(myAngle(dir, True))
                    If largeFace Is Nothing And altFace IsNot Nothing Then largeFace = altFace
                    Dim largeFaceBottom As Curve = bottomEdgeofFaceAsCurve(largeFace)
                    ' Without a bottom edge of largeFace there is no point to anchor the
                    ' projection plane, so the call gives up with Nothing.
                    If largeFaceBottom Is Nothing Then Return Nothing
                    ' Quadrant 3 uses the diagonal from (minX, maxY, minZ) to (maxX, minY, maxZ).
                    If quadFactor = 3 Then
                        Dim q1 As XYZ = New XYZ(minP.X, maxP.Y, minP.Z)
                        Dim q2 As XYZ = New XYZ(maxP.X, minP.Y, maxP.Z)
                        Dim q1p As XYZ = intLineandplane(largeFace.ComputeNormal(New UV), largeFaceBottom.GetEndPoint(0), q1, q1.Add(largeFace.ComputeNormal(New UV)), , 0)
                        Dim q2p As XYZ = intLineandplane(largeFace.ComputeNormal(New UV), largeFaceBottom.GetEndPoint(0), q2, q2.Add(largeFace.ComputeNormal(New UV)), , 0)

                        Dim tempCrvLoop As New List(Of Curve)
                        Dim p1 As New XYZ(q2.X, q2.Y, q1.Z)
                        Dim p2 As New XYZ(q1.X, q1.Y, q2.Z)

                        Dim p1p As XYZ = intLineandplane(largeFace.ComputeNormal(New UV), largeFaceBottom.GetEndPoint(0), p1, p1.Add(largeFace.ComputeNormal(New UV)), , 0)
                        Dim p2p As XYZ = intLineandplane(largeFace.ComputeNormal(New UV), largeFaceBottom.GetEndPoint(0), p2, p2.Add(largeFace.ComputeNormal(New UV)), , 0)

                        addCurvetoList(tempCrvLoop, q1p, p1p)
                        addCurvetoList(tempCrvLoop, p1p, q2p)
                        addCurvetoList(tempCrvLoop, q2p, p2p)
                        addCurvetoList(tempCrvLoop, p2p, q1p)
                        retCurveLoop = orderCurvesasCurveloop(tempCrvLoop)

                    ElseIf quadFactor = 4 Then
                        ' Quadrant 4 uses the full box diagonal from minP to maxP.
                        Dim q1 As New XYZ(minP.X, minP.Y, minP.Z)
                        Dim q2 As New XYZ(maxP.X, maxP.Y, maxP.Z)
                        Dim q1p As XYZ = intLineandplane(largeFace.ComputeNormal(New UV), largeFaceBottom.GetEndPoint(0), q1, q1.Add(largeFace.ComputeNormal(New UV)), , 0)
                        Dim q2p As XYZ = intLineandplane(largeFace.ComputeNormal(New UV), largeFaceBottom.GetEndPoint(0), q2, q2.Add(largeFace.ComputeNormal(New UV)), , 0)


                        Dim tempCrvLoop As New List(Of Curve)
                        Dim p1 As XYZ = New XYZ(q2.X, q2.Y, q1.Z)
                        Dim p2 As New XYZ(q1.X, q1.Y, q2.Z)

                        Dim p1p As XYZ = intLineandplane(largeFace.ComputeNormal(New UV), largeFaceBottom.GetEndPoint(0), p1, p1.Add(largeFace.ComputeNormal(New UV)), , 0)
                        Dim p2p As XYZ = intLineandplane(largeFace.ComputeNormal(New UV), largeFaceBottom.GetEndPoint(0), p2, p2.Add(largeFace.ComputeNormal(New UV)), , 0)

                        addCurvetoList(tempCrvLoop, q1p, p1p)
                        addCurvetoList(tempCrvLoop, p1p, q2p)
                        addCurvetoList(tempCrvLoop, q2p, p2p)
                        addCurvetoList(tempCrvLoop, p2p, q1p)
                        retCurveLoop = orderCurvesasCurveloop(tempCrvLoop)

                    ElseIf quadFactor = 1 Then
                        ' Quadrant 1 uses (minX, minY, minZ) and (minX, maxY, maxZ), a diagonal
                        ' that keeps X at its minimum.
                        Dim q1 As New XYZ(minP.X, minP.Y, minP.Z)
                        Dim q2 As New XYZ(minP.X, maxP.Y, maxP.Z)
                        Dim q1p As XYZ = intLineandplane(largeFace.ComputeNormal(New UV), largeFaceBottom.GetEndPoint(0), q1, q1.Add(largeFace.ComputeNormal(New UV)), , 0)
                        Dim q2p As XYZ = intLineandplane(largeFace.ComputeNormal(New UV), largeFaceBottom.GetEndPoint(0), q2, q2.Add(largeFace.ComputeNormal(New UV)), , 0)

                        Dim tempCrvLoop As New List(Of Curve)
                        Dim p1 As New XYZ(q2.X, q2.Y, q1.Z)
                        Dim p2 As New XYZ(q1.X, q1.Y, q2.Z)

                        Dim p1p As XYZ = intLineandplane(largeFace.ComputeNormal(New UV), largeFaceBottom.GetEndPoint(0), p1, p1.Add(largeFace.ComputeNormal(New UV)), , 0)
                        Dim p2p As XYZ = intLineandplane(largeFace.ComputeNormal(New UV), largeFaceBottom.GetEndPoint(0), p2, p2.Add(largeFace.ComputeNormal(New UV)), , 0)

                        addCurvetoList(tempCrvLoop, q1p, p1p)
                        addCurvetoList(tempCrvLoop, p1p, q2p)
                        addCurvetoList(tempCrvLoop, q2p, p2p)
                        addCurvetoList(tempCrvLoop, p2p, q1p)
                        retCurveLoop = orderCurvesasCurveloop(tempCrvLoop)

                    ElseIf quadFactor = 2 Then
                        ' Quadrant 2 uses (maxX, maxY, minZ) and (minX, minY, maxZ).
                        Dim q1 As New XYZ(maxP.X, maxP.Y, minP.Z)
                        Dim q2 As New XYZ(minP.X, minP.Y, maxP.Z)
                        Dim q1p As XYZ = intLineandplane(largeFace.ComputeNormal(New UV), largeFaceBottom.GetEndPoint(0), q1, q1.Add(largeFace.ComputeNormal(New UV)), , 0)
                        Dim q2p As XYZ = intLineandplane(largeFace.ComputeNormal(New UV), largeFaceBottom.GetEndPoint(0), q2, q2.Add(largeFace.ComputeNormal(New UV)), , 0)

                        Dim tempCrvLoop As New List(Of Curve)
                        Dim p1 As New XYZ(q2.X, q2.Y, q1.Z)
                        Dim p2 As New XYZ(q1.X, q1.Y, q2.Z)

                        Dim p1p As XYZ = intLineandplane(largeFace.ComputeNormal(New UV), largeFaceBottom.GetEndPoint(0), p1, p1.Add(largeFace.ComputeNormal(New UV)), , 0)
                        Dim p2p As XYZ = intLineandplane(largeFace.ComputeNormal(New UV), largeFaceBottom.GetEndPoint(0), p2, p2.Add(largeFace.ComputeNormal(New UV)), , 0)

                        addCurvetoList(tempCrvLoop, q1p, p1p)
                        addCurvetoList(tempCrvLoop, p1p, q2p)
                        addCurvetoList(tempCrvLoop, q2p, p2p)
                        addCurvetoList(tempCrvLoop, p2p, q1p)
                        retCurveLoop = orderCurvesasCurveloop(tempCrvLoop)

                    End If

                End If
                ' multiface is set True in this branch even when no quadrant matched and
                ' retCurveLoop was left untouched.
                multiface = True
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Projects every edge endpoint of f onto the plane of largeFac (its normal at UV (0, 0),
    ''' through the start of its bottom edge) and returns the distinct points, with duplicates
    ''' within 0.001 dropped. Either face being Nothing returns Nothing. An edge whose projection
    ''' throws is logged and skipped, so the list can be shorter than the edge count.
    ''' </summary>
    Public Shared Function getProjectedListFacePoints(f As Face, largeFac As Face) As List(Of XYZ)
        Dim retList As List(Of XYZ)
        If f Is Nothing Or largeFac Is Nothing Then
            Debug.Print("No face")
            Return Nothing
        End If
        retList = New List(Of XYZ)
        For Each el As EdgeArray In f.EdgeLoops
            For Each e As Edge In el
                Try
                    Dim c As Curve = e.AsCurve
                    If c IsNot Nothing Then
                        ' Diagnostic trace only; the endpoints are printed before projection.
                        Debug.Print(strXYZ(c.GetEndPoint(0), False, ",", False) & " : " & strXYZ(c.GetEndPoint(1), False, ",", False))
                    End If
                    ' bottomEdgeofFaceAsCurve is recomputed for each endpoint; when it finds no
                    ' level edge it returns Nothing, the call throws, and the Catch drops this
                    ' edge.
                    Dim ptEnd As XYZ = intLineandplane(largeFac.ComputeNormal(New UV), bottomEdgeofFaceAsCurve(largeFac).GetEndPoint(0), c.GetEndPoint(0), c.GetEndPoint(0).Add(largeFac.ComputeNormal(New UV)), , 0)
                    If retList.myContains(ptEnd, 0.001) = False Then retList.Add(ptEnd)
                    ptEnd = intLineandplane(largeFac.ComputeNormal(New UV), bottomEdgeofFaceAsCurve(largeFac).GetEndPoint(0), c.GetEndPoint(1), c.GetEndPoint(1).Add(largeFac.ComputeNormal(New UV)), , 0)
                    If retList.myContains(ptEnd, 0.001) = False Then retList.Add(ptEnd)
                Catch ex As Exception
                    If debugAr Then writelog(ex.Message, "", False, False, False, False, debugVerbose, False)
                End Try
            Next
        Next
        Return retList
    End Function
    ''' <summary>
    ''' Joins consecutive points with lines and adds a closing line from the last point back to the
    ''' first, so four corner points give four sides. A pair that createLine rejects is left out,
    ''' which can open the loop and make CurveLoop.Create fail.
    ''' </summary>
    Public Shared Function pointsAsCurveloop(pl As List(Of XYZ)) As CurveLoop
        Dim cl As New List(Of Curve)
        If pl IsNot Nothing Then
            Dim l As Line
            For i As Integer = 0 To pl.Count - 2
                l = createLine(pl(i), pl(i + 1))
                If l IsNot Nothing Then cl.Add(l)
            Next
            l = createLine(pl(pl.Count - 1), pl(0))
            If l IsNot Nothing Then cl.Add(l)
        End If
        Return CurveLoop.Create(cl)
    End Function
    ''' <summary>
    ''' Appends a line from p1 to p2 to cl, skipping it when createLine returns Nothing, so callers
    ''' can add sides without null checks.
    ''' </summary>
    Public Shared Function addCurvetoList(ByRef cl As List(Of Curve), p1 As XYZ, p2 As XYZ)
        Dim l As Line = createLine(p1, p2)
        If l IsNot Nothing Then
            cl.Add(l)
        End If
    End Function
    ''' <summary>
    ''' Returns Nothing when either point is Nothing; otherwise the line comes from mycreateline.
    ''' </summary>
    Public Shared Function createLine(p1 As XYZ, p2 As XYZ) As Line
        If p1 Is Nothing Or p2 Is Nothing Then Return Nothing
        Return mycreateline(p1, p2)
    End Function
    ''' <summary>
    ''' Reduces the angle into the range 0 to 2π by whole turns, then returns quadrant 1 to 4.
    ''' Boundaries go to the lower-numbered test that matches first: π/2 gives 1, π gives 3, 3π/2
    ''' gives 4 and exactly 2π gives 4. For 7.0 the loop subtracts 2π once to reach about 0.717,
    ''' giving 1; for -1 it adds 2π to reach about 5.283, giving 4. A NaN angle fails every test and
    ''' yields the Integer default 0.
    ''' </summary>
    Public Shared Function quadrantOfRadianAngle(radianAngle As Double) As Integer
        While radianAngle > Math.PI * 2
            radianAngle -= Math.PI * 2
        End While
        While radianAngle < 0
            radianAngle += Math.PI * 2
        End While
        If radianAngle >= 0 And radianAngle <= Math.PI / 2 Then
            Return 1
        ElseIf radianAngle >= Math.PI / 2 And radianAngle < Math.PI Then
            Return 2
        ElseIf radianAngle >= Math.PI And radianAngle < Math.PI * 1.5 Then
            Return 3
        ElseIf radianAngle >= Math.PI * 1.5 And radianAngle <= Math.PI * 2 Then
            Return 4
        End If
    End Function
    ''' <summary>
    ''' Builds a "start : end" text of a curve's endpoints and also prints it; a Nothing curve
    ''' yields Nothing.
    ''' </summary>
    Public Shared Function listCurvePnts(c As Curve) As String
        If c IsNot Nothing Then
            Debug.Print(strXYZ(c.GetEndPoint(0), False, ",", False) & " : " & strXYZ(c.GetEndPoint(1), False, ",", False))
        End If
        If c IsNot Nothing Then
            Return strXYZ(c.GetEndPoint(0), False, ",", False) & " : " & strXYZ(c.GetEndPoint(1), False, ",", False)
        End If
    End Function
    ''' <summary>
    ''' Merges two faces into one closed outline. Edges that match between the two faces' first
    ''' loops are treated as shared. With no shared edge, the result is the outline of an
    ''' axis-aligned box around f1's points plus f2's points brought onto f1, and that box is
    ''' returned through retbb. With shared edges, every edge not shared is kept from both faces and
    ''' reordered into a loop, so two rectangles meeting along one side give a single outline.
    ''' </summary>
    Public Shared Function stitchfaces(f1 As Face, f2 As Face, Optional retCurveList As List(Of Curve) = Nothing, Optional ByRef retbb As BoundingBoxXYZ = Nothing) As CurveLoop
        Dim f1l As List(Of Curve)
        Dim f2l As List(Of Curve)

        ' getFaceasCurveloop fills f1l and f2l through its ByRef retLines; the loops it returns
        ' are not used here.
        getFaceasCurveloop(f1, f1l)
        getFaceasCurveloop(f2, f2l)

        Dim matchFlag As Boolean = False
        Dim theOverLaps As New List(Of Curve)

        For Each l1 As Curve In f1l
            For Each l2 As Curve In f2l
                If l1.myEquals(l2, matchFlag) Then
                    theOverLaps.Add(l1)
                End If
            Next
        Next

        ' No common edge: f2's points are brought onto f1 and a box around the combined points
        ' becomes the outline.
        If theOverLaps.Count = 0 Then
            Dim PntList1 As List(Of XYZ) = getListFacePoints(f1)
            Dim PntList2 As List(Of XYZ) = getListFacePoints(f2)
            Dim norm As XYZ = f1.ComputeNormal(New UV)
            Dim foundPnts As New List(Of XYZ)
            For Each xyz As XYZ In PntList2
                ' Face.Project gives Nothing when the point does not project inside f1; rp, the
                ' intersection with f1's plane along its normal through f1's first point, stands
                ' in for it then.
                Dim ir As IntersectionResult = f1.Project(xyz)
                Dim rp As XYZ = intLineandplane(norm, PntList1(0), xyz, xyz.Add(norm), , 0)
                Try
                    If ir Is Nothing Then
                        foundPnts.Add(rp)
                    Else
                        Debug.Print(strXYZ(rp.Subtract(ir.XYZPoint), False, ",", False))
                        foundPnts.Add(ir.XYZPoint)
                    End If
                Catch ex As Exception
                    If debugAr Then writelog(ex.Message, "", False, False, False, False, debugVerbose, False)
                End Try
            Next
            PntList1.AddRange(foundPnts)

            Dim mxG As XYZ = myGetMaxXYZ(PntList1)
            Dim mnG As XYZ = myGetMinXYZ(PntList1)
            Dim bb As New BoundingBoxXYZ
            bb.Min = mnG
            bb.Max = mxG
            retbb = bb
            Try
                ' The box outline comes from boundingboxascurvelist; a loop that CurveLoop.Create
                ' rejects is logged and Nothing is returned.
                Return CurveLoop.Create(boundingboxascurvelist(bb, False))
            Catch ex As Exception
                If debugAr Then writelog(ex.Message, "", False, False, False, False, debugVerbose, False)
                Return Nothing
            End Try
        Else

            Dim crvLines As New List(Of Curve)
            ' A curve is dropped if it matches any shared edge, so a shared edge disappears from
            ' both faces' lists.
            For Each item As Curve In f1l
                Dim yesno As Boolean = False
                For Each itemoverlap As Curve In theOverLaps
                    If item.myEquals(itemoverlap) Then yesno = True
                Next
                If yesno = False Then crvLines.Add(item)
            Next
            For Each item As Curve In f2l
                Dim yesno As Boolean = False
                For Each itemoverlap As Curve In theOverLaps
                    If item.myEquals(itemoverlap) Then yesno = True
                Next
                If yesno = False Then crvLines.Add(item)
            Next

            retCurveList = New List(Of Curve)
            ' orderCurvesasCurveloop orders, merges and closes the remaining curves; it returns
            ' Nothing for fewer than three of them.
            Return orderCurvesasCurveloop(crvLines, retCurveList)
        End If
    End Function
    ''' <summary>
    ''' Copies the loop's curves into a list in loop order. The While test reads as Not (MoveNext =
    ''' False), because Not binds looser than =, so it runs while MoveNext returns True. Nothing
    ''' input returns Nothing.
    ''' </summary>
    Public Shared Function curveloopAscurveList(cl As CurveLoop) As List(Of Curve)
        If cl Is Nothing Then Return Nothing
        Dim retList As CurveLoopIterator = cl.GetCurveLoopIterator
        Dim workList As New List(Of Curve)
        retList.Reset()
        While Not retList.MoveNext = False
            Dim cc As Curve = retList.Current
            workList.Add(cc)
        End While
        Return workList
    End Function
    ''' <summary>
    ''' Same iteration as curveloopAscurveList, but the curves go into a CurveArray for APIs that
    ''' take that type.
    ''' </summary>
    Public Shared Function curveloopAscurveArray(cl As CurveLoop) As CurveArray
        If cl Is Nothing Then Return Nothing
        Dim retList As CurveLoopIterator = cl.GetCurveLoopIterator
        Dim workList As New List(Of Curve)
        retList.Reset()
        Dim ca As New CurveArray
        While Not retList.MoveNext = False
            Dim cc As Curve = retList.Current
            ca.Append(cc)
        End While
        Return ca
    End Function
    ''' <summary>
    ''' Merges consecutive straight lines that point the same way (within 0.001) into single lines.
    ''' First, lines at the end of the list that run in the first line's direction are moved to the
    ''' front, so a straight run split across the list's end and start becomes contiguous. For A
    ''' (+X), B (+Y), C (-X), D (+X) the order becomes D, A, B, C, and D and A then merge into one
    ''' line from D's start to A's end, giving three curves. A non-line first curve returns the
    ''' input list itself; Nothing or empty returns a new empty list.
    ''' </summary>
    Public Shared Function combineCurvesInCurvelist(cl As List(Of Curve)) As List(Of Curve)
        Dim retList As New List(Of Curve)
        If cl Is Nothing OrElse cl.Count = 0 Then Return retList
        Dim f As Line = TryCast(cl.First, Line)
        Dim ctr As Integer = cl.Count - 1
        If f Is Nothing Then Return cl
        ' If every curve matches the first, this loop takes them all and the list keeps its
        ' order.
        For i As Integer = cl.Count - 1 To 0 Step -1
            Dim l As Line = TryCast(cl(i), Line)
            If l Is Nothing Then Exit For
            If nearlyEquals(l.Direction, f.Direction, 0.001, False, False) = False Then
                Exit For
            End If
            ' Inserting each found line at position 0 while walking backwards keeps those lines in
            ' their original relative order.
            retList.Insert(0, l)
            ctr = ctr - 1
        Next
        ' ctr now marks the last index not moved to the front, so the rest follow in their
        ' original order.
        For i As Integer = 0 To ctr
            retList.Add(cl(i))
        Next
        Dim retList2 As New List(Of Curve)
        For i As Integer = 0 To retList.Count - 1
            ' The last element has no successor to merge with and is copied as it is.
            If i = retList.Count - 1 Then
                retList2.Add(retList(i))
                Exit For
            End If
            f = TryCast(retList(i), Line)
            ' Each pass extends f to l2's end and advances i so the absorbed line is skipped by
            ' the For loop.
            Do
                Dim l2 As Line = Nothing
                ' When merging reaches the end of the list, retList(i + 1) is out of range; the
                ' Catch leaves l2 Nothing, so the merged line is added and the loop ends.
                Try
                    l2 = TryCast(retList(i + 1), Line)
                Catch ex As Exception
                    If debugAr Then writelog(ex.Message, "", False, False, False, False, debugVerbose, False)
                End Try
                If f IsNot Nothing AndAlso l2 IsNot Nothing AndAlso nearlyEquals(f.Direction, l2.Direction, 0.001, False, False) Then
                    f = Line.CreateBound(f.GetEndPoint(0), l2.GetEndPoint(1))
                    i = i + 1
                Else
                    If i > retList.Count - 1 Then
                        Exit Do
                    End If
                    retList2.Add(f)
                    Exit Do
                End If
            Loop
        Next

        Return retList2
    End Function
    ''' <summary>
    ''' Reverses a loop's direction using only each curve's start point. For starts A, B, C, D it
    ''' builds D→C, C→B, B→A and A→D. Arcs therefore come back as straight chords. When retCurves is
    ''' passed, that same list object is cleared and refilled, so the caller sees the new lines.
    ''' </summary>
    Public Shared Function reverseCurveloop(crvLoop As CurveLoop, Optional retCurves As List(Of Curve) = Nothing) As CurveLoop
        Dim cl As List(Of Curve) = curveloopAscurveList(crvLoop)
        Dim retList As New List(Of XYZ)
        For Each c As Curve In cl
            retList.Add(c.GetEndPoint(0))
        Next
        Dim newRetCurves As New List(Of Curve)
        For l As Integer = retList.Count - 1 To 1 Step -1
            newRetCurves.Add(Line.CreateBound(retList(l), retList(l - 1)))
        Next
        newRetCurves.Add(Line.CreateBound(retList(0), retList.Last))
        If retCurves IsNot Nothing Then
            retCurves.Clear()
            retCurves.AddRange(newRetCurves)
        End If
        Return CurveLoop.Create(newRetCurves)
    End Function
    ''' <summary>
    ''' Rebuilds a closed chain by snapping corners: each corner is int3dLines of two neighbouring
    ''' curves, and sides are redrawn between successive corners. kpts(0) is the corner between the
    ''' last and first curves and kpts(k + 1) the corner between curves k and k + 1, so n curves
    ''' give n corners. Edges that overshoot or stop short of each other end up meeting exactly at
    ''' their intersections.
    ''' </summary>
    Public Shared Function intersectListOfCurves(cl As List(Of Curve)) As List(Of Curve)

        If cl Is Nothing OrElse cl.Count = 0 Then Return Nothing

        Dim kpts As New List(Of XYZ)

        Dim tempResult As XYZ = Nothing

        ' If the chain already closes within 0.001, the shared point is used instead of an
        ' intersection, which avoids intersecting a first and last curve that may be parallel.
        If nearlyEquals(cl.First.GetEndPoint(0), cl.Last.GetEndPoint(1), 0.001, False, False) Then
            tempResult = cl.First.GetEndPoint(0)
        Else
            tempResult = int3dLines(cl.First, cl.Last, False)
        End If


        kpts.Add(tempResult)

        For i = 0 To cl.Count - 2
            Dim l1 As Line = myCurveasLine(cl(i))
            Dim l2 As Line = myCurveasLine(cl(i + 1))
            tempResult = int3dLines(l1, l2, False)
            kpts.Add(tempResult)
        Next

        Dim returnCurves As New List(Of Curve)
        ' The side from kpts(i) to kpts(i + 1) runs along curve i.
        For i = 0 To kpts.Count - 2
            Dim kpt1 As XYZ = kpts(i)
            Dim kpt2 As XYZ = kpts(i + 1)
            Dim tempCurve As Line = mycreateline(kpt1, kpt2)
            If tempCurve IsNot Nothing Then
                returnCurves.Add(tempCurve)
            Else
                ' When mycreateline gives Nothing for two corners, later corners are tried in
                ' turn; the search stops before the final corner, and a found side advances i so
                ' the skipped corners are not reused.
                Try
                    Dim t As Integer = 2
                    Do
                        If i + t >= kpts.Count - 1 Then Exit Try
                        kpt2 = kpts(i + t)
                        tempCurve = mycreateline(kpt1, kpt2)
                        If tempCurve IsNot Nothing Then
                            Exit Do
                        End If
                        t += 1
                    Loop
                    returnCurves.Add(tempCurve)
                    i = i + (t - 1)
                Catch ex As Exception
                    If debugAr Then writelog(ex.Message, "", False, False, False, False, debugVerbose, False)
                End Try
            End If

        Next
        ' The closing side from the last corner to the first runs along the last curve.
        Dim tmpline As Line = mycreateline(kpts.Last, kpts.First)
        If tmpline IsNot Nothing Then returnCurves.Add(tmpline)
        Debug.Print(myListCurves(cl) & vbCrLf & myListCurves(returnCurves))
        Return returnCurves

    End Function

    ''' <summary>
    ''' Chains the curves end to start, beginning with cl(0) as given. findNextCurve supplies each
    ''' next curve, reversed when it was found by its end. The loop stops once the chain has as many
    ''' curves as the input. If any step finds nothing, the input list is returned unchanged rather
    ''' than a partial chain.
    ''' </summary>
    Public Shared Function orderListOfCurves(cl As List(Of Curve), tol As Double) As List(Of Curve)
        Dim nextCurve As Curve = cl(0)
        Dim startPnt As XYZ = nextCurve.GetEndPoint(1)
        Dim retList As New List(Of Curve)
        retList.Add(nextCurve)
        While retList.Count < cl.Count
            ' nextCurve is passed ByRef and replaced with the original curve just picked, so the
            ' next search skips that curve.
            Dim nCrv As Curve = findNextCurve(cl, startPnt, tol, nextCurve)
            If nCrv IsNot Nothing Then
                retList.Add(nCrv)
                startPnt = nCrv.GetEndPoint(1)
            Else
                Return cl
            End If
        End While
        If retList.Count = cl.Count Then
            Return retList
        Else
            Return Nothing
        End If


    End Function
    ''' <summary>
    ''' Finds the curve that continues from pt1. First pass: among curves other than curCrv, the one
    ''' whose start or end lies nearest pt1 within tol; a match on the end is returned as a new
    ''' reversed Line. curCrv is updated ByRef to the original curve chosen. Ties keep the earlier
    ''' curve because only a strictly smaller distance replaces it.
    ''' </summary>
    Public Shared Function findNextCurve(cl As List(Of Curve), pt1 As XYZ, tol As Double, ByRef curCrv As Curve) As Curve
        Dim dist As Double = 999
        Dim retCrv As Curve = Nothing
        For Each cc As Curve In cl
            If cc IsNot Nothing Then
                If cc.myEquals(curCrv) Then
                    Continue For
                End If
                Dim tempDist As Double = 999
                ' tempDist is read back as left by nearlyEquals and compared with the best
                ' distance so far.
                If cc.GetEndPoint(0).nearlyEquals(pt1, tol, False, False, tempDist) Then
                    If tempDist < dist Then
                        dist = tempDist
                        retCrv = cc
                        curCrv = cc
                    End If
                End If
                If cc.GetEndPoint(1).nearlyEquals(pt1, tol, False, False, tempDist) Then
                    If tempDist < dist Then
                        dist = tempDist
                        retCrv = Line.CreateBound(cc.GetEndPoint(1), cc.GetEndPoint(0))
                        curCrv = cc
                    End If
                End If
            End If
        Next
        ' The second pass runs only when nothing lies within tol.
        If retCrv IsNot Nothing Then
            Return retCrv
        End If
        ' Second pass: the curve (other than curCrv) whose start point is nearest pt1, whatever
        ' the distance, returned unreversed; curCrv is not updated here.
        Dim retCrv2 As Curve = Nothing
        Dim dist2 As Double = 999
        For Each cc As Curve In cl
            If cc.myEquals(curCrv) Then
                Continue For
            End If
            Dim tempDist As Double = pt1.DistanceTo(cc.GetEndPoint(0))
            If tempDist < dist2 Then
                dist2 = tempDist
                retCrv2 = cc
            End If
        Next
        Return retCrv2
    End Function
    ''' <summary>
    ''' Merges runs of lines that continue each other (same direction within tol, and each end
    ''' meeting the next start within tol) into single lines, then does the same across the list's
    ''' end and start. Lists of four or fewer curves come back untouched. For five lines
    ''' (0,0)-(5,0), (5,0)-(10,0), (10,0)-(10,5), (10,5)-(0,5), (0,5)-(0,0) the first two merge and
    ''' four lines remain.
    ''' </summary>
    Public Shared Function joinAdjacentCurves(cl As List(Of Curve), tol As Double) As List(Of Curve)
        If cl.Count <= 4 Then Return cl
        Dim retList As New List(Of Curve)
        Dim pntList As New List(Of XYZ)
        Dim curCrv As Curve = cl.First
        Dim l As Line = myCurveasLine(curCrv)
        Dim startP As XYZ = curCrv.GetEndPoint(0)
        Dim endP As XYZ = curCrv.GetEndPoint(1)
        Dim linesJoined As Boolean = False

        ' startP and endP track the run being built from curCrv; endP moves forward while lines
        ' keep continuing it.
        For i As Integer = 1 To cl.Count - 1
            Dim c As Curve = cl(i)
            Dim c2 As Line = TryCast(c, Line)
            ' A curve that is not a line ends the run, as a change of direction does.
            If l IsNot Nothing AndAlso c2 IsNot Nothing AndAlso nearlyEquals(l.Direction, c2.Direction, tol, False, False) AndAlso nearlyEquals(l.GetEndPoint(1), c2.GetEndPoint(0), tol, False, False) Then
                endP = c2.GetEndPoint(1)
                linesJoined = True
                l = c2
            Else
                ' On a break, the run so far is emitted as one new line, or the single curve
                ' unchanged, and the current curve starts a new run.
                If linesJoined Then
                    retList.Add(mycreateline(startP, endP))
                    linesJoined = False
                Else
                    retList.Add(curCrv)
                End If
                curCrv = c
                l = TryCast(curCrv, Line)
                startP = curCrv.GetEndPoint(0)
                endP = curCrv.GetEndPoint(1)
            End If
            ' The last index flushes whichever run is open, since no later curve will trigger the
            ' break.
            If i = cl.Count - 1 Then
                If linesJoined Then
                    retList.Add(mycreateline(startP, endP))
                Else
                    retList.Add(c)
                End If
            End If
        Next
        ' Wrap-around: if the last curve continues straight into the first, both are replaced by
        ' one line placed at the front.
        Dim l1 As Line = myCurveasLine(retList.Last)
        Dim l2 As Line = myCurveasLine(retList.First)
        If nearlyEquals(l1.Direction, l2.Direction, tol, False, False) AndAlso nearlyEquals(l1.GetEndPoint(1), l2.GetEndPoint(0), tol, False, False) Then
            retList.Remove(retList.Last)
            retList.Remove(retList.First)
            retList.Insert(0, mycreateline(l1.GetEndPoint(0), l2.GetEndPoint(1)))
        End If

        Return retList
    End Function

    ''' <summary>
    ''' Turns loose curves into a closed CurveLoop. Fewer than three curves gives Nothing. Curves
    ''' first go through orderListOfCurves, joinAdjacentCurves and intersectListOfCurves, then the
    ''' chain is walked again from its first curve, drawing a new line from the current end to each
    ''' following curve. The final step always closes back to the first curve's start. All output
    ''' sides are Lines. retLines receives the line list even when CurveLoop.Create then rejects it.
    ''' </summary>
    Public Shared Function orderCurvesasCurveloop(cl As List(Of Curve), Optional ByRef retLines As List(Of Curve) = Nothing, Optional ByRef tol As Double = 0.001) As CurveLoop
        If cl Is Nothing OrElse cl.Count < 3 Then Return Nothing
        Dim clNew As List(Of Curve) = intersectListOfCurves(joinAdjacentCurves(orderListOfCurves(cl, tol), tol))
        If clNew Is Nothing Or clNew.Count < 3 Then Return Nothing
        cl = clNew
        Dim c As Curve = cl(0)
        Dim retCrvList As New List(Of Curve)
        retCrvList.Add(c)
        Dim p1 As XYZ = c.GetEndPoint(0)
        Dim p2 As XYZ = c.GetEndPoint(1)

        For i As Integer = 1 To cl.Count - 1
            For Each crv As Curve In cl
                Dim c1p1 As XYZ = crv.GetEndPoint(0)
                Dim c1p2 As XYZ = crv.GetEndPoint(1)
                ' A curve that starts at the current end within tol continues the chain forwards.
                If c1p1.nearlyEquals(p2, tol, False, False) Then
                    Dim l As Line = mycreateline(p2, c1p2)
                    ' On the last step the side goes to p1 instead, so the loop closes even if the
                    ' final corner is off.
                    If i = cl.Count - 1 Then l = mycreateline(p2, p1)
                    If l Is Nothing Then
                        Continue For
                    End If
                    retCrvList.Add(l)
                    c = l
                    p2 = l.GetEndPoint(1)
                    Exit For
                ElseIf c1p2.nearlyEquals(p2, 0.1, False, False) Then
                    If Not c1p1.nearlyEquals(c.GetEndPoint(0), tol, False, False) Then
                        Dim l As Line = mycreateline(p2, c1p1)
                        If i = cl.Count - 1 Then l = mycreateline(p2, p1)
                        If l IsNot Nothing Then
                            retCrvList.Add(l)
                            c = l
                            p2 = l.GetEndPoint(1)
                            Exit For
                        End If
                    End If
                End If
            Next

        Next
        retLines = retCrvList
        Try
            Return CurveLoop.Create(retCrvList)
        Catch ex As Exception
            If debugAr Then writelog(ex.Message, "", False, False, False, False, debugVerbose, False)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Builds a loop from the points where each curve meets its predecessor, the first curve
    ''' pairing with the last, with Curve.Intersect. All intersection points of a pair are taken in
    ''' order. If any pair reports no intersection, the curves are used as they are. A zCoord other
    ''' than -999 flattens every corner to that height, so -999 itself cannot be requested as a
    ''' height.
    ''' </summary>
    Public Shared Function orderCurvesasCurveloopWithExtensions(cl As List(Of Curve), Optional ByRef retLines As List(Of Curve) = Nothing, Optional zCoord As Double = -999) As CurveLoop
        Dim xyzList As New List(Of XYZ)
        Dim extFailed As Boolean = False
        For i As Integer = 0 To cl.Count - 1
            Dim c1 As Curve = cl(i)
            Dim c2 As Curve = Nothing
            If i = 0 Then
                c2 = cl.Last
            Else
                c2 = cl(i - 1)
            End If
            Dim iRslts As IntersectionResultArray = Nothing
            ' iRslts is filled through the ByRef argument of Curve.Intersect and stays Nothing
            ' when the curves do not meet.
            c1.Intersect(c2, iRslts)
            If iRslts IsNot Nothing Then
                For Each iRst As IntersectionResult In iRslts
                    Debug.Print(strXYZ(iRst.XYZPoint, False, ",", False))
                    xyzList.Add(iRst.XYZPoint)
                Next
            Else
                extFailed = True
                Exit For
            End If
        Next
        ' Fallback: the input curves become both retLines and the loop; CurveLoop.Create failing
        ' gives Nothing.
        If extFailed Then
            If debugAr Then MsgBox("Curve extensions method failed. Curveloop created using non intersected approach.")
            retLines = cl
            Try
                Return CurveLoop.Create(cl)
            Catch ex As Exception
                If debugAr Then writelog(ex.Message, "", False, False, False, False, debugVerbose, False)
                Return Nothing
            End Try
        Else
            If zCoord <> -999 Then
                Dim newList As New List(Of XYZ)
                For Each pnt As XYZ In xyzList
                    Dim tempPnt As New XYZ(pnt.X, pnt.Y, zCoord)
                    newList.Add(tempPnt)
                Next
                xyzList = newList
            End If
            Dim crvList As New List(Of Curve)
            ' Sides join consecutive intersection points and close from the last point to the
            ' first.
            For i As Integer = 0 To xyzList.Count - 2
                crvList.Add(Line.CreateBound(xyzList(i), xyzList(i + 1)))
            Next
            crvList.Add(Line.CreateBound(xyzList.Last, xyzList.First))
            retLines = crvList
            Try
                Return CurveLoop.Create(crvList)
            Catch ex As Exception
                If debugAr Then writelog(ex.Message, "", False, False, False, False, debugVerbose, False)
                Return Nothing
            End Try
        End If
    End Function

    ''' <summary>
    ''' Returns the first loop of the face's GetEdgesAsCurveLoops together with that loop's curves
    ''' through retLines. bb is not filled here. A Nothing face gives Nothing.
    ''' </summary>
    Public Shared Function getFaceasCurveloop(f As Face, Optional ByRef retLines As List(Of Curve) = Nothing, Optional ByRef bb As BoundingBoxXYZ = Nothing) As CurveLoop
        If f Is Nothing Then Return Nothing
        Dim col As IList(Of CurveLoop) = f.GetEdgesAsCurveLoops
        retLines = myCurveLoopAsCurves(col.First)
        Return col.First
    End Function
    ''' <summary>
    ''' Variant that builds a face's outline from its EdgeLoops. Straight edges are kept, other
    ''' curves are tessellated into chords at least as long as the application's
    ''' ShortCurveTolerance, and a bounding box of the collected points goes to bb. A face with more
    ''' than one loop returns the box outline; a single loop is merged with roomData2.combineCurves
    ''' and rechained end to start.
    ''' </summary>
    Public Shared Function getFaceasCurveloopOld(f As Face, Optional ByRef retLines As List(Of Curve) = Nothing, Optional ByRef bb As BoundingBoxXYZ = Nothing) As CurveLoop

        Dim curveLines As New List(Of Curve)
        Dim pntList As New List(Of XYZ)

        Dim curveList As New List(Of Curve)

        For Each el As EdgeArray In f.EdgeLoops
            For Each e As Edge In el
                Dim c As Curve = e.AsCurve
                curveList.Add(c)
                ' The comparison on the type name string matches only an exact Line; every other
                ' curve type is tessellated.
                If c.GetType.ToString.Equals(GetType(Line).ToString) Then
                    curveLines.Add(c)
                    pntList.Add(c.GetEndPoint(0))
                Else
                    Dim tess As List(Of XYZ) = c.Tessellate
                    For i As Integer = 0 To tess.Count - 2
                        ' Chords shorter than ShortCurveTolerance are skipped, since
                        ' Line.CreateBound refuses lines shorter than the application's
                        ' short-curve tolerance.
                        If myGreaterThanEqualTo(FindDistance(tess(i), tess(i + 1), False), MYactiveApp.app.ShortCurveTolerance, 0.00000001) Then
                            curveLines.Add(Line.CreateBound(tess(i), tess(i + 1)))
                            pntList.Add(tess(i))
                        End If
                    Next
                End If

            Next
        Next
        Dim tmpList As New List(Of Curve)
        ' Only the ordered lines written into tmpList are kept; the CurveLoop this call returns is
        ' discarded.
        orderCurvesasCurveloop(curveLines, tmpList)
        curveLines = tmpList
        ' The box is built from the start points of lines and tessellation points, not from every
        ' curve point.
        If pntList.Count > 0 Then
            Dim mxX As Double = pntList(0).X
            Dim mxY As Double = pntList(0).Y
            Dim mxZ As Double = pntList(0).Z
            Dim mnX As Double = pntList(0).X
            Dim mnY As Double = pntList(0).Y
            Dim mnZ As Double = pntList(0).Z
            For Each pnt As XYZ In pntList
                mxX = Math.Max(pnt.X, mxX)
                mxY = Math.Max(pnt.Y, mxY)
                mxZ = Math.Max(pnt.Z, mxZ)
                mnX = Math.Min(pnt.X, mnX)
                mnY = Math.Min(pnt.Y, mnY)
                mnZ = Math.Min(pnt.Z, mnZ)
            Next
            bb = New BoundingBoxXYZ
            bb.Max = New XYZ(mxX, mxY, mxZ)
            bb.Min = New XYZ(mnX, mnY, mnZ)
        End If
        ' More than one loop, such as a face with an opening, is reduced to its bounding box
        ' outline.
        If f.EdgeLoops.Size > 1 Then
            retLines = boundingboxascurvelist(bb, False)
            Try
                Return CurveLoop.Create(retLines)
            Catch ex As Exception
                If debugAr Then writelog(ex.Message, "", False, False, False, False, debugVerbose, False)
                Return Nothing
            End Try
        Else
            Dim rms As List(Of Line) = roomData2.combineCurves(curveLines)
            Dim rmCrvs As New List(Of Curve)
            For Each l As Curve In rms
                rmCrvs.Add(l)
            Next
            curveLines = rmCrvs
            Dim firstCrv As Curve = curveLines(0)
            Dim sortedCurveLines As New List(Of Curve)
            sortedCurveLines.Add(firstCrv)
            Dim lastEndP As XYZ = firstCrv.GetEndPoint(1)
            Dim firstLine As Line = TryCast(firstCrv, Line)
            ' Each pass appends one curve: one that starts at the last end, or one that ends
            ' there, added reversed.
            For i As Integer = 1 To curveLines.Count - 1
                For Each cc As Curve In curveLines
                    Dim c2 As Line = TryCast(cc, Line)
                    If firstLine IsNot Nothing AndAlso c2 IsNot Nothing Then
                        ' A line running exactly back along the previous one is skipped, so the
                        ' chain cannot fold onto itself.
                        If firstLine.Direction.Negate.nearlyEquals(c2.Direction, 0.001, False, False) Then
                            Continue For
                        End If
                    End If
                    If cc.GetEndPoint(0).nearlyEquals(lastEndP, 0.001, False, False) Then
                        sortedCurveLines.Add(cc)
                        firstCrv = cc
                        firstLine = TryCast(cc, Line)
                        lastEndP = firstCrv.GetEndPoint(1)
                        Exit For
                    ElseIf cc.GetEndPoint(1).nearlyEquals(lastEndP, 0.001, False, False) Then
                        ' A reversed candidate whose start is the current curve's start would
                        ' double back and is not used; one shorter than ShortCurveTolerance is
                        ' also left out.
                        If Not cc.GetEndPoint(0).nearlyEquals(firstCrv.GetEndPoint(0), 0.001, False, False) Then
                            If myGreaterThanEqualTo(FindDistance(cc.GetEndPoint(1), cc.GetEndPoint(0), False), MYactiveApp.app.ShortCurveTolerance, 0.00000001) Then
                                Dim l As Line = Line.CreateBound(cc.GetEndPoint(1), cc.GetEndPoint(0))
                                sortedCurveLines.Add(l)
                                firstCrv = l
                                firstLine = l
                                lastEndP = firstCrv.GetEndPoint(1)
                                Exit For
                            End If

                        End If
                    End If


                Next
            Next
            retLines = sortedCurveLines
            Try
                Return CurveLoop.Create(sortedCurveLines)
            Catch ex As Exception
                If debugAr Then writelog(ex.Message, "", False, False, False, False, debugVerbose, False)
                Return Nothing
            End Try
        End If

    End Function

    ''' <summary>
    ''' Returns the plan extent of the first exactly level edge that runs along an axis: an edge
    ''' with the same X within 1E-4 gives its Y range, one with the same Y gives its X range. For an
    ''' edge from (2,1,0) to (2,7,0) min is 1 and max is 7. Returns Nothing when no such edge
    ''' exists.
    ''' </summary>
    Public Shared Function getMaxMinPtsofFace(f As Face) As maxMinY
        For Each el As EdgeArray In f.EdgeLoops
            For Each e As Edge In el
                Dim l As Curve = e.AsCurve
                Dim p1 As XYZ = l.GetEndPoint(0)
                Dim p2 As XYZ = l.GetEndPoint(1)
                If p1.Z = p2.Z Then
                    If nearlyEquals(p1.X, p2.X, 0.0001) Then
                        Dim mnmx As New maxMinY
                        mnmx.max = Math.Max(p1.Y, p2.Y)
                        mnmx.min = Math.Min(p1.Y, p2.Y)
                        Return mnmx
                    ElseIf nearlyEquals(p1.Y, p2.Y, 0.0001) Then
                        Dim mnmx As New maxMinY
                        mnmx.max = Math.Max(p1.X, p2.X)
                        mnmx.min = Math.Min(p1.X, p2.X)
                        Return mnmx

                    End If
                End If

            Next
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Builds a face ID string: element id, "{", face index, then "[" with either regionID or, when
    ''' regionID is -1, multiRegions, then "{" and the document title only when doc's PathName
    ''' differs from the active document's. For id 12345, face 3, region 1 in the active document
    ''' this gives "12345{3[1". With pType set the shape changes to id{face{title{pType{pName, the
    ''' title part left empty for the active document.
    ''' </summary>
    Public Shared Function buildIDstring(id As ElementId, facID As Integer, doc As Document, Optional regionID As Integer = -1, Optional pType As String = Nothing, Optional pName As String = Nothing, Optional multiRegions As String = "") As String
        If pType Is Nothing Then
            Dim tempDocName1 As String = ""
            If Not doc.PathName.Equals(MYactiveDoc.doc.PathName) Then
                tempDocName1 = "{" & doc.Title
            End If
            Dim tempRegionName As String = ""
            ' regionID takes precedence; multiRegions such as "0+2" is used only when no single
            ' region is given.
            If regionID <> -1 Then
                tempRegionName = "[" & regionID.ToString
            ElseIf Not String.IsNullOrWhiteSpace(multiRegions) Then
                tempRegionName = "[" & multiRegions
            End If
            Return id.IntegerValue.ToString & "{" & facID.ToString & tempRegionName & tempDocName1
        Else
            Dim tempDocName1 As String = ""
            If Not doc.PathName.Equals(MYactiveDoc.doc.PathName) Then
                tempDocName1 = doc.Title
            End If
            Return id.IntegerValue.ToString & "{" & facID.ToString & "{" & tempDocName1 & "{" & pType & "{" & pName
        End If
    End Function
    ''' <summary>
    ''' Same ID shape, with the face and region part already joined by the caller.
    ''' </summary>
    Public Shared Function buildIDstring(id As ElementId, faceIDsubID As String, doc As Document) As String
        Dim tempDocName1 As String = ""
        If Not doc.PathName.Equals(MYactiveDoc.doc.PathName) Then
            tempDocName1 = "{" & doc.Title
        End If
        Return id.IntegerValue.ToString & "{" & faceIDsubID & tempDocName1
    End Function
    ''' <summary>
    ''' Finds which face, or region of a face, of item matches pickedFace and returns its ID string
    ''' with that face's index in s.Faces. Geometry is read with Fine detail and references, the
    ''' same Options used when the index is read back. When item has no geometry, the element is
    ''' looked up through pickedRef.LinkedElementId in item's document. If a GeometryInstance yields
    ''' no solid, the ID for face 0 is returned.
    ''' </summary>
    Public Shared Function getFaceIDstringUsingElementPickedFace_and_PickedReference(item As Element, pickedFace As Face, pickedRef As Reference) As String
        Dim doc As Document = item.Document
        Dim opt As New Options
        opt.ComputeReferences = True
        opt.DetailLevel = ViewDetailLevel.Fine
        Dim geo As GeometryElement = item.get_Geometry(opt)
        If geo Is Nothing Then
            item = doc.GetElement(pickedRef.LinkedElementId)
            geo = item.get_Geometry(opt)
            If geo Is Nothing Then
                MsgBox("Unable to handle this type of item. Make sure to pick an entire wall face.")
                Return Nothing
            End If
        End If
        If geo Is Nothing Then Return Nothing
        For Each gObjSrc As GeometryObject In geo
            Dim s As Solid = TryCast(gObjSrc, Solid)
            If s Is Nothing Then
                ' Only the first object of the symbol geometry is tried as a solid.
                Dim geo2 As GeometryElement = TryCast(gObjSrc, GeometryInstance).GetSymbolGeometry
                For Each go2 As GeometryObject In geo2
                    s = TryCast(go2, Solid)
                    Exit For
                Next
            End If
            If s IsNot Nothing Then
                For facSrcNum As Integer = 0 To s.Faces.Size - 1
                    Dim f1 As Face = s.Faces(facSrcNum)
                    ' A face split into regions is matched region by region, and the region's
                    ' index goes into the ID after "[".
                    If f1.HasRegions Then
                        For regionNum As Integer = 0 To f1.GetRegions.Count - 1
                            If matchFaces(f1.GetRegions()(regionNum), pickedFace) Then
                                Return buildIDstring(item.Id, facSrcNum, doc, regionNum)
                            End If
                        Next
                    Else
                        If matchFaces(f1, pickedFace) Then
                            Return buildIDstring(item.Id, facSrcNum, doc)
                        End If
                    End If
                Next
            Else
                ' InplaceWall
                writelog("Wall Paint routine: processing inplace item.", "", False, False, False, False, False, False)
                ' Reached when no solid was found for this object; the ID then names face 0
                ' without a region.
                Dim inPlc As GeometryInstance = gObjSrc
                Return buildIDstring(item.Id, 0, doc)
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns text describing the material on the element behind a room boundary segment, listing
    ''' several materials joined by multiSep and sorted by mySortSplit. Basic walls are searched
    ''' face by face for the face the boundary curve lies on, setting retFaceID. Other wall kinds
    ''' return a kind prefix with their Type Mark. For family instances other than columns, the
    ''' materials of faces touching the curve are used. retMats collects the Material objects found
    ''' along the way.
    ''' </summary>
    Public Shared Function wallMatfromRoomBoundary(bs As BoundarySegment, partouse As String, Optional ByRef retMats As List(Of Material) = Nothing, Optional ByVal multiSep As String = "/", Optional ByRef retFaceID As String = Nothing, Optional rmRef As Reference = Nothing) As String
        Dim doc As Document = MYactiveDoc.doc
        If rmRef IsNot Nothing Then
            Dim r As Room = rmRef.myGetElement(doc)
        End If
        Dim ownerElement As Element = bs.ElementId.myGetElement(doc)
        If ownerElement Is Nothing Then Return Nothing
        If retMats Is Nothing Then retMats = New List(Of Material)
        Dim rmLinkInst As RevitLinkInstance = rmRef.myGetLinkInstance

        ' The type test is an exact match on FamilyInstance; any other element that is not a Wall
        ' returns Nothing.
        If Not ownerElement.GetType.Equals(GetType(FamilyInstance)) Then
            Dim fi As Wall = TryCast(ownerElement, Wall)
            If fi Is Nothing Then
                Return Nothing
            End If
            ' Walls of length 1.0 or less (internal units) return Nothing; if reading the wall
            ' curve throws, thelength stays 0, with the same result.
            Dim minlength As Double = 1.0
            Dim thelength As Double = 0
            Try
                thelength = fi.myWallCurve.Length
            Catch ex As Exception
                If debugAr Then writelog(ex.Message, "", False, False, False, False, debugVerbose, False)
            End Try


            If thelength > minlength Then

                Dim kindOfWall As Autodesk.Revit.DB.WallKind = fi.WallType.Kind
                If kindOfWall.Equals(WallKind.Basic) Then

                    Try
                        Dim x As Integer = 0
                        ' Face indices 0 through 40 are tried, 41 attempts. An index past the
                        ' solid's face count makes getFaceByElement_and_FaceNo return Nothing and
                        ' isCurveOnFace return False, so the loop moves on.
                        While x <= 40
                            Dim faceList As New List(Of Face)
                            Dim f As Face = getFaceByElement_and_FaceNo(fi, x, Nothing, Nothing, faceList)


                            ' Identity means isCurveOnFace compares the boundary curve in its own
                            ' coordinates.
                            Dim trf As Transform = Transform.Identity
                            If isCurveOnFace(bs.GetCurve, f, trf) Then
                                Dim m As Material

                                ' faceList is filled only with the regions of a face that has
                                ' them, so an empty list means the face is read as a whole through
                                ' getFaceMats.
                                If faceList.Count = 0 Then
                                    Dim matidName As String = getFaceMats(fi, x, partouse, m, multiSep)
                                    If retMats IsNot Nothing Then retMats.Add(m)
                                    ' An empty parameter value does not end the search; the next
                                    ' face index is tried instead.
                                    If String.IsNullOrWhiteSpace(matidName) Then
                                        GoTo cont1
                                    Else
                                        retFaceID = buildIDstring(fi.Id, x, fi.Document)
                                        Return mySortSplit(matidName, multiSep)
                                    End If
                                Else
                                    Dim matIDNames As String = ""
                                    Dim tempCurve As Curve = bs.GetCurve
                                    Dim wallFaceID As String = ""
                                    Dim cnt As Integer = 0
                                    ' cnt is the region index, counted for every region whether or
                                    ' not it touches the curve, so the ID refers to positions in
                                    ' GetRegions.
                                    For Each f3 As Face In faceList
                                        If tempCurve IsNot Nothing Then
                                            If myExistsonLine(f3, tempCurve, trf) Then
                                                Dim m2 As Material = Nothing
                                                myFaceMaterial(f3, fi, m2)
                                                If retMats IsNot Nothing Then retMats.Add(m2)
                                                Dim mt As String = getMatParameter(m2, partouse, ",")
                                                matIDNames &= mt & multiSep
                                                ' Indices of touching regions are joined with "+",
                                                ' so regions 0 and 2 give "0+2" and the ID ends in
                                                ' "[0+2".
                                                wallFaceID &= cnt.ToString & "+"

                                            End If
                                        End If
                                        cnt += 1
                                    Next
                                    If Not String.IsNullOrWhiteSpace(wallFaceID) Then wallFaceID = trimEnd(wallFaceID, "+")
                                    ' Clears separators left by empty parameter values: trailing
                                    ' ones are trimmed, leading ones stripped and doubled ones
                                    ' collapsed, so with "/" the text "A//B/" becomes "A/B". Only
                                    ' a non-empty result is returned; otherwise the search goes
                                    ' on.
                                    If Not String.IsNullOrWhiteSpace(trimEnd(matIDNames, multiSep).TrimStart(multiSep).Replace(multiSep & multiSep, multiSep)) Then
                                        retFaceID = buildIDstring(fi.Id, x, fi.Document, , , , wallFaceID)
                                        Return mySortSplit(trimEnd(matIDNames, multiSep).TrimStart(multiSep).Replace(multiSep & multiSep, multiSep), multiSep)
                                    End If
                                End If
                            End If
cont1:
                            x += 1
                        End While
                        Return Nothing
                    Catch ex As Exception
                        If debugAr Then writelog(ex.Message, "", False, False, False, False, debugVerbose, False)
                    End Try
                    Return Nothing

                Else

                    ' Every wall kind other than Basic lands here.
                    If fi IsNot Nothing Then

                        transStart("NonBasicWall", False)

                        ' Walls other than basic ones report a prefix by kind, followed by GetSetParVal's
                        ' result for "Type Mark": "CW-" for curtain, "SW-" for stacked, "UW-" for
                        ' unknown.
                        Select Case fi.WallType.Kind

                            Case WallKind.Curtain
                                Return "CW-" & GetSetParVal(fi.WallType, "Type Mark", "NotSet", False, Nothing, False, Nothing, False, -1, , False, Nothing, False, False)
                            Case WallKind.Stacked
                                Return "SW-" & GetSetParVal(fi.WallType, "Type Mark", "NotSet", False, Nothing, False, Nothing, False, -1, , False, Nothing, False, False)
                            Case WallKind.Unknown
                                Return "UW-" & GetSetParVal(fi.WallType, "Type Mark", "NotSet", False, Nothing, False, Nothing, False, -1, , False, Nothing, False, False)
                            Case Else
                                transStop(False, False)
                                Return Nothing

                        End Select

                    End If
                    Return "Unknown"
                End If

            Else
                Return Nothing
            End If
        End If

        Dim fi2 As FamilyInstance = ownerElement
        Dim cat As String = fi2.Category.Name
        Dim forColumn As Boolean = True

        ' And binds tighter than Or, so this reads (Structural Columns And forColumn) Or (Columns
        ' And forColumn); with forColumn True, both column categories return Nothing.
        If cat = "Structural Columns" And forColumn Or cat = "Columns" And forColumn Then
            Return Nothing
        End If


        ' The first solid of the instance's geometry, as read for the active view by GetSolid.
        Dim sol1 As Solid = GetSolid(fi2)

        Dim faceList2 As New List(Of Face)
        Dim ViewDir As XYZ = MYactiveDoc.doc.ActiveView.ViewDirection
        For Each solidFace As Face In sol1.Faces
            Dim tempNorm As XYZ = solidFace.ComputeNormal(New UV)
            'Produced tempnorm values may be 1.0000 and - 1.0001 or any weird number close to 1, also 1 and - 1 due to some odd geometry. Always check both
            If FindDistance(tempNorm, ViewDir, False) = 0 Or FindDistance(tempNorm.Negate, ViewDir, False) = 0 Then
                Continue For
            End If
            If isCurveOnFace(bs.GetCurve(), solidFace) Then
                faceList2.Add(solidFace)
            End If
        Next
        Dim matid As String = ""
        Dim foundMaterials As New SortedList(Of String, Material)
        For Each faceElement As Face In faceList2
            Dim m As Material = Nothing
            myFaceMaterial(faceElement, ownerElement, m)
            ' Materials are kept unique by name; retMats and the text receive each name once.
            If Not foundMaterials.ContainsKey(m.Name) Then
                foundMaterials.Add(m.Name, m)
                retMats.Add(m)
                matid &= getMatParameter(m, partouse, ",") & multiSep
            End If
        Next
        'Removes last character if found
        Return mySortSplit(trimEnd(matid, multiSep), multiSep)
    End Function

    ''' <summary>
    ''' Returns the first Line in the element's geometry that carries a Reference, after the
    ''' geometry is moved by linkTrans (identity by default). With no Options given it reads the
    ''' geometry for the active view with references computed. Nothing comes back when no such line
    ''' exists.
    ''' </summary>
    Public Shared Function GetGridLine(e As Element, Optional opt As Options = Nothing, Optional linkTrans As Transform = Nothing) As Line
        If opt Is Nothing Then
            opt = New Options
            opt.View = MYactiveDoc.doc.ActiveView
            opt.ComputeReferences = True
        End If
        If linkTrans Is Nothing Then linkTrans = Transform.Identity
        Dim tempGelem As GeometryElement = e.get_Geometry(opt).GetTransformed(linkTrans)
        Dim tempLine As Line = Nothing
        Dim tempSolid As Solid = Nothing
        Dim tempGelemInst As GeometryInstance = Nothing
        Dim geoInstTrans As Transform = Transform.Identity
        For Each geoBaseObj As GeometryObject In tempGelem
            tempLine = TryCast(geoBaseObj, Line)
            If tempLine IsNot Nothing Then
                If tempLine.Reference IsNot Nothing Then Return tempLine
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns a solid with at least one face from the element's geometry. Rooms use ClosedShell.
    ''' With noZeroVols False the first solid with faces is taken; with it True, the first of those
    ''' with non-zero volume. Lines met before the loop stops go to lins. When no solid is found
    ''' among top-level objects, the symbol geometry of the last GeometryInstance seen is searched,
    ''' placed by its transform. vlineLoop and lins are replaced with new lists on each call.
    ''' </summary>
    Public Shared Function GetSolid(e As Element, Optional opt As Options = Nothing, Optional linkTrans As Transform = Nothing, Optional ByRef vlineLoop As List(Of Line) = Nothing,
                                    Optional noZeroVols As Boolean = False, Optional ByRef lins As List(Of Line) = Nothing) As Solid
        If opt Is Nothing Then
            opt = New Options
            opt.View = MYactiveDoc.doc.ActiveView
            opt.ComputeReferences = True
        End If
        If linkTrans Is Nothing Then linkTrans = Transform.Identity


        Dim tempGelem As GeometryElement = e.get_Geometry(opt)
        If tempGelem Is Nothing Then Return Nothing
        Dim tempRoom As Architecture.Room = TryCast(e, Architecture.Room)
        If tempRoom IsNot Nothing Then
            ' For a room, its ClosedShell replaces the geometry read with opt.
            tempGelem = tempRoom.ClosedShell
        End If
        ' linkTrans is applied before any search, so everything found, including the instance used
        ' for the symbol fallback, is in the linked position.
        tempGelem = tempGelem.GetTransformed(linkTrans)

        Dim tempSolid As Solid = Nothing
        Dim tempGelemInst As GeometryInstance = Nothing
        Dim geoInstTrans As Transform = Transform.Identity


        vlineLoop = New List(Of Line)

        Dim multipleLineLoop As New List(Of Solid)
        lins = New List(Of Line)
        For Each geoBaseObj As GeometryObject In tempGelem
            tempSolid = TryCast(geoBaseObj, Solid)
            If tempSolid IsNot Nothing AndAlso 0 < tempSolid.Faces.Size Then
                If noZeroVols Then
                    If tempSolid.Volume <> 0 Then
                        multipleLineLoop.Add(tempSolid)
                    End If
                Else
                    multipleLineLoop.Clear()
                    multipleLineLoop.Add(tempSolid)
                    Exit For
                End If
            End If

            Dim tempLine As Line = TryCast(geoBaseObj, Line)
            If tempLine IsNot Nothing Then
                lins.Add(tempLine)
            End If
            ' A later GeometryInstance replaces an earlier one, so the symbol fallback uses the
            ' last instance.
            If TypeOf geoBaseObj Is GeometryInstance Then tempGelemInst = TryCast(geoBaseObj, GeometryInstance)
        Next
        If multipleLineLoop.Count > 0 Then
            tempSolid = multipleLineLoop.First
        End If
        If tempSolid Is Nothing AndAlso tempGelemInst IsNot Nothing Then
            tempGelem = tempGelemInst.GetSymbolGeometry(tempGelemInst.Transform)
            geoInstTrans = tempGelemInst.Transform
            For Each geoBaseObj As GeometryObject In tempGelem
                tempSolid = TryCast(geoBaseObj, Solid)
                If tempSolid IsNot Nothing AndAlso 0 < tempSolid.Faces.Size Then
                    Exit For
                End If
            Next
        End If
        ' For a single-face solid, the vertical lines in the geometry are collected, and if
        ' exactly two share the greatest length they are closed into a four-line rectangle in
        ' vlineLoop.
        If Not tempSolid Is Nothing AndAlso tempSolid.Faces.Size = 1 Then
            For Each geoBaseObj As GeometryObject In tempGelem
                Dim tempLine As Line = TryCast(geoBaseObj, Line)
                If tempLine IsNot Nothing AndAlso tempLine.Direction.nearlyEquals(XYZ.BasisZ, 0.001, False, True) Then
                    vlineLoop.Add(tempLine)
                End If
            Next
            If Not vlineLoop Is Nothing AndAlso vlineLoop.Count > 0 Then
                Dim dis As Double = vlineLoop.First.Length
                For Each item As Line In vlineLoop
                    If item.Length > dis Then dis = item.Length
                Next
                Dim newlineloop As New List(Of Line)
                For Each item As Line In vlineLoop
                    ' Only lines matching the greatest length within 1E-8 are kept.
                    If nearlyEquals(item.Length, dis, 0.00000001) Then
                        newlineloop.Add(item)
                    End If
                Next
                If newlineloop.Count = 2 Then

                    Dim l1 As Line = newlineloop(0)
                    Dim l2 As Line = newlineloop(1)
                    Dim tempLineloop As New List(Of Line)

                    ' The side order depends on which end of l1 meets l2's start height. For l1
                    ' (0,0,0)-(0,0,10) and l2 (5,0,10)-(5,0,0) the loop is l1, (0,0,10)-(5,0,10),
                    ' l2, (5,0,0)-(0,0,0).
                    If nearlyEquals(l1.GetEndPoint(1).Z, l2.GetEndPoint(0).Z, 0.00000001) Then
                        tempLineloop.Add(l1)
                        tempLineloop.Add(Line.CreateBound(l1.GetEndPoint(1), l2.GetEndPoint(0)))
                        tempLineloop.Add(l2)
                        tempLineloop.Add(Line.CreateBound(l2.GetEndPoint(1), l1.GetEndPoint(0)))

                    Else
                        tempLineloop.Add(l2)
                        tempLineloop.Add(Line.CreateBound(l2.GetEndPoint(1), l1.GetEndPoint(0)))
                        tempLineloop.Add(l1)
                        tempLineloop.Add(Line.CreateBound(l1.GetEndPoint(1), l2.GetEndPoint(0)))

                    End If
                    vlineLoop = tempLineloop
                End If

            End If
        End If

        If Not tempSolid Is Nothing AndAlso tempSolid.Faces.Size > 0 Then
            Return tempSolid
        End If

        Return Nothing

    End Function
    ''' <summary>
    ''' Overload working on a given GeometryElement: returns the first solid with faces. Lines met
    ''' before it go to retLines, with their distinct endpoints (within 0.001) in retPnts. If lines
    ''' were found, six named point loops for a box are derived from the first three. Without a
    ''' solid, the last GeometryInstance's symbol geometry is searched, and its lines add only their
    ''' start points. The three output collections are created if missing and cleared at the start
    ''' of each call.
    ''' </summary>
    Public Shared Function GetSolid(geo As GeometryElement, Optional ByRef retLines As List(Of Line) = Nothing, Optional ByRef retPnts As List(Of XYZ) = Nothing, Optional ByRef retLoops As SortedList(Of String, List(Of XYZ)) = Nothing) As Solid

        If retLines Is Nothing Then retLines = New List(Of Line)
        If retPnts Is Nothing Then retPnts = New List(Of XYZ)
        If retLoops Is Nothing Then retLoops = New SortedList(Of String, List(Of XYZ))
        retLoops.Clear()
        retLines.Clear()
        retPnts.Clear()

        Dim solidgeometry As Solid = Nothing
        Dim geoElemInst As GeometryInstance = Nothing
        Dim geoInstTrans As Transform = Transform.Identity

        For Each geoBaseObj As GeometryObject In geo
            solidgeometry = TryCast(geoBaseObj, Solid)
            If solidgeometry IsNot Nothing AndAlso 0 < solidgeometry.Faces.Size Then
                Exit For
            End If
            Dim line As Line = TryCast(geoBaseObj, Line)
            If line IsNot Nothing Then
                retLines.Add(line)
                Dim pnt1 As XYZ = line.GetEndPoint(0)
                If Not retPnts.myContains(pnt1, 0.001) Then retPnts.Add(pnt1)
                pnt1 = line.GetEndPoint(1)
                If Not retPnts.myContains(pnt1, 0.001) Then retPnts.Add(pnt1)
            End If
            geoElemInst = TryCast(geoBaseObj, GeometryInstance)
        Next

        ' The box treats the first line as a vertical edge and the second and third as its two
        ' horizontal sides, so at least three lines are needed here.
        If retLines.Count > 0 Then
            Dim cl1 As Line = retLines(0)
            Dim cl2 As Line = retLines(1)
            Dim cl3 As Line = retLines(2)

            ' Top corners step back from the first line's end along the third and then the second
            ' line. For a first line ending at (0,0,3), a third line of length 5 along +X and a
            ' second of length 4 along +Y, they are (0,0,3), (-5,0,3), (-5,-4,3), (0,-4,3).
            Dim tpPT1 As XYZ = cl1.GetEndPoint(1)
            Dim tpPT2 As XYZ = tpPT1.Add(cl3.Direction.Negate.Multiply(cl3.Length))
            Dim tpPT3 As XYZ = tpPT2.Add(cl2.Direction.Negate.Multiply(cl2.Length))
            Dim tpPT4 As XYZ = tpPT3.Add(cl3.Direction.Multiply(cl3.Length))
            Dim topptlist As New List(Of XYZ)
            topptlist.Add(tpPT1)
            topptlist.Add(tpPT2)
            topptlist.Add(tpPT3)
            topptlist.Add(tpPT4)
            topptlist.Add(tpPT1)
            retLoops.Add("Top", topptlist)

            ' Bottom corners copy the top corners in X and Y at the first line's start height.
            Dim bmPT1 As XYZ = cl1.GetEndPoint(0)
            Dim bmPT2 As New XYZ(tpPT1.X, tpPT1.Y, bmPT1.Z)
            Dim bmPT3 As New XYZ(tpPT2.X, tpPT2.Y, bmPT1.Z)
            Dim bmPT4 As New XYZ(tpPT3.X, tpPT3.Y, bmPT1.Z)
            Dim bmPT5 As New XYZ(tpPT4.X, tpPT4.Y, bmPT1.Z)
            Dim botptlist As New List(Of XYZ)
            botptlist.Add(bmPT2)
            botptlist.Add(bmPT3)
            botptlist.Add(bmPT4)
            botptlist.Add(bmPT5)
            botptlist.Add(bmPT2)
            retLoops.Add("Bottom", botptlist)

            ' Each side loop pairs two bottom corners with the top corners above them and repeats
            ' its first point to close; the keys are labels only.
            Dim midSouth As New List(Of XYZ)
            midSouth.Add(bmPT2)
            midSouth.Add(bmPT3)
            midSouth.Add(tpPT2)
            midSouth.Add(tpPT1)
            midSouth.Add(bmPT2)
            retLoops.Add("South", midSouth)


            Dim midEast As New List(Of XYZ)
            midEast.Add(bmPT3)
            midEast.Add(bmPT4)
            midEast.Add(tpPT3)
            midEast.Add(tpPT2)
            midEast.Add(bmPT3)
            retLoops.Add("East", midEast)

            Dim midNorth As New List(Of XYZ)
            midNorth.Add(bmPT4)
            midNorth.Add(bmPT5)
            midNorth.Add(tpPT4)
            midNorth.Add(tpPT3)
            midNorth.Add(bmPT4)
            retLoops.Add("North", midNorth)

            Dim midwest As New List(Of XYZ)
            midwest.Add(bmPT5)
            midwest.Add(bmPT2)
            midwest.Add(tpPT1)
            midwest.Add(tpPT4)
            midwest.Add(bmPT5)
            retLoops.Add("West", midwest)

        End If

        If solidgeometry Is Nothing AndAlso geoElemInst IsNot Nothing Then
            geo = geoElemInst.GetSymbolGeometry(geoElemInst.Transform)
            geoInstTrans = geoElemInst.Transform
            For Each geoBaseObj As GeometryObject In geo
                solidgeometry = TryCast(geoBaseObj, Solid)
                If solidgeometry IsNot Nothing AndAlso 0 < solidgeometry.Faces.Size Then
                    Exit For
                End If
                Dim line As Line = TryCast(geoBaseObj, Line)
                If line IsNot Nothing Then
                    retLines.Add(line)
                    Dim pnt2 As XYZ = line.GetEndPoint(0)
                    If Not retPnts.myContains(pnt2, 0.001) Then retPnts.Add(pnt2)
                End If
            Next
        End If

        Return solidgeometry
    End Function
    ''' <summary>
    ''' Finds the face of the geometry nearest to pos and reports its material and face number. The
    ''' first face within tol of pos (1E-4 for planar faces, 0.1 for others) is returned at once:
    ''' for a split face, the region containing pos's projection, with id "x[i"; otherwise the face,
    ''' with id "x". If none qualifies, the nearest face seen, its number and its material are
    ''' returned. retmaterial must be a list, since results are added to it.
    ''' </summary>
    Public Shared Function matchFacefromGElemAndPoint(gelem As GeometryElement, pos As XYZ, ByRef retmaterial As List(Of Material), ByRef retdoc As Document, ByRef retfaceid As String) As Face
        Dim isFound As Face = Nothing
        Dim distance As Double = 999
        Dim isFoundNo As Integer = 0
        For Each geoBaseObj As GeometryObject In gelem
            If TypeOf geoBaseObj Is Solid OrElse TypeOf geoBaseObj Is GeometryInstance Then
                Dim solid1 As Solid = TryCast(geoBaseObj, Solid)
                If solid1 Is Nothing Then
                    Dim geoElemInst As GeometryInstance = TryCast(geoBaseObj, GeometryInstance)
                    Dim geo As GeometryElement = geoElemInst.GetSymbolGeometry
                    For Each geoBaseObj2 As GeometryObject In geo
                        solid1 = TryCast(geoBaseObj2, Solid)
                        Exit For
                    Next
                    If solid1 Is Nothing Then Continue For
                End If
                For x As Integer = 0 To solid1.Faces.Size - 1
                    Try
                        Dim f As Face = solid1.Faces(x)
                        If isFound Is Nothing Then isFound = f
                        Dim tol As Double = 0.0001
                        Dim tempTolDistance As Double = 0
                        ' The looser tolerance for non-planar faces is chosen from the type name.
                        If Not f.GetType.ToString.Contains("PlanarFace") Then
                            tol = 0.1
                        End If
                        ' Face.Project returns Nothing when pos projects outside the face; reading
                        ' XYZPoint then throws NullReferenceException, which is caught and the
                        ' face skipped.
                        tempTolDistance = f.Project(pos).XYZPoint.DistanceTo(pos)
                        If distance > tempTolDistance Then
                            distance = tempTolDistance
                            isFound = f
                            isFoundNo = x
                        End If
                        ' Within tolerance, a face with regions returns only a region that also
                        ' contains pos; if no region does, the search continues with the next
                        ' face.
                        If tempTolDistance < tol Then
                            If f.HasRegions Then
                                For i As Integer = 0 To f.GetRegions.Count - 1
                                    Dim regface As Face = f.GetRegions()(i)
                                    Try
                                        If Math.Abs(regface.Project(pos).XYZPoint.DistanceTo(pos)) < tol Then
                                            retmaterial.Add(retdoc.GetElement(regface.MaterialElementId))
                                            retfaceid = x.ToString & "[" & i.ToString
                                            Return regface
                                        End If
                                    Catch ex As NullReferenceException

                                    End Try
                                Next
                            Else
                                retmaterial.Add(retdoc.GetElement(f.MaterialElementId))
                                retfaceid = x.ToString
                                Return f
                            End If
                        End If
                    Catch ex As NullReferenceException

                    End Try

                Next
            End If
        Next
        ' No face within tolerance: the closest face found is returned with its number and
        ' material.
        retfaceid = isFoundNo.ToString
        If Not isFound Is Nothing AndAlso Not retmaterial Is Nothing Then
            retmaterial.Add(retdoc.GetElement(isFound.MaterialElementId))
        End If
        Return isFound
    End Function
    ''' <summary>
    ''' Returns every face whose normal at UV (0.5, 0.5) matches faceNorm within 0.001, with a split
    ''' face contributing its regions instead of itself. A face that throws NullReferenceException
    ''' is skipped.
    ''' </summary>
    Public Shared Function matchAllFacesfromSolidandFaceDirection(sol1 As Solid, faceNorm As XYZ) As List(Of Face)
        Dim retlist As New List(Of Face)
        For x As Integer = 0 To sol1.Faces.Size - 1
            Try
                Dim f As Face = sol1.Faces(x)
                Dim faceNorm2 As XYZ = f.ComputeNormal(New UV(0.5, 0.5))
                Debug.Print(strXYZ(faceNorm2, False, ",", False))
                If faceNorm.nearlyEquals(faceNorm2, 0.001, False, False) Then
                    If f.HasRegions Then
                        Dim regions As List(Of Face) = f.GetRegions
                        For Each f2 As Face In regions
                            retlist.Add(f2)
                        Next
                    Else
                        retlist.Add(f)
                    End If
                End If
            Catch ex As NullReferenceException

            End Try


        Next
        Return retlist
    End Function
    ''' <summary>
    ''' Returns the first face whose normal at UV (0.5, 0.5) matches faceNorm within 0.001, or
    ''' Nothing.
    ''' </summary>
    Public Shared Function matchFacefromSolidandFaceDirection(sol1 As Solid, faceNorm As XYZ) As Face
        For x As Integer = 0 To sol1.Faces.Size - 1
            Try
                Dim f As Face = sol1.Faces(x)
                Dim faceNorm2 As XYZ = f.ComputeNormal(New UV(0.5, 0.5))
                Debug.Print(strXYZ(faceNorm2, False, ",", False))
                If faceNorm.nearlyEquals(faceNorm2, 0.001, False, False) Then
                    Return f
                End If
            Catch ex As NullReferenceException

            End Try


        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds a face from a number string "face" or "face[region", for example "3" or "3[1",
    ''' indexing s.Faces of the first solid in the item's geometry. With a region part, the region
    ''' is returned for a split face, or the whole face when it is unsplit and the region is "0";
    ''' other numbers give Nothing. Without a region part the face is returned, and its regions, if
    ''' any, are added to retFaces. retFaceIDs receives the matching ID string, or "" on failure.
    ''' </summary>
    Public Shared Function getFaceByElement_and_FaceNo(item As Element, faceNo As String, Optional ByRef retFaceIDs As String = Nothing, Optional ref As Reference = Nothing, Optional ByRef retFaces As List(Of Face) = Nothing) As Face
        Dim opt As New Options
        opt.ComputeReferences = True
        opt.DetailLevel = ViewDetailLevel.Fine
        Dim facNumber() As String = faceNo.Split("[")
        Dim geo As GeometryElement = item.get_Geometry(opt)
        ' No geometry on the item: the element is looked up through ref.LinkedElementId in the
        ' item's document.
        If geo Is Nothing Then
            item = item.Document.GetElement(ref.LinkedElementId)
            geo = item.get_Geometry(opt)
            If geo Is Nothing Then Return Nothing
        End If
        For Each gObjSrc As GeometryObject In geo
            Dim s As Solid = TryCast(gObjSrc, Solid)
            If s Is Nothing Then
                Dim geo2 As GeometryElement = TryCast(gObjSrc, GeometryInstance).GetSymbolGeometry
                For Each go2 As GeometryObject In geo2
                    s = TryCast(go2, Solid)
                    Exit For
                Next
            End If
            If s IsNot Nothing Then
                Try
                    ' The text index converts implicitly to an Integer; an index out of range
                    ' throws and ends in the Catch with Nothing.
                    Dim f1 As Face = s.Faces(facNumber(0))
                    If facNumber.GetUpperBound(0) = 1 Then
                        If f1.HasRegions = True Then
                            Try
                                Dim f2 As Face = f1.GetRegions()(facNumber(1))
                                retFaceIDs = buildIDstring(item.Id, facNumber(0), item.Document, facNumber(1))
                                Return f2
                            Catch ex As Exception
                                If debugAr Then writelog(ex.Message, "", False, False, False, False, debugVerbose, False)
                                Return Nothing
                            End Try
                        End If
                        ' The text is compared with the number 0, so "0" selects the unsplit face
                        ' itself.
                        If facNumber(1) = 0 Then
                            retFaceIDs = buildIDstring(item.Id, facNumber(0), item.Document)
                            Return f1
                        Else
                            Return Nothing
                        End If
                    End If
                    If f1.HasRegions And Not retFaces Is Nothing Then
                        For Each f2 As Face In f1.GetRegions
                            retFaces.Add(f2)
                        Next
                    End If
                    retFaceIDs = buildIDstring(item.Id, facNumber(0), item.Document)

                    Return f1
                Catch ex As Exception
                    retFaceIDs = ""
                    If debugAr Then writelog(ex.Message, "", False, False, False, False, debugVerbose, False)
                    Return Nothing
                End Try
            End If
        Next
        retFaceIDs = ""
        Return Nothing
    End Function
    ''' <summary>
    ''' Like getFaceByElement_and_FaceNo but returns a list and accepts several regions joined by
    ''' "+", such as "3[0+2", which returns regions 0 and 2 of face 3 with the ID ending "[0+2".
    ''' Every solid in the geometry is visited, so the list can gather faces from several solids,
    ''' and retFaceIDs holds the last one written.
    ''' </summary>
    Public Shared Function getFacesByElement_and_FaceNo(item As Element, faceNo As String, Optional ByRef retFaceIDs As String = Nothing, Optional ref As Reference = Nothing, Optional ByRef retFaces As List(Of Face) = Nothing) As List(Of Face)
        Dim opt As New Options
        opt.ComputeReferences = True
        opt.DetailLevel = ViewDetailLevel.Fine
        Dim facNumber() As String = faceNo.Split("[")
        Dim geo As GeometryElement = item.get_Geometry(opt)
        If geo Is Nothing Then
            item = item.Document.GetElement(ref.LinkedElementId)
            geo = item.get_Geometry(opt)
            If geo Is Nothing Then Return Nothing
        End If
        Dim retlist As New List(Of Face)
        For Each gObjSrc As GeometryObject In geo
            Dim s As Solid = TryCast(gObjSrc, Solid)
            If s Is Nothing Then
                Dim geo2 As GeometryElement = TryCast(gObjSrc, GeometryInstance).GetSymbolGeometry
                For Each go2 As GeometryObject In geo2
                    s = TryCast(go2, Solid)
                    Exit For
                Next
            End If
            If s IsNot Nothing Then
                Try
                    Dim f1 As Face = s.Faces(facNumber(0))
                    If facNumber.GetUpperBound(0) = 1 Then
                        If f1.HasRegions = True Then
                            Try
                                If facNumber(1).Contains("+") Then
                                    Dim IDStringBuilder As String = ""
                                    Dim facNumbers As String() = facNumber(1).Split("+")
                                    For i = 0 To facNumbers.GetUpperBound(0)
                                        ' Region indices not below the region count are skipped,
                                        ' and the ID lists only the regions actually found.
                                        If f1.GetRegions.Count > facNumbers(i) Then
                                            Dim reg As Face = f1.GetRegions()(facNumbers(i))
                                            If reg IsNot Nothing Then
                                                retlist.Add(reg)
                                                If IDStringBuilder.Length > 0 Then IDStringBuilder &= "+"
                                                IDStringBuilder &= facNumbers(i)
                                            End If
                                        End If

                                    Next
                                    retFaceIDs = buildIDstring(item.Id, facNumber(0), item.Document, -1, , , IDStringBuilder)
                                Else

                                    Dim f2 As Face = f1.GetRegions()(facNumber(1))
                                    retFaceIDs = buildIDstring(item.Id, facNumber(0), item.Document, facNumber(1))

                                    retlist.Add(f2)
                                End If

                                Continue For
                            Catch ex As Exception
                                If debugAr Then writelog(ex.Message, "", False, False, False, False, debugVerbose, False)
                                Return Nothing
                            End Try
                        End If
                        ' A face without regions is returned whole when the region part is a "+"
                        ' list or "0".
                        If facNumber(1).Contains("+") OrElse facNumber(1) = 0 Then
                            retFaceIDs = buildIDstring(item.Id, facNumber(0), item.Document)

                            retlist.Add(f1)
                            Continue For
                        Else
                            Return Nothing
                        End If
                    End If
                    If f1.HasRegions And Not retFaces Is Nothing Then
                        For Each f2 As Face In f1.GetRegions
                            retFaces.Add(f2)
                        Next
                    End If
                    retFaceIDs = buildIDstring(item.Id, facNumber(0), item.Document)

                    retlist.Add(f1)
                Catch ex As Exception
                    If debugAr Then writelog(ex.Message, "", False, False, False, False, debugVerbose, False)
                    retFaceIDs = ""
                    Return Nothing
                End Try

            End If
        Next
        Return retlist
    End Function
    ''' <summary>
    ''' Returns the value of parameter parName (default "Mark") of the material on a face given as
    ''' "face" or "face[region". A named region uses that region's material. A face with regions and
    ''' no region part gives each region's value joined with matSplit, for example "A/B". An unsplit
    ''' face whose material id is invalid falls back to face 1, or to face 0 when face 0 was asked
    ''' for. Only the first solid with faces is read; retMaterial receives the material used.
    ''' </summary>
    Public Shared Function getFaceMats(item As Element, faceNo As String, Optional parName As String = "Mark", Optional ByRef retMaterial As Material = Nothing, Optional ByVal matSplit As String = "/") As String
        Dim opt As New Options
        Dim retString As String
        opt.ComputeReferences = True
        opt.DetailLevel = ViewDetailLevel.Fine
        Dim facNumber() As String = faceNo.Split("[")
        Dim geo As GeometryElement = item.get_Geometry(opt)
        If geo Is Nothing Then Return Nothing
        Dim tempMat As Material = Nothing
        For Each gObjSrc As GeometryObject In geo
            Dim s As Solid = TryCast(gObjSrc, Solid)
            If s Is Nothing Then
                Dim geo2 As GeometryElement = TryCast(gObjSrc, GeometryInstance).GetSymbolGeometry
                For Each go2 As GeometryObject In geo2
                    s = TryCast(go2, Solid)
                    Exit For
                Next
            End If
            If s Is Nothing Then Continue For
            If s.Faces.Size = 0 Then Continue For
            Dim f1 As Face = s.Faces(facNumber(0))
            If facNumber.GetUpperBound(0) = 1 Then
                If f1.HasRegions = True Then
                    Try
                        Dim f2 As Face = f1.GetRegions()(facNumber(1))
                        myFaceMaterial(f2, item, tempMat)
                    Catch ex As Exception
                        If debugAr Then writelog(ex.Message, "", False, False, False, False, debugVerbose, False)
                        Return Nothing
                    End Try

                Else
                    myFaceMaterial(f1, item, tempMat)
                End If

            Else
                If f1.HasRegions = True Then
                    For Each f2 As Face In f1.GetRegions
                        retMaterial = item.Document.GetElement(myFaceMaterial(f2, item))
                        ' retString starts as Nothing, which string concatenation treats as empty.
                        retString &= getMatParameter(retMaterial, parName, ",") & matSplit
                    Next
                    Return trimEnd(retString, matSplit)
                Else
                    If myFaceMaterial(f1, item, tempMat).Equals(ElementId.InvalidElementId) Then
                        If facNumber(0) = 0 Then
                            f1 = s.Faces(1)
                        Else
                            f1 = s.Faces(0)
                        End If
                        myFaceMaterial(f1, item, tempMat)
                    End If
                End If
            End If
            retMaterial = tempMat
            Return getMatParameter(retMaterial, parName, ",")


        Next
        Return retString
    End Function

    ''' <summary>
    ''' Reports whether two faces have the same edge structure and the same positions. Loop counts
    ''' and per-loop edge counts must match, then edge by edge the curve types must match. Arcs need
    ''' identical start points and centers, lines identical start points, both at exactly zero
    ''' distance. Ellipses and splines pass on type alone. Edges compared in a different order or
    ''' from a different starting edge give False.
    ''' </summary>
    Public Shared Function matchFaces(f1 As Face, f2 As Face) As Boolean
        Dim el1 As EdgeArrayArray = f1.EdgeLoops
        Dim el2 As EdgeArrayArray = f2.EdgeLoops
        If el1.Size <> el2.Size Then
            Return False
        End If
        For i As Integer = 0 To el1.Size - 1
            If el1(i).Size <> el2(i).Size Then
                Return False
            End If
        Next
        For i As Integer = 0 To el1.Size - 1
            For x As Integer = 0 To el1(i).Size - 1
                Dim e1 As Edge = el1(i)(x)
                Dim e2 As Edge = el2(i)(x)
                Dim c1 As Curve = e1.AsCurve
                Dim c2 As Curve = e2.AsCurve
                If Not c1.GetType.Equals(c2.GetType) Then
                    Return False
                End If
                Select Case c1.GetType
                    Case GetType(Arc)
                        Dim a1 As Arc = e1.AsCurve
                        Dim a2 As Arc = e2.AsCurve
                        Dim p1 As XYZ = a1.GetEndPoint(0)
                        Dim p2 As XYZ = a2.GetEndPoint(0)
                        If p1.DistanceTo(p2) <> 0 Then
                            Return False
                        End If
                        Dim p3 As XYZ = a1.Center
                        Dim p4 As XYZ = a2.Center
                        If p3.DistanceTo(p4) = 0 Then
                            ' Continue For applies to the inner For over edges, since Select Case
                            ' is not a loop.
                            Continue For
                        Else
                            Return False
                        End If
                    Case GetType(Ellipse)
                    Case GetType(HermiteSpline)
                    Case GetType(Line)
                        Dim l1 As Line = e1.AsCurve
                        Dim l2 As Line = e2.AsCurve
                        Dim p1 As XYZ = l1.GetEndPoint(0)
                        Dim p2 As XYZ = l2.GetEndPoint(0)
                        If p1.DistanceTo(p2) = 0 Then
                            Continue For
                        Else
                            Return False
                        End If
                    Case GetType(NurbSpline)
                End Select
            Next
        Next
        Return True
    End Function
    ''' <summary>
    ''' Tests a curve against the first exactly level line of an edge loop. Overlap, Subset and
    ''' Superset results count as on the face; any other result, or an exception such as no level
    ''' line being found, gives False. When t is given, the curve is moved by t's inverse into the
    ''' loop's coordinates first.
    ''' </summary>
    Public Shared Function isCurveOnFace(c As Curve, ea As EdgeArray, Optional t As Transform = Nothing) As Boolean
        Try
            Dim theLine As Line = getHorizontalFaceEdge(ea)
            If t IsNot Nothing Then
                c = c.CreateTransformed(t.Inverse)
            End If

            Dim r As SetComparisonResult = theLine.Intersect(c)
            Select Case r
                Case SetComparisonResult.Disjoint : Return False
                Case SetComparisonResult.Overlap : Return True
                Case SetComparisonResult.Subset : Return True
                Case SetComparisonResult.Superset : Return True
                Case Else : Return False
            End Select
        Catch ex As Exception
            If debugAr Then writelog(ex.Message, "", False, False, False, False, debugVerbose, False)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Tests a curve against a face with Face.Intersect: Overlap, Subset and Superset count as on
    ''' the face, anything else or an exception gives False. When t is given, the curve is first
    ''' moved by t's inverse.
    ''' </summary>
    Public Shared Function isCurveOnFace(c As Curve, f As Face, Optional t As Transform = Nothing) As Boolean
        Try
            If t IsNot Nothing Then
                c = c.CreateTransformed(t.Inverse)
            End If

            Dim r As SetComparisonResult = f.Intersect(c)
            Select Case r
                Case SetComparisonResult.Overlap : Return True
                    '[SetComparisonResult.Subset]: The first set is a subset of the second set.
                Case SetComparisonResult.Subset : Return True
                    '[SetComparisonResult.Superset]: The first set is a superset of the second set.
                Case SetComparisonResult.Superset : Return True
                Case Else : Return False
            End Select
        Catch ex As Exception
            If debugAr Then writelog(ex.Message, "", False, False, False, False, debugVerbose, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the lowest edge whose endpoints share Z within tol (0 by default), judged by the
    ''' start point's Z. Lines, arcs, ellipses and both spline types are considered; other curve
    ''' types are ignored. For a face with level edges at Z 0 and Z 10 the Z 0 edge wins, and on
    ''' ties the first found is kept. If nothing qualifies and tol is under 0.1, the search is
    ''' repeated once with tol 0.1.
    ''' </summary>
    Public Shared Function bottomEdgeofFaceAsCurve(face As Face, Optional tol As Double = 0) As Curve
        If face Is Nothing Then Return Nothing
        Dim theEdgeArrayArray As EdgeArrayArray = face.EdgeLoops
        ' The starting value 1000000 means an edge at or above that height is never chosen.
        Dim lowestZ As Double = 1000000
        Dim lowestCurve As Curve
        For x = 0 To theEdgeArrayArray.Size - 1
            For y = 0 To theEdgeArrayArray(x).Size - 1
                Dim edge As Edge = theEdgeArrayArray(x)(y)
                Dim t As System.Type = edge.AsCurve.GetType
                If t = GetType(Line) Then
                    Dim theLine As Line = TryCast(edge.AsCurve, Line)
                    Dim p1 As XYZ = theLine.GetEndPoint(0)
                    If nearlyEquals(theLine.GetEndPoint(0).Z, theLine.GetEndPoint(1).Z, tol) Then
                        If theLine.GetEndPoint(0).Z < lowestZ Then
                            lowestCurve = edge.AsCurve
                            lowestZ = theLine.GetEndPoint(0).Z
                        End If
                    End If
                ElseIf t = GetType(Arc) Then
                    Dim arc1 As Arc = TryCast(edge.AsCurve, Arc)
                    Dim p1 As XYZ = arc1.GetEndPoint(0)
                    If nearlyEquals(arc1.GetEndPoint(0).Z, arc1.GetEndPoint(1).Z, tol) Then
                        If arc1.GetEndPoint(0).Z < lowestZ Then
                            lowestCurve = edge.AsCurve
                            lowestZ = arc1.GetEndPoint(0).Z
                        End If
                    End If
                ElseIf t = GetType(Ellipse) Then
                    Dim ell As Ellipse = TryCast(edge.AsCurve, Ellipse)
                    Dim p1 As XYZ = ell.GetEndPoint(0)
                    If nearlyEquals(ell.GetEndPoint(0).Z, ell.GetEndPoint(1).Z, tol) Then
                        If ell.GetEndPoint(0).Z < lowestZ Then
                            lowestCurve = edge.AsCurve
                            lowestZ = ell.GetEndPoint(0).Z
                        End If
                    End If
                ElseIf t = GetType(HermiteSpline) Then
                    Dim spl As HermiteSpline = TryCast(edge.AsCurve, HermiteSpline)
                    Dim p1 As XYZ = spl.GetEndPoint(0)
                    If nearlyEquals(spl.GetEndPoint(0).Z, spl.GetEndPoint(1).Z, tol) Then
                        If spl.GetEndPoint(0).Z < lowestZ Then
                            lowestCurve = edge.AsCurve
                            lowestZ = spl.GetEndPoint(0).Z
                        End If
                    End If
                ElseIf t = GetType(NurbSpline) Then
                    Dim nur As NurbSpline = TryCast(edge.AsCurve, NurbSpline)
                    Dim p1 As XYZ = nur.GetEndPoint(0)
                    If nearlyEquals(nur.GetEndPoint(0).Z, nur.GetEndPoint(1).Z, tol) Then
                        If nur.GetEndPoint(0).Z < lowestZ Then
                            lowestCurve = edge.AsCurve
                            lowestZ = nur.GetEndPoint(0).Z
                        End If
                    End If
                End If
            Next
        Next
        ' The retry runs with tol 0.1, so it cannot recurse again.
        If lowestCurve Is Nothing AndAlso tol < 0.1 Then
            Return bottomEdgeofFaceAsCurve(face, 0.1)
        Else
            Return lowestCurve
        End If

    End Function
    ''' <summary>
    ''' Mirror of bottomEdgeofFaceAsCurve that returns the highest edge whose endpoints share Z
    ''' within 1E-8, judged by the start point's Z; there is no retry with a looser tolerance, so a
    ''' face with no level edge gives Nothing.
    ''' </summary>
    Public Shared Function topEdgeofFaceAsCurve(face As Face) As Curve
        If face Is Nothing Then Return Nothing
        Dim theEdgeArrayArray As EdgeArrayArray = face.EdgeLoops
        Dim lowestZ As Double = -1000000
        Dim lowestCurve As Curve
        For x = 0 To theEdgeArrayArray.Size - 1
            For y = 0 To theEdgeArrayArray(x).Size - 1
                Dim edge As Edge = theEdgeArrayArray(x)(y)
                Dim t As System.Type = edge.AsCurve.GetType
                If t = GetType(Line) Then
                    Dim theLine As Line = TryCast(edge.AsCurve, Line)
                    Dim p1 As XYZ = theLine.GetEndPoint(0)
                    If nearlyEquals(theLine.GetEndPoint(0).Z, theLine.GetEndPoint(1).Z, 0.00000001) Then
                        If theLine.GetEndPoint(0).Z > lowestZ Then
                            lowestCurve = edge.AsCurve
                            lowestZ = theLine.GetEndPoint(0).Z
                        End If
                    End If
                ElseIf t = GetType(Arc) Then
                    Dim arc1 As Arc = TryCast(edge.AsCurve, Arc)
                    Dim p1 As XYZ = arc1.GetEndPoint(0)
                    If nearlyEquals(arc1.GetEndPoint(0).Z, arc1.GetEndPoint(1).Z, 0.00000001) Then
                        If arc1.GetEndPoint(0).Z > lowestZ Then
                            lowestCurve = edge.AsCurve
                            lowestZ = arc1.GetEndPoint(0).Z
                        End If
                    End If
                ElseIf t = GetType(Ellipse) Then
                    Dim ell As Ellipse = TryCast(edge.AsCurve, Ellipse)
                    Dim p1 As XYZ = ell.GetEndPoint(0)
                    If nearlyEquals(ell.GetEndPoint(0).Z, ell.GetEndPoint(1).Z, 0.00000001) Then
                        If ell.GetEndPoint(0).Z > lowestZ Then
                            lowestCurve = edge.AsCurve
                            lowestZ = ell.GetEndPoint(0).Z
                        End If
                    End If
                ElseIf t = GetType(HermiteSpline) Then
                    Dim spl As HermiteSpline = TryCast(edge.AsCurve, HermiteSpline)
                    Dim p1 As XYZ = spl.GetEndPoint(0)
                    If nearlyEquals(spl.GetEndPoint(0).Z, spl.GetEndPoint(1).Z, 0.00000001) Then
                        If spl.GetEndPoint(0).Z > lowestZ Then
                            lowestCurve = edge.AsCurve
                            lowestZ = spl.GetEndPoint(0).Z
                        End If
                    End If
                ElseIf t = GetType(NurbSpline) Then
                    Dim nur As NurbSpline = TryCast(edge.AsCurve, NurbSpline)
                    Dim p1 As XYZ = nur.GetEndPoint(0)
                    If nearlyEquals(nur.GetEndPoint(0).Z, nur.GetEndPoint(1).Z, 0.00000001) Then
                        If nur.GetEndPoint(0).Z > lowestZ Then
                            lowestCurve = edge.AsCurve
                            lowestZ = nur.GetEndPoint(0).Z
                        End If
                    End If
                End If
            Next
        Next
        Return lowestCurve

    End Function
End Class
