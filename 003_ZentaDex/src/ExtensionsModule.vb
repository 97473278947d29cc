Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI

Imports System.Drawing
Imports System.Windows.Forms
Imports ZentaDex.Constants

Partial Module ExtensionsModule

    ''' <summary>
    ''' Rooms are matched by integer element id, not by reference, so a room fetched again from the
    ''' document still matches. An empty or Nothing list gives False before the room is checked. A
    ''' Nothing room then gives True for any list that has at least one entry.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function myContains(ByVal rms As List(Of Room), ByVal rm As Room) As Boolean
        If rms Is Nothing OrElse rms.Count = 0 Then Return False
        If rm Is Nothing Then Return True
        For Each r In rms
            If myIntegerValue(r.Id) = myIntegerValue(rm.Id) Then Return True
        Next
        Return False
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function myContains(ByVal s() As String, ByVal val As String, Optional ByRef idx As Integer = -1) As Boolean
        If s Is Nothing OrElse s.Count = 0 Then Return False
        If String.IsNullOrEmpty(val) Then Return False
        val = val.ToLower
        Dim i As Integer = 0
        For Each ss In s
            If String.IsNullOrWhiteSpace(ss) Then Continue For
            If ss.ToLower.Equals(val) Then
                idx = i
                Return True
            End If
            i += 1
        Next
        Return False
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function myContains(sl As List(Of FamilySymbol), fs As FamilySymbol) As Boolean
        If sl Is Nothing Then Return False
        If fs Is Nothing Then Return False
        For Each f In sl
            If f.Id.IntegerValue.Equals(fs.Id.IntegerValue) Then Return True
        Next
        Return False
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function myContains(ByVal sl As List(Of String), ByVal val As String) As Boolean
        If sl Is Nothing Then Return False
        If String.IsNullOrEmpty(val) Then Return False
        val = val.ToLower
        For Each s In sl
            If s Is Nothing Then Continue For
            If s.ToLower = val Then Return True
        Next
        Return False
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function myToList(ByVal fi As FamilyInstance) As List(Of FamilyInstance)
        Dim rtnList As New List(Of FamilyInstance)
        rtnList.Add(fi)
        Return rtnList
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function myIsOfCategory(ByVal fi As FamilyInstance, ByVal cats As List(Of Category)) As Boolean
        If cats Is Nothing OrElse cats.Count = 0 Then Return True
        For Each cat In cats
            If fi.Symbol.Category.Id.Equals(cat.Id) Then
                Return True
            End If
        Next
        Return False
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function myDefaultCMS(ByVal lv As ListView) As Boolean
        If lv Is Nothing Then Return False
        Dim dcms = New dynamicCMS(lv, "cmsPurge", True, True)
        Return True
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function myCheckedObjects(ByVal tv As TreeView) As List(Of TreeNode)
        If tv Is Nothing Then Return Nothing
        Dim rtnList As New List(Of TreeNode)
        For Each tr As TreeNode In tv.Nodes
            If tr.Checked Then
                rtnList.Add(tr)
            End If
        Next
        Return rtnList
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function myZoomFit(ByVal v As Autodesk.Revit.DB.View) As Boolean
        If v Is Nothing Then Return Nothing
        Dim uiVs = MYactiveUIDoc.uidoc.GetOpenUIViews
        Dim uiV As UIView = Nothing
        For Each uv In uiVs
            If uv.ViewId = v.Id Then
                uiV = uv
                Exit For
            End If
        Next
        If uiV IsNot Nothing Then
            uiV.ZoomToFit()
        End If
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function myBracksToCRLF(ByVal s As String) As String
        If s Is Nothing Then Return Nothing
        Return s.Replace("{", ",").Replace("}", vbCrLf)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function myNameForPDF(ByVal nr As IList(Of TableCellCombinedParameterData), v As Autodesk.Revit.DB.View) As String
        If v Is Nothing OrElse nr Is Nothing Then Return Nothing
        Dim rtnStr As String = ""
        For Each param In nr
            Dim prefix As String = param.Prefix
            ' The separator is attached to the suffix, so the last piece also ends with its
            ' separator. For prefix "P-", value "01", suffix "" and separator "_", the piece is
            ' "P-01_".
            Dim suffix As String = param.Suffix & param.Separator
            Dim ps As ParameterSet = v.Parameters(param.ParamId.IntegerValue)
            ' Parameters found on the view by id add their value only when it is non-empty.
            If ps IsNot Nothing Then
                For Each p As Parameter In ps
                    Dim s As String = Utils.GetSetParVal(v, p, "NotSet", False, Nothing, False, Nothing, False, 2, False, False)
                    If Not String.IsNullOrEmpty(s) Then rtnStr &= (prefix & s & suffix)
                Next
            Else
                ' Without a matching parameter, the sample value is evaluated, and its raw text is
                ' used when that gives nothing.
                Dim s As String = Utils.GetSetParVal(v, param.SampleValue, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                If Not String.IsNullOrEmpty(s) Then
                    rtnStr &= (prefix & s & suffix)
                Else
                    rtnStr &= (prefix & param.SampleValue & suffix)
                End If
            End If

        Next
        Return rtnStr
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Function myASIDs(ByVal vs As ViewSet) As List(Of ElementId)
        Dim rtnList As New List(Of ElementId)
        If vs Is Nothing Then Return rtnList
        For Each v As Autodesk.Revit.DB.View In vs
            rtnList.Add(v.Id)
        Next
        Return rtnList
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function myGetBottomLeftCropPointonSheet(ByVal vp As Viewport) As XYZ
        If vp Is Nothing Then Return Nothing
        Dim v As Autodesk.Revit.DB.View = myGetElement(vp.ViewId, vp.Document)
        If v Is Nothing Or vp Is Nothing Then Return Nothing
        ' GetCropShape is read with First, so the view must have a crop shape loop for this line
        ' to produce a point.
        Dim p = myGetMinXYZ(curveloopPtsasPts(v.GetCropRegionShapeManager.GetCropShape.First))
        Return copyLegend.projectPointToSheet(vp, p, False)
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Function myLinesAreConcident(ByVal l1 As Line, l2 As Line) As Boolean
        If l1 Is Nothing Or l2 Is Nothing Then Return Nothing
        Dim ira As IntersectionResultArray = Nothing
        Dim scr = l1.Intersect(l2, ira)
        Try
            Dim uvp1 = ira(0).UVPoint.U
        Catch ex As Exception

        End Try
        ' Any other comparison result, Disjoint included, returns False.
        If scr = SetComparisonResult.Equal OrElse scr = SetComparisonResult.Subset OrElse scr = SetComparisonResult.Superset Then Return True
        Return False
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function myLongestSegSorter(ByRef rssl As List(Of myRoomSegSorter)) As myRoomSegSorter
        If rssl.Count = 0 Then Return Nothing
        Dim maxLen As Double = 0
        Dim maxSeg As myRoomSegSorter = Nothing
        For Each mrss In rssl
            Dim l = mrss.CombinedLine
            If l.Length > maxLen Then
                maxLen = l.Length
                maxSeg = mrss
            End If
        Next
        Return maxSeg
    End Function

    ''' <summary>
    ''' Adds the line to the first sorter whose direction nearly matches. With allLines it must also
    ''' lie within minLength of that sorter's longest line, or the search goes on. With no match, a
    ''' new sorter is started. Always returns True.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function myAdd(ByRef rssl As List(Of myRoomSegSorter), ByVal l As Line, allLines As Boolean, minLength As Double, tol As Double) As Boolean
        Dim dist As New List(Of Double)
        ' Without allLines, direction alone decides, and the line joins the first sorter whose
        ' direction is within tol.
        If allLines = False Then
            For Each rss In rssl
                Dim myDist As Double = 0.0
                If nearlyequals(rss.Direction, l.Direction, tol, False, False, myDist) Then
                    rss.sublines.Add(l)
                    Return True
                Else
                    dist.Add(myDist)
                End If
            Next
            ' Reached only when no sorter's direction matched. The line then starts a new sorter
            ' of its own.
            rssl.Add(New myRoomSegSorter(l))
        Else
            For Each rss In rssl
                Dim myDist As Double = 0.0
                If nearlyequals(rss.Direction, l.Direction, tol, False, False, myDist) Then
                    ' The perpendicular distance between this line and the sorter's longest line
                    ' must be at most minLength, with a 1e-8 margin on the comparison.
                    If myLessThanEqualTo(XYZMath.DistBetweenParallelLines(rss.LongestLine, l), minLength, 0.00000001) Then
                        rss.sublines.Add(l)
                        Return True
                    Else
                        ' A sorter with the same direction but too far away is passed over. A
                        ' later sorter with that direction may still take the line.
                        Continue For
                    End If
                Else
                    dist.Add(myDist)
                End If
            Next
            rssl.Add(New myRoomSegSorter(l))
        End If
        Dim a = myAngle(l.Direction, False)
        Return True
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function myIntegerValue(ByVal id As ElementId) As Integer
        ' A Nothing id gives -1, so it never equals a real element id.
        If id Is Nothing Then Return -1
        Return id.IntegerValue
    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function myHasBigOffsets(mrll As List(Of myRoomLines), tol As Double) As Boolean
        For Each mrl In mrll
            ' Only offsets strictly above tol count.
            If mrl.MaxOffset > tol Then Return True
        Next
        Return False
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function myProjectLineToPoint(ByVal l As Line, ByVal pt As XYZ) As Line
        Dim newPt = XYZMath.projectPointtoLine(pt, l)
        Dim trVector = pt.Subtract(newPt)
        Dim sp = myEp(l, 0).Add(trVector)
        Dim ep = myEp(l, 1).Add(trVector)
        Return mycreateline(sp, ep)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function myCombine(ByVal cl1 As List(Of Line), ByVal cl2 As List(Of Line)) As List(Of Line)
        If cl2 Is Nothing OrElse cl2.Count = 0 Then Return cl1
        If cl1 Is Nothing OrElse cl1.Count = 0 Then Return cl2
        For Each l In cl2
            cl1.Add(l)
        Next
        Return cl1

    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function myCombine(ByVal cl1 As List(Of Curve), ByVal cl2 As List(Of Curve)) As List(Of Curve)
        For Each l In cl2
            cl1.Add(l)
        Next
        Return cl1
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function myNormal(ByVal vec As XYZ) As XYZ
        Return XYZMath.vectorNormal(vec)
    End Function

    ''' <summary>
    ''' Turns a curve into chord lines between its tessellation points.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function myCurveAsLineList(ByVal c As Curve) As List(Of Line)
        If c Is Nothing Then Return Nothing
        Dim curveList As New List(Of Line)
        ' Revit tessellation gives ordered points along the curve. Each neighbouring pair becomes
        ' one chord, so 5 points yield up to 4 lines.
        Dim el As List(Of XYZ) = c.Tessellate
        For i As Integer = 0 To el.Count - 2
            Dim l = mycreateline(el(i), el(i + 1))
            If l IsNot Nothing Then
                curveList.Add(l)
            Else
                ' When two points give no line, the point after them is skipped. On the last pair
                ' that index is past the end, and the Try absorbs it.
                Try
                    l = mycreateline(el(i), el(i + 2))
                    If l IsNot Nothing Then curveList.Add(l)
                    i += 1
                Catch ex As Exception
                End Try
            End If
        Next
        Return curveList
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function myCurvesAsLines(ByVal cList As List(Of Curve)) As List(Of Line)
        If cList Is Nothing OrElse cList.Count = 0 Then Return Nothing
        Dim myList As New List(Of Line)
        'first tessellate all lines
        For Each c In cList
            Dim l = TryCast(c, Line)
            If l IsNot Nothing Then
                myList.Add(l)
            Else
                Dim el As List(Of Line) = myCurveAsLineList(c)
                ' myCombine appends into myList. If myList is still empty, it returns the chord
                ' list itself, which then becomes myList.
                myList = myCombine(myList, el)
            End If
        Next
        Return myList
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function myFaceAsCurveList(ByVal f As Face) As List(Of Curve)
        ' Only the first edge loop of the face is used.
        If f Is Nothing Then Return Nothing
        ' The face's edge loops come from GetEdgesAsCurveLoops. Only the first loop reaches
        ' faceUtils.curveloopAscurveList.
        Dim curveLists = f.GetEdgesAsCurveLoops.First
        Return myCurveLoopAsCurves(curveLists)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function myCurveLoopAsCurves(ByVal cl As CurveLoop) As List(Of Curve)
        If cl Is Nothing Then Return Nothing
        Return faceUtils.curveloopAscurveList(cl)
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function myHasWarning(ByVal e As Element) As Boolean
        If e Is Nothing Then Return False
        Dim fms = e.Document.GetWarnings
        For Each fm In fms
            If myContains(fm.GetFailingElements, e.Id) Then Return True
        Next
        Return False
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function myContains(ByVal ids As ICollection(Of ElementId), ByVal id As ElementId) As Boolean
        If ids Is Nothing Then Return False
        If ids.Count = 0 Then Return False
        For Each i In ids
            If i.IntegerValue = id.IntegerValue Then Return True
        Next
        Return False
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function myAsTolerance(ByVal decplaces As Integer) As Double
        '0.1, 0.01, 0.001, 0.0001, 0.00001, 0.000001, 0.0000001, 0.00000001
        Select Case decplaces
            Case 1
                Return 0.1

            Case 2
                Return 0.01
            Case 3
                Return 0.001
            Case 4
                Return 0.0001
            Case 5
                Return 0.00001
            Case 6
                Return 0.000001
            Case 7
                Return 0.0000001
            Case 8
                Return 0.00000001
            Case 9
                Return 0.000000001
            Case Else
                Return 0.0000000001

        End Select
    End Function

    ''' <summary>
    ''' Merges parallel lines into one line along the longest of them that spans all their projected
    ''' endpoints. Returns Nothing when the list is Nothing, when directions disagree, or when the
    ''' span is too long. A single line is returned unchanged.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function myMakeLongestLine(ByVal ll As List(Of Line), Optional tol As Double = 0.01, Optional newLengthFactor As Double = 1.5, Optional ByVal lineLocaction As lineLocation = lineLocation.Longest, Optional ByVal refPoint As XYZ = Nothing) As Line
        ' The summed length of all input lines is the budget later used to reject over-long merged
        ' spans.
        Dim linesum As Double = 0
        Dim dirDist As Double

        'check If lines are all parallel
        If ll Is Nothing Then Return Nothing
        ' A single line is returned without any direction or length check.
        If ll.Count = 1 Then Return ll.First
        For Each l In ll
            linesum += l.Length
        Next
        Dim tempDir = ll.First.Direction
        For i As Integer = 1 To ll.Count - 1
            ' Each direction is compared only with the first line's direction, within tol.
            If Not nearlyequals(ll(i).Direction, tempDir, tol, False, False, -1) Then Return Nothing
        Next

        Dim longestLine = myLongestLine(ll)
        Dim midPt = myMidPoint(longestLine)
        ' refPoint must be set when lineLocaction is not Longest. Back picks the line farthest
        ' from it, any other value picks the nearest, and the result is later shifted through that
        ' line's midpoint.
        If lineLocaction <> lineLocation.Longest Then
            If lineLocaction = lineLocation.Back Then
                ' Starting at -999 lets the first line that passes the ratio filter become the
                ' farthest candidate.
                Dim maxDist As Double = -999
                Dim maxLine As Line = Nothing
                For Each l In ll
                    Dim myDist = XYZMath.DistToSegment(refPoint, l)
                    If myDist / l.Length > 10 Then Continue For
                    If myDist > maxDist Then
                        maxDist = myDist
                        maxLine = l
                    End If
                Next
                midPt = myMidPoint(maxLine)
            Else
                Dim minDist As Double = 999
                Dim minLine As Line = Nothing
                For Each l In ll
                    Dim myDist = XYZMath.DistToSegment(refPoint, l)
                    If myDist / l.Length > 10 Then Continue For
                    If myDist < minDist Then
                        minDist = myDist
                        minLine = l
                    End If
                Next
                midPt = myMidPoint(minLine)
            End If
        End If
        ' The longest line's own endpoints go in first. Other endpoints are projected onto it, and
        ' points within tol of one already listed are dropped.
        Dim pts As New List(Of XYZ)
        pts.Add(myEp(longestLine, 0))
        pts.Add(myEp(longestLine, 1))
        'project each point and the projected point to line 
        For i = 0 To ll.Count - 1
            Dim l = ll(i)
            ' The longest line itself is skipped, since its endpoints were already added.
            If myEquals(l, longestLine, False) = False Then
                Dim startPt = myEp(l, 0)
                Dim endPt = myEp(l, 1)
                Dim startPtLine As XYZ = XYZMath.projectPointtoLine(startPt, longestLine)
                Dim endPtLine = XYZMath.projectPointtoLine(endPt, longestLine)
                ' The tol check keeps overlapping or touching lines from adding duplicate
                ' projected points.
                If myContains(pts, startPtLine, tol) = False Then pts.Add(startPtLine)
                If myContains(pts, endPtLine, tol) = False Then pts.Add(endPtLine)
            End If
        Next
        Dim lDir = longestLine.Direction
        'find one point on the left and one pt on the right

        Dim p1 As XYZ = Nothing
        Dim p2 As XYZ = Nothing
        ' p1 is the point from which every other point lies along lDir, the extreme end in that
        ' direction. Point pairs that make no line are ignored.
        For Each myPt In pts
            Dim isOK As Boolean = True
            For Each myPt2 In pts
                Dim l = mycreateline(myPt, myPt2)
                If l IsNot Nothing Then
                    If Not nearlyequals(l.Direction, lDir, tol, False, False, dirDist) Then
                        isOK = False
                        Exit For
                    End If
                End If
            Next
            If isOK Then
                p1 = myPt
                Exit For
            End If
        Next
        ' p2 is the opposite extreme, found the same way against the negated direction.
        For Each myPt In pts
            Dim isOK As Boolean = True
            For Each myPt2 In pts
                Dim l = mycreateline(myPt, myPt2)
                If l IsNot Nothing Then
                    If Not nearlyequals(l.Direction, lDir.Negate, tol, False, False, dirDist) Then
                        isOK = False
                        Exit For
                    End If
                End If
            Next
            If isOK Then
                p2 = myPt
                Exit For
            End If
        Next
        'make line
        Dim tempLineCombinedDir As Double = Nothing
        Dim finalLine As Line = Nothing
        ' Orders the endpoints so the merged line keeps the first line's direction.
        If nearlyequals(XYZMath.FindDirection(p1, p2), tempDir, tol, False, False, tempLineCombinedDir) Then
            finalLine = mycreateline(p1, p2)
        Else
            finalLine = mycreateline(p2, p1)
        End If
        ' Rejects spans with large gaps. Lines of 3 and 4 with the default factor 1.5 allow at
        ' most 10.5.
        If finalLine.Length > linesum * newLengthFactor Then
            Return Nothing
        Else
            ' The result is never shorter than the longest input line.
            If finalLine.Length < longestLine.Length Then
                If lineLocaction.Equals(lineLocation.Longest) Then
                    Return longestLine
                Else
                    ' A merged span shorter than the longest line is replaced by the longest line,
                    ' moved through the chosen midpoint.
                    Return myProjectLineToPoint(longestLine, midPt)
                End If
            Else
                If lineLocaction.Equals(lineLocation.Longest) Then
                    Return finalLine
                Else
                    Return myProjectLineToPoint(finalLine, midPt)
                End If
            End If
        End If

    End Function


    <Runtime.CompilerServices.Extension()>
    Public Function myEp(ByVal l As Line, Optional ByVal ep As Integer = 0) As XYZ
        'myEndPoint, myStartPoint
        If l Is Nothing Then Return Nothing
        Return l.GetEndPoint(ep)
    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function myNearlyEquals(ByVal s1 As String, ByVal s2 As String, ByVal tol As Double) As Boolean
        If Utils.IsANumber(s1) And Utils.IsANumber(s2) Then
            Dim n1 = CDbl(s1)
            Dim n2 = CDbl(s2)
            Return myNearlyEquals(n1, n2, tol)
        Else
            Return False
        End If
    End Function
End Module
