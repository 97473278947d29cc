Module extensionsModule
    <System.Runtime.CompilerServices.Extension()> _
    Public Function myGetFirstDayofWeek(x As Date) As Integer

        ' Returns the week number of the year from the current culture's calendar, not a day, with
        ' weeks starting Monday and week 1 being the week that contains January 1.
        Return Globalization.DateTimeFormatInfo.CurrentInfo.Calendar.GetWeekOfYear(x, Globalization.CalendarWeekRule.FirstDay, DayOfWeek.Monday)

    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function myToString(sl As List(Of String), sep As String) As String
        Dim result As String = ""
        For Each s As String In sl
            ' Matching is a case-insensitive substring test against everything joined so far, so
            ' "ab" is skipped after "Cab" and an empty string is always skipped.
            If Not result.ToLower.Contains(s.ToLower) Then
                result += s + sep
            End If
        Next
        ' Drops the single trailing separator added by the loop.
        If Not String.IsNullOrEmpty(sep) AndAlso result.EndsWith(sep, StringComparison.Ordinal) Then result = result.Substring(0, result.Length - sep.Length)
        Return result
    End Function


    <System.Runtime.CompilerServices.Extension()> _
    Public Function firstDayofWeek(indate As DateTime) As String
        Dim oneday As New TimeSpan(1, 0, 0, 0)

        ' Steps back one day at a time, at most six steps; a Monday comes back unchanged with its
        ' time of day kept.
        While Not indate.DayOfWeek = DayOfWeek.Monday
            indate = indate.Subtract(oneday)
        End While
        ' The Date is implicitly converted to a String in the current culture's format.
        Return indate

    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function asNumber(str As String) As String
        If String.IsNullOrEmpty(str) Then
            ' The Integer 0 is converted to the string "0".
            Return 0
        Else
            Return str
        End If
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function frmSecstoHours(sec As Long) As String
        ' Example: 3725 seconds gives hours 1, mins (3725-3600)\60 = 1, secs 5, so "1:01:05";
        ' hours are never padded.
        Dim hours As Long = sec \ 3600
        Dim mins As Long = (sec - 3600 * hours) \ 60
        Dim secs As Long = sec - 3600 * hours - 60 * mins

        Return hours.ToString & ":" & myPadNum(mins, 2) & ":" & myPadNum(secs, 2)
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function myPadNum(i As Long, Optional sPlaces As Integer = 16) As String
        Return i.ToString.PadLeft(sPlaces, "0")
    End Function


    <System.Runtime.CompilerServices.Extension()> _
    Public Function myRepeat(value As String, Optional repeat As Integer = 2) As String

        For a As Integer = 1 To repeat
            ' Appends to the implicit return variable, so a repeat below 1 returns Nothing.
            myRepeat += value
        Next


    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function myrowtoSingleArray(value As String(,), row As Integer, Optional startcol As Integer = 0, Optional endcol As Integer = -1) As String()
        ' An endcol of -1 means through the last column of the second dimension.
        If endcol = -1 Then endcol = value.GetUpperBound(1)
        Dim result(endcol - startcol) As String

        For a As Integer = startcol To endcol
            result(a - startcol) = value(row, a)
        Next

        Return result
    End Function

    ''' <summary>
    ''' On a match, index gets the zero-based position of the first matching ID; otherwise it is
    ''' left unchanged.
    ''' </summary>
    Function myContainsID(procinf As List(Of myProjectTimerClass), id As Integer, Optional ByRef index As Integer = -1) As Boolean

        Dim _i As Integer = 0

        For Each t As myProjectTimerClass In procinf
            If t.ID.Equals(id) Then
                index = _i
                Return True
            End If
            _i += 1
        Next

        Return False

    End Function

    Function myWrap(value As String, Optional wrapchar As String = """", Optional mustHaveCRorQuote As Boolean = False) As String
        If String.IsNullOrWhiteSpace(value) Then
            Return wrapchar & wrapchar
        End If

        ' With mustHaveCRorQuote set, a value that has no double quote, line feed or comma is
        ' returned bare.
        If mustHaveCRorQuote AndAlso (Not value.Contains("""") And Not value.Contains(vbLf) And Not value.Contains(vbCrLf) And Not value.Contains(",")) Then
            'must have no line breaks in this case
            Return value
        End If


        ' Wraps unless the value already starts and ends with wrapchar, doubling embedded double
        ' quotes as in CSV.
        If Not value(0).ToString().Equals(wrapchar) Or Not value(value.Length - 1).ToString().Equals(wrapchar) Then
            If value.Contains("""") Then value = value.Replace("""", """""")
            Return wrapchar & value & wrapchar

        End If

        Return value
    End Function

End Module
