' Helpers on the Revit command class roomData for laying out room views: relinking stored view
' ids, swapping viewport detail numbers on a sheet, measuring from a marker point to the nearest
' room boundary or wall, and reducing a room's boundary lines to a short list of merged wall runs.
' newRoomLines does the merging. It groups consecutive lines that have nearly equal directions,
' joins the first and last groups when the loop wraps around, then calls nibProc to fold small
' jogs into the parallel runs next to them. nibProc keeps its progress in the Processed flags of
' the list entries, so it must be called in ascending index order over one list.
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB.Electrical
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.DB
Imports System.Windows
Imports System.Windows.Forms
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.Attributes
Imports ExternalApp

Partial Public Class roomData
    Implements IExternalCommand

    ''' <summary>
    ''' Replaces frmId with toId in only the first of East, West, North, South, SouthCallout that
    ''' holds it, checked in that order; later slots holding the same id keep it. ByRef lets a
    ''' roomViews structure pass the change back to the caller.
    ''' </summary>
    Shared Function swapSheetViews(ByRef sheetviews As roomViews, frmId As ElementId, toId As ElementId)

        If Not sheetviews.East Is Nothing AndAlso sheetviews.East.Equals(frmId) Then
            sheetviews.East = toId
        ElseIf Not sheetviews.West Is Nothing AndAlso sheetviews.West.Equals(frmId) Then
            sheetviews.West = toId
        ElseIf Not sheetviews.North Is Nothing AndAlso sheetviews.North.Equals(frmId) Then
            sheetviews.North = toId
        ElseIf Not sheetviews.South Is Nothing AndAlso sheetviews.South.Equals(frmId) Then
            sheetviews.South = toId
        ElseIf Not sheetviews.SouthCallout Is Nothing AndAlso sheetviews.SouthCallout.Equals(frmId) Then
            sheetviews.SouthCallout = toId

        End If

    End Function
    ''' <summary>
    ''' Gives viewPort the detail number num and swaps numbers with any viewport on the same sheet
    ''' that already had num. It needs an open transaction and returns the number as read back after
    ''' the swap.
    ''' </summary>
    Shared Function renumViewPort(viewPort As Viewport, sheet As ViewSheet, num As String) As String
        If viewPort Is Nothing OrElse sheet Is Nothing Then Return False

        Dim allViewports As IList(Of Element) = New FilteredElementCollector(viewPort.Document, sheet.Id) _
            .OfClass(GetType(Viewport)) _
            .WhereElementIsNotElementType() _
            .ToElements()

        'need to first clear target if already exists otherwise set will fail
        Dim currentNum As String = viewPort.Parameter(BuiltInParameter.VIEWPORT_DETAIL_NUMBER).AsValueString()
        Dim targetVP As Viewport = Nothing
        ' Only the first viewport holding num is parked under "num-tmp". If that is viewPort
        ' itself, it ends with num again, because currentNum already equals num.
        For Each vp As Element In allViewports
            If vp.Parameter(BuiltInParameter.VIEWPORT_DETAIL_NUMBER).AsValueString() = num Then
                vp.Parameter(BuiltInParameter.VIEWPORT_DETAIL_NUMBER).Set(num & "-tmp")
                targetVP = vp
                Exit For
            End If
        Next

        viewPort.Parameter(BuiltInParameter.VIEWPORT_DETAIL_NUMBER).Set(num)
        ' The displaced viewport takes viewPort's previous number, so the two numbers trade
        ' places. Example: viewPort "3" asked for "5" makes the old "5" become "3".
        If Not targetVP Is Nothing Then
            targetVP.Parameter(BuiltInParameter.VIEWPORT_DETAIL_NUMBER).Set(currentNum)
        End If

        Return viewPort.Parameter(BuiltInParameter.VIEWPORT_DETAIL_NUMBER).AsValueString()

    End Function
    ''' <summary>
    ''' Casts a ray from markerPt along dir and returns a vector along dir whose length is the
    ''' distance to the nearest crossed room boundary segment minus offset. Example: a hit 5 away
    ''' with offset 0.5 gives length 4.5. Returns Nothing when the room has no point location, no
    ''' boundary, or no hit.
    ''' </summary>
    Shared Function findwallbyRoomBoundary(room As Architecture.Room, markerPt As XYZ, dir As XYZ, Optional offset As Double = 0, Optional minlength As Double = 3, Optional ByRef rmIntersectLine As Line = Nothing, Optional linkTrans As Transform = Nothing, Optional ByRef retSeg As BoundarySegment = Nothing) As XYZ
        Dim bs As SpatialElementBoundaryLocation
        Dim boundaryOptions As New SpatialElementBoundaryOptions()
        ' Boundary curves are moved by linkTrans, so markerPt and dir must already be in the
        ' target coordinates; the default identity leaves them unchanged.
        If linkTrans Is Nothing Then linkTrans = Autodesk.Revit.DB.Transform.Identity
        ' Finish measures boundaries at wall faces, not wall centerlines.
        bs = SpatialElementBoundaryLocation.Finish
        boundaryOptions.SpatialElementBoundaryLocation = bs

        'get room boundary, compare direction to markerpoint, if find wall within reasonable distance of markerpoint,
        'the select it
        If Not TypeOf room.Location Is LocationPoint Then Return Nothing 'not sure this is the right way to do this yet, might be an issue for some types of views or strangely defined floors

        If room.GetBoundarySegments(boundaryOptions) Is Nothing Then
            Return Nothing
        End If

        ' The ray is 1000 times the length of dir, so boundaries farther away than that are never
        ' found.
        Dim endPoint As XYZ = markerPt.Add(dir.Multiply(1000))
        Dim ln As Curve = Line.CreateBound(markerPt, endPoint)
        Dim retunVect As XYZ = Nothing
        Dim nearest As Double = Double.MaxValue

        For i = 0 To room.GetBoundarySegments(boundaryOptions).Count - 1
            For j = 0 To room.GetBoundarySegments(boundaryOptions)(i).Count - 1
                Dim bs2 As BoundarySegment = room.GetBoundarySegments(boundaryOptions)(i)(j)
                ' Arcs and other curves are replaced by the straight chord between their
                ' endpoints, so a curved wall is tested as a line.
                Dim rmline As Line = TryCast(bs2.GetCurve.CreateTransformed(linkTrans), Line)
                If rmline Is Nothing Then
                    rmline = Line.CreateBound(bs2.GetCurve.CreateTransformed(linkTrans).GetEndPoint(0), bs2.GetCurve.CreateTransformed(linkTrans).GetEndPoint(1))
                End If
                Dim resultArray As IntersectionResultArray

                ln.Intersect(rmline, resultArray)
                ' The nearest segment that the ray crosses wins. rmIntersectLine and retSeg are set
                ' only on a hit.
                If Not resultArray Is Nothing Then
                    Dim interPoint As XYZ
                    Dim intersectionResult As IntersectionResult
                    intersectionResult = resultArray(0)
                    interPoint = intersectionResult.XYZPoint
                    ' Only the first intersection point of each segment is used.
                    Dim wallofstMarker As Double = XYZMath.FindDistance(markerPt, interPoint, False)
                    If wallofstMarker >= nearest Then Continue For
                    nearest = wallofstMarker
                    retunVect = dir.Normalize.Multiply(wallofstMarker - offset)
                    rmIntersectLine = rmline
                    retSeg = bs2
                End If
            Next
        Next
        Return retunVect

    End Function

    ''' <summary>
    ''' Returns the in-plan angle of the curve's chord from start to end, as degrees text from
    ''' vectorToAngle; Z is ignored.
    ''' </summary>
    Private Function lineDirection(c As Curve) As String
        Dim st As XYZ
        Dim ed As XYZ

        st = c.GetEndPoint(0)
        ed = c.GetEndPoint(1)

        Dim L As Line = Line.CreateBound(st, ed)

        Dim vdir As XYZ = L.Direction

        Return vectorToAngle(vdir)

    End Function
    ''' <summary>
    ''' Vector.AngleBetween gives a signed angle from +X in the range -180 to 180, and negatives are
    ''' shifted into 0 to 360. Example: direction (0,-1) gives -90, which becomes 270.
    ''' </summary>
    Private Function vectorToAngle(p As XYZ) As String
        Dim v1 As New Vector(1, 0)

        Dim v3 As New Vector(p.X, p.Y)
        Dim Angle As Double = Vector.AngleBetween(v1, v3)
        If Angle < 0 Then Angle += 360
        Return Angle
    End Function
    ''' <summary>
    ''' Turns boundary lines into myRoomLines, each with a merged MainLine and the source lines as
    ''' Sublines. ll must give at least one line after sortLinesbyLongest, because First and Last
    ''' are read without a count check. only4 switches nibProc to merge parallels at any distance.
    ''' </summary>
    Shared Function newRoomLines(ll As List(Of Line), minLength As Double, rm As Architecture.Room, forCrop As Boolean, Optional only4 As Boolean = False) As List(Of myRoomLines)
        Dim nibDepth As Double = minLength
        Dim minAngle As Double = 0.1
        Dim stLines As List(Of Line) = roomData2.sortLinesbyLongest(ll, minLength)
        Dim msl As myLineSort

        Dim mlsl As New List(Of myLineSort)
        For Each ml In stLines
            mlsl.Add(New myLineSort With {.Line = ml})
        Next

        Dim mlRm As New List(Of myRoomLines)


        Dim srtSubLines As New List(Of Line)
        Dim mainLine As Line = Nothing

        ' Walks runs of consecutive lines whose Direc matches the run's first line within 0.1. A
        ' run of one keeps its own line, and a longer run is collapsed by myMakeLongestLine.
        For i1 = 0 To mlsl.Count - 1
            msl = mlsl(i1)
            srtSubLines.Add(msl.Line)
            Dim j As Integer = i1 + 1
            If j = mlsl.Count Then
                mlRm.Add(New myRoomLines With {.MainLine = msl.Line,
                                                                              .Sublines = srtSubLines.myDuplicate, .Room = rm})
                srtSubLines.Clear()
                Continue For
            End If
            Do While j <> mlsl.Count
                If j <= mlsl.Count - 1 Then
                    If mlsl(j).Direc.nearlyequals(msl.Direc, minAngle, False, False, -1) Then
                        srtSubLines.Add(mlsl(j).Line)
                        j += 1
                    Else : Exit Do
                    End If
                Else : Exit Do
                End If
            Loop
            Dim end1 As Integer = j
            If j > i1 + 1 Then
                Dim lastmsl As myLineSort = mlsl(j - 1)

                mainLine = ExtensionsModule.myMakeLongestLine(srtSubLines, minAngle, 1.5, ExtensionsModule.lineLocation.Longest, Nothing)
                If Not mainLine Is Nothing Then
                    Dim mrl As New myRoomLines With {.MainLine = mainLine,
                                                                           .Sublines = srtSubLines.myDuplicate, .Room = rm}
                    mlRm.Add(mrl)
                End If
                ' Skips the loop past the lines just merged; the For step then moves to index j,
                ' the first line of the next run.
                i1 = j - 1
                srtSubLines.Clear()
            Else
                mlRm.Add(New myRoomLines With {.MainLine = msl.Line,
                                                                              .Sublines = srtSubLines.myDuplicate, .Room = rm})
                srtSubLines.Clear()
            End If

        Next
        Dim dupLines As New List(Of myRoomLines)
        For Each mll In mlRm
            Dim t3 As New List(Of Line)
            t3.Add(mll.MainLine)
            dupLines.Add(New myRoomLines With {.MainLine = mll.MainLine,
                                                                           .Sublines = mll.Sublines.myDuplicate, .Room = rm})
        Next

        Dim mlSub_Sorted As New List(Of myRoomLines)
        ' The boundary is a closed loop, so when the last and first runs point the same way they
        ' are one wall split at the loop's start. They are joined from the last run's start to the
        ' first run's end, with the last run's sublines before the first run's.
        If dupLines.First.MainLine.Direction.nearlyequals(dupLines.Last.MainLine.Direction, minAngle, False, True, -1) Then
            Dim jLine As Line = Line.CreateBound(dupLines.Last.MainLine.GetEndPoint(0), dupLines.First.MainLine.GetEndPoint(1))
            Dim fdupSub = dupLines.Last.Sublines.myDuplicate
            Dim ldupSub = dupLines.First.Sublines.myDuplicate
            For Each am In ldupSub
                fdupSub.Add(am)
            Next
            mlSub_Sorted.Add(New myRoomLines With {.MainLine = jLine,
                                                                                  .Sublines = fdupSub, .Room = rm})
            For i2 = 1 To dupLines.Count - 2
                mlSub_Sorted.Add(dupLines(i2))
            Next
        Else
            For Each mljoin In dupLines
                mlSub_Sorted.Add(mljoin)
            Next
        End If
        'cross cuts got filtered out there

        If Not only4 And Not mlSub_Sorted.myContainsShortLines(minLength) Then

            ' Without only4, the merged runs are final when none is shorter than minLength. For
            ' crop use, the test is retried with a 0.1 threshold before nib processing is done.
            Return mlSub_Sorted
        ElseIf forCrop And Not only4 Then
            If Not mlSub_Sorted.myContainsShortLines(0.1) Then
                Return mlSub_Sorted
            Else : GoTo toProcNub
            End If
        End If
toProcNub:

        Dim calcedList As New List(Of myRoomLines)
        If only4 Then
            For j = 0 To mlSub_Sorted.Count - 1
                Dim mll As myRoomLines = mlSub_Sorted(j)
                ' -99 tells nibProc to ignore the distance between parallel lines, so any parallel
                ' later line is merged.
                Dim nibLine As myRoomLines = nibProc(mlSub_Sorted, j, -99)
                If Not nibLine Is Nothing Then
                    If nibLine.MainLine.Length > minLength Then
                        calcedList.Add(nibLine)
                    End If
                End If
            Next

        Else
            For j = 0 To mlSub_Sorted.Count - 1
                Dim mll As myRoomLines = mlSub_Sorted(j)
                ' Each index is visited in order, and nibProc skips entries already absorbed into
                ' an earlier one through their Processed flag.
                Dim nibLine As myRoomLines = nibProc(mlSub_Sorted, j, nibDepth)
                If Not nibLine Is Nothing Then
                    If nibLine.MainLine.Length > minLength Then
                        calcedList.Add(nibLine)
                    End If
                End If
            Next
        End If

        ' If every merged line was dropped as too short, the unprocessed runs are returned rather
        ' than an empty list.
        If calcedList Is Nothing OrElse calcedList.Count = 0 Then Return mlSub_Sorted

        Dim calcedList_Sorted As New List(Of myRoomLines)

        ' The same wrap-around join as above is repeated, since merging can again leave the first
        ' and last results collinear.
        If calcedList.First.MainLine.Direction.nearlyequals(calcedList.Last.MainLine.Direction, minAngle, False, True, -1) Then
            Dim jLine As Line = Line.CreateBound(calcedList.Last.MainLine.GetEndPoint(0), calcedList.First.MainLine.GetEndPoint(1))
            Dim fdupSub = calcedList.Last.Sublines.myDuplicate
            Dim ldupSub = calcedList.First.Sublines.myDuplicate
            For Each al In ldupSub
                fdupSub.Add(al)
            Next
            calcedList_Sorted.Add(New myRoomLines With {.MainLine = jLine,
                                                                                       .Sublines = fdupSub, .Room = rm})
            For i2 = 1 To calcedList.Count - 2
                calcedList_Sorted.Add(calcedList(i2))
            Next
        Else
            For Each mljoin In calcedList
                calcedList_Sorted.Add(mljoin)
            Next
        End If
        Return calcedList_Sorted

    End Function

    ''' <summary>
    ''' Merges the entry at idx with later unprocessed entries whose MainLine is parallel within 0.5
    ''' and at most nibDepth away, or at any distance when nibDepth is -99. Merged entries are
    ''' flagged Processed so newRoomLines skips them.
    ''' </summary>
    Shared Function nibProc(ByRef mlsl As List(Of myRoomLines), idx As Integer, nibDepth As Double) As myRoomLines

        Dim msl As myRoomLines = mlsl(idx)
        If msl.Processed Then Return Nothing
        Dim minAngle As Double = 0.5

        ' Lines under 0.3 are discarded and flagged so no later call uses them.
        If msl.MainLine.Length < 0.3 Then
            msl.Processed = True
            Return Nothing
        End If
        Dim foundMatch As Boolean = False
        Dim ndSubLines As New List(Of Line)
        ndSubLines = msl.Sublines.myDuplicate
        Dim ndTargetSubline As New List(Of Line)
        ' The last entry has nothing after it and is returned as is, with no length check.
        If idx + 1 > mlsl.Count - 1 Then
            Return msl
        End If

        Dim fnl As Integer = 0
        Dim nonProcessed As Integer = 0
        Dim ttlCalc As Integer = mlsl.Count - 1
        For j = idx + 1 To mlsl.Count - 1
            Dim c As myRoomLines = mlsl(j)
            If c.Processed Then Continue For
            If fnl > ttlCalc Then Exit For
            If msl.MainLine.Direction.nearlyequals(c.MainLine.Direction, minAngle, False, False, -1) Then
                Dim dist As Double = XYZMath.DistBetweenParallelLines(msl.MainLine, c.MainLine)
                If Not nibDepth = -99 AndAlso dist > nibDepth Then

                    Continue For
                End If

                ndTargetSubline = c.Sublines.myDuplicate

                foundMatch = True
                For Each a In ndTargetSubline
                    ndSubLines.Add(a)
                Next
                c.Processed = True
                fnl = 0
                nonProcessed = 0
                Continue For
            Else
                ' A non-parallel line marks the start line as handled. The scan stops once about
                ' as many non-parallel lines longer than 0.5 as there are entries have been met,
                ' and the counters restart after every match.
                msl.Processed = True
                If fnl > ttlCalc Then Exit For
                If nonProcessed >= ttlCalc - 1 Then Exit For
                If c.MainLine.Length > minAngle Then nonProcessed += 1
                fnl += 1
                Continue For

            End If
        Next
        ' Merged sublines are rebuilt into one line by myMakeLongestLine and kept only if longer
        ' than nibDepth. An unmatched line is kept by the same length rule.
        If foundMatch Then
            Dim longLine As Line = ExtensionsModule.myMakeLongestLine(ndSubLines, minAngle, 1.5, ExtensionsModule.lineLocation.Longest, Nothing)
            If Not longLine Is Nothing Then
                If longLine.Length > nibDepth Then
                    Return New myRoomLines With {.MainLine = longLine, .Sublines = ndSubLines, .Room = msl.Room}
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        ElseIf msl.Length > nibDepth Then
            Return msl
        Else : Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Forward-merging variant over myLineSort. Short non-parallel lines (length up to nibDepth)
    ''' are skipped as nibs, and lines parallel within 0.001 extend the end point. The first long
    ''' non-parallel line stops the scan. idx is passed back so the caller can resume after what was
    ''' consumed.
    ''' </summary>
    Shared Function oldnibProc(mlsl As List(Of myLineSort), ByRef idx As Integer, nibDepth As Double) As Line
        Dim msl As myLineSort = mlsl(idx)
        Dim stIdx As Integer = idx

        Dim targetidx As Integer = 0

        Dim st1 As XYZ = msl.Line.GetEndPoint(0)
        Dim ed1 As XYZ = msl.Line.GetEndPoint(1)
        Dim longline As Line
        Dim match1 As Boolean = False

        If idx + 1 > mlsl.Count - 1 Then
            Return msl.Line
        End If
        For j = idx + 1 To mlsl.Count - 1
            Dim c As myLineSort = mlsl(j)
            Dim slessthanEqualnibDEpth As Boolean = myLessThanEqualTo(c.Length, nibDepth, 1E-08)
            ' Entering this block means the line is either parallel or longer than nibDepth; short
            ' non-parallel nibs fall through untouched.
            If Not (slessthanEqualnibDEpth And Not c.Direc.nearlyequals(msl.Direc, 0.001, False, False, -1)) Then
                If msl.Direc.nearlyequals(c.Direc, 0.001, False, False, -1) Then
                    ed1 = c.Line.GetEndPoint(1)
                    targetidx = j
                    match1 = True
                Else
                    ' With no parallel match yet, idx is left just before the stopping line, so
                    ' the skipped nibs count as consumed.
                    idx = j - 1
                    If Not match1 Then
                        Return msl.Line
                    End If
                    idx = targetidx
                    GoTo hasnib
                End If
            End If
        Next

        ' Reaching the end without a match restores idx to its starting value.
        If Not match1 Then
            idx = stIdx

            Return msl.Line
        End If
