' Renumbers elements in the order they lie along picked or supplied line segments, writing a
' prefix, a padded counter and a suffix into a chosen parameter. For each segment, main gathers
' candidates in one of two ways: by testing sample points against rooms, or by combining a ray
' cast in a 3D view with an intersection test against a temporary wall. It then orders them with
' orderItemsbyDistancetoPoint and writes the values. The counter is shared with the caller by
' reference and advances after each matching element, so numbering carries on across segments. The
' wall search commits and rolls back subtransactions, so main starts a transaction per segment
' when picking interactively, or one for the whole run when points are passed in. Option Compare
' Text makes string comparisons with = and <> in this file case-insensitive, including those on
' parameter names, type names and current values.
Option Compare Text
Imports System.Math
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class renumbyline
    ''' <summary>
    ''' Returns either a log of changes separated by braces or a failure message, and sNum comes
    ''' back advanced past the last number used. When inPts holds N points they are treated as N-1
    ''' consecutive segments without prompting. Otherwise the user picks two points and then keeps
    ''' adding points, each new segment starting where the last ended, until a pick is cancelled.
    ''' </summary>
    Public Shared Function main(baseEle As Element, parName As String, pre As String, ByRef sNum As String, pad As Integer, suf As String, matchTypeName As Boolean, Optional inPts() As XYZ = Nothing) As String
        Dim msg As String = ""
        ' With no base element the user is asked to pick one, and cancelling that pick returns an
        ' empty string.
        If baseEle Is Nothing Then baseEle = Utils.pickAnElement("Set the base element type", Nothing)
        If baseEle Is Nothing Then Return msg
        Dim trycount As Boolean = False
        Dim p1 As String = parName
        ' Falls back once between Number and Mark. For example, an element that lacks Number but
        ' has Mark switches to Mark and logs the switch. Any other missing name, or a second miss,
        ' returns a failure message.
        Do While Not Utils.chkParExists(baseEle, parName)
            If trycount Then Return "FAILED to find the requested parameter: " & p1
            trycount = True
            If parName = "Number" Then
                parName = "Mark"
            ElseIf parName = "Mark" Then
                parName = "Number"
            Else
                Return "FAILURE: Selected parameter: " & parName & " not found"
            End If
        Loop
        If trycount Then msg = msg & "Parameter " & p1 & " not found. Using " & parName & "}"

        ' Compares the base category id with a fixed value to choose the room-based search below
        ' instead of the ray and wall search.
        Dim iscountnumber As Boolean = baseEle.Category.Id.IntegerValue.Equals(-2000160)
        Dim v As View = Utils.setActiveView(Nothing, Nothing)
        Dim v3d As View3D = dims.viewAs3d(v, False, True)
        Dim selectedLevelID As ElementId = ElementId.InvalidElementId
        ' The value to write next, rebuilt after every element that takes a number.
        Dim firstnewnum As String = pre & Utils.padNum(sNum, pad) & suf
        Dim entry As Integer = 0
        ' Supplied points mean batch mode: one transaction covers every segment and no prompts
        ' appear.
        Dim equalLevel As Boolean = inPts IsNot Nothing
        If equalLevel Then Utils.transStart("Renum Line String", False)
        Dim numrenum As Integer = 0
        ' Interactively this list is cleared per segment, so an element crossed by two picked
        ' segments can be numbered again. With supplied points it persists, so each element is
        ' numbered at most once in the run.
        Dim alreadyrenumbered As New List(Of ElementId)
        Dim nextPts As List(Of XYZ) = Nothing
        Do
            Dim pts As New List(Of XYZ)
            If inPts Is Nothing Then
                alreadyrenumbered.Clear()
                If nextPts Is Nothing Then
                    pts = Utils.pick2points("Pick first point", "Pick second point", False)
                Else
                    pts = nextPts
                End If
            Else
                pts.Clear()
                ' Segment i uses points i and i+1. With three points, entry runs 0 and 1 and stops
                ' at 2. Fewer than two points ends at once with the no-elements message.
                If entry > inPts.Count - 2 Then
                    If numrenum = 0 Then
                        msg = "Sorry. No elements found to renumber."
                    End If
                    Exit Do
                End If
                pts.Add(inPts(entry))
                pts.Add(inPts(entry + 1))
                entry = entry + 1
            End If
            ' A cancelled two-point pick ends the run.
            If pts Is Nothing Then Exit Do
            ' Saved before the room branch may replace pts with sample points, so the next
            ' interactive segment starts at the picked end.
            Dim segEnd As XYZ = pts(1)
            Dim foundEles As New List(Of ElementId)

            If iscountnumber Then
                ''needs to find location of rooms to renumber
                Dim levelid As ElementId = myViewplanLevelID(v)
                ' Rooms in the current view, narrowed below to the view's level.
                Dim rooms As IList(Of Element) = New FilteredElementCollector(v.Document, v.Id).WherePasses(New Architecture.RoomFilter()).ToElements()
                ' Picked lines are sampled at spacing 3 so rooms between the ends are caught;
                ' supplied points are tested only at the two segment ends.
                If Not equalLevel Then
                    Dim searchLine As Line = Line.CreateBound(pts(0), pts(1))
                    Dim dist As Double = 3
                    Dim tessPts As List(Of XYZ) = Nothing
                    pts = myTesselateForSiteByDist(searchLine, dist, tessPts)
                End If
                Dim selectedRooms As New List(Of Architecture.Room)
                ' A room is kept when any sample point lies inside it, and rooms stay in collector
                ' order because sorting is skipped for this branch.
                For Each Rm As Architecture.Room In rooms
                    If Rm.LevelId.Equals(levelid) Then
                        For Each pt In pts
                            If Rm.IsPointInRoom(pt) Then
                                selectedRooms.Add(Rm)
                                If foundEles.Contains(Rm.Id) Then
                                    Exit For
                                Else
                                    foundEles.Add(Rm.Id)
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                Next
            Else
                'need to skip first one then sort report all elements found in a vertical
                'project (chase) left to right
                Dim baseID As ElementId = baseEle.LevelId
                ' The wall search commits and rolls back subtransactions, which need an open
                ' transaction.
                If v3d.Document.IsModifiable = False Then
                    Utils.transStart("ZentaDex", False)
                End If
                ' Ray hits from the first point toward the second, limited to the base category.
                Dim founditemsbyray As List(Of ElementId) = getItemsByRayBetweenPoints(v3d, pts(0), pts(1), baseEle.Category.Id)
                ' A nested base element makes the wall search map hits to their parent instances.
                Dim isShared As Boolean = mySuperComponentFamilyID(baseEle) IsNot Nothing
                Dim foundItemsByWall As IList(Of ElementId) = getItemsBetweenPointsByWallIntersect(v, pts(0), pts(1), baseEle.Category.Id, isShared, baseID)
                ' Ray hits come first and wall hits not already present are appended; the sort
                ' below settles the final order.
                foundEles = founditemsbyray.ToList
                If foundItemsByWall IsNot Nothing AndAlso foundItemsByWall.Count > 0 Then
                    For Each itm In foundItemsByWall
                        If Not foundEles.Contains(itm) Then foundEles.Add(itm)
                    Next
                End If
            End If
            ' With supplied points an empty segment is skipped; interactively it ends the run
            ' after a message.
            If foundEles Is Nothing OrElse foundEles.Count = 0 Then
                If equalLevel = True Then
                    Continue Do
                End If
                MsgBox("Sorry - No elements were able to be found")
                Exit Do
            End If
            Dim sortedEles As List(Of ElementId) = foundEles
            ' Counts candidates before filtering, so it only signals whether any segment found
            ' something.
            numrenum = numrenum + sortedEles.Count
            If foundEles.Count > 1 Then
                ' Orders by distance from the segment start. The sort also drops elements with a
                ' different category, nesting state or type name, and any that tie in distance
                ' with an earlier one.
                If iscountnumber = False Then sortedEles = orderItemsbyDistancetoPoint(foundEles, pts(0), v, baseEle, matchTypeName)

            End If
            If equalLevel = False Then Utils.transStart("Renumber " & foundEles.Count & " elements", False)
            foundEles = sortedEles
            For Each eid As ElementId In foundEles
                If Not alreadyrenumbered.Contains(eid) Then
                    alreadyrenumbered.Add(eid)
                    Dim elem As Element = myGetElement(eid, v.Document)
                    If elem.Category.Name = baseEle.Category.Name Then
                        ' selectedLevelID holds the last element given a number, so that element
                        ' is skipped if met again before another takes a number, e.g. at the
                        ' shared corner of two picked segments.
                        If Not eid.IntegerValue.Equals(selectedLevelID.IntegerValue) Then
                            ' Type matching, when requested, compares element names ignoring case.
                            If Not matchTypeName OrElse elem.Name = baseEle.Name Then
                                Dim result As Boolean = False
                                Dim curFound As Boolean = False
                                Dim curval As String = Utils.GetSetParVal(elem, parName, "NotSet", False, Nothing, False, Nothing, False, -1, curFound, False, Nothing, False, False)
                                ' The value is written only when it differs, yet the counter still
                                ' advances, so an element already holding the number keeps it and
                                ' uses it up.
                                If Not curval = firstnewnum Then
                                    Utils.GetSetParVal(elem, parName, firstnewnum, False, Nothing, False, Nothing, False, -1, result, False, Nothing, False, False)
                                    If result Then
                                        ' Each log entry holds the parameter name, the old value
                                        ' and the new value, separated by braces.
                                        msg = msg & "Existing " & parName & " value updated{" & curval & "{" & firstnewnum & "}"
                                    Else
                                        msg = msg & "FAILED UPDATE of " & parName & "{" & curval & "{" & firstnewnum & "}"
                                    End If
                                End If
                                ' Advances the caller's counter through the ByRef argument,
                                ' passing pad - 1 to incNoOrAlpha.
                                sNum = Utils.incNoOrAlpha(sNum, pad - 1)
                                firstnewnum = pre & Utils.padNum(sNum, pad) & suf
                                selectedLevelID = eid
                            End If
                        End If
                    End If
                End If
            Next
            If Not equalLevel Then
                Dim stepCancelled As Boolean = False
                ' Commits this segment's changes before prompting for the next point.
                Utils.transStop(True, False, stepCancelled)
                Dim pt As XYZ = Utils.pickapoint("Pick the next point")
                If pt Is Nothing Then Exit Do
                ' The next segment runs from this segment's end to the new point, so the picks
                ' form a polyline.
                nextPts = New List(Of XYZ)
                nextPts.Add(segEnd)
                nextPts.Add(pt)
            End If
        Loop
        Dim endCancelled As Boolean = False
        ' Closes the batch transaction, or whichever transaction is still open when the loop
        ' exits.
        Utils.transStop(True, False, endCancelled)
        Return msg
    End Function
    ''' <summary>
    ''' Casts a ray in the 3D view from p1 toward p2 and returns the distinct ids of hit elements in
    ''' sorted hit order, ignoring hits beyond p2. For example, with p2 at distance 10, a hit at
    ''' proximity 12 is dropped. A null catId keeps every category.
    ''' </summary>
    Public Shared Function getItemsByRayBetweenPoints(v As View, p1 As XYZ, p2 As XYZ, Optional catId As ElementId = Nothing) As List(Of ElementId)
        Dim riRooms As New ReferenceIntersector(CType(v, View3D))
        Dim ln As Line = Line.CreateBound(p1, p2)
        ' Find returns hits along the whole ray, so the length limit is applied in the loop.
        Dim allrefs = riRooms.Find(p1, ln.Direction).ToList
        allrefs.Sort(New ListOfReferenceWithContextComparer)
        Dim dist As Double = Math.Abs(XYZMath.FindDistance(p1, p2, False))
        Dim eids As New List(Of ElementId)
        For i = 0 To allrefs.Count - 1
            Dim refr As ReferenceWithContext = allrefs(i)
            Dim refrence As Reference = refr.GetReference
            If refr.Proximity > dist Then Continue For
            ' Elements are looked up in MYactiveDoc.doc rather than in the view's document.
            Dim el As Element = MYactiveDoc.doc.GetElement(refrence.ElementId)
            If catId Is Nothing OrElse el.Category.Id.Equals(catId) Then
                If Not eids.Contains(el.Id) Then eids.Add(el.Id)
            End If
        Next
        Return eids
    End Function
    ''' <summary>
    ''' Finds elements touching a temporary wall drawn from pt1 to pt2 on the view's level. The wall
    ''' exists only inside a rolled-back subtransaction. Points closer than the short curve
    ''' tolerance show a message and return Nothing, which main treats as no hits.
    ''' </summary>
    Public Shared Function getItemsBetweenPointsByWallIntersect(v As View, pt1 As XYZ, pt2 As XYZ, Optional catID As ElementId = Nothing, Optional isShared As Boolean = False, Optional levelID As ElementId = Nothing) As List(Of ElementId)
        Dim foundItems As New List(Of ElementId)
        Dim doc As Document = MYactiveDoc.doc
        Dim uidoc As UIDocument = MYactiveUIDoc.uidoc
        If levelID Is Nothing Then
            levelID = ElementId.InvalidElementId
        End If
        ' Committed so that the view's sketch plane lies on the view direction and origin before
        ' the wall is built.
        Using t1 As New SubTransaction(doc)
            If t1.Start = TransactionStatus.Started Then
                Dim m26 As Plane = Plane.CreateByNormalAndOrigin(v.ViewDirection, v.Origin)
                v.SketchPlane = SketchPlane.Create(doc, m26) 'activates any empty crop region
                t1.Commit()
            End If
        End Using

        If pt2.DistanceTo(pt1) <= MYactiveApp.app.ShortCurveTolerance Then
            MsgBox("Points too close")
        Else
            Dim walltypes As List(Of WallType) = myGetWallTypes(MYactiveDoc.doc, True)
            Dim lvlelev As ElementId = myViewplanLevelID(v)
            ' Wall height is 8 unless the view is a plan, in which case it is the top clip plane
            ' offset.
            Dim eleveationvalue As Double = 8
            Dim vpln As ViewPlan = TryCast(v, ViewPlan)
            If vpln IsNot Nothing Then
                eleveationvalue = vpln.GetViewRange.GetOffset(PlanViewPlane.TopClipPlane)
            End If
            Dim key As Boolean
            'make the wall VA
            Using t1 As New SubTransaction(doc)
                t1.Start()
                Dim newwall As Element = createWall(pt1, pt2, lvlelev, eleveationvalue, Nothing)
                If newwall IsNot Nothing Then
                    ' Uses the first type from myGetWallTypes, then regenerates so the
                    ' intersection filter sees the wall's geometry.
                    newwall.ChangeTypeId(walltypes.First.Id)
                    doc.Regenerate()
                    Dim fecWall As FilteredElementCollector = New FilteredElementCollector(doc)
                    Dim ewfilter As ElementFilter = New ElementIntersectsElementFilter(newwall)
                    Dim filtlist As New List(Of ElementFilter)
                    filtlist.Add(ewfilter)
                    ' A category id equal to this fixed value skips the category filter and leaves
                    ' category checks to the parent mapping below.
                    key = catID.IntegerValue.Equals(-2001100)
                    If catID IsNot Nothing AndAlso key = False Then
                        Dim catfilter = New ElementCategoryFilter(catID)
                        filtlist.Add(catfilter)
                        ' filtlist keeps growing, so when both category and level apply, the final
                        ' filter requires intersection, category and level together.
                        ewfilter = New LogicalAndFilter(filtlist)
                    End If
                    If Not levelID.Equals(ElementId.InvalidElementId) Then
                        filtlist.Add(New ElementLevelFilter(levelID))
                        ewfilter = New LogicalAndFilter(filtlist)
                    End If

                    foundItems = fecWall.WherePasses(ewfilter).ToElementIds

                    Dim foundItemElements As List(Of Element) = fecWall.WherePasses(ewfilter).ToElements

                    ' Hits nested in other families are replaced by their parent instance, then
                    ' only parents in catID are kept, each once.
                    If key = True OrElse isShared Then
                        Dim newFoundItemElements As New List(Of Element)
                        Dim newFoundItems As New List(Of ElementId)
                        For Each el As Element In foundItemElements
                            Dim compId As ElementId = mySuperComponentFamilyInstanceID(el)
                            If compId IsNot Nothing AndAlso Not compId.Equals(ElementId.InvalidElementId) Then el = myGetElement(compId, Nothing)

                            If el.Category.Id.IntegerValue.Equals(catID.IntegerValue) Then
                                If Not myContainsElementID(newFoundItems, el.Id) Then
                                    newFoundItemElements.Add(el)
                                    newFoundItems.Add(el.Id)
                                End If
                            End If
                        Next
                        foundItemElements = newFoundItemElements
                        foundItems = newFoundItems
                    End If
                End If
                ' Rolling back removes the temporary wall; only the collected ids are kept.
                t1.RollBack()
            End Using
            Utils.transStart("ZentaDex", False)

            Return foundItems
        End If
    End Function

    ''' <summary>
    ''' Returns the ids ordered by ascending distance from pt1 to each element's bounding-box
    ''' midpoint in view v. For example, distances 4.2, 1.5 and 9.0 give the order 1.5, 4.2, 9.0.
    ''' Elements are kept only if they share matchElement's category and nesting state and, when
    ''' requested, its Type value.
    ''' </summary>
    Public Shared Function orderItemsbyDistancetoPoint(selids As List(Of ElementId), pt1 As XYZ, v As View, matchElement As Element, matchTypename As Boolean) As List(Of ElementId)
        ' items should be in side view plane so (x + z) will equal distance away from point with min of zero as left most
        Dim sorter As New SortedList(Of Double, ElementId)
        Dim curtypename As String = ""
        Dim parFound As Boolean
        If matchTypename Then
            parFound = False
            curtypename = Utils.GetSetParVal(matchElement, "Type", "NotSet", False, Nothing, False, Nothing, False, -1, parFound, False, Nothing, False, False)
        End If
        Dim matchCompo As Boolean = mySuperComponentFamilyID(matchElement) IsNot Nothing
        For Each slectid As ElementId In selids
            Dim slecte As Element = myGetElement(slectid, Nothing)
            If Not slecte.Category Is Nothing AndAlso slecte.Category.Id.Equals(matchElement.Category.Id) Then
                If matchCompo = (mySuperComponentFamilyID(slecte) IsNot Nothing) Then
                    If matchTypename Then
                        parFound = False
                        If Utils.GetSetParVal(slecte, "Type", "NotSet", False, Nothing, False, Nothing, False, -1, parFound, False, Nothing, False, False) <> curtypename Then Continue For
                    End If
                    Dim fi As FamilyInstance = TryCast(slecte, FamilyInstance)
                    If fi IsNot Nothing Then
                        Dim superid As ElementId = mySuperComponentFamilyID(fi)
                        ' A nested element whose parent is not already in the list is replaced by
                        ' that parent, so the parent receives the number.
                        If Not matchCompo AndAlso Not superid Is Nothing AndAlso Not superid.Equals(ElementId.InvalidElementId) Then
                            If Not selids.Contains(superid) Then
                                slecte = myGetElement(superid, Nothing)
                                slectid = superid
                            End If
                        End If
                    End If

                    Dim key As Double = XYZMath.FindDistance(pt1, myMidPoint(slecte.get_BoundingBox(v)), True)
                    'do NOT swap left with down on site  think about it basically when pick o left of south pt the results will change
                    If Not sorter.ContainsKey(key) Then
                        sorter.Add(key, slectid)
                    End If
                End If
            End If
        Next
        Return sorter.Values.ToList
    End Function

    ''' <summary>
    ''' Builds a straight structural wall on the given level, which requires an open transaction.
    ''' </summary>
    Public Shared Function createWall(p1 As XYZ, p2 As XYZ, levelID As ElementId, height As Double, Optional localdoc As Document = Nothing) As Element
        ' Returns Nothing when nearlyequals reports that the length matches the short curve
        ' tolerance within 1e-8.
        If nearlyequals(XYZMath.FindDistance(p1, p2, False), MYactiveApp.app.ShortCurveTolerance, 0.00000001) Then
            Return Nothing
        End If
        Dim newwall As Element = Nothing
        Dim ln As Curve = Line.CreateBound(p1, p2)
        setToMyActiveDocIfNothing(localdoc)
        newwall = Wall.Create(localdoc, ln, levelID, True)

        Return newwall
    End Function
End Class
