' Helpers for a Revit add-in. They move a section view's cut plane by shifting its crop box,
' switch category visibility in views with or without templates, look up items in lists and
' reshape strings, find the space around a family instance, and merge a room's boundary segments
' into straight runs. Most methods work alone. Those that edit the model open their own
' transaction only when none is open. If a caller's transaction is already open, the changes join
' it, and the HasStarted checks make sure only a transaction started here is committed.
Imports System.Runtime.CompilerServices
Imports ZentaDex.Utils
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.IFC
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.UI
Imports System.Linq

Partial Module ExtensionsModule
    ' Moves the view cut plane by a vector
    Sub moveViewSectionCutPlane(ByRef vs As ViewSection, vec As XYZ)

        ' might have to reset the scale as the cut line could move off the crop view boundary - resulting in a jump 
        Dim d1 As Double = vs.Parameter(BuiltInParameter.VIEWER_BOTTOM_CLIP_OFFSET).AsDouble

        ' The far clip offset is read before anything changes so it can be put back at the end.
        ' The method refuses to run inside an open transaction because it needs to commit between
        ' its two steps.
        If vs.Document.IsModifiable Then
            MsgBox("Transactions cannot be active when entering this command.", MsgBoxStyle.OkOnly)
            Return
        End If

        Dim t As New Transaction(vs.Document, "Move Cut Plane")
        If Not vs.Document.IsModifiable Then
            ' The guard above means the document is never modifiable here, so this transaction
            ' always starts.
            t.Start()
        End If

        ' The local extents are saved now because changing the transform in the first step can
        ' alter them. They are restored in the second step so that only the box's position
        ' changes, not its size.
        Dim mn = vs.CropBox.Min
        Dim mx = vs.CropBox.Max

        Dim trans = vs.CropBox.Transform

        ' Shifting the transform origin by vec moves the whole crop box, and with it the cut
        ' plane, without changing its orientation.
        trans.Origin = trans.Origin.Add(vec)
        Dim cropbox = vs.CropBox
        cropbox.Transform = trans

        vs.CropBox = cropbox
        ' The move is committed first so it is applied before the extents and clip offset are
        ' reset in a second start of the same transaction object.
        t.Commit()

        t.Start()
        cropbox = vs.CropBox
        cropbox.Min = mn
        cropbox.Max = mx
        vs.CropBox = cropbox

        Try
            ' This puts the clip depth saved at entry back. A failure to set it is ignored so the
            ' cut plane move still commits.
            vs.Parameter(BuiltInParameter.VIEWER_BOTTOM_CLIP_OFFSET).Set(d1)
        Catch ex As Exception

        End Try


        t.Commit()
    End Sub

    ''' <summary>
    ''' Finds the move needed to bring the crop box origin onto the face's plane, shifted by
    ''' -offset, and hands that vector to the overload above.
    ''' </summary>
    Sub moveViewSectionCutPlane(ByRef vs As ViewSection, plface As PlanarFace, offset As Double)
        Dim t = vs.CropBox
        Dim t1 = vs.CropBox
        Dim v1 = t.Transform.Origin
        Dim pt1 = XYZMath.projectPointToPlane(plface, v1, XYZMath.myIntersectResult.NoIntersection, -offset)
        Dim v2 = pt1.Subtract(v1)

        ' A near-zero move is skipped, which also avoids opening two transactions for nothing.
        If Not nearlyequals(v2, XYZ.Zero, 0.001, False, False, -1) Then
            moveViewSectionCutPlane(vs, v2)
        End If
    End Sub

    ''' <summary>
    ''' Returns the first entry whose cb name or col header text exactly matches name, or Nothing.
    ''' Because Or does not short-circuit, both sides are evaluated on every entry.
    ''' </summary>
    Public Function myGet(ByRef l As List(Of myLinkedFilter), name As String) As myLinkedFilter
        For Each l1 In l
            If l1.cb.Name = name Or l1.col.HeaderText = name Then Return l1
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Keeps only entries where neither the cb name nor the header matches. The ByRef assignment
    ''' points the caller's variable at the new list and leaves the old list object as it was.
    ''' </summary>
    Public Function myRemove(ByRef l As List(Of myLinkedFilter), name As String) As List(Of myLinkedFilter)
        Dim l1 As New List(Of myLinkedFilter)
        For Each l2 In l
            If l2.cb.Name <> name AndAlso l2.col.HeaderText <> name Then l1.Add(l2)
        Next
        l = l1
        Return l1
    End Function
    ''' <summary>
    ''' Replaces only the first match, found by comparing lowercased copies. For example, "Hello
    ''' World" with old "WORLD" gives n = 6, and with repWith "There" the result is "Hello " +
    ''' "There" + "" = "Hello There".
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myReplaceCaseInsensitive(s As String, old As String, repWith As String) As String
        If String.IsNullOrWhiteSpace(s) Then Return s
        If s.ToLower.Contains(old.ToLower) = False Then Return s

        Dim n As Integer
        n = s.ToLower.IndexOf(old.ToLower)
        myReplaceCaseInsensitive = s.Substring(0, n) + repWith + s.Substring(n + old.Length)

    End Function


    ''' <summary>
    ''' Blank or whitespace-only input becomes val, which is "Null" unless the caller passes another
    ''' value.
    ''' </summary>
    Public Function myIsNull(s As String, Optional val As String = "Null") As String
        If String.IsNullOrWhiteSpace(s) Then Return val
        Return s
    End Function


    ''' <summary>
    ''' Appends each category name followed by sepChar, then passes the joined string to trimEnd
    ''' with sepChar. Walls and Doors build "Walls/Doors/" first.
    ''' </summary>
    Public Function myCatsAsString(cats As List(Of Category), Optional sepChar As String = "/") As String
        Dim s2 As String = ""
        If cats Is Nothing Then Return ""
        For Each cat In cats
            s2 &= cat.Name & sepChar
        Next
        Return trimEnd(s2, sepChar)
    End Function

    ''' <summary>
    ''' Climbs the Parent chain to the topmost control and returns its name. ultimateParent is set
    ''' to that control if it is a Form, otherwise to Nothing.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myControlParent(cntrl As System.Windows.Forms.Control, Optional ByRef ultimateParent As System.Windows.Forms.Form = Nothing) As String

        Do While cntrl.Parent IsNot Nothing

            cntrl = cntrl.Parent

        Loop
        ultimateParent = TryCast(cntrl, System.Windows.Forms.Form)

        Return cntrl.Name
    End Function

    ''' <summary>
    ''' Exact, case-sensitive match on ParameterName. A null list and no match both give Nothing.
    ''' </summary>
    Public Function myGetFilt(filts As List(Of filtItemClass), parName As String) As filtItemClass
        If filts IsNot Nothing Then

            For Each l1 In filts
                If l1.ParameterName = parName Then Return l1
            Next
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Requires the category and its direct parent to be visible in v. Only one level of parent is
    ''' checked.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myVisible(cat As Category, v As View) As Boolean
        If Not cat.Visible(v) Then Return False
        If cat.Parent IsNot Nothing Then
            Return cat.Parent.Visible(v)
        End If
        Return True

    End Function


    ''' <summary>
    ''' If this returns false then the category is not allowed visibility
    ''' </summary>
    Public Function makeCategoryVisible(v As View, cat As Category, Optional ByRef hideCategory As Boolean = False,
                                         Optional changed As Boolean = False, Optional chkRoomCat As Boolean = False) As Boolean
        ' A missing category fails unless chkRoomCat is set, in which case the category named
        ' "Rooms" is looked up and used instead.
        If cat Is Nothing Then
            If chkRoomCat Then
                cat = v.Document.Settings.Categories("Rooms") ' the default category should be WTH!
            Else
                Return False
            End If
        End If
        ' Showing an already visible category returns at once without touching the model. Hiding
        ' always goes on, even if the category is already hidden.
        If Not hideCategory AndAlso myVisible(cat, v) Then Return True ' we already have it 
        Dim myt As New Transaction(v.Document, "Unhide Category")
        If Not v.Document.IsModifiable Then myt.Start()
        changed = True

        ' If the view has a template, visibility can be set directly only when VIS_GRAPHICS_MODEL
        ' is among the template's non-controlled parameters. Otherwise temporary view properties
        ' mode is switched on first so the change can be made.
        If v.ViewTemplateId.IntegerValue <> -1 Then
            Dim vt As View = CType(myGetElement(v.ViewTemplateId, v.Document), View)
            Dim idlist As List(Of ElementId) = CType(vt.GetNonControlledTemplateParameterIds, List(Of ElementId))
            Dim s As String = ""
            ' the view has a template, so find out if I can change this attribute in the temp view or fial
            For Each par1 In idlist
                Dim parname = getBuiltInParameterName(par1.IntegerValue)
                s &= parname & ", "
                If parname = "VIS_GRAPHICS_MODEL" Then
                    cat.Visible(v) = Not hideCategory
                    If myt.HasStarted Then myt.Commit()
                    Return True
                End If
            Next
            v.EnableTemporaryViewPropertiesMode(v.Id)
            cat.Visible(v) = Not hideCategory
            ' The parent category is made visible only when showing, because a visible subcategory
            ' under a hidden parent still shows nothing, as myVisible checks.
            If cat.Parent IsNot Nothing And hideCategory = False Then cat.Parent.Visible(v) = Not hideCategory
            If myt.HasStarted Then myt.Commit()
            Return True
        End If

        ' With no template, the change is attempted only where the category allows visibility
        ' control. Otherwise the method commits its own transaction and reports False.
        If cat.AllowsVisibilityControl(v) Then
            cat.Visible(v) = Not hideCategory
            If cat.Parent IsNot Nothing And hideCategory = False Then cat.Parent.Visible(v) = Not hideCategory
            If myt.HasStarted Then myt.Commit()
            Return True
        End If
        If myt.HasStarted Then myt.Commit()
        Return False

    End Function




    ' can't set the visibility of a category, if it has been controlled in the view temp template
    Public Function myAllowCategoryControl(v As View, Optional swaptoTempView As Boolean = True) As Boolean
        ' Runs the same template test as makeCategoryVisible without changing any visibility. When
        ' swaptoTempView is set it switches on temporary view properties mode as a side effect. It
        ' returns False only when the template controls model graphics and swapping is turned off.
        If v.ViewTemplateId.IntegerValue <> -1 Then
            Dim vt As View = CType(myGetElement(v.ViewTemplateId, v.Document), View)
            Dim idlist As List(Of ElementId) = CType(vt.GetNonControlledTemplateParameterIds, List(Of ElementId))
            Dim s As String = ""
            ' the view has a template, so find out if I can change this attribute in the temp view or fial
            For Each par1 In idlist
                Dim parname = getBuiltInParameterName(par1.IntegerValue)
                s &= parname & ", "
                If parname = "VIS_GRAPHICS_MODEL" Then
                    Return True
                End If
            Next
            If swaptoTempView Then
                v.EnableTemporaryViewPropertiesMode(v.Id)
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If


    End Function

    ''' <summary>
    ''' X and Y always go through f2mm. Z is converted only when processZ is True and is otherwise
    ''' passed through unchanged.
    ''' </summary>
    Public Function ptf2mm(pt As XYZ, Optional processZ As Boolean = False) As XYZ
        If processZ Then
            Return New XYZ(f2mm(pt.X), f2mm(pt.Y), f2mm(pt.Z))
        Else
            Return New XYZ(f2mm(pt.X), f2mm(pt.Y), pt.Z)
        End If

    End Function

    <System.Runtime.CompilerServices.Extension()> Function myFindFirstItemIndex(sl As SortedList(Of String, List(Of ElementId)), find As String) As Integer
        ' SortedList keys come back in sorted order, so Find returns the first key not less than
        ' find. With keys "A", "C" and "E", find "B" gives "C" and index 1. Find "F" finds nothing
        ' and returns 0, the same as a match on the first key.
        Dim s As String = sl.Keys.ToList().Find(Function(z) z >= find)
        If Not String.IsNullOrWhiteSpace(s) Then Return sl.IndexOfKey(s)
        Return 0
    End Function

    <System.Runtime.CompilerServices.Extension()> Public Function myHasSharedParameterElements(ByVal fdoc As Document) As Boolean
        ' Queries with an empty string and reports whether any shared parameter element comes
        ' back.
        Dim spes = getallSharedparameterelements("", fdoc)
        Return (spes.Count > 0)
    End Function

    Public Function myPreCINT(str As String) As String
        ' Blank text becomes "0" so a later integer conversion has a number to read.
        If String.IsNullOrWhiteSpace(str) Then Return "0"
        Return str
    End Function

    ' retrieve the room from the element which could be so many different things
    <System.Runtime.CompilerServices.Extension()> Public Function myGetRoom(e As Element, roomType As roomType, Optional anyRoomType As Boolean = False) As Room
        If e Is Nothing Then Return Nothing
        ' Elements that are not family instances become Nothing through TryCast and are still
        ' passed on to the four-argument overload.
        Return myGetRoom(TryCast(e, FamilyInstance), roomType, anyRoomType, True)
    End Function

    <System.Runtime.CompilerServices.Extension()> Public Function myGetSpace(e As Element, Optional ByRef log As String = Nothing) As Mechanical.Space
        If e Is Nothing Then Return Nothing
        Return myGetSpace(TryCast(e, FamilyInstance), log)
    End Function

    <System.Runtime.CompilerServices.Extension()> Public Function myGetSpace(fi As FamilyInstance, Optional ByRef log As String = Nothing) As Mechanical.Space
        If fi Is Nothing Then Return Nothing
        ' View-specific instances have no space, so they return Nothing without any lookup.
        If fi.ViewSpecific Then Return Nothing
        Try
            ' The first attempt uses the default Space property and ignores any exception
            ' silently. The later attempts add stack traces to log.
            Dim space = fi.Space
            If space IsNot Nothing Then Return space
        Catch ex As Exception
        End Try

        ' The phase found here drives the phase-specific lookups below. The plain Space property
        ' is tried once more, this time with logging.
        Dim p = myPhase(fi, Nothing, False)
        Try
            If fi.Space IsNot Nothing Then Return fi.Space
        Catch ex As Exception
            log &= ex.StackTrace & vbCrLf
        End Try

        Try
            If fi.Space(p) IsNot Nothing Then Return fi.Space(p)
        Catch ex As Exception
            log &= ex.StackTrace & vbCrLf
        End Try
        ' another way to do this is to find the midpoint of the element
        Dim pt = XYZMath.FindMidPoint(fi.BoundingBox(Nothing))
        ' The last fallback takes the midpoint of the model bounding box. A null midpoint means no
        ' box to test, so the lookup stops.
        If pt Is Nothing Then Return Nothing

        Try
            ' The space at the point is looked up first without a phase and then with the phase p
            ' found above.
            Dim s = fi.Document.GetSpaceAtPoint(pt)
            If s IsNot Nothing Then Return s
            s = fi.Document.GetSpaceAtPoint(pt, p)
            If s IsNot Nothing Then Return s
        Catch ex As Exception
            log &= ex.StackTrace & vbCrLf
        End Try


        Return Nothing

    End Function

    <System.Runtime.CompilerServices.Extension()> Public Function myGetLastItem(ByRef s As String, Optional split As String = ".") As String
        If String.IsNullOrWhiteSpace(s) Then Return s
        If Not s.Contains(split) Then Return s
        ' CChar uses only the first character of split, and the text after its last occurrence is
        ' returned, so "a.b.c" gives "c". The Contains check above uses the whole split string.
        Dim s2 As String() = s.Split(CChar(split))
        Return s2(s2.GetUpperBound(0))
    End Function

    ''' <summary>
    ''' A null or empty list never contains anything. A null cat counts as contained in any
    ''' non-empty list. Otherwise the categories are compared by Id.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myContains(ByRef cats As List(Of Category), cat As Category) As Boolean
        If cats Is Nothing Then Return False
        If cats.Count = 0 Then Return False
        If cat Is Nothing Then Return True
        For Each cat0 In cats
            If cat0.Id = cat.Id Then Return True
        Next
        Return False


    End Function
    <System.Runtime.CompilerServices.Extension()> Public Function myAsElements(ByRef ids As List(Of ElementId), Optional doc As Document = Nothing) As List(Of Element)
        ' When doc is Nothing it is replaced by the active document. The result has one element
        ' per id, in the same order.
        setToMyActiveDocIfNothing(doc)

        Dim l As New List(Of Element)
        For Each id1 In ids
            l.Add(myGetElement(id1, doc))
        Next
        Return l
    End Function

    ''' <summary>
    ''' Removes any template from a view
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myClearTemplate(ByRef v As View) As Boolean
        ' A view that already has no template reports success without opening a transaction.
        If v.ViewTemplateId = Nothing OrElse v.ViewTemplateId = ElementId.InvalidElementId Then Return True
        Dim t As New Transaction(v.Document, "Remove Template")
        If Not v.Document.IsModifiable Then t.Start()
        v.ViewTemplateId = ElementId.InvalidElementId
        If t.HasStarted Then t.Commit()
    End Function

    Function myCurveasLine(ByRef c As Curve) As Line
        If c Is Nothing Then Return Nothing
        Dim l1 = TryCast(c, Line)
        If l1 IsNot Nothing Then Return l1
        ' A curve that is not a line is replaced by the straight chord between its end points, so
        ' an arc loses its bulge.
        l1 = Line.CreateBound(c.GetEndPoint(0), c.GetEndPoint(1))
        Return l1
    End Function
    ''' <summary>
    ''' Joins consecutive boundary segments that share a direction into single lines running from
    ''' the first start to the last end. Each curved segment is tessellated into chords that carry
    ''' that segment's element id. Every output keeps the distinct wall ids and all the source
    ''' segments of its run.
    ''' </summary>
    Public Function myRemoveBoundarySegmentsAsList(ByRef bsl As IList(Of BoundarySegment)) As List(Of myRoomFloorLinesandWalls)

        Dim ln = TryCast(bsl.First.GetCurve, Line)

        Dim l As New List(Of myRoomFloorLinesandWalls)

        Dim p1, p2 As XYZ
        Dim ids1 As New List(Of ElementId)

        Dim bsl1 As New List(Of BoundarySegment)

        Dim dir As XYZ = Nothing
        Dim i As Integer = 1
        ' When the first segment is curved it is emitted as chords, and the run is seeded from
        ' bsl(1) if that is a line. i is where the main loop then begins.
        If ln Is Nothing Then ' the first segment is not a line
            'the first line is not a line, so we'll just tesselate it
            Dim ids11 As New List(Of ElementId)
            Dim bsl11 As New List(Of BoundarySegment)

            ' Tessellate returns points along the curve, and each consecutive pair becomes one
            ' chord, so 5 points give 4 lines.
            Dim ptsN = CType(bsl.First.GetCurve.Tessellate, List(Of XYZ))
            If Not ids11.Contains(bsl.First.ElementId) Then ids11.Add(bsl.First.ElementId)
            bsl11.Clear()
            bsl11.Add(bsl.First)

            For i3 As Integer = 0 To ptsN.Count - 2
                Dim line2 = Line.CreateBound(ptsN(i3), ptsN(i3 + 1))
                l.Add(New myRoomFloorLinesandWalls With {
                              .Line = line2,
                              .WallIDs = ids11.ToArray.ToList,
                              .BoundarySegments = bsl11.ToArray.ToList
                })
            Next
            ln = TryCast(bsl(1).GetCurve, Line)
            If ln IsNot Nothing Then
                p1 = ln.GetEndPoint(0)
                p2 = ln.GetEndPoint(1)
                dir = ln.Direction
                ids1.Add(bsl(1).ElementId)
                bsl1.Add(bsl(1))
                i = 2
            Else
                i = 1
            End If
        Else
            p1 = ln.GetEndPoint(0)
            p2 = ln.GetEndPoint(1)
            dir = ln.Direction
            ids1.Add(bsl.First.ElementId)
            bsl1.Add(bsl.First)
            i = 1
        End If

        Dim LLast As Boolean = False

        For j = i To bsl.Count - 1

            Dim segLine = TryCast(bsl(j).GetCurve, Line)

            ' if we get nothing then we have a curve
            If segLine Is Nothing Then
                ' LLast is True right after a curve, meaning no straight run is waiting. Otherwise
                ' the pending run is flushed before the curve's chords are added.
                If LLast = False Then
                    Dim line0 = Line.CreateBound(p1, p2)
                    l.Add(New myRoomFloorLinesandWalls With {
                              .Line = line0,
                              .WallIDs = ids1.ToArray.ToList,
                              .BoundarySegments = bsl1.ToArray.ToList
                })
                Else
                    LLast = False
                End If
                ids1.Clear()
                bsl1.Clear()
                Dim ptsN = CType(bsl(j).GetCurve.Tessellate, List(Of XYZ))
                If Not ids1.Contains(bsl(j).ElementId) Then ids1.Add(bsl(j).ElementId)
                bsl1.Clear()
                bsl1.Add(bsl(j))

                For i3 As Integer = 0 To ptsN.Count - 2
                    segLine = Line.CreateBound(ptsN(i3), ptsN(i3 + 1))
                    l.Add(New myRoomFloorLinesandWalls With {
                              .Line = segLine,
                              .WallIDs = ids1.ToArray.ToList,
                              .BoundarySegments = bsl1.ToArray.ToList
                })
                Next

                ' After a curve, dir is the last chord's direction and the id and segment lists
                ' are emptied, so the next straight segment starts without anything carried over.
                dir = segLine.Direction
                bsl1.Clear()
                ids1.Clear()

                LLast = True
                Continue For
            End If

            ' The same direction within 0.001 extends the run: p2 moves to this segment's end, p1
            ' stays, the id is added once and the segment is always added.
            If nearlyequals(segLine.Direction, dir, 0.001, False, False, -1) Then
                p2 = segLine.GetEndPoint(1)
                If Not ids1.Contains(bsl(j).ElementId) Then ids1.Add(bsl(j).ElementId)
                bsl1.Add(bsl(j))
            Else
                ' On a change of direction the finished run is emitted, unless a curve came just
                ' before, and a new run starts from this segment alone.
                If LLast = False Then
                    Dim line0 = Line.CreateBound(p1, p2)
                    l.Add(New myRoomFloorLinesandWalls With {
                              .Line = line0,
                              .WallIDs = ids1.ToArray.ToList,
                              .BoundarySegments = bsl1.ToArray.ToList
                })
                Else
                    LLast = False
                End If
                ids1.Clear()
                bsl1.Clear()
                ids1.Add(bsl(j).ElementId)
                bsl1.Add(bsl(j))
                dir = segLine.Direction
                p1 = segLine.GetEndPoint(0)
                p2 = segLine.GetEndPoint(1)
            End If

        Next
        ' The run still open when the loop ends is emitted here.
        If LLast = False Then
            l.Add(New myRoomFloorLinesandWalls With {
                          .Line = Line.CreateBound(p1, p2),
                          .WallIDs = ids1.ToArray.ToList,
                          .BoundarySegments = bsl1.ToArray.ToList
            })
        End If

        ' if the first and last lines have the same direction then we can combine them
        Dim xl = l.First.Line.Direction
        ' A loop can start partway along a wall, splitting one straight run into the first and
        ' last outputs. If their directions match they are joined into a line from the last
        ' output's start to the first output's end.
        Dim xlast = l.Last.Line.Direction

        If nearlyequals(xl, xlast, 0.001, False, False, -1) Then
            Dim l1 = l.First
            Dim l2 = l.Last
            Dim ll = Line.CreateBound(l2.Line.GetEndPoint(0), l1.Line.GetEndPoint(1))
            l1.Line = ll
            ' Wall ids are merged without duplicates and segments are appended, and the now
            ' redundant last output is removed.
            For Each l3 In l2.WallIDs
                If Not l1.WallIDs.Contains(l3) Then l1.WallIDs.Add(l3)
            Next
            For Each l3 In l2.BoundarySegments
                l1.BoundarySegments.Add(l3)
            Next
            l.RemoveAt(l.Count - 1)
        End If

        Return l
    End Function

End Module
