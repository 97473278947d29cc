Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.Attributes


Imports System.Collections.Generic



Partial Public Class ARCWSchedule
    Implements IExternalCommand


    Public Shared Function dimCWinElevVert(Optional ByVal w As Wall = Nothing, Optional ByVal v As View = Nothing, Optional ByVal dimCL As Boolean = True, Optional ByVal dimFac As Boolean = True,
                                            Optional ByVal dimOverall As Boolean = True, Optional ByVal dimSpace As Double = 2.0, Optional ByVal dimTypeName As String = Nothing,
                                          Optional ByVal offsetSmallDim As Boolean = True, Optional ByVal minimumOffsetDimsUp As Boolean = True, Optional ByRef log As String = "", Optional ByVal ref As Reference = Nothing) As List(Of Dimension)
        ' in a vertical elevation dim a curtain wall ; note this  will not work for skylight walls in a vertical elevation or building section
        If w Is Nothing Then w = CType(Utils.pickAnElement("Pick a wall", New WallSelectionFilter), Wall)
        ' Walls that are not curtain walls return Nothing, not an empty list.
        If myWallKind(w) <> DB.WallKind.Curtain Then Return Nothing
        If v Is Nothing Then v = Utils.setActiveView(Nothing, Nothing)
        Dim vs As ViewSection = TryCast(v, ViewSection)
        If vs Is Nothing Then
            MsgBox("This command only works in elevation views")
            Return Nothing
        End If
        ' First throws if no linear dimension type is returned for dimTypeName.
        Dim dimtype As DimensionType = Utils.getDimStyles(DimensionStyleType.Linear, v.Document, dimTypeName).First
        ' This is half the wall location line length, for example 10 for a 20 ft wall.
        Dim minimumoffsetfordim As Double = (w.myWallCurveAsLine(0, False).Length) / 2
        Dim dimoffset As Double = dimSpace
        Dim dimlist As New List(Of Dimension)
        Dim linktrans As Transform = Transform.Identity
        ' For a wall in a link, points are moved by the link transform and elements are read from
        ' the link document.
        Dim li As RevitLinkInstance = myGetLinkInstance(ref)
        If li IsNot Nothing Then linktrans = li.GetTotalTransform
        Dim doc As Document = MYactiveDoc.doc
        If li IsNot Nothing Then doc = li.GetLinkDocument
        Dim cg As CurtainGrid = w.CurtainGrid
        Dim leftwallpttmp As XYZ = w.myWallCurveAsLine(0, False).CreateTransformed(linktrans).GetEndPoint(0)
        Dim rightwallpttmp As XYZ = w.myWallCurveAsLine(0, False).CreateTransformed(linktrans).GetEndPoint(1)
        ' When the vector from the start point to the end point is parallel to the view's right
        ' direction, the start lies to the right. In that case the end point becomes the left
        ' point.
        If (leftwallpttmp.Subtract(rightwallpttmp).Normalize.nearlyequals(v.RightDirection, 0.001R, False, False, -1) = True) Then
            leftwallpttmp = rightwallpttmp
        End If
        Dim rightwallpt As XYZ = leftwallpttmp.Add(XYZ.BasisZ.Multiply(5)) ' ensures complete selection bounding box selects all glass walls
        Dim leftrightline As Line = Line.CreateBound(leftwallpttmp, rightwallpt)
        ' dim to the mullions at the wall ends
        Dim wbb As BoundingBoxXYZ = w.BoundingBox(vs)
        Dim refs As Generic.List(Of Reference) = New Generic.List(Of Reference)
        mySetZ(leftwallpttmp, linktrans.OfPoint(wbb.Min).Z).Add(v.RightDirection.Multiply(minimumoffsetfordim))
        mySetZ(rightwallpt, linktrans.OfPoint(wbb.Max).Z).Add(v.RightDirection.Multiply(minimumoffsetfordim))
        Dim wallcgmullions As New Generic.List(Of Mullion)

        Dim walllines As New List(Of ElementId)
        For Each id As ElementId In cg.GetMullionIds
            Dim m As Mullion = TryCast(myGetElement(id, doc), Autodesk.Revit.DB.Mullion)
            If m.LocationCurve IsNot Nothing Then
                Dim mline As Line = TryCast(m.LocationCurve.CreateTransformed(linktrans), Line)
                ' Only mullions whose location line has a Z direction within 1e-8 of zero are
                ' collected.
                If mline IsNot Nothing AndAlso nearlyequals(mline.Direction.Z, 0, 0.00000001) Then
                    wallcgmullions.Add(m)
                    walllines.Add(id) ' these are the ids for the horiz. lines in the wall equivalent to vert mullions
                End If
            End If
        Next


        For Each id As ElementId In DirectCast(cg.GetPanelIds, Generic.List(Of ElementId))
            Dim p As Element = myGetElement(id, w.Document)
            walllines.Add(id)
        Next

        Dim mmd As List(Of myMullionDimClass) = getMMD(walllines, w, leftwallpttmp, linktrans, li, True, vs)
        ' After sorting, the first and last entries are taken as the references at the two wall
        ' ends.
        mmd.Sort(New myMullionDimClassRLSorter) ' get the ends of the walls in the plane
        refs.Clear()
        If mmd IsNot Nothing AndAlso mmd.Count > 0 Then
            refs.Add(mmd.First.dimRef)
            refs.Add(mmd.Last.dimRef)
            ' test to make sure the above Refs represent the Wall ends; sometimes Panels/Mullions can be out in 3D space
            ' so use the method of dimming to all the mullions/panels and see if it equals the Wall width; if so use the above
            ' or restrict the mmd to the ends of the wall and use that method
            Dim wWidth As Double = w.Parameter(BuiltInParameter.WALL_ATTR_WIDTH_PARAM).AsDouble
            Dim ptstemp As XYZ = leftwallpttmp.Subtract(v.RightDirection.Multiply(dimoffset))
            Dim ptetemp As XYZ = rightwallpt.Subtract(v.RightDirection.Multiply(dimoffset))
            Dim templine As Line = Line.CreateBound(ptstemp, ptetemp)
            ' This temporary two-reference dimension is only measured, then deleted. Its Value is
            ' read as one length, which relies on a single-segment string.
            Dim dimEnds As Dimension = dims.CreateDimensionElement(vs, templine, myRefListasArray(refs), dimtype, offsetSmallDim, minimumOffsetDimsUp, False)
            If dimEnds IsNot Nothing Then
            Dim wallends As Double? = dimEnds.Value
            ' The end references are kept when the test length is within 0.01 of
            ' WALL_ATTR_WIDTH_PARAM, or when the wall has no sketch. Otherwise they are cleared,
            ' so the later strings use only the component references and the overall dimension is
            ' skipped.
            If Not (myNearlyEquals(Math.Abs(wWidth - wallends.Value), 0, 0.01) OrElse w.SketchId.Equals(ElementId.InvalidElementId)) Then
                refs.Clear() ' non-rectangular wall; if system wall reset refs; otherwise leave the refs at the face refs
            End If
            myDelete(dimEnds) ' cleanup
            End If
        End If
        Dim mullionList As List(Of ElementId) = DirectCast(cg.GetMullionIds, Generic.List(Of ElementId))
        Dim panels As List(Of ElementId) = DirectCast(cg.GetPanelIds, Generic.List(Of ElementId))
        Dim walllineorpaneldims As List(Of ElementId) = Nothing
        ' With no mullions in the grid, panel ids supply the references instead.
        If mullionList.Count = 0 Then
            walllineorpaneldims = panels
        Else
            walllineorpaneldims = mullionList
        End If

        Dim refspecified As Boolean = False
        If dimFac = True And walllineorpaneldims.Count > 0 Then
            ' make the vertical curtain grid lines dimensions
            ' the offset to the vertical lines are always @ 2' 
            ' transaction not required here as assumed from create wall dim logic
            Dim mmdList As List(Of myMullionDimClass) = getMMD(walllineorpaneldims, w, leftwallpttmp, linktrans, li, True, vs)
            Dim refmullionList As New List(Of Reference)
            For Each m As myMullionDimClass In mmdList
                refmullionList.Add(m.dimRef)
            Next

            ' note transaction not required to create and then delete temporary dim as it is assumed all these commands are called within a higher 
            ' level transaction; 
            If refmullionList.Count = 0 Then
            Else
                ' The wall-end references are appended so each string spans the full wall. If they
                ' were cleared above, the string covers the components only.
                For Each r As Reference In refs
                    refmullionList.Add(r)
                Next
                Dim ptstemp As XYZ = leftwallpttmp.Subtract(v.RightDirection.Multiply(dimoffset))
                Dim ptetemp As XYZ = rightwallpt.Subtract(v.RightDirection.Multiply(dimoffset))
                Dim templine As Line = Line.CreateBound(ptstemp, ptetemp)
                Dim vertgridlineDim As Dimension = dims.CreateDimensionElement(vs, templine, myRefListasArray(refmullionList), dimtype, offsetSmallDim, minimumOffsetDimsUp, False)
                If vertgridlineDim IsNot Nothing Then
                    ' A dimension with an empty Segments collection has a single segment, so
                    ' refspecified suppresses the overall dimension below, which would otherwise
                    ' repeat the same length.
                    If vertgridlineDim.Segments Is Nothing OrElse vertgridlineDim.Segments.Size = 0 Then
                        refspecified = True
                    End If
                    dimlist.Add(vertgridlineDim)
                    ' Each created string pushes the next one out by dimSpace. With dimSpace = 2,
                    ' the strings sit at 2, 4 and 6, leaving dimoffset at 8 for the crop.
                    dimoffset = dimoffset + dimSpace ' offset the next dimension
                End If
            End If

        End If
        If dimCL = True And cg.GetUGridLineIds.Count > 0 Then
            ' make the vertical curtain grid lines dimensions
            ' the offset to the vertical lines are always @ 2' 
            ' transaction not required here as assumed from create wall dim logic
            Dim mmdList As List(Of myMullionDimClass) = getMMD(DirectCast(cg.GetUGridLineIds, Generic.List(Of ElementId)), w, leftwallpttmp, linktrans, li, True, vs)
            Dim refUtemp As New List(Of Reference)
            For Each m As myMullionDimClass In mmdList
                refUtemp.Add(m.dimRef)
            Next
            ' note transaction not required to create and then delete temporary dim as it is assumed all these commands are called within a higher 
            ' level transaction; 
            If refUtemp.Count = 0 Then
            Else
                For Each r As Reference In refs
                    refUtemp.Add(r)
                Next
                Dim ptstemp As XYZ = leftwallpttmp.Subtract(v.RightDirection.Multiply(dimoffset))
                Dim ptetemp As XYZ = rightwallpt.Subtract(v.RightDirection.Multiply(dimoffset))
                Dim templine As Line = Line.CreateBound(ptstemp, ptetemp)
                Dim vertgridlineDim As Dimension = dims.CreateDimensionElement(vs, templine, myRefListasArray(refUtemp), dimtype, offsetSmallDim, minimumOffsetDimsUp, False)
                If vertgridlineDim IsNot Nothing Then
                    dimlist.Add(vertgridlineDim)
                    dimoffset = dimoffset + dimSpace ' offset the next dimension
                End If
            End If
        End If

        ' make  a horizontal dimension connecting the ends of the wall
        Dim horizDim As Dimension


        ' The overall dimension needs at least two end references.
        If dimOverall = True And refspecified = False And refs.Count > 1 Then ' don't do this if dimFac was done with refs specified
            Dim ptstemp As XYZ = leftwallpttmp.Subtract(v.RightDirection.Multiply(dimoffset))
            Dim ptetemp As XYZ = rightwallpt.Subtract(v.RightDirection.Multiply(dimoffset))
            Dim templine As Line = Line.CreateBound(ptstemp, ptetemp)
            ' The overall dimension is always created without small-dimension offsetting.
            horizDim = dims.CreateDimensionElement(vs, templine, myRefListasArray(refs), dimtype, False, minimumOffsetDimsUp, False)
            If horizDim IsNot Nothing Then
                dimlist.Add(horizDim)
                dimoffset = dimoffset + dimSpace
            End If
        End If
        Utils.transStart("Resize Crop", False)

        ' take care of view area to ensure all the dimensions show
        Dim cropoffset As Double = dimSpace / v.Scale
        ' Offsets are divided by the view scale. For example, dimSpace 2 at scale 96 gives about
        ' 0.0208.
        mySetAnnotationCrop(vs, dimoffset / v.Scale, 0, cropoffset, cropoffset, True, False, True)
        myDisableAnnotationCrop(vs)


        Utils.transStop(True, False, False)
        Return dimlist
    End Function
    Public Shared Function getMMD(componentIDs As List(Of ElementId), w As Wall, leftwallpt As XYZ, linktrans As Transform, rli As RevitLinkInstance,
horizontal As Boolean, view As View) As List(Of myMullionDimClass)

        ' assumes one can reliable dim to the ends of a mullion provided it is vert-ically oriented; haven't seen cases where
        ' they are checked to see they are vert to check to see the exterior face is flush with the wall face etc.
        ' returns x dim from wall long axis to the link vert faces of all vert-ically oriented mullions and panels in the wall and also
        ' the list of L/R oriented faces in the same vert plane as the wall; used for clockwise or counter clockwise flipped  walls

        Dim opt As Options = MYactiveApp.app.Create.NewGeometryOptions()
        ' Face references are needed so the faces found here can be used as dimension references.
        opt.ComputeReferences = True
        opt.View = view
        opt.IncludeNonVisibleObjects = True
        Dim walldir As XYZ = DirectCast(w.myWallCurveAsLine(0, False).CreateTransformed(linktrans), Line).Direction
        Dim mmdList As New List(Of myMullionDimClass)
        Dim wallList As New List(Of myMullionDimClass)
        Dim GLList As New List(Of CurtainGridLine)

        For Each curid As ElementId In componentIDs
            Dim compo As Element = myGetElement(curid, w.Document)
            Dim comfam As FamilyInstance = TryCast(myGetElement(curid, w.Document), FamilyInstance)
            Dim m As Mullion = TryCast(comfam, Mullion)
            If m IsNot Nothing Then
                Dim l As Line = myCurveasLine(m.LocationCurve)
                If l Is Nothing Then Continue For
                ' In horizontal mode, mullions must be level. Otherwise they must be parallel to
                ' Z.
                If horizontal = True Then
                    If nearlyequals(l.Direction.Z, 0, 0.00000001) = False Then Continue For
                Else
                    If l.Direction.nearlyequals(XYZ.BasisZ, 0.001, False, True, -1) = False Then Continue For
                End If
            End If
            Dim cg As CurtainGridLine = TryCast(compo, CurtainGridLine)
            If cg IsNot Nothing Then
                Dim curve As Curve = cg.FullCurve
                Dim l As Line = TryCast(curve, Line)
                Dim arc As Arc = TryCast(curve, Arc)
                ' In horizontal mode, grid lines that are not vertical, and arcs lying in a level
                ' plane, are admitted.
                If horizontal = True Then 'vert w.r.t curtaingridline
                    'l should be a line here
                    If l IsNot Nothing Then
                        ' only interested in curve having z=0 direction 
                        If l.Direction.nearlyequals(XYZ.BasisZ, 0.001, False, False, -1) = False Then
                            GLList.Add(cg)
                        End If
                    End If
                    If arc IsNot Nothing Then
                        If arc.Normal.nearlyequals(XYZ.BasisZ, 0.001, False, False, -1) = True Then
                            GLList.Add(cg)
                        End If
                    End If

                Else 'horizontal
                    'm should be nothing , and 'l' should be a line here

                    If l IsNot Nothing Then
                        ' only interested in curve that will be the direction of  the horizontal normal


                        If l.Direction.nearlyequals(XYZ.BasisZ, 0.001, False, False, -1) = True Then
                            GLList.Add(cg)
                        End If
                    End If
                    If arc IsNot Nothing Then
                        If arc.Normal.nearlyequals(XYZ.BasisZ, 0.001, False, False, -1) = False Then
                            GLList.Add(cg)
                        End If

                    End If
                End If
            End If

            If comfam IsNot Nothing Then
                Dim dimpt As Double
                Dim faces As SortedList(Of Integer, Face) = faceUtils.GetFaces(faceUtils.GetSolid(comfam, opt, linktrans, Nothing, True, Nothing))
                If faces IsNot Nothing Then
                    For Each f As Face In faces.Values
                        Dim pf As PlanarFace = TryCast(f, PlanarFace)
                        If pf IsNot Nothing Then
                            If horizontal = True Then
                                ' In horizontal mode, only planar faces whose normal lies along Z
                                ' give dimension references.
                                If pf.FaceNormal.nearlyequals(XYZ.BasisZ, 0.001, False, True, -1) = True Then
                                    dimpt = Math.Abs(XYZMath.SignedPointDistanceToPlane(leftwallpt, pf))
                                    dimpt = Math.Abs(XYZMath.FindDistance(leftwallpt, pf.Origin, True))
                                    Dim mmd As New myMullionDimClass
                                    mmd.Dist = dimpt
                                    mmd.Face = pf
                                    mmd.FamInst = comfam
                                    mmd.RevLinkIns = rli
                                    mmd.Ref = f.Reference
                                    wallList.Add(mmd)
                                    myMullionDimClass.myAddReplaceBasedOnRLandDistance(mmdList, mmd)
                                End If
                            Else
                                ' Otherwise, only planar faces whose normal lies along the wall
                                ' direction are used, measured from the face centroid.
                                If pf.FaceNormal.nearlyequals(walldir, 0.001, False, True, -1) Then
                                    dimpt = Math.Abs(XYZMath.FindDistance(myCentroid(pf), leftwallpt, True))

                                    Dim pz As Double = (myCentroid(pf).Z)
                                    Dim mmd As New myMullionDimClass
                                    mmd.Dist = dimpt
                                    mmd.Face = pf
                                    mmd.FamInst = comfam
                                    mmd.RevLinkIns = rli
                                    mmd.Ref = f.Reference
                                    wallList.Add(mmd)

                                    myMullionDimClass.myAddReplaceBasedOnDistanceAndRL(mmdList, mmd)
                                End If
                            End If
                        End If
                    Next

                End If
            End If
        Next
        ' add all the admitted curtain grid lines
        For Each cg As CurtainGridLine In GLList
            ' dim to either the left or right end of the gridline
            If horizontal = False Then
                ' Grid-line distance is measured to the start point of the line's full curve.
                Dim dis As Double = Math.Abs(XYZMath.FindDistance(leftwallpt, cg.FullCurve.GetEndPoint(0), True))
                Dim ht As Double = (cg.FullCurve.Evaluate(0.5, True).Z)
                Dim faclist As New myMullionDimClass With {.Dist = dis, .CurtainGridLine = cg, .RevLinkIns = rli}
                mmdList.Add(faclist)
            Else
                ' In horizontal mode, only the height difference to the grid line start point
                ' counts.
                Dim dis As Double = Math.Abs(leftwallpt.Z - cg.FullCurve.GetEndPoint(0).Z)
                Dim ht As Double = (cg.FullCurve.Evaluate(0.5, True).Z)
                Dim faclist As New myMullionDimClass With {.Dist = dis, .CurtainGridLine = cg, .RevLinkIns = rli}
                mmdList.Add(faclist)
            End If

        Next
        ' Horizontal results are ordered by the left/right sorter, others by distance.
        If horizontal Then
            mmdList.Sort(New myMullionDimClassRLSorter)
        Else
            mmdList.Sort(New myMullionDimClassDistSorter)
            wallList.Sort(New myMullionDimClassDistSorter)
        End If
        Return mmdList
    End Function
    Public Shared Function getEndRefsForPlan(w As Wall, ref As Reference, dimOffset As Double, linktrans As Transform, p As ViewPlan, dimType As DimensionType,
                                           offsetSmallDim As Double, minimumOffsetDimsUp As Double) As List(Of Reference)

        '   should be called with a transaction  unless rollback transaction added
        'crude method that works in most cases to ensure the variable end  offsets  of a wall are accommodated; essentiatlly creates
        'a dim to the last face wherever it is in the wall and trys different offsets until a successful dim form long axis of wall to far wall face
        ' or gives up. adds the face of the outer mullion/panel to the dimension list
        Dim endoffsets(1) As Integer
        Dim distoffwall As Double = w.myWallCurveAsLine(0, False).Length
        Dim closestoffsets(1) As Integer
        ' 999 starts above any expected gap, so the first valid trial is recorded.
        Dim calcoffset As Double = 999
        Dim found As Boolean = False
        Dim retval As List(Of Reference)
        Dim testval As Double
        Dim maxn As Integer = 100

        ' The trial dimension line is the wall location line shifted by -dimOffset and placed
        ' through the link transform.
        Dim gline = DirectCast(w.myWallCurveAsLine(-dimOffset, False).CreateTransformed(linktrans), Line)

        ' Each trial offset pair is two apart. n = 0 tries (3, 5), then n = 1 tries (1, 3), n = 2
        ' tries (2, 4), and so on up to (100, 102).
        For n As Integer = 0 To maxn
            endoffsets(0) = n
            endoffsets(1) = n + 2
            If n = 0 Then
                endoffsets(0) = 3
                endoffsets(1) = 5
            End If

            retval = getEndRefs(ref, w, endoffsets)

            ' Each trial dimension gets its own transaction and is rolled back unless it is
            ' accepted, so rejected trials leave nothing in the model.
            Dim trans As New Transaction(p.Document, "ChkDim")
            trans.Start()

            Dim testdim As Dimension = dims.CreateDimensionElement(p, gline, myRefListasArray(retval), dimType, offsetSmallDim <> 0, minimumOffsetDimsUp <> 0, False)
            If testdim Is Nothing Then
                trans.RollBack()
                Continue For
            End If
            testval = testdim.Value.Value
            ' A zero or negative measured length cannot be a wall-end span, so it is rolled back
            ' and skipped.
            If testval <= 0 Then trans.RollBack() : Continue For
            ' This tracks the pair that gets closest to the wall length. For a 20 ft wall and a
            ' trial of 19.5, the gap 0.5 is below the 999 start value and is recorded.
            If myLessThanEqualTo(distoffwall - Math.Abs(testval), calcoffset, 0.00000001) Then
                closestoffsets(0) = endoffsets(0)
                closestoffsets(1) = endoffsets(1)
                calcoffset = distoffwall - Math.Abs(testdim.Value.Value)
            End If
            ' A trial is accepted when its length is within 0.01 of the wall location line length
            ' held in distoffwall.
            If myNearlyEquals(testval, distoffwall, 0.01) = True Then
                found = True
                trans.Commit()

                ' The value is read again after Commit and compared with the value read before it.
                ' If the committed dimension changed by more than 0.001, the trial is deleted and
                ' the next offset pair is tried.
                If myNearlyEquals(testval, testdim.Value.Value, 0.001) = False Then
                    myDelete(testdim)
                    found = False
                    Continue For
                End If

                ' The committed dimension line must run parallel to gline. A trial that matches
                ' the length but lies in another direction is rejected.
                If (TryCast(testdim.Curve, Line)).Direction.nearlyequals(gline.Direction, 0.001, False, True, -1) = False Then
                    found = False
                    myDelete(testdim)
                    Continue For
                End If
                found = True
                ' The accepted dimension is deleted after checking, and only its references are
                ' returned.
                myDelete(testdim)
                Exit For
            End If
            trans.RollBack()

        Next
        If Command.debugAr = True Then

            Utils.writelog("Endrefsfor plan: " & endoffsets(0) & ", " & endoffsets(1), "", False, False, False, False, False, False)
        End If
        ' When no offset pair gives the wall length within tolerance, the alternate method
        ' supplies the end references instead.
        If found = False Then
            Return altGetEndRefsPlan(w, p, dimType, ref)

        End If
        Return retval
    End Function

End Class
