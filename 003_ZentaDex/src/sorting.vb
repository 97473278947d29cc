''' <summary>
''' Sorts the rows of a two-dimensional string array in place by one column, by two routes.
''' sortArray swaps whole rows pairwise, comparing the column values as strings. sortArray2 joins
''' each row into comma-terminated text, with one line per row. It hands that text to
''' Utils.sortListNumeric with column sortCol, reverses the result for descending order, then splits
''' each line back into the array. Because each value is followed by a comma, a row {"a","b"}
''' becomes "a,b,", which splits into {"a","b",""}. The inner loop stops one short of the upper
''' bound and so drops that trailing empty part. sortArray2 returns False only if building the text
''' fails.
''' </summary>
Public Class sorting
    ''' <summary>
    ''' Bubble-sorts whole rows in place by column sortCol, ascending, or descending when descending
    ''' is True. On any exception it returns False, and the rows may be only partly sorted.
    ''' </summary>
    Public Shared Function sortArray(ByRef arr(,) As String, ByVal sortCol As Integer, Optional descending As Boolean = False) As Boolean

        Dim lb0 As Long = arr.GetLowerBound(0)
        Dim ub0 As Long = arr.GetUpperBound(0)
        Dim lb1 As Long = arr.GetLowerBound(1)
        Dim ub1 As Long = arr.GetUpperBound(1)
        Dim temp(ub1) As String

        Try
            For i As Integer = lb0 To ub0 - 1
                For j As Integer = lb0 To ub0 - 1
                    If (Not descending AndAlso arr(j, sortCol) > arr(j + 1, sortCol)) OrElse (descending AndAlso arr(j, sortCol) < arr(j + 1, sortCol)) Then
                        For k As Integer = lb1 To ub1
                            temp(k) = arr(j, k)
                        Next
                        For k As Integer = lb1 To ub1
                            arr(j, k) = arr(j + 1, k)
                        Next
                        For k As Integer = lb1 To ub1
                            arr(j + 1, k) = temp(k)
                        Next
                    End If
                Next
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    Public Shared Function sortArray2(ByRef arr(,) As String, ByVal sortCol As Integer, Optional descending As Boolean = False) As Boolean

        Dim lb0 As Long = arr.GetLowerBound(0)
        Dim ub0 As Long = arr.GetUpperBound(0)
        Dim lb1 As Long = arr.GetLowerBound(1)
        Dim ub1 As Long = arr.GetUpperBound(1)
        Dim temp As String = ""

        Try
            For i As Integer = lb0 To ub0
                For j As Integer = lb1 To ub1
                    temp = temp & arr(i, j) & ","
                Next
                temp = temp & vbCrLf
            Next
        Catch ex As Exception
            Return False
        End Try

        Dim sortedStringList() = Utils.sortListNumeric(temp, vbCrLf, ",", False, ":", sortCol).Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        If descending Then Array.Reverse(sortedStringList)

        For i As Integer = lb0 To sortedStringList.GetUpperBound(0)
            Dim tempArray = sortedStringList(i).Split(",")
            For j = 0 To tempArray.GetUpperBound(0) - 1
                arr(i, j) = tempArray(j)
            Next
        Next

        Return True

    End Function
End Class
