' Finds a clash-free position for an IndependentTag in a view and collects walls and ceilings seen
' in an elevation. The three clash routines share one loop. Each shifts the tag's bounding-box
' corners by a candidate step and builds an Outline from them. It tests that outline against every
' candidate element's box in the view, allowing a tolerance of 5% of the tag width. On the first
' overlap it advances the step and restarts the scan, and once a step passes the whole list it
' applies that step to the caller's point. They return the input point unchanged when the shared
' flag tagViewClashDetect is off or the tag has no box in the view, and they report the result
' through retClashMvFailed. Candidate steps come from moveWallTagPlanPt, moveTagPlanPt or
' movePtUsingOriginPts, and superFamilies and Command.debugAr are read as shared settings.
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports System.ComponentModel
Imports Autodesk.Revit.DB.Events

Partial Public Class tagView
    Implements IExternalCommand

    ''' <summary>
    ''' Moves pt to one of eight spots around a fixture. The offset is the vector between two origin
    ''' points in fampts, plus x along a negated horizontal direction and/or y along a vertical
    ''' direction. fampts must hold the TopCenter, BottomCenter, MiddleLeft, MiddleRight and
    ''' MiddleCenter entries that each case reads. Any ind matching no case, MiddleCenter included,
    ''' returns Nothing.
    ''' </summary>
    Public Shared Function movePtUsingOriginPts(pt As XYZ, fampts As SortedList(Of textOrigin, myBoundingboxOriginsandVectors), ind As Integer, x As Double, y As Double, invert As Boolean) As XYZ
        Dim rPt As XYZ = Nothing

        ' Without invert, each side case reads its own side's origin. For example, with
        ' MiddleRight minus MiddleCenter = (3,0,0), a negated direction of (1,0,0) and x = 1,
        ' MiddleRight gives pt + (4,0,0).
        If Not invert Then
            Select Case ind
                Case textOrigin.TopCenter
                    Dim toppt As XYZ = fampts(textOrigin.TopCenter).OriginPt
                    Dim midPt As XYZ = fampts(textOrigin.MiddleCenter).OriginPt
                    Dim vecy As XYZ = toppt.Subtract(midPt)

                    ' Vertical cases add the TopCenter-to-MiddleCenter difference plus y times
                    ' BottomCenter's vertical direction. For example, with TopCenter 2 above
                    ' MiddleCenter, a vertical direction of (0,1,0) and y = 1.5, pt moves up by
                    ' 3.5.
                    rPt = pt.Add(vecy).Add(fampts(textOrigin.BottomCenter).VerticalDirection.Multiply(y))
                Case textOrigin.BottomCenter
                    Dim topPt As XYZ = fampts(textOrigin.BottomCenter).OriginPt
                    Dim midPt As XYZ = fampts(textOrigin.MiddleCenter).OriginPt
                    Dim vecy As XYZ = topPt.Subtract(midPt)

                    rPt = pt.Add(vecy).Add(fampts(textOrigin.TopCenter).VerticalDirection.Multiply(y))

                Case textOrigin.MiddleRight
                    Dim rightPt As XYZ = fampts(textOrigin.MiddleRight).OriginPt
                    Dim midPt As XYZ = fampts(textOrigin.MiddleCenter).OriginPt
                    Dim vecx As XYZ = rightPt.Subtract(midPt)

                    rPt = pt.Add(vecx).Add(fampts(textOrigin.MiddleRight).HorizontalDirection.Negate.Multiply(x))

                Case textOrigin.MiddleLeft
                    Dim leftPt As XYZ = fampts(textOrigin.MiddleLeft).OriginPt
                    Dim midPt As XYZ = fampts(textOrigin.MiddleCenter).OriginPt
                    Dim vecx As XYZ = leftPt.Subtract(midPt)

                    rPt = pt.Add(vecx).Add(fampts(textOrigin.MiddleLeft).HorizontalDirection.Negate.Multiply(x))

                ' Corner cases combine both moves: the offset between a side origin and the
                ' opposite center origin, plus the x step and the y step.
                Case textOrigin.TopRight
                    Dim rightPt As XYZ = fampts(textOrigin.MiddleRight).OriginPt
                    Dim bottomPt As XYZ = fampts(textOrigin.BottomCenter).OriginPt
                    Dim vecy As XYZ = rightPt.Subtract(bottomPt)

                    rPt = pt.Add(vecy).Add(fampts(textOrigin.MiddleRight).HorizontalDirection.Negate.Multiply(x)).Add(fampts(textOrigin.BottomCenter).VerticalDirection.Multiply(y))

                Case textOrigin.TopLeft
                    Dim leftPt As XYZ = fampts(textOrigin.MiddleLeft).OriginPt
                    Dim bottomPt As XYZ = fampts(textOrigin.BottomCenter).OriginPt
                    Dim vecy As XYZ = leftPt.Subtract(bottomPt)

                    rPt = pt.Add(vecy).Add(fampts(textOrigin.MiddleLeft).HorizontalDirection.Negate.Multiply(x)).Add(fampts(textOrigin.BottomCenter).VerticalDirection.Multiply(y))

                Case textOrigin.BottomRight
                    Dim rightPt As XYZ = fampts(textOrigin.MiddleRight).OriginPt
                    Dim topPt As XYZ = fampts(textOrigin.TopCenter).OriginPt
                    Dim vecy As XYZ = rightPt.Subtract(topPt)

                    rPt = pt.Add(vecy).Add(fampts(textOrigin.MiddleRight).HorizontalDirection.Negate.Multiply(x)).Add(fampts(textOrigin.TopCenter).VerticalDirection.Multiply(y))

                Case textOrigin.BottomLeft
                    Dim leftPt As XYZ = fampts(textOrigin.MiddleLeft).OriginPt
                    Dim topPt As XYZ = fampts(textOrigin.TopCenter).OriginPt
                    Dim vecy As XYZ = leftPt.Subtract(topPt)

                    rPt = pt.Add(vecy).Add(fampts(textOrigin.MiddleLeft).HorizontalDirection.Negate.Multiply(x)).Add(fampts(textOrigin.TopCenter).VerticalDirection.Multiply(y))
            End Select
        Else
            ' With invert, each left/right request reads the mirrored side's data, so MiddleLeft
            ' returns what MiddleRight does without invert. TopCenter and BottomCenter behave the
            ' same in both branches.
            Select Case ind
                Case textOrigin.TopCenter
                    Dim toppt As XYZ = fampts(textOrigin.TopCenter).OriginPt
                    Dim midPt As XYZ = fampts(textOrigin.MiddleCenter).OriginPt
                    Dim vecy As XYZ = toppt.Subtract(midPt)

                    rPt = pt.Add(vecy).Add(fampts(textOrigin.BottomCenter).VerticalDirection.Multiply(y))
                Case textOrigin.BottomCenter
                    Dim topPt As XYZ = fampts(textOrigin.BottomCenter).OriginPt
                    Dim midPt As XYZ = fampts(textOrigin.MiddleCenter).OriginPt
                    Dim vecy As XYZ = topPt.Subtract(midPt)

                    rPt = pt.Add(vecy).Add(fampts(textOrigin.TopCenter).VerticalDirection.Multiply(y))

                Case textOrigin.MiddleLeft
                    Dim rightPt As XYZ = fampts(textOrigin.MiddleRight).OriginPt
                    Dim midPt As XYZ = fampts(textOrigin.MiddleCenter).OriginPt
                    Dim vecx As XYZ = rightPt.Subtract(midPt)

                    rPt = pt.Add(vecx).Add(fampts(textOrigin.MiddleRight).HorizontalDirection.Negate.Multiply(x))

                Case textOrigin.MiddleRight
                    Dim leftPt As XYZ = fampts(textOrigin.MiddleLeft).OriginPt
                    Dim midPt As XYZ = fampts(textOrigin.MiddleCenter).OriginPt
                    Dim vecx As XYZ = leftPt.Subtract(midPt)

                    rPt = pt.Add(vecx).Add(fampts(textOrigin.MiddleLeft).HorizontalDirection.Negate.Multiply(x))

                Case textOrigin.TopRight
                    Dim leftPt As XYZ = fampts(textOrigin.MiddleLeft).OriginPt
                    Dim bottomPt As XYZ = fampts(textOrigin.BottomCenter).OriginPt
                    Dim vecy As XYZ = leftPt.Subtract(bottomPt)

                    rPt = pt.Add(vecy).Add(fampts(textOrigin.MiddleLeft).HorizontalDirection.Negate.Multiply(x)).Add(fampts(textOrigin.BottomCenter).VerticalDirection.Multiply(y))

                Case textOrigin.TopLeft
                    Dim rightPt As XYZ = fampts(textOrigin.MiddleRight).OriginPt
                    Dim bottomPt As XYZ = fampts(textOrigin.BottomCenter).OriginPt
                    Dim vecy As XYZ = rightPt.Subtract(bottomPt)

                    rPt = pt.Add(vecy).Add(fampts(textOrigin.MiddleRight).HorizontalDirection.Negate.Multiply(x)).Add(fampts(textOrigin.BottomCenter).VerticalDirection.Multiply(y))

                Case textOrigin.BottomRight
                    Dim leftPt As XYZ = fampts(textOrigin.MiddleLeft).OriginPt
                    Dim topPt As XYZ = fampts(textOrigin.TopCenter).OriginPt
                    Dim vecy As XYZ = leftPt.Subtract(topPt)

                    rPt = pt.Add(vecy).Add(fampts(textOrigin.MiddleLeft).HorizontalDirection.Negate.Multiply(x)).Add(fampts(textOrigin.TopCenter).VerticalDirection.Multiply(y))

                Case textOrigin.BottomLeft
                    Dim rightPt As XYZ = fampts(textOrigin.MiddleRight).OriginPt
                    Dim topPt As XYZ = fampts(textOrigin.TopCenter).OriginPt
                    Dim vecy As XYZ = rightPt.Subtract(topPt)

                    rPt = pt.Add(vecy).Add(fampts(textOrigin.MiddleRight).HorizontalDirection.Negate.Multiply(x)).Add(fampts(textOrigin.TopCenter).VerticalDirection.Multiply(y))
            End Select
        End If
        ' rPt is still Nothing here when ind matched no case.
        Return rPt
    End Function

    ''' <summary>
    ''' Wall-tag variant: it steps the tag through moveWallTagPlanPt offsets and tests the result
    ''' against tags and spatial tags only, not fixtures. After nine clashing steps it gives up,
    ''' returning pt and setting retClashMvFailed.
    ''' </summary>
    Public Shared Function clashDetectWallPlan(v As View, pt As XYZ, it As IndependentTag, c As Curve, ByRef retClashMvFailed As Boolean) As XYZ
        If Not tagViewClashDetect Then
            Return pt
        End If

        Dim cropboxXDir As XYZ = v.RightDirection

        ' The point is returned unmoved unless the angle of the view's right direction passes
        ' isSquareRadianAngle within 0.001.
        If Not isSquareRadianAngle(vectorToAngle(cropboxXDir, False, True, False, Nothing, False), 0.001) Then
            Return pt
        End If

        Dim bboxworld = it.BoundingBox(v)

        If bboxworld Is Nothing Then
            Return pt
        End If

        ' The tag box is taken into the crop box's local frame before its width and height are
        ' measured; its outline is stepped in world coordinates, as the elements' boxes are.
        Dim minpt = v.CropBox.Transform.Inverse.OfPoint(bboxworld.Min)
        Dim maxpt = v.CropBox.Transform.Inverse.OfPoint(bboxworld.Max)

        ' Only tagWidth feeds the clash tolerance below.
        Dim bboxlocal As New BoundingBoxXYZ
        bboxlocal.Min = minpt
        bboxlocal.Max = maxpt
        Dim tagWidth As Double = myBBWidth(bboxlocal, True)
        Dim tagHeight As Double = myBBHeight(bboxlocal, True)

        ' The candidates are gathered once, before the loop. Every retry tests against this same
        ' list, so elements moved during the search are not seen.
        Dim tagls = getTagsofCategoriesInView(v, Nothing)
        Dim clashlist As New List(Of Element)

        For Each e As Element In tagls
            clashlist.Add(e)
        Next

        Dim stl = getSpatialTagsofCategoriesInView(v, Nothing)

        For Each e As Element In stl
            clashlist.Add(e)
        Next


        ' The step order is 0, 1, 2, 3, 4, then -1, -2, -3, -4. A clash at 4 makes 5, which flips
        ' countMult and restarts at -1. A clash at -4 makes -5, which fails.
        Dim countIncrement As Integer = 0
        Dim countMult As Integer = 1

        While True
            ' Both corners get the same step, so the outline is the tag's own box translated,
            ' keeping its size.
            Dim newminpt As XYZ = moveWallTagPlanPt(bboxworld.Min, it, v, countIncrement, c)
            Dim newmaxpt As XYZ = moveWallTagPlanPt(bboxworld.Max, it, v, countIncrement, c)

            Debug.Print("Min: " + strXYZ(newminpt, False, ",", True))
            Debug.Print("Max: " + strXYZ(newmaxpt, False, ",", True))

            Dim tagOutline As New Outline(newminpt, newmaxpt)

            For Each ele As Element In clashlist

                ' The tag never clashes with itself. Elements it tags are skipped just below.
                If Not ele.Id.IntegerValue.Equals(it.Id.IntegerValue) Then
                    Dim idls As List(Of ElementId) = it.GetTaggedLocalElementIds

                    If idls.Count > 0 AndAlso myContainsElementID(idls, ele.Id) = True Then
                        Continue For
                    End If

                    Dim bbworld = ele.BoundingBox(v)

                    ' The element box is taken to world coordinates through its own transform, so
                    ' it can be compared with the tag outline.
                    Dim eleminpt = bbworld.Transform.OfPoint(bbworld.Min)
                    Dim elemaxpt = bbworld.Transform.OfPoint(bbworld.Max)

                    Debug.Print("-Min: " + strXYZ(eleminpt, False, ",", True))
                    Debug.Print("-Max: " + strXYZ(elemaxpt, False, ",", True))

                    ' Both element corners are pinned to the tag's top Z. The flat box then lies
                    ' inside the tag's Z range, and only X and Y overlap decides a clash.
                    Dim outlinezminmax As New Outline(New XYZ(eleminpt.X, eleminpt.Y, tagOutline.MaximumPoint.Z), New XYZ(elemaxpt.X, elemaxpt.Y, tagOutline.MaximumPoint.Z))

                    ' Boxes count as clashing even when separated by up to 5% of the tag width. A
                    ' tag 2 wide clashes with anything within 0.1.
                    If outlinezminmax.Intersects(tagOutline, 0.05 * tagWidth) Then
                        countIncrement += countMult
                        If countIncrement > 4 Then
                            countMult = -1
                            countIncrement = -1
                        End If
                        If countIncrement < -4 Then
                            retClashMvFailed = True
                            writelog(" -- Failed to find a clash free location", "", False, False, False, False, False, False)
                            Return pt
                        End If
                        Debug.Print("Outlines intersect, ID: " + ele.Id.ToString + " " + ele.GetType.ToString + " " + ele.Name)
                        ' The jump lands just before End While, so the While restarts with the new
                        ' step and rescans the whole list.
                        GoTo endwhile
                    End If
                End If
            Next

            ' Reached only when every element passed for the current step, so countIncrement holds
            ' the chosen step.
            Exit While
