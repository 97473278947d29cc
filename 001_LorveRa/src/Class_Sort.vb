' Orders myProjectTimerClass records by project alone, by user then project, by user and project
' then calendar week or day, or by record time. Text keys go through a new CaseInsensitiveComparer
' for the current culture, so "Alice" and "alice" tie and the next key decides.
Imports System.Globalization

Public Class sortByProject
    Implements Generic.IComparer(Of myProjectTimerClass)

    Function Compare(ByVal x As myProjectTimerClass, ByVal y As myProjectTimerClass) As Integer Implements IComparer(Of myProjectTimerClass).Compare
        Return New CaseInsensitiveComparer().Compare(x.Project, y.Project)
    End Function

End Class

Public Class sortByUserAndProject
    Implements Generic.IComparer(Of myProjectTimerClass)

    Function Compare(ByVal x As myProjectTimerClass, ByVal y As myProjectTimerClass) As Integer Implements IComparer(Of myProjectTimerClass).Compare
        Dim mySort As Integer

        ' User is compared first, and project only breaks a tie, so records group by user with
        ' projects sorted inside each user.
        mySort = New CaseInsensitiveComparer().Compare(x.User, y.User)
        If mySort = 0 Then
            mySort = New CaseInsensitiveComparer().Compare(x.Project, y.Project)
        End If
        Return mySort

    End Function

End Class


Public Class sortByUserAndProjectandWeeks
    Implements Generic.IComparer(Of myProjectTimerClass)

    Function Compare(ByVal x As myProjectTimerClass, ByVal y As myProjectTimerClass) As Integer Implements IComparer(Of myProjectTimerClass).Compare
        Dim mySort As Integer
        ' Nothing entries sort after every real record, and two Nothing entries tie.
        If x Is Nothing Or y Is Nothing Then
            If x Is y Then Return 0
            If x Is Nothing Then Return 1
            Return -1
        End If

        mySort = New CaseInsensitiveComparer().Compare(x.User, y.User)
        If mySort = 0 Then
            mySort = New CaseInsensitiveComparer().Compare(x.Project, y.Project)
            If mySort = 0 Then
                ' Weeks start on Monday and week 1 is the one holding January 1. If January 1 is a
                ' Wednesday, Monday January 6 is already week 2. The two week numbers are then
                ' compared as plain integers.
                Dim myCal As Calendar = DateTimeFormatInfo.CurrentInfo.Calendar
                Return New CaseInsensitiveComparer().Compare(myCal.GetWeekOfYear(x.RecordTime, CalendarWeekRule.FirstDay, DayOfWeek.Monday), myCal.GetWeekOfYear(y.RecordTime, CalendarWeekRule.FirstDay, DayOfWeek.Monday))
            End If
        End If
        Return mySort

    End Function

End Class

Public Class sortByUserAndProjectandDays
    Implements Generic.IComparer(Of myProjectTimerClass)

    Function Compare(ByVal x As myProjectTimerClass, ByVal y As myProjectTimerClass) As Integer Implements IComparer(Of myProjectTimerClass).Compare
        Dim mySort As Integer

        mySort = New CaseInsensitiveComparer().Compare(x.User, y.User)
        If mySort = 0 Then
            mySort = New CaseInsensitiveComparer().Compare(x.Project, y.Project)
            If mySort = 0 Then
                ' Date drops the time of day, so entries at 08:00 and 18:00 on the same day tie.
                Return New CaseInsensitiveComparer().Compare(x.RecordTime.Date, y.RecordTime.Date)
            End If
        End If
        Return mySort

    End Function

End Class

Public Class sortByRecordTime
    Implements Generic.IComparer(Of myProjectTimerClass)

    Function Compare(ByVal x As myProjectTimerClass, ByVal y As myProjectTimerClass) As Integer Implements IComparer(Of myProjectTimerClass).Compare
        ' DateDiff returns x minus y in whole seconds, so an x 30 seconds after y gives 30 and the
        ' list sorts oldest first. The week arguments do not affect a Second interval.
        Return DateDiff(DateInterval.Second, y.RecordTime, x.RecordTime, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
    End Function

End Class
