' Plain stand-in for the host API's Transform, BoundingBoxXYZ and Outline, written from the plug-in's
' calls. A Transform is an origin and three basis vectors (the images of the unit axes); it computes for real.
Namespace Autodesk.Revit.DB

    Partial Public Class Transform
        Public Property Origin As XYZ = XYZ.Zero
        Public Property BasisX As XYZ = XYZ.BasisX
        Public Property BasisY As XYZ = XYZ.BasisY
        Public Property BasisZ As XYZ = XYZ.BasisZ

        Public Sub New(source As Transform)
            Origin = source.Origin : BasisX = source.BasisX : BasisY = source.BasisY : BasisZ = source.BasisZ
        End Sub

        Friend Sub New()
        End Sub

        Public Shared ReadOnly Property Identity As Transform
            Get
                Return New Transform()
            End Get
        End Property

        Public Shared Function CreateTranslation(v As XYZ) As Transform
            Return New Transform() With {.Origin = v}
        End Function

        ' Rotation by angle (radians, right-handed) about an axis through the origin.
        Public Shared Function CreateRotation(axis As XYZ, angle As Double) As Transform
            Dim n = axis.Normalize()
            Dim rot = Function(v As XYZ) v.Multiply(Math.Cos(angle)) + n.CrossProduct(v).Multiply(Math.Sin(angle)) + n.Multiply(n.DotProduct(v) * (1 - Math.Cos(angle)))
            Return New Transform() With {.BasisX = rot(XYZ.BasisX), .BasisY = rot(XYZ.BasisY), .BasisZ = rot(XYZ.BasisZ)}
        End Function

        Public Shared Function CreateRotationAtPoint(axis As XYZ, angle As Double, point As XYZ) As Transform
            Dim r = CreateRotation(axis, angle)
            r.Origin = point - r.OfVector(point)
            Return r
        End Function

        Public Function OfVector(v As XYZ) As XYZ
            Return BasisX.Multiply(v.X) + BasisY.Multiply(v.Y) + BasisZ.Multiply(v.Z)
        End Function

        Public Function OfPoint(p As XYZ) As XYZ
            Return Origin + OfVector(p)
        End Function

        ' This transform applied after the other one: Multiply(o).OfPoint(p) = OfPoint(o.OfPoint(p)).
        Public Function Multiply(o As Transform) As Transform
            Return New Transform() With {.Origin = OfPoint(o.Origin), .BasisX = OfVector(o.BasisX), .BasisY = OfVector(o.BasisY), .BasisZ = OfVector(o.BasisZ)}
        End Function

        ''' <summary>
        ''' Determinant is Friend here, so the plug-in cannot read it, unlike the host API's
        ''' Transform, which exposes Determinant as a public property.
        ''' </summary>
        Friend ReadOnly Property Determinant As Double
            Get
                Return BasisX.TripleProduct(BasisY, BasisZ)
            End Get
        End Property

        ' Length of the X basis (the transforms made here scale all axes alike).
        Public ReadOnly Property Scale As Double
            Get
                Return BasisX.GetLength()
            End Get
        End Property

        ' Inverse of the 3x3 basis matrix (columns BasisX/Y/Z) by its adjugate, and the origin moved back.
        Public ReadOnly Property Inverse As Transform
            Get
                Dim det = Determinant
                If Math.Abs(det) < XYZ.Tolerance Then Throw New InvalidOperationException("The transform cannot be inverted.")
                Dim r0 = BasisY.CrossProduct(BasisZ).Divide(det), r1 = BasisZ.CrossProduct(BasisX).Divide(det), r2 = BasisX.CrossProduct(BasisY).Divide(det)
                Dim inv As New Transform() With {.BasisX = New XYZ(r0.X, r1.X, r2.X), .BasisY = New XYZ(r0.Y, r1.Y, r2.Y), .BasisZ = New XYZ(r0.Z, r1.Z, r2.Z)}
                inv.Origin = inv.OfVector(Origin).Negate()
                Return inv
            End Get
        End Property
    End Class

    Partial Public Class BoundingBoxXYZ
        Public Property Min As XYZ = XYZ.Zero
        Public Property Max As XYZ = XYZ.Zero
        Public Property Transform As Transform = Transform.Identity
        Public Property Enabled As Boolean = True

        Public Sub New()
        End Sub
    End Class

    Partial Public Class Outline
        Public Property MinimumPoint As XYZ
        Public Property MaximumPoint As XYZ

        Public Sub New(minimumPoint As XYZ, maximumPoint As XYZ)
            Me.MinimumPoint = minimumPoint
            Me.MaximumPoint = maximumPoint
        End Sub

        Public Function Contains(p As XYZ, tolerance As Double) As Boolean
            Return p.X >= MinimumPoint.X - tolerance AndAlso p.Y >= MinimumPoint.Y - tolerance AndAlso p.Z >= MinimumPoint.Z - tolerance AndAlso
                   p.X <= MaximumPoint.X + tolerance AndAlso p.Y <= MaximumPoint.Y + tolerance AndAlso p.Z <= MaximumPoint.Z + tolerance
        End Function

        Public Function Intersects(o As Outline, tolerance As Double) As Boolean
            Return MinimumPoint.X <= o.MaximumPoint.X + tolerance AndAlso o.MinimumPoint.X <= MaximumPoint.X + tolerance AndAlso
                   MinimumPoint.Y <= o.MaximumPoint.Y + tolerance AndAlso o.MinimumPoint.Y <= MaximumPoint.Y + tolerance AndAlso
                   MinimumPoint.Z <= o.MaximumPoint.Z + tolerance AndAlso o.MinimumPoint.Z <= MaximumPoint.Z + tolerance
        End Function
    End Class

End Namespace
