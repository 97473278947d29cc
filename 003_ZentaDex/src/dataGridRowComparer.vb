''' <summary>
''' Sorts DataGridView rows by the value in their first cell, for use with DataGridView.Sort. The
''' constructor fixes a sign of 1 or -1. Compare turns both cell values into strings through myValue
''' and myPadAllNums, compares them, and multiplies the result by that sign. Rows with no value in
''' the first cell are handled first.
''' </summary>
Class dataGridRowComparer
    Implements IComparer


    ''' <summary>
    ''' Sign multiplier applied to every result. It is 1 for ascending and -1 for descending;
    ''' SortOrder.None leaves it at 1, so that case sorts ascending.
    ''' </summary>
    Private sortOrderModifier As Integer = 1

    Public Sub New(Optional ByVal sortOrder As SortOrder = SortOrder.Ascending)

        If sortOrder = SortOrder.Descending Then
            sortOrderModifier = -1
        ElseIf sortOrder = SortOrder.Ascending Then
            sortOrderModifier = 1
        End If
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

        Dim DataGridRow1 As System.Windows.Forms.DataGridViewRow = CType(x, System.Windows.Forms.DataGridViewRow)
        Dim DataGridRow2 As System.Windows.Forms.DataGridViewRow = CType(y, System.Windows.Forms.DataGridViewRow)

        ' A row with no value sorts before rows with a value; two rows with no value compare equal.
        If DataGridRow1.Cells(0).Value Is Nothing OrElse DataGridRow2.Cells(0).Value Is Nothing Then Return (If(DataGridRow1.Cells(0).Value Is Nothing, 0, 1) - If(DataGridRow2.Cells(0).Value Is Nothing, 0, 1)) * sortOrderModifier

        ' A String.Compare result of -1 (x first) becomes 1 when the sign is -1, which swaps the
        ' pair.
        Return String.Compare(myPadAllNums(myValue(DataGridRow1.Cells(0))), myPadAllNums(myValue(DataGridRow2.Cells(0)))) * sortOrderModifier
    End Function

End Class
