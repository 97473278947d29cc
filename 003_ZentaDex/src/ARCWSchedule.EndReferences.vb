' Finds a pair of references marking the two ends of a wall so a dimension can be placed, inside
' the ARCWSchedule external command. In section or elevation views it works by trial: it creates a
' temporary dimension for each candidate face-index pair in its own transaction and keeps the pair
' whose value matches the wall length. In plan views it works on curtain walls. There it gathers
' the mullions or panels cut by the view's cut plane, measures their across-wall faces from the
' wall start, and returns the nearest and farthest faces. Both routines apply a link transform so
' that linked geometry is compared in host coordinates.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.ApplicationServices
Imports System.Net.Mail

Partial Public Class ARCWSchedule
    Implements IExternalCommand

    ''' <summary>
    ''' Tries face-index pairs through getEndRefs until a trial dimension matches the wall length
    ''' within 0.01 ft. The trial dimension runs along the wall line, offset by -dimOffset and moved
    ''' by linkTrans. If no pair matches, it falls back to the pair whose positive value came
    ''' closest. Trial dimensions are rolled back or deleted with myDelete.
    ''' </summary>
    Public Shared Function getEndRefsForElevAcrossDims(w As Wall, ref As Reference, dimOffset As Double, linkTrans As Transform, vs As ViewSection, dimType As DimensionType, offsetSmallDim As Double, minimumOffsetDimsUp As Double) As List(Of Reference)
        Dim refList As List(Of Reference)
        Dim faceIndices(1) As Integer
        Dim wallLength As Double = w.myWallCurveAsLine(0, False).Length
        Dim elevIndexes(1) As Integer
        Dim minDiff As Double = 999
        Dim found As Boolean = False
        ' Candidate pairs are (i, i+2) for i from 1 to 100, with (3, 5) tried first in place of
        ' (0, 2). The loop only stops early on a match.
        For i As Integer = 0 To 100
            faceIndices(0) = i
            faceIndices(1) = i + 2
            If i = 0 Then
                faceIndices(0) = 3
                faceIndices(1) = 5
            End If
            refList = getEndRefs(ref, w, faceIndices)
            ' Each trial gets its own transaction, so the dimension can be created, its value read
            ' and the whole thing rolled back for non-matching pairs.
            Dim tran As New Transaction(vs.Document, "ChkDim")
            tran.Start()
            Dim newDim As Dimension = dims.CreateDimensionElement(vs, w.myWallCurveAsLine(-dimOffset, False).CreateTransformed(linkTrans), refList.myRefListasArray(), dimType, CBool(offsetSmallDim <> 0), CBool(minimumOffsetDimsUp <> 0), False)
            ' A dimension that cannot be created means this pair gives no usable end references.
            If newDim Is Nothing Then
                tran.RollBack()
                Continue For
            End If
            Dim dimVal As Double = newDim.Value.Value
            If dimVal <= 0 Then
                tran.RollBack()
                Continue For
            End If
            ' Keeps the pair with the smallest gap to the wall length, and ties within 1e-8 go to
            ' the later pair. For example, with a 20 ft wall a trial of 19.5 leaves a gap of 0.5,
            ' which replaces the starting 999.
            If myLessThanEqualTo(wallLength - Math.Abs(dimVal), minDiff, 0.00000001) Then
                elevIndexes(0) = faceIndices(0)
                elevIndexes(1) = faceIndices(1)
                minDiff = wallLength - Math.Abs(newDim.Value.Value)
            End If
            ' A value within 0.01 of the wall length counts as a match, for example 20.004 against
            ' 20.
            If myNearlyEquals(dimVal, wallLength, 0.01) Then
                found = True
                tran.Commit()
                ' Committing regenerates the document, so the value is read again. If it has
                ' drifted by more than 0.001 from the reading inside the transaction, the pair is
                ' rejected and the search goes on.
                If Not myNearlyEquals(dimVal, newDim.Value.Value, 0.001) Then
                    newDim.myDelete()
                    found = False
                    Continue For
                End If
                found = True
                newDim.myDelete()
                Exit For
            End If
            tran.RollBack()
        Next
        ' Logs the last pair tried, which is the matching pair when the loop exits early.
        If Command.debugAr Then Utils.writelog("Endrefsfor plan: " & faceIndices(0) & ", " & faceIndices(1), "", False, False, False, False, False, False)
        ' With no match, the references are rebuilt from the closest pair. If no trial gave a
        ' positive value, elevIndexes is still (0, 0).
        If Not found Then
            refList = getEndRefs(ref, w, elevIndexes)
        End If

        Return refList
    End Function


    ''' <summary>
    ''' Returns the two outermost across-wall faces of those curtain-grid mullions or panels that
    ''' are cut by the plan's cut plane, for use as an overall dimension. Without a plan view it
    ''' shows a message and returns Nothing.
    ''' </summary>
    Public Shared Function altGetEndRefsPlan(w As Wall, p As ViewPlan, dimType As DimensionType, ref As Reference) As List(Of Reference)
        If p Is Nothing Then
            MsgBox("This command only works in plan views")
            Return Nothing
        End If
        Dim indexHeightOfCutPlaneAboveLevelOfView_Feet As Double = myGetPlanCutPlane(p)
        Dim cg As CurtainGrid = w.CurtainGrid
        ' Geometry from a linked model is moved into host coordinates by the link instance's total
        ' transform. For host elements the identity leaves points unchanged.
        Dim tHostFromLink = Transform.Identity
        Dim linkIns = myGetLinkInstance(ref)
        If linkIns IsNot Nothing Then
            tHostFromLink = linkIns.GetTotalTransform
        End If
        Dim mIDs As List(Of ElementId) = cg.GetMullionIds
        Dim pIDs As List(Of ElementId) = cg.GetPanelIds
        Dim idsGetypes As List(Of ElementId) = Nothing
        ' Mullions are used whenever the grid has any, and panels stand in only for grids without
        ' mullions.
        If mIDs.Count = 0 Then idsGetypes = pIDs Else idsGetypes = mIDs
        ' When the chosen id list is empty this block is skipped and the function ends without a
        ' Return, so the caller gets Nothing rather than an empty list.
        If idsGetypes.Count > 0 Then
            Dim idsGetypesThatSpan = New List(Of ElementId)
            For Each idGetype As ElementId In idsGetypes
                Dim elemGetype As Element = myGetElement(idGetype, w.Document)
                Dim getype As Mullion = TryCast(elemGetype, Mullion)
                Dim pGetype As Panel = Nothing
                If getype Is Nothing Then pGetype = TryCast(elemGetype, Panel)
                If getype IsNot Nothing Then
                    If getype.LocationCurve IsNot Nothing Then
                        Dim cg_line_tr As Line = getype.LocationCurve.CreateTransformed(tHostFromLink)
                        If cg_line_tr IsNot Nothing Then
                            ' Only vertical mullions are kept, and only if their location line
                            ' spans the cut height.
                            If cg_line_tr.Direction.IsAlmostEqualTo(XYZ.BasisZ, 0.001) Then
                                If cg_line_tr.myVerticalLineSpansRL(indexHeightOfCutPlaneAboveLevelOfView_Feet) Then idsGetypesThatSpan.Add(idGetype)
                            End If
                        End If
                    End If
                ElseIf pGetype IsNot Nothing Then
                    Dim bb As BoundingBoxXYZ = pGetype.get_BoundingBox(Nothing)
                    If bb IsNot Nothing Then
                        Dim bbMinTr As XYZ = tHostFromLink.OfPoint(bb.Min)
                        Dim bbMaxTr As XYZ = tHostFromLink.OfPoint(bb.Max)
                        ' A panel is tested with a vertical line rising from its bounding-box
                        ' minimum by the box height, so it is kept when that Z range spans the cut
                        ' plane.
                        Dim panelLine As Line = mycreateline(bbMinTr, bbMinTr.Add(New XYZ(0, 0, bbMaxTr.Z - bbMinTr.Z)))
                        If panelLine IsNot Nothing Then
                            If panelLine.myVerticalLineSpansRL(indexHeightOfCutPlaneAboveLevelOfView_Feet) Then idsGetypesThatSpan.Add(idGetype)
                        End If
                    End If
                End If
            Next
            ' Every panel is checked again by Z range alone, so in a grid without mullions an id
            ' can be added twice. Its distances are then checked with myContainsDist before
            ' anything is added to the combined list.
            For Each pCgId As ElementId In cg.GetPanelIds
                Dim pGetype As Panel = TryCast(myGetElement(pCgId, w.Document), Panel)
                If pGetype IsNot Nothing Then
                    Dim bb As BoundingBoxXYZ = pGetype.get_BoundingBox(Nothing)
                    If bb IsNot Nothing Then
                        Dim pMaxTr = tHostFromLink.OfPoint(bb.Max)
                        Dim pMinTr = tHostFromLink.OfPoint(bb.Min)
                        If (indexHeightOfCutPlaneAboveLevelOfView_Feet <= pMaxTr.Z) And (indexHeightOfCutPlaneAboveLevelOfView_Feet >= pMinTr.Z) Then idsGetypesThatSpan.Add(pCgId)
                    End If
                End If
            Next
            ' ComputeReferences makes the faces carry references a dimension can attach to. The
            ' active view is used, and geometry not visible in it is included.
            Dim opts As Options = MYactiveApp.app.Create.NewGeometryOptions()
            opts.ComputeReferences = True
            opts.View = Utils.setActiveView(Nothing, Nothing)
            opts.IncludeNonVisibleObjects = True
            Dim refList As New List(Of Reference)
            Dim wPt As XYZ = tHostFromLink.OfPoint(w.myWallCurveAsLine(0, False).GetEndPoint(0))
            Dim myMullionDimClasses As New List(Of myMullionDimClass)
            Dim wDir As XYZ = w.myWallCurveAsLine(0, False).CreateTransformed(tHostFromLink).Direction
            For Each idst As ElementId In idsGetypesThatSpan
                Dim getype As FamilyInstance = TryCast(myGetElement(idst, w.Document), FamilyInstance)
                Dim faces As SortedList(Of Integer, Face) = faceUtils.GetFaces(faceUtils.GetSolid(getype, opts, tHostFromLink))
                Dim facesDict As New SortedList(Of Double, Face)
                Dim myMullionDimClasses_ForThisType As New List(Of myMullionDimClass)
                If faces Is Nothing Then
                    Continue For
                End If
                For Each f As Face In faces.Values
                    Dim pF As PlanarFace = TryCast(f, PlanarFace)
                    If pF IsNot Nothing Then
                        ' Only planar faces whose normal is parallel to the wall direction are used, i.e.
                        ' faces across the wall run, measured from the wall start point.
                        If pF.FaceNormal.IsAlmostEqualTo(wDir, 0.001) OrElse pF.FaceNormal.IsAlmostEqualTo(wDir.Negate(), 0.001) Then
                            ' The absolute distance from the wall start point to the face plane
                            ' gives the face's position along the wall.
                            Dim d As Double = Math.Abs(XYZMath.SignedPointDistanceToPlane(wPt, pF))
                            If Not facesDict.myNearlyContainsKey(d, 0.001) Then facesDict.Add(d, pF)
                            If Not myMullionDimClass.myContainsDist(myMullionDimClasses_ForThisType, d) Then
                                Dim myMullionDim As New myMullionDimClass With {.Dist = d, .Face = pF, .FamInst = getype, .RevLinkIns = linkIns, .Ref = f.Reference}
                                myMullionDimClasses_ForThisType.Add(myMullionDim)
                            End If
                        End If
                    End If
                Next
                ' Sorted by distance, First and Last are this type's outermost faces. A
                ' type needs two distinct distances to add anything.
                myMullionDimClasses_ForThisType.Sort(New myMullionDimClassDistSorter)
                If myMullionDimClasses_ForThisType.Count > 1 Then
                    If Not myMullionDimClass.myContainsDist(myMullionDimClasses, myMullionDimClasses_ForThisType.First.Dist) Then myMullionDimClasses.Add(myMullionDimClasses_ForThisType.First)
                    If Not myMullionDimClass.myContainsDist(myMullionDimClasses, myMullionDimClasses_ForThisType.Last.Dist) Then myMullionDimClasses.Add(myMullionDimClasses_ForThisType.Last)
                End If
            Next
            ' Example: faces at 0.0 and 0.25 ft on the first mullion and at 9.75 and 10.0 ft on
            ' the last give end references at 0.0 and 10.0, which is a 10 ft dimension.
            myMullionDimClasses.Sort(New myMullionDimClassDistSorter)
            Dim endRefsForDim As New List(Of Reference)
            ' With fewer than two distinct distances the returned list is empty.
            If myMullionDimClasses IsNot Nothing AndAlso myMullionDimClasses.Count >= 2 Then
                endRefsForDim.Add(myMullionDimClasses.First.dimRef)
                endRefsForDim.Add(myMullionDimClasses.Last.dimRef)
            End If
            Return endRefsForDim
        End If
    End Function

End Class
