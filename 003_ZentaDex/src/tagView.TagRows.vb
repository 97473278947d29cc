' Lays out tag positions for family instances in a section view and supplies room and wall extents
' used for tagging. placetagsinArray puts each referenced element into a left or right list, by
' which side of the view box it is nearer, and gives it a row counted down from the top of the
' box. It then hands runs of clashing rows to assignrowstoNearest, which spreads them out through
' insertValues and the two shuffle helpers; all of these edit the Row of the shared list entries
' in place. getRoomBoundingBoxinView returns four lines around a room, turned to its longest
' straight boundary run when that run is not square to the axes. bbForWallWidthandHeight rebuilds
' a wall's box from its length and height when the wall faces the view.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.UI

Partial Public Class tagView
    Implements IExternalCommand

    ''' <summary>
    ''' Results come back only through the ByRef left and right lists; the function itself returns
    ''' no value. Rows are counted from the top of the view box downward, and each entry's tag point
    ''' is finally moved to the height of its row.
    ''' </summary>
    Public Shared Function placetagsinArray(reflis As List(Of Reference), v As ViewSection, h As Double, ByRef left As List(Of myFamilyInstanceforTags), ByRef right As List(Of myFamilyInstanceforTags))
        Dim bb As BoundingBoxXYZ = Nothing
        Dim sectionNumber As String = ""
        myViewMidPtandBB(v, sectionNumber, bb, 0)
        Dim bbmin As Double = bb.Min.Z
        Dim bbmax As Double = bb.Max.Z
        ' A zero row height would make the row count infinite, so it is taken as 1 unit.
        If h = 0 Then h = 1

        ' The view height is split into a whole number of equal rows, so ht is h adjusted to fit:
        ' a 10 unit box with h 3 gives CInt(3.33) = 3 rows of 3.33.
        Dim numberSpaces As Integer = CInt((bbmax - bbmin) / h)
        Dim ht As Double = (bbmax - bbmin) / numberSpaces

        Dim rightlist As New List(Of myFamilyInstanceforTags)
        Dim leftlist As New List(Of myFamilyInstanceforTags)
        For Each ref As Reference In reflis
            Dim refEle As FamilyInstance = myGetElement(ref, Nothing)
            Dim trans As New Transform(Transform.Identity)
            Dim linkIns As RevitLinkInstance
            linkIns = myGetLinkInstance(ref)

            ' Elements from linked models are measured in their own coordinates, so the link
            ' transform moves their midpoint into the host model.
            If IsNothing(linkIns) = False Then trans = linkIns.GetTransform()
            Dim mypolypt0 As XYZ = trans.OfPoint(refEle.BoundingBox(v).myMidPoint)

            ' Both candidate tag points sit at the element's height, one at each side corner of
            ' the view box.
            Dim mypolypt0leftminbbpt As New XYZ(bb.Min.X, bb.Min.Y, mypolypt0.Z) : Dim mypolypt0rightminbbpt As New XYZ(bb.Max.X, bb.Max.Y, mypolypt0.Z)
            Dim leftoffset As Double = mypolypt0.FindDistance(mypolypt0leftminbbpt, False)
            Dim rightoffset As Double = mypolypt0.FindDistance(mypolypt0rightminbbpt, False)

            Dim minoffset As Double = Math.Min(leftoffset, rightoffset)
            Dim tagDirection As XYZ = v.RightDirection
            Dim newpt As XYZ = mypolypt0rightminbbpt
            ' newpt takes the nearer corner; a tie goes to the right side because the test is
            ' strict.
            If leftoffset < rightoffset Then tagDirection = v.RightDirection.Negate : newpt = mypolypt0leftminbbpt

            ' Rows count downward from the top of the view box. With bbmin 0, bbmax 10, ht 2 and
            ' an element at Z 6, the row is (10 - 6) / 2 = 2.
            Dim rownum As Integer = CInt((bbmax - mypolypt0leftminbbpt.Z) / ht)
            If Math.Abs(leftoffset) < Math.Abs(rightoffset) Then
                leftlist.Add(New myFamilyInstanceforTags With {.familyInstance = refEle, .tagPnt = newpt, .Offset = leftoffset, .CalcRow = rownum, .Reference = ref})
            Else
                rightlist.Add(New myFamilyInstanceforTags With {.familyInstance = refEle, .tagPnt = newpt, .Offset = rightoffset, .CalcRow = rownum, .Reference = ref})
            End If
        Next
        ' Both lists are ordered by myComparisonofFamilyInstancesforTagging before rows are given,
        ' and the clash passes below work on that order.
        leftlist.Sort(AddressOf myComparisonofFamilyInstancesforTagging)
        rightlist.Sort(AddressOf myComparisonofFamilyInstancesforTagging)
        Dim currentRow As Integer = 0
        Dim currentRowAdder As Double = 0
        For listnum As Integer = 0 To 1
            Dim lists As List(Of myFamilyInstanceforTags) = leftlist
            If listnum = 1 Then lists = rightlist
            If lists.Count > 0 Then
                ' The first entry keeps its calculated row. Later entries that do not land below
                ' the current row are stacked on it in steps of 0.1, so calculated rows 2, 2, 2, 3
                ' become 2, 2, 2.1, 3.
                currentRow = lists.First.CalcRow
                lists.First.Row = lists.First.CalcRow
                For num As Integer = 1 To lists.Count - 1
                    Dim myFam As myFamilyInstanceforTags = lists.Item(num)
                    If CInt(myFam.CalcRow) <= currentRow Then
                        myFam.Row = currentRow + currentRowAdder : currentRowAdder += 0.1
                    Else
                        myFam.Row = myFam.CalcRow : currentRow = CInt(myFam.Row) : currentRowAdder = 0
                    End If
                Next
                ' Each run of consecutive entries whose rows integerMatches pairs with the run's
                ' first row is spread out as a block. Setting um to the run's end makes the loop
                ' resume just after the run.
                For um As Integer = 0 To lists.Count - 1
                    Dim equalTo = lists(um).Row
                    Dim newend As Integer = um
                    For num As Integer = um + 1 To lists.Count - 1
                        Dim jj As myFamilyInstanceforTags = lists(num)
                        If integerMatches(equalTo, jj.Row) = False Then Exit For
                        newend = num
                    Next
                    If Not newend = um Then
                        assignrowstoNearest(lists, um, newend)
                    Else
                        assignrowstoNearest(lists, um, newend)
                    End If
                    um = newend
                Next um
            End If
            ' Each tag point is raised by the top of the box less its row's depth, so with bbmax
            ' 10, ht 2 and row 2.1 its Z goes up by 5.8.
            For um As Integer = 0 To lists.Count - 1
                Dim jj As myFamilyInstanceforTags = lists(um)
                jj.tagPnt = New XYZ(jj.tagPnt.X, jj.tagPnt.Y, jj.tagPnt.Z + bbmax - (jj.Row * ht))
            Next
        Next
        right = rightlist
        left = leftlist
    End Function

    ''' <summary>
    ''' Only runs of two or more entries are moved. Their rows are spread around the first entry's
    ''' row, then insertValues makes room for them.
    ''' </summary>
    Public Shared Function assignrowstoNearest(ByRef fams As List(Of myFamilyInstanceforTags), first As Integer, last As Integer)

        If first = last Then Exit Function
        ' The block is centred on the row of its own first entry. With that row at 6 and a block
        ' over indices 2 to 5, newfirst is CInt(4.5), which rounds to even, giving rows 4 to 7.
        Dim newfirst As Integer = CInt(fams(first).Row - ((last - first) / 2))
        Dim newlast As Integer = newfirst + (last - first)

        insertValues(fams, first, last, newfirst, newlast)
    End Function

    ''' <summary>
    ''' Other entries whose rounded row falls inside the block's new range minx to maxx are pushed
    ''' out: those above the block's first row go past maxx, the rest go below minx. Only after that
    ''' are the block's own rows set to minx, minx+1 and so on, so the comparison uses the block's
    ''' first row as it was. Always returns True.
    ''' </summary>
    Public Shared Function insertValues(ByRef fams As List(Of myFamilyInstanceforTags), firstI As Integer, lastI As Integer, minx As Integer, maxx As Integer) As Boolean

        'move rows below up and rows above down
        For y As Integer = 0 To fams.Count - 1
            If y >= firstI And y <= lastI Then Continue For
            ' CInt rounds, so a stacked row of 4.6 counts as row 5 here.
            Dim myrow As Integer = CInt(fams.Item(y).Row)
            If myrow >= minx And myrow <= maxx Then
                If myrow > fams.Item(firstI).Row Then
                    shuffleRowsUp(fams, y, maxx)
                Else
                    shuffleRowsDown(fams, y, minx)
                End If
            End If
        Next
        For i As Integer = firstI To lastI
            fams.Item(i).Row = minx + i - firstI
        Next
        Return True

    End Function

    ''' <summary>
    ''' Walks forward from shuffleStart and moves each entry whose whole row is at or below the
    ''' running target to one past it, stopping at the first entry already clear. With target 7 and
    ''' rows 6, 7, 9 they become 8, 9, 10.
    ''' </summary>
    Public Shared Function shuffleRowsUp(ByRef fams As List(Of myFamilyInstanceforTags), shuffleStart As Integer, minRowVal As Integer) As Integer
        Dim tgval As Integer = minRowVal
        For index As Integer = shuffleStart To fams.Count - 1
            Dim fam As myFamilyInstanceforTags = fams.Item(index)
            If Math.Truncate(fam.Row) <= tgval Then
                Dim test As Integer = tgval + 1
                fam.Row = test
                tgval = test
            Else
                Exit For
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Mirror of shuffleRowsUp: it walks back toward index 0 and puts each entry at or above the
    ''' running target one below it. With target 4 and rows, going backward, of 5, 4, 2 they become
    ''' 3, 2, 1.
    ''' </summary>
    Public Shared Function shuffleRowsDown(ByRef fams As List(Of myFamilyInstanceforTags), shuffleStart As Integer, maxRowVal As Integer) As Integer
        Dim tgval As Integer = maxRowVal
        For index As Integer = shuffleStart To 0 Step -1
            Dim fam As myFamilyInstanceforTags = fams.Item(index)
            If Math.Truncate(fam.Row) >= tgval Then
                Dim test As Integer = tgval - 1
                fam.Row = test
                tgval = test
            Else
                Exit For
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Returns Nothing when the room has no boundary. angleoflength receives, in degrees, the
    ''' direction of the longest straight run of boundary, found by joining consecutive segments of
    ''' equal direction.
    ''' </summary>
    Public Shared Function getRoomBoundingBoxinView(room As Architecture.Room, v As View, ByRef angleoflength As Double) As Line()
        Dim segopts As New SpatialElementBoundaryOptions() With {.SpatialElementBoundaryLocation = SpatialElementBoundaryLocation.Finish}
        Dim numBoundIndexes As Integer = room.GetBoundarySegments(segopts).Count
        If numBoundIndexes = 0 Then Return Nothing

        Dim angs As New SortedList(Of String, Double)
        Dim lastang As String = ""
        Dim angFirst As String = Nothing
        Dim tlen As Double = -9999
        Dim clen As Double = 0
        Dim finished As Boolean = False
        Dim bigXYZx As Double = 999999999999
        Dim bigXYZy As Double = 9999999999999

        For row As Integer = 0 To numBoundIndexes - 1
            Dim numSegs As Integer = room.GetBoundarySegments(segopts)(row).Count
            For col As Integer = 0 To numSegs - 1
                Dim roomSeg As BoundarySegment = room.GetBoundarySegments(segopts)(row)(col)

                Dim lpts As New List(Of XYZ)

                lpts = roomSeg.GetCurve().Tessellate

                For Each xpt As XYZ In lpts
                    bigXYZx = Math.Min(bigXYZx, xpt.X)
                    bigXYZy = Math.Min(bigXYZy, xpt.Y)
                Next

                ' Arcs and other curves are replaced by the chord between their ends, so only
                ' their overall direction and straight length count.
                Dim wline = TryCast(roomSeg.GetCurve, Line)
                If wline Is Nothing Then
                    wline = Line.CreateBound(roomSeg.GetCurve.GetEndPoint(0), roomSeg.GetCurve.GetEndPoint(1))
                End If

                Dim wdir As XYZ = wline.Direction
                ' Angles become six-decimal strings so that nearly equal directions share a key.
                Dim ang As String = FormatNumber(wdir.vectorToAngle(False, False, False, Nothing, False), 6)

                If angFirst Is Nothing Then angFirst = ang

                Dim lln As Double = wline.ApproximateLength

                ' tlen starts as the first segment's length and keeps growing while segments
                ' continue in the first direction; finished stops it once any other direction has
                ' been seen.
                If tlen = -9999 Then tlen = lln

                ' A repeated angle straight after itself extends the current run in clen, while
                ' after a break the run restarts; angs keeps the longest run seen for each angle.
                If angs.ContainsKey(ang) Then
                    If lastang = ang Then
                        clen += lln
                        If clen > angs(ang) Then angs(ang) = clen
                    Else
                        If lln > angs(ang) Then angs(ang) = lln
                        clen = lln
                    End If
                    If Not ang = angFirst Then
                        finished = True
                    Else
                        If Not finished Then tlen += lln
                    End If
                Else
                    angs.Add(ang, lln)

                    clen = lln
                    If Not ang = angFirst Then finished = True
                End If
                lastang = ang
            Next

        Next
        ' When the boundary ends in the first direction, the run at the end joins the one at the
        ' start, since the loop closes on itself: runs of 3 at the end and 4 at the start give 7.
        If angFirst = lastang Then angs(angFirst) = clen + tlen

        ' Keyed by length rounded to two places, so the last entry holds the longest run. Of runs
        ' with equal rounded length, only the first angle in the key order of angs is kept.
        Dim distsang As New SortedList(Of Double, Double)
        distsang.Reverse()

        For indx As Integer = 0 To angs.Count - 1
            Dim dist As Double = Math.Round(angs.Values(indx), 2)
            Dim ang As Double = angs.Keys(indx)
            If Not distsang.ContainsKey(dist) Then
                distsang.Add(dist, ang)
            End If
        Next
        Dim endang As Integer = distsang.Count - 1
        ' If no run was found, angleoflength is left as the caller passed it.
        If endang >= 0 Then angleoflength = angleto0to180range(distsang.Values(endang), True)

        ' A run that isn't square to the axes gets a box fitted in its own frame: points are
        ' rotated by -angtoBasis, their extents are taken, and the corners are rotated back.
        If Not isSquareRadianAngle(deg2rad(angleoflength), 0.001) Then
            Dim maxlinedir As XYZ = angletoVector(angleoflength, True)
            Dim angtoBasis As Double = maxlinedir.vectorToAngle(True, True, True, maxlinedir, False)
            bigXYZx = 999999999999
            bigXYZy = 9999999999999
            Dim maxx As Double = -9999999999
            Dim maxy As Double = -9999999999

            Dim toX As Transform = Transform.CreateRotation(New XYZ(0, 0, 1), -angtoBasis)
            Dim fromX As Transform = Transform.CreateRotation(New XYZ(0, 0, 1), angtoBasis)

            For row As Integer = 0 To numBoundIndexes - 1
                Dim numSegs As Integer = room.GetBoundarySegments(segopts)(row).Count
                For col As Integer = 0 To numSegs - 1
                    Dim roomSeg As BoundarySegment = room.GetBoundarySegments(segopts)(row)(col)
                    Dim lpts As New List(Of XYZ)
                    lpts = roomSeg.GetCurve().Tessellate
                    For Each xp As XYZ In lpts
                        bigXYZx = Math.Min(bigXYZx, toX.OfPoint(xp).X)
                        bigXYZy = Math.Min(bigXYZy, toX.OfPoint(xp).Y)
                        maxx = Math.Max(maxx, toX.OfPoint(xp).X)
                        maxy = Math.Max(maxy, toX.OfPoint(xp).Y)
                    Next
                Next
            Next
            ' The lower corner takes its Z from the minimum of the room's box in the view and the
            ' far corner from the maximum; the other two corners take the lower Z.
            Dim Newbby As XYZ = New XYZ(bigXYZx, bigXYZy, room.BoundingBox(v).Min.Z)
            Dim Newbbx As XYZ = New XYZ(maxx, maxy, room.BoundingBox(v).Max.Z)
            Dim Newbbx2 As XYZ = New XYZ(Newbbx.X, Newbby.Y, Newbby.Z)
            Dim Newbby2 As XYZ = New XYZ(Newbby.X, Newbbx.Y, Newbby.Z)
            Dim retPt1 As XYZ = fromX.OfPoint(Newbby)
            Dim retPt2 As XYZ = fromX.OfPoint(Newbbx)
            Dim retpt3 As XYZ = fromX.OfPoint(Newbbx2)
            Dim retpts4 As XYZ = fromX.OfPoint(Newbby2)
            ' The four lines run around the rectangle: min-min, max-min, max-max, min-max and
            ' back.
            Return {Line.CreateBound(retPt1, retpt3), Line.CreateBound(retpt3, retPt2), Line.CreateBound(retPt2, retpts4), Line.CreateBound(retpts4, retPt1)}

        Else
            ' A square run needs no rotation, so the room's own box in the view is used.
            Return myBoundingBoxasPlanLines(room.BoundingBox(v))
            ' use room BoundingBox
        End If

    End Function


    ''' <summary>
    ''' Gives a box sized by the wall's true length and height when the view is upright and looks
    ''' along the wall's orientation. In every other case it falls back to the wall's box in the
    ''' view, or to the model box when no view is given.
    ''' </summary>
    Public Shared Function bbForWallWidthandHeight(wallEle As Wall, v As View) As BoundingBoxXYZ
        If wallEle Is Nothing Then Return Nothing
        If v Is Nothing Then Return wallEle.BoundingBox(Nothing)
        If Not v.UpDirection.nearlyequals(XYZ.BasisZ, 0.001, False, False, -1) Then Return wallEle.BoundingBox(v)
        Dim wallLength As Double = wallEle.myWallCurveAsLine(0, False).ApproximateLength
        Dim wallHeight As Double = wallEle.BoundingBox(v).Max.Z - wallEle.BoundingBox(v).Min.Z
        If wallLength.nearlyequals(0, 0.00000001) Or wallHeight.nearlyequals(0, 0.00000001) Then Return wallEle.BoundingBox(v)
        'no point in finding location or orientation if the height or width are 0
        Dim location As XYZ = wallEle.BoundingBox(v).myMidPoint
        If wallEle.Orientation.nearlyequals(v.ViewDirection, 0.001, False, True, -1) = False Then Return wallEle.BoundingBox(v)
        ' The corners lie half the length along the view's right direction and half the height
        ' along Z from the box midpoint. With length 10, height 8, midpoint (0,0,4) and right
        ' direction X they are (5,0,8) and (-5,0,0).
        Dim Pnt1 As XYZ = location.Add(v.RightDirection.Multiply(wallLength / 2)).Add(XYZ.BasisZ.Multiply(wallHeight / 2))
        Dim Pnt2 As XYZ = location.Subtract(v.RightDirection.Multiply(wallLength / 2)).Subtract(XYZ.BasisZ.Multiply(wallHeight / 2))
        Dim bb As New BoundingBoxXYZ
        bb.Max = Pnt1 : bb.Min = Pnt2
        Return bb
    End Function

End Class
