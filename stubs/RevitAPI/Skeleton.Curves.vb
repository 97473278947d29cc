' Plain stand-in for the host API's curve classes besides Line (Autodesk.Revit.DB), written from the plug-in's calls:
' the declarations only. The geometry area fills in what Curve asks of each (PointAt, Length, CreateTransformed,
' Numbers, SetNumbers) and the factories that the plug-in calls; until then these members throw.

Namespace Autodesk.Revit.DB

    ' ---- geometry ----
    Partial Public Class Arc : Inherits Curve
        Friend Sub New()
        End Sub

        Friend Overrides Function PointAt(t As Double) As XYZ
            Throw New NotImplementedException()
        End Function

        Public Overrides ReadOnly Property Length As Double
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public Overrides Function CreateTransformed(transform As Transform) As Curve
            Throw New NotImplementedException()
        End Function

        Friend Overrides Function Numbers() As Double()
            Throw New NotImplementedException()
        End Function

        Friend Overrides Sub SetNumbers(n As Double())
            Throw New NotImplementedException()
        End Sub
    End Class

    Partial Public Class Ellipse : Inherits Curve
        Friend Sub New()
        End Sub

        Friend Overrides Function PointAt(t As Double) As XYZ
            Throw New NotImplementedException()
        End Function

        Public Overrides ReadOnly Property Length As Double
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public Overrides Function CreateTransformed(transform As Transform) As Curve
            Throw New NotImplementedException()
        End Function

        Friend Overrides Function Numbers() As Double()
            Throw New NotImplementedException()
        End Function

        Friend Overrides Sub SetNumbers(n As Double())
            Throw New NotImplementedException()
        End Sub
    End Class

    Partial Public Class NurbSpline : Inherits Curve
        Friend Sub New()
        End Sub

        Friend Overrides Function PointAt(t As Double) As XYZ
            Throw New NotImplementedException()
        End Function

        Public Overrides ReadOnly Property Length As Double
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public Overrides Function CreateTransformed(transform As Transform) As Curve
            Throw New NotImplementedException()
        End Function

        Friend Overrides Function Numbers() As Double()
            Throw New NotImplementedException()
        End Function

        Friend Overrides Sub SetNumbers(n As Double())
            Throw New NotImplementedException()
        End Sub
    End Class

    Partial Public Class HermiteSpline : Inherits Curve
        Friend Sub New()
        End Sub

        Friend Overrides Function PointAt(t As Double) As XYZ
            Throw New NotImplementedException()
        End Function

        Public Overrides ReadOnly Property Length As Double
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public Overrides Function CreateTransformed(transform As Transform) As Curve
            Throw New NotImplementedException()
        End Function

        Friend Overrides Function Numbers() As Double()
            Throw New NotImplementedException()
        End Function

        Friend Overrides Sub SetNumbers(n As Double())
            Throw New NotImplementedException()
        End Sub
    End Class

End Namespace