hasnib:
        idx = targetidx
        ' Projects the last matched end point onto the start line by meeting it with a line
        ' through ed1 along msl's normal. This keeps the merged line on the start line's axis even
        ' when the parallel line is offset.
        Dim pt As XYZ = XYZMath.int3dLines(msl.Line, Line.CreateBound(ed1, ed1.Add(XYZMath.Normal(msl.Line))), False)
        longline = Line.CreateBound(st1, pt)
        If longline.Length >= nibDepth Then
            Return longline
        Else : Return Nothing
        End If


    End Function

    ''' <summary>
    ''' Finds the nearest wall face in walls3D from point along dir and returns a vector along dir
    ''' of length Proximity minus offset. Example: a hit at 10 with offset 0.5 gives 9.5.
    ''' </summary>
    Shared Function getRoomWall(point As XYZ, dir As XYZ, walls3D As View3D, offset As Double) As XYZ

        Dim catfilt As New ElementCategoryFilter(BuiltInCategory.OST_Walls)
        Dim reffilter As FindReferenceTarget = FindReferenceTarget.All
        Dim refintersectLine As ReferenceIntersector = New ReferenceIntersector(catfilt, reffilter, walls3D)
        Dim throughAll As Boolean = False
        While True
            Dim refwthcntx As ReferenceWithContext = refintersectLine.FindNearest(point, dir)
            If Not refwthcntx Is Nothing Then
                Dim ref As Reference = refwthcntx.GetReference
                Dim wSym As Element = MYactiveDoc.doc.GetElement(ref.ElementId)
                ' A wall closer than offset gives Nothing, and one exactly at offset gives a
                ' zero-length vector.
                If refwthcntx.Proximity < offset Then
                    Return Nothing
                End If
                Return dir.Normalize.Multiply(refwthcntx.Proximity - offset)
            Else
                ' A miss is retried once from a point raised 1 in Z, to pass over a gap such as an
                ' opening at the first height. A second miss returns Nothing.
                point = New Autodesk.Revit.DB.XYZ(point.X, point.Y, point.Z + 1)
                If Not throughAll Then
                    throughAll = True
                Else
                    Return Nothing
                End If

            End If

        End While
        Return Nothing

    End Function


End Class
