Imports System.IO

Public Class formUtils

  Shared Function findfiles(ByVal DirName As String, ByVal SearchFor As String,
                            Optional ByVal mySearchOp As SearchOption = SearchOption.AllDirectories,
                            Optional ByVal quiet As Boolean = False) As FileInfo()
    Dim myfiles As New List(Of String)

    Dim myLocaldocuments = Environment.GetFolderPath(Environment.SpecialFolder.Personal)


    ' A missing folder gives Nothing, while a folder with no matches gives an empty array, so
    ' callers must handle both.
    If Not Directory.Exists(DirName) Then
      If Not quiet Then MsgBox("The folder " & DirName & " does not exist." & vbLf)
      Return Nothing
    End If

    Dim mydirinfo As New IO.DirectoryInfo(DirName)
    Dim mySearchFiles() As FileInfo = mydirinfo.GetFiles(SearchFor, mySearchOp)

    ' Only a message; the empty array is still returned.
    If mySearchFiles.Length = 0 Then If Not quiet Then MsgBox("No files match criteria " & wrap(DirName, True) & wrap(SearchFor))

    Return mySearchFiles

  End Function


  ''' <summary>
  ''' Start is 1-based. A string that IsNumeric accepts as a whole comes back unchanged, signs and
  ''' spacing included.
  ''' </summary>
  Shared Function findFirstNum(ByVal str As String, Optional ByVal Start As Long = 1) As String
    Dim I As Long
    Dim StartAt As Long = -1
    Dim EndAt As Long = 0
    Dim inNum As Boolean = False
    Dim havePeriod As Boolean = False
    If String.IsNullOrWhiteSpace(str) Then Return Nothing

    If IsNumeric(str) Then Return str

    If str.Length < 1 Then Return Nothing

    For I = Start - 1 To Len(str) - 1
      ' A period counts once and only after a digit, so a leading "." starts no number and a
      ' second "." ends it: "ab12.5.3" gives "12.5". A minus sign is never included, and "12.x"
      ' gives "12." with its period.
      If str(I) Like "#" Or (str(I) = "." And inNum And Not havePeriod) Then
        If str(I) = "." Then
          'ignoring e for exponent
          havePeriod = True
        End If
        If Not inNum Then
          inNum = True
          StartAt = I
          EndAt = I
        End If
        EndAt = I

      Else
        If inNum Then
          Exit For
        End If
      End If
    Next I

    ' StartAt stays -1 when no digit is found, which gives Nothing.
    If StartAt >= 0 Then Return str.Substring(StartAt, EndAt - StartAt + 1)

    Return Nothing

  End Function

  ''' <summary>
  '''   Convert array to string.
  ''' </summary>
  ''' <param name="str">     The array to convert.</param>
  ''' <param name="joinLineChar">Character to use to join lines together (default CrLf).</param>
  ''' <param name="joinfieldChar">Character to join fields within line with (default comma).</param>
  ''' <returns>
  '''   array in string form.
  ''' </returns>
  Shared Function arrayToString(ByVal str(,) As String,
                         Optional joinLineChar As String = vbCrLf,
                         Optional joinfieldChar As String = ",",
                         Optional ignoreBlankLines As Boolean = False,
                         Optional dontTrimBlanks As Boolean = False) As String
    Dim retStr As String
    Dim I as Integer
    Dim J as Integer

    If str Is Nothing Then Return Nothing
    retStr = ""

    'end of the list is unknown depending upon string size
    For I = str.GetLowerBound(0) To str.GetUpperBound(0)
      Dim aLine As String = ""
      For J = str.GetLowerBound(1) To str.GetUpperBound(1)
        If Not String.IsNullOrEmpty(str(I, J)) Then
          If dontTrimBlanks Then
            aLine += str(I, J)
          Else
            aLine += str(I, J).Trim
          End If
        End If
        If J < str.GetUpperBound(1) Then aLine += joinfieldChar
      Next J
      ' Blank rows are found by stripping separators, because separators are added between fields
      ' even when they are empty: three empty columns give ",,".
      If string.IsNullOrEmpty(aLine.Replace(joinfieldChar, "")) And ignoreBlankLines Then Continue For
      ' Every kept row, the last included, ends with joinLineChar. Nothing cells become empty
      ' fields.
      retStr &= aLine & joinLineChar
    Next I

    Return retStr

  End Function

  Shared Function browseForFile(ByVal filename As String, ByVal folder As String,
                         Optional ByVal message As String = "Select file",
                         Optional ByVal openExistingFile As Boolean = False,
                         Optional overWritePrompt As Boolean = False,
                         Optional ByVal filetype As String = "Text", Optional ByVal suffix As String = "txt") As String
    'purpose:       Browse for a filename, return either the selected filename or, if cancelled, folder and filename.
    'arguments:	    filename=current suggested filename
    '                folder=current folder name
    'notes:   		Always sets the folder incase it changes.

    If filename Is Nothing Then filename = ""
    ' The remembered folder is used only when no folder is given and filename holds no path.
    If folder Is Nothing And Not filename.Contains("\") Then folder = ZentaDex.Command.arSaveTo

    'dir arguments
    Dim aFilename = filename
    Dim aFolder = folder
    ' A path inside filename overrides folder.
    If filename.Contains("\") Then
      aFilename = getFileNameOrPath(filename)
      aFolder = getFileNameOrPath(filename, True)
    End If
    If openExistingFile Then
      Dim myDialogBox As New OpenFileDialog
      myDialogBox.InitialDirectory = aFolder
      myDialogBox.FileName = aFilename
      myDialogBox.Filter = filetype & "(*." & suffix & ")|*." & suffix & "|All files (*.*)|*.*"

      If Not myDialogBox.ShowDialog = DialogResult.Cancel Then
        ' Every accepted choice updates arSaveTo, with a trailing backslash, and writes it to the
        ' registry.
        ZentaDex.Command.arSaveTo = addSlashtoFolder(getFileNameOrPath(myDialogBox.FileName, True))
        'write it out
        getSetSaveToPath(True)
        Return myDialogBox.FileName
      Else
        ' On cancel, folder and filename are joined as passed, so folder needs its trailing
        ' backslash; a Nothing folder yields filename alone.
        Return folder & filename
      End If
    Else
      Dim myDialogBox As New SaveFileDialog
      myDialogBox.InitialDirectory = aFolder
      myDialogBox.FileName = aFilename
      myDialogBox.OverwritePrompt = overWritePrompt
      myDialogBox.Filter = filetype & "(*." & suffix & ")|*." & suffix & "|All files (*.*)|*.*"

      If Not myDialogBox.ShowDialog = DialogResult.Cancel Then
        ZentaDex.Command.arSaveTo = addSlashtoFolder(getFileNameOrPath(myDialogBox.FileName, True))
        'write it out
        getSetSaveToPath(True)
        Return myDialogBox.FileName
      Else
        Return folder & filename
      End If
    End If

  End Function

  ''' <summary>
  ''' If setPath is true then saves arSaveTo in registry, else reads the registry and sets arSaveTo to its value.
  ''' </summary>
  ''' <param name="setPath">If true sets the value, default false.</param>
  Shared Function getSetSaveToPath(Optional ByVal setPath As Boolean = False) As Boolean

    'purpose:	Read arsaveTo from the registry or write to registry

    getSetStrVar("BelnoRio", ZentaDex.Command.arSaveTo, "SaveTo", setPath, Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\")

  End Function

  ''' <summary>
  ''' Every column is String-typed, and row 0 of arr is added as data like any other row.
  ''' </summary>
  Shared Function arrayToDataTable(ByVal arr(,) As String, Optional header() As String = Nothing) As DataTable
    'purpose: convert array into datatable format. 

    Dim dt As New DataTable("table")
    Dim col As DataColumn
    Dim row As DataRow


    For j = 0 To arr.GetUpperBound(1)
      col = New DataColumn()
      col.DataType = System.Type.GetType("System.String")
      ' Missing or Nothing header entries, including those past the end of a short header array,
      ' become "Column-" plus the index.
      If (header IsNot Nothing) AndAlso j <= header.GetUpperBound(0) Then
        If header(j) IsNot Nothing Then
          col.ColumnName = header(j)
        Else
          col.ColumnName = "Column-" & j.ToString
        End If
      Else
        col.ColumnName = "Column-" & j.ToString
      End If
      ' A duplicate name gets "-" appended until it is unique: three "A" headers become "A", "A-",
      ' "A--".
      While True
        If dt.Columns.Contains(col.ColumnName) Then
          col.ColumnName = col.ColumnName & "-"
        Else
          dt.Columns.Add(col)
          Exit While
        End If
      End While
    Next j

    For i = 0 To arr.GetUpperBound(0)
      row = dt.NewRow()
      For j = 0 To arr.GetUpperBound(1)
        ' Nothing cells are stored as "".
        If arr(i, j) IsNot Nothing Then
          row(j) = arr(i, j)
        Else
          row(j) = ""
        End If
      Next j
      dt.Rows.Add(row)
    Next i

    Return dt


  End Function

  ''' <summary>
  '''   Display popup with data
  ''' </summary>
  Shared Function advancedErrorlogbox(ByVal data(,) As String,
                               ByVal titleText As String,
                               Optional ByVal cmdButton As String = "Apply",
                               Optional fieldSplitChar As String = ",",
                               Optional ByVal header As String = Nothing,
                               Optional ByVal returnSelection As Boolean = False,
                               Optional ByVal widthMultiplier As Integer = 1,
                               Optional ByVal rowsplitchar As String = vbCrLf,
                               Optional ByVal asArray As Boolean = False,
                               Optional ByVal helpReference As String = Nothing,
                               Optional ByVal hideId As Boolean = False,
                               Optional timer As Integer = 0,
                               Optional horizScroll As Boolean = False,
                               Optional widths As String() = Nothing,
                               Optional addFilters As Boolean = True,
                               Optional sortReturnValues As Boolean = True
                              ) As Object

    Dim errForm As New dataviewGridForm(timer, True, sortReturnValues)

    If horizScroll Then errForm.dataGridView.ScrollBars = ScrollBars.Both

    dataviewGridForm.fieldsplitchar = fieldSplitChar
    dataviewGridForm.rowsplitchar = rowsplitchar

    If helpReference IsNot Nothing Then errForm.HelpProvider1.SetHelpKeyword(errForm, helpReference)
    dataviewGridForm.fieldsplitchar = fieldSplitChar
    dataviewGridForm.rowsplitchar = rowsplitchar
    ' widthMultiplier is an Integer in this overload, so the width scales only by whole factors.
    errForm.Width = errForm.Width * widthMultiplier
    errForm.Text = titleText
    errForm.cmdOK.Text = cmdButton
    Dim headerArr As String()
    If header IsNot Nothing Then
      ' Split also takes only the first character of fieldSplitChar here, so a multi-character
      ' separator splits on that character alone.
      headerArr = header.Split(fieldSplitChar)
    Else
      ' Without a header, the first data row supplies the column names, and it is still passed on
      ' as data.
      ReDim headerArr(data.GetUpperBound(1))
      For colId = 0 To headerArr.GetUpperBound(0)
        headerArr(colId) = data(0, colId)
      Next
    End If

    If asArray Then
      For I = 0 To headerArr.GetUpperBound(0)
        errForm.DataGridView.Columns.Add(headerArr(I), headerArr(I))
        If hideId AndAlso (headerArr(I).Contains("ID")) Then
          errForm.DataGridView.Columns(I).Visible = False
        End If
      Next
      formControls.dataGridViewStuffer(data, errForm.dataGridView, True, 64, False, Nothing, False, False, False, False, Nothing)
    Else
      errForm.DataGridView.DataSource = arrayToDataTable(data, headerArr)
    End If

    For I = 0 To errForm.DataGridView.Columns.Count - 1
      errForm.DataGridView.Columns(I).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
      errForm.DataGridView.Columns(I).DefaultCellStyle.WrapMode = DataGridViewTriState.True

      ' Cells in a column titled exactly "Option Color" go through string2drawingColor with ":"
      ' and the result becomes the cell background.
      If errForm.dataGridView.Columns(I).HeaderText = "Option Color" Then
        For J = 0 To errForm.dataGridView.RowCount - 1
          Dim aColor As Color = formControls.string2drawingColor(errForm.dataGridView.Item(I, J).Value, ":")
          errForm.dataGridView.Item(I, J).Style.BackColor = aColor
        Next J
      End If
    Next I

    If Not widths Is Nothing Then
      For I = 0 To widths.GetUpperBound(0)
        errForm.DataGridView.Columns(I).Width = widths(I)
      Next
    End If


    Dim res As DialogResult = errForm.ShowDialog()
    ' A returned value of "" compares equal to Nothing, so an empty selection also falls back to
    ' the DialogResult. Callers get either a selection or a DialogResult as Object and must test
    ' which.
    If returnSelection And dataviewGridForm.returnValue <> Nothing Then
      Return dataviewGridForm.returnValue
    Else
      Return res
    End If

  End Function

  ''' <summary>
  '''   Convert a string to a datagridview and display it in a popup dialogbox.
  '''   https://stackoverflow.com/questions/17088424/datagridview-with-sorting-programmatically-not-by-clicking-the-column-header
  ''' </summary>
  ''' <param name="dataString">   The string to display.</param>
  ''' <param name="titleText">    The window caption.</param>
  ''' <param name="cmdButton">    The text for the return button.</param>
  ''' <param name="fieldSplitChar">What to split the string into fields with.</param>
  ''' <param name="rowSplitChar"> What to split the string into lines with.</param>
  ''' <param name="header">       fields to implement the header. </param>
  ''' <param name="returnSelection">If true return the value selected by the user otherwise return the exit value.</param>
  ''' <param name="helpReference">The reference for the help file page.</param>
  ''' <param name="hideId">       If true will hide any column whose name contains ID.</param>
  ''' <param name="widthMultiplier">Value to increase the width of the window </param>
  ''' <param name="sortCol">      Which column to display (start at 1!)</param>
  ''' <param name="timerSecs">    If provided, timer in seconds for when the dialog should be automatically closed.</param>
  ''' <param name="nullMessage">  The message to display if dataString is null or empty or white space.</param>
  ''' <param name="horizScroll">  If true displays horizontal scrollbar when appropriate.</param>
  ''' <param name="sortable">     If true then display is sortable by clicking on heading. Default is true.</param>
  ''' <param name="widths">       String array of column widths.</param>
  ''' <param name="showHeaders">  If true show the headers else don't.</param>
  ''' <param name="addFilters">   If true add the filters ability. Default is true.</param>
  Shared Function advancedErrorlogbox(ByVal dataString As String,
                               ByVal titleText As String,
                               Optional ByVal cmdButton As String = "Apply",
                               Optional fieldSplitChar As String = ",",
                               Optional ByVal rowSplitChar As String = vbCr,
                               Optional ByVal header As String = Nothing,
                               Optional ByVal returnSelection As Boolean = False,
                               Optional ByVal helpReference As String = Nothing,
                               Optional ByVal hideId As Boolean = False,
                               Optional ByVal widthMultiplier As Double = 1,
                               Optional ByVal sortCol As Integer = 0,
                               Optional timerSecs As Integer = 0,
                               Optional nullMessage As String = Nothing,
                               Optional horizScroll As Boolean = False,
                               Optional sortable As Boolean = True,
                               Optional widths As String() = Nothing,
                               Optional showHeaders As Boolean = True,
                               Optional addFilters As Boolean = True,
                               Optional sortReturnValues As Boolean = True
                              ) As Object

    ' The nullMessage goes through the same grid as the data, and the button reads OK instead of
    ' cmdButton.
    If Not String.IsNullOrWhiteSpace(nullMessage) AndAlso String.IsNullOrWhiteSpace(dataString) Then
      dataString = nullMessage
      cmdButton = "OK"
    End If

    ' Without a nullMessage, empty data shows no dialog and returns DialogResult.OK, the same
    ' result as a user pressing OK.
    If string.IsNullOrWhiteSpace(dataString) Then return DialogResult.OK

    ' -1, -1 lets the data set the array size. The default rowSplitChar here is vbCr, while
    ' stringToArray defaults to vbCrLf.
    Dim dataArr(,) As String = stringToArray(dataString, False, rowSplitChar, fieldSplitChar, -1, -1)

    Dim errForm As New dataviewGridForm(timerSecs, True, sortReturnValues)
    If horizScroll Then errForm.dataGridView.ScrollBars = ScrollBars.Both


    If (helpReference IsNot Nothing) Then errForm.HelpProvider1.SetHelpKeyword(errForm, helpReference)
    dataviewGridForm.fieldsplitchar = fieldSplitChar
    dataviewGridForm.rowsplitchar = rowSplitChar

    errForm.Text = titleText
    errForm.cmdOK.Text = cmdButton

    errForm.Width = errForm.Width * widthMultiplier

    Dim headerArr As String()

    If (header IsNot Nothing) Then
      headerArr = header.Split(fieldSplitChar)
    Else
      ReDim headerArr(dataArr.GetUpperBound(1))
      For colId = 0 To headerArr.GetUpperBound(0)
        headerArr(colId) = dataArr(0, colId)
      Next
    End If

    If Not sortable Then
     
      errForm.DataGridView.DataSource = arrayToDataTable(dataArr, headerArr )
    Else
      formControls.dataGridViewStuffer(dataArr, errForm.dataGridView, False, 64, hideId, headerArr, False, False, False, False, Nothing)
    End If

    ' This is a case-sensitive substring test: "UserID" and "IDLE" are hidden, "Id" is not.
    If hideId Then
      For I = 0 to errForm.dataGridView.ColumnCount - 1
        if errForm.dataGridView.Columns(I).HeaderText.Contains("ID") then  errForm.DataGridView.Columns(I).Visible = False
      Next
    End If

    For I = 0 To errForm.dataGridView.Columns.Count - 1
      If Not horizScroll Then
        errForm.DataGridView.Columns(I).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
      End If
      errForm.dataGridView.Columns(I).DefaultCellStyle.WrapMode = DataGridViewTriState.True
    Next
    For I = 0 To errForm.dataGridView.Columns.Count - 1
      If horizScroll Then Continue For
      ' With more than 300 rows, each column is measured once over all its cells and fixed at that
      ' width in place of Fill.
      If errForm.dataGridView.RowCount > 300 Then
        Dim bestwidth As Integer = errForm.dataGridView.Columns(I).GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCells, False)
        errForm.dataGridView.Columns(I).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        errForm.dataGridView.Columns(I).Width = bestwidth
      End If
    Next I

    ' sortCol counts from 1, so 1 sorts on Columns(0); 0 leaves the rows in loaded order.
    If sortCol > 0 Then
      errForm.dataGridView.Sort(errForm.dataGridView.Columns(sortCol - 1), System.ComponentModel.ListSortDirection.Ascending)
    End If

    ' Applied after sorting and auto-sizing, so these widths win. Each string converts to Integer
    ' and must not index past the last column.
    If Not widths Is Nothing Then
      For I = 0 To widths.GetUpperBound(0)
        errForm.DataGridView.Columns(I).Width = widths(I)
      Next
    End If

    If Not showHeaders Then errForm.dataGridView.ColumnHeadersVisible = False

    Dim res As DialogResult = errForm.ShowDialog()
    If returnSelection And dataviewGridForm.returnValue <> Nothing Then
      Return dataviewGridForm.returnValue
    Else
      Return res
    End If

  End Function

  Shared Function initArray(ByRef arr() As String,
                     Optional ByVal val As String = "") As Object
    'purpose:	Assign value to the unset entries of an array

    For I = 0 To arr.GetUpperBound(0)
      ' Only Nothing entries are filled; the array is changed in place through ByRef and also
      ' returned.
      If arr(I) Is Nothing Then arr(I) = val
    Next I

    Return arr
  End Function

  ''' <summary>
  ''' Shell returns a process id, so True means Notepad started, not that the file opened.
  ''' </summary>
  Shared Function ArNotepad(ByVal fname As String) As Boolean
    'purpose:	Open Notepad with file fname

    Return (Shell("notepad " & wrap(fname), AppWinStyle.NormalFocus) <> 0)
  End Function

  Shared Function combineArrays(arr1() As String, arr2() As String, Optional ByVal sorted As Boolean = True) As String()
    'purpose:	combine arr1 and arr2 into single string array

    'get the unique names from both arrays
    If arr1 Is Nothing Then
      ' When one array is Nothing, the other array itself is returned, not a copy.
      If arr2 Is Nothing Then Return Nothing
      Return arr2
    End If
    If arr2 Is Nothing Then Return arr1

    ' Sorted mode drops duplicates and orders by the SortedList comparer; a Nothing entry cannot
    ' be a key and throws.
    If sorted Then

      Dim names As SortedList

      names = New SortedList
      For I = 0 To arr1.GetUpperBound(0)
        If names.ContainsKey(arr1(I)) Then Continue For
        names.Add(arr1(I), arr1(I))
      Next I

      For I = 0 To arr2.GetUpperBound(0)
        If names.ContainsKey(arr2(I)) Then Continue For
        names.Add(arr2(I), arr2(I))
      Next I

      Dim retarr(0 To names.Count - 1) As String

      For I = 0 To names.Count - 1
        retarr(I) = names.GetByIndex(I).ToString
      Next I

      Return retarr

    End If

    ' Unsorted mode keeps duplicates and order, arr1 then arr2: lengths 3 and 2 give upper bound 2
    ' + 1 + 1 = 4.
    Dim retarr2(0 To arr1.GetUpperBound(0) + arr2.GetUpperBound(0) + 1) As String
    initArray(retarr2)
    For I = 0 To arr1.GetUpperBound(0)
      retarr2(I) = arr1(I)
    Next I

    Dim j As Integer = arr1.GetUpperBound(0) + 1

    For I = 0 To arr2.GetUpperBound(0)
      retarr2(j) = arr2(I)
      j += 1
    Next I

    Return retarr2

  End Function

  Shared Function combineArrays(ByVal arr1(,) As String, ByVal arr2(,) As String, Optional skipBlankRows as Boolean = False) As String(,)
    ' purpose:	combine two 2-dimensional string arrays so that arr1 is above arr2;
    ' 		assumes the arrays have different ranges

    If arr1 Is Nothing then
      If arr2 Is Nothing Then Return Nothing
      Return arr2
    End If
    If arr2 Is Nothing then Return arr1                   
      
    ' nrows is the upper bound: 3 and 2 rows give 2 + 1 + 1 = 4.
    Dim nrows As Integer = arr1.GetUpperBound(0) + arr2.GetUpperBound(0) + 1
    if skipBlankRows Then
      ' Starting at -1 keeps nrows an upper bound after counting. Only column 0 decides whether a
      ' row is blank.
      nrows = -1
      For i= 0 to arr1.GetUpperBound(0)
        if Not String.IsNullOrWhiteSpace(arr1(i, 0))  Then nrows +=1
      Next
      For i= 0 to arr2.GetUpperBound(0)
        if Not String.IsNullOrWhiteSpace(arr2(i, 0))  Then nrows +=1
      Next
    end if
    ' The result is as wide as the wider input, and cells a narrower row lacks stay "".
    Dim arrreturned(nrows, Math.Max(arr1.GetUpperBound(1), arr2.GetUpperBound(1))) As String
    initArray(arrreturned,"", false)
    Dim rowtoadd as Integer = 0
    For I = 0 To arr1.GetUpperBound(0)
      If String.IsNullOrWhiteSpace(arr1(I, 0)) And skipBlankRows  Then Continue For
      For J = 0 To arr1.GetUpperBound(1)
        arrreturned(rowtoadd, J) = arr1(I, J)
      Next
      rowtoadd += 1
    Next I
    For I = 0 To arr2.GetUpperBound(0)
      If String.IsNullOrWhiteSpace(arr2(I, 0)) And skipBlankRows Then Continue For
      For J = 0 To arr2.GetUpperBound(1)
        arrreturned(rowtoadd, J) = arr2(I, J)
      Next
      rowtoadd += 1
    Next I
    combineArrays = arrreturned

  End Function

  Shared Function combineArrays(ByVal arr1(,) As String, ByVal arr2() As String, Optional skipBlankRows as Boolean = False) As String(,)
    'purpose:	append the 1-dimensional array arr2 as a row below the 2-dimensional array arr1

    If arr1 Is Nothing then
      If arr2 Is Nothing Then return Nothing
      ' With no arr1 the result is arr2 as a single row.
      Dim array(0, arr2.GetUpperBound(0)) As String
      For I = 0 To arr2.GetUpperBound(0)
        array(0, I) = arr2(I)
      Next I
      Return array
    End If

    If arr2 Is Nothing Then return arr1

    ' arr1's row count is exactly the upper bound needed, since the arr2 row takes index nrows.
    Dim nrows As Integer = arr1.GetUpperBound(0) + 1
    If SkipBlankRows Then
      ' Counting from 0 here, unlike -1 in the 2-D overload, leaves that extra row for arr2.
      nrows = 0
      For I = 0 To arr1.GetUpperBound(0)
        If Not String.IsNullOrWhiteSpace(arr1(I, 0)) Then nrows += 1
      Next
    End If
    Dim arrreturned(nrows, Math.Max(arr1.GetUpperBound(1), arr2.GetUpperBound(0))) As String
    initArray(arrreturned, "", false)
    Dim rowtoadd as Integer = 0
    For I = 0 To arr1.GetUpperBound(0)
      If  String.IsNullOrWhiteSpace(arr1(I, 0)) And SkipBlankRows   Then Continue For
      For J = 0 To arr1.GetUpperBound(1)
        arrreturned(rowtoadd, J) = arr1(I, J)
      Next
      rowtoadd += 1
    Next
    ' The arr2 row is added even when blank; skipBlankRows only filters arr1.
    For I = 0 To arr2.GetUpperBound(0)
      arrreturned(rowtoadd, I) = arr2(I)
    Next
    combineArrays = arrreturned

  End Function

  Shared Function addRowstoArray(ByVal arr(,) As String, Optional ByVal rows As Integer = 1, Optional ByVal insertBefore As Boolean = False, Optional ByVal setValuesTo As String = "") As String(,)
    'purpose:	Append or insert the number of rows in the array and initialize the values 
    '		to the optional parameter
    '		insertBefore determines if rows are inserted before or after the array
    'inputs: 	arr - the array to change 

    If arr Is Nothing Then Return Nothing
    Dim arrreturned(arr.GetUpperBound(0) + rows, arr.GetUpperBound(1)) As String
    initArray(arrreturned, setValuesTo, False)
    Dim insertOffset As Integer = 0
    ' With insertBefore the originals shift down: 3 rows plus rows = 2 puts them at 2 to 4, and
    ' the new rows, filled with setValuesTo, at 0 and 1.
    If insertBefore Then insertOffset = rows
    For I = 0 To arr.GetUpperBound(0)
      For J = 0 To arr.GetUpperBound(1)
        arrreturned(I + insertOffset, J) = arr(I, J)
      Next
    Next
    Return arrreturned
  End Function

  Shared Function checkArrayForValue(ByVal arr(,) As String, ByVal val As String, Optional ByVal checkCol As Integer = -1, Optional ByVal matchAll As Boolean = False, Optional ByVal matchCase As Boolean = False) As Integer

    'purpose:	Return the row index where arr contains val, else -1
    'if matchAll then entries are compared exactly
    '	otherwise string is just searched for contains
    'inputs:	if checkCol is = -1 then all columns are checked

    If Not matchCase Then val = val.ToLower

    'find out which column(s) to look in
    Dim col As Integer = 0
    Dim maxcol As Integer = arr.GetUpperBound(1)

    ' A checkCol other than -1 limits the search to that one column.
    If checkCol <> -1 Then
      col = checkCol
      maxcol = checkCol
    End If

    For I = 0 To arr.GetUpperBound(0)
      For J = col To maxcol
        If matchCase Then
          If matchAll Then
            If val = arr(I, J) Then Return I
          Else
            ' Cells must not be Nothing, or Contains and ToLower throw. The first matching row,
            ' scanning row by row, is returned.
            If arr(I, J).Contains(val) Then Return I
          End If

        Else
          If matchAll Then
            If val = arr(I, J).ToLower Then Return I
          Else
            If arr(I, J).ToLower.Contains(val) Then Return I
          End If
        End If
      Next J
    Next I
    Return -1
  End Function

  ''' <summary>
  '''   if overwrite is true, will overwrite an existing file without warning
  ''' </summary>
  Shared Function writelog(ByVal mess As String, Optional ByVal logfile As String = "", _
                    Optional ByVal overwrite As Boolean = False, Optional ByVal promptToOverwrite As Boolean = False, _
                    Optional ByVal noMaxFileSize As Boolean = False, Optional ByVal silent As Boolean = False) As Boolean
    'purpose:	append or write the commandlog to a file
    'inputs:	  overwrite determines if the file is re-written or appended to.

    'get the current logfile name 
    If logfile = "" Then logfile = ZentaDex.Command.arLogfolder & "ARWD.log"

    Dim status As Boolean = True

    If Not overwrite Then
      ' The line break goes before the entry and only when appending to an existing file, so the
      ' last entry has no trailing line break.
      If File.Exists(logfile) Then mess = vbCrLf & mess
    End If
    '   write or append to the file
    If Not File.Exists(logfile) Then

      Dim stg As String = getFileNameOrPath(logfile, True)
      ' AppendAllText creates the file, but only when its folder already exists; otherwise nothing
      ' is written and False is returned.
      If Directory.Exists(stg) Then
        File.AppendAllText(logfile, mess)
        status = True
      Else
        MsgBox("Folder and " & stg & " does not exist.")
        status = False
      End If


    Else
      ' check the size if appending
      If Not overwrite Then
        Dim logFileInfo As System.IO.FileInfo
        logFileInfo = My.Computer.FileSystem.GetFileInfo(logfile)

        ' if file greater than 1,000,000 (1Mb), overwrite it instead of appending
        If noMaxFileSize Or (logFileInfo.Length <= 1000000) Then
          Try
            File.AppendAllText(logfile, mess)
            status = True
          Catch ex As Exception
            MsgBox("Unable to append text to " & logfile & ". Close it and try again if you have it open.")
            status = False
          End Try
          Return status
        End If

        Try
          System.IO.File.WriteAllText(logfile, mess)
          status = True
        Catch e As Exception ' coudn't write
          MsgBox("Unable to overwrite " & logfile & ". Close it and try again if you have it open.")
          status = False
        End Try

        Return status
      End If

      'if overwriting 
      If Not promptToOverwrite Then
        Try
          System.IO.File.WriteAllText(logfile, mess)
          status = True
        Catch e As Exception ' coudn't write
          MsgBox("Unable to overwrite " & logfile & ". Close it and try again if you have it open.")
          status = False
        End Try
      Else
        ' Answering No returns False with the same "Unable to overwrite" text. A write error after
        ' Yes is not caught here and reaches the caller.
        If MsgBox("File " & logfile & " exists. Overwrite?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
          File.WriteAllText(logfile, mess)
          status = True
        Else
          MsgBox("Unable to overwrite " & logfile & ". Close it and try again if you have it open.")
          status = False
        End If
      End If
    End If

    Return status
  End Function

  ''' <summary>
  '''   Read a text file into an array of strings.
  ''' </summary>
  ''' <param name="file_Name">         The filepath.</param>
  ''' <param name="ignoreCommentLines">If true ignore comment lines indicated with # as non-blank characters</param>
  ''' <returns>
  '''   first line of the file is at 0.
  ''' </returns>
  Shared Function textFileReadLines(file_Name As String, Optional ignoreCommentLines As Boolean = False) As String()
    'purpose:	Read the file into a String array

    'get the file name
    If file_Name = "" Then file_Name = ZentaDex.Command.arLogfolder & "ARWD.log"

    ' A missing file is reported only to the console and gives Nothing.
    If Not File.Exists(file_Name) Then
      Console.WriteLine("{0} does not exist.", file_Name)
      Return Nothing
    End If

    Try
      If Not ignoreCommentLines Then Return File.ReadAllLines(file_Name)

      Dim mylines As New List(Of String)
      For Each Line As String In System.IO.File.ReadAllLines(file_Name)
        If String.IsNullOrWhiteSpace(Line) Then Continue For
        ' In this mode lines are trimmed, blank lines dropped, and a line is a comment when its
        ' first non-blank character is "#".
        If Line.Trim()(0) = "#" Then Continue For
        mylines.Add(Line.trim)
      Next

      Return mylines.ToArray

    Catch ex As Exception
      ' After a read error the failure is logged and the function returns Nothing.
      writelog("Failed reading file " & file_Name & vbCrLf & ex.Message & ex.StackTrace)
    End Try


  End Function

  Shared Function ArExplorerSelFile(ByVal filepath As String, Optional waitForMilliSeconds As Integer = 0) As Boolean

    ' The sleep runs before any check, on the calling thread.
    Threading.Thread.Sleep(waitForMilliSeconds)


    ' Doubled backslashes are collapsed only in paths with a drive colon, so a path such as
    ' "\\server\share" keeps its leading pair.
    If filepath.Contains(":") AndAlso filepath.Contains("\\") Then filepath = filepath.Replace("\\", "\")

    ' The path is tried as given, then quoted, then unquoted.
    If File.Exists(filepath) Then Return (Shell("explorer /select,""" & filepath & """", AppWinStyle.NormalFocus) <> 0)

    If File.Exists(wrap(filepath)) Then return (Shell("explorer /select," & wrap(filepath), AppWinStyle.NormalFocus) <> 0)

    If File.Exists(stripQuote(filepath)) Then return (Shell("explorer /select," & stripQuote(filepath), AppWinStyle.NormalFocus) <> 0)

    ' A folder path opens its parent, since getFileNameOrPath keeps only the part up to the last
    ' backslash. True is never returned from here.
    If File.Exists(filepath) or Directory.Exists(filepath) Then
      ArExplorer(getFileNameOrPath(filepath,true))
 

    Else
      Clipboard.SetText(filepath)

      If Microsoft.VisualBasic.MsgBoxResult.Yes = _
         MsgBox("Unable to find file: " & vbCrLf & filepath & vbCrLf & vbCrLf & "Open deepest found folder?" &
                vbCrLf & vbCrLf & "Note: Path has been copied to clipboard.",
                MsgBoxStyle.YesNoCancel) Then

        Dim loc As Integer = filepath.LastIndexOf("\")
        Dim subFilePath = filepath
        ' Each pass drops one segment: "C:\a\b\c.txt" tries "C:\a\b", then "C:\a", then "C:".
        Do Until loc = -1
          subFilePath = subFilePath.Substring(0, loc).TrimEnd("\")
          If Directory.Exists(subFilePath) Then
            ArExplorer(subFilePath)
            ' False is returned even though a folder was opened.
            return False
          End If
          loc = subFilePath.LastIndexOf("\")
        Loop

        MsgBox("Unable to find any of this folder path.")

      End If
    End If


    Return False

  End function


  ''' <summary>
  '''   Open an error log about something that happened. Used primarily in ZentaDex but
  '''   can also be used in applications.
  ''' </summary>
  ''' <param name="text">       is the text of the error message.</param>
  ''' <param name="Title">      Is the title at the top of textbox default "ZentaDex Information"</param>
  ''' <param name="errorToLog"> is an optional parameter specifying whether to write the error to 
  '''                           ZentaDex.Command.arLogfolder & "ARWD.log").</param>
  ''' <param name="showOKinButton">If true change the OK button text to OK.</param>
  ''' <param name="timer">      Number of seconds before the window closes itself</param>
  ''' <param name="okButtonText">The text for the OK button</param>
  ''' <param name="cancelButtonText">The text for the Cancel button</param>
  Shared Function errorLog(ByVal text As String, Optional ByVal Title As String = "ZentaDex Information",
                    Optional ByVal errorToLog As Boolean = True, Optional ByVal showOKinButton As Boolean = False,
                    Optional ByVal timer As Integer = 0, Optional okButtonText As String = Nothing,
                    Optional cancelButtonText As String = Nothing) As Boolean
    'purpose:	log an error message; 
    'Returns: false if cancel was selected else true


    If String.IsNullOrWhiteSpace(text) Then Return True

    ' The entry is logged before the dialog opens, so it is kept however the dialog is closed.
    If errorToLog Then writelog(Title & vbCrLf & text)

    Dim errForm As New ErrorLogForm(timer)

    errForm.TextBox1.Text = text
    errForm.Text = Title
    errForm.TextBox1.Select(0, 0)
    If showOKinButton Then errForm.cmdOK.Text = "OK"
    ' Applied after showOKinButton, so an explicit okButtonText wins.
    If okButtonText IsNot Nothing Then errForm.cmdOK.Text = okButtonText
    If cancelButtonText IsNot Nothing Then errForm.cmdCancel.Text = cancelButtonText

    ' Any result other than OK, not only Cancel, gives False.
    Dim res As DialogResult = errForm.ShowDialog
    errForm.Dispose()
    If DialogResult.OK = res Then Return True
    Return False

  End Function

  ''' <summary>
  '''   Read a text file into a string.
  ''' </summary>
  ''' <param name="file_Name">The file to read.</param>
  ''' <returns>
  '''   string with file contents and vbCRLFs.
  ''' </returns>
  Shared Function textFileRead(file_Name As String, Optional ByVal quiet As Boolean = True) As String
    'purpose:	Read the file into a String

    'get the file name
    If file_Name = "" Then file_Name = ZentaDex.Command.arLogfolder & "ARWD.log"

    ' Trimmed after the default is filled in, so spaces around a passed name are ignored.
    file_Name = file_Name.Trim

    If Not File.Exists(file_Name) Then
      If Not quiet Then
        MsgBox _
          (("textFileRead failure " & vbCrLf & wrap(file_Name) & " does not exist."))
      End If
      ' Logged even when quiet; only the message box depends on quiet.
      writelog("textFileRead failure " & vbCrLf & wrap(file_Name) & " does not exist.")
      Return Nothing
    End If

    Try
      Return System.IO.File.ReadAllText(file_Name)
    Catch ex As Exception
      MsgBox("Failed reading file " & wrap(file_Name) & vbCrLf & ex.Message)
      writelog("Failed reading file " & wrap(file_Name) & vbCrLf & ex.Message)
    End Try
  End Function

  Shared Function dateReversed() As String
    'purpose:	return the yyyymmdd of today

    Dim yr As String = DateTime.Now.Year.ToString.PadLeft(4, "0")
    Dim mo As String = DateTime.Now.Month.ToString.PadLeft(2, "0")
    Dim dy As String = DateTime.Now.Day.ToString.PadLeft(2, "0")

    ' Always eight digits, yyyyMMdd, zero-padded.
    Return yr & mo & dy
  End Function
  
  Shared Sub getSetStrVar(ByVal appname As String, ByRef vname As Object, ByVal regname As String, ByVal op As Boolean, Optional ByVal defval As Object = "")
    ' Registry errors are ignored; after a failed read vname keeps its previous value.
    On Error Resume Next
    If op = False Then
      ' GetSetting returns defval when the value is missing. Settings live under the current
      ' user's VB and VBA Program Settings key.
      vname = GetSetting(AnalyseForm.servName, appname, regname, defval)
    Else
      SaveSetting(AnalyseForm.servName, appname, regname, vname)
    End If
  End Sub

  Shared Function arrayToString(ByVal s() As String, Optional ByVal sepChar As String = "{") _
      As String
    'purpose:	Convert array to string with {'s
    '     (inverse of stringToArray)

    Dim i As Integer
    Dim retval As String = ""

    ' An empty array gives ""; a Nothing array throws.
    For i = 0 To s.GetUpperBound(0)
      retval = retval & s(i)
      If i <> s.GetUpperBound(0) Then retval = retval & sepChar
    Next i

    Return retval

  End Function
  
  ''' <summary>
  '''   Convert a string to a 2-dimensional string array.
  ''' </summary>
  ''' <param name="str">        The string to convert.</param>
  ''' <param name="dropFirstVal"> Drop the first value in the string.</param>
  ''' <param name="splitLineChar">What to use to split lines.</param>
  ''' <param name="fieldSplitChar">What to use to split fields.</param>
  ''' <param name="nRows">      The requires number of rows in the array. -1 uses the
  '''                           default (set by the array). If the array has less entries
  '''                           the remaining array entries are set to empty string.</param>
  ''' <param name="nCols">      The required number of columns.-1 uses the default (set by
  '''                           the array)
  '''                           If the array has less entries
  '''                           the remaining array entries are set to empty string.</param>
  ''' <returns>
  '''   2-dimensional string array with 1-row per string and columns as passed. Entries are
  '''   trimmed of blank spaces.
  ''' </returns>
  Shared Function stringToArray(ByVal str As String, Optional ByVal dropFirstVal As Boolean = False,
                         Optional ByVal splitLineChar As String = vbCrLf,
                         Optional ByVal fieldSplitChar As String = ",",
                         Optional ByVal nRows As Integer = -1, Optional ByVal nCols As Integer = -1) As String(,)
    Dim nelem, nlines As Long
    Dim i As Long

    'purpose:	Convert a string to array
    '     (inverse of arrayToString)

    If str Is Nothing Then Return Nothing
    ' With a String argument Split uses only its first character, so the default vbCrLf splits on
    ' vbCr and each later line keeps a leading vbLf, which the Trim calls below remove.
    Dim args() As String = str.Split(splitLineChar)

    'get the number of elements and lines
    nlines = args.GetUpperBound(0)
    ' nlines is an upper bound. A last piece that is blank after trimming, as when the text ends
    ' with the line separator, is not counted: "a,b" & vbCrLf & "c" & vbCrLf gives rows 0 to 1.
    If args(args.GetUpperBound(0)).Trim.Length = 0 Then nlines -= 1

    For I = 0 To CInt(nlines)

      Dim args2() As String = args(I).Trim.Split(fieldSplitChar)

      ' The widest line sets the width, and shorter lines keep "" in their missing cells, so "a,b"
      ' & vbCrLf & "c" gives {{"a","b"},{"c",""}}.
      If args2.GetUpperBound(0) > nelem Then nelem = args2.GetUpperBound(0)
    Next

    If dropFirstVal Then nelem -= 1

    Dim nl As Long = nlines
    ' nRows and nCols can only enlarge the array, and they are used as upper bounds: nRows = 5
    ' gives rows 0 to 5, six in all. Smaller values are ignored.
    If nRows <> -1 And nRows > nl Then nl = nRows
    Dim ne As Long = nelem
    If nCols <> -1 And nCols > nelem Then ne = nCols

    Dim retarray(nl, ne) As String
    initArray(retarray)

    ' Rows added through nRows have no source line; the failing args(I) lookup is caught and they
    ' stay "".
    For I = 0 To nl
      Try
        Dim args2() As String = args(I).Trim.Split(fieldSplitChar)

        ' notes:	    Tokens are trimmed of any blanks... 
        If dropFirstVal Then
          For J = 0 To args2.GetUpperBound(0)
            Try
              ' The last J reads one past the end of args2; that exception is swallowed, so
              ' dropping the first field just shifts the rest left.
              retarray(I, J) = args2(J + 1).Trim
            Catch e As Exception
            End Try
          Next J
        Else
          For J = 0 To args2.GetUpperBound(0)
            Try
              retarray(I, J) = args2(J).Trim
            Catch e As Exception
            End Try
          Next J
        End If
      Catch ee As Exception
      End Try
    Next I

    Return retarray

  End Function
  
  ''' <summary>
  '''   Initialize the 2-dimensional array.
  ''' </summary>
  ''' <param name="arr">            The array to initialize.</param>
  ''' <param name="val">            Default value to set the array to.</param>
  ''' <param name="onlyNothingVals">If true then only values equal to Nothing (or empty) are set to val.</param>
  ''' <returns>
  '''   Initialized array.
  ''' </returns>
  Shared Function initArray(ByRef arr(,) As String,
                     Optional ByVal val As String = "", Optional ByVal onlyNothingVals As Boolean = False) As Object
    'purpose:	Assign value to all entries in the 2-dimensional array

    For I = 0 To arr.GetUpperBound(0)
      For J = 0 To arr.GetUpperBound(1)
        If onlyNothingVals Then
          If arr(I, J) = Nothing Then arr(I, J) = val
        Else
          arr(I, J) = val
        End If
      Next J
    Next I

    Return arr
  End Function

  Shared Function ExcelOpen(ByVal fname As String, Optional ByVal newFile As Boolean = False, Optional ByVal waitForClose As Boolean = False) As Integer
    'purpose:	Bring the workbook window to the front or open it in Excel

    If Not windowUtils.windowToFront(getFileNameOrPath(fname)) Then
      ' Only names with a space that are not already quoted get wrapped.
      If fname.Contains(" ") And Not fname.StartsWith("""") Then fname = wrap(fname)

      If newFile Then
        If MsgBox("Delete " & fname, MsgBoxStyle.YesNo) = MsgBoxResult.Yes AndAlso File.Exists(stripQuote(fname)) Then
          Try
            File.Delete(stripQuote(fname))
          Catch ex As Exception
            MsgBox(ex.Message)
          End Try
        End If
      ElseIf AnalyseForm.ExcelProg <> "NONE" Then
        Shell(AnalyseForm.ExcelProg & " " & fname, AppWinStyle.NormalFocus)
      End If
    End If

  End Function

  Shared Function findExcel() As String
    'purpose:	Find Excel.exe in the Microsoft Office folders, else return NONE

    If Directory.Exists("c:\program files (x86)\Microsoft Office") Then
      Dim officeDir As New DirectoryInfo("c:\program files (x86)\Microsoft Office")
      Dim excelFiles() As FileInfo = officeDir.GetFiles("Excel.exe", SearchOption.AllDirectories)
      If excelFiles.Length <> 0 Then Return excelFiles.First.FullName
    End If

    If Directory.Exists("c:\program files\Microsoft Office") Then
      Dim officeDir64 As New DirectoryInfo("c:\program files\Microsoft Office")
      Dim excelFiles64() As FileInfo = officeDir64.GetFiles("Excel.exe", SearchOption.AllDirectories)
      If excelFiles64.Length <> 0 Then Return excelFiles64.First.FullName
    End If

    Return "NONE"
  End Function

  Shared Function stripQuote(ByVal s1 As String) As String
    'purpose:	Remove surrounding double or single quotes

    If Left(s1, 1) = """" And Right(s1, 1) = """" Then s1 = s1.TrimStart(""""c).TrimEnd(""""c)
    ' Runs after the double-quote pass, so 'x' inside double quotes loses both layers. TrimStart
    ' and TrimEnd remove every repeated quote at the ends, not just one.
    If Left(s1, 1) = "'" And Right(s1, 1) = "'" Then s1 = s1.TrimStart("'"c).TrimEnd("'"c)

    Return s1
  End Function

  Shared Function wrap(ByVal s1 As String, Optional ByVal addcomma As Boolean = False,
                       Optional ByVal WrapAtCommas As Boolean = False, Optional ByVal trailChar As String = ",") As String
    'purpose:	Wrap the string in double quotes, doubling any embedded quotes

    If s1 Is Nothing Then s1 = ""

    If InStr(s1, """") = 0 Then
      s1 = """" & s1 & """"
    Else
      ' An already quoted string is unwrapped first so it is not wrapped twice; embedded quotes
      ' are then doubled: a"b becomes "a""b".
      If s1.IndexOf(""""c) = 0 And s1.LastIndexOf(""""c) = s1.Length - 1 Then
        s1 = s1.TrimStart(""""c).TrimEnd(""""c)
      End If
      s1 = s1.Replace("""", """""")
      s1 = """" & s1 & """"
    End If

    If WrapAtCommas Then s1 = s1.Replace(",", """,""")

    ' trailChar goes after the closing quote.
    If addcomma Then s1 &= trailChar

    Return s1
  End Function

  Shared Function openFileInDefApp(ByVal fname As String, Optional ByVal wait As Boolean = False, Optional ByVal myReadOnly As Boolean = False) As Object
    'purpose:	Open the file in the application associated with it

    If Not File.Exists(fname) Then
      fname = stripQuote(fname)
      If Not File.Exists(fname) Then
        fname = wrap(fname)
        If Not File.Exists(fname) Then
          MsgBox("File " & fname & "does not exist")
          ' Returns Nothing when no form of the name exists.
          Exit Function
        End If
      End If
    End If

    Using proc As New Process
    proc.StartInfo.FileName = fname
    proc.Start()

    windowUtils.windowToFront(getFileNameOrPath(fname))

    If wait Then
      Dim tries As Integer = 0
      While proc Is Nothing AndAlso tries < 20
        Threading.Thread.Sleep(1000)
        tries += 1
      End While
      Try
        ' If proc has no associated process, as when the file is handed to an application already
        ' running, WaitForExit throws and waiting falls back to the window title.
        proc.WaitForExit()
      Catch ex As Exception
        windowUtils.waitForWindowtoClose(getFileNameOrPath(fname))
      End Try
    End If
    End Using

  End Function

  Shared Function getFileVersion(ByVal filepath As String) As String
    If File.Exists(filepath) Then Return FileVersionInfo.GetVersionInfo(filepath).ProductVersion
    Return "No such file"
  End Function

  Shared Function addSlashtoFolder(ByVal folder As String) As String
    ' An empty string passes unchanged, since both sides are -1.
    If folder.LastIndexOf("\").Equals(folder.Length - 1) Then Return folder
    Return folder & "\"
  End Function

  Shared Function getFileNameOrPath(ByVal str As String, Optional ByVal ReturnPath As Boolean = False,
                                    Optional ByVal trimFileSuffix As Boolean = False) As String
    'purpose:	Return the file name, or the folder (with trailing slash) if ReturnPath

    If str Is Nothing Or str = "" Then Return ""

    Dim loc As Integer

    If trimFileSuffix Then
      ' The cut is at the last "." anywhere, so "C:\a.b\file" becomes "C:\a", not a name without a
      ' suffix.
      Dim dotLoc As Integer = InStrRev(str, ".")
      If dotLoc > 0 Then str = Left(str, dotLoc - 1)
    End If

    loc = Math.Max(InStrRev(str, "\"), InStrRev(str, "/"))
    ' Without a backslash or slash the whole string comes back, even when ReturnPath is True.
    If loc = 0 Then Return str

    ' The folder keeps its trailing backslash: "C:\x\y.txt" gives "C:\x\".
    If ReturnPath Then Return Left(str, loc)

    Return Right(str, str.Length - loc)
  End Function

  Shared Function ArExplorer(ByVal filepath As String) As Boolean
    'purpose:	Open Explorer in the folder filepath

    If filepath.Contains(":") AndAlso filepath.Contains("\\") Then filepath = filepath.Replace("\\", "\")

    If Not Directory.Exists(filepath) Then
      Clipboard.SetText(filepath)

      If Microsoft.VisualBasic.MsgBoxResult.Yes = _
         MsgBox("Unable to find folder: " & vbCrLf & filepath & vbCrLf & vbCrLf & "Open deepest found folder?" &
                vbCrLf & vbCrLf & "Note: Path has been copied to clipboard.",
                MsgBoxStyle.YesNoCancel) Then

        Dim loc As Integer = filepath.LastIndexOf("\")
        Dim subFilePath = filepath
        Do Until loc = -1
          ' Walks up one segment per pass until a folder exists, then opens it by a recursive
          ' call.
          subFilePath = subFilePath.Substring(0, loc).TrimEnd("\"c)
          If Directory.Exists(subFilePath) Then
            ArExplorer(subFilePath)
            ' False is returned even when a parent folder was opened; any answer but Yes also
            ' gives False.
            Return False
          End If
          loc = subFilePath.LastIndexOf("\")
        Loop

        MsgBox("Unable to find any of this folder path.")
        Return False
      End If
    Else
      Return (Shell("explorer " & filepath, AppWinStyle.NormalFocus) <> 0)
    End If

  End Function

End Class
