' Turns scan report files into editable, sorted lists of distinct items, such as nested
' family/type pairs, materials, subcategory styles and material values, and opens each result for
' the user. Each spreadsheet sort follows the same path. It checks that the report exists, then
' asks through getOpenRegenResponse whether to reopen, rebuild or cancel when output is already in
' cntrlDirectory. It then reads one section of the report and collapses repeats through a
' SortedList, so output is both distinct and ordered. Finally it assembles "{"-delimited text with
' a header, converts it with stringToArray and writes it with ExcelWrite. harvestParsSort follows
' the same dedupe idea but writes a tab-separated text file instead, and the Rvt2022 constant
' gates the parsing inside catSort.
#Const Rvt2022 = True
#Const debugON = False
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports DocumentFormat.OpenXml.Bibliography
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Xml.Serialization
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB.ExtensibleStorage

Partial Public Class ProcessFiles

#If False Then
    ''' <summary>
    ''' These declarations sit inside a False conditional block, so none of them is compiled.
    ''' </summary>
    Private levels As SortedList
    Public Shared cntrlDirectory As String
    Public Shared harvestedParsFile As String
#End If


    ''' <summary>
    ''' Builds a mapping sheet of distinct nested family/type pairs. Returns True only when a new
    ''' sheet was written; choosing to reopen jumps to opennest while alreadyExists is still False,
    ''' so that path returns False.
    ''' </summary>
    Public Shared Function nestSort(ByVal fname As String) As Boolean
        If Not File.Exists(fname) Then
            TaskDialog.Show("Open Excel File", "File does not exist. You must first scan family files.")
            Return False
        End If
        Dim action As Integer
        Dim alreadyExists As Boolean = False
        Dim newexcelFN As String = cntrlDirectory & excelFileName("exifams")
        ' When output already exists, a response of 2 reopens it untouched, 1 deletes it so it can
        ' be rebuilt, and any other value cancels with False.
        If File.Exists(newexcelFN) Then
            action = getOpenRegenResponse(True, False)
            If action = 2 Then GoTo opennest
            If action = 1 Then
                Try
                    File.Delete(newexcelFN)
                Catch ex As Exception
                    MsgBox(ex.Message)
                    Return False
                End Try
            Else
                Return False
            End If

        End If
        alreadyExists = True
        Dim errormsg As Boolean = False
        ' errormsg is set by ExcelReadCSV, so it is checked before myArray; a Nothing array
        ' without an error means the report held nothing to read.
        Dim myArray(,) As String = ExcelReadCSV(fname, 0, 0, False, 2, "Sub Family", errormsg)
        If errormsg Then Return False

        If myArray Is Nothing Then
            MsgBox("No Nested families found. Try scanning at a more detailed level.")
            Return False
        End If
        Dim myHT As New SortedList

        Dim numItems As Integer = 0

        Try
            ' Only rows tagged "Sub Family" in column 2 count. Columns 4 and 5 are joined with
            ' "{", so "Door" and "Panel" become the key "Door{Panel", and the SortedList drops
            ' repeats. An exception leaves the loop silently with whatever was collected.
            For i As Integer = 0 To UBound(myArray)
                If myArray(i, 2) = "Sub Family" Then
                    Dim item As String = myArray(i, 4) & "{" & myArray(i, 5)
                    If Not myHT.ContainsKey(item) Then
                        myHT.Add(item, item)
                        numItems += 1
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
        If numItems = 0 Then
            MsgBox("No nested families found. Try rescanning at a higher detail level.")
            Return False
        End If
        'add header line
        Dim mylines As String = ""
        Dim delim As String = "{"
        ' The header has four columns but each data row supplies only two, leaving the New Family
        ' columns blank to fill in.
        mylines = "Exi Family Name" & delim & "Exi Family Type" & delim & "New Family Name" & delim & "New Family Type" & vbCrLf
        For i As Integer = 0 To myHT.Count - 1
            mylines = mylines & myHT.GetKey(i).ToString & vbCrLf
        Next
        ' The text is split back into a grid on vbCrLf rows and "{" columns, the same delimiter
        ' that joined the key halves.
        Dim myArray2(,) As String = stringToArray(mylines, False, vbCrLf, delim, -1, -1)
        ExcelWrite(newexcelFN, myArray2, Nothing, True, False, False, Nothing, False, False, True, Nothing, False, False, ":")
