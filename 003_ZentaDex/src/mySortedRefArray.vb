' Groups a Revit Reference with an Offset value and Curve.
Imports Autodesk.Revit.DB

Public Class mySortedRefArray
    Public Reference As Reference
    Public Offset As Double
    Public Curve As Curve
End Class
