' Equality comparers for hash sets, dictionaries and Distinct: two treat points within a sixteenth
' of an inch of each other as equal, one of them ignoring Z, and one treats elements with the same
' integer id as equal. Point hashes come from the text that strXYZ produces.
Imports Autodesk.Revit.DB
Friend Class XyzEqualityComparer : Implements IEqualityComparer(Of XYZ)
    ''' <summary>
    ''' Revit lengths are in feet, so 1/16 inch is 1/16/12, about 0.0052 ft.
    ''' </summary>
    Const _sixteenthInchInFeet As Double = 1.0 / 16.0 / 12.0

    Public Function Equals(ByVal p As XYZ, ByVal q As XYZ) As Boolean Implements IEqualityComparer(Of XYZ).Equals
        Return p.IsAlmostEqualTo(q, _sixteenthInchInFeet)
    End Function

    ''' <summary>
    ''' The hash comes from the point's text form produced by strXYZ.
    ''' </summary>
    Public Function GetHashCode(ByVal p As XYZ) As Integer Implements IEqualityComparer(Of XYZ).GetHashCode
        Return strXYZ(p, True, ",", True).GetHashCode()
    End Function

End Class

Friend Class XyzXYOnlyEqualityComparer : Implements IEqualityComparer(Of XYZ)
    Const _sixteenthInchInFeet As Double = 1.0 / 16.0 / 12.0

    Public Function Equals(ByVal p As XYZ, ByVal q As XYZ) As Boolean Implements IEqualityComparer(Of XYZ).Equals
        ' Z is set to 0 on both copies, so two points that differ only in height compare equal.
        Dim a As New XYZ(p.X, p.Y, 0)
        Dim b As New XYZ(q.X, q.Y, 0)
        Return a.IsAlmostEqualTo(b, _sixteenthInchInFeet)
    End Function

    Public Function GetHashCode(ByVal p As XYZ) As Integer Implements IEqualityComparer(Of XYZ).GetHashCode
        Return strXYZ(p, True, ",", True).GetHashCode()
    End Function

End Class
Friend Class IDEqualityComparer : Implements IEqualityComparer(Of Element)

    Public Function Equals(ByVal p As Element, ByVal q As Element) As Boolean Implements IEqualityComparer(Of Element).Equals
        ' Only the integer id is compared, so two Element objects for the same model element are
        ' equal.
        If p.Id.IntegerValue = q.Id.IntegerValue Then Return True Else Return False
    End Function

    Public Function GetHashCode(ByVal p As Element) As Integer Implements IEqualityComparer(Of Element).GetHashCode
        ' The id itself serves as the hash, matching the Equals test above.
        Return p.Id.IntegerValue
    End Function

End Class
