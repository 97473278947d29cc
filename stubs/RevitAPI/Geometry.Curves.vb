' Plain stand-in for the host API's curves (the Curve members, Line, Arc, Ellipse, HermiteSpline, NurbSpline), the curve
' collections (CurveLoop, CurveArray, CurveArrArray), Plane, intersection results and BoundingBoxUV, written from the
' plug-in's calls. They compute for real. A curve's raw parameter is the length from its start on a line, the angle
' from its X direction on arcs and ellipses, and the normalized parameter (0 to 1) on splines.
Namespace Autodesk.Revit.DB

    ' Tolerances and plane-polygon helpers that the geometry classes share.
    Friend Module Geo
        Friend Const Tol As Double = 0.000001

        ' Signed area of a closed loop of curves seen against the normal (positive when counter-clockwise).
        ' Lines and arcs are exact; other curves count by their tessellation.
        Friend Function SignedArea(curves As IEnumerable(Of Curve), normal As XYZ) As Double
            Dim sum = 0.0
            Dim origin As XYZ = Nothing
            For Each c In curves
                Dim pts = If(TypeOf c Is Arc, {c.GetEndPoint(0), c.GetEndPoint(1)}, c.Tessellate().ToArray())
                If origin Is Nothing Then origin = pts(0)
                For i = 0 To pts.Length - 2
                    sum += (pts(i) - origin).CrossProduct(pts(i + 1) - origin).DotProduct(normal) / 2
                Next
                Dim a = TryCast(c, Arc)
                If a IsNot Nothing Then
                    Dim d = a.A1 - a.A0
                    sum += Math.Sign(a.Normal.DotProduct(normal)) * a.R * a.R / 2 * (d - Math.Sin(d))
                End If
            Next
            Return sum
        End Function

        ' Even-odd test of a point against polygons given in the same 2D coordinates.
        Friend Function InsidePolygons(u As Double, v As Double, polygons As IEnumerable(Of List(Of UV))) As Boolean
            Dim inside = False
            For Each poly In polygons
                Dim j = poly.Count - 1
                For i = 0 To poly.Count - 1
                    Dim a = poly(i), b = poly(j)
                    If (a.V > v) <> (b.V > v) AndAlso u < (b.U - a.U) * (v - a.V) / (b.V - a.V) + a.U Then inside = Not inside
                    j = i
                Next
            Next
            Return inside
        End Function

        ' Distance from a point to a polygon's outline, for points on the boundary.
        Friend Function NearOutline(u As Double, v As Double, polygons As IEnumerable(Of List(Of UV)), tolerance As Double) As Boolean
            For Each poly In polygons
                For i = 0 To poly.Count - 1
                    Dim a = poly(i), b = poly((i + 1) Mod poly.Count)
                    Dim du = b.U - a.U, dv = b.V - a.V, l2 = du * du + dv * dv
                    Dim t = If(l2 = 0, 0, Math.Max(0, Math.Min(1, ((u - a.U) * du + (v - a.V) * dv) / l2)))
                    Dim eu = a.U + t * du - u, ev = a.V + t * dv - v
                    If eu * eu + ev * ev <= tolerance * tolerance Then Return True
                Next
            Next
            Return False
        End Function

        ' The curve moved to the right of its direction (seen against the normal) by distance d.
        Friend Function OffsetCurve(c As Curve, d As Double, normal As XYZ) As Curve
            Dim a = TryCast(c, Arc)
            If a IsNot Nothing Then
                Dim r = a.R + Math.Sign(a.Normal.DotProduct(normal)) * d
                If r <= Tol Then Throw New InvalidOperationException("The offset leaves no arc.")
                Return New Arc() With {.C = a.C, .X = a.X, .Y = a.Y, .R = r, .A0 = a.A0, .A1 = a.A1}
            End If
            Dim l = DirectCast(c, Line)
            Return l.CreateTransformed(Transform.CreateTranslation(l.Direction.CrossProduct(normal).Normalize().Multiply(d)))
        End Function

        ' Lines and arcs stay; other curves become the lines of their tessellation.
        Friend Function LinesAndArcs(curves As IEnumerable(Of Curve)) As List(Of Curve)
            Dim out As New List(Of Curve)
            For Each c In curves
                If TypeOf c Is Line OrElse TypeOf c Is Arc Then
                    out.Add(c)
                Else
                    Dim pts = c.Tessellate()
                    For i = 0 To pts.Count - 2
                        If pts(i).DistanceTo(pts(i + 1)) > Tol Then out.Add(Line.CreateBound(pts(i), pts(i + 1)))
                    Next
                End If
            Next
            Return out
        End Function

        ' Where two curves (lines or arcs in one plane, extended) meet, nearest to the point near.
        Friend Function Meet(a As Curve, b As Curve, normal As XYZ, near As XYZ) As XYZ
            Dim found As New List(Of XYZ)
            Dim la = TryCast(a, Line), lb = TryCast(b, Line)
            If la IsNot Nothing AndAlso lb IsNot Nothing Then
                Dim d1 = la.Direction, d2 = lb.Direction, n = d1.CrossProduct(d2)
                If n.GetLength() < Tol Then Return near
                Dim t = (lb.Start - la.Start).CrossProduct(d2).DotProduct(n) / n.DotProduct(n)
                Return la.Start + d1.Multiply(t)
            End If
            If la IsNot Nothing OrElse lb IsNot Nothing Then
                Dim l = If(la, lb), arc = DirectCast(If(la Is Nothing, a, b), Arc)
                Dim d = l.Direction, w = l.Start - arc.C
                Dim bq = d.DotProduct(w), cq = w.DotProduct(w) - arc.R * arc.R, disc = bq * bq - cq
                If disc < 0 Then Return near
                For Each s In {-bq - Math.Sqrt(disc), -bq + Math.Sqrt(disc)}
                    found.Add(l.Start + d.Multiply(s))
                Next
            Else
                Dim a1 = DirectCast(a, Arc), a2 = DirectCast(b, Arc)
                Dim cc = a2.C - a1.C, dist = cc.GetLength()
                If dist < Tol Then Return near
                Dim x = (a1.R * a1.R - a2.R * a2.R + dist * dist) / (2 * dist), h2 = a1.R * a1.R - x * x
                If h2 < 0 Then Return near
                Dim u = cc.Divide(dist), p = a1.C + u.Multiply(x), side = normal.CrossProduct(u).Normalize()
                found.Add(p + side.Multiply(Math.Sqrt(h2)))
                found.Add(p - side.Multiply(Math.Sqrt(h2)))
            End If
            Return found.OrderBy(Function(p) p.DistanceTo(near)).First()
        End Function

        ' The curve (line or arc) with new end points on the same line or circle.
        Friend Function Trimmed(c As Curve, p0 As XYZ, p1 As XYZ) As Curve
            Dim a = TryCast(c, Arc)
            If a Is Nothing Then Return Line.CreateBound(p0, p1)
            Dim t0 = a.AngleOf(p0), t1 = a.AngleOf(p1)
            While t1 <= t0 + Tol
                t1 += 2 * Math.PI
            End While
            Return New Arc() With {.C = a.C, .X = a.X, .Y = a.Y, .R = a.R, .A0 = t0, .A1 = t1}
        End Function
    End Module

    Partial Public MustInherit Class Curve
        Friend Ref As Reference   ' set on curves of an element's geometry

        Public ReadOnly Property Reference As Reference
            Get
                Return Ref
            End Get
        End Property

        Public Function CreateTransformed(transform As Transform) As Curve
            Dim c = Transformed(transform)
            c.Ref = Ref
            Return c
        End Function

        Friend Overrides Function TransformedBy(t As Transform) As GeometryObject
            Return CreateTransformed(t)
        End Function

        ' Raw parameters at the ends; the default suits splines.
        Friend Overridable ReadOnly Property RawStart As Double
            Get
                Return 0
            End Get
        End Property

        Friend Overridable ReadOnly Property RawEnd As Double
            Get
                Return 1
            End Get
        End Property

        Friend Function ToNormalized(raw As Double) As Double
            Return (raw - RawStart) / (RawEnd - RawStart)
        End Function

        Friend Function ToRaw(t As Double) As Double
            Return RawStart + t * (RawEnd - RawStart)
        End Function

        Public Function GetEndParameter(index As Integer) As Double
            Return If(index = 0, RawStart, RawEnd)
        End Function

        ' Bounds the curve between two raw parameters, in place.
        Public Sub MakeBound(startParameter As Double, endParameter As Double)
            ' Unlike the host API, which refuses to rebind a curve marked read-only (such as one
            ' taken from an element's geometry), this stub rebinds any curve in place, including
            ' curves that carry a Reference.
            Dim p0 = Evaluate(startParameter, False), p1 = Evaluate(endParameter, False)
            Bind(startParameter, endParameter, p0, p1)
            Bound = True
        End Sub

        Friend MustOverride Sub Bind(raw0 As Double, raw1 As Double, p0 As XYZ, p1 As XYZ)

        Public Function CreateReversed() As Curve
            Return Reversed()
        End Function

        Friend MustOverride Function Reversed() As Curve

        ' Point count of Tessellate (at least 2).
        Friend Overridable ReadOnly Property TessellationCount As Integer
            Get
                Return 33
            End Get
        End Property

        Public Function Tessellate() As IList(Of XYZ)
            ' Here the point count is fixed by curve type, not chosen from a tolerance as in the
            ' host API: two for a line, one per 5 degrees of sweep plus one for arcs and ellipses,
            ' and eight per control point plus one for splines. For example, an arc of pi radians
            ' gives 37 points.
            Dim n = TessellationCount
            Dim pts As New List(Of XYZ)
            For i = 0 To n - 1
                pts.Add(PointAt(i / (n - 1)))
            Next
            Return pts
        End Function

        ' Origin: the point; BasisX and BasisY: first and second derivative by the raw parameter (BasisZ zero).
        Public Function ComputeDerivatives(parameter As Double, normalized As Boolean) As Transform
            ' This stub estimates the derivatives by central differences, with a step of 0.0001 of
            ' the normalized range, rather than computing them exactly as the host API does. On a
            ' bound curve the sampling centre is clamped into [h, 1 - h], so at an end the
            ' derivatives are those just inside it.
            Dim t = If(normalized, parameter, ToNormalized(parameter))
            Const h = 0.0001
            Dim c = If(Bound, Math.Min(Math.Max(t, h), 1 - h), t)
            Dim s = RawEnd - RawStart
            Dim pm = PointAt(c - h), p0 = PointAt(c), pp = PointAt(c + h)
            Return New Transform() With {.Origin = PointAt(t), .BasisX = (pp - pm).Divide(2 * h * s),
                                         .BasisY = (pp - p0.Multiply(2) + pm).Divide(h * h * s * s), .BasisZ = XYZ.Zero}
        End Function

        ' Nearest point of the curve: coarse samples, then a ternary search around the best one.
        Public Overridable Function Project(point As XYZ) As IntersectionResult
            ' This stub finds the nearest point from 65 samples followed by 60 ternary-search
            ' steps, so the result is approximate, whereas the host API projects exactly.
            Const n = 64
            Dim best = 0, bestD = Double.MaxValue
            For i = 0 To n
                Dim d = PointAt(i / n).DistanceTo(point)
                If d < bestD Then bestD = d : best = i
            Next
            Dim lo = Math.Max(0, best - 1) / n, hi = Math.Min(n, best + 1) / n
            For k = 1 To 60
                Dim m1 = lo + (hi - lo) / 3, m2 = hi - (hi - lo) / 3
                If PointAt(m1).DistanceTo(point) <= PointAt(m2).DistanceTo(point) Then hi = m2 Else lo = m1
            Next
            Dim t = (lo + hi) / 2, p = PointAt(t)
            Return New IntersectionResult(p, ToRaw(t), p.DistanceTo(point))
        End Function

        Public Function Intersect(curve As Curve) As SetComparisonResult
            Return Intersect(curve, Nothing)
        End Function

        ' Crossing points of the two curves (from their tessellations, each refined by projecting onto both curves).
        ' Overlap when they cross, Disjoint when not; the results are Nothing when there is no crossing.
        Public Overridable Function Intersect(curve As Curve, ByRef resultArray As IntersectionResultArray) As SetComparisonResult
            resultArray = Nothing
            Dim a = Tessellate(), b = curve.Tessellate()
            Dim found As New List(Of XYZ)
            For i = 0 To a.Count - 2
                For j = 0 To b.Count - 2
                    Dim p = Line.ClosestOnSegments(a(i), a(i + 1), b(j), b(j + 1))
                    If p Is Nothing Then Continue For
                    For k = 1 To 20
                        p = curve.Project(Project(p).XYZPoint).XYZPoint
                    Next
                    If Project(p).Distance < Tol * 10 AndAlso Not found.Any(Function(q) q.DistanceTo(p) < Tol * 10) Then found.Add(p)
                Next
            Next
            If found.Count = 0 Then Return SetComparisonResult.Disjoint
            resultArray = New IntersectionResultArray()
            For Each p In found
                resultArray.Append(New IntersectionResult(p, Project(p).Parameter, 0) With {.UVPoint = New UV(Project(p).Parameter, curve.Project(p).Parameter)})
            Next
            Return SetComparisonResult.Overlap
        End Function
    End Class

    Partial Public Class Line
        Public Shadows Function CreateTransformed(transform As Transform) As Line
            Return DirectCast(MyBase.CreateTransformed(transform), Line)
        End Function

        Friend Overrides ReadOnly Property RawEnd As Double
            Get
                Return If(Bound, Length, 1.0)
            End Get
        End Property

        Friend Overrides ReadOnly Property TessellationCount As Integer
            Get
                Return 2
            End Get
        End Property

        Friend Overrides Sub Bind(raw0 As Double, raw1 As Double, p0 As XYZ, p1 As XYZ)
            Start = p0 : [End] = p1
        End Sub

        Friend Overrides Function Reversed() As Curve
            Return New Line() With {.Start = [End], .[End] = Start, .Bound = Bound}
        End Function

        Public Overrides Function Project(point As XYZ) As IntersectionResult
            Dim d = [End] - Start
            Dim t = (point - Start).DotProduct(d) / d.DotProduct(d)
            If Bound Then t = Math.Max(0, Math.Min(1, t))
            Dim p = PointAt(t)
            Return New IntersectionResult(p, ToRaw(t), p.DistanceTo(point))
        End Function

        ' Nearest point of two segments when they come within the tolerance, else Nothing.
        Friend Shared Function ClosestOnSegments(a0 As XYZ, a1 As XYZ, b0 As XYZ, b1 As XYZ) As XYZ
            Dim u = a1 - a0, v = b1 - b0, w = a0 - b0
            Dim aa = u.DotProduct(u), bb = u.DotProduct(v), cc = v.DotProduct(v), dd = u.DotProduct(w), ee = v.DotProduct(w)
            Dim den = aa * cc - bb * bb, s, t As Double
            If den < Tol * Tol Then
                s = 0 : t = If(cc > 0, ee / cc, 0)
            Else
                s = (bb * ee - cc * dd) / den : t = (aa * ee - bb * dd) / den
            End If
            s = Math.Max(0, Math.Min(1, s)) : t = Math.Max(0, Math.Min(1, t))
            Dim p = a0 + u.Multiply(s), q = b0 + v.Multiply(t)
            Return If(p.DistanceTo(q) < Math.Max(Tol, 0.02 * Math.Sqrt(Math.Max(aa, cc))), p, Nothing)
        End Function

        ' Two lines: a crossing point (Overlap); on one line: Equal, Subset (this lies in the other), Superset or
        ' Overlap (sharing part); else Disjoint. Other curves: see Curve.Intersect.
        Public Overrides Function Intersect(curve As Curve, ByRef resultArray As IntersectionResultArray) As SetComparisonResult
            Dim other = TryCast(curve, Line)
            If other Is Nothing Then Return MyBase.Intersect(curve, resultArray)
            resultArray = Nothing
            Dim d1 = [End] - Start, d2 = other.[End] - other.Start, n = d1.CrossProduct(d2), w = other.Start - Start
            Dim hits As New List(Of XYZ)
            Dim result = SetComparisonResult.Disjoint
            If n.GetLength() < Tol * d1.GetLength() * d2.GetLength() Then
                If w.CrossProduct(d1).GetLength() > Tol * d1.GetLength() Then Return SetComparisonResult.Disjoint
                ' On one line: compare the parameter ranges along this line (0..1 over Start..End).
                Dim s0 = w.DotProduct(d1) / d1.DotProduct(d1), s1 = (other.[End] - Start).DotProduct(d1) / d1.DotProduct(d1)
                Dim lo = Math.Min(s0, s1), hi = Math.Max(s0, s1), e = Tol / d1.GetLength()
                If Not Bound AndAlso Not other.Bound Then Return SetComparisonResult.Equal
                If Not Bound Then Return SetComparisonResult.Superset
                If Not other.Bound Then Return SetComparisonResult.Subset
                If hi < -e OrElse lo > 1 + e Then Return SetComparisonResult.Disjoint
                If Math.Abs(lo) <= e AndAlso Math.Abs(hi - 1) <= e Then
                    result = SetComparisonResult.Equal
                ElseIf lo <= e AndAlso hi >= 1 - e Then
                    result = SetComparisonResult.Subset
                ElseIf lo >= -e AndAlso hi <= 1 + e Then
                    result = SetComparisonResult.Superset
                Else
                    result = SetComparisonResult.Overlap
                End If
                hits.Add(PointAt(Math.Max(0, lo)))
                If Math.Min(1, hi) - Math.Max(0, lo) > e Then hits.Add(PointAt(Math.Min(1, hi)))
            Else
                If Math.Abs(w.DotProduct(n)) / n.GetLength() > Tol Then Return SetComparisonResult.Disjoint
                Dim t1 = w.CrossProduct(d2).DotProduct(n) / n.DotProduct(n), t2 = w.CrossProduct(d1).DotProduct(n) / n.DotProduct(n)
                Dim e1 = Tol / d1.GetLength(), e2 = Tol / d2.GetLength()
                If Bound AndAlso (t1 < -e1 OrElse t1 > 1 + e1) Then Return SetComparisonResult.Disjoint
                If other.Bound AndAlso (t2 < -e2 OrElse t2 > 1 + e2) Then Return SetComparisonResult.Disjoint
                hits.Add(PointAt(t1))
                result = SetComparisonResult.Overlap
            End If
            resultArray = New IntersectionResultArray()
            For Each p In hits
                Dim u = Project(p).Parameter, v = other.Project(p).Parameter
                resultArray.Append(New IntersectionResult(p, u, 0) With {.UVPoint = New UV(u, v)})
            Next
            Return result
        End Function
    End Class

    ' An arc: center, unit X and Y directions (its plane; the normal is X x Y), radius, and the angles A0 < A1.
    Partial Public Class Arc : Inherits Curve
        Friend C As XYZ = XYZ.Zero, X As XYZ = XYZ.BasisX, Y As XYZ = XYZ.BasisY
        Friend R As Double = 1, A0 As Double, A1 As Double = Math.PI

        Friend Sub New()
        End Sub

        ' The arc from end0 through pointOnArc to end1.
        Public Shared Function Create(end0 As XYZ, end1 As XYZ, pointOnArc As XYZ) As Arc
            Dim ab = end1 - end0, ac = pointOnArc - end0, n = ab.CrossProduct(ac)
            If n.GetLength() < Tol * Math.Max(1, ab.GetLength() * ac.GetLength()) Then Throw New ArgumentException("The points are on one line.")
            Dim center = end0 + (n.CrossProduct(ab).Multiply(ac.DotProduct(ac)) + ac.CrossProduct(n).Multiply(ab.DotProduct(ab))).Divide(2 * n.DotProduct(n))
            Dim normal = (pointOnArc - end0).CrossProduct(end1 - pointOnArc).Normalize()
            Dim a As New Arc() With {.C = center, .R = end0.DistanceTo(center), .X = (end0 - center).Normalize()}
            a.Y = normal.CrossProduct(a.X)
            a.A1 = a.AngleOf(end1)
            If a.A1 <= Tol Then a.A1 += 2 * Math.PI
            Return a
        End Function

        ' Angle of a point's direction from the center, in [0, 2 pi).
        Friend Function AngleOf(p As XYZ) As Double
            Dim v = p - C, t = Math.Atan2(v.DotProduct(Y), v.DotProduct(X))
            Return If(t < 0, t + 2 * Math.PI, t)
        End Function

        Public ReadOnly Property Center As XYZ
            Get
                Return C
            End Get
        End Property

        Public ReadOnly Property Radius As Double
            Get
                Return R
            End Get
        End Property

        Public ReadOnly Property XDirection As XYZ
            Get
                Return X
            End Get
        End Property

        Public ReadOnly Property YDirection As XYZ
            Get
                Return Y
            End Get
        End Property

        Public ReadOnly Property Normal As XYZ
            Get
                Return X.CrossProduct(Y)
            End Get
        End Property

        Friend Overrides Function PointAt(t As Double) As XYZ
            Dim a = A0 + t * (A1 - A0)
            Return C + X.Multiply(R * Math.Cos(a)) + Y.Multiply(R * Math.Sin(a))
        End Function

        Public Overrides ReadOnly Property Length As Double
            Get
                Return R * (A1 - A0)
            End Get
        End Property

        Friend Overrides ReadOnly Property RawStart As Double
            Get
                Return A0
            End Get
        End Property

        Friend Overrides ReadOnly Property RawEnd As Double
            Get
                Return A1
            End Get
        End Property

        Friend Overrides ReadOnly Property TessellationCount As Integer
            Get
                Return Math.Max(2, CInt(Math.Ceiling((A1 - A0) / (Math.PI / 36))) + 1)
            End Get
        End Property

        Friend Overrides Sub Bind(raw0 As Double, raw1 As Double, p0 As XYZ, p1 As XYZ)
            A0 = raw0 : A1 = raw1
        End Sub

        ' Same points with Y mirrored: the angles run from -A1 to -A0.
        Friend Overrides Function Reversed() As Curve
            Return New Arc() With {.C = C, .X = X, .Y = Y.Negate(), .R = R, .A0 = -A1, .A1 = -A0, .Bound = Bound}
        End Function

        Friend Overrides Function Transformed(transform As Transform) As Curve
            Return New Arc() With {.C = transform.OfPoint(C), .X = transform.OfVector(X).Normalize(), .Y = transform.OfVector(Y).Normalize(),
                                   .R = R * transform.Scale, .A0 = A0, .A1 = A1, .Bound = Bound}
        End Function

        Friend Overrides Function Numbers() As Double()
            Return {C.X, C.Y, C.Z, X.X, X.Y, X.Z, Y.X, Y.Y, Y.Z, R, A0, A1}
        End Function

        Friend Overrides Sub SetNumbers(n As Double())
            C = New XYZ(n(0), n(1), n(2)) : X = New XYZ(n(3), n(4), n(5)) : Y = New XYZ(n(6), n(7), n(8))
            R = n(9) : A0 = n(10) : A1 = n(11)
        End Sub
    End Class

    ' An ellipse (arc): center, unit X and Y directions, the two radii and the angles A0 < A1.
    Partial Public Class Ellipse : Inherits Curve
        Friend C As XYZ = XYZ.Zero, X As XYZ = XYZ.BasisX, Y As XYZ = XYZ.BasisY
        Friend RX As Double = 1, RY As Double = 1, A0 As Double, A1 As Double = 2 * Math.PI

        Friend Sub New()
        End Sub

        Public Shared Function CreateCurve(center As XYZ, radiusX As Double, radiusY As Double, xDirection As XYZ, yDirection As XYZ,
                                           startParameter As Double, endParameter As Double) As Ellipse
            If radiusX <= 0 OrElse radiusY <= 0 OrElse endParameter <= startParameter Then Throw New ArgumentException("The radii or parameters are out of range.")
            Return New Ellipse() With {.C = center, .RX = radiusX, .RY = radiusY, .X = xDirection.Normalize(), .Y = yDirection.Normalize(),
                                       .A0 = startParameter, .A1 = endParameter}
        End Function

        Public ReadOnly Property Center As XYZ
            Get
                Return C
            End Get
        End Property

        Public ReadOnly Property RadiusX As Double
            Get
                Return RX
            End Get
        End Property

        Public ReadOnly Property RadiusY As Double
            Get
                Return RY
            End Get
        End Property

        Public ReadOnly Property XDirection As XYZ
            Get
                Return X
            End Get
        End Property

        Public ReadOnly Property YDirection As XYZ
            Get
                Return Y
            End Get
        End Property

        Friend Overrides Function PointAt(t As Double) As XYZ
            Dim a = A0 + t * (A1 - A0)
            Return C + X.Multiply(RX * Math.Cos(a)) + Y.Multiply(RY * Math.Sin(a))
        End Function

        Public Overrides ReadOnly Property Length As Double
            Get
                ' This stub measures the ellipse along 512 chords, so the result falls slightly
                ' short of the exact length that the host API gives.
                Return PolylineLength(Me, 512)
            End Get
        End Property

        Friend Overrides ReadOnly Property RawStart As Double
            Get
                Return A0
            End Get
        End Property

        Friend Overrides ReadOnly Property RawEnd As Double
            Get
                Return A1
            End Get
        End Property

        Friend Overrides ReadOnly Property TessellationCount As Integer
            Get
                Return Math.Max(2, CInt(Math.Ceiling((A1 - A0) / (Math.PI / 36))) + 1)
            End Get
        End Property

        Friend Overrides Sub Bind(raw0 As Double, raw1 As Double, p0 As XYZ, p1 As XYZ)
            A0 = raw0 : A1 = raw1
        End Sub

        Friend Overrides Function Reversed() As Curve
            Return New Ellipse() With {.C = C, .X = X, .Y = Y.Negate(), .RX = RX, .RY = RY, .A0 = -A1, .A1 = -A0, .Bound = Bound}
        End Function

        Friend Overrides Function Transformed(transform As Transform) As Curve
            Return New Ellipse() With {.C = transform.OfPoint(C), .X = transform.OfVector(X).Normalize(), .Y = transform.OfVector(Y).Normalize(),
                                       .RX = RX * transform.Scale, .RY = RY * transform.Scale, .A0 = A0, .A1 = A1, .Bound = Bound}
        End Function

        Friend Overrides Function Numbers() As Double()
            Return {C.X, C.Y, C.Z, X.X, X.Y, X.Z, Y.X, Y.Y, Y.Z, RX, RY, A0, A1}
        End Function

        Friend Overrides Sub SetNumbers(n As Double())
            C = New XYZ(n(0), n(1), n(2)) : X = New XYZ(n(3), n(4), n(5)) : Y = New XYZ(n(6), n(7), n(8))
            RX = n(9) : RY = n(10) : A0 = n(11) : A1 = n(12)
        End Sub
    End Class

    ' What the two splines share: their points, a length from a fine polyline, and point lists in the model file.
    Friend Module SplineParts
        Friend Function PolylineLength(c As Curve, n As Integer) As Double
            Dim sum = 0.0, prev = c.PointAt(0)
            For i = 1 To n
                Dim p = c.PointAt(i / n)
                sum += prev.DistanceTo(p)
                prev = p
            Next
            Return sum
        End Function

        ' The spline's points between two (normalized) parameters, as many as it had: MakeBound on a spline.
        Friend Function Resampled(c As Curve, count As Integer, t0 As Double, t1 As Double) As List(Of XYZ)
            Dim n = Math.Max(count, 2)
            Return Enumerable.Range(0, n).Select(Function(i) c.PointAt(t0 + (t1 - t0) * i / (n - 1))).ToList()
        End Function

        Friend Function Flat(pts As IEnumerable(Of XYZ)) As IEnumerable(Of Double)
            Return pts.SelectMany(Function(p) {p.X, p.Y, p.Z})
        End Function

        Friend Function Points(n As IList(Of Double), from As Integer) As List(Of XYZ)
            Dim pts As New List(Of XYZ)
            For i = from To n.Count - 3 Step 3
                pts.Add(New XYZ(n(i), n(i + 1), n(i + 2)))
            Next
            Return pts
        End Function
    End Module

    ' A cubic Hermite spline through its points, with tangents from the neighbouring points; periodic closes it.
    Partial Public Class HermiteSpline : Inherits Curve
        Friend Pts As New List(Of XYZ)
        Friend Periodic As Boolean

        Friend Sub New()
        End Sub

        Public Shared Function Create(controlPoints As IList(Of XYZ), periodic As Boolean) As HermiteSpline
            If controlPoints.Count < 2 Then Throw New ArgumentException("A spline needs two points.")
            Return New HermiteSpline() With {.Pts = controlPoints.ToList(), .Periodic = periodic}
        End Function

        Public ReadOnly Property ControlPoints As IList(Of XYZ)
            Get
                Return New List(Of XYZ)(Pts)
            End Get
        End Property

        Private Function P(i As Integer) As XYZ
            Dim n = Pts.Count
            Return Pts(If(Periodic, ((i Mod n) + n) Mod n, Math.Max(0, Math.Min(n - 1, i))))
        End Function

        Private Function Tangent(i As Integer) As XYZ
            If Not Periodic AndAlso i = 0 Then Return P(1) - P(0)
            If Not Periodic AndAlso i = Pts.Count - 1 Then Return P(i) - P(i - 1)
            Return (P(i + 1) - P(i - 1)).Divide(2)
        End Function

        Friend Overrides Function PointAt(t As Double) As XYZ
            Dim m = If(Periodic, Pts.Count, Pts.Count - 1)
            Dim s = Math.Max(0, Math.Min(1, t)) * m, i = Math.Min(CInt(Math.Floor(s)), m - 1), u = s - i
            Dim u2 = u * u, u3 = u2 * u
            Return P(i).Multiply(2 * u3 - 3 * u2 + 1) + Tangent(i).Multiply(u3 - 2 * u2 + u) +
                   P(i + 1).Multiply(-2 * u3 + 3 * u2) + Tangent(i + 1).Multiply(u3 - u2)
        End Function

        Public Overrides ReadOnly Property Length As Double
            Get
                Return PolylineLength(Me, 16 * Pts.Count)
            End Get
        End Property

        Friend Overrides ReadOnly Property TessellationCount As Integer
            Get
                Return 8 * Pts.Count + 1
            End Get
        End Property

        Friend Overrides Sub Bind(raw0 As Double, raw1 As Double, p0 As XYZ, p1 As XYZ)
            Pts = Resampled(Me, Pts.Count, raw0, raw1)
        End Sub

        Friend Overrides Function Reversed() As Curve
            Return New HermiteSpline() With {.Pts = Enumerable.Reverse(Pts).ToList(), .Periodic = Periodic, .Bound = Bound}
        End Function

        Friend Overrides Function Transformed(transform As Transform) As Curve
            Return New HermiteSpline() With {.Pts = Pts.Select(AddressOf transform.OfPoint).ToList(), .Periodic = Periodic, .Bound = Bound}
        End Function

        Friend Overrides Function Numbers() As Double()
            Return {If(Periodic, 1.0, 0.0)}.Concat(Flat(Pts)).ToArray()
        End Function

        Friend Overrides Sub SetNumbers(n As Double())
            Periodic = n(0) <> 0
            Pts = SplineParts.Points(n, 1)
        End Sub
    End Class

    ' A clamped B-spline of degree 3 (less with fewer points) on uniform knots, all weights 1.
    Partial Public Class NurbSpline : Inherits Curve
        Friend Pts As New List(Of XYZ)

        Friend Sub New()
        End Sub

        Public ReadOnly Property CtrlPoints As IList(Of XYZ)
            Get
                Return New List(Of XYZ)(Pts)
            End Get
        End Property

        Private Function Knot(i As Integer, deg As Integer) As Double
            Dim n = Pts.Count
            Return If(i <= deg, 0, If(i >= n, 1, (i - deg) / (n - deg)))
        End Function

        ' De Boor's algorithm.
        Friend Overrides Function PointAt(t As Double) As XYZ
            Dim n = Pts.Count, deg = Math.Min(3, n - 1)
            t = Math.Max(0, Math.Min(1, t))
            Dim k = deg
            While k < n - 1 AndAlso Knot(k + 1, deg) <= t
                k += 1
            End While
            Dim d = Enumerable.Range(0, deg + 1).Select(Function(j) Pts(j + k - deg)).ToArray()
            For r = 1 To deg
                For j = deg To r Step -1
                    Dim lo = Knot(j + k - deg, deg), hi = Knot(j + 1 + k - r, deg)
                    Dim a = If(hi = lo, 0, (t - lo) / (hi - lo))
                    d(j) = d(j - 1).Multiply(1 - a) + d(j).Multiply(a)
                Next
            Next
            Return d(deg)
        End Function

        Public Overrides ReadOnly Property Length As Double
            Get
                Return PolylineLength(Me, 16 * Pts.Count)
            End Get
        End Property

        Friend Overrides ReadOnly Property TessellationCount As Integer
            Get
                Return 8 * Pts.Count + 1
            End Get
        End Property

        Friend Overrides Sub Bind(raw0 As Double, raw1 As Double, p0 As XYZ, p1 As XYZ)
            Pts = Resampled(Me, Pts.Count, raw0, raw1)
        End Sub

        Friend Overrides Function Reversed() As Curve
            Return New NurbSpline() With {.Pts = Enumerable.Reverse(Pts).ToList(), .Bound = Bound}
        End Function

        Friend Overrides Function Transformed(transform As Transform) As Curve
            Return New NurbSpline() With {.Pts = Pts.Select(AddressOf transform.OfPoint).ToList(), .Bound = Bound}
        End Function

        Friend Overrides Function Numbers() As Double()
            Return Flat(Pts).ToArray()
        End Function

        Friend Overrides Sub SetNumbers(n As Double())
            Pts = SplineParts.Points(n, 0)
        End Sub
    End Class

    Partial Public Class IntersectionResult
        Public ReadOnly Property XYZPoint As XYZ
        Public ReadOnly Property Parameter As Double
        Public ReadOnly Property Distance As Double
        Public Property UVPoint As UV

        Friend Sub New(point As XYZ, parameter As Double, distance As Double)
            XYZPoint = point
            Me.Parameter = parameter
            Me.Distance = distance
        End Sub
    End Class

    ' Arrays with Append/Insert/Size/IsEmpty/Clear, an index and For Each (ReferenceArray, CurveArray, EdgeArray ...).
    Public Class ItemArray(Of T) : Inherits ItemList(Of T)
        Public Sub New()
        End Sub

        Default Public Property Item(index As Integer) As T
            Get
                Return Items(index)
            End Get
            Set(value As T)
                Items(index) = value
            End Set
        End Property

        Public Sub Append(item As T)
            Items.Add(item)
        End Sub

        Public Sub Insert(item As T, index As Integer)
            Items.Insert(index, item)
        End Sub
    End Class

    Partial Public Class IntersectionResultArray : Inherits ItemArray(Of IntersectionResult)
    End Class

    Partial Public Class CurveArray : Inherits ItemArray(Of Curve)
    End Class

    Partial Public Class CurveArrArray : Inherits ItemArray(Of CurveArray)
    End Class

    ' A chain of curves, each starting where the one before ends (closed or open).
    Partial Public Class CurveLoop
        Implements IEnumerable(Of Curve)
        Friend Curves As New List(Of Curve)

        Public Shared Function Create(curves As IEnumerable(Of Curve)) As CurveLoop
            Dim cl As New CurveLoop() With {.Curves = curves.ToList()}
            For i = 1 To cl.Curves.Count - 1
                If cl.Curves(i - 1).GetEndPoint(1).DistanceTo(cl.Curves(i).GetEndPoint(0)) > 0.0001 Then
                    Throw New ArgumentException("The curves are not contiguous.")
                End If
            Next
            Return cl
        End Function

        ' A closed loop of lines through the points.
        Friend Shared Function Polygon(pts As IList(Of XYZ)) As CurveLoop
            Return Create(pts.Select(Function(p, i) DirectCast(Line.CreateBound(p, pts((i + 1) Mod pts.Count)), Curve)))
        End Function

        Friend ReadOnly Property IsClosed As Boolean
            Get
                Return Curves.Count > 0 AndAlso Curves.Last().GetEndPoint(1).DistanceTo(Curves(0).GetEndPoint(0)) <= 0.0001
            End Get
        End Property

        Public Function NumberOfCurves() As Integer
            Return Curves.Count
        End Function

        Public Function GetExactLength() As Double
            Return Curves.Sum(Function(c) c.Length)
        End Function

        ' The loop's plane: normal by Newell's method over its tessellation, so it follows the loop's turning.
        Public Function GetPlane() As Plane
            Dim pts = Curves.SelectMany(Function(c) c.Tessellate()).ToList()
            Dim n = XYZ.Zero
            For i = 0 To pts.Count - 1
                n = n + (pts(i) - pts(0)).CrossProduct(pts((i + 1) Mod pts.Count) - pts(0))
            Next
            If n.GetLength() < Tol Then
                Dim d = pts.Select(Function(p) p - pts(0)).FirstOrDefault(Function(v) v.GetLength() > Tol)
                Dim e = If(d Is Nothing, Nothing, pts.Select(Function(p) d.CrossProduct(p - pts(0))).FirstOrDefault(Function(v) v.GetLength() > Tol))
                If e Is Nothing Then Throw New InvalidOperationException("The curve loop has no plane.")
                n = e
            End If
            n = n.Normalize()
            If pts.Any(Function(p) Math.Abs((p - pts(0)).DotProduct(n)) > 0.0001) Then Throw New InvalidOperationException("The curve loop is not planar.")
            Return Plane.CreateByNormalAndOrigin(n, pts(0))
        End Function

        Public Sub Transform(transform As Transform)
            Curves = Curves.Select(Function(c) c.CreateTransformed(transform)).ToList()
        End Sub

        ' Extents of the loop along the plane's X and Y directions.
        Public Function GetRectangularWidth(plane As Plane) As Double
            Dim d = Curves.SelectMany(Function(c) c.Tessellate()).Select(Function(p) p.DotProduct(plane.XVec)).ToList()
            Return d.Max() - d.Min()
        End Function

        Public Function GetRectangularHeight(plane As Plane) As Double
            Dim d = Curves.SelectMany(Function(c) c.Tessellate()).Select(Function(p) p.DotProduct(plane.YVec)).ToList()
            Return d.Max() - d.Min()
        End Function

        Public Shared Function CreateViaOffset(original As CurveLoop, offsetDist As Double, normal As XYZ) As CurveLoop
            Return CreateViaOffset(original, Enumerable.Repeat(offsetDist, original.Curves.Count).ToList(), normal)
        End Function

        ' Each curve moves to its right (seen against the normal) by its distance; neighbours are extended or
        ' cut to meet again. Curves other than lines and arcs count as the lines of their tessellation.
        Public Shared Function CreateViaOffset(original As CurveLoop, offsetDists As IList(Of Double), normal As XYZ) As CurveLoop
            If offsetDists.Count <> original.Curves.Count Then Throw New ArgumentException("One offset is needed for each curve.")
            Dim n = normal.Normalize()
            Dim src As New List(Of Curve), dists As New List(Of Double)
            For i = 0 To original.Curves.Count - 1
                For Each c In LinesAndArcs({original.Curves(i)})
                    src.Add(c)
                    dists.Add(offsetDists(i))
                Next
            Next
            Dim moved = src.Select(Function(c, i) OffsetCurve(c, dists(i), n)).ToList()
            Dim closed = original.IsClosed, count = moved.Count
            Dim starts = moved.Select(Function(c) c.GetEndPoint(0)).ToList(), ends = moved.Select(Function(c) c.GetEndPoint(1)).ToList()
            For i = 0 To count - 1
                Dim j = i + 1
                If j = count Then
                    If Not closed Then Exit For
                    j = 0
                End If
                If ends(i).DistanceTo(starts(j)) <= Tol Then Continue For
                Dim p = Meet(moved(i), moved(j), n, (ends(i) + starts(j)).Divide(2))
                ends(i) = p : starts(j) = p
            Next
            Return Create(moved.Select(Function(c, i) Trimmed(c, starts(i), ends(i))).ToList())
        End Function

        Public Function GetCurveLoopIterator() As CurveLoopIterator
            Return New CurveLoopIterator(Curves)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Curve) Implements IEnumerable(Of Curve).GetEnumerator
            Return Curves.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Curves.GetEnumerator()
        End Function
    End Class

    Partial Public Class CurveLoopIterator : Inherits ItemSetIterator(Of Curve)
        Friend Sub New(items As IEnumerable(Of Curve))
            MyBase.New(items)
        End Sub
    End Class

    ' A plane: origin, unit X and Y directions and the normal X x Y.
    Partial Public Class Plane
        Public ReadOnly Property Origin As XYZ
        Public ReadOnly Property XVec As XYZ
        Public ReadOnly Property YVec As XYZ
        Public ReadOnly Property Normal As XYZ

        Friend Sub New(origin As XYZ, xVec As XYZ, yVec As XYZ)
            Me.Origin = origin
            Me.XVec = xVec.Normalize()
            Me.YVec = yVec.Normalize()
            Normal = Me.XVec.CrossProduct(Me.YVec).Normalize()
        End Sub

        ' X lies level where it can (Z x normal); a level plane keeps the X and Y axes.
        Public Shared Function CreateByNormalAndOrigin(normal As XYZ, origin As XYZ) As Plane
            Dim n = normal.Normalize()
            Dim x = XYZ.BasisZ.CrossProduct(n)
            If x.GetLength() < Tol Then x = If(n.Z > 0, XYZ.BasisX, XYZ.BasisX.Negate())
            x = x.Normalize()
            Return New Plane(origin, x, n.CrossProduct(x))
        End Function

        Public Shared Function CreateByOriginAndBasis(origin As XYZ, basisX As XYZ, basisY As XYZ) As Plane
            Return New Plane(origin, basisX, basisY)
        End Function
    End Class

    Partial Public Class UV
        Public Function Add(uv As UV) As UV
            Return New UV(U + uv.U, V + uv.V)
        End Function

        Public Function Divide(value As Double) As UV
            Return New UV(U / value, V / value)
        End Function

        Public Function Subtract(uv As UV) As UV
            Return New UV(U - uv.U, V - uv.V)
        End Function
    End Class

    Partial Public Class BoundingBoxUV
        Public Property Min As UV = New UV(0, 0)
        Public Property Max As UV = New UV(0, 0)

        Public Sub New()
        End Sub

        Public Sub New(minU As Double, minV As Double, maxU As Double, maxV As Double)
            Min = New UV(minU, minV)
            Max = New UV(maxU, maxV)
        End Sub
    End Class

End Namespace
