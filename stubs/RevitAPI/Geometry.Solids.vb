' Plain stand-in for the host API's solid geometry (GeometryObject, GeometryElement, GeometryInstance, Solid, Face,
' PlanarFace, CylindricalFace, Edge, Mesh, MeshTriangle and their arrays, Options, GeometryCreationUtilities), written
' from the plug-in's calls. A solid here is a prism: closed plan loops of lines and arcs extruded between two heights
' (faces: bottom, top, then one side face per curve, loop by loop). Faces know their surface, boundary loops, edges,
' reference and material, and compute for real.
Namespace Autodesk.Revit.DB

    Partial Public Class GeometryObject
        ' A moved copy (curves, solids, meshes, instances); what cannot move stays as it is.
        Friend Overridable Function TransformedBy(t As Transform) As GeometryObject
            Return Me
        End Function
    End Class

    Partial Public Class Options
        Public Property ComputeReferences As Boolean
        Public Property IncludeNonVisibleObjects As Boolean
        Public Property View As View
        Public Property DetailLevel As ViewDetailLevel
    End Class

    Partial Public Class GeometryElement
        Implements IEnumerable(Of GeometryObject)
        Friend ReadOnly Objects As New List(Of GeometryObject)

        Friend Sub New()
        End Sub

        Public Function GetTransformed(transform As Transform) As GeometryElement
            Dim g As New GeometryElement()
            g.Objects.AddRange(Objects.Select(Function(o) o.TransformedBy(transform)))
            Return g
        End Function

        Friend Overrides Function TransformedBy(t As Transform) As GeometryObject
            Return GetTransformed(t)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of GeometryObject) Implements IEnumerable(Of GeometryObject).GetEnumerator
            Return Objects.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Objects.GetEnumerator()
        End Function
    End Class

    ' A family instance's geometry: its symbol's geometry (in the symbol's coordinates) and where the instance puts it.
    Partial Public Class GeometryInstance
        Friend Symbol As GeometryElement
        Friend Placement As Autodesk.Revit.DB.Transform

        Friend Sub New(symbol As GeometryElement, placement As Autodesk.Revit.DB.Transform)
            Me.Symbol = symbol
            Me.Placement = placement
        End Sub

        Public ReadOnly Property Transform As Autodesk.Revit.DB.Transform
            Get
                Return New Autodesk.Revit.DB.Transform(Placement)
            End Get
        End Property

        Public ReadOnly Property SymbolGeometry As GeometryElement
            Get
                Return Symbol
            End Get
        End Property

        Public Function GetSymbolGeometry() As GeometryElement
            Return Symbol
        End Function

        Public Function GetSymbolGeometry(transform As Autodesk.Revit.DB.Transform) As GeometryElement
            Return Symbol.GetTransformed(transform)
        End Function

        Public Function GetInstanceGeometry() As GeometryElement
            Return Symbol.GetTransformed(Placement)
        End Function

        Public Function GetInstanceGeometry(transform As Autodesk.Revit.DB.Transform) As GeometryElement
            Return Symbol.GetTransformed(transform.Multiply(Placement))
        End Function

        Friend Overrides Function TransformedBy(t As Autodesk.Revit.DB.Transform) As GeometryObject
            Return New GeometryInstance(Symbol, t.Multiply(Placement))
        End Function
    End Class

    Partial Public Class Solid
        Friend FaceList As New List(Of Face)
        Friend VolumeValue As Double

        Friend Sub New()
        End Sub

        Public ReadOnly Property Faces As FaceArray
            Get
                Dim a As New FaceArray()
                a.Items.AddRange(FaceList)
                Return a
            End Get
        End Property

        ' Each edge once (faces share their edges).
        Public ReadOnly Property Edges As EdgeArray
            Get
                Dim a As New EdgeArray()
                a.Items.AddRange(FaceList.SelectMany(Function(f) f.LoopEdges.SelectMany(Function(l) l)).Distinct())
                Return a
            End Get
        End Property

        Public ReadOnly Property Volume As Double
            Get
                Return VolumeValue
            End Get
        End Property

        Friend Overrides Function TransformedBy(t As Transform) As GeometryObject
            Dim map As New Dictionary(Of Edge, Edge)
            Dim s As New Solid() With {.VolumeValue = VolumeValue * Math.Abs(t.Determinant)}
            s.FaceList.AddRange(FaceList.Select(Function(f) f.Transformed(t, map)))
            Return s
        End Function

        ' The prism of closed loops lying in one plane, extruded along the unit normal from height h0 to h1 above
        ' that plane. Nothing when the loops have no area or the heights are equal.
        Friend Shared Function Prism(loops As IEnumerable(Of IEnumerable(Of Curve)), normal As XYZ, h0 As Double, h1 As Double) As Solid
            Dim all = loops.Select(Function(l) l.ToList()).Where(Function(l) l.Count > 0).ToList()
            If all.Count = 0 OrElse Math.Abs(h1 - h0) < Tol Then Return Nothing
            Dim pl = Plane.CreateByNormalAndOrigin(normal, all(0)(0).GetEndPoint(0))
            Dim frame As New Transform() With {.Origin = pl.Origin, .BasisX = pl.XVec, .BasisY = pl.YVec, .BasisZ = pl.Normal}
            Dim toLocal = frame.Inverse
            ' Plan loops in the frame at height 0, outer loop (largest area) counter-clockwise, the others clockwise.
            Dim plan = all.Select(Function(l) LinesAndArcs(l.Select(Function(c) c.CreateTransformed(toLocal)).Select(
                                      Function(c) c.CreateTransformed(Transform.CreateTranslation(New XYZ(0, 0, -c.GetEndPoint(0).Z)))))).ToList()
            Dim areas = plan.Select(Function(l) SignedArea(l, XYZ.BasisZ)).ToList()
            Dim outer = areas.IndexOf(areas.OrderByDescending(Function(a) Math.Abs(a)).First())
            If Math.Abs(areas(outer)) < Tol Then Return Nothing
            For i = 0 To plan.Count - 1
                If (areas(i) > 0) <> (i = outer) Then
                    plan(i) = Enumerable.Reverse(plan(i)).Select(Function(c) c.CreateReversed()).ToList()
                    areas(i) = -areas(i)
                End If
            Next
            Dim lo = Math.Min(h0, h1), hi = Math.Max(h0, h1), h = hi - lo, net = Math.Abs(areas.Sum())
            Dim bottom As New PlanarFace(New XYZ(0, 0, lo), XYZ.BasisX, XYZ.BasisY.Negate(), XYZ.BasisZ.Negate()) With {.AreaValue = net}
            Dim top As New PlanarFace(New XYZ(0, 0, hi), XYZ.BasisX, XYZ.BasisY, XYZ.BasisZ) With {.AreaValue = net}
            Dim sides As New List(Of Face)
            For Each l In plan
                Dim b = l.Select(Function(c) c.CreateTransformed(Transform.CreateTranslation(New XYZ(0, 0, lo)))).ToList()
                Dim t = l.Select(Function(c) c.CreateTransformed(Transform.CreateTranslation(New XYZ(0, 0, hi)))).ToList()
                Dim eb = b.Select(Function(c) New Edge(c)).ToList(), et = t.Select(Function(c) New Edge(c)).ToList()
                Dim ev = b.Select(Function(c, j) New Edge(Line.CreateBound(c.GetEndPoint(0), t(j).GetEndPoint(0)))).ToList()
                bottom.LoopCurves.Add(Enumerable.Reverse(b).Select(Function(c) c.CreateReversed()).ToList())
                bottom.LoopEdges.Add(Enumerable.Reverse(eb).ToList())
                top.LoopCurves.Add(t)
                top.LoopEdges.Add(et)
                For j = 0 To b.Count - 1
                    Dim k = (j + 1) Mod b.Count, c = b(j)
                    Dim side As Face
                    Dim a = TryCast(c, Arc)
                    If a Is Nothing Then
                        Dim d = (c.GetEndPoint(1) - c.GetEndPoint(0)).Normalize()
                        side = New PlanarFace(c.GetEndPoint(0), d, XYZ.BasisZ, d.CrossProduct(XYZ.BasisZ)) With {.AreaValue = c.Length * h}
                    ElseIf a.Normal.Z > 0 Then
                        side = New CylindricalFace(New XYZ(a.C.X, a.C.Y, 0), XYZ.BasisZ, a.X, a.Y, a.R, a.A0, True) With {.AreaValue = c.Length * h}
                    Else
                        side = New CylindricalFace(New XYZ(a.C.X, a.C.Y, 0), XYZ.BasisZ, a.X, a.Y.Negate(), a.R, -a.A1, False) With {.AreaValue = c.Length * h}
                    End If
                    side.LoopCurves.Add(New List(Of Curve) From {c, ev(k).CurveValue, t(j).CreateReversed(), ev(j).CurveValue.CreateReversed()})
                    side.LoopEdges.Add(New List(Of Edge) From {eb(j), ev(k), et(j), ev(j)})
                    sides.Add(side)
                Next
            Next
            Dim s As New Solid() With {.VolumeValue = net * h}
            s.FaceList.Add(bottom)
            s.FaceList.Add(top)
            s.FaceList.AddRange(sides)
            Return DirectCast(s.TransformedBy(frame), Solid)
        End Function
    End Class

    ' A bounded piece of a surface. UV: the surface's own coordinates; the boundary loops run counter-clockwise seen
    ' against the normal (holes clockwise), as curves and as the edges that neighbouring faces share.
    Partial Public MustInherit Class Face
        Friend LoopCurves As New List(Of List(Of Curve))
        Friend LoopEdges As New List(Of List(Of Edge))
        Friend Ref As Reference
        Friend MaterialId As ElementId = ElementId.InvalidElementId
        Friend AreaValue As Double
        Private polygons As List(Of List(Of UV))

        Friend MustOverride Function PointAt(u As Double, v As Double) As XYZ
        Friend MustOverride Function NormalAt(u As Double, v As Double) As XYZ
        ' The UV of the surface point nearest to p.
        Friend MustOverride Function UVOf(p As XYZ) As UV
        ' Where the line origin + s * dir (unit dir) meets the surface, as the values of s.
        Friend MustOverride Function RayHits(origin As XYZ, dir As XYZ) As List(Of Double)
        ' The surface moved (no loops).
        Friend MustOverride Function Moved(t As Transform) As Face

        Friend Function InsideUV(uv As UV) As Boolean
            If polygons Is Nothing Then polygons = LoopCurves.Select(Function(l) l.SelectMany(Function(c) c.Tessellate().Take(c.Tessellate().Count - 1)).Select(AddressOf UVOf).ToList()).ToList()
            Return InsidePolygons(uv.U, uv.V, polygons) OrElse NearOutline(uv.U, uv.V, polygons, Tol * 10)
        End Function

        Friend Function OnSurface(p As XYZ) As Boolean
            Dim uv = UVOf(p)
            Return PointAt(uv.U, uv.V).DistanceTo(p) < Tol * 10
        End Function

        Public Function Evaluate(params As UV) As XYZ
            Return PointAt(params.U, params.V)
        End Function

        Public Function ComputeNormal(point As UV) As XYZ
            Return NormalAt(point.U, point.V)
        End Function

        ' Origin: the point; BasisX and BasisY: the derivatives along U and V; BasisZ: the normal.
        Public Function ComputeDerivatives(point As UV) As Transform
            Const h = 0.0001
            Dim u = point.U, v = point.V
            Return New Transform() With {.Origin = PointAt(u, v), .BasisX = (PointAt(u + h, v) - PointAt(u - h, v)).Divide(2 * h),
                                         .BasisY = (PointAt(u, v + h) - PointAt(u, v - h)).Divide(2 * h), .BasisZ = NormalAt(u, v)}
        End Function

        Public Function GetBoundingBox() As BoundingBoxUV
            Dim uvs = LoopCurves.SelectMany(Function(l) l).SelectMany(Function(c) c.Tessellate()).Select(AddressOf UVOf).ToList()
            Return New BoundingBoxUV(uvs.Min(Function(p) p.U), uvs.Min(Function(p) p.V), uvs.Max(Function(p) p.U), uvs.Max(Function(p) p.V))
        End Function

        ' The nearest surface point when it lies within the face, else Nothing.
        Public Function Project(point As XYZ) As IntersectionResult
            Dim uv = UVOf(point)
            If Not InsideUV(uv) Then Return Nothing
            Dim p = PointAt(uv.U, uv.V)
            Return New IntersectionResult(p, 0, p.DistanceTo(point)) With {.UVPoint = uv}
        End Function

        Public Function Intersect(curve As Curve) As SetComparisonResult
            Return Intersect(curve, Nothing)
        End Function

        ' A curve lying on the surface: Subset when all of it lies within the face, Overlap when part, else Disjoint.
        ' A curve crossing the surface: Overlap with the crossing points within the face, else Disjoint.
        Public Function Intersect(curve As Curve, ByRef results As IntersectionResultArray) As SetComparisonResult
            results = Nothing
            Dim samples = Enumerable.Range(0, 17).Select(Function(i) curve.Evaluate(i / 16, True)).ToList()
            If samples.All(AddressOf OnSurface) Then
                Dim inside = samples.Where(Function(p) InsideUV(UVOf(p))).Count()
                Return If(inside = samples.Count, SetComparisonResult.Subset, If(inside = 0, SetComparisonResult.Disjoint, SetComparisonResult.Overlap))
            End If
            Dim pts = curve.Tessellate()
            Dim found As New List(Of XYZ)
            For i = 0 To pts.Count - 2
                Dim d = pts(i + 1) - pts(i), len = d.GetLength()
                If len < Tol Then Continue For
                For Each s In RayHits(pts(i), d.Divide(len))
                    If s < -Tol OrElse s > len + Tol Then Continue For
                    Dim p = pts(i) + d.Multiply(s / len)
                    If InsideUV(UVOf(p)) AndAlso Not found.Any(Function(q) q.DistanceTo(p) < Tol * 10) Then found.Add(p)
                Next
            Next
            If found.Count = 0 Then Return SetComparisonResult.Disjoint
            results = New IntersectionResultArray()
            For Each p In found
                results.Append(New IntersectionResult(p, curve.Project(p).Parameter, 0) With {.UVPoint = UVOf(p)})
            Next
            Return SetComparisonResult.Overlap
        End Function

        Public ReadOnly Property EdgeLoops As EdgeArrayArray
            Get
                Dim a As New EdgeArrayArray()
                For Each l In LoopEdges
                    Dim e As New EdgeArray()
                    e.Items.AddRange(l)
                    a.Append(e)
                Next
                Return a
            End Get
        End Property

        Public Function GetEdgesAsCurveLoops() As IList(Of CurveLoop)
            Return LoopCurves.Select(Function(l) CurveLoop.Create(l)).ToList()
        End Function

        Public ReadOnly Property Area As Double
            Get
                Return AreaValue
            End Get
        End Property

        Public ReadOnly Property Reference As Reference
            Get
                Return Ref
            End Get
        End Property

        Public ReadOnly Property MaterialElementId As ElementId
            Get
                Return MaterialId
            End Get
        End Property

        ' Faces are never split into regions here.
        Public ReadOnly Property HasRegions As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Always an empty list in this stub, in keeping with HasRegions being false; in Revit, a
        ''' face that has been split into regions (for example by Split Face) returns those region
        ''' faces here.
        ''' </summary>
        Public Function GetRegions() As IList(Of Face)
            Return New List(Of Face)
        End Function

        Friend Function Transformed(t As Transform, edges As Dictionary(Of Edge, Edge)) As Face
            Dim f = Moved(t)
            f.LoopCurves = LoopCurves.Select(Function(l) l.Select(Function(c) c.CreateTransformed(t)).ToList()).ToList()
            f.LoopEdges = LoopEdges.Select(Function(l) l.Select(
                Function(e)
                    If Not edges.ContainsKey(e) Then edges(e) = New Edge(e.CurveValue.CreateTransformed(t))
                    Return edges(e)
                End Function).ToList()).ToList()
            f.Ref = Ref
            f.MaterialId = MaterialId
            f.AreaValue = AreaValue * t.Scale * t.Scale
            Return f
        End Function
    End Class

    ' UV: lengths along the X and Y directions from the origin.
    Partial Public Class PlanarFace
        Friend Org As XYZ, XV As XYZ, YV As XYZ, Nrm As XYZ

        Friend Sub New(origin As XYZ, xVec As XYZ, yVec As XYZ, normal As XYZ)
            Org = origin : XV = xVec : YV = yVec : Nrm = normal
        End Sub

        Public ReadOnly Property FaceNormal As XYZ
            Get
                Return Nrm
            End Get
        End Property

        Public ReadOnly Property Origin As XYZ
            Get
                Return Org
            End Get
        End Property

        Friend Overrides Function PointAt(u As Double, v As Double) As XYZ
            Return Org + XV.Multiply(u) + YV.Multiply(v)
        End Function

        Friend Overrides Function NormalAt(u As Double, v As Double) As XYZ
            Return Nrm
        End Function

        Friend Overrides Function UVOf(p As XYZ) As UV
            Return New UV((p - Org).DotProduct(XV), (p - Org).DotProduct(YV))
        End Function

        Friend Overrides Function RayHits(origin As XYZ, dir As XYZ) As List(Of Double)
            Dim dn = dir.DotProduct(Nrm)
            If Math.Abs(dn) < Tol * Tol Then Return New List(Of Double)
            Return New List(Of Double) From {(Org - origin).DotProduct(Nrm) / dn}
        End Function

        Friend Overrides Function Moved(t As Transform) As Face
            Return New PlanarFace(t.OfPoint(Org), t.OfVector(XV).Normalize(), t.OfVector(YV).Normalize(), t.OfVector(Nrm).Normalize())
        End Function
    End Class

    ' UV: the angle about the axis (from the X direction towards Y, starting at Lo) and the length along the axis.
    Partial Public Class CylindricalFace
        Friend Org As XYZ, Ax As XYZ, XD As XYZ, YD As XYZ, R As Double, Lo As Double, Outward As Boolean

        Friend Sub New(origin As XYZ, axis As XYZ, xDir As XYZ, yDir As XYZ, radius As Double, startAngle As Double, outward As Boolean)
            Org = origin : Ax = axis : XD = xDir : YD = yDir : R = radius : Lo = startAngle : Me.Outward = outward
        End Sub

        Public ReadOnly Property Axis As XYZ
            Get
                Return Ax
            End Get
        End Property

        Public ReadOnly Property Origin As XYZ
            Get
                Return Org
            End Get
        End Property

        Friend Overrides Function PointAt(u As Double, v As Double) As XYZ
            Return Org + XD.Multiply(R * Math.Cos(u)) + YD.Multiply(R * Math.Sin(u)) + Ax.Multiply(v)
        End Function

        Friend Overrides Function NormalAt(u As Double, v As Double) As XYZ
            Return (XD.Multiply(Math.Cos(u)) + YD.Multiply(Math.Sin(u))).Multiply(If(Outward, 1, -1))
        End Function

        Friend Overrides Function UVOf(p As XYZ) As UV
            Dim d = p - Org, a = Math.Atan2(d.DotProduct(YD), d.DotProduct(XD))
            While a < Lo - Tol
                a += 2 * Math.PI
            End While
            While a >= Lo + 2 * Math.PI - Tol
                a -= 2 * Math.PI
            End While
            Return New UV(a, d.DotProduct(Ax))
        End Function

        Friend Overrides Function RayHits(origin As XYZ, dir As XYZ) As List(Of Double)
            Dim w = origin - Org, wp = w - Ax.Multiply(w.DotProduct(Ax)), dp = dir - Ax.Multiply(dir.DotProduct(Ax))
            Dim a = dp.DotProduct(dp), b = 2 * wp.DotProduct(dp), c = wp.DotProduct(wp) - R * R, disc = b * b - 4 * a * c
            If a < Tol * Tol OrElse disc < 0 Then Return New List(Of Double)
            Return New List(Of Double) From {(-b - Math.Sqrt(disc)) / (2 * a), (-b + Math.Sqrt(disc)) / (2 * a)}
        End Function

        Friend Overrides Function Moved(t As Transform) As Face
            Return New CylindricalFace(t.OfPoint(Org), t.OfVector(Ax).Normalize(), t.OfVector(XD).Normalize(), t.OfVector(YD).Normalize(), R * t.Scale, Lo, Outward)
        End Function
    End Class

    Partial Public Class Edge
        Friend CurveValue As Curve

        Friend Sub New(curve As Curve)
            CurveValue = curve
        End Sub

        Public Function AsCurve() As Curve
            Return CurveValue
        End Function

        ' At a normalized parameter (0 = start, 1 = end).
        Public Function Evaluate(param As Double) As XYZ
            Return CurveValue.Evaluate(param, True)
        End Function

        Public Function Tessellate() As IList(Of XYZ)
            Return CurveValue.Tessellate()
        End Function
    End Class

    Partial Public Class EdgeArray : Inherits ItemArray(Of Edge)
    End Class

    Partial Public Class EdgeArrayArray : Inherits ItemArray(Of EdgeArray)
    End Class

    Partial Public Class FaceArray : Inherits ItemArray(Of Face)
    End Class

    ' Triangles over a list of vertices (a topography's surface).
    Partial Public Class Mesh
        Friend Verts As New List(Of XYZ)
        Friend Tris As New List(Of Integer())

        Friend Sub New()
        End Sub

        Public ReadOnly Property Vertices As IList(Of XYZ)
            Get
                Return New List(Of XYZ)(Verts)
            End Get
        End Property

        Public ReadOnly Property NumTriangles As Integer
            Get
                Return Tris.Count
            End Get
        End Property

        Public Function Triangle(index As Integer) As MeshTriangle
            Dim t = Tris(index)
            Return New MeshTriangle(Verts(t(0)), Verts(t(1)), Verts(t(2)))
        End Function

        Friend Overrides Function TransformedBy(t As Transform) As GeometryObject
            Return New Mesh() With {.Verts = Verts.Select(AddressOf t.OfPoint).ToList(), .Tris = Tris}
        End Function

        ' Delaunay triangulation of the points in plan (Bowyer-Watson); points repeated in plan count once.
        Friend Shared Function FromPoints(points As IEnumerable(Of XYZ)) As Mesh
            Dim m As New Mesh()
            For Each p In points
                If Not m.Verts.Any(Function(q) Math.Abs(q.X - p.X) < Tol AndAlso Math.Abs(q.Y - p.Y) < Tol) Then m.Verts.Add(p)
            Next
            Dim n = m.Verts.Count
            If n < 3 Then Return m
            Dim minX = m.Verts.Min(Function(p) p.X), minY = m.Verts.Min(Function(p) p.Y)
            Dim size = Math.Max(m.Verts.Max(Function(p) p.X) - minX, m.Verts.Max(Function(p) p.Y) - minY) + 1
            Dim pts = m.Verts.Concat({New XYZ(minX - 10 * size, minY - 10 * size, 0), New XYZ(minX + 30 * size, minY - 10 * size, 0),
                                      New XYZ(minX - 10 * size, minY + 30 * size, 0)}).ToList()
            Dim tris As New List(Of Integer()) From {New Integer() {n, n + 1, n + 2}}
            For i = 0 To n - 1
                Dim p = pts(i)
                Dim bad = tris.Where(Function(t) InCircle(pts(t(0)), pts(t(1)), pts(t(2)), p)).ToList()
                Dim edges = bad.SelectMany(Function(t) {({t(0), t(1)}), ({t(1), t(2)}), ({t(2), t(0)})}).ToList()
                Dim rim = edges.Where(Function(e) Not edges.Any(Function(f) f(0) = e(1) AndAlso f(1) = e(0))).ToList()
                tris.RemoveAll(Function(t) bad.Contains(t))
                tris.AddRange(rim.Select(Function(e) New Integer() {e(0), e(1), i}))
            Next
            m.Tris = tris.Where(Function(t) t.All(Function(k) k < n)).ToList()
            Return m
        End Function

        ' Whether d lies inside the circle through the counter-clockwise triangle a, b, c (in plan).
        Private Shared Function InCircle(a As XYZ, b As XYZ, c As XYZ, d As XYZ) As Boolean
            Dim ax = a.X - d.X, ay = a.Y - d.Y, bx = b.X - d.X, by = b.Y - d.Y, cx = c.X - d.X, cy = c.Y - d.Y
            Return (ax * ax + ay * ay) * (bx * cy - cx * by) - (bx * bx + by * by) * (ax * cy - cx * ay) + (cx * cx + cy * cy) * (ax * by - bx * ay) > 0
        End Function
    End Class

    Partial Public Class MeshTriangle
        Friend ReadOnly Corners As XYZ()

        Friend Sub New(a As XYZ, b As XYZ, c As XYZ)
            Corners = {a, b, c}
        End Sub

        Public Function Vertex(index As Integer) As XYZ
            Return Corners(index)
        End Function

        ' Where the line origin + s * dir meets the triangle (Moller-Trumbore), or Nothing.
        Friend Function RayHit(origin As XYZ, dir As XYZ) As Double?
            Dim e1 = Corners(1) - Corners(0), e2 = Corners(2) - Corners(0), p = dir.CrossProduct(e2), det = e1.DotProduct(p)
            If Math.Abs(det) < Tol * Tol Then Return Nothing
            Dim s = origin - Corners(0), u = s.DotProduct(p) / det, q = s.CrossProduct(e1), v = dir.DotProduct(q) / det
            If u < -Tol OrElse v < -Tol OrElse u + v > 1 + Tol Then Return Nothing
            Return e2.DotProduct(q) / det
        End Function
    End Class

    Partial Public NotInheritable Class GeometryCreationUtilities
        ' The loops (in one plane) extruded along the direction by the distance.
        Public Shared Function CreateExtrusionGeometry(profileLoops As IList(Of CurveLoop), extrusionDir As XYZ, extrusionDist As Double) As Solid
            If profileLoops.Count = 0 OrElse Math.Abs(extrusionDist) < Tol Then Throw New ArgumentException("The profile or the distance is empty.")
            Dim s = Solid.Prism(profileLoops.Select(Function(l) l.Curves.AsEnumerable()), extrusionDir.Normalize(), 0, extrusionDist)
            If s Is Nothing Then Throw New ArgumentException("The profile has no area.")
            Return s
        End Function
    End Class

End Namespace
