' Collects Revit rooms from the active model and, optionally, its linked models, then finds which
' family instances sit in which rooms and tallies them per family type. getrooms supplies the room
' total that getfamiliesInRooms uses to pick a strategy. getfamiliesInRooms then counts instances
' either by one sweep over every instance or by a bounding-box query per room. Each match is
' recorded through myRoomFamilyInstances.myAdd into a list shared with the caller by reference.
' getfamiliesInRoom does a similar single-room tally but passes each instance through
' ImportExportFormatted.complexRule and keeps a running type count in a list the caller owns. The
' Word interop helpers find a table by its first cell, read and optionally clear a table's last
' row, and fill merge fields from a name-to-value list.
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.Interaction

Partial Public Class roomData
    Implements IExternalCommand

    ''' <summary>
    ''' Returns rooms from docIn and, when getLinkedRooms is set, from each link that
    ''' Utils.GetLinkedInstances returns. refLis gets one Reference per returned room in the same
    ''' order, and linked rooms get link references so they can be used from the host. When
    ''' placedOnly is False and mark is Nothing, every room is returned, placed or not. Otherwise
    ''' only rooms with a Location are kept, zero-area ones are dropped when ignoreZeroArea is set,
    ''' and a mark keeps only rooms whose Number equals it.
    ''' </summary>
    Public Shared Function getrooms(ByVal docIn As Document,
                           Optional ByVal placedOnly As Boolean = False,
                           Optional ByVal v As View = Nothing,
                           Optional ByVal mark As String = Nothing,
                           Optional ByVal getLinkedRooms As Boolean = False,
                           Optional ByVal ignoreZeroArea As Boolean = True,
                           Optional ByRef refLis As List(Of Reference) = Nothing, Optional ByVal returnFirstInstanceOfRoom As Boolean = False) As List(Of Element)
        Dim allDocs As New List(Of Document)
        ' refLis is ByRef, so a caller that passes nothing still gets a list created here, while a
        ' caller's existing list is appended to, not cleared.
        If refLis Is Nothing Then
            refLis = New List(Of Reference)
        End If
        ' Only the host document is scanned by the loop further down; linked rooms are gathered
        ' separately because they need link references and the view-height test.
        allDocs.Insert(0, docIn)
        Dim allrooms As New List(Of Element)
        If getLinkedRooms Then
            Dim links As List(Of RevitLinkInstance) = Utils.GetLinkedInstances(docIn, v, Nothing, returnFirstInstanceOfRoom)
            For Each link As RevitLinkInstance In links
                Dim linkdoc As Document = link.GetLinkDocument
                If linkdoc IsNot Nothing Then
                    Dim roomfilter As New Architecture.RoomFilter
                    Dim linkdocFEC2 As FilteredElementCollector
                    Dim viewCuts As Boolean = False
                    ' A Double cannot hold Nothing, so these start at 0; they are only read when
                    ' viewCuts is True.
                    Dim linkLevelElevation As Double = Nothing
                    Dim viewPlanRange As Double = Nothing
                    If v Is Nothing Then
                        linkdocFEC2 = New FilteredElementCollector(linkdoc)
                    Else
                        ' A view from another file cannot scope a collector over this link, so the
                        ' whole link is collected and rooms are kept by height instead. The band
                        ' starts at the elevation of the view's level and rises by the cut-plane
                        ' offset minus the bottom-clip offset. For example, a level at 10 with cut
                        ' offset 4 and bottom offset 0 keeps rooms located at Z from 10 to 14. On
                        ' this path v must be a plan view, since its level and view range are
                        ' read.
                        If DirectCast(v, Element).Document.PathName <> linkdoc.PathName Then
                            linkdocFEC2 = New FilteredElementCollector(linkdoc)
                            linkLevelElevation = DirectCast(myGetElement(myViewplanLevelID(v), Nothing), Level).ProjectElevation
                            Dim vpr As PlanViewRange = (TryCast(v, ViewPlan)).GetViewRange()
                            viewPlanRange = vpr.GetOffset(PlanViewPlane.CutPlane) - vpr.GetOffset(PlanViewPlane.BottomClipPlane)
                            viewCuts = True
                        Else
                            ' The view belongs to this link file itself, so the collector is
                            ' limited to what that view shows and no height test is needed.
                            linkdocFEC2 = New FilteredElementCollector(linkdoc, DirectCast(v, Element).Id)
                        End If
                    End If

                    Dim rsUNplaced As IList(Of Element) = linkdocFEC2.WherePasses(roomfilter).ToElements()
                    ' With no placement or mark constraint, every room in the link is taken as is,
                    ' including unplaced ones, and the filtering below is skipped for this link.
                    If Not placedOnly And mark Is Nothing Then
                        For Each room As Room In rsUNplaced
                            allrooms.Add(room)
                            Dim roomRef As New Reference(room)
                            Dim lroomRef As Reference = roomRef.CreateLinkReference(link)
                            refLis.Add(lroomRef)
                        Next
                        Continue For
                    End If
                    For Each room As Room In rsUNplaced
                        ' Rooms without a Location are unplaced and are skipped on every filtered
                        ' path, even when placedOnly is False but a mark is given.
                        If room.Location IsNot Nothing Then
                            If ignoreZeroArea Then
                                ' Areas within 1e-8 of zero count as zero.
                                If nearlyequals(room.Area, 0, 0.00000001) Then
                                    GoTo l
                                End If
                            End If
                            If viewCuts Then
                                Dim intersects As Boolean = False

                                Dim location = myLocation(room)
                                ' The room's location is in link coordinates; the link's total
                                ' transform moves it into host coordinates before it is compared
                                ' with the host level's elevation. Both bounds below are inclusive
                                ' within 1e-8.
                                Dim pointtotransformlink As XYZ = link.GetTotalTransform.OfPoint(location)
                                If myGreaterThanEqualTo(pointtotransformlink.Z, linkLevelElevation, 0.00000001) Then
                                    If myLessThanEqualTo(pointtotransformlink.Z, linkLevelElevation + viewPlanRange, 0.00000001) Then
                                        intersects = True
                                    End If
                                End If
                                If intersects = True Then
                                    If mark Is Nothing Then
                                        allrooms.Add(room)
                                        Dim roomRef As New Reference(room)
                                        Dim lroomRef As Reference = roomRef.CreateLinkReference(link)
                                        refLis.Add(lroomRef)
                                        GoTo l
                                    Else
                                        If room.Number.Equals(mark) Then
                                            allrooms.Add(room)
                                            Dim roomRef As New Reference(room)
                                            Dim lroomRef As Reference = roomRef.CreateLinkReference(link)
                                            refLis.Add(lroomRef)
                                            ' GoTo LinkDocs ends the scan of this link at the
                                            ' first room with the requested number and moves on to
                                            ' the next link, so each link adds at most one room
                                            ' for a mark.
                                            GoTo LinkDocs
                                        End If
                                    End If
                                End If

                            Else
                                If mark Is Nothing Then
                                    allrooms.Add(room)
                                    Dim roomRef As New Reference(room)
                                    Dim lroomRef As Reference = roomRef.CreateLinkReference(link)
                                    refLis.Add(lroomRef)
                                Else
                                    If room.Number.Equals(mark) Then
                                        allrooms.Add(room)
                                        Dim roomRef As New Reference(room)
                                        Dim lroomRef As Reference = roomRef.CreateLinkReference(link)
                                        refLis.Add(lroomRef)
                                        GoTo LinkDocs
                                    End If
                                End If
                            End If
