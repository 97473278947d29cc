' Collects elements, tags and rooms from Revit views and filters them by room and category.
' UpdElementsInsideElevationCropBox gathers elements of one category inside the crop volume of an
' elevation or section. It narrows them to given rooms through elementsInRooms, or through
' getWallsOfRoom for walls. It then appends their references, as link references when the source
' document is linked, to a list the caller owns. The tag helpers gather IndependentTag and
' SpatialElementTag instances in a view, optionally by category, reaching into a link's document
' when a tag's element is linked. getAssociatedSpace maps a spatial tag back to its room, area or
' space, and getFamilyInstanceBoundingBoxUsingSymbol builds a view-oriented box for a family
' instance from its type geometry.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq
Imports System.Net.Mail
Imports System.Windows.Forms.Application

Partial Public Class tagView
    Implements IExternalCommand
    ''' <summary>
    ''' Returns True when elem counts as inside one of the referenced rooms. A family instance
    ''' matches when the room found by myGetRoom has the same integer id as a referenced room. An
    ''' instance with no room at all passes only if it is a door or window. Any other element passes
    ''' immediately. An empty list gives False.
    ''' </summary>
    Public Shared Function isInRoom(elem As Element, rmRefLis As List(Of Reference)) As Boolean
        For Each rmRef As Reference In rmRefLis
            Dim linkedDoc As Document = Nothing
            ' Each reference is resolved through myGetElement and cast to Room, so every entry
            ' must point at a room.
            Dim tagrm = CType(rmRef.myGetElement(linkedDoc), Room)
            Dim insta = TryCast(elem, FamilyInstance)
            If insta IsNot Nothing Then
                Dim instInRm = insta.myGetRoom(roomType.Room, False, True)
                If instInRm IsNot Nothing Then
                    ' The comparison uses integer ids only, so the host or link document of the
                    ' two rooms is not checked. A mismatch moves on to the next reference.
                    If tagrm.Id.IntegerValue = instInRm.Id.IntegerValue Then
                        Return True
                    Else
                        Continue For
                    End If
                Else
                    ' Doors and windows often report no room of their own, so they are accepted
                    ' rather than rejected here. The early Return False means any later references
                    ' are not tried for a roomless instance.
                    Dim cat = insta.Category
                    If cat IsNot Nothing Then
                        If cat.Id.IntegerValue = BuiltInCategory.OST_Doors OrElse cat.Id.IntegerValue = BuiltInCategory.OST_Windows Then
                            Return True
                        End If
                    End If
                    Return False
                End If
            End If
            ' Only reached for elements that are not family instances; these are accepted on the
            ' first reference without any room test.
            Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Same rules as the Reference overload, but it works on Room objects directly and skips
    ''' Nothing entries. A list that is empty or holds only Nothing gives False.
    ''' </summary>
    Public Shared Function isInRoom(elem As Element, rms As List(Of Room)) As Boolean
        For Each tagrm In rms
            If tagrm IsNot Nothing Then
                Dim insta = TryCast(elem, FamilyInstance)
                If insta IsNot Nothing Then
                    Dim instInRm = insta.myGetRoom(roomType.Room, False, True)
                    If instInRm IsNot Nothing Then
                        If tagrm IsNot Nothing AndAlso tagrm.Id.IntegerValue = instInRm.Id.IntegerValue Then
                            Return True
                        Else
                            Continue For
                        End If
                    Else
                        Dim cat = insta.Category
                        If cat IsNot Nothing Then
                            If cat.Id.IntegerValue = BuiltInCategory.OST_Doors OrElse cat.Id.IntegerValue = BuiltInCategory.OST_Windows Then
                                Return True
                            End If
                        End If
                        Return False
                    End If
                Else
                    ' A non-family-instance element is accepted on the first non-Nothing room,
                    ' without any room test.
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Elements of category cat inside the view's crop volume, optionally mapped through tt into
    ''' another document. cat must be given, since its built-in category drives the collector. Found
    ''' references are appended to refLis, which is created when Nothing, and never cleared.
    ''' intersectsBB chooses between touching and fully-inside boxes.
    ''' </summary>
    Public Shared Function UpdElementsInsideElevationCropBox(pView As ViewSection, Optional doc As Document = Nothing, Optional tt As Transform = Nothing,
                                                        Optional cat As Category = Nothing, Optional ByRef refLis As List(Of Reference) = Nothing, Optional linkInst As RevitLinkInstance = Nothing,
                                                        Optional familyInstancesOnly As Boolean = False, Optional subFams As Boolean = False,
                                                        Optional rms As List(Of Room) = Nothing, Optional intersectsBB As Boolean = True, Optional rmRefLis As List(Of Reference) = Nothing) As List(Of Element)
        If doc Is Nothing Then
            doc = pView.Document
        End If
        If tt Is Nothing Then tt = Transform.Identity
        ' The crop volume is turned into an axis-aligned outline. All eight corners are
        ' transformed and their extremes taken, which replaces the min/max computed just above.
        ' Transforming only the two corners can invert an axis. For example, a 90° turn about Z
        ' maps (0,0,0)-(2,1,1) to (0,0,0)-(-1,2,1), where min X 0 is greater than max X -1.
        Dim obb As BoundingBoxXYZ = pView.getElevSectViewAsBoundingBox
        Dim newMin = tt.OfPoint(obb.Min)
        Dim newMax = tt.OfPoint(obb.Max)
        Dim pts As List(Of XYZ) = obb.myBoundingBoxasPts
        pts.myApplyTransform(tt)
        newMax = pts.myGetMaxXYZ
        newMin = pts.myGetMinXYZ
        Dim myoutline As Outline = New Outline(newMin, newMax)
        Dim filter = New ElementCategoryFilter(cat.myCategoryasBuiltinCategory)
        Dim coll = New FilteredElementCollector(doc)
        Dim elems As List(Of Element) = New List(Of Element)
        If intersectsBB = False Then
            Dim bbfilter As BoundingBoxIsInsideFilter = New BoundingBoxIsInsideFilter(myoutline)
            If familyInstancesOnly Then
                elems = coll.WherePasses(filter).OfClass(GetType(FamilyInstance)).WherePasses(bbfilter).ToElements()
            Else
                elems = coll.WherePasses(filter).WherePasses(bbfilter).ToElements()
            End If
        Else
            Dim bbfilter As BoundingBoxIntersectsFilter = New BoundingBoxIntersectsFilter(myoutline)
            If familyInstancesOnly Then
                elems = coll.WherePasses(filter).OfClass(GetType(FamilyInstance)).WherePasses(bbfilter).ToElements()
            Else
                elems = coll.WherePasses(filter).WherePasses(bbfilter).ToElements()
            End If
        End If
        ' Family instances and all non-wall categories are narrowed by elementsInRooms, using rms
        ' or rmRefLis.
        If familyInstancesOnly Then
            elems = elementsInRooms(elems, rms, rmRefLis)
        Else
            ' Walls are instead kept only if getWallsOfRoom reports them as hosted for one of the
            ' room references, so rmRefLis must be supplied here.
            If cat.myCategoryasBuiltinCategory = BuiltInCategory.OST_Walls Then
                Dim wallList As List(Of Wall) = New List(Of Wall)
                Dim facewalls As List(Of FaceWall) = New List(Of FaceWall)
                Dim facewallsHosted As List(Of Element) = New List(Of Element)
                For Each rmRef As Reference In rmRefLis
                    Dim linkedDoc As Document = Nothing
                    Dim rm = CType(rmRef.myGetElement(linkedDoc), Room)
                    ' linkInst is overwritten on each pass, so after the loop it holds the last
                    ' room reference's link instance. The linked branch below uses that value to
                    ' build link references.
                    linkInst = rmRef.myGetLinkInstance
                    Dim tagPoints As List(Of myRoomWallTagPoint) = Nothing
                    getWallsOfRoom(rm, facewallsHosted, wallList, facewalls, tagPoints, False, linkInst)
                Next
                Dim facestd As List(Of Element) = New List(Of Element)
                For Each ElementasWall As Element In elems
                    If facewallsHosted.myContainsElement(ElementasWall) Then
                        facestd.Add(ElementasWall)
                    End If
                Next
                elems = facestd
            Else
                elems = elementsInRooms(elems, rms, rmRefLis)
            End If
        End If
        If refLis Is Nothing Then
            refLis = New List(Of Reference)
        End If

        ' References to elements in a linked document must be wrapped with CreateLinkReference so
        ' they can be used from the host. linkInst must therefore be set whenever doc is linked.
        If doc.IsLinked Then
            For Each element As Element In elems
                ' Unless subFams is True, elements for which myIsSubFam is True are left out of
                ' refLis, though they stay in the returned list.
                If subFams Then
                    Dim faceRef As New Reference(element)
                    refLis.Add(faceRef.CreateLinkReference(linkInst))
                Else
                    If Not element.myIsSubFam Then
                        Dim fr = New Reference(element)
                        refLis.Add(fr.CreateLinkReference(linkInst))
                    End If
                End If
            Next
        Else
            For Each element As Element In elems
                If subFams Then
                    refLis.Add(New Reference(element))
                Else
                    If Not element.myIsSubFam Then
                        refLis.Add(New Reference(element))
                    End If
                End If
            Next
        End If
        Return elems
    End Function

    ''' <summary>
    ''' Non-type elements of classType. The search is limited to those visible in v when a view is
    ''' given, otherwise it covers the whole document.
    ''' </summary>
    Public Shared Function visibleInViewofType(doc As Document, v As View, classType As Type) As List(Of Element)
        Dim collector As FilteredElementCollector = Nothing
        If v Is Nothing Then
            collector = New FilteredElementCollector(doc)
        Else
            collector = New FilteredElementCollector(doc, v.Id)
        End If
        Return collector.OfClass(classType).WhereElementIsNotElementType().ToElements()
    End Function
    ''' <summary>
    ''' One pass over the non-type, view-independent elements in v, or in the whole document when v
    ''' is Nothing. Each element is sorted into family instances (returned), link instances, walls
    ''' and rooms. wallList and roomList are appended to, so existing contents are kept.
    ''' LinkInstances is always replaced with a new list.
    ''' </summary>
    Public Shared Function visibleInView(doc As Document, v As View, Optional ByRef LinkInstances As List(Of RevitLinkInstance) = Nothing, Optional ByRef wallList As List(Of Wall) = Nothing, Optional ByRef roomList As List(Of Room) = Nothing) As List(Of FamilyInstance)
        Dim collector As FilteredElementCollector = Nothing
        If v Is Nothing Then
            collector = New FilteredElementCollector(doc)
        Else
            collector = New FilteredElementCollector(doc, v.Id)
        End If

        Dim instances = collector.WhereElementIsViewIndependent().WhereElementIsNotElementType().ToElements()
        If wallList Is Nothing Then
            wallList = New List(Of Wall)
        End If
        If roomList Is Nothing Then
            roomList = New List(Of Room)
        End If
        Dim familyinstances As List(Of FamilyInstance) = New List(Of FamilyInstance)
        Dim linkedinstances As List(Of RevitLinkInstance) = New List(Of RevitLinkInstance)
        Dim wallinstances As List(Of Wall) = New List(Of Wall)
        For Each elem In instances
            Dim instance = TryCast(elem, FamilyInstance)
            If instance IsNot Nothing Then
                familyinstances.Add(instance)
            End If
            Dim linkInstance = TryCast(elem, RevitLinkInstance)
            If linkInstance IsNot Nothing Then
                linkedinstances.Add(linkInstance)
            End If
            Dim wall = TryCast(elem, Wall)
            If wall IsNot Nothing Then
                wallList.Add(wall)
            End If
            Dim room = TryCast(elem, Room)
            If room IsNot Nothing Then
                roomList.Add(room)
            End If
        Next
        LinkInstances = linkedinstances
        Return familyinstances
    End Function
    ''' <summary>
    ''' Rooms visible in v. SpatialElement is collected so that VisibleInViewFilter can apply, and
    ''' the cast keeps only Room objects, dropping areas and spaces. v must not be Nothing.
    ''' </summary>
    Public Shared Function visibleRoomsInView(doc As Document, v As View) As List(Of Room)
        Dim roomInstances As List(Of Room) = New List(Of Room)
        Dim viewFilter = New VisibleInViewFilter(doc, v.Id)
        Dim collector As Autodesk.Revit.DB.FilteredElementCollector = (New FilteredElementCollector(doc)).OfClass(GetType(SpatialElement)).WherePasses(viewFilter)
        Dim instances = collector.WhereElementIsViewIndependent().WhereElementIsNotElementType().ToElements()
        If roomInstances Is Nothing Then
            roomInstances = New List(Of Room)
        End If
        Dim roomsFound As List(Of Room) = New List(Of Room)
        For Each elem In instances
            Dim room = TryCast(elem, Room)
            If room IsNot Nothing Then
                roomInstances.Add(room)
            End If
        Next
        Return roomInstances
    End Function
    ''' <summary>
    ''' Concatenates getTagsinView once per category, or returns every IndependentTag in the view
    ''' when catList is Nothing. A tag can appear twice if catList repeats a category. A Nothing
    ''' view gives an empty list.
    ''' </summary>
    Public Shared Function getTagsofCategoriesInView(v As View, Optional catList As List(Of Category) = Nothing) As List(Of IndependentTag)
        Dim tagInstances As List(Of IndependentTag) = New List(Of IndependentTag)
        If v Is Nothing Then
            Return tagInstances
        End If
        If catList IsNot Nothing Then
            For Each cat In catList
                Dim tags = getTagsinView(v, cat)
                For Each tag In tags
                    tagInstances.Add(tag)
                Next
            Next
        Else
            tagInstances = getTagsinView(v, Nothing)
        End If
        Return tagInstances
    End Function

    ''' <summary>
    ''' Spatial-tag counterpart of getTagsofCategoriesInView, with the same Nothing and duplicate
    ''' behaviour.
    ''' </summary>
    Public Shared Function getSpatialTagsofCategoriesInView(v As View, Optional catList As List(Of Category) = Nothing) As List(Of SpatialElementTag)
        Dim tagInstances As List(Of SpatialElementTag) = New List(Of SpatialElementTag)
        If v Is Nothing Then
            Return tagInstances
        End If
        If catList IsNot Nothing Then
            For Each cat In catList
                Dim tags = getSpatialTagsinView(v, cat)
                For Each tag In tags
                    tagInstances.Add(tag)
                Next
            Next
        Else
            tagInstances = getSpatialTagsinView(v, Nothing)
        End If
        Return tagInstances
    End Function

    ''' <summary>
    ''' Only the first tagged element or reference of each tag decides its category, so a tag on
    ''' several elements is judged by that one alone.
    ''' </summary>
    Public Shared Function getTagsinView(v As View, Optional cat As Category = Nothing) As List(Of IndependentTag)
        Dim tagInstances As List(Of IndependentTag) = New List(Of IndependentTag)
        If v Is Nothing Then
            Return tagInstances
        End If
        If cat IsNot Nothing Then
            Dim tagcollector = New FilteredElementCollector(v.Document, v.Id)
            Dim tags = tagcollector.OfClass(GetType(IndependentTag)).WhereElementIsNotElementType().ToElements()
            For Each thing In tags
                Dim tag As IndependentTag = thing
                Dim taggedEl As Element = tag.GetTaggedLocalElements.FirstOrDefault
                If taggedEl IsNot Nothing AndAlso taggedEl.Category IsNot Nothing Then
                    If taggedEl.Category.Id.IntegerValue = cat.Id.IntegerValue Then
                        tagInstances.Add(tag)
                    End If
                Else
                    ' This path handles tags whose element is not in this document. The
                    ' reference's ElementId is taken to be a RevitLinkInstance, and the tagged
                    ' element is resolved inside that link's document to read its category.
                    Dim ref As Reference = tag.GetTaggedReferences.FirstOrDefault
                    If ref IsNot Nothing Then
                        Dim linkInstance = TryCast(myGetElement(ref.ElementId, Nothing), RevitLinkInstance)
                        Dim linkDoc As Document = linkInstance.GetLinkDocument
                        If ref.myGetElement(linkDoc).Category.Id.IntegerValue = cat.Id.IntegerValue Then
                            tagInstances.Add(tag)
                        End If
                    End If
                End If

            Next
        Else
            Dim tagcollector = New FilteredElementCollector(v.Document, v.Id)
            Dim tags = tagcollector.OfClass(GetType(IndependentTag)).WhereElementIsNotElementType().ToElements()
            For Each thing In tags
                Dim tag As IndependentTag = thing
                tagInstances.Add(tag)
            Next
        End If
        Return tagInstances
    End Function
    ''' <summary>
    ''' Spatial tags are matched by tag class instead of tagged element: RoomTag to OST_Rooms,
    ''' AreaTag to OST_Areas, SpaceTag to OST_MEPSpaces. Any other category yields an empty list.
    ''' </summary>
    Public Shared Function getSpatialTagsinView(v As View, Optional cat As Category = Nothing) As List(Of SpatialElementTag)
        Dim tagInstances As List(Of SpatialElementTag) = New List(Of SpatialElementTag)
        If v Is Nothing Then
            Return tagInstances
        End If
        If cat IsNot Nothing Then
            Dim tagcollector = New FilteredElementCollector(v.Document, v.Id)
            Dim tags = tagcollector.OfClass(GetType(SpatialElementTag)).WhereElementIsNotElementType().ToElements()
            For Each thing In tags
                Dim tag As SpatialElementTag = thing
                If TypeOf tag Is RoomTag AndAlso cat.Id.IntegerValue = BuiltInCategory.OST_Rooms Then
                    tagInstances.Add(tag)
                ElseIf TypeOf tag Is AreaTag AndAlso cat.Id.IntegerValue = BuiltInCategory.OST_Areas Then
                    tagInstances.Add(tag)
                ElseIf TypeOf tag Is SpaceTag AndAlso cat.Id.IntegerValue = BuiltInCategory.OST_MEPSpaces Then
                    tagInstances.Add(tag)
                End If

            Next
        Else
            Dim tagcollector = New FilteredElementCollector(v.Document, v.Id)
            Dim tags = tagcollector.OfClass(GetType(SpatialElementTag)).WhereElementIsNotElementType().ToElements()
            For Each thing In tags
                Dim tag As SpatialElementTag = thing
                tagInstances.Add(tag)
            Next
        End If
        Return tagInstances
    End Function
    ''' <summary>
    ''' Returns the room, area or space a spatial tag points at, or Nothing for other tag types. ref
    ''' is set only for room tags, and left as passed for areas and spaces.
    ''' </summary>
    Public Shared Function getAssociatedSpace(fi As SpatialElementTag, Optional ByRef ref As Reference = Nothing) As SpatialElement
        Dim tagroom = TryCast(fi, RoomTag)

        If tagroom IsNot Nothing Then
            Dim r = tagroom.Room
            ' A room tag whose Room is Nothing is treated as tagging a room in a linked model.
            ' TaggedRoomId gives the link instance and the room's id inside the link document, and
            ' ref becomes a link reference so it is valid from the host.
            If r Is Nothing Then
                Dim TaggedLinkId = tagroom.TaggedRoomId
                Dim linkInab = CType(myGetElement(TaggedLinkId.LinkInstanceId, Nothing), RevitLinkInstance)
                r = CType(linkInab.GetLinkDocument.GetElement(TaggedLinkId.LinkedElementId), Room)
                Dim rr As Reference = New Reference(r)
                ref = rr.CreateLinkReference(linkInab)
                Return r
            Else
                ref = New Reference(r)
                Return r
            End If
        Else
            Dim tagarea = TryCast(fi, AreaTag)
            If tagarea IsNot Nothing Then
                Return tagarea.Area
            Else
                Dim tagSpace = TryCast(fi, SpaceTag)
                If tagSpace IsNot Nothing Then
                    Return tagSpace.Space
                End If
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Builds a box from the family type's own bounding box placed by the instance transform, so it
    ''' follows the family's geometry rather than the instance's axis-aligned extent. When the type
    ''' has no box it falls back to bbUsingWidthandHeight.
    ''' </summary>
    Public Shared Function getFamilyInstanceBoundingBoxUsingSymbol(fi As FamilyInstance, v As View, isElev As Boolean) As BoundingBoxXYZ
        If fi Is Nothing Then Return Nothing
        Dim boxInstance As BoundingBoxXYZ = fi.get_BoundingBox(Nothing)
        Dim box As BoundingBoxXYZ = fi.Symbol.get_BoundingBox(Nothing)
        If box Is Nothing Then
            Return bbUsingWidthandHeight(fi, v)
        End If

        ' For views whose up direction is world Z (elevations and sections), the front bottom-left
        ' and front top-right corners of the type box are used. Both share the type's min Y, and
        ' their Z range is then taken from the instance box.
        If v.UpDirection.nearlyequals(XYZ.BasisZ) Then
            Dim bbminbb As XYZ
            bbminbb = fi.GetTotalTransform.OfPoint(New XYZ(box.Min.X, box.Min.Y, box.Min.Z))
            Dim bbmaxbb As XYZ
            bbmaxbb = fi.GetTotalTransform.OfPoint(New XYZ(box.Max.X, box.Min.Y, box.Max.Z))
            ' Without an instance box there is no Z range to use, so Nothing is returned.
            If boxInstance IsNot Nothing Then
                bbminbb = New XYZ(bbminbb.X, bbminbb.Y, boxInstance.Min.Z)
                bbmaxbb = New XYZ(bbmaxbb.X, bbmaxbb.Y, boxInstance.Max.Z)
            Else
                Return Nothing
            End If
            ' Horizontal direction from the Min corner to the Max corner. When it matches the
            ' view's right direction, Min already sits at the view's left. Otherwise the XY of Min
            ' and Max are swapped and Z is put in order. For example, a type box with X from -1 to
            ' 1 on an instance turned 180° runs along (-1,0,0), so against a right direction of
            ' (1,0,0) the swap gives Min X -1 and Max X 1.
            Dim angle = (New XYZ(bbmaxbb.X, bbmaxbb.Y, bbminbb.Z).Subtract(bbminbb).Normalize)
            If angle.nearlyequals(v.RightDirection) Then
                Return New BoundingBoxXYZ With {.Min = bbminbb, .Max = bbmaxbb}
            Else
                Return New BoundingBoxXYZ With {.Min = New XYZ(bbmaxbb.X, bbmaxbb.Y, Math.Min(bbminbb.Z, bbmaxbb.Z)), .Max = New XYZ(bbminbb.X, bbminbb.Y, Math.Max(bbmaxbb.Z, bbminbb.Z))}
            End If
        Else
            ' For other views the type box corners are simply placed by the instance transform.
            ' Under rotation these corners need not be component-wise min and max.
            Dim bbmin = fi.GetTotalTransform.OfPoint(box.Min)
            Dim bbmax = fi.GetTotalTransform.OfPoint(box.Max)
            Return New BoundingBoxXYZ With {.Min = bbmin, .Max = bbmax}
        End If
    End Function
End Class
