' Helpers for Revit geometry and views. They cover tolerance-based key lookup in sorted lists,
' wrapping lines into myRoomLines records and picking their main or back lines, and building or
' projecting curve loops onto a section's plane. Other helpers grow lines and crop boxes, format
' curves as text, and measure a view's crop width and height. The element-changing helpers start
' their own transaction only when the document is not already modifiable, so they work inside or
' outside a caller's transaction. Most functions return Nothing, False or 0 for a null argument
' instead of throwing.
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.IFC
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports System.Math
Imports DB = Autodesk.Revit.DB
Imports Autodesk.Revit.Exceptions

Partial Module ExtensionsModule


    ''' <summary>
    ''' Scans the keys in ascending order and stops at the first one within tol of val, so the
    ''' lowest matching key wins. For example, keys {1.0, 2.0} with val 1.995 and tol 0.01 give
    ''' retIdx 1. When nothing matches, retIdx keeps whatever value the caller passed in.
    ''' </summary>
    Function myContainsKey(arr As SortedList(Of Double, Double), val As Double, tol As Double, Optional ByRef retIdx As Integer = -99) As Boolean

        If arr Is Nothing OrElse arr.Count = 0 Then Return False

        For i As Integer = 0 To arr.Count - 1
            If myNearlyEquals(arr.ElementAt(i).Key, val, tol) Then
                retIdx = i
                Return True
            End If
        Next
        Return False

    End Function


    ''' <summary>
    ''' Same scan for text keys, each converted with CDbl before comparing, so a non-numeric key
    ''' makes CDbl throw. The keys are ordered as text ("10" before "9"), so "first match" means
    ''' first in text order, not numeric order.
    ''' </summary>
    Function myContainsKey(arr As SortedList(Of String, Double), val As Double, tol As Double, Optional ByRef retIdx As Integer = -99) As Boolean

        If arr Is Nothing OrElse arr.Count = 0 Then Return False

        For i As Integer = 0 To arr.Count - 1
            If myNearlyEquals(CDbl(arr.ElementAt(i).Key), val, tol) Then
                retIdx = i
                Return True
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' The area comes from the IFC exporter utility applied to a one-loop list. A null loop gives 0
    ''' instead of an exception.
    ''' </summary>
    Function myCurveLoopArea(crvloop As CurveLoop) As Double

        If crvloop IsNot Nothing Then
            Return ExporterIFCUtils.ComputeAreaOfCurveLoops(New List(Of CurveLoop) From {crvloop})

        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Only main lines are checked, not sublines or back lines. A length exactly equal to minL
    ''' counts as short.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Function myContainsShortLines(mrll As List(Of myRoomLines), minL As Double) As Boolean

        Dim CLL As List(Of Curve) = myMainCurves(mrll)

        For Each CL As Curve In CLL
            If CL.ApproximateLength <= minL Then Return True
        Next
        Return False

    End Function

    ''' <summary>
    ''' Each line becomes its own unprocessed record. Its Sublines start as a one-item list holding
    ''' the same line, and every record shares room r.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Function myLinesToRoomLines(ll As List(Of Line), r As Room) As List(Of myRoomLines)

        Dim retLst As New List(Of myRoomLines)
        For Each l As Line In ll
            Dim mrl As New myRoomLines With {.MainLine = l, .Sublines = myAsList(l), .Processed = False, .Room = r}

            retLst.Add(mrl)

        Next

        Return retLst
    End Function

    ''' <summary>
    ''' Returns Nothing for a null line rather than an empty list, so callers must check before
    ''' adding to Sublines.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Function myAsList(l As Line) As List(Of Line)

        If l IsNot Nothing Then

            Return New List(Of Line) From {l}

        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' The list must hold at least one line, because First throws on an empty list. The strict
    ''' greater-than keeps the earliest line when lengths tie.
    ''' </summary>
    Function myLongestLine(ll As List(Of Line)) As Line

        Dim longest As Double = ll.First().Length
        Dim retL As Line = ll.First
        For i As Integer = 1 To ll.Count - 1
            Dim l As Line = ll(i)
            If l.Length > longest Then
                longest = l.Length
                retL = l
            End If
        Next

        Return retL

    End Function

    ''' <summary>
    ''' Starts from length 0 and uses a strict comparison, so the first of several equally long main
    ''' lines is returned.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Function myLongestMainLine(wallsegs As List(Of myRoomLines)) As Line

        If wallsegs Is Nothing OrElse wallsegs.Count = 0 Then Return Nothing
        Dim longest As Double = 0
        Dim wdir As XYZ
        Dim maxml As Line = Nothing
        For Each mrl As myRoomLines In wallsegs
            If mrl.MainLine.Length > longest Then
                longest = mrl.MainLine.Length
                wdir = mrl.MainLine.Direction
                maxml = mrl.MainLine
            End If
        Next

        Return maxml

    End Function

    ''' <summary>
    ''' Every record contributes its MainLine, including a Nothing value, so the result has one
    ''' entry per record.
    ''' </summary>
    Function myMainCurves(mrllist As List(Of myRoomLines)) As List(Of Curve)
        Dim retlst As New List(Of Curve)
        For Each mrl As myRoomLines In mrllist
            retlst.Add(mrl.MainLine)
        Next

        Return retlst
    End Function

    ''' <summary>
    ''' The back line is preferred over the main line. Records with neither are skipped, so the
    ''' result can be shorter than the input.
    ''' </summary>
    Function myCropCurves(mrllist As List(Of myRoomLines)) As List(Of Curve)
        Dim retlst As New List(Of Curve)
        For Each mrl As myRoomLines In mrllist
            If mrl.BackLine IsNot Nothing Then
                retlst.Add(mrl.BackLine)
            ElseIf mrl.MainLine IsNot Nothing Then
                retlst.Add(mrl.MainLine)
            End If

        Next

        Return retlst
    End Function


    ''' <summary>
    ''' The loop is first turned into a curve list, then each curve's text from myListCurve is
    ''' appended in loop order.
    ''' </summary>
    Function myListCurves(cl As CurveLoop) As String
        Dim retstr As String = ""
        Dim lc As List(Of Curve) = faceUtils.curveloopAscurveList(cl)
        For Each c As Curve In lc
            retstr &= myListCurve(c)
        Next

        Return retstr

    End Function

    Function myListCurves(lc As List(Of Curve)) As String
        Dim retstr As String = ""

        For Each c As Curve In lc
            retstr &= myListCurve(c)
        Next

        Return retstr

    End Function


    ''' <summary>
    ''' Writes the two endpoints on one text line. For a Line it adds a second text line with a
    ''' direction tag and the length; other curve types get only the endpoint text.
    ''' </summary>
    Function myListCurve(c As Curve) As String
        Dim retstr As String = ""

        retstr &= Utils.strXYZ(c.GetEndPoint(0), True, ",", True) & "," & Utils.strXYZ(c.GetEndPoint(1), True, ",", True) & vbNewLine
        Dim l As Line = TryCast(c, Line)
        If l IsNot Nothing Then


            ' Vertical lines get UP or DN because an angle from myAngle would not tell up from
            ' down.
            If nearlyequals(l.Direction, XYZ.BasisZ) Then
                retstr &= "UP:" & l.ApproximateLength & vbNewLine
            ElseIf nearlyequals(l.Direction, XYZ.BasisZ.Negate) Then
                retstr &= "DN:" & l.ApproximateLength & vbNewLine
            Else
                retstr &= myAngle(l.Direction) & ":" & l.ApproximateLength & vbNewLine

            End If

        End If


        Return retstr

    End Function


    Function myListCurves(lc As List(Of Line)) As String
        Dim retstr As String = ""

        For Each c As Curve In lc
            retstr &= myListCurve(c)
        Next

        Return retstr

    End Function

    ''' <summary>
    ''' Returns True only when bip is among the parameters the view's template does not control,
    ''' meaning the view itself may change that parameter.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Function myCanAlterParameter(v As View, bip As Integer) As Boolean
        If v Is Nothing Then Return False
        Dim viewisTemplate As Boolean = v.IsTemplate

        If viewisTemplate = False Then
            Dim vt As View = CType(myGetElement(v.ViewTemplateId, v.Document), View)
        End If

        Dim paramIDs As List(Of ElementId) = v.GetNonControlledTemplateParameterIds

        For Each pId As ElementId In paramIDs
            If pId.IntegerValue = bip Then
                Dim paramName As String = Utils.getBuiltInParameterCommonName(bip) & "{" & Utils.getBuiltInParameterName(bip)

                Return True
            End If

        Next

        Return False

    End Function


    ''' <summary>
    ''' Points closer than the application's short-curve tolerance yield Nothing instead of the
    ''' exception Line.CreateBound raises, so callers can skip degenerate segments.
    ''' </summary>
    Public Function mycreateline(p1 As XYZ, p2 As XYZ) As Line

        Dim d As Double = XYZMath.FindDistance(p1, p2)
        If d >= MYactiveApp.app.ShortCurveTolerance Then
            Return Line.CreateBound(p1, p2)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Projects the start point of each curve onto the section's plane, then joins consecutive
    ''' points and closes the ring from the last point back to the first. For example, four curves
    ''' give segments p0-p1, p1-p2, p2-p3 and p3-p0. Segments under tolerance are dropped before the
    ''' loop is built.
    ''' </summary>
    Function myProjectLinestoViewPlane(v As ViewSection, ll As List(Of Curve), Optional ByRef retCurveLoop As CurveLoop = Nothing) As List(Of Curve)

        If v Is Nothing Then Return Nothing
        Dim vplane As Plane = Nothing
        mySketchPlane(v, vplane)
        Dim ProjcurvesList As New List(Of Curve)
        Dim projpts As New List(Of XYZ)
        For Each lc As Curve In ll
            ' Only the start point is kept, so curved edges are replaced by straight chords
            ' between start points.
            Dim pt0 As XYZ = myCurveasLine(lc).GetEndPoint(0)
            Dim projpt As XYZ = XYZMath.projectPointToPlane(vplane, pt0)
            projpts.Add(projpt)

        Next
        For i As Integer = 0 To projpts.Count - 1
            Dim ppt0 As XYZ = projpts(i)
            If i < projpts.Count - 1 Then
                Dim ppt1 As XYZ = projpts(i + 1)
                Dim pline As Line = mycreateline(ppt0, ppt1)
                If pline IsNot Nothing Then ProjcurvesList.Add(pline)
            Else
                Dim ppt1 As XYZ = projpts(0)
                Dim pline As Line = mycreateline(ppt0, ppt1)
                If pline IsNot Nothing Then ProjcurvesList.Add(pline)
            End If
        Next
        retCurveLoop = CurveLoop.Create(ProjcurvesList)
        Return ProjcurvesList

    End Function


    ''' <summary>
    ''' Matches by element id against the plan view first, then the elevation view. The first record
    ''' that matches either one is returned.
    ''' </summary>
    Function myGetByViewId(mycwcs As List(Of myCurtainWallClass), v As View) As myCurtainWallClass
        If mycwcs Is Nothing OrElse mycwcs.Count = 0 Then Return Nothing

        For Each mcwc As myCurtainWallClass In mycwcs
            If mcwc.hasPlan Then
                If mcwc.PlanView.Id.IntegerValue = v.Id.IntegerValue Then
                    Return mcwc
                End If
            End If

            If mcwc.hasElev Then
                If mcwc.ElevView.Id.IntegerValue = v.Id.IntegerValue Then
                    Return mcwc
                End If
            End If

        Next
        Return Nothing

    End Function

    ''' <summary>
    ''' Builds an axis-aligned outline from the min and max corners of the first crop loop. The
    ''' filter's True argument inverts it, so the collector keeps elements visible in the view whose
    ''' bounding boxes are not inside that box. Only elements that can be hidden in the view are
    ''' returned.
    ''' </summary>
    Function myGetElementsOutsideView(vs As ViewSection) As List(Of ElementId)
        Dim retids As New List(Of ElementId)
        If vs Is Nothing Then Return retids

        Dim pts As List(Of XYZ) = curveloopPtsasPts(vs.GetCropRegionShapeManager.GetCropShape.First)
        Dim minxyz = myGetMinXYZ(pts)
        Dim maxxyz = myGetMaxXYZ(pts)
        Dim ol As New Outline(minxyz, maxxyz)
        Dim bbIF As New DB.BoundingBoxIsInsideFilter(ol, True)

        Dim els As IList(Of DB.Element) = New DB.FilteredElementCollector(vs.Document, vs.Id).WherePasses(bbIF).ToElements
        For Each el As DB.Element In els
            If el.CanBeHidden(vs) Then
                retids.Add(el.Id)
            End If
        Next

        Return retids
    End Function

    ''' <summary>
    ''' Builds a rectangle in the view plane. It runs along the bottom at wallMinZ from wallpt1 to
    ''' wallpt2, up at wallpt2, back along the top at wallMaxZ, and down at wallpt1. Each corner is
    ''' projected onto viewPlane. The original loop's geometry is not used; it only has to be
    ''' non-null.
    ''' </summary>
    Function myCrvLoopSetMaxzMinz(cloop As CurveLoop, wallMaxZ As Double, wallMinZ As Double, wallpt1 As XYZ, wallpt2 As XYZ, viewPlane As Plane) As CurveLoop
        If cloop Is Nothing Then Return Nothing
        Dim intresult As XYZMath.myIntersectResult
        Dim pmin1 As XYZ = XYZMath.projectPointToPlane(viewPlane, mySetZ(wallpt1, wallMinZ), intresult)
        Dim pmin2 As XYZ = XYZMath.projectPointToPlane(viewPlane, mySetZ(wallpt2, wallMinZ), intresult)
        Dim pmax1 As XYZ = XYZMath.projectPointToPlane(viewPlane, mySetZ(wallpt2, wallMaxZ), intresult)
        Dim pmax2 As XYZ = XYZMath.projectPointToPlane(viewPlane, mySetZ(wallpt1, wallMaxZ), intresult)
        ' The order of the corners (min1, min2, max1, max2) makes each line start where the
        ' previous one ends, which CurveLoop.Create needs.
        Dim br1 As Line = Line.CreateBound(pmin1, pmin2)
        Dim tr1 As Line = Line.CreateBound(pmin2, pmax1)
        Dim tr2 As Line = Line.CreateBound(pmax1, pmax2)
        Dim br2 As Line = Line.CreateBound(pmax2, pmin1)

        Return CurveLoop.Create(New List(Of Curve) From {br1, tr1, tr2, br2})
    End Function

    ''' <summary>
    ''' Extends a line by its own length at both ends, tripling it. For example, (0,0,0)-(1,0,0)
    ''' becomes (-1,0,0)-(2,0,0). Curves that are not lines come back unchanged.
    ''' </summary>
    Function myGrowLine(c As Curve) As Curve

        If c Is Nothing Then Return Nothing
        Dim l As DB.Line = TryCast(c, DB.Line)
        If l Is Nothing Then Return c
        Dim pt1 As XYZ = l.GetEndPoint(0)
        Dim pt2 As XYZ = l.GetEndPoint(1)
        Dim v As XYZ = pt2.Subtract(pt1)
        Dim newpt1 As XYZ = pt1.Subtract(v)
        Dim newpt2 As XYZ = pt2.Add(v)

        Return Line.CreateBound(newpt1, newpt2)
    End Function

    ''' <summary>
    ''' Offsets the first crop loop by offset and applies it only if growing succeeded. The function
    ''' returns True for any non-null view even when growing failed, so callers must read
    ''' GrowFailed.
    ''' </summary>
    Function myGrowCropBox(ByRef v As View, Optional offset As Double = 1, Optional ByRef GrowFailed As Boolean = False) As Boolean
        If v Is Nothing Then Return False
        Dim transnessary As Boolean = False
        If Not v.Document.IsModifiable Then
            Utils.transStart("GrowCropBox")
            transnessary = True

        End If
        Dim vsvvrs As ViewCropRegionShapeManager = v.GetCropRegionShapeManager

        Dim newcrvloop As CurveLoop = curveloopGrow(vsvvrs.GetCropShape.First, offset, False, GrowFailed)
        If Not GrowFailed Then
            vsvvrs.SetCropShape(newcrvloop)
        End If

        If transnessary Then Utils.transStop()

        Return True

    End Function


    ''' <summary>
    ''' The transaction starts only if the document is not already modifiable. HasStarted then makes
    ''' sure only a transaction started here is committed.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Function myDelete(e As Element) As Boolean
        If e Is Nothing OrElse Not e.IsValidObject Then Return False

        Dim eId As ElementId = e.Id
        Using ts As New Transaction(e.Document, "Delete Element")
            If Not e.Document.IsModifiable Then ts.Start()
            e.Document.Delete(eId)
            If ts.HasStarted Then ts.Commit()
        End Using
        Return True

    End Function


    <System.Runtime.CompilerServices.Extension()> Function myMidPoint(l As Line) As XYZ
        If l Is Nothing Then Return Nothing
        Return XYZMath.FindMidPoint(l.GetEndPoint(0), l.GetEndPoint(1))

    End Function

    ''' <summary>
    ''' Deletes segments from the last one down to the second, using zero-based index i-1. Counting
    ''' down keeps the remaining indices valid as the count shrinks. For example, 3 segments lead to
    ''' deleting index 2, then index 1, which leaves segment 0.
    ''' </summary>
    Function myDeleteSegments(vsch As ViewSchedule) As Boolean

        If vsch.IsSplit Then
            Dim ts As New Transaction(vsch.Document, "Delete Segment")
            If Not vsch.Document.IsModifiable Then ts.Start()

            For i As Integer = vsch.GetSegmentCount To 2 Step -1
                vsch.DeleteSegment(i - 1)
            Next
            If ts.HasStarted Then ts.Commit()
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' A schedule that is not split counts as one segment, so callers can treat every schedule
    ''' alike.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Function mySplitCount(vsch As ViewSchedule) As Integer
        If vsch.IsSplit Then
            Return vsch.GetSegmentCount
        Else
            Return 1
        End If

    End Function

    ''' <summary>
    ''' The tolerance is inclusive: a difference exactly equal to eps counts as equal.
    ''' </summary>
    Function myNearlyEquals(val As Double, val2 As Double, eps As Double) As Boolean
        Dim Dif As Double = val - val2
        If Math.Abs(Dif) <= eps Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' With no crop shape, the width falls back to the view outline and usesVPort is set. Otherwise
    ''' collinear edges of the first crop loop (or the annotation crop) are merged. The distinct
    ''' lengths of edges whose direction matches RightDirection are collected, and the largest is
    ''' returned. For example, a 10 by 4 rectangular crop returns 10.
    ''' </summary>
    Function myViewCropWidth(v As View, Optional useAnnCrop As Boolean = False,
                                    Optional useDefault As Boolean = False,
                                    Optional ByRef usesVPort As Boolean = False) As Double
        If v Is Nothing Then Return 0
        Dim vsvvrs As ViewCropRegionShapeManager = v.GetCropRegionShapeManager
        If vsvvrs.GetCropShape.Count = 0 Then
            Dim bbuv As BoundingBoxUV = v.Outline
            usesVPort = True
            Return UVWidth(bbuv)

        Else


            Dim cl As CurveLoop = vsvvrs.GetCropShape.First
            If useAnnCrop Then cl = vsvvrs.GetAnnotationCropShape()

            Dim lc As List(Of Curve) = faceUtils.curveloopAscurveList(cl)

            faceUtils.combineCurvesInCurvelist(lc)
            Dim retlst As New List(Of Double)
            For Each c As Curve In lc
                ' TryCast assumes every edge is a Line. Lengths within 0.001 of one already kept
                ' are skipped through the nextc label, and Max throws if no edge matches.
                If nearlyequals((TryCast(c, Line).Direction), v.RightDirection) Then
                    For Each d As Double In retlst
                        If myNearlyEquals(c.Length, d, 0.001) Then GoTo nextc
                    Next
                    retlst.Add(c.Length)