endwhile:
        End While

        Debug.Print("Clash Count = " + CStr(countIncrement))
        writelog(" -- Free location found", "", False, False, False, False, False, False)
        retClashMvFailed = False

        ' The winning step is applied to pt, not to the box corners, so the caller gets its own
        ' anchor shifted.
        Return moveWallTagPlanPt(pt, it, v, countIncrement, c)

    End Function

    ''' <summary>
    ''' Plan variant: it also tests against the fixtures in allfams, skipping instances of families
    ''' listed in superFamilies. Steps run 0 to 4 through moveTagPlanPt, and a clash at step 4
    ''' fails.
    ''' </summary>
    Public Shared Function clashDetectPlan(v As View, pt As XYZ, it As IndependentTag, fampts As SortedList(Of textOrigin, myBoundingboxOriginsandVectors), allfams As List(Of FamilyInstance), ByRef retClashMvFailed As Boolean, rmArea As Double) As XYZ

        If Not tagViewClashDetect Then
            Return pt
        End If

        Dim cropboxXDir As XYZ = v.RightDirection

        If Not isSquareRadianAngle(vectorToAngle(cropboxXDir, False, True, False, Nothing, False), 0.001) Then
            Return pt
        End If

        Dim bboxworld = it.BoundingBox(v)

        If bboxworld Is Nothing Then
            Return pt
        End If

        Dim minpt = v.CropBox.Transform.Inverse.OfPoint(bboxworld.Min)
        Dim maxpt = v.CropBox.Transform.Inverse.OfPoint(bboxworld.Max)

        Dim bboxlocal As New BoundingBoxXYZ
        bboxlocal.Min = minpt
        bboxlocal.Max = maxpt
        Dim tagWidth As Double = myBBWidth(bboxlocal, True)
        Dim tagHeight As Double = myBBHeight(bboxlocal, True)

        If Not fampts Is Nothing Then
            Dim dir As XYZ = fampts(textOrigin.BottomLeft).HorizontalDirection
            nearlyequals(dir, v.RightDirection, 0.001, False, False, -1.0)
        End If

        Dim tagls = getTagsofCategoriesInView(v, Nothing)
        Dim clashlist As New List(Of Element)

        For Each e As Element In tagls
            clashlist.Add(e)
        Next

        Dim stl = getSpatialTagsofCategoriesInView(v, Nothing)

        For Each e As Element In stl
            clashlist.Add(e)
        Next

        ' Fixtures are added after the tags, so a fixture clash is found only when no earlier tag
        ' clashed first.
        For Each f In allfams
            clashlist.Add(f)
        Next

        Dim countIncrement As Integer = 0

        While True
            ' Unlike the wall variant, steps only grow. Five positions, 0 through 4, are tried.
            Dim newminpt As XYZ = moveTagPlanPt(bboxworld.Min, it, v, countIncrement)
            Dim newmaxpt As XYZ = moveTagPlanPt(bboxworld.Max, it, v, countIncrement)

            Dim tagOutline As New Outline(newminpt, newmaxpt)
            If Command.debugAr = True Then
                ' The logged density is rmArea divided by the candidate count.
                writelog("Clash Plan Detect Count: " + CStr(clashlist.Count) + ", Density: " + FormatNumber(rmArea / clashlist.Count, 2), "", False, False, False, False, False, False)
            End If

            For Each ele As Element In clashlist

                If Not ele.Id.IntegerValue.Equals(it.Id.IntegerValue) Then
                    ' Here GetTaggedElementIds is used, while the other two routines use
                    ' GetTaggedLocalElementIds.
                    Dim idls As List(Of ElementId) = it.GetTaggedElementIds

                    If idls.Count > 0 AndAlso myContainsElementID(idls, ele.Id) = True Then
                        Continue For
                    End If

                    Dim famc = TryCast(ele, FamilyInstance)

                    ' Instances of a family listed in superFamilies never block a tag.
                    If Not famc Is Nothing AndAlso superFamilies.Contains(famc.Symbol.Family.Id) Then
                        Continue For
                    End If

                    Dim bbworld = ele.BoundingBox(v)

                    Dim eleminpt = bbworld.Transform.OfPoint(bbworld.Min)
                    Dim elemaxpt = bbworld.Transform.OfPoint(bbworld.Max)
                    Dim outlinezminmax As New Outline(New XYZ(eleminpt.X, eleminpt.Y, tagOutline.MaximumPoint.Z), New XYZ(elemaxpt.X, elemaxpt.Y, tagOutline.MaximumPoint.Z))

                    If outlinezminmax.Intersects(tagOutline, 0.05 * tagWidth) Then
                        ' A clash at step 4 makes 5, which fails at once and leaves pt unmoved.
                        countIncrement += 1
                        If countIncrement > 4 Then
                            retClashMvFailed = True
                            writelog(" -- Failed to find a clash free location", "", False, False, False, False, False, False)
                            Return pt
                        End If
                        Debug.Print("Outlines intersect, ID: " + ele.Id.ToString + " " + ele.GetType.ToString + " " + ele.Name)
                        GoTo endwhile
                    End If
                End If
            Next

            Exit While
endwhile:
        End While

        Debug.Print("Clash Count = " + CStr(countIncrement))
        writelog(" -- Free location found", "", False, False, False, False, False, False)
        retClashMvFailed = False

        ' The chosen step is applied to pt through the same moveTagPlanPt call used for the
        ' corners.
        Return moveTagPlanPt(pt, it, v, countIncrement)

    End Function

    ''' <summary>
    ''' Tries up to eight positions around a fixture, taken from its fampts origin points. It
    ''' returns the first position whose outline clears all tags, spatial tags and fixtures,
    ''' ignoring the tag itself and what it tags. An eighth clash returns pt with retClashMvFailed
    ''' set. Unlike the plan routines, it writes no log on either outcome.
    ''' </summary>
    Public Shared Function clashDetect(v As View, pt As XYZ, it As IndependentTag, fampts As SortedList(Of textOrigin, myBoundingboxOriginsandVectors), allfams As List(Of FamilyInstance), ByRef retClashMvFailed As Boolean) As XYZ

        If Not tagViewClashDetect Then
            Return pt
        End If

        Dim bboxworld = it.BoundingBox(v)

        If bboxworld Is Nothing Then
            Return pt
        End If
        ' Here the tag box stays in world coordinates, while the plan routines measure its width
        ' and height in crop-box local coordinates.
        Dim minpt = bboxworld.Transform.OfPoint(bboxworld.Min)
        Dim maxpt = bboxworld.Transform.OfPoint(bboxworld.Max)
        Dim tagWidth As Double = myBBWidth(bboxworld, False)
        Dim tagHeight As Double = myBBHeight(bboxworld, False)

        ' wdir is True when the fixture's BottomLeft horizontal direction differs from the view's
        ' right direction. It makes movePtUsingOriginPts use the mirrored left/right data.
        Dim wdir As Boolean = False


        ' fampts is used here without a Nothing check, so callers must supply it with a BottomLeft
        ' entry.
        wdir = Not nearlyequals(fampts(textOrigin.BottomLeft).HorizontalDirection, v.RightDirection, 0.001, False, False, -1.0)

        Dim tagls = getTagsofCategoriesInView(v, Nothing)
        Dim clashlist As New List(Of Element)

        For Each e As Element In tagls
            clashlist.Add(e)
        Next

        Dim stl = getSpatialTagsofCategoriesInView(v, Nothing)

        For Each e As Element In stl
            clashlist.Add(e)
        Next

        For Each f In allfams
            clashlist.Add(f)
        Next

        Dim countIncrement As Integer = 1

        While True
            ' countIncrement is passed as the ind argument and compared against textOrigin
            ' values. Candidate spots are therefore tried in the enum's numeric order, from 1
            ' up to 9, skipping MiddleCenter (5), the one value that matches no case and would
            ' make movePtUsingOriginPts return Nothing.
            Dim newminpt As XYZ = movePtUsingOriginPts(minpt, fampts, countIncrement, tagWidth / 2 + 0.1, tagHeight / 2 + 0.1, wdir)
            Dim newmaxpt As XYZ = movePtUsingOriginPts(maxpt, fampts, countIncrement, tagWidth / 2 + 0.1, tagHeight / 2 + 0.1, wdir)

            Dim tagOutline As New Outline(newminpt, newmaxpt)

            If Command.debugAr = True Then
                writelog("Clash Detect Count: " + CStr(clashlist.Count), "", False, False, False, False, False, False)
            End If

            For Each ele As Element In clashlist

                If Not ele.Id.IntegerValue.Equals(it.Id.IntegerValue) Then
                    Dim idls As List(Of ElementId) = it.GetTaggedLocalElementIds

                    If idls.Count > 0 AndAlso myContainsElementID(idls, ele.Id) = True Then
                        Continue For
                    End If

                    Dim famc = TryCast(ele, FamilyInstance)

                    If Not famc Is Nothing AndAlso superFamilies.Contains(famc.Symbol.Family.Id) Then
                        Continue For
                    End If

                    Dim bbworld = ele.BoundingBox(v)

                    Dim eleminpt = bbworld.Transform.OfPoint(bbworld.Min)
                    Dim elemaxpt = bbworld.Transform.OfPoint(bbworld.Max)

                    ' Unlike the plan routines, this element box keeps its own Z range, so the
                    ' overlap test is fully 3D.
                    Dim elebb As New Outline(eleminpt, elemaxpt)

                    If elebb.Intersects(tagOutline, 0.05 * tagWidth) Then
                        Debug.Print("Clash with: " + ele.Name)
                        countIncrement += 1
                        ' Step 5 is skipped because movePtUsingOriginPts has no case for
                        ' MiddleCenter.
                        If countIncrement = textOrigin.MiddleCenter Then countIncrement += 1
                        If countIncrement > textOrigin.TopRight Then
                            retClashMvFailed = True
                            Return pt
                        End If
                        Debug.Print("Outlines intersect, ID: " + ele.Id.ToString + " " + ele.GetType.ToString + " " + ele.Name)
                        GoTo endwhile
                    End If
                End If
            Next

            Exit While
endwhile:
        End While

        Debug.Print("Clash Count = " + CStr(countIncrement))
        retClashMvFailed = False

        ' The winning position index is applied to pt with the same offsets, so pt moves exactly
        ' as the tested outline did.
        Return movePtUsingOriginPts(pt, fampts, countIncrement, tagWidth / 2 + 0.1, tagHeight / 2 + 0.1, wdir)

    End Function

    ''' <summary>
    ''' Returns elements of category cat from the view. With wallMatchesViewDirection, only walls
    ''' facing along the view direction and all ceilings are kept. Every other element is dropped.
    ''' It returns Nothing when cat is Nothing.
    ''' </summary>
    Public Shared Function updGetWallInstancesinElevationView(v As View, cat As Category, Optional wallMatchesViewDirection As Boolean = True, Optional includelinks As Boolean = False, Optional ByRef refLis As List(Of Reference) = Nothing) As List(Of Element)
        Dim fl = New FilteredElementCollector(v.Document, v.Id)

        If Not cat Is Nothing Then
            Dim elemList As New List(Of Element)

            Dim catls As New List(Of Category)
            catls.Add(cat)
            Dim foundRefs = New List(Of Reference)

            ' foundRefs receives one reference per element found, linked ones included. The filter
            ' below works from these references.
            elemList = updGetMultiCatElementsinElevationView(v, Nothing, catls, False, includelinks, foundRefs, True)

            ' refLis gets each kept element's reference appended, in the same order as the
            ' returned list.
            If wallMatchesViewDirection = True Then
                Dim newlist As New List(Of Element)

                For Each r As Reference In foundRefs
                    Dim rf As Reference = r

                    Dim w = TryCast(myGetElement(rf, Nothing), Wall)
                    If Not w Is Nothing Then

                        ' A non-Nothing link instance means the wall lives in a linked model, so
                        ' its orientation must be transformed into host coordinates.
                        Dim l = myGetLinkInstance(r)

                        If l Is Nothing Then
                            If Not w.Orientation Is Nothing AndAlso nearlyequals(w.Orientation, v.ViewDirection, 0.001, False, True, -1.0) Then
                                newlist.Add(w)
                                refLis.Add(r)
                            End If
                        Else
                            ' The link transform turns the wall's orientation into host
                            ' coordinates before it is compared with the view direction.
                            If Not w.Orientation Is Nothing AndAlso nearlyequals(l.GetTransform.OfVector(w.Orientation), v.ViewDirection, 0.001, False, True, -1.0) Then
                                newlist.Add(w)
                                refLis.Add(r)
                            End If
                        End If
                    Else
                        ' Ceilings are kept without any direction test.
                        Dim c = TryCast(myGetElement(r, Nothing), Ceiling)
                        If Not c Is Nothing Then
                            newlist.Add(c)
                            refLis.Add(r)
                        End If
                    End If
                Next

                Return newlist
            Else

                ' Without the direction filter, every element found is returned and refLis is left
                ' untouched.
                Return elemList

            End If
        End If

        ' Reached only when cat is Nothing.
        Return Nothing
    End Function

End Class
