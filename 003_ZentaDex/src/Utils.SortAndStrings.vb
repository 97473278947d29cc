' Shared helpers on Utils for sorting delimited text and 2-D string arrays, converting between
' text and arrays, parsing colours, formatting points and laying items out in rows. Sorting runs
' through sortMyArray. It flattens an array into comma-separated lines, with swapVBItems hiding
' line breaks and commas inside cells. It then passes the lines to sortListNumericMulti, which
' orders them by keys built through sortValue, rebuilds the array with stringToArray and restores
' the hidden characters. Field and column numbers given to the sorters are 1-based. The sorters
' catch exceptions line by line, so a line that cannot produce a key is dropped from the output
' and the sort carries on.
Imports System.CodeDom
Imports System.Reflection.Emit
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.DB.Visual
Imports Microsoft.Win32
Imports System.ComponentModel
Partial Public Class Utils
    ''' <summary>
    ''' Version of sortListNumericMulti that multiple sorting fields
    ''' </summary>
    Public Shared Function sortListNumericMulti(ulist As String, Optional splitChar As String = vbCrLf,
                                                Optional fieldSplitChar As String = ",", Optional keyed As Boolean = False,
                                                Optional keysSplitChar As String = ":",
                                                Optional ByVal sortByField() As Integer = Nothing
                                                ) As String
        ' Sort fields are 1-based field numbers. With none given, field 1 is used; otherwise zeros
        ' are removed, so {0, 3, 2} sorts by field 3 and then by field 2.
        Dim i As Integer
        If sortByField Is Nothing Then
            ReDim sortByField(0)
            sortByField(0) = 1
        Else
            Dim l1 As New List(Of Integer)()
            For i = 0 To sortByField.GetUpperBound(0)
                If sortByField(i) <> 0 Then l1.Add(sortByField(i))
            Next
            sortByField = l1.ToArray
        End If

        Dim MySortedList As New SortedList
        ' Double quotes are swapped for character 127 while sorting and restored at the end, so
        ' quotes never become part of a key; the whole text is trimmed first.
        ulist = ulist.Replace(ControlChars.Quote, Chr(127)).Trim
        Dim listArray() As String = ulist.Split(splitChar)
        Dim n_fields As Integer = sortByField.GetUpperBound(0)
        Dim numericSort(n_fields) As Boolean
        Dim numericCheck(n_fields) As Boolean

        ' Whether a sort field is compared numerically is decided once from all lines, so every
        ' line uses the same mode for that field.
        For i = 0 To n_fields
            numericSort(i) = numericSortrequired(listArray, sortByField(i), fieldSplitChar)
        Next

        Dim key As String = ""
        i = 0
        For i = 0 To UBound(listArray)
            Try
                key = ""
                For j As Integer = 0 To n_fields
                    If sortByField(j) <> 0 Then
                        ' Each field value is padded to 50 characters before the separator is
                        ' added, so every first-field segment ends at the same position and the
                        ' next field only breaks ties. A line with too few fields throws inside
                        ' sortValue and is dropped by the Catch.
                        Dim val As String = (sortValue(listArray(i), sortByField(j), fieldSplitChar, keyed, keysSplitChar, 4, numericSort(j)).ToString.PadRight(50)) & keysSplitChar
                        If val IsNot Nothing Then key &= val
                    End If
                Next

                ' Trailing separators and padding are removed, so a key made only of padding and
                ' separators ends up empty and its line is skipped.
                key = key.trimEnd(keysSplitChar).trimEnd(" ")
                If String.IsNullOrEmpty(key) Then
                    Continue For
                End If
                ' Lines with equal keys are kept: later ones are appended to the first, joined by
                ' splitChar, so they come out together in input order.
                If Not MySortedList.ContainsKey(key) Then
                    MySortedList.Add(key, listArray(i).Trim)
                Else
                    Dim idx As Integer = MySortedList.IndexOfKey(key)
                    Dim tval As String = listArray(i).Trim
                    Dim newval As String = MySortedList.Item(key) & splitChar & tval
                    MySortedList.Item(key) = newval 'if key is duplicated then append value.
                End If

            Catch ex As Exception
            End Try
        Next

        Dim str As String = ""
        ' SortedList returns its values in key order, so joining them gives the sorted text;
        ' quotes are restored and the last separator trimmed afterwards.
        For i = 0 To MySortedList.Count - 1
            str &= MySortedList.GetByIndex(i).ToString & splitChar
        Next

        Return str.Replace(Chr(127), ControlChars.Quote).trimEnd(splitChar)
    End Function

    ''' <summary>
    ''' Checks only one field in the string and sorts on this field only
    ''' </summary>
    Public Shared Function sortListNumericNew(ulist As String, Optional splitChar As String = vbCrLf,
                                      Optional fieldSplitChar As String = ",", Optional keyed As Boolean = False,
                                      Optional keysSplitChar As String = ":",
                                      Optional ByVal sortByField As Integer = 1
                                      ) As String
        ' Only one field is compared, and no quote swapping is done. The key is the sort value
        ' followed by the whole trimmed line, so lines with equal sort values are ordered by their
        ' text. A line repeated exactly makes Add throw, and only its first copy is kept.
        Dim MySortedList As New SortedList
        Dim listArray() As String = ulist.Split(splitChar)
        Dim numericSort As Boolean = numericSortrequired(listArray, sortByField, fieldSplitChar)
        Dim key As String = ""
        Dim i As Integer = 0
        For i = 0 To UBound(listArray)
            Try
                If String.IsNullOrWhiteSpace(listArray(i)) Then Continue For
                key = sortValue(listArray(i), sortByField, fieldSplitChar, keyed, keysSplitChar, 4, numericSort)
                ' sortValue returns Nothing for a line made only of field separators, and such
                ' lines are left out.
                If key IsNot Nothing Then
                    MySortedList.Add(key & listArray(i).Trim, listArray(i).Trim)
                End If
            Catch ex As Exception
            End Try
        Next

        Dim str As String = ""
        For i = 0 To MySortedList.Count - 1
            str &= MySortedList.GetByIndex(i).ToString & splitChar
        Next

        Return str.trimEnd(splitChar)
    End Function
    ''' <summary>
    ''' Sorts the rows of a 2-D array by a text round trip. Null cells become empty fields. Trailing
    ''' commas of each row are trimmed before sorting. stringToArray then sizes the result by the
    ''' widest line.
    ''' </summary>
    Public Shared Function sortMyArray(ByVal vals(,) As String, _
Optional ByVal sortByFieldsBase1() As Integer = Nothing, _
Optional ByVal pars() As String = Nothing, Optional ByVal vbSwap As Boolean = True, Optional ByVal subtractOnetoSortCol As Boolean = False) As String(,)
        Dim s1 As String = ""
        If sortByFieldsBase1 Is Nothing Then
            ReDim sortByFieldsBase1(0)
            sortByFieldsBase1(0) = 1
        End If
        ' Line breaks and commas inside cells are replaced with tokens so they cannot split rows
        ' or fields. A copy is swapped, so the caller's array is left as it was.
        If vbSwap Then vals = ZentaDex.Utils.swapVBItems(CType(vals.Clone(), String(,)), False, True)
        For i As Integer = 0 To vals.GetUpperBound(0)
            For j As Integer = 0 To vals.GetUpperBound(1)
                If vals(i, j) IsNot Nothing Then s1 &= vals(i, j)
                s1 &= ","
            Next
            s1 = s1.trimEnd(",") & vbCrLf
        Next
        ' Each row became one CRLF-terminated line, and Trim removes the final line break so no
        ' empty last line reaches the sorter.
        s1 = s1.Trim

        ' This also changes the caller's array. Field 1 is left as 1, because
        ' sortListNumericMulti drops a field of 0.
        If subtractOnetoSortCol Then
            For i As Integer = 0 To sortByFieldsBase1.GetUpperBound(0)
                If sortByFieldsBase1(i) > 1 Then sortByFieldsBase1(i) -= 1
            Next
        End If

        s1 = sortListNumericMulti(s1, vbCrLf, ",", False, ":", sortByFieldsBase1)

        ' Header values in pars are joined into a first line placed before the sorted rows, so the
        ' header lands at row 0 and is never sorted.
        Dim pars1 As String = Nothing
        If pars IsNot Nothing Then
            For i As Integer = 0 To pars.GetUpperBound(0)
                pars1 &= pars(i) & ","
            Next
            pars1 = pars1.trimEnd(",") & vbCrLf & s1
        Else
            pars1 = s1
        End If

        ' stringToArray trims every cell. vals1 is a new array, so swapping the tokens back to
        ' line breaks and commas in place does not touch the caller's data.
        Dim vals1(,) As String = ZentaDex.Utils.stringToArray(pars1)
        If vbSwap Then
            vals1 = swapVBItems(vals1, True, True)
        End If

        Return vals1
    End Function
    ''' <summary>
    ''' Parameters are ordered by parComparer through a SortedSet. Any two that the comparer calls
    ''' equal keep only the first, since SortedSet.Add ignores duplicates. The sorted items are
    ''' inserted into a new ParameterSet.
    ''' </summary>
    Public Shared Function sortParameterSet(ByVal parSet As ParameterSet) As ParameterSet
        Dim s1 As New SortedSet(Of Parameter)(New parComparer)
        For Each par As Parameter In parSet
            s1.Add(par)
        Next

        Dim parSet2 As New ParameterSet
        For i As Integer = 0 To s1.Count - 1
            parSet2.Insert(s1.ElementAt(i))
        Next
        Return parSet2
    End Function
    Public Shared Function sortStringAsSortedList(ulist As String) As SortedList
        ' Keys are the trimmed lines, so enumeration follows text order. Splitting on CR alone
        ' leaves the LF of each CRLF at the start of the next segment, and Trim removes it.
        Dim lines() As String = ulist.Split(vbCr)
        Dim mysortedlist As New SortedList
        ' The empty segment after a final line break is not added. A repeated trimmed line makes Add
        ' throw, so the first index is kept. Values are the original line indexes.
        For i As Integer = 0 To UBound(lines)
            Try
                lines(i) = lines(i).Trim
                If i = UBound(lines) AndAlso lines(i) = "" Then Continue For
                mysortedlist.Add(lines(i), i)
            Catch ex As Exception
            End Try
        Next
        Return mysortedlist
    End Function
    Public Shared Function sortValue(str As String, Optional ByVal field As Integer = 1,
        Optional fieldsplitChar As String = ",",
        Optional ByVal keyed As Boolean = True,
        Optional keysplitChar As String = ":",
        Optional ByVal maxNumPadding As Integer = 8,
        Optional numericSort As Boolean = True) As Object
        ' Returns the text a line sorts by, with 1-based fields. With keyed set, only the trimmed
        ' text after the first keysplitChar is used, e.g. field 2 of "a:1,Width: 12" gives "12".
        ' With numericSort set, the first number found is replaced wherever it occurs by
        ' padStrNum(firstnum, maxNumPadding). The number checks use And, so findFirstNum runs even
        ' when numericSort is False.
        Dim y As String
        ' Empty text, or text made only of separators, has no value and gives Nothing.
        If str.Replace(fieldsplitChar, "").Length = 0 Then Return Nothing
        ' Text without any separator is treated as a single field, whatever field number is asked
        ' for.
        If Not str.Contains(fieldsplitChar) Then
            If findFirstNum(str, 1) IsNot Nothing And numericSort Then
                Dim firstnum As String = findFirstNum(str, 1)
                Return str.Replace(firstnum, padStrNum(firstnum, maxNumPadding))
            Else
                Return str
            End If
        End If

        ' A field number beyond the line's field count, or below 1, throws
        ' IndexOutOfRangeException; the sorting callers catch this and drop the line.
        y = str.Split(fieldsplitChar)(field - 1)
        If keyed Then
            ' A keyed field must contain keysplitChar, otherwise index 1 is out of range and this
            ' throws.
            Dim s2 As String = y.Split(keysplitChar)(1).Trim
            If findFirstNum(s2, 1) IsNot Nothing And numericSort Then
                Dim firstnum As String = findFirstNum(s2, 1)
                Return s2.Replace(firstnum, padStrNum(firstnum, maxNumPadding))
            Else
                Return s2
            End If
        Else
            ' Unkeyed field text is not trimmed, so a space after the separator stays part of the
            ' value.
            Dim firstnum As String = findFirstNum(y, 1)
            If firstnum IsNot Nothing And numericSort Then
                Return y.Replace(firstnum, padStrNum(firstnum, maxNumPadding))
            Else
                Return y
            End If
        End If
    End Function
    Public Shared Function spaceFill(cnt As Integer) As String
        ' Returns cnt spaces; a zero or negative count gives an empty string.
        Dim strint As String = ""
        For i As Integer = 1 To cnt
            strint &= " "
        Next
        Return strint
    End Function
    Public Shared Function spaceViewPortsOnPage _
           (vals(,) As String, xItemGap As Double, yItemGap As Double) As String(,)
        ' Lays items left to right in rows that stack downward. It reads width (0), height (1) and
        ' group number (4), where -1 skips an item, and writes x (2), y (3) and row height (6).
        ' Example: widths 10 and 20, heights 5 and 8, both in group 1, gaps 2 and 3, give x 0 and
        ' 12, y -3 and row height 8. ReDim Preserve may change only the last dimension, so all
        ' rows are kept.
        ReDim Preserve vals(vals.GetUpperBound(0), 7)
        Dim x As Double = 0
        Dim y As Double = 0
        Dim rowHeight As Double = 0
        Dim i1 As Object = 0
        Dim lastPageNum As Integer = 0

        For i As Integer = 0 To vals.GetUpperBound(0)
            If vals(i, 4) <> -1 Then
                Dim pageNum As Integer = vals(i, 4)
                Dim rowNum As Integer = vals(i, 5)
                Dim pageGapX As Double = vals(i, 0)
                Dim viewheight As Double = vals(i, 1)
                ' A change in column 4 ends the current row and starts a new one at x = 0.
                If lastPageNum <> pageNum Then
                    ' Back-fills the finished row now that its tallest item is known. Skipped
                    ' items whose indexes fall inside this range also receive these values.
                    For j As Integer = i1 To i - 1
                        vals(j, 6) = rowHeight
                        vals(j, 3) = y
                    Next
                    i1 = i : x = 0
                    ' y moves down by the height of the row just finished, read before rowHeight
                    ' is reset to the new row's first item.
                    y -= rowHeight + yItemGap : rowHeight = viewheight
                Else
                    If viewheight > rowHeight Then rowHeight = viewheight
                End If
                vals(i, 2) = x
                x += CDbl(vals(i, 0)) + xItemGap
                vals(i, 3) = y
                vals(i, 6) = rowHeight
                lastPageNum = pageNum
            End If
        Next
        ' The last row is never closed inside the loop, so it is filled here.
        For j As Integer = i1 To vals.GetUpperBound(0)
            vals(j, 6) = rowHeight
            vals(j, 3) = y
        Next

        Return vals
    End Function
    Public Shared Function string2drawingColor(str As String, _
                                     Optional ByVal sep As String = ":", _
                           Optional ByVal BlackAsWhite As Boolean = False) As System.Drawing.Color
        ' Parses "r:g:b" into an opaque colour, e.g. "255:0:0" gives red. For a structure, Nothing
        ' gives the default Color, equal to Color.Empty, for blank, unseparated or too-short text.
        ' Parts beyond the third are ignored. Non-numeric parts make CInt throw, and values
        ' outside 0–255 make FromArgb throw.
        If String.IsNullOrWhiteSpace(str) Then Return Nothing
        If str.Contains(sep) Then
            ' Only the exact text 0:0:0 is mapped to white; other spellings such as 00:0:0 are
            ' not.
            If BlackAsWhite AndAlso str = "0" & sep & "0" & sep & "0" Then str = "255" & sep & "255" & sep & "255"

            Dim s1() As String = str.Split(sep)
            If s1.GetUpperBound(0) >= 2 Then
                Return System.Drawing.Color.FromArgb(255, CInt(s1(0)), CInt(s1(1)), CInt(s1(2)))
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Converts a delimited string to a new revit color.
    ''' </summary>
    Public Shared Function string2RevitColor(str As String, _
                                     Optional ByVal sep As String = ":") As Autodesk.Revit.DB.Color
        ' Requires exactly three parts, and any other count returns Nothing. CByte throws for
        ' non-numeric values or values outside 0–255.
        If String.IsNullOrWhiteSpace(str) Then Return Nothing
        If str.Contains(sep) Then
            Dim s1() As String = str.Split(sep)
            If s1.GetUpperBound(0) = 2 Then
                Return New Autodesk.Revit.DB.Color(CByte(s1(0)), CByte(s1(1)), CByte(s1(2)))
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function
    Public Shared Function stringAsChars(str As String) As String
        ' Puts each character on its own line as the quoted character, " : " and its Asc code. An
        ' empty string returns Nothing, since strout is never assigned.
        Dim strout As String
        For i As Integer = 0 To str.Length - 1
            Dim char1 As Char = str.Substring(i, 1)
            strout &= """" & char1 & """" & " : " & Asc(char1) & vbCrLf
        Next
        Return strout
    End Function
    ''' <summary>
    ''' Parses string to a two dimensional array.
    ''' </summary>
    ''' <param name="dropFirstVal">Set true if first value of the string i.e. at zero is not handled.</param>
    Public Shared Function stringToArray(ByVal str As String, Optional ByVal dropFirstVal As Boolean = False, _
       Optional ByVal splitLineChar As String = vbCrLf, _
       Optional ByVal fieldSplitChar As String = ",", _
       Optional nRows As Integer = -1, Optional nCols As Integer = -1) As String(,)
        ' Upper bounds are the last non-blank line index and the widest line's last field index,
        ' e.g. lines "a,b" and "c" give a 2 by 2 array whose row 1 holds "c" and an empty cell.
        ' Lines and fields are trimmed. Empty fields are not written, so they keep what initArray
        ' set.
        If str Is Nothing Then Return Nothing
        Dim rows() As String = str.Split(splitLineChar)

        Dim nrow1 As Long = rows.GetUpperBound(0)
        If rows(rows.GetUpperBound(0)).Trim.Length = 0 Then nrow1 -= 1
        Dim ncol1 As Long
        Dim row As Integer
        For row = 0 To nrow1
            Dim cells() As String = rows(row).Trim.Split(fieldSplitChar)
            If cells.GetUpperBound(0) > ncol1 Then ncol1 = cells.GetUpperBound(0)
        Next
        ' With dropFirstVal, the first field of each line is discarded and the rest shift one
        ' column left, so one column fewer is needed.
        If dropFirstVal Then ncol1 -= 1

        Dim n_rows As Long = nrow1
        ' nRows and nCols are upper bounds, not counts, and can only enlarge the array, never cut
        ' lines off.
        If nRows <> -1 And nRows > n_rows Then n_rows = nRows
        If nCols <> -1 And nCols > ncol1 Then ncol1 = nCols

        Dim str1(n_rows, ncol1) As String
        ZentaDex.Utils.initArray(str1, "", False)

        For row = 0 To n_rows
            ' When nRows enlarges the array beyond the lines available, the extra rows stay as
            ' initialised.
            If row > rows.GetUpperBound(0) Then Exit For
            If String.IsNullOrEmpty(rows(row)) Then Continue For

            Dim cells() As String = rows(row).Trim.Split(fieldSplitChar)
            If dropFirstVal Then
                For colm As Integer = 0 To cells.GetUpperBound(0) - 1
                    If Not String.IsNullOrEmpty(cells(colm + 1)) Then str1(row, colm) = cells(colm + 1).Trim
                Next
            Else
                For colm As Integer = 0 To cells.GetUpperBound(0)
                    If Not String.IsNullOrEmpty(cells(colm)) Then str1(row, colm) = cells(colm).Trim
                Next
            End If
        Next
        Return str1
    End Function
    Public Shared Function stringToArrayNoTrim(ByVal str As String, Optional ByVal dropFirstVal As Boolean = False, _
Optional ByVal splitLineChar As String = vbCrLf, _
Optional ByVal fieldSplitChar As String = ",", _
Optional nRows As Integer = -1, Optional nCols As Integer = -1) As String(,)
        ' Sized like stringToArray, but lines and fields keep their whitespace and empty fields
        ' are written. Indexing errors are caught per cell and per row. The last step of the
        ' dropFirstVal loop reads past the fields and is ignored, as are rows beyond the input
        ' when nRows enlarges the array.
        If str Is Nothing Then Return Nothing
        Dim rows() As String = str.Split(splitLineChar)

        Dim nrow1 As Long = rows.GetUpperBound(0)
        ' Only a truly empty last segment is left uncounted; one holding spaces becomes a row.
        If rows(rows.GetUpperBound(0)).Length = 0 Then nrow1 -= 1
        Dim ncol1 As Long
        Dim row As Integer
        For row = 0 To nrow1
            Dim cells() As String = rows(row).Split(fieldSplitChar)
            If cells.GetUpperBound(0) > ncol1 Then ncol1 = cells.GetUpperBound(0)
        Next
        If dropFirstVal Then ncol1 -= 1

        Dim n_rows As Long = nrow1
        If nRows <> -1 And nRows > n_rows Then n_rows = nRows
        If nCols <> -1 And nCols > ncol1 Then ncol1 = nCols

        Dim str1(n_rows, ncol1) As String
        ZentaDex.Utils.initArray(str1, "", False)

        For row = 0 To n_rows
            Try
                Dim cells() As String = rows(row).Split(fieldSplitChar)
                If dropFirstVal Then
                    For colm As Integer = 0 To cells.GetUpperBound(0)
                        Try
                            str1(row, colm) = cells(colm + 1)
                        Catch ex As Exception
                        End Try
                    Next
                Else
                    For colm As Integer = 0 To cells.GetUpperBound(0)
                        Try
                            str1(row, colm) = cells(colm)
                        Catch ex As Exception
                        End Try
                    Next
                End If
            Catch ex As Exception
            End Try

        Next
        Return str1
    End Function
    Public Shared Function stringToSingleArray(str As String, Optional splitChar As String = vbCrLf) As String()
        ' Every element is trimmed; empty segments, including one after a trailing separator, are
        ' kept.
        Dim s() As String = str.Split(splitChar)
        For i As Integer = 0 To s.GetUpperBound(0)
            s(i) = s(i).Trim
        Next
        Return s
    End Function
    Public Shared Function stripQuote(ByVal s1 As String) As String
        ' Quotes come off only when the text starts and ends with the same kind, and then every
        ' repeated quote at each end is removed. Double quotes are handled first, so 'x' inside
        ' double quotes becomes x. A lone quote character becomes an empty string.
        If Left$(s1, 1) = """" And Right$(s1, 1) = """" Then s1 = s1.TrimStart(""""c).TrimEnd(""""c)
        If Left$(s1, 1) = "'" And Right$(s1, 1) = "'" Then s1 = s1.TrimStart("'"c).trimEnd("'")
        Return s1
    End Function
    ''' <summary>
    ''' Returns the first form of p that names an existing file: as written, with quotes stripped,
    ''' or wrapped. Nothing when none exists.
    ''' </summary>
    Public Shared Function existingPathForm(ByVal p As String) As String
        ' Candidates are tried in this order, so the text as written wins when more than one form
        ' exists.
        If IO.File.Exists(p) Then Return p
        If IO.File.Exists(stripQuote(p)) Then Return stripQuote(p)
        If IO.File.Exists(wrap(p)) Then Return wrap(p)
        Return Nothing
    End Function
    Public Shared Function stripquotes(ByRef arr(,) As String)
        ' Cells are changed in place through ByRef. Every cell must be non-null, since Contains is
        ' called on each one.
        For i As Integer = arr.GetLowerBound(0) To arr.GetUpperBound(0)
            For j As Integer = arr.GetLowerBound(1) To arr.GetUpperBound(1)
                If arr(i, j).Contains(ControlChars.Quote) Then arr(i, j) = Utils.stripQuote(arr(i, j))
            Next
        Next
    End Function
    Public Shared Function stripWild(str As String) As String()
        ' Splits on every asterisk, e.g. "a*b*" gives "a", "b" and an empty last element.
        Return str.Split("*")
    End Function
    Public Shared Function StructureToBytes(value As Object) As Byte()
        ' The byte count is the marshalled size, so the bytes follow the marshalled layout, not
        ' the managed one. StructureToPtr is told not to free old contents because the block has
        ' just been allocated.
        Dim numBytes As Integer =
            Marshal.SizeOf(value)
        ' Allocate some unmanaged memory.
        Dim hold_mem As IntPtr =
            Marshal.AllocHGlobal(numBytes)
        ' Copy the structure to the unmanaged memory.
        Marshal.StructureToPtr(value,
            hold_mem, False)
        ' Read the bytes into an array.
        Dim bytes(numBytes - 1) As Byte
        For i As Integer = 0 To numBytes - 1
            bytes(i) = Marshal.ReadByte(hold_mem, i)
        Next i
        ' Free the unmanaged memory.
        Marshal.FreeHGlobal(hold_mem)
        Return bytes
    End Function
    Public Shared Function strXYZ(ByVal pt As XYZ,
                            Optional ByVal Brackets As Boolean = False,
                            Optional splitChar As String = ",", Optional asNative As Boolean = False) As String
        ' With asNative, raw internal coordinates are rounded to two decimals by FormatNumber.
        ' Otherwise unitsNativetoProjDisplay is tried first, and if any call throws,
        ' unitsNativetoProj converts all three instead. A null point gives a message string rather
        ' than Nothing.
        Dim s As String
        If pt Is Nothing Then Return "Point is nothing"
        If asNative Then
            s = FormatNumber(pt.X, 2) & splitChar & FormatNumber(pt.Y, 2) & splitChar &
                FormatNumber(pt.Z, 2)
        Else
            Try
                s = (unitsNativetoProjDisplay(pt.X, Nothing, 2) & splitChar &
                    unitsNativetoProjDisplay(pt.Y, Nothing, 2) & splitChar &
                unitsNativetoProjDisplay(pt.Z, Nothing, 2))
            Catch ex As Exception
                s = (unitsNativetoProj(pt.X, Nothing, True, True, Nothing) & splitChar &
                    unitsNativetoProj(pt.Y, Nothing, True, True, Nothing) & splitChar &
                unitsNativetoProj(pt.Z, Nothing, True, True, Nothing))
            End Try

        End If
        If Brackets Then Return "(" & s & ")"
        Return s
    End Function
    ''' <summary>
    ''' Returns the unit converted xyz string but cycles down into a few more digits.
    ''' </summary>
    Public Shared Function strXYZfull(ByVal pt As XYZ,
                        Optional Brackets As Boolean = False,
                          Optional ByVal asNative As Boolean = False,
                          Optional sepChar As String = ",") As String
        Dim s As String
        If pt Is Nothing Then Return "Point is nothing"
        If asNative Then
            s = pt.X.ToString & sepChar & pt.Y.ToString & sepChar & pt.Z.ToString
        Else
            s = unitsNativetoProj(pt.X, Nothing, True, True, Nothing).ToString & sepChar & unitsNativetoProj(pt.Y, Nothing, True, True, Nothing).ToString & sepChar &
                unitsNativetoProj(pt.Z, Nothing, True, True, Nothing).ToString

        End If
        ' Only the exact text 0,0,0 is replaced, so this applies only with the comma separator.
        If s = "0,0,0" Then s = "0.00,0.00,0.00"
        If Brackets Then Return "(" & s & ")"
        Return s
    End Function
    Public Shared Function swapVBItems(ByVal arr As String, _
    Optional ByVal swapBack As Boolean = False, Optional ByVal commasAsWell As Boolean = False) As String
        ' Line breaks become the literal word vbCrLf and, with commasAsWell, commas become
        ' vbComma; swapBack reverses this. The round trip is exact only if the text did not
        ' already contain those words.
        If Not swapBack Then
            arr = arr.Replace(vbCrLf, "vbCrLf")
            If commasAsWell Then arr = arr.Replace(",", "vbComma")
        Else
            arr = arr.Replace("vbCrLf", vbCrLf)
            If commasAsWell Then arr = arr.Replace("vbComma", ",")
        End If
        Return arr
    End Function
    Public Shared Function swapVBItems(ByVal arr() As String, _
    Optional ByVal swapBack As Boolean = False, Optional ByVal commasAsWell As Boolean = False) As String()
        ' Elements are rewritten in the array that was passed in, so the caller's array is changed
        ' as well as returned; null elements are left alone.
        If Not swapBack Then
            For i As Integer = 0 To arr.GetUpperBound(0)
                If arr(i) IsNot Nothing Then
                    arr(i) = arr(i).Replace(vbCrLf, "vbCrLf")
                    If commasAsWell Then arr(i) = arr(i).Replace(",", "vbComma")
                End If
            Next
        Else
            For i As Integer = 0 To arr.GetUpperBound(0)
                If arr(i) IsNot Nothing Then
                    arr(i) = arr(i).Replace("vbCrLf", vbCrLf)
                    If commasAsWell Then arr(i) = arr(i).Replace("vbComma", ",")
                End If
            Next
        End If
        Return arr
    End Function

    Public Shared Function swapVBItems(ByVal arr(,) As String, _
    Optional ByVal swapBack As Boolean = False, Optional ByVal commasAsWell As Boolean = False) As String(,)
        ' Every cell of the 2-D array is rewritten in place the same way, and null cells are
        ' skipped.
        If Not swapBack Then
            For i As Integer = 0 To arr.GetUpperBound(0)
                For j As Integer = 0 To arr.GetUpperBound(1)
                    If arr(i, j) IsNot Nothing Then
                        arr(i, j) = arr(i, j).Replace(vbCrLf, "vbCrLf")
                        If commasAsWell Then arr(i, j) = arr(i, j).Replace(",", "vbComma")
                    End If
                Next
            Next
        Else
            For i As Integer = 0 To arr.GetUpperBound(0)
                For j As Integer = 0 To arr.GetUpperBound(1)
                    If arr(i, j) IsNot Nothing Then
                        arr(i, j) = arr(i, j).Replace("vbCrLf", vbCrLf)
                        If commasAsWell Then arr(i, j) = arr(i, j).Replace("vbComma", ",")
                    End If
                Next
            Next
        End If
        Return arr
    End Function
    Public Shared Function testCat(ByVal e As Element, ByVal catname As String) As Boolean
        ' Compares the category name exactly against catname; an element without a category gives
        ' False. The integer returns convert to False and True.
        Dim Category1 As Category = e.Category
        If Category1 Is Nothing Then Return 0 'element has no category
        If Category1.Name = catname Then
            Return 1
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Checks registry for presence of Excel. Returns true if found.
    ''' </summary>
    Public Shared Function testExcel() As Boolean
        Dim exc As Microsoft.Win32.RegistryKey
        ' Looks for the excel.application key under HKEY_CLASSES_ROOT and closes it if found.
        exc = Registry.ClassesRoot.OpenSubKey("excel.application")
        If exc Is Nothing Then Return 0
        exc.Close()
        Return 1
    End Function
    Public Shared Function textFileRead _
           (ByVal file_Name As String, Optional ByVal quiet As Boolean = True) As String
        Dim s1 As String
        ' Nothing also equals "" in a VB string comparison, so a missing name falls back to
        ' revit.log in Command.arLogfolder.
        If file_Name = "" Then
            file_Name = Command.arLogfolder & "revit.log"
        End If
        file_Name = file_Name.Trim
        ' A missing file is always logged and returns Nothing; the message box appears only when
        ' quiet is False.
        If Not (IO.File.Exists(file_Name)) Then
            If Not quiet Then MsgBox("textFileRead failure " & vbCrLf & wrap(file_Name, False, False, ",") & _
                                     " does not exist.")
            writelog("textFileRead failure " & vbCrLf & wrap(file_Name, False, False, ",") & " does not exist.", "", False, False, False, False, False, False)
            Return Nothing
        End If
        Try
            ' ReadAllText reads the whole file as one string, detecting the encoding from a byte
            ' order mark and otherwise using UTF-8.
            s1 = IO.File.ReadAllText(file_Name)
        Catch ex As Exception
            ' This message box is shown only when quiet is False. s1 stays Nothing, so Nothing is
            ' returned.
            If Not quiet Then MsgBox("Failed reading file " & wrap(file_Name, False, False, ",") & vbCrLf & ex.Message)
            writelog("Failed reading file " & wrap(file_Name, False, False, ",") & vbCrLf & ex.Message, "", False, False, False, False, False, False)
        End Try
        Return s1
    End Function

End Class