nextc:
                End If
            Next

            Return retlst.Max
        End If

    End Function

    ''' <summary>
    ''' Mirrors myViewCropWidth but measures edges whose direction matches UpDirection. For example,
    ''' a 10 by 4 crop returns 4, and with no crop shape the outline height is used instead.
    ''' </summary>
    Function myViewCropHeight(v As View, Optional useAnnCrop As Boolean = False,
                                    Optional useDefault As Boolean = False,
                                    Optional ByRef usesVPort As Boolean = False) As Double
        If v Is Nothing Then Return 0
        Dim vsvvrs As ViewCropRegionShapeManager = v.GetCropRegionShapeManager
        If vsvvrs.GetCropShape.Count = 0 Then
            Dim bbuv As BoundingBoxUV = v.Outline
            usesVPort = True
            Return UVHeight(bbuv)

        Else
            Dim cl As CurveLoop = vsvvrs.GetCropShape.First
            If useAnnCrop Then cl = vsvvrs.GetAnnotationCropShape()

            Dim lc As List(Of Curve) = faceUtils.curveloopAscurveList(cl)

            faceUtils.combineCurvesInCurvelist(lc)
            Dim retlst As New List(Of Double)
            For Each c As Curve In lc
                If nearlyequals((TryCast(c, Line).Direction), v.UpDirection) Then
                    For Each d As Double In retlst
                        If myNearlyEquals(c.Length, d, 0.001) Then GoTo nextc
                    Next
                    retlst.Add(c.Length)
nextc:
                End If
            Next

            Return retlst.Max


        End If

    End Function

End Module
