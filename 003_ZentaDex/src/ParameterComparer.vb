' Supplies comparers for case-insensitive string equality and ordering, and two orderings of Revit
' Parameters: one by the name from getHoriVertParName, one by element id as text.
Imports Autodesk.Revit.DB
Friend Class myCompareStrings
    Implements IEqualityComparer(Of String)

    Public Overloads Function Equals(x As String, y As String) As Boolean Implements IEqualityComparer(Of String).Equals
        Equals = False
        ' Two blank or whitespace-only strings count as equal, while one blank against one
        ' non-blank is unequal.
        If (String.IsNullOrWhiteSpace(x) And String.IsNullOrWhiteSpace(y)) Then Return True
        If (String.IsNullOrWhiteSpace(x)) Then Return False
        If (String.IsNullOrWhiteSpace(y)) Then Return False
        ' Falls through to the default False when the lowercased texts differ.
        If (x.ToLower() = y.ToLower) Then Return True
    End Function

    Public Overloads Function GetHashCode(obj As String) As Integer Implements IEqualityComparer(Of String).GetHashCode
        ' String.Compare of a string with itself returns 0, Nothing included, so every key gets
        ' the same hash.
        Return String.Compare(obj, obj)
    End Function
End Class
Friend Class CompareStrings
    Implements IComparer(Of String)
    Public Function Compare1(s1 As String, s2 As String) As Integer Implements IComparer(Of String).Compare
        Return String.Compare(s1, s2, True)
    End Function

End Class

' COMPARE AND SORT FUNCTIONS

Public Class parComparer
    Implements IComparer(Of Parameter)

    Dim xExt As String
    Dim yExt As String
    Dim caseiComp As New CaseInsensitiveComparer()

    Public Function Compare(x As Parameter, y As Parameter) _
        As Integer Implements IComparer(Of Parameter).Compare
        xExt = getHoriVertParName(x)
        yExt = getHoriVertParName(y)
        ' The names are compared ignoring case, using the current culture.
        Compare = caseiComp.Compare(xExt, yExt)
    End Function
End Class

Public Class parIDComparer
    Implements IComparer(Of Parameter)

    Dim xExt As String
    Dim yExt As String
    Dim caseiComp As New CaseInsensitiveComparer()

    Public Function Compare(x As Parameter, y As Parameter) _
        As Integer Implements IComparer(Of Parameter).Compare
        ' Ids are compared as text, so id 10 sorts before id 9.
        xExt = x.Id.IntegerValue.ToString
        yExt = y.Id.IntegerValue.ToString
        Compare = caseiComp.Compare(xExt, yExt)
    End Function
End Class
