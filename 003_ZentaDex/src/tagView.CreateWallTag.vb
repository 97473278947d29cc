' Places an IndependentTag on an element, mostly walls, in a given view and then moves it into
' position. The tag starts at the element's bounding-box centre, at the wall's location-curve
' midpoint in plan-type views, or at a caller-supplied point. Elements from another document are
' tagged through a reference into a matching RevitLinkInstance. After rotation, in views looking
' straight up or down, a wall's tag is centred on the wall, pushed off its line and clash-checked,
' and then the transaction is committed and restarted. In other views, tags for long walls and
' distant ceilings are pulled toward the view centre or a text-origin point. Errors during
' creation are returned through failure with a Nothing result.
Option Explicit On
Imports System.Collections.Generic
Imports Autodesk.Revit.DB
Imports ZentaDex.Utils

Partial Public Class tagView
    ''' <summary>
    ''' Returns the new tag, or Nothing when no tag was made or creation threw. With detectClashes
    ''' False it returns right after rotation and skips all positioning. retClashMoveFailed is only
    ''' ever set to True here, never reset, so callers should pass in a fresh False.
    ''' </summary>
    Public Shared Function CreateIndependentWallTag(ele As Element,
           v As View,
           Optional document As Document = Nothing,
           Optional myTextOrigin As textOrigin = textOrigin.None,
           Optional ByRef failure As String = "",
           Optional tagRotation As Utils.tagRot = Utils.tagRot.Free,
           Optional cat As Category = Nothing,
           Optional t As Transaction = Nothing,
           Optional tlocal As Boolean = False,
           Optional ByRef retClashMoveFailed As Boolean = False,
           Optional ByVal tagMd As TagMode = TagMode.TM_ADDBY_CATEGORY,
           Optional ByVal minZofView As Double = -9999,
           Optional ByVal detectClashes As Boolean = True,
           Optional ByVal elementRef As Reference = Nothing,
           Optional ByVal definedTagPt As XYZ = Nothing) As IndependentTag

        Dim tmpOrientation As TagOrientation = TagOrientation.Horizontal
        Dim tagBBWidth As Double = 0
        Dim tagBBHeight As Double = 0
        ' False only when the view direction is within 1e-3 of straight up or down, so Not
        ' bIsFreeHorizontal below selects views looking along the Z axis.
        Dim bIsFreeHorizontal As Boolean = True
        Dim nDirection As XYZ = v.ViewDirection
        Dim nDirection2 As New XYZ(0, 0, 1)
        If nearlyequals(nDirection, nDirection2, 1.0E-03) _
                Or nearlyequals(v.ViewDirection, New XYZ(0, 0, -1), 1.0E-03) Then bIsFreeHorizontal = False
        Dim tagCurrentLocation As XYZ
        Dim tagLoc As XYZ
        tagLoc = myMidPoint(ele.BoundingBox(Nothing))

        ' The target box is measured only when a text origin is requested; otherwise tagBBWidth
        ' and tagBBHeight stay 0. For walls, tagLoc becomes the chosen origin point of the wall
        ' box, and later moves are measured from it.
        If myTextOrigin <> textOrigin.None Then
            Dim bm As BoundingBoxXYZ
            bm = ele.BoundingBox(v)
            If TypeOf ele Is Wall Then
                Dim bb As BoundingBoxXYZ
                bb = bbForWallWidthandHeight(TryCast(ele, Wall), v)
                tagBBWidth = myBBWidth(bb, Not bIsFreeHorizontal)
                tagBBHeight = myBBHeight(bb, Not bIsFreeHorizontal)
                tagLoc = myGetOriginPoints(bb, v.RightDirection)(myTextOrigin).OriginPt
            Else
                tagBBWidth = myBBWidth(bm, Not bIsFreeHorizontal)
                tagBBHeight = myBBHeight(bm, Not bIsFreeHorizontal)
            End If
        End If
        tagCurrentLocation = myMidPoint(ele.BoundingBox(Nothing))
        ' Matches any ViewType whose name contains "plan", such as FloorPlan or CeilingPlan. In
        ' those views a wall's tag starts at the normalized midpoint of its location curve instead
        ' of its bounding-box centre.
        If v.ViewType.ToString.ToLower.Contains("plan") Then
            Dim w As Wall
            w = TryCast(ele, Wall)
            If Not w Is Nothing Then
                Dim lc As Autodesk.Revit.DB.Location
                lc = w.Location
                If Not lc Is Nothing Then
                    Dim lcc As LocationCurve
                    lcc = TryCast(lc, LocationCurve)
                    If Not lcc Is Nothing Then
                        tagCurrentLocation = lcc.Curve.Evaluate(0.5, True)
                    End If
                End If

            End If
        End If
        Dim viewTrans As Transform
        viewTrans = Transform.Identity
        Dim TagRevitLinkInstances As List(Of RevitLinkInstance) = New List(Of RevitLinkInstance) From {}
        ' A differing PathName is taken to mean the element lives in a linked file, so the link
        ' instances holding it are collected from the view's document.
        If Not ele.Document.PathName = v.Document.PathName Then
            TagRevitLinkInstances = getRevitLinkInstancesOfElement(ele, v.Document)
        End If
        Dim bPlaceOnWorkPlane As Boolean = False
        Dim newTag As IndependentTag = Nothing
        Dim tmpTagLocation As XYZ

        ' viewTrans is the identity, so this is tagCurrentLocation unchanged unless definedTagPt
        ' overrides it.
        tmpTagLocation = viewTrans.OfPoint(tagCurrentLocation)
        If definedTagPt IsNot Nothing Then tmpTagLocation = definedTagPt
        Try
            If ele.Document.PathName = v.Document.PathName Then
                Dim tagEleRef As New Reference(ele)
                newTag = IndependentTag.Create(v.Document,
                                v.Id,
                                New Reference(ele),
                                bPlaceOnWorkPlane,
                                tagMd,
                                tmpOrientation,
                                tmpTagLocation)
            Else
                '  is not the same doc, need to find the link
                If elementRef Is Nothing Then
                    For Each r In TagRevitLinkInstances
                        Dim totalTrans As Transform
                        totalTrans = r.GetTotalTransform
                        Dim tagEleRef As Reference
                        tagEleRef = (New Reference(ele)).CreateLinkReference(r)
                        ' A tag is created for the first link instance whose reference matches.
                        If tagEleRef.ElementId.IntegerValue = r.Id.IntegerValue Then

                            newTag = IndependentTag.Create(
                                v.Document,
                                v.Id,
                                tagEleRef,
                                bPlaceOnWorkPlane,
                                tagMd,
                                tmpOrientation,
                                tmpTagLocation)
                            Exit For

                        End If
                    Next
                Else
                    ' With a supplied reference, only the link instance whose Id equals its
                    ' ElementId gets a tag, and elementRef is passed as is without
                    ' CreateLinkReference.
                    For Each r In TagRevitLinkInstances
                        If elementRef.ElementId.IntegerValue = r.Id.IntegerValue Then
                            Dim totaltransform As Transform = r.GetTotalTransform
                            newTag = IndependentTag.Create(v.Document, v.Id, elementRef,
                                                           bPlaceOnWorkPlane, tagMd, tmpOrientation, tmpTagLocation)
                        End If
                    Next
                End If

            End If
            If Not newTag Is Nothing Then
                myRotateTag(newTag, tagRotation)
            End If

            If Not detectClashes OrElse newTag Is Nothing Then Return newTag

        Catch ex As Exception
            ' Only exceptions from creation and rotation are caught; failures in the positioning
            ' below propagate to the caller.
            failure = ex.Message
            Return Nothing
        End Try
        Dim bb1 As BoundingBoxXYZ
        bb1 = newTag.BoundingBox(v)
        ' first test if text fits
        Dim tagWidth As Double
        tagWidth = myBBWidth(bb1, Not bIsFreeHorizontal)
        Dim tagHeight As Double
        tagHeight = myBBHeight(bb1, Not bIsFreeHorizontal)

        Dim fitsWidth As Double
        fitsWidth = tagWidth / tagBBWidth

        ' The tag turns vertical when that is requested, or under Free rotation when it is wider
        ' than the target box yet fits the box's height. For example, a width of 4 against a box 1
        ' wide and 10 tall gives 4>1, 10>1 and 4<10, so the tag turns and its width and height are
        ' swapped.
        If Not bIsFreeHorizontal Then
            ' is vertical view
            ' rotate to free 
            If (tagRotation = Utils.tagRot.Vertical) OrElse
           (tagRotation = Utils.tagRot.Free AndAlso
           tagWidth > tagBBWidth AndAlso
           tagBBHeight > tagBBWidth AndAlso
           tagWidth < tagBBHeight) Then
                If Not newTag.Parameter(BuiltInParameter.TAG_ORIENTATION_PARAM).IsReadOnly Then
                    ' When the parameter is read-only this whole step is skipped, and the sizes
                    ' are not swapped.
                    newTag.Parameter(BuiltInParameter.TAG_ORIENTATION_PARAM).Set(1)
                    bb1 = newTag.BoundingBox(v)
                    Dim tmp As Double
                    tmp = tagWidth
                    tagWidth = tagHeight
                    tagHeight = tmp
                End If
            End If
            ' move to midle
            Dim w10 As Wall
            w10 = TryCast(ele, Wall)
            If Not w10 Is Nothing Then
                Dim ln As LocationCurve
                ln = TryCast(w10.Location, LocationCurve)

                Dim wallCrv As Curve
                wallCrv = ln.Curve
                Dim crvMid As XYZ
                crvMid = ln.Curve.Evaluate(0.5, True)
                ' The shift is measured from the tag head. For example, a head at (5,0,0) and a
                ' midpoint of (5,2,0) move the tag by (0,2,0).
                ElementTransformUtils.MoveElement(newTag.Document, newTag.Id, crvMid.Subtract(newTag.TagHeadPosition))
                Dim vNorm As XYZ
                ' The offset is 0.6 of the larger tag dimension, along the normalized result of
                ' vectorNormal for the wall's tangent at mid-curve; a 2 by 0.5 tag moves 1.2 off
                ' the wall line.
                vNorm = XYZMath.vectorNormal(ln.Curve.ComputeDerivatives(0.5, True).BasisX).Normalize
                ElementTransformUtils.MoveElement(newTag.Document, newTag.Id,
                                              vNorm.Multiply(Math.Max(tagWidth, tagHeight) * 0.6)
                                             )


                If Not detectClashes Then
                    Return newTag
                End If
                Dim tagHead As XYZ
                Dim tagOut1 As XYZ
                Dim bClash As Boolean
                tagHead = newTag.TagHeadPosition
                ' detect clashes
                tagOut1 = clashDetectWallPlan(v, tagHead, newTag, wallCrv, bClash)

                ' On a clash the tag stays at its offset position and only the flag is raised;
                ' otherwise it moves from its head to the point clashDetectWallPlan returned.
                If bClash Then
                    retClashMoveFailed = True
                End If

                ' The move uses document when one is given, otherwise the tag's own document.
                If Not bClash Then ElementTransformUtils.MoveElement(
                          If(document, newTag.Document),
                          newTag.Id,
                          tagOut1 - tagHead)

                ' Commits the tag and its moves, then reopens a transaction. With tlocal, the
                ' caller's t is committed and restarted, so it must already be started; otherwise
                ' the transStop and transStart helpers are used under the name TagView.
                If tlocal Then
                    t.Commit()
                    t.Start()
                Else
                    transStop(False, False, False)
                    transStart("TagView", False)
                End If
            End If
        Else
            Dim w10 As Wall
            w10 = TryCast(ele, Wall)
            If Not w10 Is Nothing Then
                Dim wallLength As Double
                wallLength = TryCast(TryCast(w10.Location, LocationCurve), LocationCurve).Curve.Length
                Dim v14 As ViewSection
                v14 = TryCast(v, ViewSection)
                If Not v14 Is Nothing Then
                    Dim cropWidth As Double
                    cropWidth = CropBoxWidth(v14)
                    ' Only long walls are recentred: with a crop width of 50, a 60-long wall
                    ' exceeds 55 and moves. The shift is the vector from tagLoc to the view
                    ' midpoint, so the tag lands exactly there only if it started at tagLoc.
                    If wallLength > (cropWidth * 1.1) Then
                        ElementTransformUtils.MoveElement(
                        newTag.Document,
                        newTag.Id,
                        myViewMidPtandBB(v14).Subtract(tagLoc))
                    End If
                End If

                If myTextOrigin <> textOrigin.MiddleCenter AndAlso TypeOf ele Is Wall Then
                    Dim bb As BoundingBoxXYZ
                    bb = bbForWallWidthandHeight(TryCast(ele, Wall), v)
                    tagBBWidth = myBBWidth(bb, Not bIsFreeHorizontal)
                    tagBBHeight = myBBHeight(bb, Not bIsFreeHorizontal)
                    Dim tagLoc1 As XYZ
                    ' The negated tag width and height are passed with the wall box when picking
                    ' the origin point, and the move is again measured from tagLoc.
                    tagLoc1 = myGetOriginPoints(bb, v.RightDirection, -1 * tagWidth, -1 * tagHeight)(myTextOrigin).OriginPt
                    ElementTransformUtils.MoveElement(newTag.Document, newTag.Id, tagLoc1.Subtract(tagLoc))
                End If
            Else
                If TypeOf ele Is Ceiling Then
                    Dim vc As ViewSection = TryCast(v, ViewSection)
                    Dim meoView As XYZ = myViewMidPtandBB(vc)
                    Dim tagLocCeiling As XYZ = New XYZ(meoView.X, meoView.Y, tagLoc.Z)
                    Dim ctrdist As Double = XYZMath.FindDistance(tagLoc, tagLocCeiling, False)
                    ' The move happens only when FindDistance between the ceiling point and the
                    ' view-centre point at the same height exceeds half the crop width.
                    If ctrdist > CropBoxWidth(vc) / 2 Then
                        '  Ceiling too far from center, move to center
                        If tagHeight = 0 Then tagHeight = vc.Scale * 0.01
                        Dim newTagLoc As New XYZ(tagLoc.X, tagLoc.Y, tagLoc.Z - tagHeight)
                        ' The shift takes X and Y to the view centre and raises the tag by
                        ' tagHeight, because newTagLoc sits tagHeight below tagLoc.
                        ElementTransformUtils.MoveElement(newTag.Document, newTag.Id, tagLocCeiling.Subtract(newTagLoc))
                    End If
                End If
            End If
        End If
        ' Both view kinds end here after positioning; in the Z-axis branch, elements that are not
        ' walls come back without any move.
        Return newTag
    End Function

End Class
