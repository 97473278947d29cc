' Sorting, de-duplication and conversion helpers for line-based text and two-dimensional string
' arrays, shared through the Utils class. The text lists are lines of comma-separated fields. The
' sorters key a SortedList by each line's sort value followed by the line itself, then read the
' values back in key order. Before any keys are built, numericSortrequired looks at every line
' once to decide whether sortValue should pad numbers. sortMyArray flattens an array into such
' text, sorts it with sortListNumericMulti and rebuilds an array with stringToArray. The rest
' converts colours, builds DataTables and prompts the user.
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports Excel = Microsoft.Office.Interop.Excel
Partial Public Class Utils

    ''' <summary>
    ''' Sorts the rows of a 2-D string array by one or more 1-based columns. It does this by
    ''' flattening the rows to comma-separated text, sorting that text with sortListNumericMulti and
    ''' splitting it back. pars, if given, becomes a header line above the sorted rows.
    ''' </summary>
    Public Shared Function sortMyArray(ByVal vals(,) As String, Optional sortByFieldsBase1() As Integer = Nothing, Optional ByVal pars() As String = Nothing, Optional ByVal vbSwap As Boolean = True,
   Optional ByVal subtractOnetoSortCol As Boolean = False) As String(,)

        Dim arrayList As String = ""
        Dim newstr As String
        ' With no sort fields given, rows are sorted on the first column only.
        If sortByFieldsBase1 Is Nothing Then ReDim sortByFieldsBase1(0) : sortByFieldsBase1(0) = 1




        If vbSwap Then vals = swapVBItems(vals, False, True)


        ' Each row becomes one line, with Nothing cells left empty. For example, with vbSwap
        ' False, rows {"b","2"} and {"a",Nothing} give "b,2" and "a," joined by vbNewLine.
        For i = 0 To vals.GetUpperBound(0)
            For j = 0 To vals.GetUpperBound(1)
                If vals(i, j) IsNot Nothing Then
                    arrayList = arrayList & vals(i, j)
                End If
                arrayList = arrayList & ","
            Next
            ' Only the comma after the last cell is cut, so a row keeps its trailing empty cells
            ' and has every field that a sort field can name.
            arrayList = Left(arrayList, arrayList.Length - 1) & vbNewLine

        Next


        ' Only whitespace at the two ends of the whole text goes, so the last line's trailing
        ' commas remain.
        arrayList = arrayList.Trim



        ' Only positive entries are lowered. For example, {1,3} becomes {0,2}:
        ' sortListNumericMulti skips the 0, and the 2 selects the second column through
        ' sortValue's field - 1.
        If subtractOnetoSortCol = True Then
            For i = 0 To sortByFieldsBase1.GetUpperBound(0)
                If sortByFieldsBase1(i) > 0 Then sortByFieldsBase1(i) -= 1
            Next

        End If


        arrayList = Utils.sortListNumericMulti(arrayList, vbNewLine, ",", False, ":", sortByFieldsBase1)

        newstr = Nothing

        ' The header line is built from pars joined by commas and is placed before the sorted
        ' lines, so it does not take part in the sort.
        If pars IsNot Nothing Then

            For i = 0 To pars.GetUpperBound(0)
                newstr = newstr & pars(i) & ","
            Next i


            newstr = newstr.TrimEnd(",") & vbNewLine & arrayList
        Else
            newstr = arrayList
        End If


        Dim retArr(,) As String
        retArr = stringToArray(newstr, False, vbNewLine, ",", -1, -1, False)

        If vbSwap Then retArr = swapVBItems(retArr, True, True)
        Return retArr
    End Function


    Public Shared Function stringToSingleArray(ByVal str As String, Optional ByVal splitChar As String = vbNewLine) As String()

        Dim arr() As String = str.Split(splitChar)
        For i = 0 To arr.GetUpperBound(0)
            arr(i) = arr(i).Trim

        Next
        Return arr
    End Function
    ''' <summary>
    ''' Sorts lines on several fields in priority order. Double quotes are removed and the list is
    ''' trimmed first. Each line's key joins the sort values of all its nonzero fields, so an
    ''' earlier field decides before a later one.
    ''' </summary>
    Public Shared Function sortListNumericMulti(ByVal ulist As String, Optional ByVal splitChar As String = vbNewLine,
Optional ByVal fieldSplitChar As String = ",", Optional ByVal keyed As Boolean = False, Optional ByVal keysSplitChar As String = ":", Optional ByVal sortByField() As Integer = Nothing) As String

        If sortByField Is Nothing Then ReDim sortByField(0) : sortByField(0) = 1


        Dim sl As New SortedList
        ulist = ulist.Replace(Chr(34), "")
        ulist = ulist.Trim
        Dim arr() As String = ulist.Split(splitChar)

        Dim needSort(sortByField.GetUpperBound(0)) As Boolean
        Dim sortdiff(sortByField.GetUpperBound(0)) As Boolean


        ' Numeric padding is decided once per field over all lines, so every line's value for that
        ' field is built the same way.
        For i = 0 To sortByField.GetUpperBound(0)
            needSort(i) = numericSortrequired(arr, sortByField(i), fieldSplitChar)
        Next

        Dim j As Integer
        For j = 0 To UBound(arr) ' these lines do the sorting of numeric values.
            Try
                Dim sortstr As String = ""
                For k = 0 To sortByField.GetUpperBound(0)


                    ' A field number of 0 is treated as False and left out of the key.
                    If sortByField(k) Then
                        sortstr += sortValue(arr(j), sortByField(k), fieldSplitChar, keyed, keysSplitChar, 4, needSort(k)) & ":"
                    End If
                Next
                ' Each field's sort value is followed by ":", then the raw line, so ties fall back
                ' on the whole line. Identical lines give the same key and are kept under it, in
                ' input order. A line whose field lookup throws is dropped by the Catch.
                If Not sl.ContainsKey(sortstr & arr(j)) Then
                    sl.Add(sortstr & arr(j), arr(j).Trim)
                Else
                    sl(sortstr & arr(j)) &= splitChar & arr(j).Trim
                End If
            Catch ex As Exception
            End Try
        Next
        'save to sorted array
        Dim retstr As String = ""
        ' Lines come out in key order, each followed by splitChar. TrimEnd(",") leaves that last
        ' splitChar in place unless splitChar is a comma.
        For j = 0 To sl.Count - 1
            retstr += sl.GetByIndex(j) & splitChar
        Next
        Return retstr.TrimEnd(",")
    End Function


    'user prompted for input.
    Public Shared Function getUserInput(ByVal formtitle As String, ByVal request As String, ByVal value As String) As String

        ' Shows InputLineForm modally with value pre-filled. It returns the edited text on OK and
        ' Nothing on any other result. The Using block disposes the form on both paths.
        Using f As New InputLineForm(formtitle, request)
        f.TextBox1.Text = value
        f.ShowDialog()
        If f.DialogResult = Windows.Forms.DialogResult.OK Then
            Return f.TextBox1.Text
        Else
            Return Nothing
        End If
        End Using

    End Function
    ' checkForDuplicates
    ' returns array with duplicates removed.

    Public Shared Function checkForDuplicates(ByVal arr() As String) As String()

        ' A Nothing array gives Nothing. An empty array gives an empty array.
        If arr Is Nothing Then
            Return Nothing
        End If
        ' Later copies are dropped and first occurrences keep their order. Contains compares with
        ' the list's default equality, so case matters.
        Dim outList = New List(Of String)
        For i = 0 To arr.GetUpperBound(0)
            If Not outList.Contains(arr(i)) Then
                outList.Add(arr(i))
            End If

        Next


        Dim outarr(outList.Count - 1) As String
        For i = 0 To outList.Count - 1
            outarr(i) = outList(i)
        Next
        Return outarr


    End Function


    ''' <summary>
    ''' Keeps the first row for each distinct key. With col at 0 or above, the key is that column,
    ''' and rows that are blank there are dropped. For example, rows {"a","1"}, {"a","2"} and
    ''' {"","3"} with col 0 keep only the first. With col -1, the key is every cell followed by ":".
    ''' </summary>
    Public Shared Function checkForDuplicates(ByVal arr(,) As String, Optional ByVal col As Integer = -1) As String(,)


        Dim found As New SortedList

        For i = 0 To arr.GetUpperBound(0)
            If col > -1 Then
                'only send col
                If Not String.IsNullOrWhiteSpace(arr(i, col)) AndAlso Not found.ContainsKey(arr(i, col)) Then found.Add(arr(i, col), i)
            Else
                Dim st As String = ""
                For k = 0 To arr.GetUpperBound(1)
                    st = st + arr(i, k) + ":"
                Next
                If Not found.ContainsKey(st) Then found.Add(st, i)
            End If
        Next

        ' The second pass walks the source rows in order and copies those whose index was stored,
        ' so kept rows stay in their original order.
        Dim newarr(found.Count - 1, arr.GetUpperBound(1)) As String

        Dim retInt As Integer = 0
        For j = 0 To arr.GetUpperBound(0)
            If found.ContainsValue(j) Then
                For k = 0 To arr.GetUpperBound(1)
                    newarr(retInt, k) = arr(j, k)
                Next
                retInt = retInt + 1
            End If
        Next

        Return newarr


    End Function

    ''' <summary>
    ''' Builds the string a line is sorted by: the selected field, or its value after the key
    ''' separator when keyed is True. When numericSort is True, the first number found there is
    ''' replaced by padStrNum's result of width maxNumPadding. The result is typed Object because no
    ''' return type is declared.
    ''' </summary>
    Public Shared Function sortValue(ByVal str As String, Optional ByVal field As Integer = 1, Optional ByVal fieldsplitChar As String = ",", Optional ByVal keyed As Boolean = True, Optional ByVal keysplitChar As String = ":", Optional ByVal maxNumPadding As Integer = 8, Optional ByVal numericSort As Boolean = True)

        ' this is used in sorting - usage suggests that this string is returned for sorting 
        ' rather than original.
        ' takes "1001,Bedroom,xxxx
        ' returns "0000000001001" if numeric
        ' else returns str (1000)

        Dim sf As String


        ' A line without the field separator is treated as a single field, whatever field asks
        ' for.
        If Not str.Contains(fieldsplitChar) Then ' but not once split.


            If findFirstNum(str, 1) IsNot Nothing And numericSort Then
                Dim fn = findFirstNum(str, 1)
                Return str.Replace(fn, padStrNum(fn, maxNumPadding))
            Else
                Return str
            End If
        End If


        ' A field number beyond the line's fields throws here. The sort callers catch this and
        ' drop the line.
        sf = str.Split(fieldsplitChar)(field - 1)


        ' Keyed fields must contain keysplitChar. Otherwise index 1 throws, and only the text
        ' after the first separator is used.
        If keyed Then
            Dim k = sf.Split(keysplitChar)(1).Trim

            If Not findFirstNum(k, 1) Is Nothing And numericSort Then
                Dim fn = findFirstNum(k, 1)
                Return k.Replace(fn, padStrNum(fn, maxNumPadding))
            Else

                Return k

            End If

        Else ' not keyed
            Dim fn = findFirstNum(sf, 1)
            If fn IsNot Nothing And numericSort Then
                Return sf.Replace(fn, padStrNum(fn, maxNumPadding))
            End If
            Return sf
        End If
    End Function

    ''' <summary>
    ''' Finds where, inside the chosen field, the first number starts on each line. It returns False
    ''' when those start positions are spread more than 4 apart. Lines with no number do not affect
    ''' the range. A field below 1 is read as field 1.
    ''' </summary>
    Public Shared Function numericSortrequired(ByVal str() As String, ByVal field As Integer, Optional ByVal fieldSplitChar As String = ",") As Boolean
        Dim lowNum As Long
        Dim highNum As Long
        Dim lowCount As Long = 0
        Dim highCount As Long = 0
        If field < 1 Then field = 1
        For i = str.GetLowerBound(0) To str.GetUpperBound(0)

            Dim s() As String = str(i).Split(fieldSplitChar)
            Try

                If findFirstNum(s(field - 1), 1) IsNot Nothing Then
                    Dim pos As Integer = s(field - 1).IndexOf(findFirstNum(s(field - 1), 1))
                    ' The first number found sets both bounds.
                    If lowCount = 0 Then
                        lowNum = pos
                        highNum = pos
                    End If
                    If pos < lowNum Then lowNum = pos
                    If pos > highNum Then highNum = pos
                    lowCount = lowCount + 1
                Else
                    highCount = highCount + 1
                End If

            Catch ex As Exception
                ' One line with too few fields makes the whole list count as not numeric.
                Return False
            End Try
        Next

        ' For example, numbers starting at positions 0 and 6 give 6 - 0 > 4, so False. If no line
        ' has a number, both bounds stay 0 and the result is True.
        If highNum - lowNum > 4 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Single-field sort: quotes are removed, the list is trimmed and blank lines are skipped.
    ''' </summary>
    Public Shared Function sortListNumeric(ByVal ulist As String, Optional ByVal splitChar As String = vbNewLine,
Optional ByVal fieldSplitChar As String = ",", Optional ByVal keyed As Boolean = False, Optional ByVal keysSplitChar As String = ":",
Optional ByVal sortByField As Integer = 1) As String
        Dim sl As New SortedList
        ulist = ulist.Replace(Chr(34), "")
        ulist = ulist.Trim
        Dim arr() As String = ulist.Split(splitChar)

        'before we determine which field to sort by we need to be sure that the field contains a number
        'this can be tested by seeing if the sort is >4 positions away.
        Dim needSort As Boolean = numericSortrequired(arr, sortByField, fieldSplitChar)


        Dim j As Integer
        For j = 0 To UBound(arr) ' these lines do the sorting of numeric values.
            Try
                If String.IsNullOrWhiteSpace(arr(j)) Then
                    Continue For
                End If


                Dim composite As String = sortValue(arr(j), sortByField, fieldSplitChar, keyed, keysSplitChar, 4, needSort)


                ' The key ends with the trimmed line, so a second identical line makes Add throw.
                ' The Catch drops it, which keeps one copy of each line.
                sl.Add(composite & arr(j).Trim, arr(j).Trim)
            Catch ex As Exception
            End Try
        Next

        'save to sorted array
        Dim retstr As String = ""
        For j = 0 To sl.Count - 1
            retstr += sl.GetByIndex(j) & splitChar
        Next

        Return retstr.TrimEnd(splitChar)
    End Function


    ''' <summary>
    ''' Same as sortListNumeric, except that quotes are not removed and the whole list is not
    ''' trimmed before splitting.
    ''' </summary>
    Public Shared Function sortListNumericNew(ByVal ulist As String, Optional ByVal splitChar As String = vbNewLine,
Optional ByVal fieldSplitChar As String = ",", Optional ByVal keyed As Boolean = False, Optional ByVal keysSplitChar As String = ":",
Optional ByVal sortByField As Integer = 1) As String
        Dim sl As New SortedList
        Dim arr() As String = ulist.Split(splitChar)

        'before we determine which field to sort by we need to be sure that the field contains a number
        'this can be tested by seeing if the sort is >4 positions away.
        Dim needSort As Boolean = numericSortrequired(arr, sortByField, fieldSplitChar)


        Dim j As Integer
        For j = 0 To UBound(arr) ' these lines do the sorting of numeric values.
            Try
                If String.IsNullOrWhiteSpace(arr(j)) Then
                    Continue For
                End If


                Dim composite As String = sortValue(arr(j), sortByField, fieldSplitChar, keyed, keysSplitChar, 4, needSort)


                sl.Add(composite & arr(j).Trim, arr(j).Trim)
            Catch ex As Exception
            End Try
        Next

        'save to sorted array
        Dim retstr As String = ""
        For j = 0 To sl.Count - 1
            retstr += sl.GetByIndex(j) & splitChar
        Next

        Return retstr.TrimEnd(splitChar)
    End Function

    ''' <summary>
    ''' Joins cells with joinfieldChar and rows with joinLineChar, including after the last row.
    ''' Cells are trimmed, and Nothing or empty cells stay empty. The array's own lower bounds are
    ''' honoured.
    ''' </summary>
    Public Shared Function arrayToString(ByVal str(,) As String, Optional ByVal joinLineChar As String = vbNewLine, Optional ByVal joinfieldChar As String = ",", Optional ByVal ignoreBlankLines As Boolean = False) As String

        If str Is Nothing Then
            Return Nothing
        End If

        Dim retstr As String = ""
        For i = str.GetLowerBound(0) To str.GetUpperBound(0)
            Dim line As String = ""
            For j = str.GetLowerBound(1) To str.GetUpperBound(1)
                If Not String.IsNullOrEmpty(str(i, j)) Then
                    line = line & str(i, j).Trim
                End If
                If j < str.GetUpperBound(1) Then
                    line = line + joinfieldChar
                End If
            Next
            ' With ignoreBlankLines, a row that is only separators is skipped. For example, {"", "
            ' "} gives "," and is dropped.
            If Not (String.IsNullOrEmpty(line.Replace(joinfieldChar, "")) And ignoreBlankLines) Then

                retstr = retstr & line & joinLineChar
            End If
        Next
        Return retstr
    End Function


    ''' <summary>
    ''' Every column is a String. It is named from header where that entry exists and is not
    ''' Nothing, otherwise "Column-" plus its index. Nothing cells become "".
    ''' </summary>
    Public Shared Function arrayToDataTable(ByVal arr(,) As String, Optional ByVal header() As String = Nothing) As DataTable

        Dim retTable As New DataTable("table")
        Dim mycol As DataColumn
        Dim myrow As DataRow

        For i = 0 To arr.GetUpperBound(1)
            mycol = New DataColumn
            mycol.DataType = System.Type.GetType("System.String")
            If header IsNot Nothing AndAlso i <= header.GetUpperBound(0) Then
                If header(i) IsNot Nothing Then
                    mycol.ColumnName = header(i)
                Else
                    mycol.ColumnName = "Column-" & i.ToString
                End If
            Else
                mycol.ColumnName = "Column-" & i.ToString
            End If
            retTable.Columns.Add(mycol)
        Next

        For row = 0 To arr.GetUpperBound(0)


            myrow = retTable.NewRow

            For col = 0 To arr.GetUpperBound(1)
                If arr(row, col) IsNot Nothing Then
                    myrow(col) = arr(row, col)
                Else
                    myrow(col) = ""
                End If
            Next
            retTable.Rows.Add(myrow)
        Next
        Return retTable

    End Function
    ''' <summary>
    ''' Unless matchCase is set, both sides are lowercased before comparing. The first match returns
    ''' True.
    ''' </summary>
    Public Shared Function isStringInArray(ByVal arr() As String, ByVal find As String, Optional ByVal matchCase As Boolean = False) As Boolean
        If Not matchCase Then find = find.ToLower

        For i = 0 To arr.GetUpperBound(0)
            If matchCase Then
                If arr(i) = find Then

                    Return True
                End If
            ElseIf arr(i).ToLower = find Then

                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Splits on carriage returns and trims each piece, which also removes the line feeds. Each
    ''' line is a key, with its original index as the value.
    ''' </summary>
    Public Shared Function sortStringAsSortedList(ByVal ulist As String) As SortedList

        Dim ar() As String = ulist.Split(vbCr)
        Dim sl As New SortedList
        ' The empty piece after a trailing line break is not added.
        For i = 0 To UBound(ar)
            Try
                ar(i) = ar(i).Trim
                If i = UBound(ar) AndAlso ar(i) = "" Then Continue For
                ' A repeated line makes Add throw and is skipped, so each key keeps the index of
                ' its first occurrence.
                sl.Add(ar(i), i)
            Catch ex As Exception
            End Try


        Next

        Return sl


    End Function
    ''' <summary>
    ''' Counts each distinct non-empty piece. It returns "piece,count" entries in sorted order, each
    ''' followed by splitChar.
    ''' </summary>
    Public Shared Function sortAndCount(ByVal ulist As String, Optional ByVal splitChar As String = vbNewLine)
        Dim sl As New SortedList
        Dim count As Integer

        Dim ar() As String = ulist.Split(New String() {splitChar}, StringSplitOptions.None)
        ' Pieces are compared untrimmed. For example, "b;a;b;" with
        ' ";" returns "a,1;b,2;".
        For j = 0 To ar.GetUpperBound(0)
            Dim cur As String = ar(j)
            If cur <> "" Then
                count = 1
                ' Later copies are blanked after being counted, so the outer loop skips them and
                ' each piece is counted only once.
                For k = j + 1 To ar.GetUpperBound(0)
                    If cur = ar(k) Then
                        count += 1
                        ar(k) = ""
                    End If
                Next
                If Not sl.Contains(cur) Then
                    sl.Add(cur, count)
                End If

            End If
        Next


        Dim retstr As String = ""
        For i = 0 To sl.Count - 1
            If sl.GetKey(i) <> "" Then
                retstr += sl.GetKey(i) & "," & sl.GetByIndex(i) & splitChar
            End If

        Next
        Return retstr
    End Function


    ''' <summary>
    ''' Writes red, green and blue as "R:G:B" with sep; alpha is not included.
    ''' </summary>
    Public Shared Function revitColor2String(ByVal col As System.Drawing.Color, Optional ByVal sep As String = ":") As String

        Return col.R.ToString + sep + col.G.ToString + sep + col.B.ToString

    End Function

    ''' <summary>
    ''' Gives the same "R:G:B" text as revitColor2String.
    ''' </summary>
    Public Shared Function drawingColor2String(ByVal col As System.Drawing.Color, Optional ByVal sep As String = ":") As String


        Return col.R.ToString + sep + col.G.ToString + sep + col.B.ToString
    End Function

    ''' <summary>
    ''' Reads the first three pieces as red, green and blue, with alpha fixed at 255. For example,
    ''' "12:34:56" gives an opaque colour. Fewer than three pieces, non-numeric text or values
    ''' outside 0-255 throw.
    ''' </summary>
    Public Shared Function string2drawingColor(ByVal str As String, Optional ByVal sep As String = ":") As System.Drawing.Color


        Dim sp() As String = str.Split(sep)
        Return System.Drawing.Color.FromArgb(255, CInt(sp(0)), CInt(sp(1)), CInt(sp(2)))
    End Function

End Class
