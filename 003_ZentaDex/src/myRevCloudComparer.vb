' Orders Revit revision clouds for sorting: by name first, then, when the names match, by the
' string value of one built-in parameter. An optional flag reverses both comparisons.
Imports Autodesk.Revit.DB

Friend Class myRevCloudComparer
    Implements IComparer(Of RevisionCloud)

    ''' <summary>
    ''' When True, every comparison swaps its arguments, so a sort runs descending.
    ''' </summary>
    Private mReverse As Boolean = False

    Public Function Compare(p1 As RevisionCloud, p2 As RevisionCloud) As Integer _
        Implements IComparer(Of RevisionCloud).Compare

        If p1.Name <> p2.Name Then
            If mReverse = False Then
                Return String.Compare(p1.Name, p2.Name)
            Else
                Return String.Compare(p2.Name, p1.Name)
            End If
        Else
            If mReverse = False Then
                ' This breaks ties between equal names. String.Compare ranks Nothing below any
                ' string.
                Return String.Compare(p1.Parameter(CType(-1010106, BuiltInParameter)).AsString, p2.Parameter(CType(-1010106, BuiltInParameter)).AsString)
            Else
                Return String.Compare(p2.Parameter(CType(-1010106, BuiltInParameter)).AsString, p1.Parameter(CType(-1010106, BuiltInParameter)).AsString)
            End If
        End If
    End Function

    Public Sub New(Optional reverse As Boolean = False)
        mReverse = reverse
    End Sub
End Class