l:
                        End If
                    Next


                End If
LinkDocs:

            Next
        End If
        ' For host rooms, the collector is limited to the view only when the view lives in this
        ' document, matched by PathName; there is no height filter here.
        For Each d As Document In allDocs
            Dim roomfilter As New Architecture.RoomFilter
            Dim fec2 As FilteredElementCollector
            If v Is Nothing OrElse DirectCast(v, Element).Document.PathName <> d.PathName Then
                fec2 = New FilteredElementCollector(d)
            Else
                fec2 = New FilteredElementCollector(d, DirectCast(v, Element).Id)
            End If
            Dim rsUNplaced As IList(Of Element) = fec2.WherePasses(roomfilter).ToElements()
            If Not placedOnly And mark Is Nothing Then
                For Each room As Room In rsUNplaced
                    allrooms.Add(room)
                    refLis.Add(New Reference(room))
                Next
                Continue For
            End If
            For Each room As Room In rsUNplaced
                If room.Location IsNot Nothing Then
                    If ignoreZeroArea Then
                        If nearlyequals(room.Area, 0, 0.00000001) Then
                            GoTo wl
                        End If
                    End If

                    If mark Is Nothing Then
                        allrooms.Add(room)
                        refLis.Add(New Reference(room))
                    Else
                        If room.Number.Equals(mark) Then
                            allrooms.Add(room)
                            refLis.Add(New Reference(room))
                            ' Exit For stops at the first host room whose Number equals mark,
                            ' mirroring GoTo LinkDocs in the linked loop.
                            Exit For
                        End If
                    End If
                End If
