Partial Public Class networkLicensing

    ''' <summary>
    ''' Seat levels in the order of VerifyLicense.licCount: User, Work, Leader, HotF, TimeTrack,
    ''' MelrolinVP.
    ''' </summary>
    Private Shared ReadOnly seatLevels As Integer() = {1, 2, 3, 4, -20, 6}

    ''' <summary>
    ''' Takes, or with release hands back, this computer's seat of the network licence. The seats
    ''' are those the verified licence file counts (VerifyLicense.licCount); the used-licence file
    ''' in the network licence folder lists the computers holding one (computer, user, level,
    ''' date, borrowed, expiry). A computer already listed keeps its level, a borrowed licence
    ''' answers with its own level, and otherwise the highest level with a seat free (a seat
    ''' reserved in the options file is kept for its computer) is taken. Returns the level, or 0
    ''' when no seat is free (reported unless silent) or on release.
    ''' </summary>
    Public Shared Function getNetworkLicense(ByVal release As Boolean, ByVal silent As Boolean) As Integer
        If String.IsNullOrEmpty(Command.netLicenseFolder) OrElse Not IO.Directory.Exists(Command.netLicenseFolder) Then Return 0
        VerifyLicense.usedLicFile = Command.netLicenseFolder & "ZentaDexLicenses.txt"
        Dim rows As New List(Of String())
        If IO.File.Exists(VerifyLicense.usedLicFile) Then
            For Each ln As String In IO.File.ReadAllLines(VerifyLicense.usedLicFile)
                If Not String.IsNullOrWhiteSpace(ln) Then rows.Add(ln.Split(","c))
            Next
        End If
        Dim me1 As String = Command.computerName
        Dim mine As String() = rows.FirstOrDefault(Function(r) r(0).Equals(me1, StringComparison.OrdinalIgnoreCase))

        If release Then
            If mine Is Nothing OrElse (mine.Length > 4 AndAlso Utils.isTrue(mine(4))) Then Return 0
            rows.Remove(mine)
            IO.File.WriteAllLines(VerifyLicense.usedLicFile, rows.Select(Function(r) String.Join(",", r)))
            Return 0
        End If

        If IO.File.Exists(Command.borrowFile) Then Return CInt(getThisComputerBorrowedLicenseInfo(False, False))
        If mine IsNot Nothing AndAlso mine.Length > 2 AndAlso IsNumeric(mine(2)) Then Return CInt(mine(2))

        ' Seats reserved for other computers are not free.
        Dim reserved As String(,) = getReservedLicenses()
        Dim myReserved As Integer = 0
        Dim reservedByOthers As New Dictionary(Of Integer, Integer)
        If reserved IsNot Nothing Then
            For i As Integer = 0 To reserved.GetUpperBound(0)
                If reserved.GetUpperBound(1) < 1 OrElse Not IsNumeric(reserved(i, 1)) Then Continue For
                Dim lvl As Integer = CInt(reserved(i, 1))
                If reserved(i, 0).Trim.Equals(me1, StringComparison.OrdinalIgnoreCase) Then
                    myReserved = lvl
                ElseIf Not rows.Any(Function(r) r(0).Equals(reserved(i, 0).Trim, StringComparison.OrdinalIgnoreCase)) Then
                    reservedByOthers(lvl) = If(reservedByOthers.ContainsKey(lvl), reservedByOthers(lvl), 0) + 1
                End If
            Next
        End If
        Dim order As New List(Of Integer) From {6, 4, 3, 2, 1, -20}
        If myReserved <> 0 Then order.Insert(0, myReserved)
        For Each lvl As Integer In order
            Dim idx As Integer = Array.IndexOf(seatLevels, lvl)
            If idx < 0 Then Continue For
            Dim used As Integer = rows.Where(Function(r) r.Length > 2 AndAlso r(2).Trim = lvl.ToString).Count
            Dim held As Integer = If(reservedByOthers.ContainsKey(lvl), reservedByOthers(lvl), 0)
            If VerifyLicense.licCount(idx) - used - held > 0 Then
                rows.Add({me1, Command.userName, lvl.ToString, Date.Today.ToShortDateString, "False", ""})
                IO.File.WriteAllLines(VerifyLicense.usedLicFile, rows.Select(Function(r) String.Join(",", r)))
                Return lvl
            End If
        Next
        If Not silent Then MsgBox("No ZentaDex network license is free in " & Command.netLicenseFolder)
        Return 0
    End Function

End Class