opennest:
        ' Reached both after writing and directly from the reopen choice.
        openFileInDefApp(newexcelFN, False, False)
        Return alreadyExists
    End Function
    ''' <summary>
    ''' Reads the associated harvested parameter text file, sorts the values and writes them to 
    ''' a sorted copy of the file. Sorted items are distinct based on casing, spaces, arrangement, etc..
    ''' </summary>
    Public Shared Function harvestParsSort(Optional ByVal fname As String = Nothing)
        ' Without an argument, the shared harvestedParsFile path is read.
        If fname Is Nothing Then fname = harvestedParsFile
        If Not File.Exists(fname) Then
            TaskDialog.Show("Open Excel File", "File does not exist. You must first scan family files.")
            Return False
        End If
        Dim numitems As Integer = 0
        ' The file is treated as tab-separated text with one row per line.
        Dim myarray(,) As String = stringToArray(textFileRead(fname, True), False, vbCrLf, vbTab, -1, -1)
        Dim myHT2 As New SortedList()
        Try
            For i As Integer = 0 To UBound(myarray)
                Dim family As String = myarray(i, 1)
                Dim groupName As String = myarray(i, 2)
                ' Columns 1 and 2 are concatenated with no separator to form the key. Only the
                ' first row for a key is kept, stored whole via myrowtoSingleArray, and the
                ' SortedList yields the kept rows in key order.
                Dim mykey As String = family & groupName
                If Not myHT2.ContainsKey(mykey) Then
                    myHT2.Add(mykey, myrowtoSingleArray(myarray, i, 0, -1))
                    numitems += 1
                End If
            Next
        Catch ex As Exception

        End Try
        If numitems = 0 Then
            MsgBox("No shared parameters found.")
            Return False
        End If

        ' Output starts with the text returned by getsharedparsastext, followed by each kept row,
        ' tab-joined, one per line.
        Dim oldText As String = getsharedparsastext(Nothing, False, "1", "Default", True)

        For Each item() As String In myHT2.Values
            oldText = oldText & arrayToString(item, vbTab, False) & vbCrLf
        Next

        Dim newText As String = oldText

        ' The output name always derives from harvestedParsFile, with "harvest" replaced by
        ' "sort", even when a different fname was read.
        Dim newfName As String = harvestedParsFile.Replace("harvest", "sort")
        textFileWrite(newfName, newText, False, True, False, False, False)
        openFileInDefApp(newfName, False, False)
        Return True
    End Function

    ''' <summary>
    ''' Uses the same reopen/rebuild flow as nestSort but writes the "eximats" sheet, which
    ''' matDetailSort also targets. Unlike the others, it returns True whether the sheet was rebuilt
    ''' or reopened.
    ''' </summary>
    Public Shared Function matSort(ByVal fname As String) As Boolean
        If Not File.Exists(fname) Then
            TaskDialog.Show("Open Excel File", "File does not exist. You must first scan family files.")
            Return False
        End If
        Dim action As Integer
        Dim newexcelFN As String = cntrlDirectory & excelFileName("eximats")
        If File.Exists(newexcelFN) Then
            action = getOpenRegenResponse(True, False)
            If action = 2 Then GoTo opennest
            If action = 1 Then
                Try
                    File.Delete(newexcelFN)
                Catch ex As Exception
                    MsgBox(ex.Message)
                    Return False
                End Try
            Else
                Return False
            End If

        End If
        Dim numItems As Integer = 0
        Dim errormsg As Boolean = False
        Dim myArray(,) As String = ExcelReadCSV(fname, 0, 0, False, 2, "Material", errormsg)
        If errormsg Then Return False
        If myArray Is Nothing Then
            MsgBox("No Material information found. Try scanning at a more detailed level.")
            Return False
        End If
        Dim myHT As New SortedList
        Try
            For i As Integer = 0 To UBound(myArray)
                ' For "Material" rows, the name in column 3 is joined by commas with the following
                ' cells up to the first blank one; for example, "Glass", "Clear", "" gives
                ' "Glass,Clear".
                If myArray(i, 2) = "Material" Then
                    Dim item As String = myArray(i, 3)
                    For j As Integer = 4 To myArray.GetUpperBound(1)
                        If String.IsNullOrWhiteSpace(myArray(i, j)) Then Exit For
                        item = item & "," & myArray(i, j)
                    Next
                    If Not myHT.ContainsKey(item) Then
                        myHT.Add(item, item)
                        numItems += 1
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
        If numItems = 0 Then
            MsgBox("No materials found in report file. Rescan files with higher detail level.")
            Return False
        End If
        'add header line
        Dim myArray2(myHT.Count, 1) As String
        myArray2(0, 0) = "#Old Name"
        myArray2(0, 1) = "#New Name"
        For i As Integer = 0 To myHT.Count - 1
            myArray2(i + 1, 0) = myHT.GetKey(i)
        Next
        ExcelWrite(newexcelFN, myArray2, Nothing, True, False, False, Nothing, False, False, True, Nothing, False, False, ":")
' VB labels are case-insensitive, so GoTo opennest lands here.
openNest:
        openFileInDefApp(newexcelFN, False, False)
        Return True
    End Function

    ''' <summary>
    ''' Summarises subcategory style rows from the "RGB" report section into the "exicats" sheet.
    ''' With filter, one row is kept per group sharing the first two key fields; without it, every
    ''' distinct style is listed. It returns True only when the sheet was rebuilt.
    ''' </summary>
    Public Shared Function catSort(ByVal fname As String, Optional ByVal filter As Boolean = True) As Boolean
        If Not File.Exists(fname) Then
            TaskDialog.Show("Open Excel File", "File does not exist. You must first scan family files.")
            Return False
        End If
        Dim action As Integer
        Dim newexcelFN As String = cntrlDirectory & excelFileName("exicats")
        Dim alreadyExists As Boolean = False
        If File.Exists(newexcelFN) Then
            action = getOpenRegenResponse(True, False)
            If action = 2 Then GoTo opencat
            If action = 1 Then
                Try
                    File.Delete(newexcelFN)
                Catch ex As Exception
                    MsgBox(ex.Message)
                    Return False
                End Try
            Else
                Return False
            End If

        End If
        alreadyExists = True
        Dim errormsg As Boolean = False
        Dim myArray(,) As String = ExcelReadCSV(fname, 0, 0, False, 4, "RGB", errormsg)
        If errormsg Then Return False
        If myArray Is Nothing Then
            MsgBox("No subcategory information found. Try running a new scan with higher detail levels.")
            Return False
        End If
        '1 if lp added in revit 2015 & up, 0 before then
        Dim extraLP As Integer = 1
