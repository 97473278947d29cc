' Reads CSV files into a two-dimensional string array and writes such arrays to spreadsheet
' workbooks through the Open XML SDK or to CSV text, along with two unit conversions and a file
' delete helper. Before touching a file, each reader and writer asks windowUtils.windowToFront
' about the file's name and stops when it reports True. ExcelWrite and ExcelWriteAppendSheet share
' one pipeline: pick or create the workbook from the overwrite flags, optionally prefix an
' apostrophe to cells containing colons, add a header row, add a gap row when appending to an
' existing file, and hand the array to ExcelUtils.setCellValues. ExcelReadCSV hands non-CSV names
' to ExcelRead, so callers can use one entry point for both kinds of file.
Imports System.Windows.Forms
Imports System.Diagnostics
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.UI.Selection
Imports System.IO
Imports System.Security.AccessControl
Imports BrightIdeasSoftware
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Autodesk.Revit.DB.Visual
Imports System.Security.Permissions
Imports Autodesk.Revit.Creation
Imports System.Text.RegularExpressions.Regex
Imports System.Runtime.InteropServices

Partial Public Class Utils

    ''' <summary>
    ''' Parses the file one character at a time and returns a rows-by-columns array, or Nothing when
    ''' no row is kept. checkColforVal picks the row filter: -1 keeps every row, 0 or more keeps
    ''' rows whose cell at that index contains lookForVal, and -2 keeps rows where any cell contains
    ''' it. All matches ignore case. filefailed is set True when the file is missing, reported open,
    ''' or cannot be opened.
    ''' </summary>
    Public Shared Function ExcelReadCSV(FileName As String, Optional colsDud As Long = 0, Optional rowsDud As Long = 0, Optional stopOnEmpty As Boolean = False, Optional checkColforVal As Integer = -1, Optional lookForVal As String = "", Optional ByRef filefailed As Boolean = False) As String(,)

        Dim c As String
        Dim reader As StreamReader

        ' The test ignores case and matches ".csv" anywhere in the name.
        If fileName.ToLower.Contains(".csv") = False Then
            ' Anything without ".csv" in its name is read as a workbook instead, and the result of
            ' ExcelRead is returned unchanged; filefailed is not touched on this path.
            ExcelReadCSV = ExcelRead(fileName, 0, 0, stopOnEmpty, checkColforVal, lookForVal, False, False, False, False, "Select Sheet")
            Exit Function
        End If
        ' Lowercased once here so that every later Contains test against lowercased cells ignores
        ' case. An empty lookForVal matches every cell that exists.
        lookForVal = lookForVal.ToLower

        ' Dir returns an empty string when nothing matches the path.
        If Dir(fileName) = "" Then
            MsgBox(fileName & " does not exist")
            filefailed = True
            Return Nothing
        End If

        Try
            ' Only the name that getFileNameOrPath extracts is passed, so the check works from the
            ' file's name rather than the full path given by the caller.
            If windowUtils.windowToFront(getFileNameOrPath(fileName, False, False), Nothing) Then
                MsgBox("File is already open. Please close and try again.")
                filefailed = True
                Return Nothing
            End If
            reader = File.OpenText(fileName)
        Catch ex As Exception
            MsgBox("Failed open CSV file " & fileName.myWrap("""", False, False) & vbCrLf & ex.Message)
            filefailed = True
            Return Nothing
        End Try

        ' Parser state: inquote is True inside a quoted field, afterquote collects the current
        ' cell's text, currentcolstring holds the finished cells of the current row, allrowsstring
        ' holds the kept rows, and maxcols tracks the widest kept row.
        Dim inquote As Boolean = False
        Dim afterquote As String = ""

        Dim currentcolstring As New List(Of String)
        Dim allrowsstring As New List(Of List(Of String))
        Dim maxcols As Integer = 0
        Do Until reader.EndOfStream
            ' c is held as a String, so the newline tests below compare against vbCr and vbLf as
            ' strings, and a CR can be joined to its LF.
            c = ChrW(reader.Read())
            ' Each quote is resolved by peeking at the next character. Branches that settle the
            ' case jump straight to the next outer iteration; otherwise c is replaced by the
            ' peeked character and the loop test runs again.
            While c.Equals("""")
                Dim c2 As String = ChrW(reader.Read())
                Debug.Print(" --- " & c2 & ": " & afterquote)

                If c2 = """" Then
                    Dim c3 As String = ChrW(reader.Read())
                    ' A doubled quote at the start of a field is an empty quoted cell. For
                    ' example, the text "" followed by a comma stores an empty string as the next
                    ' cell.
                    If String.IsNullOrWhiteSpace(afterquote) Then
                        If c3.Equals(",") Then '"," END CELL CONTENT
                            currentcolstring.Add("")
                            afterquote = ""
                            inquote = False
                            Continue Do
                        ElseIf c3.Equals(vbCr) OrElse c3.Equals(vbLf) OrElse c3.Equals(vbCrLf) Then

                            currentcolstring.Add("")
                            ' Same three-way filter as the other row ends. With checkColforVal 2
                            ' and lookForVal "ab", a row is kept only if it has a third cell whose
                            ' lowercase text contains "ab".
                            If checkColforVal = -1 OrElse If(checkColforVal >= 0, If(currentcolstring.Count - 1 >= checkColforVal, currentcolstring(checkColforVal).ToLower.Contains(lookForVal), False), False) OrElse (checkColforVal = -2 AndAlso currentcolstring.Where(Function(x) x.ToLower.Contains(lookForVal)).Count > 0) Then
                                ' The row is copied because currentcolstring is cleared and reused
                                ' for the next row; storing the list itself would empty the saved
                                ' row.
                                Dim astringcopy As New List(Of String)
                                For Each aentry In currentcolstring
                                    astringcopy.Add(aentry)
                                Next
                                allrowsstring.Add(astringcopy)
                                If currentcolstring.Count > maxcols Then
                                    maxcols = currentcolstring.Count
                                End If
                            End If

                            currentcolstring.Clear()
                            afterquote = ""
                            inquote = False
                            Continue Do
                        End If
                        ' A doubled quote followed by some other character at field start keeps
                        ' one quote as text, and c3 is then reprocessed by the loop test.
                        afterquote &= c
                        c = c3
                        'otherwise continue loop with c3 
                    Else
                        ' Inside text, a doubled quote collapses to one quote character, and c3 is
                        ' handled next as if freshly read.
                        afterquote &= c
                        c = c3
                    End If
                ElseIf c2 = "," Then
                    ' A closing quote followed by a comma ends the quoted cell, and the quote
                    ' itself is dropped.
                    If inquote Then
                        '"hello"," END CELL CONTENT
                        currentcolstring.Add(afterquote)
                        afterquote = ""
                        inquote = False
                    ElseIf Not String.IsNullOrWhiteSpace(afterquote) Then
                        ' Outside a quoted field with text already collected, the quote is kept as
                        ' the cell's last character.
                        currentcolstring.Add(afterquote & c)
                        afterquote = ""
                    Else
                        '"hello"," START CELL CONTENT
                        afterquote = c2
                        inquote = True
                    End If
                    Continue Do
                ElseIf c2 = vbCrLf OrElse c2 = vbCr OrElse c2 = vbLf Then
                    ' CR LF is treated as one row end. A CR followed by anything else raises a
                    ' message, and the character read after it is dropped.
                    If c2.Equals(vbCr) Then
                        Dim clf As String = ChrW(reader.Read())
                        If clf.Equals(vbLf) Then
                            c2 &= clf
                        Else
                            MsgBox("Carriage return not followed by line feed")
                        End If
                    End If
                    ' A closing quote at the end of a row finishes the last cell and then the row.
                    If inquote Then 'end of row with stuff so far and ending quote
                        currentcolstring.Add(afterquote)
                        ' Any checkColforVal other than -1 applies the filter; -1 keeps the row
                        ' unconditionally in the Else branch.
                        If checkColforVal = -2 Or checkColforVal <> -1 Then
                            Dim lookforOneMatch = If(checkColforVal >= 0, If(currentcolstring.Count - 1 >= checkColforVal, currentcolstring(checkColforVal).ToLower.Contains(lookForVal), False), False)
                            Dim lookforAnyMatch As Boolean
                            If checkColforVal = -2 Then
                                lookforAnyMatch = If(currentcolstring.Where(Function(x) x.ToLower.Contains(lookForVal)).Count > 0, True, False)
                            Else
                                lookforAnyMatch = False
                            End If
                            If lookforOneMatch Or lookforAnyMatch Then
                                Dim astringcopy As New List(Of String)
                                For Each aentry In currentcolstring
                                    astringcopy.Add(aentry)
                                Next
                                allrowsstring.Add(astringcopy)
                                If currentcolstring.Count > maxcols Then : maxcols = currentcolstring.Count : End If
                            End If
                        Else
                            Dim astringcopy As New List(Of String)
                            For Each aentry In currentcolstring
                                astringcopy.Add(aentry)
                            Next
                            allrowsstring.Add(astringcopy)
                            If currentcolstring.Count > maxcols Then : maxcols = currentcolstring.Count : End If
                        End If

                        'finish afterquote
                        currentcolstring.Clear()
                        afterquote = ""
                        inquote = False
                    Else 'after a newline we are in a quote (even though a space would normally break). Just continue until ending quote
                        ' A quote and newline outside a quoted field are both kept as text, and
                        ' the row continues.
                        afterquote = afterquote & c & c2
                    End If
                    Continue Do
                Else ' these are all letter or spaces after the quote. After the quite they should just be added

                    'first thing after any quote should be a comma
                    If inquote Then
                        afterquote &= c & c2
                    Else 'end of a quote
                        afterquote &= c2
                        inquote = Not inquote
                    End If
                    Continue Do

                End If
            End While ' quote started and did this (ony occurs periodically though probably where cell has a comma)
            ' A comma reached outside the quote loop ends the cell, unless a quoted field is open,
            ' in which case the comma is part of the text.
            If c = "," Then 'outside quotes, end of cell, no content
                If inquote Then ' stuff before this that was inquotes, can't get here without c3="," but not in quote
                    afterquote &= c
                Else 'no quote then no content
                    currentcolstring.Add(afterquote)
                    afterquote = ""
                    inquote = False
                End If

            ElseIf c = vbCrLf OrElse c = vbCr OrElse c = vbLf Then  'end of row, save if content
                'c should never be \cr and \lf but leave check in
                If c.Equals(vbCr) Then
                    Dim clf As String = ChrW(reader.Read())
                    If clf.Equals(vbLf) Then
                        c &= clf
                    Else
                        MsgBox("Carriage return not followed by line feed")
                    End If
                End If
                ' Newlines inside a quoted field become part of the cell text, so one cell can
                ' span several lines.
                If inquote Then ' newline in quotes continue to append like regular string
                    afterquote &= c
                    Continue Do
                Else

                    ' Blank lines produce no row. This also skips the LF left behind when an empty
                    ' quoted cell ends on CR.
                    If currentcolstring.Count = 0 And String.IsNullOrWhiteSpace(afterquote) Then Continue Do
                    currentcolstring.Add(afterquote)
                    If checkColforVal = -2 Or checkColforVal <> -1 Then
                        If If(checkColforVal >= 0, If(currentcolstring.Count - 1 >= checkColforVal, currentcolstring(checkColforVal).ToLower.Contains(lookForVal), False), False) Or (checkColforVal = -2 AndAlso currentcolstring.Where(Function(x) x.ToLower.Contains(lookForVal)).Count > 0) Then

                            Dim astringcopy As New List(Of String)
                            For Each aentry In currentcolstring
                                astringcopy.Add(aentry)
                            Next
                            allrowsstring.Add(astringcopy)
                            If currentcolstring.Count > maxcols Then : maxcols = currentcolstring.Count : End If
                        End If
                    Else

                        Dim astringcopy As New List(Of String)
                        For Each aentry In currentcolstring
                            astringcopy.Add(aentry)
                        Next
                        allrowsstring.Add(astringcopy)
                        If currentcolstring.Count > maxcols Then : maxcols = currentcolstring.Count : End If
                    End If

                    currentcolstring.Clear()
                    afterquote = ""
                    inquote = False
                End If

            Else
                afterquote &= c
            End If

        Loop
        ' Flushes the last row when the file does not end with a newline, using the same filter as
        ' the other row ends.
        If currentcolstring.Count > 0 OrElse Not String.IsNullOrWhiteSpace(afterquote) Then
            currentcolstring.Add(afterquote)


            If checkColforVal = -2 Or checkColforVal <> -1 Then
                If If(checkColforVal >= 0, If(currentcolstring.Count - 1 >= checkColforVal, currentcolstring(checkColforVal).ToLower.Contains(lookForVal), False), False) Or (checkColforVal = -2 AndAlso currentcolstring.Where(Function(x) x.ToLower.Contains(lookForVal)).Count > 0) Then

                    Dim astringcopy As New List(Of String)
                    For Each aentry In currentcolstring
                        astringcopy.Add(aentry)
                    Next
                    allrowsstring.Add(astringcopy)
                    If currentcolstring.Count > maxcols Then : maxcols = currentcolstring.Count : End If
                End If
            Else

                Dim astringcopy As New List(Of String)
                For Each aentry In currentcolstring
                    astringcopy.Add(aentry)
                Next
                allrowsstring.Add(astringcopy)
                If currentcolstring.Count > maxcols Then : maxcols = currentcolstring.Count : End If
            End If
        End If

        ' The stream is rewound and its buffer discarded before the reader is closed.
        reader.BaseStream.Seek(0, SeekOrigin.Begin)
        reader.DiscardBufferedData()
        reader.Close()


        If allrowsstring.Count > 0 Then


            ' Converts counts to upper bounds. For example, 2 kept rows, the widest with 5 cells,
            ' give ary(1, 4).
            Dim rowcount As Integer = allrowsstring.Count - 1
            maxcols -= 1
            Dim ary(rowcount, maxcols) As String
            ' Shorter rows leave their trailing cells at whatever initArray set them to, since
            ' only the existing cells are copied below.
            initArray(ary, "", False)
            For r = 0 To rowcount
                For c2 = 0 To allrowsstring.Item(r).Count - 1
                    ary(r, c2) = allrowsstring.Item(r).Item(c2)
                Next
            Next

            Return ary
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Writes vals to the first sheet of the workbook and returns True on success. Returns False
    ''' when vals is Nothing, when the file is still reported open after one retry, when the
    ''' overwrite is declined without openIfNoOverwrite, or when the workbook cannot be opened.
    ''' </summary>
    Public Shared Function ExcelWrite(ByVal fileName As String, Optional ByVal vals(,) As String = Nothing, Optional ByVal header() As String = Nothing, Optional ByVal overWrite As Boolean = False,
                                          Optional ByVal append As Boolean = False, Optional ByVal gapAppend As Boolean = False, Optional ByVal boldItems As Object = Nothing,
                                           Optional ByVal overWritePrompt As Boolean = True, Optional ByVal addQuoteForColons As Boolean = False, Optional ByVal openIfNoOverwrite As Boolean = True,
                                           Optional colorMatch As SortedList(Of String, Integer) = Nothing, Optional ByVal asTextCells As Boolean = False, Optional lookForCols As Boolean = False,
                                            Optional colSep As String = ":") As Boolean

        If vals Is Nothing Then
            writelog("ExcelWrite: Called with no data", "", False, False, False, False, False, False)
            Return False
        End If
        Dim spreadsheet As SpreadsheetDocument = Nothing
        Dim isNewFile As Boolean = False
        Dim setHeader As Boolean = False
        ' Gives the user one chance to close the file: the first positive check shows a message
        ' and sets setHeader, which serves only as a retry flag here, and a second positive check
        ' returns False.
        While True
            If windowUtils.windowToFront(getFileNameOrPath(fileName, False, False), Nothing) = True Then
                MsgBox("File is open. Please close to allow opening.")
                If setHeader = True Then
                    Return False
                End If
                setHeader = True
            Else
                Exit While
            End If

        End While

        ' Quotes are stripped only after the open check, so that check used the name as the caller
        ' supplied it.
        fileName = stripQuote(fileName)

        Try

            ' A missing file is always created. An existing file is replaced when overWrite is
            ' set, after a prompt if overWritePrompt is set, and is otherwise opened as is.
            If Dir(fileName) = "" Then
                spreadsheet = ExcelUtils.openCreateWorkbook(fileName, True)
                isNewFile = True
            Else
                If overWrite Then
                    If overWritePrompt Then
                        If fileOverwrite(fileName, False, True) Then
                            Try
                                File.Delete(fileName)
                                spreadsheet = ExcelUtils.openCreateWorkbook(fileName, True)
                                isNewFile = True
                            Catch ex As Exception
                                MsgBox(ex.Message)
                                Return False
                            End Try
                        Else
                            ' Declining the overwrite opens the existing file without deleting it.
                            ' isNewFile stays False, so a gap row can still be added for an
                            ' append.
                            If openIfNoOverwrite Then
                                spreadsheet = ExcelUtils.openCreateWorkbook(fileName, True)
                            Else
                                Return False
                            End If

                        End If

                    Else
                        Try
                            File.Delete(fileName)
                            spreadsheet = ExcelUtils.openCreateWorkbook(fileName, True)
                            isNewFile = True
                        Catch ex As Exception
                            MsgBox(ex.Message)
                            Return False
                        End Try
                    End If
                Else
                    spreadsheet = ExcelUtils.openCreateWorkbook(fileName, True)
                End If
            End If
        Catch ex As Exception
            ' Open errors are only logged. spreadsheet then stays Nothing and the check below
            ' aborts the routine.
            writelog("Failed opening Excel file. " & vbCrLf & ex.StackTrace, "", False, False, False, False, False, False)
        End Try

        If spreadsheet Is Nothing Then
            MsgBox("Unable to open file " & wrap(fileName, False, False, ",") & ". Aborting routine.")
            Return False
        End If

        Dim workbookPart = spreadsheet.WorkbookPart

        ' Only the first sheet in workbook order receives the data.
        Dim worksheets As Sheet = workbookPart.Workbook.Descendants(Of Sheet)().FirstOrDefault

        If worksheets Is Nothing Then Throw New ArgumentException("sheetName")

        Dim worksheetPart = CType(workbookPart.GetPartById(worksheets.Id), WorksheetPart)

        Dim currentRow As Integer = 1
        ' Any cell containing a colon gets a leading apostrophe; for example "12:30" becomes
        ' "'12:30". This runs before the header is added, so header cells are never prefixed.
        If addQuoteForColons = True Then

            For r = 0 To vals.GetUpperBound(0)
                For c = 0 To vals.GetUpperBound(1)
                    If vals(r, c).Contains(":") Then
                        vals(r, c) = "'" & vals(r, c)
                    End If
                Next
            Next
        End If

        If header IsNot Nothing Then
            ' One extra row is added and row 0 is then filled with the header.
            vals = addRowstoArray(vals, 1, True, "")
            If vals.GetUpperBound(1) < header.GetUpperBound(0) Then
                ' ReDim Preserve can widen only the last dimension, which is the column bound
                ' here. For example, bounds (3,1) with a 4-item header become (3,3).
                ReDim Preserve vals(vals.GetUpperBound(0), header.GetUpperBound(0))
            End If
            For i = 0 To header.GetUpperBound(0)
                vals(0, i) = header(i)
            Next


            currentRow += 1

        End If

        ' The gap row is added only when appending to a file that existed before this call.
        If append = True Then
            If isNewFile = False Then
                If gapAppend = True Then
                    vals = addRowstoArray(vals, 1, True, "")
                End If
            End If
        End If
        ' setCellValues does all cell writing, with the append flag, colour map, text-cell option
        ' and column separator passed through.
        ExcelUtils.setCellValues(vals, workbookPart, worksheetPart, append, False, colorMatch, asTextCells, Nothing, lookForCols, colSep)

        ' Closing the SpreadsheetDocument writes the changes to disk.
        spreadsheet.Close()
        Return True

    End Function
    ''' <summary>
    ''' Works like ExcelWrite but inserts a new sheet named newWorkSheetName and writes vals there,
    ''' leaving the existing sheets in place.
    ''' </summary>
    Public Shared Function ExcelWriteAppendSheet(ByVal fileName As String, newWorkSheetName As String, Optional ByVal vals(,) As String = Nothing, Optional ByVal header() As String = Nothing,
                                      Optional ByVal overWrite As Boolean = False, Optional ByVal append As Boolean = False, Optional ByVal gapAppend As Boolean = False, Optional ByVal boldItems As Object = Nothing,
                                      Optional ByVal overWritePrompt As Boolean = True, Optional ByVal addQuoteForColons As Boolean = False, Optional ByVal openIfNoOverwrite As Boolean = True,
                                       Optional colorMatch As SortedList(Of String, Integer) = Nothing, Optional ByVal asTextCells As Boolean = False) As Boolean

        If vals Is Nothing Then
            writelog("ExcelWrite: Called with no data", "", False, False, False, False, False, False)
            Return False
        End If
        Dim spreadsheet As SpreadsheetDocument = Nothing
        Dim isNewFile As Boolean = False

        ' Unlike ExcelWrite, there is no retry here: a file reported open ends the call at once.
        If windowUtils.windowToFront(getFileNameOrPath(fileName, False, False), Nothing) = True Then
            MsgBox("File is open. Please close and try again.")
            Return False
        End If
        fileName = stripQuote(fileName)

        Try

            If Dir(fileName) = "" Then
                spreadsheet = ExcelUtils.openCreateWorkbook(fileName, True)
                isNewFile = True
            Else
                If overWrite Then
                    If overWritePrompt Then
                        If fileOverwrite(fileName, False, True) Then
                            Try
                                File.Delete(fileName)
                                spreadsheet = ExcelUtils.openCreateWorkbook(fileName, True)
                                isNewFile = True
                            Catch ex As Exception
                                MsgBox(ex.Message)
                                Return False
                            End Try
                        Else
                            If openIfNoOverwrite Then
                                spreadsheet = ExcelUtils.openCreateWorkbook(fileName, True)
                            Else
                                Return False
                            End If

                        End If

                    Else
                        Try
                            File.Delete(fileName)
                            spreadsheet = ExcelUtils.openCreateWorkbook(fileName, True)
                            isNewFile = True
                        Catch ex As Exception
                            MsgBox(ex.Message)
                            Return False
                        End Try
                    End If
                Else
                    spreadsheet = ExcelUtils.openCreateWorkbook(fileName, True)
                End If
            End If
        Catch ex As Exception
            writelog("Failed opening Excel file. " & vbCrLf & ex.StackTrace, "", False, False, False, False, False, False)
        End Try

        If spreadsheet Is Nothing Then
            MsgBox("Unable to open file " & wrap(fileName, False, False, ",") & ". Aborting routine.")
            Return False
        End If

        Dim workbookPart = spreadsheet.WorkbookPart

        Dim worksheets As Sheet = workbookPart.Workbook.Descendants(Of Sheet)().FirstOrDefault

        If worksheets Is Nothing Then Throw New ArgumentException("sheetName")

        Dim worksheetName As String = worksheets.Name
        Dim worksheetPart = CType(workbookPart.GetPartById(worksheets.Id), WorksheetPart)


        ' InsertWorksheet adds the new sheet, and all cell writes below target the part it
        ' returns.
        Dim newworksheetPart = ExcelUtils.InsertWorksheet(workbookPart, newWorkSheetName)
        ExcelUtils.getRowsandColumns(newworksheetPart, False)


        Dim currentRow As Integer = 1
        If addQuoteForColons = True Then

            For r = 0 To vals.GetUpperBound(0)
                For c = 0 To vals.GetUpperBound(1)
                    If vals(r, c).Contains(":") Then
                        vals(r, c) = "'" & vals(r, c)
                    End If
                Next
            Next
        End If

        If header IsNot Nothing Then
            vals = addRowstoArray(vals, 1, True, "")
            If vals.GetUpperBound(1) < header.GetUpperBound(0) Then
                ReDim Preserve vals(vals.GetUpperBound(0), header.GetUpperBound(0))
            End If
            For i = 0 To header.GetUpperBound(0)
                vals(0, i) = header(i)
            Next


            currentRow += 1

        End If

        If append = True Then
            If isNewFile = False Then
                If gapAppend = True Then
                    vals = addRowstoArray(vals, 1, True, "")
                End If
            End If
        End If
        ' Column lookup is off and the separator is fixed at ":" here, unlike ExcelWrite where the
        ' caller chooses both.
        ExcelUtils.setCellValues(vals, workbookPart, newworksheetPart, append, False, colorMatch, asTextCells, Nothing, False, ":")

        ' The new sheet and the workbook are saved explicitly before the document is closed.
        newworksheetPart.Worksheet.Save()

        workbookPart.Workbook.Save()
        spreadsheet.Close()
        Return True

    End Function

    ''' <summary>
    ''' Converts str to CSV text and creates, appends to or overwrites fileName, returning True only
    ''' when the text was written.
    ''' </summary>
    Public Shared Function EXCELWriteCSV(str(,) As String, fileName As String, Optional ByVal overwrite As Boolean = False, Optional ByVal promptToOverwrite As Boolean = False, Optional ByVal noMaxFileSize As Boolean = False, Optional ByVal silent As Boolean = False) As Boolean
        If str Is Nothing Then Return False
        If windowUtils.windowToFront(getFileNameOrPath(fileName, False, False), Nothing) = True Then
            MsgBox("File is already open. Please close and try again.")
            Return False
        End If

        Dim output As String = arraytoCSVstring(str)
        If output Is Nothing Then Return False

        ' A new file is written only if its folder already exists; no folder is created.
        If Not File.Exists(fileName) Then
            Dim justpath As String = getFileNameOrPath(fileName, True, False)
            If Directory.Exists(justpath) Then
                System.IO.File.WriteAllText(fileName, output)
                Return True
            Else
                MsgBox("Folder " & justpath.myWrap("""", False, False) & " does not exist. Unable to write out CSV file " & fileName.myWrap("""", False, False))
                Return False
            End If

        Else
            ' Without overwrite, the text is added to the end of the existing file. With overwrite
            ' but no prompt, the file is replaced.
            If overwrite = False Then
                Try
                    File.AppendAllText(fileName, output)
                    Return True
                Catch ex As Exception
                    MsgBox("Unable to append text to " & fileName.myWrap("""", False, False) & ". Please close file if you have it open and try again.")
                    Return False
                End Try

            ElseIf promptToOverwrite = False Then
                Try
                    File.WriteAllText(fileName, output)
                    Return True
                Catch ex As Exception
                    MsgBox("Unable to overwrite " & fileName.myWrap("""", False, False) & ". Please close file if you have it open and try again.")
                    Return False
                End Try

            End If

        End If
        ' Reached only when overwrite and promptToOverwrite are both True. A Yes answer replaces
        ' the file.
        If MsgBox("File " & fileName.myWrap("""", False, False) & " exists. Overwrite?", vbYesNo) = vbYes Then
            File.WriteAllText(fileName, output)
            Return True
        End If

        ' A No answer ends here with this message, and the file is left unchanged.
        MsgBox("Unable to overwrite " & fileName.myWrap("""", False, False) & ". Please close file if you have it open and try again.")
        Return False
    End Function

    ''' <summary>
    ''' Multiplies by 0.09290304, which is 0.3048 squared. Example: 1 gives about 0.0929.
    ''' </summary>
    Public Shared Function f2m2(ByVal Value As Double) As Double
        Dim ans As Double
        ans = Value * 0.09290304 ' m2
        Return ans
    End Function
    Public Shared Function f2mm(ByVal Value As Double) As Double

        Dim ans As Double
        ' 304.8 is 0.3048 × 1000; for example, 2 gives 609.6.
        ans = Value * 304.8
        Return ans
    End Function


    Public Shared Function favfilename(doc As Autodesk.Revit.DB.Document) As String
        ' With no document, a message is shown and the function returns Nothing.
        If doc Is Nothing Then MsgBox("Unable to set fav file") : Exit Function
        ' The name joins Command.artemp, the text "myfavs", and excelFileName applied to the part
        ' of the document's path chosen by getFileNameOrPath.
        Return Command.artemp & "myfavs" & excelFileName(getFileNameOrPath(doc.PathName, False, True))
    End Function

    Public Shared Function fileDelete(fname As String, Optional silent As Boolean = False) As Boolean
        ' A file that does not exist counts as deleted, so the result is True.
        If Not File.Exists(fname) Then Return True
        Try
            File.Delete(fname)
            Return True
        Catch ex As Exception
            ' On failure, a message is shown unless silent is set, and False is returned.
            If Not silent Then MsgBox("Unable to delete: " & wrap(fname, False, False, ",") & vbCrLf & ex.Message)
            Return False
        End Try

    End Function

End Class