wl:
            Next
        Next

        Return allrooms
    End Function

    ''' <summary>
    ''' Returns True as soon as the instance's category Id equals one in cats; an empty list gives
    ''' False.
    ''' </summary>
    Function ofCategory(fi As FamilyInstance, cats As List(Of Category)) As Boolean
        For Each c As Category In cats
            If fi.Category.Id = c.Id Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Builds an OR of one ElementCategoryFilter per category, so an element passes when it belongs
    ''' to any of them.
    ''' </summary>
    Private Shared Function createMultiCatFilter(cats As List(Of Category)) As LogicalOrFilter
        Dim catfilterlist As New List(Of ElementFilter)
        For Each cat As Category In cats
            Dim catfilt As New ElementCategoryFilter(cat.Id)
            catfilterlist.Add(catfilt)
        Next
        Dim filter As New LogicalOrFilter(catfilterlist)
        Return filter
    End Function

    ''' <summary>
    ''' The rooms list must be keyed as Number + "{" + Id, because instances are matched back to it
    ''' by that key. The result maps each room holding at least one matching instance to a count per
    ''' FamilySymbol; rooms with no instances are absent. Returns Nothing if the user aborts during
    ''' the full sweep, and rmFamInstances then keeps whatever was added before the abort.
    ''' </summary>
    Public Shared Function getfamiliesInRooms(rooms As SortedList(Of String, Room), cats As List(Of Category), Optional ByRef rmFamInstances As List(Of myRoomFamilyInstances) = Nothing) As SortedList(Of Room, SortedList(Of FamilySymbol, Integer))
        If rmFamInstances Is Nothing Then
            rmFamInstances = New List(Of myRoomFamilyInstances)
        End If

        Dim renrooms As New SortedList(Of Room, SortedList(Of FamilySymbol, Integer))(New roomComparer)

        Dim totalrooms As Double = rooms.Count
        ' The fifth argument is getLinkedRooms = True while placedOnly stays False and mark
        ' Nothing. So this counts every room getrooms gathers from the host and its links, placed
        ' or not.
        Dim totalnonLinkedRooms = getrooms(MYactiveDoc.doc,,,, True,,).Count
        ' Chooses a strategy: when the requested rooms are more than 30% of that count, one sweep
        ' over every instance is used instead of a bounding-box query per room. For example, 40 of
        ' 100 gives 0.4 and sweeps, while 20 of 100 gives 0.2 and queries per room. A zero total
        ' gives Infinity for a non-empty selection, which sweeps, and NaN for an empty one, which
        ' fails the test and loops over no rooms.
        If totalrooms / totalnonLinkedRooms > 0.3 Then
            'do all
            Using f As New ProgressForm
                Dim fec As New FilteredElementCollector(MYactiveDoc.doc)
                If cats Is Nothing Then
                    fec.OfClass(GetType(FamilyInstance))
                Else
                    Dim rsfilterUNplaced As LogicalOrFilter = createMultiCatFilter(cats)
                    fec.OfClass(GetType(FamilyInstance)).WherePasses(rsfilterUNplaced)
                End If
                f.HelpButton = True

                f.Show()
                f.pBar.Minimum = 0
                f.pBar.Maximum = fec.Count
                f.pBar.Step = 1
                f.myBringToFront()
                f.label.Text = "Family Instances"
                ' DoEvents lets the form draw before the loop starts; it is repeated per instance
                ' so the bar and label keep redrawing.
                System.Windows.Forms.Application.DoEvents()
                For Each fIns As FamilyInstance In fec
                    f.label.Text = ("Processing " + fIns.Symbol.Family.Name + ", " + fIns.Symbol.Name)
                    f.pBar.myPerformStep()
                    System.Windows.Forms.Application.DoEvents()
                    Dim rm2 As Room = fIns.myGetRoom(ExtensionsModule.roomType.Room, False, True)
                    If rm2 Is Nothing Then GoTo loopEndL
                    ' Instances whose room is not in the requested set are ignored; the key is
                    ' rebuilt the same way the caller's keys are built.
                    If rooms.ContainsKey(rm2.Number + "{" + rm2.Id.ToString) = False Then GoTo loopEndL
                    If renrooms.ContainsKey(rm2) Then
                        Dim SL As SortedList(Of FamilySymbol, Integer) = renrooms(rm2)
                        ' The count is updated by reading it, removing the entry and re-adding it
                        ' with one more. SL stays the same object, so the Remove and Add on
                        ' renrooms just re-insert the same reference.
                        If SL.ContainsKey(fIns.Symbol) Then
                            Dim c = (SL(fIns.Symbol)) + 1
                            SL.Remove(fIns.Symbol)
                            SL.Add(fIns.Symbol, c)
                        Else
                            SL.Add(fIns.Symbol, 1)
                        End If
                        myRoomFamilyInstances.myAdd(rm2, fIns, rmFamInstances)
                        renrooms.Remove(rm2)
                        renrooms.Add(rm2, SL)
                    Else
                        If rooms.ContainsKey(rm2.Number + "{" + rm2.Id.ToString) Then
                            Dim SL As New SortedList(Of FamilySymbol, Integer)(New familySymbolComparer(Nothing))
                            SL.Add(fIns.Symbol, 1)
                            renrooms.Add(rm2, SL)
                            myRoomFamilyInstances.myAdd(rm2, fIns, rmFamInstances)
                        End If
                    End If
                    ' Abort is only checked after instances that land in a requested room, since
                    ' the others jump straight to loopEndL. On abort the form is hidden, batch
                    ' mode is switched off and Nothing is returned, discarding renrooms.
                    If Utils.Abort = True Then
                        f.Hide()
                        Command.batchMode = False
                        Return Nothing
                    End If