#If Rvt2022 Then
        Dim catInfoList As New List(Of myCatInfo)
        For i As Long = 0 To myArray.GetUpperBound(0)
            ' Only rows whose column 5 (red) is numeric are treated as data, which skips header
            ' and text rows.
            If IsNumeric(myArray(i, 5)) Then
                Dim mycat As New myCatInfo
                mycat.FamilyType = myArray(i, 1)
                ' A blank subcategory in column 3 falls back to the name in column 2.
                If Not String.IsNullOrWhiteSpace(myArray(i, 3)) Then
                    mycat.Subcategory = myArray(i, 3)
                Else
                    mycat.Subcategory = myArray(i, 2)
                End If
                mycat.Red = myArray(i, 5)
                mycat.Green = myArray(i, 6)
                mycat.Blue = myArray(i, 7)
                mycat.Proj = myArray(i, 9)
                mycat.Cut = myArray(i, 11)
                ' extraLP is decided per row. A "linepattern" marker in column 12 sets it to 0 and
                ' LinePat is read from column 13; otherwise it is 1 and LinePat stays unset. Later
                ' columns shift by two: Material is 15 or 13, ItemCount 17 or 15, and Information
                ' 18 or 16.
                If myArray(i, 12).ToLower.Contains("linepattern") Then
                    extraLP = 0
                    mycat.LinePat = myArray(i, 13 - extraLP)
                Else
                    extraLP = 1
                End If
                mycat.Material = myArray(i, 15 - extraLP * 2)
                mycat.ItemCount = myArray(i, 17 - extraLP * 2)
                mycat.Count = "1"
                ' Information is read only when the row is wide enough and column 2 is not a
                ' BuiltIn category; BuiltIn rows get the fixed text "BuiltIn:".
                If Not myArray(i, 2).Contains("BuiltIn") Then
                    If myArray.GetUpperBound(1) >= 18 - extraLP * 2 Then
                        mycat.Information = myArray(i, 18 - extraLP * 2)
                    End If
                Else
                    mycat.Information = "BuiltIn:"
                End If

                catInfoList.Add(mycat)
            End If
        Next
        Dim allfields As String
        ' This return also ensures myHT is non-empty below, which the filter branch relies on when
        ' it reads index 0.
        If catInfoList.Count = 0 Then
            MsgBox("No subcategory information found. Try running a new scan with higher detail levels.")
            Return False
        End If
