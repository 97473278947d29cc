' Loads worksheet and comma-separated data into zero-based String(,) grids, offers helpers to
' fill, search and enlarge such grids, and trims unused rows and columns from a workbook's active
' sheet through Excel interop. ExcelRead starts its own Excel instance, copies the active sheet's
' used values and closes Excel before it sizes, copies and optionally filters the result.
' ExcelReadCSV builds the same kind of grid from text lines. Both grids put the row index first
' and start at 0, which is the layout checkArrayForValue, initArray and addRowstoArray work on.
' ClearExcessRowsAndColumns instead works on a workbook and application the caller already has
' open, unprotecting the active sheet and restoring its saved protection flags at the end.
Imports Microsoft.Office.Interop

Partial Public Class Utils

    ''' <summary>
    ''' Finds the furthest row and column that hold a constant, a formula or the bottom-right cell
    ''' of a shape on the active sheet, then resets and clears or deletes every row and column
    ''' beyond them. Because On Error Resume Next is in force, a failed interop step is noticed only
    ''' where Err.Number is tested after it; any other failure is passed over silently.
    ''' </summary>
    Public Shared Sub ClearExcessRowsAndColumns(ByRef ActiveWorkBook As Excel.Workbook, ByRef xlapp As Excel.Application)


        If ActiveWorkBook Is Nothing Then Exit Sub
        On Error Resume Next
        Dim r As Excel.Range
        Dim LastRow As Long
        Dim LastCol As Long
        Dim Ar As Long
        Dim ac As Long
        Dim ws As Excel.Worksheet = DirectCast(ActiveWorkBook.ActiveSheet, Excel.Worksheet)

        Dim st As Object
        Dim Rng As Excel.Range
        Dim areaNum As Integer
        Dim areaCount As Integer

        Dim cShape As Excel.Shape

        Err.Clear()
        Rng = Nothing

        Dim blnwsProtect As Boolean
        Dim blnwsObjects As Boolean
        Dim blnwsScenarios As Boolean

        ' The three protection flags are saved before unprotecting so the Protect call at the end
        ' can restore the same combination.
        blnwsProtect = ws.ProtectContents
        blnwsObjects = ws.ProtectDrawingObjects
        blnwsScenarios = ws.ProtectScenarios

        'Unprotects the current worksheet
        ws.Unprotect("")

        ' Unprotect with an empty password raises error 1004 when the sheet has a real password;
        ' in that case nothing on the sheet is changed and only a message is shown.
        If Err.Number = 1004 Then
            Err.Clear()
            MsgBox("'" & ws.Name & "' is protected with a password and cannot be checked.", vbInformation)

        Else

            'Initialize the LastRow and LastCol with the smallest value possible
            LastRow = 0
            LastCol = 0

            ' SpecialCells raises error 1004 when no cell of the requested type exists, and the
            ' Union then fails too. The fallbacks below rely on this: Rng covers both kinds when
            ' both exist, and otherwise holds only the kind that exists.
            Rng = xlapp.Union(ws.UsedRange.SpecialCells(Excel.XlCellType.xlCellTypeConstants), ws.UsedRange.SpecialCells(Excel.XlCellType.xlCellTypeFormulas))


            If Err.Number = 1004 Then
                'If there are no constant or formula cells, then only consider
                'the constant cells
                Err.Clear()
                Rng = ws.UsedRange.SpecialCells(Excel.XlCellType.xlCellTypeConstants)
            End If

            If Err.Number = 1004 Then
                'If there are no constant cells, then consider only the formula cells
                Err.Clear()
                Rng = ws.UsedRange.SpecialCells(Excel.XlCellType.xlCellTypeFormulas)
            End If

            ' An error at this point means neither kind was found, so Rng is still Nothing from
            ' the reset above and the area scan below is skipped.
            If Err.Number <> 0 Then
                'If there are no constant or formula cells, then do the default processing
                'on the UsedRange of the worksheet

                Err.Clear()
                If ws.UsedRange.AddressLocal(, , Excel.XlReferenceStyle.xlA1) <> "$A$1" Then
                    ws.UsedRange.EntireRow.Hidden = False
                    ws.UsedRange.EntireColumn.Hidden = False
                    ' The height is first set to a value that differs from StandardHeight (12.75,
                    ' or 13 when the standard is already 12.75), and is set back to the standard
                    ' after the clear.
                    ws.UsedRange.EntireRow.RowHeight = IIf(ws.StandardHeight <> 12.75, 12.75, 13)
                    ws.UsedRange.EntireColumn.ColumnWidth = 10  'this is done so that if rows are cleared, then it makes no difference later on
                    ws.UsedRange.EntireRow.Clear()
                    ws.UsedRange.EntireColumn.ColumnWidth = ws.StandardWidth
                    If ws.StandardHeight < 1 Then       'sometimes the standardheight returned is 0, thus need to screen out
                        ws.UsedRange.EntireRow.RowHeight = 12.75
                    Else
                        ws.UsedRange.EntireRow.RowHeight = ws.StandardHeight
                    End If
                Else
                    ' A used range of only A1 counts as an empty sheet, so nothing is cleared.
                    Rng = Nothing
                End If
            End If

            'Find the last row and last column in the various areas of the range
            If Not Rng Is Nothing Then
                areaCount = Rng.Areas.Count
                For Each r In Rng.Areas
                    areaNum = areaNum + 1


                    ' Range("A1") on an area is relative to that area, so this gives its bottom
                    ' row. An area starting at B3 with 4 rows and 2 columns gives Ar = 3 + 4 - 1 =
                    ' 6 and ac = 2 + 2 - 1 = 3.
                    Ar = r.Range("A1").Row + r.Rows.Count - 1
                    ac = r.Range("A1").Column + r.Columns.Count - 1

                    'Store the final value of the LastRow and LastColumns
                    If ac > LastCol Then
                        LastCol = ac
                    End If

                    If Ar > LastRow Then
                        LastRow = Ar
                    End If

                Next

                ' Shapes also widen the kept region, so the rows and columns up to each shape's
                ' bottom-right cell are not cleared.
                For Each cShape In ws.Shapes
                    Ar = cShape.BottomRightCell.Row
                    ac = cShape.BottomRightCell.Column
                    If ac > LastCol Then
                        LastCol = ac
                    End If
                    If Ar > LastRow Then
                        LastRow = Ar
                    End If
                Next

                'Clear and delete all the rows after the LastRow
                'as long as the rows are less, compared to the total number of rows (65535)
                If LastRow < 65535 Then
                    ' Covers the rows from LastRow + 1 to the sheet's last row; for LastRow = 40
                    ' the address is "41:" followed by ws.Rows.Count.
                    Rng = ws.Rows(CStr(LastRow + 1) & ":" & CStr(ws.Rows.Count))
                    Rng.EntireRow.Hidden = False
                    Rng.EntireRow.RowHeight = IIf(ws.StandardHeight <> 12.75, 12.75, 13)
                    If ws.StandardHeight < 1 Then
                        Rng.RowHeight = 12.75
                    Else
                        Rng.RowHeight = ws.StandardHeight
                    End If
                    ' Reading Dependents raises an error when no cell refers into the range. When
                    ' there are dependents the rows are only cleared and keep their positions;
                    ' otherwise they are deleted.
                    st = Rng.Dependents
                    If Err.Number = 0 Then
                        Rng.Clear()
                    Else
                        Rng.Delete()
                    End If
                End If

                'Clear and delete all the columns after the LastColumn
                'as long as the columns are less, compared to the total number of columns on the sheet
                If LastCol < ws.Columns.Count Then
                    Rng = ws.Range(ws.Cells(1, LastCol + 1), ws.Cells(1, ws.Columns.Count)).EntireColumn
                    Rng.EntireColumn.Hidden = False
                    Rng.ColumnWidth = 18
                    Rng.EntireColumn.ColumnWidth = ws.StandardWidth
                    ' Resets the error state so the Dependents test reflects only this column
                    ' range.
                    Err.Clear()
                    st = Rng.Dependents
                    If Err.Number = 0 Then
                        Rng.Clear()
                    Else
                        Rng.Delete()
                    End If
                End If
            End If

        End If

        ' Runs on every path past the Nothing check and re-protects the sheet with an empty
        ' password and the flags saved at the start.
        ws.Protect("", Contents:=blnwsProtect, DrawingObjects:=blnwsObjects, Scenarios:=blnwsScenarios)
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Returns Object: False for an empty name, Nothing for a missing file or a filter with no
    ''' match, and otherwise a zero-based String(,) of the active sheet's used values.
    ''' checkColforVal &gt;= 0 keeps the rows whose given column contains lookForVal, and -2 keeps
    ''' the rows where any column does, in both cases ignoring case.
    ''' </summary>
    Public Shared Function ExcelRead(ByVal FileName As String, Optional ByVal cols As Long = 0, Optional ByVal rows As Long = 0, Optional ByVal stopOnEmpty As Boolean = False, Optional ByVal checkColforVal As Integer = -1, Optional ByVal lookForVal As String = "")

        If FileName = "" Or FileName Is Nothing Then
            ExcelRead = False
            Exit Function
        End If

        If Not System.IO.File.Exists(FileName) Then
            MsgBox("File " & FileName & " does not exist")
            ExcelRead = Nothing
            Exit Function
        End If

        Dim xlapp As New Excel.Application
        Dim wbook As Excel.Workbook = Nothing
        Dim arr(,) As Object
        Try
            ' Opens the file read-only and without updating links.
            wbook = xlapp.Workbooks.Open(FileName, 0, True)
            ' UsedRange.Value is a 1-based two-dimensional array, or a single value for a one-cell range.
            Dim usedVal As Object = DirectCast(wbook.Worksheets.Application.ActiveSheet, Excel.Worksheet).UsedRange.Value         'Get arrays of the used range.
            If TypeOf usedVal Is Object(,) Then
                arr = DirectCast(usedVal, Object(,))
            Else
                ReDim arr(1, 1)
                arr(1, 1) = usedVal
            End If
        Finally
            ' The Finally block closes the workbook and quits this private Excel instance even
            ' when the read fails, so everything after it works only on the copied arr.
            If wbook IsNot Nothing Then wbook.Close()
            xlapp.Quit()
            ExcelKill(xlapp)
        End Try
        Dim x, y As Integer
        Dim a, b As Integer
        Dim x1, y1 As Integer
        ' x1 and y1 end as the 1-based row and column of the furthest non-blank cell, each tracked
        ' on its own; cells holding only whitespace do not count.
        For x = arr.GetLowerBound(0) To arr.GetUpperBound(0)
            For y = arr.GetLowerBound(0) To arr.GetUpperBound(1)
                If Not arr(x, y) Is Nothing Then
                    If Not String.IsNullOrWhiteSpace(arr(x, y)) Then
                        If (x > x1) Then x1 = x
                        If (y > y1) Then y1 = y
                    End If
                End If
            Next
        Next


        If rows = 0 Then
            rows = x1
        Else
            ' A row count from the caller is widened by one, so rows = 5 gives indices 0 to 5,
            ' whereas the default with x1 = 5 gives indices 0 to 4.
            rows = rows + 1
        End If
        If cols = 0 Then
            cols = y1
        Else
            cols = cols + 1
        End If

        ' Every cell starts as an empty string, so blank or unfilled positions read as "" rather
        ' than Nothing, which the ToLower and Contains calls in the filters below depend on.
        Dim outputarr(rows - 1, cols - 1) As String
        For x = outputarr.GetLowerBound(0) To outputarr.GetUpperBound(0)
            For y = outputarr.GetLowerBound(1) To outputarr.GetUpperBound(1)
                outputarr(x, y) = ""
            Next
        Next


        Try
            ' Excel's 1-based positions move down by one. If arr is larger than the grid, the
            ' indexing raises, the Catch reports the failing a,b pair, and every later cell in row
            ' order stays empty.
            For a = 1 To arr.GetUpperBound(0)
                For b = 1 To arr.GetUpperBound(1)
                    If Not arr(a, b) Is Nothing Then
                        outputarr(a - 1, b - 1) = arr(a, b).ToString
                    End If
                Next
            Next
        Catch ex As Exception
            MsgBox("Failed Excel read:  " & ex.Message & ":" & a.ToString & "," & b.ToString)
        End Try


        If checkColforVal > -1 Then
            Dim cnt As Integer = 0
            For x = 0 To outputarr.GetUpperBound(0)
                ' An empty lookForVal matches every row, because Contains of an empty string is
                ' always True.
                If outputarr(x, checkColforVal).ToLower.Contains(lookForVal.ToLower) Then
                    cnt = cnt + 1
                End If
            Next

            If cnt = 0 Then
                ExcelRead = Nothing
            Else
                ' A second pass copies the matching rows, in their original order, into a grid
                ' sized exactly to the count.
                Dim outputarr2(cnt - 1, outputarr.GetUpperBound(1)) As String
                cnt = 0
                For x = 0 To outputarr.GetUpperBound(0)
                    If outputarr(x, checkColforVal).ToLower.Contains(lookForVal.ToLower) Then
                        For y = 0 To outputarr.GetUpperBound(1)
                            outputarr2(cnt, y) = outputarr(x, y)
                        Next
                        cnt = cnt + 1
                    End If
                Next
                ExcelRead = outputarr2
            End If
        ElseIf checkColforVal = -2 Then

            Dim cnt As Integer = 0
            For x = 0 To outputarr.GetUpperBound(0)
                For y = 0 To outputarr.GetUpperBound(1)
                    ' Exit For stops at the first matching cell, so a row is counted and copied
                    ' only once however many of its cells match.
                    If outputarr(x, y).ToLower.Contains(lookForVal.ToLower) Then
                        cnt = cnt + 1
                        Exit For
                    End If
                Next
            Next

            If cnt = 0 Then
                ExcelRead = Nothing
            Else
                Dim outputarr2(cnt - 1, outputarr.GetUpperBound(1)) As String
                cnt = 0
                For x = 0 To outputarr.GetUpperBound(0)
                    For y = 0 To outputarr.GetUpperBound(1)
                        If outputarr(x, y).ToLower.Contains(lookForVal.ToLower) Then
                            For z = 0 To outputarr.GetUpperBound(1)
                                outputarr2(cnt, z) = outputarr(x, z)
                            Next
                            cnt = cnt + 1
                            Exit For
                        End If
                    Next
                Next
                ExcelRead = outputarr2
            End If

        Else
            ' Any other checkColforVal, including the default -1, returns the full grid.
            ExcelRead = outputarr
        End If
    End Function

    ''' <summary>
    ''' Fills a zero-based grid in place and also returns it. With onlyNothingVals, VB string
    ''' comparison treats Nothing and "" as equal, so both kinds of cell receive val and any other
    ''' text is kept.
    ''' </summary>
    Public Shared Function initArray(ByRef arr(,) As String, Optional ByVal val As String = "", Optional ByVal onlyNothingVals As Boolean = False)
        For x = 0 To arr.GetUpperBound(0)
            For y = 0 To arr.GetUpperBound(1)
                If onlyNothingVals Then
                    If arr(x, y) = Nothing Then
                        arr(x, y) = val
                    End If
                Else
                    arr(x, y) = val
                End If
            Next
        Next
        initArray = arr
    End Function

    ''' <summary>
    ''' Unlike the grid version, this fills only Nothing entries; an existing "" is left as it is.
    ''' </summary>
    Public Shared Function initArray(ByRef arr() As String, Optional ByVal val As String = "")
        For x = 0 To arr.GetUpperBound(0)
            If arr(x) Is Nothing Then arr(x) = val
        Next
        initArray = arr
    End Function


    ''' <summary>
    ''' Returns the index of the first row, scanning row by row and left to right, that has a cell
    ''' equal to val (matchAll) or containing it, and -1 when no row does. Without matchCase, val is
    ''' lowered once and each cell is lowered as it is compared: val "cost" and cell "Total Cost"
    ''' give "total cost".Contains("cost"), which returns that row.
    ''' </summary>
    Public Shared Function checkArrayForValue(ByVal arr(,) As String, ByVal val As String, Optional ByVal checkCol As Integer = -1, Optional ByVal matchAll As Boolean = False, Optional ByVal matchCase As Boolean = False) As Integer
        If Not matchCase Then val = val.ToLower()

        Dim cstart As Integer = 0
        Dim cend As Integer = arr.GetUpperBound(1)
        ' Any checkCol other than -1 limits the scan to that one column.
        If checkCol <> -1 Then
            cstart = checkCol
            cend = checkCol
        End If

        For x As Integer = 0 To arr.GetUpperBound(0)
            For y As Integer = cstart To cend
                If matchCase Then
                    If matchAll Then
                        If val = arr(x, y) Then
                            checkArrayForValue = x
                            Exit Function
                        End If
                    Else
                        If arr(x, y).Contains(val) Then
                            checkArrayForValue = x
                            Exit Function
                        End If
                    End If
                Else
                    If matchAll Then
                        If val = arr(x, y).ToLower() Then
                            checkArrayForValue = x
                            Exit Function
                        End If
                    Else
                        If arr(x, y).ToLower.Contains(val) Then
                            checkArrayForValue = x
                            Exit Function
                        End If
                    End If
                End If
            Next
        Next
        checkArrayForValue = -1

    End Function

    ''' <summary>
    ''' Returns a new grid with the given number of extra rows at the bottom and the same columns.
    ''' The new rows hold "" because initArray fills the whole copy first, so a 3 by 4 grid with
    ''' rows = 2 becomes 5 by 4 with rows 3 and 4 empty.
    ''' </summary>
    Public Shared Function addRowstoArray(ByVal arr(,) As String, Optional ByVal rows As Integer = 1) As String(,)
        Dim tmp2(,) As String = New String(arr.GetUpperBound(0) + rows, arr.GetUpperBound(1)) {}
        initArray(tmp2)
        For x = 0 To arr.GetUpperBound(0)
            For y = 0 To arr.GetUpperBound(1)
                tmp2(x, y) = arr(x, y)
            Next
        Next
        Return tmp2
    End Function


    ''' <summary>
    ''' Reads a comma-separated file into a zero-based String(,) with one row per line in two
    ''' passes: the first counts the lines and finds the widest one, and the second fills the grid.
    ''' Returns Nothing when the file is missing and False when it cannot be opened.
    ''' </summary>
    Public Shared Function ExcelReadCSV(ByVal FileName As String)

        If Dir(FileName) = "" Then
            MsgBox(FileName & " does not exist")
        Else
            Dim values As Array ' holds data once split
            Dim myStreamReader As System.IO.StreamReader ' to read from file
            Dim row As Integer
            Dim maxcol As Integer = 0

            Try ' try to read file
                myStreamReader = System.IO.File.OpenText(FileName)
            Catch ex As Exception
                MsgBox(ex.Message & ex.StackTrace)
                ExcelReadCSV = False
                Exit Function
            End Try

            ' file is okay read it
            Do While myStreamReader.EndOfStream = False
                values = Split(myStreamReader.ReadLine(), ",")
                ' UBound of the split array is the highest field index, so a line with three
                ' fields gives 2, and the grid gets maxcol + 1 columns.
                If UBound(values, 1) > maxcol Then maxcol = UBound(values, 1)
                row = row + 1
            Loop

            ' Rewinding the base stream alone is not enough, because the reader still holds
            ' buffered text; discarding it makes the second pass start again at the first line.
            myStreamReader.BaseStream.Seek(0, IO.SeekOrigin.Begin)
            myStreamReader.DiscardBufferedData()

            Dim tmp2(row - 1, maxcol) As String

            For x = 0 To row - 1
                values = Split(myStreamReader.ReadLine(), ",")
                ' Lines with fewer fields than the widest leave their trailing cells as Nothing,
                ' not "": for lines "a,b" and "c,d,e", cell (0, 2) is Nothing.
                For y = 0 To UBound(values, 1)
                    tmp2(x, y) = values(y)
                Next
            Next

            myStreamReader.Close()

            ExcelReadCSV = tmp2
        End If

    End Function

End Class
