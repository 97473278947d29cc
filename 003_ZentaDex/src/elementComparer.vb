' Treats two Revit elements as equal when their ElementId integer values match, for Distinct or
' HashSet. GetHashCode has no body, so it returns 0 for every element and equality is always
' settled by Equals.
Imports Autodesk.Revit.DB
Class elementComparer
    Implements System.Collections.Generic.IEqualityComparer(Of Element)

    Public Overloads Function Equals(ByVal x As Element, ByVal y As Element) As Boolean Implements IEqualityComparer(Of Element).Equals
        Return x.Id.IntegerValue = y.Id.IntegerValue
    End Function

    Public Overloads Function GetHashCode(ByVal obj As Element) As Integer Implements IEqualityComparer(Of Element).GetHashCode

    End Function
End Class