#End If

        'now add it to hash table with groupid
        'id columns: Category, FamilyType, Subcategory
        Dim numitems As Integer = 0

        Dim myHT As New SortedList
        Dim oldDel As String = "{"
#If Rvt2022 Then
        For i As Long = 0 To catInfoList.Count - 1
            Dim asStr As String = catInfoList(i).asStringNoCount
            If Not myHT.ContainsKey(asStr) Then
                ' Values are "count:itemCount". A repeated key increments the count and adds its
                ' ItemCount, both passed through padNum with width 3; for example, "001:4"
                ' followed by an item count of 2 gives count 2 and item total 6.
                myHT.Add(asStr, "001" & ":" & catInfoList(i).ItemCount)

            Else
                Dim indx As Long = myHT.IndexOfKey(asStr)
                Dim countStr() As String = CStr(myHT(asStr)).Split(":")
                countStr(0) = padNum(CLng(countStr(0)) + 1, 3)
                countStr(1) = padNum(CLng(countStr(1)) + CLng(catInfoList(i).ItemCount), 3)
                myHT.SetByIndex(indx, countStr(0) & ":" & countStr(1))
            End If
            allfields = allfields & asStr & vbCrLf

        Next
#End If
        allfields = allfields.TrimEnd(vbCrLf)
        'add header line
        Dim mylines As String = Nothing
        mylines = "0 (Update) / 1 (Add){Family Type{Subcategory{R{G{B{Projection{Cut{LinePattern{Material{Information{Count{Item Count{Move Items To" & vbCrLf
        ' Each unfiltered row is the update flag 0, then the key, with count and item count
        ' appended directly after the key text.
        If Not filter Then
            For i As Long = 0 To myHT.Count - 1
                Dim key As String = myHT.GetKey(i)

                Dim kvals As String() = CStr(myHT.GetByIndex(i)).Split(":")

                mylines = mylines & "0" & oldDel & key & kvals(0) & oldDel & kvals(1) & vbCrLf
            Next
        Else
            ' Filtering relies on SortedList order keeping keys with the same first two "{" fields
            ' adjacent. Within such a run, the key with the strictly largest count wins, so ties
            ' keep the earlier key, and item counts across the run are summed. For example, counts
            ' 2 and 3 with item counts 5 and 1 emit the second key with 3 and 6.
            Dim prevkey As String = myHT.GetKey(0)
            Dim prevArr() As String = myHT.GetKey(0).split(oldDel)
            Dim prevFamily As String = prevArr(0)
            Dim prevType As String = prevArr(1)
            Dim countsplit() As String = myHT.GetByIndex(0).split(":")
            Dim prevAmount As Long = CLng(countsplit(0))
            Dim prevItemCount As Long = CLng(countsplit(1))

            For i As Integer = 1 To myHT.Count - 1
                Dim arr() As String = myHT.GetKey(i).split(oldDel)
                Dim amountArr() As String = myHT.GetByIndex(i).Split(":")
                If arr(0) = prevFamily And arr(1) = prevType Then
                    If CLng(amountArr(0)) > prevAmount Then
                        prevkey = myHT.GetKey(i)
                        prevAmount = CLng(amountArr(0))
                        prevItemCount += CLng(amountArr(1))
                    Else
                        prevItemCount += CLng(amountArr(1))
                    End If
                Else
                    mylines = mylines & "0" & oldDel & prevkey & CStr(prevAmount) & oldDel & CStr(prevItemCount) & vbCrLf
                    prevkey = myHT.GetKey(i)
                    prevFamily = arr(0)
                    prevType = arr(1)
                    prevAmount = CLng(amountArr(0))
                    prevItemCount = CLng(amountArr(1))
                End If
            Next
            ' Emits the last group, which the loop itself never writes out.
            mylines = mylines & "0" & oldDel & prevkey & CStr(prevAmount) & oldDel & CStr(prevItemCount) & vbCrLf


        End If



        ' Double quotes are stripped before the text is split into the grid.
        Dim myArray2(,) As String = stringToArray(mylines.Replace("""", ""), False, vbCrLf, oldDel, -1, -1)
        ExcelWrite(newexcelFN, myArray2, Nothing, True, False, False, Nothing, False, False, True, Nothing, False, False, ":")
opencat:
        openFileInDefApp(newexcelFN, False, False)
        Return alreadyExists
    End Function
    ''' <summary>
    ''' Reduces "Material Values" report rows to distinct value sets in the "eximats" sheet, the
    ''' same target matSort writes. It opens the result with ExcelOpen rather than openFileInDefApp
    ''' and returns True only when rebuilt.
    ''' </summary>
    Public Shared Function matDetailSort(ByVal fname As String, Optional ByVal filter As Boolean = True) As Boolean
        If Not File.Exists(fname) Then
            TaskDialog.Show("Open Excel File", "File does not exist. You must first scan family files.")
            Return False
        End If
        Dim action As Integer
        Dim alreadyExists As Boolean = False
        Dim newexcelFN As String = cntrlDirectory & excelFileName("eximats")
        If File.Exists(newexcelFN) Then
            action = getOpenRegenResponse(True, False)
            If action = 2 Then GoTo openmatdet
            If action = 1 Then
                Try
                    File.Delete(newexcelFN)
                Catch ex As Exception
                    MsgBox(ex.Message)
                    Return False
                End Try
            Else
                Return False
            End If

        End If
        alreadyExists = True
        Dim errormsg As Boolean = False
        Dim myArray(,) As String = ExcelReadCSV(fname, 0, 0, False, 2, "Material Values", errormsg)
        If errormsg Then Return False
        If myArray Is Nothing Then
            MsgBox("No Material Value information found. Try scanning at a more detailed level.")
            Return False
        End If

        ' The first three report columns are dropped; myArray2 keeps column 3 onward with the same
        ' rows, and its row 0 later supplies the header names.
        Dim mycolumns As Integer = myArray.GetUpperBound(1) - 3
        Dim myrows As Integer = myArray.GetUpperBound(0)
        Dim myArray2(myrows, mycolumns) As String
        For i As Integer = 0 To myrows
            For j As Integer = 0 To mycolumns
                myArray2(i, j) = myArray(i, j + 3)
            Next
        Next


        'now add it to hash table with groupid
        'id columns: Category, FamilyType, Subcategory
        Dim myHT As New SortedList
        Dim oldDel As String = "{"
        Dim allfields As String
        For i As Integer = myArray2.GetLowerBound(0) To myArray2.GetUpperBound(0)
            Dim mylindisp As String = ""
            For j As Integer = 0 To myArray2.GetUpperBound(1)
                ' Each cell passes through wrap with the "{" delimiter and the pieces are
                ' concatenated into one key. Rows whose text includes "Shininess" are skipped
                ' entirely.
                mylindisp = mylindisp & wrap(myArray2(i, j), True, True, oldDel)
            Next
            If Not mylindisp.Contains("Shininess") Then
                mylindisp = mylindisp.Trim
                If Not myHT.ContainsKey(mylindisp) Then
                    ' Counts start as "001", and repeats store the incremented integer, which is
                    ' later converted back to text.
                    myHT.Add(mylindisp, "001")
                Else
                    Dim indx As Integer = myHT.IndexOfKey(mylindisp)
                    Dim amount As String = myHT(mylindisp)
                    myHT.SetByIndex(indx, CInt(amount) + 1)
                End If

                allfields = allfields & mylindisp & vbCrLf
            End If
        Next
        allfields = allfields.TrimEnd(vbCrLf)
        'add header line
        Dim mylines As String = ""
        ' The header repeats row 0 of the trimmed grid, then adds Count, Delete(1)/Add(2) and New
        ' Name columns.
        For j As Integer = 0 To myArray2.GetUpperBound(1)
            mylines = mylines & myArray2(0, j) & oldDel
        Next
        mylines = mylines & "Count" & oldDel & "Delete(1)/Add(2)" & oldDel & "New Name" & vbCrLf

        If Not filter Then
            For i As Integer = 0 To myHT.Count - 1
                Dim key As String = myHT.GetKey(i)
                Dim kvals As String = myHT.GetByIndex(i)

                ' No delimiter is inserted between key and count, so column placement depends on
                ' the text wrap produced.
                mylines = mylines & key & kvals & vbCrLf
            Next
        Else
            ' Groups adjacent keys by their first "{" field only and keeps the key with the
            ' highest count. Unlike catSort, the emitted count is that single maximum, not a total
            ' for the group.
            Dim prevkey As String = myHT.GetKey(0)
            Dim prevAmount As Integer = CInt(myHT.GetByIndex(0))
            Dim rootArr() As String
            Dim rootCat As String
            Dim prevRoot As String = myHT.GetKey(0).split(oldDel)(0)
            For i As Integer = 1 To myHT.Count - 1
                rootArr = myHT.GetKey(i).split(oldDel)
                rootCat = CStr(myHT.GetByIndex(i))
                If rootArr(0) = prevRoot Then
                    If CInt(rootCat) > prevAmount Then
                        prevkey = myHT.GetKey(i)
                        prevAmount = CInt(rootCat)
                    End If
                Else
                    mylines = mylines & prevkey & CStr(prevAmount) & vbCrLf
                    prevkey = myHT.GetKey(i)
                    prevRoot = rootArr(0)
                    prevAmount = CInt(rootCat)
                End If
            Next
            ' Emits the last group, which the loop itself never writes out.
            mylines = mylines & prevkey & CStr(prevAmount) & vbCrLf
        End If
        Dim myArray3(,) As String = stringToArray(mylines.Replace("""", ""), False, vbCrLf, oldDel, -1, -1)
        ExcelWrite(newexcelFN, myArray3, Nothing, True, False, False, Nothing, False, False, True, Nothing, False, False, ":")
openmatdet:
        ExcelOpen(newexcelFN, False, False)
        Return alreadyExists
    End Function

#If True Then
    ''' <summary>
    ''' Scans the given row, the header row 0 by default, for a column label. Exact mode uses
    ''' case-sensitive Equals; otherwise a case-insensitive substring match is used. The first
    ''' matching index is returned, or -1 if none matches. Unlike the sorts above, it is an instance
    ''' method.
    ''' </summary>
    Private Function getIndexOfColumn(ByVal findHead As String, ByVal arr(,) As String, Optional ByVal row As Integer = 0, Optional ByVal exact As Boolean = True) As Integer
        For i As Integer = 0 To arr.GetUpperBound(1)
            If exact Then
                If arr(row, i).Equals(findHead) Then
                    Return i
                End If

            Else
                If arr(row, i).ToLower.Contains(findHead.ToLower) Then
                    Return i
                End If

            End If

        Next
        Return -1
    End Function
#End If
End Class
