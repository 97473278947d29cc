' Creates horizontal dimension strings below a curtain wall in an elevation (section) view. There
' are up to three: one to mullion or panel references, one to the vertical grid lines, and one
' overall string between the end references. Each string is stacked further from the wall by
' dimSpace. The wall and view are picked or taken from the active view when not passed in. When
' ref belongs to a linked model, its link transform maps every point and curve into host
' coordinates. Afterwards the annotation crop is resized inside its own transaction to fit the
' stacked strings, and the created dimensions are returned.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI


Partial Public Class ARCWSchedule
    Implements IExternalCommand


#Region "Dimension"

    ''' <summary>
    ''' Returns Nothing, not an empty list, for a non-curtain wall, a view that is not a
    ''' ViewSection, or a curved wall. The three Boolean flags choose which strings are attempted,
    ''' and log collects messages for the caller.
    ''' </summary>
    Public Shared Function dimCWinElevHori(Optional w As Wall = Nothing, Optional v As View = Nothing, Optional dimCL As Boolean = True, Optional dimFac As Boolean = True, Optional dimOverall As Boolean = True, Optional dimSpace As Double = 2, Optional dimTypeName As String = Nothing, Optional offsetSmallDim As Boolean = True, Optional minimumOffsetDimsUp As Boolean = True, Optional ByRef log As String = "", Optional ref As Reference = Nothing, Optional endRefs As List(Of Reference) = Nothing) As List(Of Dimension)

        '-------------
        ' Gets Wall
        '-------------
        If w Is Nothing Then
            w = Utils.pickAnElement("Pick a wall", New WallSelectionFilter)
        End If

        Dim wk As WallKind = w.myWallKind
        ' Only curtain walls go on, because everything below reads the wall's CurtainGrid.
        If wk <> WallKind.Curtain Then
            Return Nothing
        End If

        '-------------
        ' Gets View
        '-------------
        If v Is Nothing Then
            v = Utils.setActiveView
        End If

        '---------------------
        ' Exit if View passed
        ' in is not elevation
        '---------------------
        Dim vs As ViewSection = TryCast(v, ViewSection)
        ' TryCast yields Nothing for plans and 3D views, so those stop here with a message box.
        If vs Is Nothing Then
            MsgBox("This command only works in elevation views")
            Return Nothing
        End If

        '---------------------
        ' Gets Dimension Type
        ' First One if Name
        ' is not passed in
        '---------------------
        Dim dimType As DimensionType = Utils.getDimStyles(DimensionStyleType.Linear, v.Document, dimTypeName).First

        '---------------------
        ' Resets Dimension Space
        ' to passed in value
        '---------------------
        Dim dimSpace2 As Double = dimSpace

        '--------------------------------
        ' Storage for created Dimensions
        '--------------------------------
        Dim createdDims As New List(Of Dimension)

        '----------------------
        ' Links
        '----------------------
        Dim t As Transform = Transform.Identity
        Dim RevLinkIns As RevitLinkInstance = ref.myGetLinkInstance
        ' With no link instance, t stays Identity and every CreateTransformed/OfPoint call below
        ' leaves geometry unchanged.
        If RevLinkIns IsNot Nothing Then
            t = RevLinkIns.GetTotalTransform
        End If


        Dim wCG As CurtainGrid = w.CurtainGrid
        Dim wCurveIsCurved As Boolean = False
        ' oriWallCurve stays in the wall's own coordinates for the corner points, while wCurveL is
        ' transformed. wCurveIsCurved starts False and is tested right after, so the curved-wall
        ' exit depends on this call updating it.
        Dim oriWallCurve As Line = w.myWallCurveAsLine(0, False)
        Dim wCurveL As Line = w.myWallCurveAsLine(0, wCurveIsCurved).CreateTransformed(t)
        If wCurveIsCurved Then
            ' The message is appended to the ByRef log rather than shown, so batch callers can
            ' report it.
            log += "Unable to dimension across Curved Curtain Walls in Elevation}"
            Return Nothing
        End If

        '----------------------
        ' Finds Corner Points
        ' of Wall
        '----------------------
        Dim p0 As XYZ = oriWallCurve.GetEndPoint(0)
        Dim p1 As XYZ = oriWallCurve.GetEndPoint(1)
        Dim l0 As Line = Line.CreateBound(p0, p1)
        Dim bb As BoundingBoxXYZ = w.BoundingBox(Nothing)

        ' The corner points keep the wall-line X/Y but drop to the bottom of the wall's model
        ' bounding box before being moved into host space. Every dimension line is offset down
        ' from p0.
        p0 = New XYZ(p0.X, p0.Y, bb.Min.Z)
        p0 = t.OfPoint(p0)

        p1 = New XYZ(p1.X, p1.Y, bb.Min.Z)
        p1 = t.OfPoint(p1)
        '====================

        Dim overallDone As Boolean = False

        ' End references are computed only when the caller does not supply them. All three strings
        ' start from this same list.
        If endRefs Is Nothing Then
            endRefs = getEndRefsForElevAcrossDims(w, ref, dimSpace2, t, v, dimType, offsetSmallDim, minimumOffsetDimsUp)
        End If

        '---------------------
        ' Finds Vertical
        ' Mullions and Panels
        '---------------------
        Dim vertIds As New List(Of ElementId)
        For Each mId As ElementId In wCG.GetMullionIds
            Dim mul As Mullion = TryCast(mId.myGetElement(w.Document), Mullion)
            If mul.LocationCurve IsNot Nothing Then
                Dim mulLine As Line = mul.LocationCurve.CreateTransformed(t)
                If mulLine IsNot Nothing Then
                    ' Only mullions whose transformed line runs along BasisZ (tolerance 0.001) are
                    ' kept, so horizontal mullions never contribute faces. Panels are appended
                    ' afterwards without any orientation test.
                    If mulLine.Direction.nearlyequals(XYZ.BasisZ, 0.001, False, True, -1) Then
                        vertIds.Add(mId)
                    End If
                End If
            End If
        Next
        vertIds = vertIds.myConcat(wCG.GetPanelIds)


        Dim opA As Options = MYactiveApp.app.Create.NewGeometryOptions
        ' ComputeReferences is required so the returned faces carry References that can be
        ' dimensioned. Non-visible objects are included so hidden faces are still found.
        opA.ComputeReferences = True
        opA.View = setActiveView()
        opA.IncludeNonVisibleObjects = True

        Dim myFacPlanar2Way As New SortedList(Of Double, Face)

        Dim myMullionDimList As New List(Of myMullionDimClass)

        Dim myAllFacSorted As New List(Of myHorizontalFaceSortClass)

        ' Il y a N mullions...

        For Each pId As ElementId In vertIds

            Dim famPart As FamilyInstance = pId.myGetElement(w.Document)
            ' The solid is transformed by t, so face centroids are measured in the same host space
            ' as p0.
            Dim faces As SortedList(Of Integer, Face) = faceUtils.GetFaces(faceUtils.GetSolid(famPart, opA, t, Nothing, True, Nothing))

            Dim myFacList As New List(Of myMullionDimClass)

            If faces Is Nothing = False Then


                For Each f As Face In faces.Values

                    Dim rawFace As PlanarFace = TryCast(f, PlanarFace)
                    If rawFace IsNot Nothing Then
                        ' Only planar faces whose normal matches the view's right direction are
                        ' kept, i.e. faces seen edge-on that mark left/right extents. Distance is
                        ' taken to the face centroid.
                        If rawFace.FaceNormal.nearlyequals(v.RightDirection, 0.001, False, True, -1) _
                            Then

                            'Nominal Mullions will give a false value and require to be measured from centroid of face NOT origin of face.
                            myFacList.Add(New myMullionDimClass With {
                                   .Ref = f.Reference,
                                   .Dist = Math.Abs(XYZMath.FindDistance(p0, rawFace.myCentroid(), True)), 'CENTROID  AS ALL ARE REFERENCE WITH NORMAL MULLIONS
                                   .Face = rawFace,
                                   .FamInst = famPart,
                                   .RevLinkIns = RevLinkIns
                                    })

                        End If
                    End If
                Next

                ' After sorting by Dist, First and Last are the faces nearest to and farthest from
                ' p0. A part with a single matching face is skipped.
                If myFacList.Count > 1 Then

                    myFacList.Sort(New myMullionDimClassDistSorter)

                    Call myMullionDimClass.myAddReplaceBasedOnDistanceAndRL(myMullionDimList, myFacList.First)
                    Call myMullionDimClass.myAddReplaceBasedOnDistanceAndRL(myMullionDimList, myFacList.Last)

                End If

            End If

        Next

        myMullionDimList.Sort(New myMullionDimClassDistSorter)

        '---------------------
        ' Dimension Extremities
        ' Then Gridlines
        '---------------------

        Dim wMulIds As List(Of ElementId) = wCG.GetMullionIds
        Dim wPanIds As List(Of ElementId) = wCG.GetPanelIds

        Dim sortedIdList As List(Of ElementId) = Nothing
        ' A grid with no mullions falls back to its panels, so the facade string can still be
        ' built.
        If wMulIds.Count = 0 Then
            sortedIdList = wPanIds
        Else
            sortedIdList = wMulIds
        End If


        '-------------
        ' Dimension
        ' Mullions
        '-------------


        If dimFac And sortedIdList.Count > 0 Then


            '-------------
            ' Get Mullion Dim
            ' References
            '-------------
            Dim myMullionDimList2 As List(Of myMullionDimClass) =
                    getMMD(sortedIdList, w, wCurveL.GetEndPoint(0), t, RevLinkIns, False, vs)


            '-----------
            ' Gets Rest
            ' of Refs
            ' for facade
            ' dimension
            '-----------

            Dim facRefList As New List(Of Reference)
            ' The facade string is the end references followed by the references getMMD returns
            ' for each mullion or panel, measured from the start of the transformed wall line.
            For Each r As Reference In endRefs
                facRefList.Add(r)
            Next

            For Each f As myMullionDimClass In myMullionDimList2
                facRefList.Add(f.dimRef)
            Next


            '-------------
            ' DIMENSIONS
            '-------------
            If facRefList.Count Then

                ' The dimension line sits dimSpace2 below p0 along the view's up direction. It is
                ' one unit long and only fixes the direction and position of the string.
                Dim pal As XYZ = p0.Subtract(vs.UpDirection.Multiply(dimSpace2))
                Dim pbl As XYZ = pal.Add(vs.RightDirection)

                Dim [dim] As Dimension = dims.CreateDimensionElement(vs, Line.CreateBound(pal, pbl), facRefList.myRefListasArray, dimType, offsetSmallDim, minimumOffsetDimsUp, False)
                ' If Revit orients the result opposite to pal−pbl, it is deleted and rebuilt on
                ' the reversed line. For example, with RightDirection (1,0,0), pal−pbl is
                ' (−1,0,0). A second mismatch deletes it too.
                If [dim] IsNot Nothing AndAlso dimensionDirectionEquals([dim], pal.Subtract(pbl)) Then
                    'add dimension to return
                    createdDims.Add([dim])
                    ' Each kept string pushes the next one further down. With dimSpace = 2 the
                    ' strings sit at 2, 4 and 6 below p0.
                    dimSpace2 += dimSpace
                Else
                    Call Utils.deleteElement([dim])
                    [dim] = dims.CreateDimensionElement(vs, Line.CreateBound(pbl, pal), facRefList.myRefListasArray, dimType, offsetSmallDim, minimumOffsetDimsUp, False)
                    If [dim] IsNot Nothing AndAlso dimensionDirectionEquals([dim], pal.Subtract(pbl)) Then

                        'add dimension to return
                        createdDims.Add([dim])
                        dimSpace2 += dimSpace

                    ElseIf [dim] IsNot Nothing Then
                        Call Utils.deleteElement([dim])
                    End If
                End If

                ' Exactly two references means only the two ends were dimensioned, as with a
                ' one-panel facade. The overall string would duplicate it, so it is suppressed.
                overallDone = facRefList.Count = 2 'If the Facade Mullion Dim ends up dimming Only the extremities then do not dimension Overall as dimension will be duplicate. This is the case if the Facade only has one Panel.

            End If

        End If



        '-------------
        ' Dimension
        ' Gridlines
        '-------------
        If dimCL Then

            Dim facRefList2 As New List(Of Reference)
            For Each r As Reference In endRefs
                facRefList2.Add(r)
            Next

            Dim dum2 As String = ""
            Dim dum3 As Reference = Nothing

            For Each gId As ElementId In wCG.GetVGridLineIds
                Dim gl As CurtainGridLine = gId.myGetElement(w.Document)

                If RevLinkIns Is Nothing Then

                    ' Builds a stable reference to the grid line's linear geometry in the wall's
                    ' own document.
                    dum2 = String.Format("{0}:{1}:{2}",
                            gl.UniqueId,
                            0,
                            "LINEAR")
                    dum3 = Reference.ParseFromStableRepresentation(w.Document, dum2)

                    facRefList2.Add(dum3)

                Else

                    ' For a linked wall, the reference is rebuilt through the link instance's
                    ' UniqueId and the grid line's element Id. It is parsed against the active
                    ' document, where the dimension will live.
                    dum2 = String.Format("{0}:0:RVTLINK:{1}:0:LINEAR",
                              RevLinkIns.UniqueId,
                              gl.Id)

                    dum3 = Reference.ParseFromStableRepresentation(MYactiveDoc.doc, dum2)

                    facRefList2.Add(dum3)

                End If


            Next


            '-------------
            ' DIMENSIONS
            '-------------
            If Not (overallDone And facRefList2.Count = 2) Then
                Dim pal As XYZ = p0.Subtract(vs.UpDirection.Multiply(dimSpace2))
                Dim pbl As XYZ = pal.Add(vs.RightDirection)

                Dim [dim] As Dimension = dims.CreateDimensionElement(vs, Line.CreateBound(pal, pbl), facRefList2.myRefListasArray, dimType, offsetSmallDim, minimumOffsetDimsUp, False)
                If [dim] IsNot Nothing Then
                    ' Here the direction is checked against p1−p0 and a mismatch is only deleted,
                    ' with no reversed retry as in the facade string.
                    If dimensionDirectionEquals([dim], p1.Subtract(p0)) = False Then
                        deleteElement([dim])
                    Else
                        createdDims.Add([dim])
                        dimSpace2 += dimSpace

                    End If
                End If
                ' A grid string with only the two ends also stands in for the overall dimension,
                ' but it never clears a flag already set by the facade string.
                If Not overallDone Then
                    overallDone = facRefList2.Count = 2
                End If

            End If

        End If


        '-------------
        ' Dimension
        ' overall
        ' If Dimmed from 1st to last grid line (and not from Gridline to Gridline) then it already includes the overall dimension.
        '-------------
        If dimOverall And Not overallDone Then
            '-------------
            ' Get References
            '-------------

            Dim overallRefList3 As New List(Of Reference)
            ' The overall string uses only the end references, so it is skipped when endRefs is
            ' empty.
            For Each r As Reference In endRefs
                overallRefList3.Add(r)
            Next

            '-------------
            ' DIMENSIONS
            '-------------
            If overallRefList3.Count <> 0 Then
                Dim pal As XYZ = p0.Subtract(vs.UpDirection.Multiply(dimSpace2))
                Dim pbl As XYZ = pal.Add(vs.RightDirection)

                Dim [dim] As Dimension = dims.CreateDimensionElement(vs, Line.CreateBound(pal, pbl), overallRefList3.myRefListasArray, dimType, offsetSmallDim, minimumOffsetDimsUp, False)
                If [dim] IsNot Nothing Then

                    'add dimension to return
                    createdDims.Add([dim])
                    dimSpace2 += dimSpace
                End If

            End If
        End If

        '-------------
        ' Reset Annotation Crop
        '-------------
        transStart("Resize Crop", False)

        ' Crop offsets are divided by the view scale. The bottom offset uses the final dimSpace2,
        ' which already includes one dimSpace for every string created.
        Dim offset As Double = dimSpace / vs.Scale
        Call vs.mySetAnnotationCrop(offset, offset, 0, dimSpace2 / vs.Scale, True, False, True)
        Call vs.myDisableAnnotationCrop()

        Call transStop(True, False, False)


        ' The list may be empty when no string could be created or kept.
        Return createdDims

    End Function

#End Region

End Class
