' Shared helpers that move table data between ListView and DataGridView controls, two-dimensional
' string arrays and delimited strings, plus small string and array utilities. It also shows modal
' dialogs for messages and tables, and reads and writes log and text files. errorLog and
' textFileReadLines report through writelog, which by default writes to "revit.log" in
' command.arLogfolder, as do the text readers. Both advancedErrorlogbox overloads set shared
' fields on dataviewGridForm before showing it and read its shared returnValue afterwards, so
' those values carry over between calls. Most failures show a message box or return False or
' Nothing instead of throwing.
Imports System.IO

Partial Public Class Utils

    ''' <summary>
    ''' Column 0 of each array row becomes the item text with image index 0, and the remaining
    ''' columns become subitems. Blank columns are added until the view has one column per array
    ''' column. Any exception while building a row is swallowed, so that row is skipped and the loop
    ''' goes on. The function always returns True.
    ''' </summary>
    Public Shared Function ListViewStuffer(ByVal impList(,) As String, ByRef lView As ListView, Optional ByVal NoClear As Boolean = False, Optional ByVal fit As Boolean = False) As Boolean

        If NoClear = False Then lView.Items.Clear()
        For i = 0 To impList.GetUpperBound(0)

            Try
                Dim listitem As New ListViewItem(impList(i, 0), 0)
                While impList.GetUpperBound(1) + 1 > lView.Columns.Count
                    lView.Columns.Add("")
                End While
                For fieldnum = 1 To impList.GetUpperBound(1)
                    listitem.SubItems.Add(impList(i, fieldnum))
                Next
                lView.Items.AddRange(New ListViewItem() {listitem})
            Catch ex As Exception
            End Try
        Next
        ' Each column is auto-sized to its content. The widths are then summed, the list gets that
        ' total plus 50 and its form gets the total plus 100, so the form grows or shrinks with
        ' the data.
        If fit Then

            For imn = 0 To lView.Columns.Count - 1
                lView.Columns(imn).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
            Next
            Dim wid As Integer = 0
            For cn = 0 To lView.Columns.Count - 1
                wid = wid + lView.Columns(cn).Width
            Next
            lView.Width = wid + 50
            lView.FindForm.Width = wid + 100

        End If
        Return True
    End Function
    ''' <summary>
    ''' Blank or whitespace entries are dropped. A non-blank entry that does not end in "&gt;" is
    ''' joined by a CR to the entry two places ahead, and the one between them is skipped. For
    ''' example, {"a ", "", " b", "c&gt;"} becomes {"a" &amp; Cr &amp; "b", "c&gt;"}. If nothing
    ''' remains, ReDim Preserve with -1 gives an empty array, not Nothing.
    ''' </summary>
    Public Shared Function remBlanks(ByVal vals() As String) As String()
        Dim retu(vals.GetUpperBound(0)) As String
        Dim cn As Integer = 0
        For i = 0 To vals.GetUpperBound(0)
            If Not String.IsNullOrWhiteSpace(vals(i)) Then
                If vals(i).LastIndexOf(">") <> vals(i).Length - 1 AndAlso i + 2 <= vals.GetUpperBound(0) Then 'if not ending a paragraph
                    retu(cn) = vals(i).Trim & ControlChars.Cr & vals(i + 2).Trim
                    ' Changing the loop variable here, together with the loop's own step, moves i
                    ' three places, past both entries that were used.
                    i = i + 2
                Else
                    retu(cn) = vals(i).Trim
                End If
                cn = cn + 1
            End If
        Next
        ReDim Preserve retu(cn - 1)
        Return retu
    End Function
    ''' <summary>
    ''' Each row's fields are joined by fieldSplitChar, and each row ends with rowSpitChar, the last
    ''' row included. An empty list returns "". Every field is passed to wrap with a comma as its
    ''' last argument, whatever fieldSplitChar is. The loop uses each item's own subitem count, so
    ''' rows may have different numbers of fields.
    ''' </summary>
    Public Shared Function ListViewtoString(ByRef lView As ListView, Optional ByVal wrapStr As Boolean = True, Optional ByVal rowSpitChar As String = vbCrLf, Optional ByVal fieldSplitChar As String = ",") As String

        Dim cn As Integer = lView.Items.Count
        If cn = 0 Then Return ("")
        Dim cl As Integer = lView.Items(0).SubItems.Count

        Dim str As String = ""
        Dim ret As String
        Dim fld As String = ""
        For i = 0 To cn - 1
            str = ""
            fld = ""
            For c = 0 To lView.Items(i).SubItems.Count - 1
                fld = lView.Items(i).SubItems(c).Text
                If wrapStr Then fld = wrap(fld, False, False, ",")
                If c <> lView.Items(i).SubItems.Count - 1 Then fld = fld & fieldSplitChar
                str = str & fld
            Next
            ret = ret & str & rowSpitChar
        Next
        Return ret
    End Function
    ''' <summary>
    ''' This works the same way as ListViewtoString, except that any image column gives the text
    ''' "Icon" in place of its value. Cell values are converted to String on assignment. When
    ''' onlySelectedItems is True, only the rows in SelectedRows are written, in that collection's
    ''' order.
    ''' </summary>
    Public Shared Function dataGridViewtoString(ByRef dgView As DataGridView, Optional ByVal wrapStr As Boolean = True, Optional ByVal rowSplitChar As String = vbCrLf, Optional ByVal fieldSplitChar As String = ",", Optional ByVal onlySelectedItems As Boolean = False) As String

        Dim cn As Long = dgView.Rows.Count
        If cn = 0 Then Return ("")
        Dim cl As Integer = dgView.ColumnCount

        Dim str As String = ""
        Dim ret As String
        Dim fld As String = ""
        If Not onlySelectedItems Then
            For i = 0 To cn - 1
                str = ""
                fld = ""
                For c = 0 To cl - 1
                    If dgView.Columns(c).GetType IsNot GetType(DataGridViewImageColumn) Then
                        fld = dgView.Rows(i).Cells(c).Value
                    Else
                        fld = "Icon"
                    End If
                    If wrapStr Then fld = wrap(fld, False, False, ",")
                    If c <> cl - 1 Then fld = fld & fieldSplitChar
                    str = str & fld
                Next
                ret = ret & str & rowSplitChar
            Next

        Else
            For i = 0 To dgView.SelectedRows.Count - 1
                str = ""
                fld = ""
                For c = 0 To cl - 1
                    If dgView.Columns(c).GetType IsNot GetType(DataGridViewImageColumn) Then
                        fld = dgView.SelectedRows(i).Cells(c).Value
                    Else
                        fld = "Icon"
                    End If
                    If wrapStr Then fld = wrap(fld, False, False, ",")
                    If c <> cl - 1 Then fld = fld & fieldSplitChar
                    str = str & fld
                Next
                ret = ret & str & rowSplitChar
            Next

        End If
        Return ret
    End Function
    ''' <summary>
    ''' Unlike ListViewtoString, an empty list returns Nothing rather than "".
    ''' </summary>
    Public Shared Function ListViewtoStringArray(ByRef lView As ListView) As String(,)

        Dim cn As Integer = lView.Items.Count
        If cn = 0 Then Return (Nothing)
        Dim cl As Integer = lView.Items(0).SubItems.Count

        ' Bounds are inclusive, so each is the item or subitem count less one. Reads past a row's
        ' last subitem throw and are caught, leaving "" there. Each row is cut to the first
        ' item's subitem count.
        Dim str(CInt(cn) - 1, cl - 1) As String
        For i = 0 To cn - 1
            For c = 0 To cl - 1

                Try
                    str(i, c) = lView.Items(i).SubItems(c).Text
                Catch ex As Exception
                    str(i, c) = ""
                End Try
            Next
        Next
        Return str
    End Function
    ''' <summary>
    ''' Here cn holds the upper bound rather than the count, so an empty grid returns Nothing. Null
    ''' cell values and cells that throw both become "".
    ''' </summary>
    Public Shared Function dataGridViewtoStringArray(ByRef dGrid As DataGridView, Optional ByVal onlySelected As Boolean = False) As String(,)
        Dim cn As Long = dGrid.Rows.Count - 1
        If cn < 0 Then Return (Nothing)
        If Not onlySelected Then
            Dim cl As Integer = dGrid.Columns.Count - 1

            Dim str(cn, cl) As String
            Dim txt As String
            For i = 0 To cn
                For c = 0 To cl
                    Try
                        txt = dGrid.Rows(i).Cells(c).Value
                        If txt Is Nothing Then txt = ""
                        str(i, c) = txt
                    Catch ex As Exception
                        str(i, c) = ""
                    End Try
                Next
            Next
            Return str
        Else
            ' The all-rows branch has already checked cn. If rows exist but none are selected, cn
            ' becomes -1 and the result is an array with no rows, not Nothing.
            Dim cl As Integer = dGrid.Columns.Count - 1
            cn = dGrid.SelectedRows.Count - 1
            Dim str(cn, cl) As String
            Dim txt As String
            For i = 0 To cn
                For c = 0 To cl
                    Try
                        txt = dGrid.SelectedRows(i).Cells(c).Value
                        If txt Is Nothing Then txt = ""
                        str(i, c) = txt
                    Catch ex As Exception
                        str(i, c) = ""
                    End Try
                Next
            Next
            Return str
        End If

    End Function
    ''' <summary>
    ''' Only column 0 of each item is used. For example, items " a" and "b " give "a,b,".
    ''' </summary>
    Public Shared Function ListViewtoStringSingle(ByRef lView As ListView) As String

        Dim cn As Integer = lView.Items.Count
        If cn = 0 Then Return ""
        ' Each item's text is trimmed and followed by a comma, the last one included.
        Dim cl As Integer = lView.Items(0).SubItems.Count

        Dim str As String
        For i = 0 To cn - 1
            str = str & lView.Items(i).Text.Trim & ","

        Next
        Return str
    End Function
    ''' <summary>
    ''' When allVals is False, the result holds each matching pair, so {"a","a"} against {"a"} gives
    ''' {"a","a"}. If one input is Nothing, the other is returned whole. When allVals is True, the
    ''' result is the union without duplicates, with ps1's order first. With no matches, the result
    ''' is an empty array.
    ''' </summary>
    Public Shared Function commonStringVals(ByVal ps1() As String, ByVal ps2() As String, Optional ByVal allVals As Boolean = False) As String()
        ' this is simply a brute force
        Dim str() As String
        Dim cn As Integer = 0
        If allVals = False Then ' only common
            If ps1 Is Nothing Then
                If ps2 Is Nothing Then
                    Return Nothing
                Else
                    Return ps2
                End If
            ElseIf ps2 Is Nothing Then
                Return ps1
            Else
                ' The array is sized for the largest possible number of matching pairs. The unused
                ' slots are cut off by the ReDim Preserve at the end.
                ReDim str(ps1.Count * ps2.Count - 1)
            End If

            For Each i As String In ps1
                For Each j As String In ps2
                    If i = j Then
                        str(cn) = i
                        cn = cn + 1
                    End If
                Next
            Next
        Else ' all values
            cn = 0
            If ps1 Is Nothing And ps2 Is Nothing Then Return Nothing
            If ps1 Is Nothing And Not ps2 Is Nothing Then
                ReDim str(ps2.Count - 1)
            ElseIf Not ps1 Is Nothing And ps2 Is Nothing Then
                ReDim str(ps1.Count - 1)
            Else
                ReDim str(ps1.Count + ps2.Count - 1)
            End If

            If Not ps1 Is Nothing Then
                For Each i As String In ps1
                    ' The Contains check scans the whole buffer, including unfilled slots that
                    ' hold Nothing, so a Nothing input value is never added.
                    If Not str.Contains(i) Then
                        str(cn) = i
                        cn = cn + 1
                    End If
                Next
            End If
            If Not ps2 Is Nothing Then
                For Each j As String In ps2
                    If Not str.Contains(j) Then
                        str(cn) = j
                        cn = cn + 1
                    End If
                Next
            End If
        End If

        ReDim Preserve str(cn - 1)
        Return str
    End Function
    ''' <summary>
    ''' Start is 1-based. The scan returns the first run of digits, and a "." counts only after a
    ''' digit has been seen, because And binds tighter than Or. For example, "ab12.5cd" gives
    ''' "12.5", and ".5" gives "5". The result is Nothing for an empty string or when no digit is
    ''' found.
    ''' </summary>
    Public Shared Function findFirstNum(ByVal str As String, Optional ByVal Start As Long = 1) As String

        Dim retln As Long = -1
        Dim enln As Long = 0
        Dim digitSeen As Boolean = False
        If str.Length < 1 Then
            Return Nothing
        End If
        For i = Start - 1 To Len(str) - 1

            If str.Chars(i) Like "#" Or str.Chars(i) = "." And digitSeen Then
                If digitSeen = False Then
                    digitSeen = True
                    retln = i
                    enln = i
                End If
                enln = i
            Else
                If digitSeen Then Exit For
            End If
        Next
        If retln >= 0 Then
            Return str.Substring(retln, enln - retln + 1)
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Returns False with a message only when the count is over max and either aLevel exceeds
    ''' authlevel or authlevel equals 10. For example, max 5 with cnt 5 always passes, while cnt 6
    ''' is checked against the levels.
    ''' </summary>
    Public Shared Function authCounter(ByVal aLevel As Integer, ByVal max As Integer, ByVal cnt As Integer) As Boolean
        If (aLevel > authlevel Or authlevel = 10) AndAlso cnt > max Then
            MsgBox("You are only authorised to process " & max.ToString & " items. For added functionality please upgrade your license.")
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Line breaks are encoded as the literal text "vbCrLf", and commas as "vbComma" when asked;
    ''' swapBack reverses this. Because arrays are reference types, the caller's array is changed in
    ''' place as well as being returned.
    ''' </summary>
    Public Shared Function swapVBItems(ByVal arr(,) As String, Optional ByVal swapBack As Boolean = False, Optional ByVal commasAsWell As Boolean = False) As String(,)
        If Not swapBack Then
            For x = 0 To arr.GetUpperBound(0)
                For y = 0 To arr.GetUpperBound(1)
                    If arr(x, y) IsNot Nothing Then
                        arr(x, y) = arr(x, y).Replace(ControlChars.CrLf, "vbCrLf")
                        If commasAsWell Then arr(x, y) = arr(x, y).Replace(",", "vbComma")
                    End If
                Next
            Next
        Else
            For x = 0 To arr.GetUpperBound(0)
                For y = 0 To arr.GetUpperBound(1)
                    If arr(x, y) IsNot Nothing Then
                        arr(x, y) = arr(x, y).Replace("vbCrLf", ControlChars.CrLf)
                        If commasAsWell Then arr(x, y) = arr(x, y).Replace("vbComma", ",")
                    End If
                Next
            Next
        End If
        Return arr
    End Function
    ''' <summary>
    ''' This is the one-dimensional form of the same encoding. Nothing entries are skipped, and the
    ''' caller's array is also changed in place.
    ''' </summary>
    Public Shared Function swapVBItems(ByVal arr() As String, Optional ByVal swapBack As Boolean = False, Optional ByVal commasAsWell As Boolean = False) As String()
        If Not swapBack Then
            For x = 0 To arr.GetUpperBound(0)

                If arr(x) IsNot Nothing Then
                    arr(x) = arr(x).Replace(ControlChars.CrLf, "vbCrLf")
                    If commasAsWell Then arr(x) = arr(x).Replace(",", "vbComma")
                End If

            Next
        Else
            For x = 0 To arr.GetUpperBound(0)
                If arr(x) IsNot Nothing Then
                    arr(x) = arr(x).Replace("vbCrLf", ControlChars.CrLf)
                    If commasAsWell Then arr(x) = arr(x).Replace("vbComma", ",")
                End If
            Next
        End If
        Return arr
    End Function
    ''' <summary>
    ''' Strings are immutable, so only the returned value carries the change. Passing Nothing throws
    ''' at Replace.
    ''' </summary>
    Public Shared Function swapVBItems(ByVal arr As String, Optional ByVal swapBack As Boolean = False, Optional ByVal commasAsWell As Boolean = False) As String
        If Not swapBack Then

            arr = arr.Replace(ControlChars.CrLf, "vbCrLf")
            If commasAsWell Then arr = arr.Replace(",", "vbComma")

        Else
            arr = arr.Replace("vbCrLf", ControlChars.CrLf)
            If commasAsWell Then arr = arr.Replace("vbComma", ",")

        End If
        Return arr
    End Function
    ''' <summary>
    ''' Blank text returns True without logging or showing anything. Otherwise the title and text
    ''' are logged first, and the modal form is then shown with timer passed to its constructor. The
    ''' result is True only if the dialog closes with OK. The form is disposed once its result has
    ''' been read.
    ''' </summary>
    Public Shared Function errorLog(ByVal text As String, Optional ByVal Title As String = "Error Log", Optional ByVal errorToLog As Boolean = True, Optional ByVal prompt As Boolean = False, Optional ByVal timer As Integer = 0) As Boolean
        If Not String.IsNullOrWhiteSpace(text) Then
            If errorToLog Then writelog(Title & ControlChars.CrLf & text)
            Dim eForm As New ErrorLogForm(timer)
            eForm.TextBox1.Text = text
            eForm.Text = Title
            eForm.TextBox1.Select(0, 0)
            If prompt Then eForm.cmdOK.Text = "OK"
            Dim res As DialogResult = eForm.ShowDialog
            eForm.Dispose()
            If res = DialogResult.OK Then Return True Else Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Blank data returns DialogResult.OK, boxed as Object. The return type is Object because the
    ''' result is either the DialogResult or, when returnSelection is set and the form stored a
    ''' value, that shared returnValue.
    ''' </summary>
    Public Shared Function advancedErrorlogbox(ByVal dataString As String, ByVal titleText As String, Optional ByVal cmdButton As String = "Apply", Optional ByVal fieldSplitChar As String = ",", Optional ByVal rowSplitChar As String = ControlChars.Cr, Optional ByVal header As String = Nothing, Optional ByVal returnSelection As Boolean = False, Optional ByVal helpReference As String = Nothing, Optional ByVal hideId As Boolean = False, Optional ByVal widthMultiplier As Double = 1) As Object
        If String.IsNullOrWhiteSpace(dataString) Then Return DialogResult.OK
        Dim data(,) As String = stringToArray(dataString, False, rowSplitChar, fieldSplitChar, -1, -1, False)

        Dim eForm As New dataviewGridForm
        If helpReference IsNot Nothing Then
            eForm.HelpProvider1.SetHelpKeyword(eForm, helpReference)
        End If
        ' These are shared fields on the form class, not on this instance, so they must be set
        ' before ShowDialog and they stay set for later callers.
        dataviewGridForm.fieldsplitchar = fieldSplitChar
        dataviewGridForm.rowsplitchar = rowSplitChar
        eForm.Text = titleText
        eForm.cmdOK.Text = cmdButton
        eForm.Width = eForm.Width * widthMultiplier

        Dim heads() As String
        If header IsNot Nothing Then
            ' CChar keeps only the first character of fieldSplitChar, so a multi-character
            ' separator splits the header on its first character alone.
            heads = header.Split(CChar(fieldSplitChar))
        Else
            ' Without a header, the values of the first data row are used as column headings.
            ReDim heads(data.GetUpperBound(1))
            For i = 0 To heads.GetUpperBound(0)
                heads(i) = data(0, i)
            Next
        End If
        eForm.dataGridView.DataSource = arrayToDataTable(data, heads)

        If hideId Then
            For i = 0 To eForm.dataGridView.ColumnCount - 1
                ' This check is case-sensitive, and it hides any column whose heading merely
                ' contains "ID".
                If eForm.dataGridView.Columns(i).HeaderText.Contains("ID") Then
                    eForm.dataGridView.Columns(i).Visible = False
                End If
            Next
        End If
        For i = 0 To eForm.dataGridView.Columns.Count - 1
            eForm.dataGridView.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            eForm.dataGridView.Columns(i).DefaultCellStyle.WrapMode = DataGridViewTriState.True

        Next

        Dim ret As DialogResult = eForm.ShowDialog
        If returnSelection And dataviewGridForm.returnValue <> Nothing Then
            Return dataviewGridForm.returnValue
        Else
            Return ret
        End If

    End Function
    ''' <summary>
    ''' This takes an array that has already been parsed. When asArray is True, columns and rows are
    ''' added directly rather than bound through a DataTable. widthMultiplier is an Integer here, so
    ''' the form can only be widened by whole multiples.
    ''' </summary>
    Public Shared Function advancedErrorlogbox(ByVal data(,) As String, ByVal titleText As String, Optional ByVal cmdButton As String = "Apply", Optional ByVal fieldSplitChar As String = ",", Optional ByVal header As String = Nothing, Optional ByVal returnSelection As Boolean = False, Optional ByVal widthMultiplier As Integer = 1, Optional ByVal rowsplitchar As String = vbCrLf, Optional ByVal asArray As Boolean = False, Optional ByVal helpReference As String = Nothing) As Object
        Dim eForm As New dataviewGridForm
        If helpReference IsNot Nothing Then
            eForm.HelpProvider1.SetHelpKeyword(eForm, helpReference)
        End If
        dataviewGridForm.fieldsplitchar = fieldSplitChar
        dataviewGridForm.rowsplitchar = rowsplitchar
        eForm.Width = eForm.Width * widthMultiplier
        eForm.Text = titleText
        eForm.cmdOK.Text = cmdButton

        Dim heads() As String
        If header IsNot Nothing Then
            heads = header.Split(CChar(fieldSplitChar))
        Else
            ReDim heads(data.GetUpperBound(1))
            For i = 0 To heads.GetUpperBound(0)
                heads(i) = data(0, i)
            Next
        End If
        If asArray Then
            For i = 0 To heads.GetUpperBound(0)
                eForm.dataGridView.Columns.Add(heads(i), heads(i))
            Next
            For r = 0 To data.GetUpperBound(0)
                ' Each row is sized to the grid's column count. Data columns beyond that count are
                ' dropped, and missing ones stay Nothing.
                Dim row(eForm.dataGridView.Columns.Count - 1) As Object
                For c = 0 To Math.Min(row.GetUpperBound(0), data.GetUpperBound(1))
                    row(c) = data(r, c)
                Next
                eForm.dataGridView.Rows.Add(row)
            Next
        Else
            eForm.dataGridView.DataSource = arrayToDataTable(data, heads)
        End If
        For i = 0 To eForm.dataGridView.Columns.Count - 1
            eForm.dataGridView.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            eForm.dataGridView.Columns(i).DefaultCellStyle.WrapMode = DataGridViewTriState.True
            ' Text in an "Option Color" column is parsed with ":" as the separator, and the result
            ' sets each cell's background.
            If eForm.dataGridView.Columns(i).HeaderText = "Option Color" Then
                For j = 0 To eForm.dataGridView.RowCount - 1
                    Dim coL As System.Drawing.Color = string2drawingColor(CStr(eForm.dataGridView(i, j).Value), ":")
                    eForm.dataGridView(i, j).Style.BackColor = coL
                Next
            End If
        Next

        Dim ret As DialogResult = eForm.ShowDialog
        If returnSelection And dataviewGridForm.returnValue <> Nothing Then
            Return dataviewGridForm.returnValue
        Else
            Return ret
        End If

    End Function
    ''' <summary>
    ''' Returns the text from 1-based position lCharsAtStart onwards. For example, "abcdef" with 3
    ''' gives Right(s, 4), which is "cdef".
    ''' </summary>
    Public Shared Function trimRold(ByVal s1 As String, ByVal lCharsAtStart As Integer) As String
        Dim sLen As Integer
        sLen = Len((s1))
        trimRold = Right(s1, sLen - lCharsAtStart + 1)
    End Function
    ''' <summary>
    ''' Every message is written on a new line because a CrLf is put in front of it. A missing file
    ''' is created only if its folder exists; otherwise the user is told and False is returned.
    ''' </summary>
    Public Shared Function writelog(ByVal mess As String, Optional ByVal logfile As String = "", Optional ByVal overwrite As Boolean = False, Optional ByVal promptToOverwrite As Boolean = False, Optional ByVal noMaxFileSize As Boolean = False, Optional ByVal silent As Boolean = False) As Boolean
        If logfile = "" Then
            logfile = command.arLogfolder & "revit.log"
        End If
        Dim ctext As String
        Dim retu As Boolean = True
        Dim info As FileInfo
        mess = ControlChars.CrLf & mess
        If Not System.IO.File.Exists(logfile) Then
            ctext = getFileNameOrPath(logfile, True, False)
            If System.IO.Directory.Exists(ctext) Then
                System.IO.File.AppendAllText(logfile, mess)
                retu = True
            Else
                MsgBox("Folder and " & ctext & " does not exist.")
                retu = False
            End If
        Else

            If Not overwrite Then

                info = My.Computer.FileSystem.GetFileInfo(logfile)
                ' Unless noMaxFileSize is set, a log over 1,000,000 bytes is replaced by just this
                ' message rather than appended to.
                If noMaxFileSize = False And info.Length > 1000000 Then
                    Try
                        System.IO.File.WriteAllText(logfile, mess)
                        retu = True
                    Catch ex As Exception
                        MsgBox("Unable to overwrite " & logfile & ". Close it and try again if you have it open.")
                        retu = False
                    End Try
                Else
                    Try
                        System.IO.File.AppendAllText(logfile, mess)
                        retu = True
                    Catch ex As Exception
                        MsgBox("Unable to append text to " & logfile & ". Close it and try again if you have it open.")
                        retu = False
                    End Try
                End If
            Else
                ' If the user answers No, the file is left as it is and False is returned.
                If promptToOverwrite Then
                    If MsgBox("File " & logfile & " exists. Overwrite?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        System.IO.File.WriteAllText(logfile, mess)
                        retu = True
                    Else
                        MsgBox("Unable to overwrite " & logfile & ". Close it and try again if you have it open.")
                        retu = False
                    End If
                Else
                    Try
                        System.IO.File.WriteAllText(logfile, mess)
                        retu = True
                    Catch ex As Exception
                        MsgBox("Unable to overwrite " & logfile & ". Close it and try again if you have it open.")
                        retu = False
                    End Try
                End If
            End If
        End If
        Return retu
    End Function
    ''' <summary>
    ''' Returns Nothing when the file is missing, after writing a console line. A read failure shows
    ''' a message and also ends with Nothing, since no value is assigned.
    ''' </summary>
    Public Shared Function textFileRead(ByVal file_Name As String) As String

        If file_Name = "" Then
            file_Name = command.arLogfolder & "revit.log"
        End If


        If Not System.IO.File.Exists(file_Name) Then
            System.Console.WriteLine("{0} does not exist.", file_Name)
            Return Nothing
        Else
            Try
                Return System.IO.File.ReadAllText(file_Name)
            Catch ex As Exception
                MsgBox("Failed reading file " & file_Name & ControlChars.CrLf & ex.Message)
            End Try
        End If

    End Function
    ''' <summary>
    ''' A read failure is written to the log with its stack trace and the function returns Nothing.
    ''' An empty name reads the default log.
    ''' </summary>
    Public Shared Function textFileReadLines(ByVal file_Name As String) As String()
        If file_Name = "" Then
            file_Name = command.arLogfolder & "revit.log"

        End If


        If Not System.IO.File.Exists(file_Name) Then
            System.Console.WriteLine("{0} does not exist.", file_Name)
            Return Nothing
        Else
            Try
                Return System.IO.File.ReadAllLines(file_Name)
            Catch ex As Exception
                writelog("Failed reading file " & file_Name & ControlChars.CrLf & ex.Message & ex.StackTrace)
            End Try
        End If
    End Function
    ''' <summary>
    ''' With backup set, an existing file is renamed to the same name with ".bak" in place of its
    ''' last extension, and any older ".bak" is deleted first. The name must contain a dot for this
    ''' step. Because the backup runs first, noDuplicates then finds no file and the text is always
    ''' written.
    ''' </summary>
    Public Shared Function textFileWrite(ByVal file_Name As String, ByVal str As String, Optional ByVal append As Boolean = False, Optional ByVal noDuplicates As Boolean = False, Optional ByVal backup As Boolean = False, Optional ByVal unicode As Boolean = False) As Boolean
        If backup Then
            If System.IO.File.Exists(file_Name) Then
                Dim ret As String = file_Name.Substring(0, file_Name.LastIndexOf(".")) & ".bak"

                If System.IO.File.Exists(ret) Then
                    System.IO.File.Delete(ret)
                End If
                System.IO.File.Move(file_Name, ret)
            End If

        End If

        ' If the existing text already contains str anywhere, nothing is written and the call
        ' still counts as success.
        If noDuplicates AndAlso System.IO.File.Exists(file_Name) Then
            If System.IO.File.ReadAllText(file_Name).Contains(str) Then Return True
        End If
        Try
            If append = False Then
                If unicode Then
                    System.IO.File.WriteAllText(file_Name, str, System.Text.Encoding.Unicode)
                Else
                    System.IO.File.WriteAllText(file_Name, str)
                End If
            Else
                If unicode Then
                    System.IO.File.AppendAllText(file_Name, str, System.Text.Encoding.Unicode)
                Else
                    System.IO.File.AppendAllText(file_Name, str)
                End If
            End If
            Return True
        Catch ex As Exception
            MsgBox("Failed writing string to file " & file_Name & ControlChars.CrLf & ex.Message & ex.StackTrace)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' With noDuplicates, each existing line marks at most one equal new line as "Null", and newlen
    ''' drops by one for each mark. For example, an existing {"a","b"} and new {"b","c"} leave
    ''' newlen 0 and write only {"c"}. A new line whose text is "Null" is treated the same way as a
    ''' marked one.
    ''' </summary>
    Public Shared Function textFileWrite(ByVal file_Name As String, ByVal str() As String, Optional ByVal append As Boolean = False, Optional ByVal noDuplicates As Boolean = False, Optional ByVal backup As Boolean = False, Optional ByVal unicode As Boolean = False) As Boolean
        If backup Then
            If System.IO.File.Exists(file_Name) Then
                Dim ret As String = file_Name.Substring(0, file_Name.LastIndexOf(".")) & ".bak"

                If System.IO.File.Exists(ret) Then
                    System.IO.File.Delete(ret)
                End If
                System.IO.File.Move(file_Name, ret)
            End If

        End If
        Dim newlen As Integer = str.GetUpperBound(0)
        If noDuplicates And System.IO.File.Exists(file_Name) Then
            Dim exist() As String = System.IO.File.ReadAllLines(file_Name)
            For i = 0 To exist.GetUpperBound(0)
                Dim found As Boolean = False
                For j = 0 To str.GetUpperBound(0)
                    If str(j) = exist(i) Then
                        str(j) = "Null"
                        found = True
                        Exit For
                    End If


                Next
                If found Then
                    newlen = newlen - 1
                End If
            Next


        End If
        ' A value below zero means every new line already exists, so nothing is written.
        If newlen < 0 Then Return True
        Try
            ' The whole file is overwritten only when nothing was dropped. Once any line has been
            ' removed, the remaining lines are appended even if append is False.
            If append = False AndAlso newlen = str.GetUpperBound(0) Then
                If unicode Then
                    System.IO.File.WriteAllLines(file_Name, str, System.Text.Encoding.Unicode)
                Else
                    System.IO.File.WriteAllLines(file_Name, str)
                End If
            Else
                ' The array is sized to the lines that remain. pn fills it in the original order
                ' of str.
                Dim newar(newlen) As String
                Dim pn As Integer = 0
                For i = 0 To str.GetUpperBound(0)
                    If str(i) <> "Null" Then
                        newar(pn) = str(i)
                        pn = pn + 1
                    End If

                Next
                If unicode Then
                    System.IO.File.AppendAllLines(file_Name, newar, System.Text.Encoding.Unicode)
                Else
                    System.IO.File.AppendAllLines(file_Name, newar)
                End If
            End If

            Return True
        Catch ex As Exception
            MsgBox("Failed writing string() to file " & file_Name & ControlChars.CrLf & ex.Message & ex.StackTrace)
            Return False
        End Try
    End Function

End Class