loopEndL:
                Next
            End Using
        Else
            ' In the per-room path, each room's instances come from a bounding-box query confirmed
            ' by room membership. This path shows no progress form and has no abort check.
            For Each room As Room In rooms.Values
                Dim coll As List(Of Element) = GetFamilyInstancesInRoomByBoundingBox(room, cats)
                For Each fi As FamilyInstance In coll

                    myRoomFamilyInstances.myAdd(room, fi, rmFamInstances)

                    If renrooms.ContainsKey(room) Then
                        Dim SL As SortedList(Of FamilySymbol, Integer) = renrooms(room)

                        If SL.ContainsKey(fi.Symbol) Then

                            Dim c = (SL(fi.Symbol)) + 1
                            SL.Remove(fi.Symbol)
                            SL.Add(fi.Symbol, c)
                        Else
                            SL.Add(fi.Symbol, 1)
                        End If
                        renrooms.Remove(room)
                        renrooms.Add(room, SL)
                    Else

                        ' New per-room lists sort types with familySymbolComparer, matching the
                        ' full-sweep path.
                        Dim SL As New SortedList(Of FamilySymbol, Integer)(New familySymbolComparer(Nothing))
                        SL.Add(fi.Symbol, 1)
                        renrooms.Add(room, SL)
                    End If
                Next
            Next
        End If

        Return renrooms
    End Function

    ''' <summary>
    ''' Finds instances in room's document that belong to room. The room's model bounding box is a
    ''' cheap spatial pre-filter, then each candidate's own room is compared by Id, so an instance
    ''' inside the box but in a neighbouring room is rejected. The room is expected to be placed,
    ''' since bbox.Min and bbox.Max are read directly.
    ''' </summary>
    Public Shared Function GetFamilyInstancesInRoomByBoundingBox(room As Room, Optional cats As List(Of Category) = Nothing) As List(Of Element)

        ' Get the bounding box of the room
        Dim bbox As BoundingBoxXYZ = room.BoundingBox(Nothing)
        ' Create an outline filter from the bounding box
        Dim outline As Outline = New Outline(bbox.Min, bbox.Max)

        Dim bbfilter As BoundingBoxIntersectsFilter = New BoundingBoxIntersectsFilter(outline)

        ' Create a collector and apply the filter
        Dim collector As FilteredElementCollector = New FilteredElementCollector(room.Document).WhereElementIsNotElementType.WhereElementIsViewIndependent.OfClass(GetType(FamilyInstance)).WherePasses(bbfilter)
        'check each element in turn to see if its room is this room
        Dim checkThis As Integer = room.Id.IntegerValue

        Dim fiList As New List(Of Element)
        For Each el As FamilyInstance In collector
            ' Category filtering happens per instance through myIsOfCategory rather than in the
            ' collector.
            If el.myIsOfCategory(cats) Then
                Dim r2 As Room = el.myGetRoom(ExtensionsModule.roomType.Room, False, True)
                If r2 IsNot Nothing Then
                    ' Ids are compared here rather than Numbers, unlike roomsMatch, so rooms
                    ' sharing a number stay distinct.
                    Dim isMatch As Boolean = r2.Id.IntegerValue.Equals(checkThis)
                    If isMatch Then
                        fiList.Add(el)
                    End If
                End If

            End If

        Next

        Return fiList

    End Function


    ''' <summary>
    ''' Returns the room's family instances that pass filterRule and adds one to famTypeLis for each
    ''' kept instance's type. Keys join family name, type name and element Id with no separator.
    ''' famTypeLis must be a list supplied by the caller, as it is used directly. Instances are
    ''' matched to the room by Number through roomsMatch, across every FamilyInstance in the room's
    ''' document.
    ''' </summary>
    Public Shared Function getfamiliesInRoom(room As Room, filterRule As String, ByRef famTypeLis As SortedList(Of FamilySymbol, Integer), Optional ByVal ignoreDoorsandWindows As Boolean = False) As SortedList(Of String, FamilyInstance)

        Dim renrooms As New SortedList(Of String, FamilyInstance)
        Dim FECroom As New FilteredElementCollector(room.Document)
        Dim roomFIs As IEnumerable(Of Autodesk.Revit.DB.Element) = FECroom.OfClass(GetType(FamilyInstance)).Where(
            Function(element) roomsMatch(element, room)
            ).Select(
            Function(element) element)
        For Each fi As FamilyInstance In roomFIs
            If ignoreDoorsandWindows Then
                ' Doors and windows are recognised by comparing the category's integer Id with the
                ' built-in category values.
                If fi.Category.Id.IntegerValue.Equals(BuiltInCategory.OST_Doors) Or fi.Category.Id.IntegerValue.Equals(BuiltInCategory.OST_Windows) Then
                    Continue For
                End If
            End If
            Dim f As Integer = 0
            ' The result of complexRule decides the outcome: 0 skips the instance, -1 abandons the
            ' whole call with Nothing, and any other value keeps it. On -1, counts already added
            ' to famTypeLis for earlier instances remain.
            f = ImportExportFormatted.complexRule(fi, filterRule, Nothing)
            Select Case f
                Case 0 'no match
                    'do nothing as wont be added to the rtf
                Case -1 'error with rule
                    'returns null
                    Return Nothing
                Case Else
                    ' The element Id in the key keeps keys unique, so two instances of the same
                    ' type never collide in Add.
                    renrooms.Add(fi.Symbol.Family.Name + fi.Name + fi.Id.ToString, fi)
                    Dim fty As FamilySymbol = fi.Symbol
                    If famTypeLis.ContainsKey(fty) Then 'the currentFamTypeList
                        ' The existing count is read by index, removed, and re-added with one
                        ' more, so an existing 2 becomes 3.
                        Dim existingVal As KeyValuePair(Of FamilySymbol, Integer) = famTypeLis.ElementAt(famTypeLis.IndexOfKey(fty)) ' the currently existing value (the count) in the currentFamTypeList
                        famTypeLis.RemoveAt(famTypeLis.IndexOfKey(fty))
                        famTypeLis.Add(existingVal.Key, existingVal.Value + 1)
                    Else
                        famTypeLis.Add(fty, 1)
                    End If

                    Continue For

            End Select
        Next


        Return renrooms

    End Function

    ''' <summary>
    ''' Compares by room Number only, so any room in the document with the same number also matches;
    ''' an instance with no room never matches.
    ''' </summary>
    Private Shared Function roomsMatch(fi As FamilyInstance, rm As Room) As Boolean
        Dim r2 As Room = fi.myGetRoom(ExtensionsModule.roomType.Room, False, True)
        If r2 Is Nothing Then Return False
        If r2.Number = rm.Number Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Returns the first table in the section whose top-left cell text equals firstValue, ignoring
    ''' case, or Nothing. Word cell text ends with a two-character end-of-cell marker, which is cut
    ''' off before comparing. Rows and Cells are 1-based.
    ''' </summary>
    Private Function gettable(sec As Word.Section, firstValue As String) As Word.Table
        For Each t As Word.Table In sec.Range.Tables
            Dim str As String = t.Rows(1).Cells(1).Range.Text.ToLower
            str = str.Substring(0, str.Count - 2)

            If str = firstValue.ToLower Then
                Return t
            End If
        Next
        Return Nothing
    End Function

    Private Function gettablepars(t As Word.Table, clearCell As Boolean) As String()
        Dim r As Global.Microsoft.Office.Interop.Word.Row
        Try
            ' Any failure reading the last row returns Nothing instead of the values.
            r = t.Rows.Last

        Catch ex As Exception
            Return Nothing
        End Try
        ' The array has one slot per cell in the last row, filled in cell order.
        Dim vlS(r.Cells.Count - 1) As String
        Dim idx As Integer = 0
        For Each c As Global.Microsoft.Office.Interop.Word.Cell In r.Cells
            ' removeEnd is given 2, matching the two trailing characters gettable strips from cell
            ' text.
            vlS(idx) = c.Range.Text.removeEnd(2)
            If clearCell = True Then
                ' With clearCell, each cell is emptied after its value has been captured.
                c.Range.Text = ""
            End If
            idx += 1
        Next
        Return vlS
    End Function

    ''' <summary>
    ''' Builds five copies of a fixed record string, each prefixed by cnt and a dash. Since cnt is
    ''' read but not changed here, every prefix is the same. Fields within the record are separated
    ''' by "{".
    ''' </summary>
    Private Function dummyInfo() As String
        Dim s As String = ""
        For idx As Integer = 0 To 4
            s = s + cnt.ToString + "-"
            s = s + "1234{jfsdl;kfj;sadjf;sla;lkfsj{Metal Work{2{21{a londer description to try and floow to next line:}"
        Next
        Return s
    End Function
    ''' <summary>
    ''' Fills every merge field in flds with its parameter's value from pvals, keyed by the name
    ''' myExtractParfromMerge takes from the field code. Names missing from pvals show "Not valid
    ''' par: " plus the name, and other field types are left unchanged.
    ''' </summary>
    Private Function fieldInfo(flds As Word.Fields, pvals As SortedList(Of String, String))
        For Each f As Word.Field In flds
            If f.Type = Word.WdFieldType.wdFieldMergeField Then
                Dim par As String = f.Code.Text.myExtractParfromMerge
                If pvals.ContainsKey(par) Then
                    f.Result.Text = pvals(par)
                Else
                    f.Result.Text = "Not valid par: " + par
                End If
            End If


        Next

    End Function
End Class
