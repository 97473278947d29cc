' Adds curtain-wall dimensions in plan views and finds curtain walls as elements or references.
' dimCWinPlan keeps the vertical mullions, or failing those the panels, that cross the plan's cut
' height. It takes their faces that run across the wall and stacks up to three dimension strings
' outward from the wall: mullion faces, vertical grid lines, and an overall width. dimLoc grows by
' dimSpace after each string, and the ByRef endRefs list is replaced by the outer references of
' the face string so later strings span the same extent. The annotation crop is collapsed at the
' start and re-expanded at the end in separate transactions, and geometry from linked walls is
' mapped through the link's total transform.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Partial Public Class ARCWSchedule
    Implements IExternalCommand
    ''' <summary>
    ''' Returns Nothing when the wall is not a curtain wall or the view is not a plan. Otherwise it
    ''' returns the dimensions it created, each placed one dimSpace further out than the previous
    ''' one.
    ''' </summary>
    Public Shared Function dimCWinPlan(Optional w As Wall = Nothing, Optional v As View = Nothing, Optional dimCL As Boolean = True, Optional dimFac As Boolean = True, Optional dimOverall As Boolean = True, Optional dimSpace As Double = 2.0, Optional dimTypeName As String = Nothing, Optional offsetSmallDim As Boolean = True, Optional minimumOffsetDimsUp As Boolean = True, Optional ref As Reference = Nothing, Optional ByRef endRefs As List(Of Reference) = Nothing) As List(Of Dimension)
        Dim dimList As List(Of Dimension) = Nothing

        If w Is Nothing Then
            ' With no wall supplied, the user is prompted to pick one through the wall selection
            ' filter.
            w = Utils.pickAnElement("Pick a wall", New WallSelectionFilter)
        End If

        ' Non-curtain walls leave before any view lookup or transaction is started.
        If w.myWallKind <> WallKind.Curtain Then
            Return Nothing
        End If

        If v Is Nothing Then
            v = Utils.setActiveView(Nothing, Nothing)
        End If

        Dim vp As ViewPlan = TryCast(v, ViewPlan)

        If vp Is Nothing Then
            MsgBox("This command only works in plan views")
            Return Nothing
        End If

        ' The annotation crop is shrunk to a tiny offset here and re-expanded after the dimensions
        ' exist, to fit the stacked strings.
        Utils.transStart("Resize Crop", False)
        vp.myZeroAnnotationCrop(0.0001)
        Utils.transStop(True, False, False)

        ' Uses the first linear dimension style that getDimStyles returns for dimTypeName; First
        ' throws if that sequence is empty.
        Dim dimType As DimensionType = Utils.getDimStyles(DimensionStyleType.Linear, MYactiveDoc.doc, dimTypeName).First
        ' The first string sits dimSpace beyond the wall width, and each kept string adds
        ' dimSpace. For example, dimSpace 2.0 and width 0.5 give 2.5, then 4.5, then 6.5; the
        ' negated value is passed to myWallCurveAsLine to get each string's line.
        Dim dimLoc As Double = dimSpace + w.Width
        dimList = New List(Of Dimension)

        ' The top clip plane elevation is the height that mullions and panels must cross to be
        ' dimensioned.
        Dim viewCutElev As Double = vp.myGetPlanCutPlane(-999.0, PlanViewPlane.TopClipPlane)

        Dim cgrd As CurtainGrid = w.CurtainGrid
        Dim doneEnd As Boolean = False
        ' Stays the identity for host walls; for a linked wall every point and line is mapped into
        ' host coordinates by the link's total transform.
        Dim linkTrans As Transform = Transform.Identity
        Dim test1DimYes As Boolean = False
        Dim linkins As RevitLinkInstance = ref.myGetLinkInstance
        If linkins IsNot Nothing Then
            linkTrans = linkins.GetTotalTransform
        End If
        test1DimYes = False
        ' The two Boolean flags pass through CInt, so True arrives as -1 and False as 0.
        endRefs = getEndRefsForPlan(w, ref, dimLoc, linkTrans, vp, dimType, CInt(offsetSmallDim), CInt(minimumOffsetDimsUp))
        Dim listNdx As List(Of ElementId) = cgrd.GetMullionIds
        Dim listPan As List(Of ElementId) = cgrd.GetPanelIds
        Dim list As List(Of ElementId) = Nothing
        ' Mullions are preferred; panels are only scanned here when the grid has no mullions at
        ' all.
        If listNdx.Count = 0 Then
            list = listPan
        Else
            list = listNdx
        End If

        Dim VertsIn As New List(Of ElementId)
        Dim el As Element
        Dim thisMullion As Mullion
        Dim thisPanel As Panel
        For Each compId As ElementId In list
            el = compId.myGetElement(w.Document)
            thisMullion = TryCast(el, Mullion)
            thisPanel = Nothing
            If thisMullion Is Nothing Then
                thisPanel = TryCast(el, Panel)
            End If

            If thisMullion IsNot Nothing Then
                If thisMullion.LocationCurve IsNot Nothing Then
                    Dim mLoc As Line = thisMullion.LocationCurve.CreateTransformed(linkTrans)
                    If mLoc IsNot Nothing Then
                        ' A mullion counts when its transformed location line points along Z
                        ' within 0.001 and spans the cut elevation.
                        If mLoc.Direction.nearlyEquals(XYZ.BasisZ, 0.001, False, True, -1.0) AndAlso mLoc.myVerticalLineSpansRL(viewCutElev) Then
                            VertsIn.Add(compId)
                        End If
                    End If
                End If
            ElseIf thisPanel IsNot Nothing Then
                Dim bb1 As BoundingBoxXYZ = thisPanel.BoundingBox(Nothing)
                If bb1 IsNot Nothing Then
                    ' A panel has no location line, so a vertical line from its bounding-box
                    ' minimum up by the box height is tested against the cut elevation.
                    Dim tline As Line = mycreateline(linkTrans.OfPoint(bb1.Min), linkTrans.OfPoint(bb1.Min.Add(New XYZ(0, 0, bb1.Max.Z - bb1.Min.Z))))
                    If tline IsNot Nothing Then
                        If tline.myVerticalLineSpansRL(viewCutElev) Then
                            VertsIn.Add(compId)
                        End If
                    End If
                End If
            End If
        Next
        ' If the grid has no mullions or none of them crosses the cut, panels are tested again
        ' with the view's bounding box and kept when the cut elevation lies between the
        ' transformed min and max Z.
        Dim mullionsFound As Boolean = listNdx.Count > 0 AndAlso VertsIn.Count > 0
        If Not mullionsFound Then
            For Each compId As ElementId In cgrd.GetPanelIds
                Dim thisPanel1 As Panel = TryCast(compId.myGetElement(w.Document), Panel)
                If thisPanel1 IsNot Nothing Then
                    Dim bb2 As BoundingBoxXYZ = thisPanel1.BoundingBox(v)
                    If bb2 IsNot Nothing Then
                        Dim maxT As XYZ = linkTrans.OfPoint(bb2.Max)
                        Dim minT As XYZ = linkTrans.OfPoint(bb2.Min)
                        If viewCutElev <= maxT.Z AndAlso viewCutElev >= minT.Z Then
                            VertsIn.Add(compId)
                        End If
                    End If
                End If
            Next
        End If


        ' References must be computed so the faces found below can host dimensions; non-visible
        ' geometry is included.
        Dim op As Options = MYactiveApp.app.Create.NewGeometryOptions()
        op.ComputeReferences = True
        op.View = Utils.setActiveView(Nothing, Nothing)
        op.IncludeNonVisibleObjects = True

        Dim endRefList As New List(Of Reference)
        ' PlanPoint1 is the wall line's start in host coordinates and vecL1 its direction. A face
        ' whose normal matches vecL1 lies across the wall, so its distance from PlanPoint1 gives
        ' its position along the wall.
        Dim PlanPoint1 As XYZ = linkTrans.OfPoint(w.myWallCurveAsLine(0, False).GetEndPoint(0))
        Dim mullionDimlist As New List(Of myMullionDimClass)
        Dim vecL1 As XYZ = CType(w.myWallCurveAsLine(0, False).CreateTransformed(linkTrans), Line).Direction
        For Each mId As ElementId In VertsIn


            Dim thisFamInst As FamilyInstance = CType(mId.myGetElement(w.Document), FamilyInstance)

            Dim FaceDict As SortedList(Of Integer, Face) = faceUtils.GetFaces(faceUtils.GetSolid(thisFamInst, op, linkTrans, Nothing, True, Nothing))

            Dim FacesPlaneDist As New SortedList(Of Double, Face)
            Dim instDimList As New List(Of myMullionDimClass)
            If FaceDict IsNot Nothing Then
                For Each fac As Face In FaceDict.Values
                    Dim thisPlanarFace As PlanarFace = TryCast(fac, PlanarFace)
                    If thisPlanarFace IsNot Nothing Then
                        ' Only planar faces with a normal matching the wall direction within 0.001
                        ' are collected.
                        If thisPlanarFace.FaceNormal.nearlyEquals(vecL1, 0.001, False, True, -1.0) Then
                            Dim dist As Double = Math.Abs(XYZMath.SignedPointDistanceToPlane(PlanPoint1, thisPlanarFace))
                            If Not FacesPlaneDist.myNearlyContainsKey(dist, 0.001) Then
                                FacesPlaneDist.Add(dist, thisPlanarFace)
                            End If
                            ' Within one instance, faces at an already-seen distance are skipped,
                            ' so each distinct plane appears once.
                            If Not myMullionDimClass.myContainsDist(instDimList, dist, Nothing) Then
                                Dim mDC As New myMullionDimClass With {.Dist = dist, .Face = thisPlanarFace, .FamInst = thisFamInst, .RevLinkIns = linkins, .Ref = fac.Reference}
                                instDimList.Add(mDC)
                            End If
                        End If
                    End If
                Next
                ' An instance with at least two distinct planes contributes only its first and
                ' last collected faces, in the face dictionary's order. A distance already in the
                ' shared list is not added again, so two components on one plane give one
                ' reference.
                If instDimList.Count > 1 Then
                    If Not myMullionDimClass.myContainsDist(mullionDimlist, instDimList.First.Dist, Nothing) Then
                        mullionDimlist.Add(instDimList.First)
                    End If
                    If Not myMullionDimClass.myContainsDist(mullionDimlist, instDimList.Last.Dist, Nothing) Then
                        mullionDimlist.Add(instDimList.Last)
                    End If
                End If

            End If
        Next
        For Each dc As myMullionDimClass In mullionDimlist
            endRefList.Add(dc.dimRef)
        Next

        ' The Integer count is used as a Boolean, so any nonzero count draws the face string.
        ' doneEnd is read again only when sizing the crop.
        If endRefList.Count Then
            Dim tempEdgeDim As Dimension = dims.CreateDimensionElement(vp, w.myWallCurveAsLine(-dimLoc, False).CreateTransformed(linkTrans), endRefList.myRefListasArray, dimType, offsetSmallDim, minimumOffsetDimsUp, doneEnd)
            If tempEdgeDim IsNot Nothing Then
                ' The face string's outermost references replace endRefs, so the centerline and
                ' overall strings span the same outer faces.
                endRefs.Clear()
                endRefs.Add(tempEdgeDim.References.Item(0))
                endRefs.Add(tempEdgeDim.References.Item(tempEdgeDim.References.Size - 1))
                ' When face dimensions are not wanted, the string exists only to supply those
                ' references and is deleted in its own transaction; endRefs keeps them.
                If Not dimFac Then
                    Utils.transStart("delTempDim", False)
                    vp.Document.Delete(tempEdgeDim.Id)
                    Utils.transStop(True, False, False)
                Else
                    dimList.Add(tempEdgeDim)
                    dimLoc += dimSpace
                End If
            End If
        End If
        If dimCL Then
            Dim refArr1 As New List(Of Reference)
            For Each ref1 As Reference In endRefs
                refArr1.Add(ref1)
            Next
            ' The centerline string begins with the end references and adds one reference per
            ' vertical grid line.
            Dim idList2 As List(Of ElementId) = cgrd.GetVGridLineIds()
            If idList2.Count > 0 Then
                For Each vId As ElementId In idList2
                    Dim CGL As CurtainGridLine = CType(vId.myGetElement(w.Document), CurtainGridLine)

                    If linkins Is Nothing Then
                        ' Host grid lines are referenced by unique id with a LINEAR suffix and
                        ' parsed in the wall's document.
                        Dim ipstring As String = $"{CGL.UniqueId}:{0}:LINEAR"
                        Dim refMull As Reference = Reference.ParseFromStableRepresentation(w.Document, ipstring)
                        refArr1.Add(refMull)
                    Else
                        ' Linked grid lines use the link instance's unique id, an RVTLINK segment
                        ' and the grid line's id, parsed in the active document.
                        Dim ipstring As String = $"{linkins.UniqueId}:0:RVTLINK:{CGL.Id}:0:LINEAR"
                        Dim reflink As Reference = Reference.ParseFromStableRepresentation(MYactiveDoc.doc, ipstring)
                        refArr1.Add(reflink)
                    End If
                Next
                If refArr1.Count Then
                    Dim dimVLines As Dimension = dims.CreateDimensionElement(vp, w.myWallCurveAsLine(-dimLoc, False).CreateTransformed(linkTrans), refArr1.myRefListasArray, dimType, offsetSmallDim, minimumOffsetDimsUp, False)

                    dimList.Add(dimVLines)
                    dimLoc += dimSpace
                    ' A string with exactly two references already measures one span, so the
                    ' overall string below is skipped.
                    test1DimYes = refArr1.Count = 2
                End If
            End If
        End If
        ' The overall string runs between the end references and is kept only if no earlier string
        ' has the same value within 1e-8.
        If dimOverall And Not test1DimYes Then
            Dim refArr As New List(Of Reference)
            For Each ref1 As Reference In endRefs
                refArr.Add(ref1)
            Next
            If refArr.Count Then
                Dim dim2exists As Boolean = False
                Dim dimAllW As Dimension = dims.CreateDimensionElement(vp, w.myWallCurveAsLine(-dimLoc, False).CreateTransformed(linkTrans), refArr.myRefListasArray(), dimType, offsetSmallDim, minimumOffsetDimsUp, False)
                If dimList.Count Then
                    For Each dim1 As Dimension In dimList
                        If dim1 IsNot Nothing Then
                            ' Only dimensions with a single value are compared; multi-segment
                            ' strings report no Value and are passed over.
                            If dim1.Value.HasValue AndAlso dimAllW IsNot Nothing Then
                                If dim1.Value.Value.nearlyEquals(dimAllW.Value.Value, 0.00000001) Then
                                    dim2exists = True
                                End If
                            End If
                        End If
                    Next
                End If
                ' A duplicate overall string is deleted and dimLoc is not advanced, so the crop
                ' margin does not grow for it.
                If dim2exists Then
                    Utils.deleteElement(dimAllW)
                Else
                    dimList.Add(dimAllW)
                    dimLoc += dimSpace
                End If
            End If

        End If
        Utils.transStart("Resize Crop", False)
        ' Side margins are dimSpace divided by the view scale. At scale 100 with dimSpace 2.0 this
        ' gives 0.02, doubled to 0.04 when doneEnd is True.
        Dim cropSide As Double = dimSpace / v.Scale
        If doneEnd Then
            cropSide = cropSide * 2
        End If
        ' The far margin, (dimLoc + dimSpace) / scale, reaches one spacing past the outermost
        ' string's offset.
        vp.mySetAnnotationCrop(cropSide, cropSide, 0, (dimLoc + dimSpace) / v.Scale, True, False, True)
        vp.myDisableAnnotationCrop()
        Utils.transStop(True, False, False)
        Return dimList
    End Function

    ''' <summary>
    ''' Builds two surface references from stable representation strings, returned in the order
    ''' vals(1) then vals(0). When vals is omitted it is {3, 5}.
    ''' </summary>
    Public Shared Function getEndRefs(ByVal ref As Reference, ByVal w As Wall, Optional vals As Integer() = Nothing) As List(Of Reference)
        'get the end refs for use in dimensioning a wall
        Dim ls As New List(Of Reference)
        Dim linkins As RevitLinkInstance = ref.myGetLinkInstance

        If vals Is Nothing Then
            vals = {3, 5}
        End If
        If linkins Is Nothing Then
            Dim ipstring As String = $"{w.UniqueId}:{vals(1)}:SURFACE"
            Dim ipref As Reference = Reference.ParseFromStableRepresentation(w.Document, ipstring)
            ls.Add(ipref)
            ipstring = $"{w.UniqueId}:{vals(0)}:SURFACE"
            ipref = Reference.ParseFromStableRepresentation(w.Document, ipstring)
            ls.Add(ipref)
        Else
            ' For a linked wall the string is prefixed with the link instance's unique id and
            ' RVTLINK and uses the wall's id. It is parsed in the active document rather than the
            ' link document.
            Dim ipstring1 As String = $"{linkins.UniqueId}:0:RVTLINK:{w.Id}:" & vals(1) & ":SURFACE"
            Dim ipref1 As Reference = Reference.ParseFromStableRepresentation(MYactiveDoc.doc, ipstring1)
            ls.Add(ipref1)
            ipstring1 = $"{linkins.UniqueId}:0:RVTLINK:{w.Id}:" & vals(0) & ":SURFACE"
            ipref1 = Reference.ParseFromStableRepresentation(MYactiveDoc.doc, ipstring1)
            ls.Add(ipref1)

        End If
        Return ls
    End Function


    ''' <summary>
    ''' Returns every wall of the Walls category whose type kind is Curtain, or an empty list if
    ''' there are none. With first True it returns as soon as one is found, giving a list of at most
    ''' one wall.
    ''' </summary>
    Public Shared Function getAllCurtainWalls(Optional doc As Document = Nothing, Optional first As Boolean = False) As List(Of Wall)
        doc.setToMyActiveDocIfNothing
        Dim id1 As List(Of ElementId) = myIDtoIDList(New ElementId(BuiltInCategory.OST_Walls))
        Utils.setActiveView(doc, Nothing)
        Dim walllist As List(Of Element) = Utils.getAllItemsOfCategory(id1, False, False, doc, False, Nothing)
        Dim curtainwallist As New List(Of Wall)
        For Each wallEl As Element In walllist
            Dim eWall As Wall = TryCast(wallEl, Wall)
            If eWall IsNot Nothing Then
                ' The wall type is looked up in the same document to read its kind.
                Dim typ As WallType = CType(eWall.GetTypeId.myGetElement(doc), WallType)
                If typ.Kind = WallKind.Curtain Then
                    curtainwallist.Add(eWall)
                    If first Then
                        Return curtainwallist
                    End If
                End If
            End If
        Next
        Return curtainwallist

    End Function

    ''' <summary>
    ''' Same filtering as getAllCurtainWalls, but it returns references, so walls in links can be
    ''' included when incLinks is True.
    ''' </summary>
    Public Shared Function getAllCurtainWallsAsRefs(Optional doc As Document = Nothing, Optional first As Boolean = False, Optional incLinks As Boolean = False, Optional sortByMark As Boolean = True) As List(Of Reference)
        doc.setToMyActiveDocIfNothing
        myIDtoIDList(New ElementId(BuiltInCategory.OST_Walls))
        Utils.setActiveView(doc, Nothing)
        Dim walllist As List(Of Reference) = Utils.getAllRefsofType(doc, GetType(Wall), Nothing, incLinks)
        Dim curtainwallist As New List(Of Reference)
        Dim cwAndRefList As New List(Of mySortWallRefsbyMark)
        For Each r1 As Reference In walllist

            Dim linkins As RevitLinkInstance = r1.myGetLinkInstance
            Dim el As Element = Nothing
            If linkins IsNot Nothing Then
                ' A linked reference is resolved in the link's own document; the type lookup then
                ' uses that wall's document.
                el = r1.myGetElement(r1.myGetLinkInstance.GetLinkDocument)
            Else
                el = r1.myGetElement(Nothing)
            End If

            Dim ew As Wall = TryCast(el, Wall)
            If ew IsNot Nothing Then
                Dim typ As WallType = CType(ew.GetTypeId.myGetElement(ew.Document), WallType)
                If typ.Kind = WallKind.Curtain Then
                    curtainwallist.Add(r1)
                    cwAndRefList.Add(New mySortWallRefsbyMark With {.Ref = r1, .Wall = ew})
                    ' With first True the list returned holds just the first curtain wall found.
                    If first Then
                        Return curtainwallist
                    End If
                End If
            End If
        Next
        Return curtainwallist

    End Function


End Class
