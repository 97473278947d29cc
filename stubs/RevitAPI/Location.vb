' Plain stand-in for the host API's element locations (Location, LocationPoint, LocationCurve) and the
' core of its curves (GeometryObject, Curve, Line), written from the plug-in's calls.
' A curve is saved in the model file as its class name and the numbers of Numbers()/SetNumbers(); a new
' curve class (Arc, ...) keeps a parameterless constructor and overrides those two, PointAt, Length and
' Transformed; the other curve members are in Geometry.Curves.vb.
Namespace Autodesk.Revit.DB

    Partial Public Class Location
        Friend Sub New()
        End Sub

        Public Function Move(translation As XYZ) As Boolean
            Return Apply(Transform.CreateTranslation(translation))
        End Function

        Public Function Rotate(axis As Line, angle As Double) As Boolean
            Return Apply(Transform.CreateRotationAtPoint(axis.Direction, angle, axis.Origin))
        End Function

        Friend Overridable Function Apply(t As Transform) As Boolean
            Return False
        End Function
    End Class

    Partial Public Class LocationPoint : Inherits Location
        Public Property Point As XYZ
        Public ReadOnly Property Rotation As Double
            Get
                Return RotationValue
            End Get
        End Property
        Friend RotationValue As Double

        Friend Sub New(point As XYZ, rotation As Double)
            Me.Point = point
            RotationValue = rotation
        End Sub

        Friend Overrides Function Apply(t As Transform) As Boolean
            Point = t.OfPoint(Point)
            Dim dir = t.OfVector(New XYZ(Math.Cos(RotationValue), Math.Sin(RotationValue), 0))
            RotationValue = Math.Atan2(dir.Y, dir.X)
            Return True
        End Function
    End Class

    Partial Public Class LocationCurve : Inherits Location
        Public Property Curve As Curve

        Friend Sub New(curve As Curve)
            Me.Curve = curve
        End Sub

        Friend Overrides Function Apply(t As Transform) As Boolean
            Curve = Curve.CreateTransformed(t)
            Return True
        End Function
    End Class

    Partial Public Class GeometryObject
        Friend Sub New()
        End Sub
    End Class

    Partial Public MustInherit Class Curve : Inherits GeometryObject
        Friend Bound As Boolean = True

        Friend Sub New()
        End Sub

        ' The point at a normalized parameter (0 = start, 1 = end).
        Friend MustOverride Function PointAt(t As Double) As XYZ
        Public MustOverride ReadOnly Property Length As Double
        Friend MustOverride Function Transformed(transform As Transform) As Curve
        Friend MustOverride Function Numbers() As Double()
        Friend MustOverride Sub SetNumbers(n As Double())

        Public ReadOnly Property IsBound As Boolean
            Get
                Return Bound
            End Get
        End Property

        Public ReadOnly Property ApproximateLength As Double
            Get
                ' Gives the exact Length here, while the host's ApproximateLength is only a fast
                ' estimate that may differ from the true length.
                Return Length
            End Get
        End Property

        Public Function GetEndPoint(index As Integer) As XYZ
            If Not Bound Then Throw New InvalidOperationException("An unbound curve has no end points.")
            If index < 0 OrElse index > 1 Then Throw New ArgumentOutOfRangeException(NameOf(index))
            Return PointAt(index)
        End Function

        ' A raw parameter maps linearly onto the normalized one (see Geometry.Curves.vb).
        Public Function Evaluate(parameter As Double, normalized As Boolean) As XYZ
            Return PointAt(If(normalized, parameter, ToNormalized(parameter)))
        End Function
    End Class

    Partial Public Class Line : Inherits Curve
        Friend Start As XYZ = XYZ.Zero
        Friend [End] As XYZ = XYZ.BasisX

        Friend Sub New()
        End Sub

        Public Shared Function CreateBound(p0 As XYZ, p1 As XYZ) As Line
            If p0.DistanceTo(p1) < XYZ.Tolerance Then Throw New ArgumentException("The points are too close together.")
            Return New Line() With {.Start = p0, .[End] = p1}
        End Function

        ' An unbound line keeps its origin and a unit direction.
        Public Shared Function CreateUnbound(origin As XYZ, direction As XYZ) As Line
            Return New Line() With {.Start = origin, .[End] = origin + direction.Normalize(), .Bound = False}
        End Function

        Public ReadOnly Property Origin As XYZ
            Get
                Return Start
            End Get
        End Property

        Public ReadOnly Property Direction As XYZ
            Get
                Return [End].Subtract(Start).Normalize()
            End Get
        End Property

        Public Overrides ReadOnly Property Length As Double
            Get
                Return If(Bound, Start.DistanceTo([End]), Double.PositiveInfinity)
            End Get
        End Property

        Friend Overrides Function PointAt(t As Double) As XYZ
            Return Start + ([End] - Start).Multiply(t)
        End Function

        Friend Overrides Function Transformed(transform As Transform) As Curve
            Return New Line() With {.Start = transform.OfPoint(Start), .[End] = transform.OfPoint([End]), .Bound = Bound}
        End Function

        Friend Overrides Function Numbers() As Double()
            Return {Start.X, Start.Y, Start.Z, [End].X, [End].Y, [End].Z}
        End Function

        Friend Overrides Sub SetNumbers(n As Double())
            Start = New XYZ(n(0), n(1), n(2))
            [End] = New XYZ(n(3), n(4), n(5))
        End Sub
    End Class

End Namespace
