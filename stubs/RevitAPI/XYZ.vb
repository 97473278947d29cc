' Plain stand-in for the host API's points and vectors (XYZ, UV), written from the plug-in's calls.
' They compute for real; "almost equal" uses the tolerance below unless the caller gives one.
Namespace Autodesk.Revit.DB

    Partial Public Class XYZ
        Friend Const Tolerance As Double = 0.000000001
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Sub New()
        End Sub

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Shared ReadOnly Property Zero As XYZ = New XYZ(0, 0, 0)
        Public Shared ReadOnly Property BasisX As XYZ = New XYZ(1, 0, 0)
        Public Shared ReadOnly Property BasisY As XYZ = New XYZ(0, 1, 0)
        Public Shared ReadOnly Property BasisZ As XYZ = New XYZ(0, 0, 1)

        Public Function Add(v As XYZ) As XYZ
            Return New XYZ(X + v.X, Y + v.Y, Z + v.Z)
        End Function

        Public Function Subtract(v As XYZ) As XYZ
            Return New XYZ(X - v.X, Y - v.Y, Z - v.Z)
        End Function

        Public Function Multiply(f As Double) As XYZ
            Return New XYZ(X * f, Y * f, Z * f)
        End Function

        Public Function Divide(f As Double) As XYZ
            Return New XYZ(X / f, Y / f, Z / f)
        End Function

        Public Function Negate() As XYZ
            Return New XYZ(-X, -Y, -Z)
        End Function

        Public Function DotProduct(v As XYZ) As Double
            Return X * v.X + Y * v.Y + Z * v.Z
        End Function

        Public Function CrossProduct(v As XYZ) As XYZ
            Return New XYZ(Y * v.Z - Z * v.Y, Z * v.X - X * v.Z, X * v.Y - Y * v.X)
        End Function

        ''' <summary>
        ''' This is Friend here, while Revit's XYZ offers TripleProduct publicly. It gives this · (b
        ''' × c).
        ''' </summary>
        Friend Function TripleProduct(b As XYZ, c As XYZ) As Double
            Return DotProduct(b.CrossProduct(c))
        End Function

        Public Function GetLength() As Double
            Return Math.Sqrt(X * X + Y * Y + Z * Z)
        End Function

        ' A zero vector stays zero.
        Public Function Normalize() As XYZ
            Dim l = GetLength()
            Return If(l < Tolerance, Zero, Divide(l))
        End Function

        Public Function DistanceTo(p As XYZ) As Double
            Return Subtract(p).GetLength()
        End Function

        Public Function IsAlmostEqualTo(p As XYZ) As Boolean
            Return IsAlmostEqualTo(p, Tolerance)
        End Function

        Public Function IsAlmostEqualTo(p As XYZ, tolerance As Double) As Boolean
            Return Math.Abs(X - p.X) <= tolerance AndAlso Math.Abs(Y - p.Y) <= tolerance AndAlso Math.Abs(Z - p.Z) <= tolerance
        End Function

        ' Angle in [0, pi].
        Public Function AngleTo(v As XYZ) As Double
            Dim l = GetLength() * v.GetLength()
            If l < Tolerance Then Return 0
            Return Math.Acos(Math.Max(-1, Math.Min(1, DotProduct(v) / l)))
        End Function

        ' Angle in [0, 2 pi) from this vector to v, both projected onto the plane with the given normal,
        ' counter-clockwise seen against the normal.
        Public Function AngleOnPlaneTo(v As XYZ, normal As XYZ) As Double
            Dim n = normal.Normalize()
            Dim a = Subtract(n.Multiply(DotProduct(n))), b = v.Subtract(n.Multiply(v.DotProduct(n)))
            Dim angle = Math.Atan2(n.DotProduct(a.CrossProduct(b)), a.DotProduct(b))
            Return If(angle < 0, angle + 2 * Math.PI, angle)
        End Function

        Public Shared Operator +(a As XYZ, b As XYZ) As XYZ
            Return a.Add(b)
        End Operator

        Public Shared Operator -(a As XYZ, b As XYZ) As XYZ
            Return a.Subtract(b)
        End Operator

        Public Shared Operator -(a As XYZ) As XYZ
            Return a.Negate()
        End Operator

        Public Shared Operator *(a As XYZ, f As Double) As XYZ
            Return a.Multiply(f)
        End Operator

        Public Shared Operator *(f As Double, a As XYZ) As XYZ
            Return a.Multiply(f)
        End Operator

        Public Shared Operator /(a As XYZ, f As Double) As XYZ
            Return a.Divide(f)
        End Operator

        Public Overrides Function ToString() As String
            Return "(" & ModelFile.Num(X) & ", " & ModelFile.Num(Y) & ", " & ModelFile.Num(Z) & ")"
        End Function
    End Class

    Partial Public Class UV
        Public ReadOnly Property U As Double
        Public ReadOnly Property V As Double

        Public Sub New()
        End Sub

        Public Sub New(u As Double, v As Double)
            Me.U = u : Me.V = v
        End Sub

        Public Overrides Function ToString() As String
            Return "(" & ModelFile.Num(U) & ", " & ModelFile.Num(V) & ")"
        End Function
    End Class

End Namespace
