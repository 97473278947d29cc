' Wraps a Revit Line and reads its direction, length and midpoint from it on demand; with no line
' set, each getter returns its type's default, Nothing or 0.
Imports Autodesk.Revit.DB
Public Class myLineSort
    Property Line As Line
    Public Sub New()

    End Sub
    Public ReadOnly Property Direc As XYZ
        Get
            If Line IsNot Nothing Then Return Line.Direction
        End Get
    End Property
    Public ReadOnly Property Length As Double
        Get
            If Line IsNot Nothing Then Return Line.Length
        End Get
    End Property
    Public ReadOnly Property MidPoint As XYZ
        Get
            ' Normalized parameter 0.5 is halfway along the bound line.
            If Line IsNot Nothing Then Return Line.Evaluate(0.5, True)
        End Get
    End Property
    Function simplifyLines(mls As List(Of myLineSort)) As List(Of Line)
    End Function
End Class
