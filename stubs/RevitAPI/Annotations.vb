' Plain stand-in for the host API's annotation elements (TextElement, TextNote, TextNoteOptions, IndependentTag,
' SpatialElementTag, RoomTag, AreaTag, SpaceTag, Leader, Dimension, DimensionSegment(Array), FilledRegion, ModelText)
' and Document.Create.NewDimension, written from the plug-in's calls. They are view-specific elements: their owner view,
' a location (a point for text and tags, the dimension line for dimensions) and the rest in the bag:
'   text "text", note width "width"; tags "tagged" (element id), "taggedlink" (link instance), "leader", "leaderend",
'   "leaderelbow"; dimensions "refs" (ids of the measured elements), "refgeo" (the parts of them that each reference names,
'   as in Geometry.Elements.vb, separated by ";"), "textpos<n>" (moved segment texts); filled regions
'   "boundary" (loops as in Rooms.vb).
' A dimension measures between what its references name, along its line: a face's plane, a curve's start or end, or
' else the element's position: a level's elevation, a curve's start point, a location point or the middle of its box.
Namespace Autodesk.Revit.DB

    Partial Public Class TextElement
        Public Property Text As String
            Get
                Return GetProp(Of String)("text", "")
            End Get
            Set(value As String)
                SetProp("text", value)
            End Set
        End Property
    End Class

    Partial Public Class TextNote
        ' Widths on the sheet, in feet: the stand-in's own limits, and the text size where the type gives none (3/32").
        Private Const MinWidth As Double = 1 / 192.0, MaxWidth As Double = 5.0, DefaultSize As Double = 3 / 32.0 / 12

        Public Shared Function Create(document As Document, viewId As ElementId, position As XYZ, text As String, typeId As ElementId) As TextNote
            Return Create(document, viewId, position, text, New TextNoteOptions() With {.TypeId = typeId})
        End Function

        ' Without a type in the options the note takes the first text note type of the document.
        Public Shared Function Create(document As Document, viewId As ElementId, position As XYZ, text As String, options As TextNoteOptions) As TextNote
            Dim typeId = options.TypeId
            If typeId Is Nothing OrElse typeId = ElementId.InvalidElementId Then
                Dim first = document.Elements.OfType(Of TextNoteType)().FirstOrDefault()
                If first IsNot Nothing Then typeId = first.Id
            End If
            Dim tn = document.AddElement(New TextNote() With {.CategoryId = New ElementId(BuiltInCategory.OST_TextNotes), .TypeId = If(typeId, ElementId.InvalidElementId),
                                         .OwnerViewIdValue = viewId, .LocationValue = New LocationPoint(position, options.Rotation)})
            tn.Text = text
            tn.SetParameter(BuiltInParameter.TEXT_ALIGN_HORZ, StorageType.Integer, CInt(options.HorizontalAlignment))
            Return tn
        End Function

        Private ReadOnly Property Lines As String()
            Get
                Return Text.Replace(vbCrLf, vbCr).Split({vbCr(0), vbLf(0)})
            End Get
        End Property

        Private ReadOnly Property Size As Double
            Get
                Dim t = Doc.GetElement(TypeId)
                Dim p = If(t Is Nothing, Nothing, t.Parameter(BuiltInParameter.TEXT_SIZE))
                Return If(p IsNot Nothing AndAlso p.AsDouble() > 0, p.AsDouble(), DefaultSize)
            End Get
        End Property

        Public ReadOnly Property Coord As XYZ
            Get
                Return DirectCast(LocationValue, LocationPoint).Point
            End Get
        End Property

        ' Unless set, wide enough for the longest line at one text size a character.
        Public Property Width As Double
            Get
                Return GetProp(Of Double)("width", Math.Max(MinWidth, Math.Min(MaxWidth, Lines.Max(Function(l) l.Length) * Size)))
            End Get
            Set(value As Double)
                If value < MinWidth OrElse value > MaxWidth Then Throw New ArgumentOutOfRangeException(NameOf(value))
                SetProp("width", value)
            End Set
        End Property

        ' One text size a line.
        Public ReadOnly Property Height As Double
            Get
                Return Lines.Length * Size
            End Get
        End Property

        Public Function GetMinimumAllowedWidth() As Double
            Return MinWidth
        End Function

        Public Function GetMaximumAllowedWidth() As Double
            Return MaxWidth
        End Function

        Public Property TextNoteType As TextNoteType
            Get
                Return TryCast(Doc.GetElement(TypeId), TextNoteType)
            End Get
            Set(value As TextNoteType)
                TypeId = value.Id
            End Set
        End Property
    End Class

    Partial Public Class TextNoteOptions
        Public Property TypeId As ElementId = ElementId.InvalidElementId
        Public Property HorizontalAlignment As HorizontalTextAlignment = HorizontalTextAlignment.Left
        Public Property VerticalAlignment As VerticalTextAlignment = VerticalTextAlignment.Top
        Public Property Rotation As Double
        Public Property KeepRotatedTextReadable As Boolean
    End Class

    ' A leader of an annotation, kept in its owner's bag under a key the owner gives ("<key>.end", "<key>.elbow").
    Partial Public Class Leader
        Private ReadOnly owner As Element
        Private ReadOnly key As String

        Friend Sub New(owner As Element, key As String)
            Me.owner = owner
            Me.key = key
        End Sub

        Public Property [End] As XYZ
            Get
                Return TryCast(owner.GetProp(key & ".end"), XYZ)
            End Get
            Set(value As XYZ)
                owner.SetProp(key & ".end", value)
            End Set
        End Property

        Public Property Elbow As XYZ
            Get
                Return TryCast(owner.GetProp(key & ".elbow"), XYZ)
            End Get
            Set(value As XYZ)
                owner.SetProp(key & ".elbow", value)
            End Set
        End Property
    End Class

    Partial Public Class IndependentTag
        Public Shared Function Create(document As Document, ownerViewId As ElementId, referenceToTag As Reference, addLeader As Boolean,
                                      tagMode As TagMode, tagOrientation As TagOrientation, pnt As XYZ) As IndependentTag
            Return Place(document, ElementId.InvalidElementId, ownerViewId, referenceToTag, addLeader, pnt)
        End Function

        Public Shared Function Create(document As Document, typeId As ElementId, ownerViewId As ElementId, referenceToTag As Reference,
                                      addLeader As Boolean, tagOrientation As TagOrientation, pnt As XYZ) As IndependentTag
            Return Place(document, typeId, ownerViewId, referenceToTag, addLeader, pnt)
        End Function

        Private Shared Function Place(document As Document, typeId As ElementId, viewId As ElementId, ref As Reference, leader As Boolean, pnt As XYZ) As IndependentTag
            Dim tag = document.AddElement(New IndependentTag() With {.CategoryId = New ElementId(BuiltInCategory.OST_MultiCategoryTags), .TypeId = typeId,
                                          .OwnerViewIdValue = viewId, .LocationValue = New LocationPoint(pnt, 0)})
            tag.SetProp("tagged", ref.ElementId)
            tag.SetProp("leader", leader)
            Return tag
        End Function

        Public Property TagHeadPosition As XYZ
            Get
                Return DirectCast(LocationValue, LocationPoint).Point
            End Get
            Set(value As XYZ)
                DirectCast(LocationValue, LocationPoint).Point = value
            End Set
        End Property

        Public Property HasLeader As Boolean
            Get
                Return GetProp(Of Boolean)("leader", False)
            End Get
            Set(value As Boolean)
                SetProp("leader", value)
            End Set
        End Property

        Public Property LeaderEndCondition As LeaderEndCondition
            Get
                Return CType(GetProp(Of Integer)("leaderendcondition", 0), LeaderEndCondition)
            End Get
            Set(value As LeaderEndCondition)
                SetProp("leaderendcondition", CInt(value))
            End Set
        End Property

        Public Sub SetLeaderEnd(referenceTagged As Reference, pnt As XYZ)
            SetProp("leaderend", pnt)
        End Sub

        Public Sub SetLeaderElbow(referenceTagged As Reference, pnt As XYZ)
            SetProp("leaderelbow", pnt)
        End Sub

        Private ReadOnly Property TaggedId As ElementId
            Get
                Return GetProp(Of ElementId)("tagged", ElementId.InvalidElementId)
            End Get
        End Property

        ' What the tag shows: a room's or space's number, else the element's mark.
        Public ReadOnly Property TagText As String
            Get
                Dim e = Doc.GetElement(TaggedId)
                If e Is Nothing Then Return ""
                If TypeOf e Is SpatialElement Then Return DirectCast(e, SpatialElement).Number
                Dim p = e.Parameter(BuiltInParameter.ALL_MODEL_MARK)
                Return If(p Is Nothing, "", If(p.AsString(), ""))
            End Get
        End Property

        Public Function GetTaggedReferences() As IList(Of Reference)
            Return New List(Of Reference) From {New Reference(TaggedId)}
        End Function

        Public Function GetTaggedElementIds() As IList(Of ElementId)
            Return New List(Of ElementId) From {TaggedId}
        End Function

        Public Function GetTaggedLocalElementIds() As IList(Of ElementId)
            Return GetTaggedLocalElements().Select(Function(e) e.Id).ToList()
        End Function

        Public Function GetTaggedLocalElements() As IList(Of Element)
            Dim e = Doc.GetElement(TaggedId)
            Return If(e Is Nothing, New List(Of Element), New List(Of Element) From {e})
        End Function

        ' TAG_ROTATION_PARAM (the orientation, 1 vertical), which the host gives every tag: 0 unless set.
        Friend Overrides Function BoundParameter(bip As BuiltInParameter) As Parameter
            If bip = BuiltInParameter.TAG_ROTATION_PARAM Then Return SetParameter(bip, StorageType.Integer, 0)
            Return MyBase.BoundParameter(bip)
        End Function
    End Class

    ' A room, area or space tag: the tagged element is in the bag ("tagged", and "taggedlink" for a linked room).
    Partial Public Class SpatialElementTag
        Friend ReadOnly Property Tagged As Element
            Get
                If GetProp("taggedlink") IsNot Nothing Then Return Nothing
                Return Doc.GetElement(GetProp(Of ElementId)("tagged", ElementId.InvalidElementId))
            End Get
        End Property
    End Class

    Partial Public Class RoomTag
        ' Nothing for a room in a linked model.
        Public ReadOnly Property Room As Architecture.Room
            Get
                Return TryCast(Tagged, Architecture.Room)
            End Get
        End Property

        Public ReadOnly Property TaggedRoomId As LinkElementId
            Get
                Dim id = GetProp(Of ElementId)("tagged", ElementId.InvalidElementId)
                Dim link = GetProp(Of ElementId)("taggedlink", Nothing)
                Return If(link Is Nothing, New LinkElementId(id), New LinkElementId(link, id))
            End Get
        End Property
    End Class

    Partial Public Class AreaTag
        Public ReadOnly Property Area As Area
            Get
                Return TryCast(Tagged, Area)
            End Get
        End Property
    End Class

    Partial Public Class Dimension
        ' The geometry part that each reference names ("" for the whole element), in the order of "refs".
        Private Function Geos() As List(Of String)
            Dim g = GetProp(Of String)("refgeo", "").Split(";"c).ToList()
            Return IdList("refs").Select(Function(r, i) If(i < g.Count, g(i), "")).ToList()
        End Function

        ' The positions of what is measured along the dimension line, in the order of its references: the referenced
        ' face's plane or curve's start (or end), else the element's position.
        Private Function Positions() As List(Of Double)
            Dim ln = DirectCast(Curve, Line)
            Dim dir = ln.Direction
            Dim o = ln.Origin
            Dim result As New List(Of Double)
            Dim ids = IdList("refs"), geo = Geos()
            For i = 0 To ids.Count - 1
                Dim rid = ids(i), e = Doc.GetElement(rid), g = geo(i)
                If e Is Nothing Then Continue For
                Dim p As XYZ = Nothing
                Dim part = If(g = "", Nothing, e.GetGeometryObjectFromReference(New Reference(rid, g, Nothing)))
                If TypeOf part Is PlanarFace Then
                    p = DirectCast(part, PlanarFace).Origin
                ElseIf TypeOf part Is Curve Then
                    p = DirectCast(part, Curve).GetEndPoint(If(g.EndsWith("/1"), 1, 0))
                End If
                If p IsNot Nothing Then
                ElseIf TypeOf e Is Level Then
                    p = New XYZ(o.X, o.Y, DirectCast(e, Level).Elevation)
                ElseIf TypeOf e.Location Is LocationCurve Then
                    p = DirectCast(e.Location, LocationCurve).Curve.GetEndPoint(0)
                ElseIf TypeOf e.Location Is LocationPoint Then
                    p = DirectCast(e.Location, LocationPoint).Point
                Else
                    Dim bb = e.BoundingBox(Nothing)
                    If bb Is Nothing Then Continue For
                    p = (bb.Min + bb.Max) / 2
                End If
                result.Add((p - o).DotProduct(dir))
            Next
            Return result
        End Function

        Public ReadOnly Property Curve As Curve
            Get
                Return DirectCast(LocationValue, LocationCurve).Curve
            End Get
        End Property

        ' The whole length for a dimension of one segment; Nothing for one of several segments.
        Public ReadOnly Property Value As Double?
            Get
                Dim p = Positions()
                If p.Count > 2 Then Return Nothing
                Return If(p.Count = 2, Math.Abs(p(1) - p(0)), 0.0)
            End Get
        End Property

        ' As the project shows lengths.
        Public ReadOnly Property ValueString As String
            Get
                Dim v = Value
                Return If(v.HasValue, UnitFormatUtils.Format(Doc.GetUnits(), SpecTypeId.Length, v.Value, False), "")
            End Get
        End Property

        Public ReadOnly Property NumberOfSegments As Integer
            Get
                Dim n = IdList("refs").Count()
                Return If(n > 2, n - 1, 0)
            End Get
        End Property

        Public ReadOnly Property Segments As DimensionSegmentArray
            Get
                Dim a As New DimensionSegmentArray()
                Dim p = Positions()
                If p.Count > 2 Then
                    For i = 0 To p.Count - 2
                        a.Append(New DimensionSegment(Me, i, p(i), p(i + 1)))
                    Next
                End If
                Return a
            End Get
        End Property

        Public ReadOnly Property AreSegmentsEqual As Boolean
            Get
                Dim v = Segments.Select(Function(s) s.Value.Value).ToList()
                Return v.Count > 1 AndAlso v.All(Function(x) Math.Abs(x - v(0)) < 0.000001)
            End Get
        End Property

        ' Labels belong to family documents, which hold no family parameters here.
        Public ReadOnly Property FamilyLabel As FamilyParameter
            Get
                Return Nothing
            End Get
        End Property

        Public Property DimensionType As DimensionType
            Get
                Return TryCast(Doc.GetElement(TypeId), DimensionType)
            End Get
            Set(value As DimensionType)
                TypeId = value.Id
            End Set
        End Property

        ' A new array (of the host's Reference array class) with a reference to each measured element.
        Public ReadOnly Property References As ReferenceArray
            Get
                Dim a As New ReferenceArray()
                Dim geo = Geos()
                For Each rid In IdList("refs")
                    a.Append(New Reference(rid, geo(a.Size), Nothing))
                Next
                Return a
            End Get
        End Property
    End Class

    Partial Public Class DimensionSegment
        Private ReadOnly owner As Dimension
        Private ReadOnly index As Integer
        Private ReadOnly startPos As Double, endPos As Double

        Friend Sub New(owner As Dimension, index As Integer, startPos As Double, endPos As Double)
            Me.owner = owner
            Me.index = index
            Me.startPos = startPos
            Me.endPos = endPos
        End Sub

        Public ReadOnly Property Value As Double?
            Get
                Return Math.Abs(endPos - startPos)
            End Get
        End Property

        Public ReadOnly Property ValueString As String
            Get
                Return UnitFormatUtils.Format(owner.Document.GetUnits(), SpecTypeId.Length, Value.Value, False)
            End Get
        End Property

        Public ReadOnly Property IsTextPositionAdjustable As Boolean
            Get
                Return True
            End Get
        End Property

        ' On the dimension line halfway between the segment's ends, unless moved.
        Public Property TextPosition As XYZ
            Get
                Dim moved = TryCast(owner.GetProp("textpos" & index), XYZ)
                If moved IsNot Nothing Then Return moved
                Dim ln = DirectCast(owner.Curve, Line)
                Return ln.Origin + ln.Direction.Multiply((startPos + endPos) / 2)
            End Get
            Set(value As XYZ)
                owner.SetProp("textpos" & index, value)
            End Set
        End Property

        Public Sub ResetTextPosition()
            owner.SetProp("textpos" & index, Nothing)
        End Sub
    End Class

    Partial Public Class DimensionSegmentArray : Inherits ItemArray(Of DimensionSegment)
    End Class

    Partial Public Class FilledRegion
        Public Shared Function Create(document As Document, typeId As ElementId, viewId As ElementId, boundaries As IList(Of CurveLoop)) As FilledRegion
            Dim fr = document.AddElement(New FilledRegion() With {.CategoryId = New ElementId(BuiltInCategory.OST_FilledRegion), .TypeId = typeId, .OwnerViewIdValue = viewId})
            fr.SetProp("boundary", Loops.Format(boundaries))
            Return fr
        End Function
    End Class

    ' A model text's subcategory is kept in its bag ("subcategory").
    Partial Public Class ModelText
        Public Property Subcategory As Category
            Get
                Return Doc.Settings.Categories.ById(GetProp(Of ElementId)("subcategory", ElementId.InvalidElementId))
            End Get
            Set(value As Category)
                SetProp("subcategory", If(value Is Nothing, Nothing, value.Id))
            End Set
        End Property
    End Class

End Namespace

Namespace Autodesk.Revit.DB.Mechanical
    Partial Public Class SpaceTag
        Public ReadOnly Property Space As Space
            Get
                Return TryCast(Tagged, Space)
            End Get
        End Property
    End Class
End Namespace

Namespace Autodesk.Revit.Creation
    Partial Public Class DocumentCreation
        Public Function NewDimension(view As DB.View, line As DB.Line, references As DB.ReferenceArray) As DB.Dimension
            Return NewDimension(view, line, references, Nothing)
        End Function

        Public Function NewDimension(view As DB.View, line As DB.Line, references As DB.ReferenceArray, dimensionType As DB.DimensionType) As DB.Dimension
            Dim d = Doc.AddElement(New DB.Dimension() With {.CategoryId = New DB.ElementId(DB.BuiltInCategory.OST_Dimensions), .OwnerViewIdValue = view.Id,
                                   .LocationValue = New DB.LocationCurve(line), .TypeId = If(dimensionType Is Nothing, DB.ElementId.InvalidElementId, dimensionType.Id)})
            d.SetProp("refs", references.Select(Function(r) r.ElementId).ToList())
            If references.Any(Function(r) r.Geo <> "") Then d.SetProp("refgeo", String.Join(";", references.Select(Function(r) r.Geo)))
            Return d
        End Function
    End Class
End Namespace
