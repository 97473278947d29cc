' These equality comparers decide when two timer records count as the same project, the same user
' and project, the same user, project and day, or the same user, project and week, as Distinct and
' similar grouping need. Each GetHashCode leaves hashCode unassigned, so it returns 0 for every
' record and hash-based callers put all records in one bucket where Equals decides. String keys
' use the VB = operator, which follows the project's Option Compare setting rather than the
' case-insensitive comparer used for sorting.
Imports System.Globalization

Class myProjectTimerProjectComparer
    Implements IEqualityComparer(Of myProjectTimerClass)

    Public Overloads Function Equals(ByVal x As myProjectTimerClass, ByVal y As myProjectTimerClass) As Boolean Implements IEqualityComparer(Of myProjectTimerClass).Equals
        If (x.Project = y.Project) Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Overloads Function GetHashCode(ByVal obj As myProjectTimerClass) As Integer Implements IEqualityComparer(Of myProjectTimerClass).GetHashCode
        Dim hashCode As Integer
        Return hashCode
    End Function
End Class

Class myProjectTimerUserProjectComparer
    Implements IEqualityComparer(Of myProjectTimerClass)

    Public Overloads Function Equals(ByVal x As myProjectTimerClass, ByVal y As myProjectTimerClass) As Boolean Implements IEqualityComparer(Of myProjectTimerClass).Equals
        ' And evaluates both comparisons even when the first is False, and both must hold.
        Return ((x.User = y.User) And (x.Project = y.Project))
    End Function
    Public Overloads Function GetHashCode(ByVal obj As myProjectTimerClass) As Integer Implements IEqualityComparer(Of myProjectTimerClass).GetHashCode
        Dim hashCode As Integer
        Return hashCode
    End Function
End Class

Class myProjectTimerUserProjectDateComparer
    Implements IEqualityComparer(Of myProjectTimerClass)

    Public Overloads Function Equals(ByVal x As myProjectTimerClass, ByVal y As myProjectTimerClass) As Boolean Implements IEqualityComparer(Of myProjectTimerClass).Equals
        ' Comparing .Date ignores the time of day, so entries at 09:00 and 17:30 on the same day
        ' match.
        Return ((x.User = y.User) And (x.Project = y.Project) And (x.RecordTime.Date = y.RecordTime.Date))
    End Function
    Public Overloads Function GetHashCode(ByVal obj As myProjectTimerClass) As Integer Implements IEqualityComparer(Of myProjectTimerClass).GetHashCode
        Dim hashCode As Integer
        Return hashCode
    End Function
End Class

Class myProjectTimerUserProjectWeekComparer
    Implements IEqualityComparer(Of myProjectTimerClass)

    Public Overloads Function Equals(ByVal x As myProjectTimerClass, ByVal y As myProjectTimerClass) As Boolean Implements IEqualityComparer(Of myProjectTimerClass).Equals
        Dim myCal As Calendar = DateTimeFormatInfo.CurrentInfo.Calendar
        If ((x.User = y.User) And (x.Project = y.Project)) Then
            ' This uses the same Monday-start, January-1 week rule as
            ' sortByUserAndProjectandWeeks, and only the week number is compared, not the year.
            Return (myCal.GetWeekOfYear(x.RecordTime, CalendarWeekRule.FirstDay, DayOfWeek.Monday) = myCal.GetWeekOfYear(y.RecordTime, CalendarWeekRule.FirstDay, DayOfWeek.Monday))
        Else
            Return False
        End If
    End Function
    Public Overloads Function GetHashCode(ByVal obj As myProjectTimerClass) As Integer Implements IEqualityComparer(Of myProjectTimerClass).GetHashCode
        Dim hashCode As Integer
        Return hashCode
    End Function
End Class
