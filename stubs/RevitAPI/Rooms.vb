' Plain stand-in for the host API's rooms, areas and spaces (SpatialElement, Architecture.Room, Area, Mechanical.Space,
' Mechanical.Zone, AreaScheme), their boundaries (BoundarySegment, SpatialElementBoundaryOptions), plan circuits
' (PlanTopology, PlanCircuit), the room lookups of the document and the room factories of Document.Create, written
' from the plug-in's calls.
' Number and Name are the built-in parameters ROOM_NUMBER ("Number") and ROOM_NAME ("Name"); the level is the element's
' level. A boundary is kept in the bag ("boundary", text as in Loops below); Area and Perimeter come from it, else from
' the stored parameters named "Area" and "Perimeter". A level's bag may hold its empty plan circuits ("circuits":
' boundaries separated by "/"); placed rooms add theirs. Example model file lines:
'   Architecture.Room	id=10	cat=OST_Rooms	level=2	loc=P 5 5 0	p.ROOM_NUMBER@Number:s=101	p.ROOM_NAME@Name:s=Office
'       x.boundary:s=Line 0 0 0 10 0 0@5;Line 10 0 0 10 10 0;Line 10 10 0 0 10 0;Line 0 10 0 0 0 0
Namespace Autodesk.Revit.DB

    ' Loops of curves as text: loops separated by "|", curves by ";", each curve as its class and numbers
    ' ("Line x1 y1 z1 x2 y2 z2", as in a location), followed by "@<id>" of the element that bounds it.
    ' Plan geometry (area, point in loops) works on the curves projected onto XY.
    Friend Module Loops
        Friend Function Parse(text As String) As List(Of List(Of BoundarySegment))
            Dim result As New List(Of List(Of BoundarySegment))
            If String.IsNullOrWhiteSpace(text) Then Return result
            For Each loopText In text.Split("|"c)
                Dim segs As New List(Of BoundarySegment)
                For Each segText In loopText.Split(";"c)
                    If segText.Trim() = "" Then Continue For
                    Dim at = segText.IndexOf("@"c)
                    Dim id = If(at < 0, ElementId.InvalidElementId, New ElementId(CInt(segText.Substring(at + 1).Trim())))
                    segs.Add(New BoundarySegment(ModelFile.ParseCurve(If(at < 0, segText, segText.Substring(0, at))), id))
                Next
                If segs.Count > 0 Then result.Add(segs)
            Next
            Return result
        End Function

        Friend Function Format(loopList As IEnumerable(Of IEnumerable(Of Curve))) As String
            Return String.Join("|", loopList.Select(Function(l) String.Join(";", l.Select(AddressOf ModelFile.CurveText))))
        End Function

        Friend Function Format(segs As IEnumerable(Of IEnumerable(Of BoundarySegment))) As String
            Return String.Join("|", segs.Select(Function(l) String.Join(";", l.Select(Function(s) ModelFile.CurveText(s.GetCurve()) &
                If(s.ElementId = ElementId.InvalidElementId, "", "@" & s.ElementId.ToString())))))
        End Function

        ' A loop's corners in plan: the points of its curves' tessellation.
        Private Function Polygon(segs As IEnumerable(Of BoundarySegment)) As List(Of UV)
            Dim pts As New List(Of UV)
            For Each s In segs
                Dim p = s.GetCurve().Tessellate()
                pts.AddRange(p.Take(p.Count - 1).Select(Function(q) New UV(q.X, q.Y)))
            Next
            Return pts
        End Function

        ' The first loop is the outer one, the others are holes in it.
        Friend Function Area(segs As List(Of List(Of BoundarySegment))) As Double
            Return segs.Select(Function(l, i) Math.Abs(Geo.SignedArea(l.Select(Function(s) s.GetCurve()), XYZ.BasisZ)) * If(i = 0, 1, -1)).Sum()
        End Function

        Friend Function Perimeter(segs As List(Of List(Of BoundarySegment))) As Double
            Return segs.Sum(Function(l) l.Sum(Function(s) s.GetCurve().Length))
        End Function

        Friend Function Contains(segs As List(Of List(Of BoundarySegment)), p As XYZ) As Boolean
            Return Geo.InsidePolygons(p.X, p.Y, segs.Select(AddressOf Polygon))
        End Function

        ' A point inside the loops: the mean of the outer loop's corners when it is inside, else the middle of the
        ' first stretch inside the loops along the line through it parallel to X.
        Friend Function InsidePoint(segs As List(Of List(Of BoundarySegment))) As XYZ
            If segs.Count = 0 Then Return Nothing
            Dim outer = Polygon(segs(0))
            Dim c = New XYZ(outer.Average(Function(p) p.U), outer.Average(Function(p) p.V), segs(0)(0).GetCurve().GetEndPoint(0).Z)
            If Contains(segs, c) Then Return c
            Dim xs As New List(Of Double)
            For Each pts In segs.Select(AddressOf Polygon)
                For i = 0 To pts.Count - 1
                    Dim a = pts(i), b = pts((i + 1) Mod pts.Count)
                    If (a.V > c.Y) <> (b.V > c.Y) Then xs.Add((b.U - a.U) * (c.Y - a.V) / (b.V - a.V) + a.U)
                Next
            Next
            xs.Sort()
            For i = 0 To xs.Count - 2
                Dim m = New XYZ((xs(i) + xs(i + 1)) / 2, c.Y, c.Z)
                If Contains(segs, m) Then Return m
            Next
            Return Nothing
        End Function
    End Module

    Partial Public Class BoundarySegment
        Private ReadOnly curve As Curve

        Friend Sub New(curve As Curve, elementId As ElementId)
            Me.curve = curve
            Me.ElementId = elementId
        End Sub

        ' The element that bounds this segment (InvalidElementId for none).
        Public ReadOnly Property ElementId As ElementId

        ' Boundaries here are made of the host model's elements only.
        Public ReadOnly Property LinkElementId As ElementId
            Get
                Return ElementId.InvalidElementId
            End Get
        End Property

        Public Function GetCurve() As Curve
            Return curve
        End Function
    End Class

    ' The stored boundary is returned whichever location is asked for.
    Partial Public Class SpatialElementBoundaryOptions
        Public Property SpatialElementBoundaryLocation As SpatialElementBoundaryLocation = SpatialElementBoundaryLocation.Finish
        Public Property StoreFreeBoundaryFaces As Boolean
    End Class

    Partial Public Class SpatialElement
        Public Property Number As String
            Get
                Return ParamOr(BuiltInParameter.ROOM_NUMBER, "")
            End Get
            Set(value As String)
                SetParameter(BuiltInParameter.ROOM_NUMBER, StorageType.String, value)
            End Set
        End Property

        ' The ROOM_NAME parameter; the element's own name where it has none.
        Public Overrides Property Name As String
            Get
                Return ParamOr(BuiltInParameter.ROOM_NAME, ElementName)
            End Get
            Set(value As String)
                ElementName = value
                SetParameter(BuiltInParameter.ROOM_NAME, StorageType.String, value)
            End Set
        End Property

        Public ReadOnly Property Level As Level
            Get
                Return TryCast(Doc.GetElement(LevelIdValue), Level)
            End Get
        End Property

        Friend Property Boundary As List(Of List(Of BoundarySegment))
            Get
                Return Loops.Parse(GetProp(Of String)("boundary", ""))
            End Get
            Set(value As List(Of List(Of BoundarySegment)))
                SetProp("boundary", If(value Is Nothing OrElse value.Count = 0, Nothing, Loops.Format(value)))
            End Set
        End Property

        Public ReadOnly Property Area As Double
            Get
                Dim b = Boundary
                Return If(b.Count > 0, Loops.Area(b), StoredDouble("Area"))
            End Get
        End Property

        Public ReadOnly Property Perimeter As Double
            Get
                Dim b = Boundary
                Return If(b.Count > 0, Loops.Perimeter(b), StoredDouble("Perimeter"))
            End Get
        End Property

        Public Function GetBoundarySegments(options As SpatialElementBoundaryOptions) As IList(Of IList(Of BoundarySegment))
            Return Boundary.Select(Function(l) CType(l, IList(Of BoundarySegment))).ToList()
        End Function

        Friend Function StoredDouble(name As String) As Double
            Dim p = LookupParameter(name)
            Return If(p Is Nothing, 0.0, p.AsDouble())
        End Function

        ' In the given phase (ROOM_PHASE_ID or ROOM_PHASE), or in any phase when either side has none.
        Friend Function InPhase(phase As Phase) As Boolean
            If phase Is Nothing Then Return True
            Dim p = If(TryCast(ParamValue(BuiltInParameter.ROOM_PHASE_ID), ElementId), TryCast(ParamValue(BuiltInParameter.ROOM_PHASE), ElementId))
            Return p Is Nothing OrElse p = ElementId.InvalidElementId OrElse p = phase.Id
        End Function

        ' The band the element fills: from its level's elevation plus ROOM_LOWER_OFFSET up to ROOM_UPPER_OFFSET above
        ' the level (the room's box, solid and IsPointInRoom).
        Friend ReadOnly Property Bottom As Double
            Get
                Return If(Level Is Nothing, 0.0, Level.Elevation) + NumberOf(BuiltInParameter.ROOM_LOWER_OFFSET)
            End Get
        End Property

        Friend ReadOnly Property Height As Double
            Get
                Return NumberOf(BuiltInParameter.ROOM_UPPER_OFFSET) - NumberOf(BuiltInParameter.ROOM_LOWER_OFFSET)
            End Get
        End Property

        ' Inside the boundary in plan, and within the height above the base where the element has a height.
        Friend Overridable Function Holds(point As XYZ) As Boolean
            Return Loops.Contains(Boundary, point)
        End Function

        Friend Overrides Function BoundParameter(bip As BuiltInParameter) As Parameter
            Select Case bip
                Case BuiltInParameter.ROOM_NUMBER
                    Return MakeBound(bip, StorageType.String, Function() Number, Function(v)
                                                                                   Number = CStr(v)
                                                                                   Return True
                                                                               End Function)
                Case BuiltInParameter.ROOM_NAME
                    Return MakeBound(bip, StorageType.String, Function() Name, Function(v)
                                                                                 Name = CStr(v)
                                                                                 Return True
                                                                             End Function)
                Case BuiltInParameter.ROOM_LEVEL_ID
                    Return MakeBound(bip, StorageType.ElementId, Function() LevelIdValue, Nothing)
                Case BuiltInParameter.ROOM_UPPER_OFFSET, BuiltInParameter.ROOM_LOWER_OFFSET
                    ' Every room has its limit offsets (stored as 0 when first asked for) and its floor finish (empty).
                    Return SetParameter(bip, StorageType.Double, 0.0)
                Case BuiltInParameter.ROOM_FINISH_FLOOR
                    Return SetParameter(bip, StorageType.String, "")
                Case BuiltInParameter.ROOM_PHASE_ID, BuiltInParameter.ROOM_PHASE
                    ' The room's phase under either name, as the model file stores it.
                    Dim other = If(bip = BuiltInParameter.ROOM_PHASE, BuiltInParameter.ROOM_PHASE_ID, BuiltInParameter.ROOM_PHASE)
                    Return MakeBound(bip, StorageType.ElementId, Function() ParamOr(other, ElementId.InvalidElementId), Nothing)
            End Select
            Return MyBase.BoundParameter(bip)
        End Function
    End Class

End Namespace

Namespace Autodesk.Revit.DB.Architecture

    Partial Public Class Room
        Public ReadOnly Property UnboundedHeight As Double
            Get
                Return Height
            End Get
        End Property

        Public Function IsPointInRoom(point As XYZ) As Boolean
            Return Holds(point)
        End Function

        Friend Overrides Function Holds(point As XYZ) As Boolean
            If Not MyBase.Holds(point) Then Return False
            Dim h = Height
            If h <= 0 Then Return True
            Return point.Z >= Bottom - XYZ.Tolerance AndAlso point.Z < Bottom + h - XYZ.Tolerance
        End Function

        ' The room's solid (its outline raised through its height), as its geometry is built; empty when unplaced.
        Public ReadOnly Property ClosedShell As GeometryElement
            Get
                Return Geometry(Nothing)
            End Get
        End Property

        ' The room stays in the model without a place: no location and no boundary.
        Public Sub Unplace()
            LocationValue = Nothing
            Boundary = Nothing
        End Sub
    End Class

End Namespace

Namespace Autodesk.Revit.DB.Mechanical

    ' A space's zone is kept in its bag ("zone").
    Partial Public Class Space
        Public ReadOnly Property Zone As Zone
            Get
                Return TryCast(Doc.GetElement(GetProp(Of ElementId)("zone", ElementId.InvalidElementId)), Zone)
            End Get
        End Property
    End Class

End Namespace

Namespace Autodesk.Revit.DB

    Partial Public Class Area
        Public ReadOnly Property AreaScheme As AreaScheme
            Get
                Return TryCast(Doc.GetElement(TryCast(ParamValue(BuiltInParameter.AREA_SCHEME_ID), ElementId)), AreaScheme)
            End Get
        End Property
    End Class

    ' The closed regions of a level: its stored empty circuits (bag "circuits") and the boundaries of its placed rooms.
    Partial Public Class PlanTopology
        Private ReadOnly doc As Document
        Private ReadOnly level As Level
        Private ReadOnly phase As Phase

        Friend Sub New(doc As Document, level As Level, phase As Phase)
            Me.doc = doc
            Me.level = level
            Me.phase = phase
        End Sub

        Public ReadOnly Property Circuits As IList(Of PlanCircuit)
            Get
                Dim list As New List(Of PlanCircuit)
                For Each circuitText In level.GetProp(Of String)("circuits", "").Split("/"c)
                    Dim b = Loops.Parse(circuitText)
                    If b.Count > 0 Then list.Add(New PlanCircuit(Me, b))
                Next
                For Each r In Rooms()
                    Dim b = r.Boundary
                    Dim p = TryCast(r.Location, LocationPoint)
                    If b.Count = 0 OrElse list.Any(Function(c) Math.Abs(c.Area - Loops.Area(b)) < 0.000001 AndAlso p IsNot Nothing AndAlso Loops.Contains(c.Loops, p.Point)) Then Continue For
                    list.Add(New PlanCircuit(Me, b))
                Next
                Return list
            End Get
        End Property

        Friend ReadOnly Property LevelId As ElementId
            Get
                Return level.Id
            End Get
        End Property

        ' The placed rooms of the level (in the phase).
        Friend Function Rooms() As IEnumerable(Of Architecture.Room)
            Return doc.Elements.OfType(Of Architecture.Room)().Where(Function(r) r.LevelIdValue = level.Id AndAlso r.Location IsNot Nothing AndAlso r.InPhase(phase))
        End Function
    End Class

    Partial Public Class PlanCircuit
        Private ReadOnly topology As PlanTopology
        Friend ReadOnly Loops As List(Of List(Of BoundarySegment))

        Friend Sub New(topology As PlanTopology, loops As List(Of List(Of BoundarySegment)))
            Me.topology = topology
            Me.Loops = loops
        End Sub

        Friend ReadOnly Property LevelId As ElementId
            Get
                Return topology.LevelId
            End Get
        End Property

        Public ReadOnly Property Area As Double
            Get
                Return DB.Loops.Area(Loops)
            End Get
        End Property

        ' A placed room of the level has its location inside the circuit.
        Public ReadOnly Property IsRoomLocated As Boolean
            Get
                Return topology.Rooms().Any(Function(r) TypeOf r.Location Is LocationPoint AndAlso DB.Loops.Contains(Loops, DirectCast(r.Location, LocationPoint).Point))
            End Get
        End Property
    End Class

    Partial Public Class Document
        Public Function GetRoomAtPoint(point As XYZ) As Architecture.Room
            Return GetRoomAtPoint(point, Nothing)
        End Function

        Public Function GetRoomAtPoint(point As XYZ, phase As Phase) As Architecture.Room
            Return Elements.OfType(Of Architecture.Room)().FirstOrDefault(Function(r) r.InPhase(phase) AndAlso r.Holds(point))
        End Function

        Public Function GetSpaceAtPoint(point As XYZ) As Mechanical.Space
            Return GetSpaceAtPoint(point, Nothing)
        End Function

        Public Function GetSpaceAtPoint(point As XYZ, phase As Phase) As Mechanical.Space
            Return Elements.OfType(Of Mechanical.Space)().FirstOrDefault(Function(s) s.InPhase(phase) AndAlso s.Holds(point))
        End Function

        Public Function PlanTopology(level As Level) As PlanTopology
            Return New PlanTopology(Me, level, Nothing)
        End Function

        Public Function PlanTopology(level As Level, phase As Phase) As PlanTopology
            Return New PlanTopology(Me, level, phase)
        End Function
    End Class

    ' A host element, or an element of a linked model through its link instance.
    Partial Public Class LinkElementId
        Public ReadOnly Property LinkInstanceId As ElementId = ElementId.InvalidElementId
        Public ReadOnly Property LinkedElementId As ElementId = ElementId.InvalidElementId
        Public ReadOnly Property HostElementId As ElementId = ElementId.InvalidElementId

        Public Sub New(hostElementId As ElementId)
            Me.HostElementId = hostElementId
        End Sub

        Public Sub New(linkInstanceId As ElementId, linkedElementId As ElementId)
            Me.LinkInstanceId = linkInstanceId
            Me.LinkedElementId = linkedElementId
        End Sub
    End Class

End Namespace

Namespace Autodesk.Revit.Creation
    Partial Public Class DocumentCreation
        ' A new room of the level at the point, bounded by the plan circuit that holds the point (an empty one first).
        Public Function NewRoom(level As DB.Level, point As DB.UV) As DB.Architecture.Room
            Dim p As New DB.XYZ(point.U, point.V, level.Elevation)
            Dim holding = Doc.PlanTopology(level).Circuits.Where(Function(c) DB.Loops.Contains(c.Loops, p)).OrderBy(Function(c) c.IsRoomLocated).FirstOrDefault()
            Dim room = AddRoom(Nothing, level.Id)
            room.LocationValue = New DB.LocationPoint(p, 0)
            If holding IsNot Nothing Then room.Boundary = holding.Loops
            Return room
        End Function

        ' Places an unplaced room into the circuit.
        Public Function NewRoom(room As DB.Architecture.Room, circuit As DB.PlanCircuit) As DB.Architecture.Room
            room.LevelIdValue = circuit.LevelId
            room.Boundary = circuit.Loops
            Dim p = DB.Loops.InsidePoint(circuit.Loops)
            room.LocationValue = If(p Is Nothing, Nothing, New DB.LocationPoint(p, 0))
            Return room
        End Function

        ' That many unplaced rooms in the phase.
        Public Function NewRooms2(phase As DB.Phase, count As Integer) As ICollection(Of DB.ElementId)
            Dim ids As New List(Of DB.ElementId)
            For i = 1 To count
                ids.Add(AddRoom(phase, DB.ElementId.InvalidElementId).Id)
            Next
            Return ids
        End Function

        ' A new room gets the next whole number after the highest of the rooms' numbers, and the name "Room".
        Private Function AddRoom(phase As DB.Phase, levelId As DB.ElementId) As DB.Architecture.Room
            Dim n = 0
            For Each r In Doc.Elements.OfType(Of DB.Architecture.Room)()
                Dim k As Integer
                If Integer.TryParse(r.Number, k) Then n = Math.Max(n, k)
            Next
            Dim room = Doc.AddElement(New DB.Architecture.Room() With {.CategoryId = New DB.ElementId(DB.BuiltInCategory.OST_Rooms), .LevelIdValue = levelId})
            room.Number = (n + 1).ToString()
            room.Name = "Room"
            If phase IsNot Nothing Then room.SetParameter(DB.BuiltInParameter.ROOM_PHASE_ID, DB.StorageType.ElementId, phase.Id)
            Return room
        End Function

        ' A tag of the room (in the host or in a link) in the view, at the point on the room's level.
        Public Function NewRoomTag(roomId As DB.LinkElementId, point As DB.UV, viewId As DB.ElementId) As DB.RoomTag
            Dim local = roomId.LinkInstanceId = DB.ElementId.InvalidElementId
            Dim room = If(local, TryCast(Doc.GetElement(roomId.HostElementId), DB.Architecture.Room), Nothing)
            Dim z = If(room IsNot Nothing AndAlso room.Level IsNot Nothing, room.Level.Elevation, 0.0)
            Dim tag = Doc.AddElement(New DB.RoomTag() With {.CategoryId = New DB.ElementId(DB.BuiltInCategory.OST_MultiCategoryTags),
                                     .OwnerViewIdValue = viewId, .LocationValue = New DB.LocationPoint(New DB.XYZ(point.U, point.V, z), 0)})
            tag.SetProp("tagged", If(local, roomId.HostElementId, roomId.LinkedElementId))
            If Not local Then tag.SetProp("taggedlink", roomId.LinkInstanceId)
            Return tag
        End Function

        ' Room separation lines: model lines on the sketch plane, one a curve, of the room separation lines' category.
        Public Function NewRoomBoundaryLines(sketchPlane As DB.SketchPlane, curves As DB.CurveArray, view As DB.View) As DB.ModelCurveArray
            Dim result As New DB.ModelCurveArray()
            For Each c In curves
                Dim line = NewModelCurve(c, sketchPlane)
                line.CategoryId = New DB.ElementId(DB.BuiltInCategory.OST_RoomSeparationLines)
                result.Insert(line)
            Next
            Return result
        End Function

        Public Function NewAreaBoundaryLine(sketchPlane As DB.SketchPlane, curve As DB.Curve, view As DB.View) As DB.ModelCurve
            Dim line = NewModelCurve(curve, sketchPlane)
            line.SetProp("areaboundary", view.Id)
            Return line
        End Function
    End Class
End Namespace
