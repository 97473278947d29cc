''' <summary>
''' Provides shared Windows Forms helpers: converting between delimited text and one- or
''' two-dimensional string arrays, quoting CSV fields, appending to a log file, and filling
''' DataGridViews from arrays and reading them back as text or arrays. getsetForm saves a form's
''' state as one string through formUtils.getSetStrVar and later restores it. It builds that string
''' with getsetFormLocationAndSize (size, position and optional per-control geometry) and
''' getControlValues (control contents). Those two call getControl, lvGetColumnOrder,
''' lvSetColumnOrder, stringToArrayNoTrim, dataGridViewtoString and checkSetListItem. The saved
''' string nests separators so they do not collide: "#" splits geometry from values, "{" and "}"
''' frame fields and controls, "@" marks per-control extras, and "[" and "]" are used inside list
''' views and grids. Restoring only works for controls that exist on the form with the same names as
''' when the string was saved. The only shared state is debugAR.
''' </summary>
Public Class formControls

    ''' <summary>
    ''' When True, dataGridViewStuffer passes each exception it catches to writelog, along with its
    ''' column indexes and the whole input array; otherwise those errors are dropped silently.
    ''' </summary>
    Public Shared debugAR As Boolean = False

    ''' <summary>
    ''' Joins a 2-D array row by row: fields are separated by joinfieldChar and every kept row,
    ''' including the last, is followed by joinLineChar. For example {{" a","b"},{"",""}} with the
    ''' defaults gives "a,b" &amp; vbCrLf &amp; "," &amp; vbCrLf; with ignoreBlankLines it gives
    ''' only "a,b" &amp; vbCrLf.
    ''' </summary>
    Public Shared Function arrayToString(ByVal str(,) As String, Optional joinLineChar As String = vbCrLf, Optional joinfieldChar As String = ",", Optional ignoreBlankLines As Boolean = False, Optional dontTrimBlanks As Boolean = False) As String
        If str Is Nothing Then
            arrayToString = Nothing
            Exit Function
        End If
        arrayToString = ""
        For rowi As Int32 = str.GetLowerBound(0) To str.GetUpperBound(0)
            Dim lineString As String = ""
            For coli As Int32 = str.GetLowerBound(1) To str.GetUpperBound(1)
                ' Null or empty cells add no text, but the separator is still appended below, so
                ' column positions survive a round trip through stringToArray.
                If Not String.IsNullOrEmpty(str(rowi, coli)) Then
                    If dontTrimBlanks Then
                        lineString &= str(rowi, coli)
                    Else
                        lineString &= str(rowi, coli).Trim
                    End If
                End If
                If coli < str.GetUpperBound(1) Then lineString &= joinfieldChar
            Next
            ' A row counts as blank when nothing is left after all field separators are removed,
            ' so a row made only of empty cells is dropped when ignoreBlankLines is set.
            If String.IsNullOrEmpty(lineString.Replace(joinfieldChar, "")) And ignoreBlankLines Then
                'do nothing
            Else
                arrayToString &= lineString & joinLineChar
            End If
        Next
    End Function

    ''' <summary>
    ''' Joins a 1-D array, skipping Nothing entries entirely, so they leave no empty slot in the
    ''' output.
    ''' </summary>
    Public Shared Function arrayToString(ByVal str() As String, Optional ByVal splitChar As String = vbCrLf, Optional ByVal notrim As Boolean = False) As String
        If str Is Nothing Then Return Nothing
        arrayToString = ""
        For i As Int32 = str.GetLowerBound(0) To str.GetUpperBound(0)
            If str(i) IsNot Nothing Then
                If notrim Then
                    arrayToString &= str(i) & splitChar
                Else
                    arrayToString &= str(i).Trim & splitChar
                End If
            End If
        Next
        ' Only the first character of splitChar is trimmed from the end, and every trailing copy
        ' of it is removed. With "," the input {"a"," b",Nothing} gives "a,b,", which becomes
        ' "a,b". With the default vbCrLf that first character is the carriage return.
        arrayToString = arrayToString.TrimEnd(CChar(splitChar))
    End Function

    ''' <summary>
    ''' Quotes one value as a CSV field, doubling any embedded quotes. Nothing is treated as "" and
    ''' becomes a pair of quotes. For example, He said "hi" becomes "He said ""hi""".
    ''' </summary>
    Public Shared Function wrap(s1 As String, Optional addcomma As Boolean = False, Optional WrapAtCommas As Boolean = False, Optional trailChar As String = ",") As String
        If s1 Is Nothing Then s1 = ""

        If InStr(s1, Chr(34)) = 0 Then  'No quotes in field, just wrap and go
            s1 = Chr(34) & s1 & Chr(34)

        Else        'Quotes in field, so lets do it right

            ' A value that already starts and ends with a quote has those outer quotes removed
            ' first, so "x" stays "x" instead of being wrapped twice. TrimStart and TrimEnd remove
            ' every leading and trailing quote, not just one.
            If s1.IndexOf(Chr(34)) = 0 And s1.LastIndexOf(Chr(34)) = s1.Length - 1 Then  'field is already wrapped
                'strip off the end quotes first
                s1 = s1.TrimStart(Chr(34)).TrimEnd(Chr(34))
            End If
            'double all quotes in field
            s1 = s1.Replace(Chr(34), Chr(34) & Chr(34))

            'wrap whole thing up in outer quotes
            s1 = Chr(34) & s1 & Chr(34)
        End If

        ' Turns one quoted value into several quoted fields, so a,b becomes "a","b" instead of
        ' "a,b".
        If WrapAtCommas Then s1 = s1.Replace(",", Chr(34) & "," & Chr(34))

        ' trailChar is only added when addcomma is set. dataGridViewtoString never uses this and
        ' adds its own separators instead.
        If addcomma Then s1 &= trailChar

        Return s1
    End Function

    ''' <summary>
    ''' Parses text into a 2-D array the same way as stringToArray but keeps all whitespace.
    ''' getControlValues relies on this so restored TextBox text keeps its leading and trailing
    ''' spaces.
    ''' </summary>
    Public Shared Function stringToArrayNoTrim(ByVal str As String, Optional dropFirstVal As Boolean = False, Optional ByVal splitLineChar As String = vbCrLf, Optional ByVal fieldSplitChar As String = ",", Optional ByVal nRows As Int32 = -1, Optional ByVal nCols As Int32 = -1) As String(,)
        'same as stringToArray except string is not trimmed
        If str Is Nothing Then Return Nothing
        ' CChar keeps only the first character of each separator. So the default vbCrLf splits on
        ' the carriage return, and each later line keeps a leading line feed, which is not trimmed
        ' here.
        Dim Lines() As String = str.Split(CChar(splitLineChar))
        Dim maxrow As Int64 = Lines.GetUpperBound(0)
        ' Text that ends with the line separator leaves an empty last piece; it is not counted as
        ' a row. Because of this, an empty input string gives an array with no rows.
        If Lines(Lines.GetUpperBound(0)).Length = 0 Then
            maxrow -= 1
        End If
        Dim maxcol As Int64
        ' The column upper bound is the widest line's field count minus one. Shorter lines leave
        ' their extra cells as set by formUtils.initArray.
        For i As Int32 = 0 To maxrow
            Dim vals() As String = Lines(i).Split(CChar(fieldSplitChar))
            If vals.GetUpperBound(0) > maxcol Then maxcol = vals.GetUpperBound(0)
        Next

        ' dropFirstVal discards each line's first field, so the array is one column narrower and
        ' every field shifts left by one.
        If dropFirstVal Then maxcol -= 1
        Dim x As Int64 = maxrow
        ' nRows and nCols are upper bounds, not counts, and they can only enlarge the array.
        ' Asking for fewer rows or columns than the text holds has no effect.
        If nRows <> -1 And nRows > x Then x = nRows
        Dim y As Int64 = maxcol
        If nCols <> -1 And nCols > y Then y = nCols

        Dim arr(x, y) As String : formUtils.initArray(arr, "", False)
        ' When nRows is larger than the number of lines, reading Lines(w) throws for the extra
        ' rows. That is caught, and those rows keep their initial values.
        For w As Int32 = 0 To x
            Try
                Dim vals2() As String = Lines(w).Split(CChar(fieldSplitChar))

                ' With dropFirstVal the last index c + 1 runs past the end of the line. That one
                ' assignment fails and is skipped, so every remaining field still lands in the
                ' right cell.
                If dropFirstVal Then
                    For c As Int32 = 0 To vals2.GetUpperBound(0)
                        Try
                            arr(w, c) = vals2(c + 1)
                        Catch ex As Exception
                        End Try
                    Next
                Else
                    For c As Int32 = 0 To vals2.GetUpperBound(0)
                        Try
                            arr(w, c) = vals2(c)
                        Catch ex As Exception
                        End Try
                    Next
                End If
            Catch ex As Exception
            End Try
        Next
        Return arr
    End Function

    ''' <summary>
    ''' Parses "r:g:b" into an opaque colour; "255:0:0" gives red. There must be at least three
    ''' numeric parts, and any parts after the third are ignored.
    ''' </summary>
    Public Shared Function string2drawingColor(str As String, Optional sep As String = ":") As Drawing.Color
        ' Nothing returned from a function typed as Color yields the default structure,
        ' Color.Empty, so a blank input gives an empty colour rather than Nothing.
        If String.IsNullOrWhiteSpace(str) Then Return Nothing
        Dim dat() As String = str.Split(CChar(sep))
        Return Color.FromArgb(255, CInt(dat(0)), CInt(dat(1)), CInt(dat(2)))

    End Function

    ''' <summary>
    ''' Splits on the first character of splitChar and trims each piece. With the default vbCrLf,
    ''' the trim also removes the line feed that follows each carriage return. str must not be
    ''' Nothing.
    ''' </summary>
    Public Shared Function stringToSingleArray(str As String, Optional splitChar As String = vbCrLf) As String()
        Dim strarr() As String = str.Split(CChar(splitChar))
        For i As Int32 = 0 To strarr.GetUpperBound(0)
            strarr(i) = strarr(i).Trim
        Next

        Return strarr
    End Function

    ''' <summary>
    ''' Parses text into a 2-D array: lines on the first character of splitLineChar and fields on
    ''' the first character of fieldSplitChar, trimming lines and fields. For "a, b" &amp; vbCrLf
    ''' &amp; "c" &amp; vbCrLf the result is a 2×2 array: ("a","b") and ("c", initial value).
    ''' </summary>
    Public Shared Function stringToArray(ByVal str As String, Optional ByVal dropFirstVal As Boolean = False, Optional ByVal splitLineChar As String = vbCrLf, Optional ByVal fieldSplitChar As String = ",", Optional ByVal nRows As Int32 = -1, Optional ByVal nCols As Int32 = -1) As String(,)
        If str Is Nothing Then Return Nothing
        Dim Lines() As String = str.Split(CChar(splitLineChar))
        Dim maxrow As Int64 = Lines.GetUpperBound(0)
        ' A last line of only whitespace is dropped too, not just an empty one, because the line
        ' is trimmed before its length is checked.
        If Lines(Lines.GetUpperBound(0)).Trim.Length = 0 Then
            maxrow -= 1
        End If
        Dim maxcol As Int64
        For i As Int32 = 0 To maxrow
            ' Trimming each line first also strips the line feed left behind by splitting vbCrLf
            ' on its first character.
            Dim vals() As String = Lines(i).Trim.Split(CChar(fieldSplitChar))
            If vals.GetUpperBound(0) > maxcol Then maxcol = vals.GetUpperBound(0)
        Next

        If dropFirstVal Then maxcol -= 1
        Dim x As Int64 = maxrow
        If nRows <> -1 And nRows > x Then x = nRows
        Dim y As Int64 = maxcol
        If nCols <> -1 And nCols > y Then y = nCols

        Dim arr(x, y) As String : formUtils.initArray(arr, "", False)
        For w As Int32 = 0 To x
            Try
                Dim vals2() As String = Lines(w).Trim.Split(CChar(fieldSplitChar))

                If dropFirstVal Then
                    For c As Int32 = 0 To vals2.GetUpperBound(0)
                        Try
                            arr(w, c) = vals2(c + 1).Trim
                        Catch ex As Exception
                        End Try
                    Next
                Else
                    For c As Int32 = 0 To vals2.GetUpperBound(0)
                        Try
                            arr(w, c) = vals2(c).Trim
                        Catch ex As Exception
                        End Try
                    Next
                End If
            Catch ex As Exception
            End Try
        Next
        Return arr
    End Function

    ''' <summary>
    ''' Example: "C:\logs\run.txt" gives "run.txt"; with ReturnPath "C:\logs\", trailing backslash
    ''' included; with trimFileSuffix "run". A name with no backslash or slash is returned whole.
    ''' </summary>
    Public Shared Function getFileNameOrPath(ByVal str As String, Optional ByVal ReturnPath As Boolean = False, Optional trimFileSuffix As Boolean = False) As String
        ' An empty name returns "" rather than Nothing, so callers can concatenate the result
        ' directly.
        If str Is Nothing Or str = "" Then Return ""
        Dim index As Int32

        ' The extension is cut at the last dot before the folder separator is looked for, so both
        ' the name and the path are computed from the shortened string.
        If trimFileSuffix Then
            Dim ind As Int32 = InStrRev(str, ".")
            str = Left(str, ind - 1)
        End If
        ' InStrRev is 1-based and returns 0 when the character is missing. Taking the larger of
        ' the two positions finds the last separator whether it is a backslash or a forward slash.
        index = Math.Max(InStrRev(str, "\"), InStrRev(str, "/"))
        If index = 0 Then
            Return str
        ElseIf ReturnPath Then
            Return Left(str, index)
        Else
            Return Right(str, str.Length - index)
        End If
    End Function

    ''' <summary>
    ''' Writes mess to logfile and returns True on success. On failure it returns False after
    ''' showing a message box. Appending is the default; overwrite replaces the content, optionally
    ''' after asking the user. An existing log over 1,000,000 bytes is replaced instead of extended
    ''' unless noMaxFileSize is set.
    ''' </summary>
    Public Shared Function writelog(ByVal mess As String, Optional logfile As String = "", Optional overwrite As Boolean = False, Optional promptToOverwrite As Boolean = False, Optional noMaxFileSize As Boolean = False, Optional silent As Boolean = False) As Boolean
        writelog = True
        ' When appending to an existing file, a line break goes in front of the message so each
        ' entry starts on its own line. Overwrites and new files get no leading break.
        If Not overwrite Then
            If IO.File.Exists(logfile) Then mess = vbCrLf & mess
        End If

        ' A new file is only created when its folder already exists. A bare name with no separator
        ' makes path equal to the name itself, so the folder check fails and nothing is written.
        If Not IO.File.Exists(logfile) Then
            Dim path As String = getFileNameOrPath(logfile, True)
            If IO.Directory.Exists(path) Then
                IO.File.AppendAllText(logfile, mess)
                writelog = True
            Else
                MsgBox("Folder and " & path & " does not exist.")
                writelog = False
            End If
        Else

            If Not overwrite Then
                Dim fInfo As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(logfile)

                ' Once the log passes about 1 MB, the file is restarted with just this message,
                ' which still carries the leading line break added above.
                If Not noMaxFileSize And fInfo.Length > 1000000 Then 'start a new log file if this one > 1 MB
                    Try
                        IO.File.WriteAllText(logfile, mess)
                        writelog = True
                    Catch ex As Exception
                        MsgBox("Unable to overwrite " & logfile & ". Close it and try again if you have it open.")
                        writelog = False
                    End Try
                Else
                    Try
                        IO.File.AppendAllText(logfile, mess)
                        writelog = True
                    Catch ex As Exception
                        MsgBox("Unable to append text to " & logfile & ". Close it and try again if you have it open.")
                        writelog = False
                    End Try
                End If
            ElseIf Not promptToOverwrite Then
                ' overwrite without a prompt replaces the whole file with the message.
                Try
                    IO.File.WriteAllText(logfile, mess)
                    writelog = True
                Catch ex As Exception
                    MsgBox("Unable to overwrite " & logfile & ". Close it and try again if you have it open.")
                    writelog = False
                End Try
            Else
                ' With promptToOverwrite the user must answer Yes. Answering No returns False
                ' after a second message box.
                If MsgBox("File " & logfile & " exists. Overwrite?", vbYesNo) = MsgBoxResult.Yes Then
                    IO.File.WriteAllText(logfile, mess)
                    writelog = True
                Else
                    MsgBox("Unable to overwrite " & logfile & ". Close it and try again if you have it open.")
                    writelog = False
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Searches a control collection for a control with this exact name, using depth-first search,
    ''' and returns the first match or Nothing. Types are compared exactly, so derived types go to
    ''' Case Else and their children are not searched.
    ''' </summary>
    Public Shared Function getControl(ByVal cName As String, ByVal f As Control.ControlCollection) As Control
        For Each c As Control In f
            Select Case c.GetType
                ' A GroupBox is only searched inside; its own name is never matched, so a GroupBox
                ' cannot be found by name this way.
                Case GetType(GroupBox)
                    Dim ctrl As Control = getControl(cName, c.Controls)
                    If ctrl IsNot Nothing Then Return ctrl
                ' Each tab page's controls are searched before the TabControl's own name is
                ' compared. TabPages themselves are not name-checked.
                Case GetType(TabControl)
                    For Each t As TabPage In CType(c, TabControl).TabPages
                        Dim ctrl As Control = getControl(cName, t.Controls)
                        If ctrl IsNot Nothing Then Return ctrl
                    Next
                    If c.Name = cName Then Return c

                ' Panels and every other container end up here, so only their own name is matched
                ' and their children are not searched.
                Case Else
                    If c.Name = cName Then Return c
            End Select

        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Looks only at the form's top-level controls, unlike the ControlCollection overload, which
    ''' also searches group boxes and tab pages.
    ''' </summary>
    Public Shared Function getControl(ByVal cName As String, ByVal f As Form) As Control
        For Each c As Control In f.Controls
            If c.Name = cName Then Return c
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Records each column as "index[displayIndex[width[name]". For example, two columns give
    ''' "0[1[80[colA]1[0[120[colB]". "[" and "]" are used so the text can sit inside the
    ''' "{"-separated strings of getsetFormLocationAndSize without being split.
    ''' </summary>
    Public Shared Function lvGetColumnOrder(lv As ListView, Optional rowsplit As Char = "]"c, Optional fieldsplit As Char = "["c) As String
        lvGetColumnOrder = ""
        For i As Int32 = 0 To lv.Columns.Count - 1
            lvGetColumnOrder &= i & fieldsplit & lv.Columns.Item(i).DisplayIndex & fieldsplit & lv.Columns.Item(i).Width & fieldsplit & lv.Columns.Item(i).Name & rowsplit
        Next
    End Function
    ''' <summary>
    ''' Applies a string made by lvGetColumnOrder. Each parsed row names the original column index
    ''' it belongs to, so rows are matched to columns by saved index rather than by position.
    ''' </summary>
    Public Shared Function lvSetColumnOrder(ByRef dgv As ListView, ByVal order As String, Optional rowsplit As Char = "]"c, Optional fieldsplit As Char = "["c)
        If Not String.IsNullOrWhiteSpace(order) Then
            ' The trailing "]" leaves an empty last piece, which stringToArray drops, so the row
            ' count matches the saved column count.
            Dim arr(,) As String = stringToArray(order, , rowsplit, fieldsplit)
            For i As Int32 = 0 To dgv.Columns.Count - 1
                ' If the list view now has more columns than were saved, the extra columns keep
                ' their current settings.
                If i > arr.GetUpperBound(0) Then Exit For
                If String.IsNullOrWhiteSpace(arr(i, 0)) Then Continue For
                ' The saved index in field 0 picks the column. DisplayIndex, width and name are
                ' then restored from fields 1 to 3.
                Dim c = dgv.Columns.Item(CInt(arr(i, 0)))
                If c IsNot Nothing Then
                    c.DisplayIndex = CInt(arr(i, 1))
                    c.Width = CInt(arr(i, 2))
                    c.Name = arr(i, 3)
                End If
            Next
        End If
    End Function

    Public Shared Function listdgvheadertext(dgv As DataGridView) As String
        For Each col As DataGridViewColumn In dgv.Columns

        Next
    End Function

    ''' <summary>
    ''' Chooses how much getsetForm saves and restores. resizeFormOnly covers the form's size and
    ''' position. resizeFormAndControls adds each top-level control's size and position in both
    ''' directions. resizeAndLoadData saves that geometry plus control values, but on restore
    ''' applies the form geometry and the control values, not the per-control geometry.
    ''' </summary>
    Public Enum setFormLocationType
        resizeFormOnly = 1
        resizeFormAndControls = 2
        resizeAndLoadData = 3
    End Enum

    ''' <summary>
    ''' With mode True, saves the form's state under the key form.Name &amp; formSuffix in the
    ''' "Forms" group through formUtils.getSetStrVar. With mode False, reads that entry back and
    ''' applies it. The saved text is the geometry string, "#", then control values when
    ''' locationOnly is resizeAndLoadData.
    ''' </summary>
    Public Shared Function getsetForm(ByRef form As Form, ByVal mode As Boolean, _
                                      Optional locationOnly As setFormLocationType = setFormLocationType.resizeFormOnly, _
                                      Optional setData As Boolean = True, Optional selectDataGridRowsOnly As Boolean = False, _
                                      Optional projSpecific As Boolean = False, Optional formSuffix As String = "", _
                                      Optional fillLists As Boolean = False, Optional mustContainControl As String = Nothing)

        If mode Then
            Dim str As String = ""
            str &= getsetFormLocationAndSize(form, , locationOnly) & "#"

            ' The value 3 is resizeAndLoadData. fillLists is passed as getListVals, which decides
            ' whether combo box cells inside grids are saved with their whole item list.
            If locationOnly = 3 Then str &= getControlValues(form.Controls, , , , , fillLists)
            ' The "#" is appended even when no control values follow, so a restore can rely on a
            ' second part existing after the split.
            formUtils.getSetStrVar("Forms", str, form.Name & formSuffix, mode, "")
        Else
            Dim str As String = ""
            Dim projSpecifData As Boolean = False
            formUtils.getSetStrVar("Forms", str, form.Name & formSuffix, mode, "")

            ' mustContainControl lets a caller skip the restore when the saved text does not
            ' mention that substring, such as a control name added in a later layout.
            If mustContainControl Is Nothing OrElse str.Contains(mustContainControl) Then
                If projSpecific Then
                    Dim str2 As String = ""
                    formUtils.getSetStrVar("Forms", str2, form.Name & formSuffix & "-Project", mode, "")
                End If

                If Not String.IsNullOrWhiteSpace(str) Then
                    ' data(0) is passed back to getsetFormLocationAndSize. data(1) goes to
                    ' getControlValues, which finds each named control anywhere under the form, so
                    ' restored values reach controls inside group boxes and tab pages.
                    Dim data() As String = str.Split(CChar("#"))
                    'data(0) has form size and location
                    'data(1) has all kinds of control data, if datatype 3 was selected (works for labels, textboxes, checkboxes, gridviews, timeboxes, comboboxes, listboxes, webbrowser with a url, numericupdown, etc)
                    getsetFormLocationAndSize(form, data(0), locationOnly)
                    If setData And projSpecifData Then setData = False
                    If locationOnly = 3 Then getControlValues(form.Controls, data(1), setData, selectDataGridRowsOnly, True, True)
                End If


            End If
        End If

    End Function

    ''' <summary>
    ''' With setstr empty, returns "width{height{x{y" plus, for control modes, "{name{w{h{x{y" for
    ''' each top-level control. With a string, applies it. For example,
    ''' "800{600{10{20{btnOK{75{23{5{5" restores an 800×600 form at (10,20) and btnOK at 75×23,
    ''' position (5,5).
    ''' </summary>
    Public Shared Function getsetFormLocationAndSize(ByRef form As Form, Optional setstr As String = Nothing, _
                                                     Optional allControls As setFormLocationType = setFormLocationType.resizeFormOnly) As String

        ' In Visual Basic, comparing a string with Nothing using = also matches "", so an empty
        ' string selects save mode just like Nothing does.
        If setstr = Nothing Then
            Dim str As String = ""

            If allControls = setFormLocationType.resizeFormAndControls OrElse allControls = setFormLocationType.resizeAndLoadData Then
                For Each c As Control In form.Controls
                    ' Each control adds exactly five "{"-separated fields, which the restore loop
                    ' below reads in steps of five.
                    str &= "{" & c.Name & "{" & c.Width & "{" & c.Height & "{" & c.Location.X & "{" & c.Location.Y
                    Select Case c.GetType
                        Case GetType(ListView)
                            ' Extras go after "@" on the Y field, so they do not add to the five
                            ' fields. ListView column order uses "[" and "]" so it is not split on
                            ' "{".
                            str &= "@" & lvGetColumnOrder(CType(c, ListView))
                        ' Tab page and group box children are written as their own five-field
                        ' groups after the parent. On restore they are looked up among the form's
                        ' top-level controls only.
                        Case GetType(TabControl)
                            str &= "@" & CType(c, TabControl).SelectedIndex.ToString
                            For Each cc As Control In c.Controls
                                str &= "{" & cc.Name & "{" & cc.Width & "{" & cc.Height & "{" & cc.Location.X & "{" & cc.Location.Y
                            Next
                        Case GetType(GroupBox)
                            For Each cc As Control In c.Controls
                                str &= "{" & cc.Name & "{" & cc.Width & "{" & cc.Height & "{" & cc.Location.X & "{" & cc.Location.Y
                            Next
                    End Select
                Next
            End If
            Return form.Width & "{" & form.Height & "{" & form.Location.X & "{" & form.Location.Y & str
        Else
            Dim screenArray() As Screen = Screen.AllScreens
            Dim data() As String = setstr.Split(CChar("{"))

            ' Fixed dialogs without a maximize box keep their designed size; every other form
            ' takes the saved width and height.
            If form.MaximizeBox OrElse form.FormBorderStyle <> FormBorderStyle.FixedDialog Then
                form.Width = CInt(data(0)) : form.Height = CInt(data(1))
            End If
            form.StartPosition = FormStartPosition.Manual
            ' An X coordinate beyond the primary screen's width means the form was last on another
            ' monitor. That position is only used when more than one screen is attached; otherwise
            ' the form keeps its current location.
            If CInt(data(2)) > screenArray(0).Bounds.Width Then
                If screenArray.Count > 1 Then
                    form.Location = New Point(CInt(data(2)), CInt(data(3)))
                End If
            Else
                form.Location = New Point(CInt(data(2)), CInt(data(3)))
            End If

            ' Working areas exclude the taskbar. If the restored bounds touch none of them, the
            ' form is moved to (100,100) so it cannot end up off-screen.
            If Not IsVisibleOnAnyScreen(form.Bounds) Then
                form.Location = New Point(100, 100)
            End If

            ' Per-control geometry is only applied in resizeFormAndControls mode. Groups start at
            ' index 4, straight after the form's four values.
            If data.GetUpperBound(0) > 3 And allControls = setFormLocationType.resizeFormAndControls Then
                For i As Int32 = 4 To data.GetUpperBound(0) Step 5
                    ' Saved names with no matching top-level control, including children of tab
                    ' pages and group boxes, are skipped.
                    Dim c As Control = getControl(data(i), form)
                    If c IsNot Nothing Then
                        c.Width = CInt(data(i + 1)) : c.Height = CInt(data(i + 2))
                        Dim pos() As String = Nothing
                        ' The Y field may carry "@extra". The extra is split off before the
                        ' coordinate is parsed, so CInt sees only the number.
                        If data(i + 4).Contains("@") Then
                            pos = data(i + 4).Split(CChar("@"))
                            data(i + 4) = pos(0)
                        End If
                        Dim newloc As Point = New Point(CInt(data(i + 3)), CInt(data(i + 4)))
                        c.Location = newloc

                        If pos IsNot Nothing Then
                            ' Exactly one "@" gives two parts. The second is either a ListView
                            ' column-order string or a TabControl's selected index.
                            If pos.GetUpperBound(0).Equals(1) Then 'listview index stuff
                                Select Case c.GetType
                                    Case GetType(ListView)
                                        lvSetColumnOrder(CType(c, ListView), pos(1))
                                    Case GetType(TabControl)
                                        CType(c, TabControl).SelectedIndex = CInt(pos(1))
                                End Select
                            End If
                        End If
                    End If
                Next
            End If
        End If
    End Function

    ''' <summary>
    ''' Any overlap counts, so a form with even one pixel inside some screen's working area is
    ''' treated as visible.
    ''' </summary>
    Public Shared Function IsVisibleOnAnyScreen(ByVal rect As Rectangle) As Boolean
        For Each scr As Screen In Screen.AllScreens
            If scr.WorkingArea.IntersectsWith(rect) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' With setStr empty, returns "name{value}" for each supported control, searching into group
    ''' boxes and tab pages. With a string, finds each named control and restores it. List controls
    ''' are saved as "name{text{item{item}"; CheckedListBox adds each item's check state after it.
    ''' </summary>
    Public Shared Function getControlValues(ByVal cc As Control.ControlCollection, Optional ByVal setStr As String = Nothing, Optional ByVal setData As Boolean = True, Optional selectDataGridRowsOnly As Boolean = False, Optional ByVal setVis As Boolean = True, Optional ByVal getListVals As Boolean = True) As String
        If setStr = Nothing Then
            getControlValues = ""
            For Each c As Control In cc

                Select Case c.GetType

                    ' The selected tab index is saved as its own record. Each page's controls are
                    ' then added by recursive calls, which run in save mode because setStr is
                    ' omitted.
                    Case GetType(TabControl)
                        getControlValues &= c.Name & "{" & CType(c, TabControl).SelectedIndex & "}"
                        For Each t As TabPage In CType(c, TabControl).TabPages
                            getControlValues &= getControlValues(t.Controls, , True, , True, True)
                        Next
                    Case GetType(GroupBox)
                        getControlValues &= getControlValues(c.Controls, , True, , True, True)
                    Case GetType(RadioButton)
                        getControlValues &= c.Name & "{" & CType(c, RadioButton).Checked.ToString & "}"

                    Case GetType(TextBox)
                        getControlValues &= c.Name & "{" & CType(c, TextBox).Text & "}"
                    Case GetType(CheckBox)
                        getControlValues &= c.Name & "{" & CType(c, CheckBox).Checked.ToString & "}"
                    ' Items are cast to String in the For Each, so the saved record expects a list
                    ' of string items.
                    Case GetType(ListBox)
                        Dim lb As ListBox = CType(c, ListBox)
                        getControlValues &= c.Name & "{" & lb.Text
                        For Each s As String In lb.Items
                            getControlValues &= "{" & s
                        Next
                        getControlValues &= "}"
                    Case GetType(CheckedListBox)
                        Dim lb As CheckedListBox = CType(c, CheckedListBox)
                        getControlValues &= c.Name & "{" & lb.Text
                        For i As Int32 = 0 To CType(c, CheckedListBox).Items.Count - 1
                            ' GetItemCheckState is written as its number (0 unchecked, 1 checked,
                            ' 2 indeterminate), which the restore reads back with CInt.
                            getControlValues &= "{" & CType(c, CheckedListBox).Items(i) & "{" & CType(c, CheckedListBox).GetItemCheckState(i)
                        Next

                        getControlValues &= "}"
                    Case GetType(ComboBox)
                        Dim cb As ComboBox = CType(c, ComboBox)
                        getControlValues &= c.Name & "{" & cb.Text
                        For Each s As String In cb.Items
                            getControlValues &= "{" & s
                        Next
                        getControlValues &= "}"
                    ' Grid text uses "]" between rows and "[" between fields so it nests inside
                    ' this record without clashing with "{" and "}".
                    Case GetType(DataGridView)
                        getControlValues &= c.Name & "{" & dataGridViewtoString(CType(c, DataGridView), False, "]", "[", False, getListVals) & "}"
                End Select

            Next
        Else
            ' "}" ends each record and "{" separates its fields. NoTrim keeps TextBox spaces, and
            ' the empty piece after the final "}" is dropped as a blank last line.
            Dim data(,) As String = stringToArrayNoTrim(setStr, , "}", "{")
            ' This is the column upper bound of the whole padded array, so the checks below
            ' compare against the widest record, not against record i.
            Dim lastrowIndex As Int32 = data.GetUpperBound(1)

            For i As Int32 = 0 To data.GetUpperBound(0)
                ' The recursive getControl finds a named control inside group boxes and tab pages
                ' as well as at the top level.
                Dim c As Control = getControl(data(i, 0), cc)
                If c IsNot Nothing Then
                    If selectDataGridRowsOnly Then
                        If c.GetType = GetType(DataGridView) AndAlso lastrowIndex >= 1 Then
                            Dim vals(,) As String = stringToArray(data(i, 1), , "]", "[")
                            Dim lastcol As Int32 = data.GetUpperBound(1)
                        End If
                    Else

                        Select Case c.GetType


                            Case GetType(TabControl)
                                Try
                                    ' A saved index outside the current number of pages throws.
                                    ' That is ignored and the current tab is kept.
                                    If lastrowIndex >= 1 Then CType(c, TabControl).SelectedIndex = CInt(data(i, 1))
                                Catch ex As Exception
                                End Try
                            Case GetType(RadioButton)
                                ' CBool reads the "True" or "False" text written by
                                ' Checked.ToString during save.
                                If lastrowIndex >= 1 Then CType(c, RadioButton).Checked = CBool(data(i, 1))
                            Case GetType(TextBox)
                                If lastrowIndex >= 1 Then CType(c, TextBox).Text = data(i, 1)
                            Case GetType(CheckBox)
                                If lastrowIndex >= 1 Then CType(c, CheckBox).Checked = CBool(data(i, 1))
                            Case GetType(ListBox)
                                ' List contents are only restored when setData is set. Blank
                                ' fields are dropped, which also removes the padding from shorter
                                ' records.
                                If setData Then
                                    Dim lb As ListBox = CType(c, ListBox) : Dim vals As New List(Of String)
                                    If lastrowIndex >= 2 Then
                                        For j As Int32 = 2 To data.GetUpperBound(1)
                                            If Not String.IsNullOrWhiteSpace(data(i, j)) Then vals.Add(data(i, j))
                                        Next
                                    End If
                                    If lastrowIndex >= 1 Then formControls.checkSetListItem(lb, data(i, 1), vals.ToArray)
                                End If
                            Case GetType(CheckedListBox)
                                If setData Then
                                    Dim lb As CheckedListBox = CType(c, CheckedListBox) : Dim vals As New List(Of String) : Dim chks As New List(Of Int32)
                                    If lastrowIndex >= 2 Then
                                        ' Fields from index 2 come in item and check-state pairs,
                                        ' so the loop steps by two and reads each state from the
                                        ' following field.
                                        For j As Int32 = 2 To data.GetUpperBound(1) Step 2
                                            If Not String.IsNullOrWhiteSpace(data(i, j)) Then vals.Add(data(i, j)) : chks.Add(CInt(data(i, j + 1)))
                                        Next
                                    End If
                                    If lastrowIndex >= 1 Then formControls.checkSetListItem(lb, data(i, 1), vals.ToArray, chks.ToArray)
                                End If
                            Case GetType(ComboBox)
                                If setData Then
                                    Dim cb As ComboBox = CType(c, ComboBox) : Dim vals As New List(Of String)

                                    If lastrowIndex >= 2 Then
                                        For j As Int32 = 2 To data.GetUpperBound(1)

                                            If Not String.IsNullOrWhiteSpace(data(i, j)) Then vals.Add(data(i, j))
                                        Next
                                    End If
                                    ' The saved text is selected only when it is one of the items;
                                    ' otherwise checkSetListItem falls back to the first item.
                                    If lastrowIndex >= 1 Then formControls.checkSetListItem(cb, data(i, 1), vals.ToArray)
                                End If
                            Case GetType(DataGridView)
                                If lastrowIndex >= 1 Then
                                    Dim vals(,) As String = stringToArray(data(i, 1), , "]", "[")
                                    If lastrowIndex >= 2 Then
                                        Try
                                            If IsNumeric(data(1, 0)) Then
                                                Try
                                                    Dim x As Int32 = CInt(data(1, 0))

                                                    If data(1, 1).ToLower = "true" Or data(1, 1).ToLower = "false" Then
                                                    End If
                                                Catch ex As Exception

                                                End Try

                                            End If
                                            ' The grid's existing rows are given wrapping cells.
                                            ' Any column headed "Option Color" has each cell's
                                            ' "r:g:b" text turned into that cell's background
                                            ' colour.
                                            Dim dgv As DataGridView = TryCast(c, DataGridView)
                                            If dgv IsNot Nothing Then
                                                For col As Int32 = 0 To dgv.Columns.Count - 1
                                                    dgv.Columns(col).DefaultCellStyle.WrapMode = DataGridViewTriState.True
                                                    If dgv.Columns(col).HeaderText = "Option Color" Then
                                                        For row As Int32 = 0 To dgv.RowCount - 1
                                                            Dim cell As DataGridViewCell = dgv(col, row)
                                                            If cell.Value IsNot Nothing Then
                                                                Dim clr As Color = string2drawingColor(CStr(cell.Value), ":")
                                                                dgv(col, row).Style.BackColor = clr
                                                            End If
                                                        Next
                                                    End If
                                                Next
                                            End If
                                        Catch ex As Exception

                                        End Try
                                    End If

                                End If

                        End Select
                    End If
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' Collects leaf nodes under each root node of the tree; root nodes themselves are never
    ''' included. unCheckAll then clears the check box of every node returned, but only those
    ''' leaves.
    ''' </summary>
    Public Shared Function getnodes(ByVal tv As TreeView, Optional ByVal checkedOnly As Boolean = True, Optional ByVal unCheckAll As Boolean = False) As List(Of TreeNode)
        getnodes = New List(Of TreeNode)
        For Each rootN As TreeNode In tv.Nodes
            ' Roots are passed in regardless of their own check state, so a checked leaf under an
            ' unchecked root is still returned.
            For Each n As TreeNode In getnodes(rootN, checkedOnly)
                getnodes.Add(n)
            Next
        Next
        If unCheckAll Then
            For Each n As TreeNode In getnodes
                n.Checked = False
            Next
        End If

    End Function

    ''' <summary>
    ''' Returns the leaf descendants of rootNode, depth first. With checkedOnly, an unchecked node
    ''' skips its whole subtree, so checked leaves below an unchecked parent are not returned.
    ''' </summary>
    Public Shared Function getnodes(ByVal rootNode As TreeNode, Optional ByVal checkedOnly As Boolean = True) As List(Of TreeNode)
        getnodes = New List(Of TreeNode)

        For Each n As TreeNode In rootNode.Nodes
            If checkedOnly And Not n.Checked Then Continue For
            If n.Nodes.Count > 0 Then
                Dim nodes As List(Of TreeNode) = getnodes(n, checkedOnly)
                For Each tn As TreeNode In nodes
                    getnodes.Add(tn)
                Next
            Else
                getnodes.Add(n)
            End If
        Next

    End Function
    ''' <summary>
    ''' Fills a ListBox, CheckedListBox or ComboBox from vals when it is given, then selects str.
    ''' Returns True when str is one of the items. Otherwise it returns False and selects the first
    ''' item if there is one. Other control types return False.
    ''' </summary>
    Public Shared Function checkSetListItem(ByRef c As Control, str As String, Optional vals() As String = Nothing, Optional chk() As Int32 = Nothing) As Boolean
        Select Case c.GetType
            Case GetType(ListBox)
                With CType(c, ListBox)
                    If vals IsNot Nothing Then
                        .Items.Clear()
                        For Each st As String In vals
                            .Items.Add(st)
                        Next
                    End If
                    If .Items.Contains(str) Then
                        .Text = str : Return True
                    Else
                        If .Items.Count > 0 Then .Text = .Items(0).ToString
                        Return False
                    End If
                End With

            Case GetType(CheckedListBox)
                With CType(c, CheckedListBox)
                    If vals IsNot Nothing Then
                        .Items.Clear()

                        For i As Int32 = 0 To vals.GetUpperBound(0)
                            .Items.Add(vals(i))
                            ' The Int32 check state is converted to Boolean, so any nonzero value,
                            ' including 2 for indeterminate, becomes checked. chk needs at least
                            ' as many entries as vals.
                            .SetItemChecked(i, chk(i))
                        Next
                    End If
                End With

            Case GetType(ComboBox)
                With CType(c, ComboBox)
                    If vals IsNot Nothing Then
                        ' Items of a data-bound ComboBox cannot be changed, so the list is only
                        ' replaced when DataSource is Nothing; the selection step still runs.
                        If .DataSource Is Nothing Then
                            .Items.Clear()
                            For Each st As String In vals
                                .Items.Add(st)
                            Next
                        End If
                    End If
                    If .Items.Contains(str) Then
                        .Text = str : Return True
                    Else
                        If .Items.Count > 0 Then .Text = .Items(0).ToString
                        Return False
                    End If
                End With

        End Select
        ' Nothing converts to False for a Boolean function, so the CheckedListBox case and any
        ' unsupported type return False.
        Return Nothing

    End Function

    ''' <summary>
    ''' Case-insensitive check for "y", "yes", "true", "1" and "t". Anything else returns False,
    ''' including Nothing, "" and values with surrounding spaces.
    ''' </summary>
    Public Shared Function isTrue(ByVal str As String) As Boolean
        If String.IsNullOrEmpty(str) Then Return False
        Select Case str.ToLower
            Case "y", "yes", "true", "1", "t" : Return True
            Case Else : Return False
        End Select

    End Function

    ''' <summary>
    ''' Loads a 2-D string array into a grid and returns True once the rows are added. If the grid
    ''' has too few columns, it rebuilds them from headers, or from the first data row when
    ''' dataHasHeader is set. Without headers in that case it returns False.
    ''' </summary>
    Public Shared Function dataGridViewStuffer(impList(,) As String,
                                               ByRef dGrid As DataGridView,
                                               Optional ByVal NoClear As Boolean = False,
                                               Optional iconsize As Int32 = 64,
                                               Optional ByVal hideID As Boolean = False,
                                               Optional ByVal headers() As String = Nothing,
                                               Optional ByVal clearRowsIfFilled As Boolean = False,
                                               Optional ByVal clearAll As Boolean = False,
                                               Optional ByVal dataHasHeader As Boolean = False,
                                               Optional ByVal resolveColumns As Boolean = False,
                                               Optional selectString As String = Nothing) As Boolean

        ' A missing array is reported with a message box rather than an exception.
        If impList Is Nothing Then MsgBox("No list to assign to DataGridView") : Return False
        ' clearAll forces the column rebuild below, because the column count then becomes zero.
        If clearAll Then dGrid.Rows.Clear() : dGrid.Columns.Clear()

        If headers Is Nothing Then
            If dataHasHeader Then
                headers = extensionsModule.myrowtoSingleArray(impList, 0, 0, -1)
            End If
        End If
        ' Columns are rebuilt when the grid has none or has fewer than the array's width. An
        ' existing grid that is wide enough keeps its columns and cell types.
        If dGrid.Columns.Count = 0 Or dGrid.Columns.Count - 1 < impList.GetUpperBound(1) Then

            If headers Is Nothing Then
                Return False
            Else
                dGrid.Rows.Clear()
                dGrid.Columns.Clear()
                For Each col As String In headers
                    ' A header named exactly "Select" becomes a check-box column, so its cells are
                    ' Boolean and are filled through isTrue below.
                    If col = "Select" Then
                        dGrid.Columns.Add(New DataGridViewColumn() With {.HeaderText = col, .CellTemplate = New DataGridViewCheckBoxCell,
                                          .SortMode = DataGridViewColumnSortMode.Automatic, .AutoSizeMode = DataGridViewAutoSizeColumnMode.None})
                    Else
                        Dim i As Int32 = dGrid.Columns.Add(col, col)
                        dGrid.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    End If
                Next
                ' When the data is wider than the headers, extra columns take the last header plus
                ' an index. Headers {"Name","ID"} with data column upper bound 3 add "ID1" and
                ' "ID2", giving four columns.
                If impList.GetUpperBound(1) > headers.GetUpperBound(0) Then
                    Dim headerNames As List(Of String) = headers.ToList
                    For i As Int32 = headers.GetUpperBound(0) To impList.GetUpperBound(1) - 1
                        Dim colName As String = headers.Last & i.ToString
                        Dim colIndex As Int32 = dGrid.Columns.Add(colName, colName)
                        dGrid.Columns(colIndex).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                        headerNames.Add(colName)
                    Next
                    headers = headerNames.ToArray
                End If
            End If
        End If

        ' Unless NoClear is set, old rows are removed. clearRowsIfFilled does the same even with
        ' NoClear, whenever rows exist.
        If NoClear = False Then dGrid.Rows.Clear()
        If clearRowsIfFilled And dGrid.Rows.Count > 0 Then dGrid.Rows.Clear()

        ' Finds columns whose header contains "ID", which is case-sensitive. With hideID every
        ' such column is hidden and IDCol ends at the last one; otherwise the loop stops at the
        ' first.
        Dim IDCol As Int32 = -1
        For i As Int32 = 0 To dGrid.ColumnCount - 1
            Try

                If dGrid.Columns(i).HeaderText.Contains("ID") Then
                    IDCol = i
                    If hideID = True Then dGrid.Columns(i).Visible = False Else Exit For
                End If
            Catch ex As Exception
                If debugAR Then writelog(ex.Message & vbCrLf & ex.StackTrace)
                If debugAR Then writelog("Datagrid view stuffer, IDCol: " & IDCol & vbCrLf & arrayToString(impList))
            End Try

        Next

        ' The first header containing "icon", in any case, marks a column whose cells are left
        ' unfilled.
        Dim iconcol As Int32 = -1
        For i As Int32 = 0 To dGrid.ColumnCount - 1
            Try
                If dGrid.Columns(i).HeaderText.ToLower.Contains("icon") Then
                    iconcol = i
                    Exit For
                End If
            Catch ex As Exception
                If debugAR Then writelog(ex.Message & vbCrLf & ex.StackTrace)
                If debugAR Then writelog("Datagrid view stuffer, Iconcol: " & iconcol & " IDCol: " & IDCol & vbCrLf & arrayToString(impList))
            End Try

        Next

        If headers IsNot Nothing Then
            If resolveColumns Then 'dgv redundant columns are a PITA b/c when you want to get a column by name it throws an error
                Dim headerlist As New List(Of String)(headers)
                Dim redcol As New List(Of Int32)
                For Each c As System.Windows.Forms.DataGridViewColumn In dGrid.Columns
                    If Not headerlist.Contains(c.HeaderText) Then
                        redcol.Add(c.Index)
                    End If
                Next
                If redcol.Count > 0 Then
                    ' Columns are removed from the highest index down so the indexes still waiting
                    ' in redcol stay valid.
                    For i As Int32 = redcol.Count - 1 To 0 Step -1
                        dGrid.Columns.RemoveAt(redcol(i))
                    Next
                End If
            End If

        End If

        Dim rows As New List(Of DataGridViewRow)
        If impList IsNot Nothing Then
            Try

                ' Columns headed "Info" are added until every array column has a grid column, so
                ' the cell indexes below exist.
                Do While impList.GetUpperBound(1) > dGrid.ColumnCount - 1
                    dGrid.Columns.Add("col" & dGrid.ColumnCount, "Info")
                Loop

                Dim dataRow As Int32 = 0
                ' When the first row holds the headers, data starts at row 1.
                If dataHasHeader Then dataRow = 1

                For j As Int32 = dataRow To impList.GetUpperBound(0) ' go down the table
                    Dim tvr As New DataGridViewRow
                    ' CreateCells builds each row from the grid's column templates, so each cell's
                    ' type follows its column.
                    tvr.CreateCells(dGrid)

                    For i As Int32 = 0 To impList.GetUpperBound(1)
                        If i = iconcol Then Continue For
                        Try 'across the table
                            If tvr.Cells(i).ValueType.Equals(GetType(Boolean)) Then

                                If isTrue(impList(j, i)) Then tvr.Cells(i).Value = True Else tvr.Cells(i).Value = False
                            ElseIf tvr.Cells(i).GetType = GetType(DataGridViewComboBoxCell) Then
                                ' Combo box text is "value\item\item…", the format
                                ' dataGridViewtoString writes with getAllListBoxVals. For
                                ' "Red\Red\Blue", the items Red and Blue are added if missing and
                                ' the value is Red.
                                Dim items() As String = impList(j, i).Split(CChar("\"))
                                Dim cb As DataGridViewComboBoxCell = CType(tvr.Cells(i), DataGridViewComboBoxCell)
                                ' With more than one part, the value itself is not added as an
                                ' item, so it must also appear in the list part.
                                If items.GetUpperBound(0) > 0 Then
                                    For jj As Int32 = 1 To items.GetUpperBound(0)
                                        If Not cb.Items.Contains(items(jj)) Then
                                            cb.Items.Add(items(jj))
                                        End If
                                    Next

                                ElseIf items.GetUpperBound(0) = 0 Then
                                    If Not cb.Items.Contains(items(0)) Then
                                        cb.Items.Add(items(0))
                                    End If
                                End If
                                tvr.Cells(i).Value = items(0)
                            Else : tvr.Cells(i).Value = impList(j, i)

                            End If


                        Catch ex As Exception
                            If debugAR Then writelog(ex.Message & vbCrLf & ex.StackTrace)
                            If debugAR Then writelog("Datagrid view stuffer, Iconcol: " & iconcol & " IDCol: " & IDCol & vbCrLf & arrayToString(impList))
                        End Try
                    Next
                    rows.Add(tvr)
                Next
                ' Rows are added in one batch after all of them are built, so the grid is updated
                ' once instead of per row.
                dGrid.Rows.AddRange(rows.ToArray)
                dataGridViewStuffer = True

            Catch ex As Exception
            End Try
        End If
    End Function
    ''' <summary>
    ''' Maps a display position to the column's real index. It returns 0 when no column has that
    ''' DisplayIndex.
    ''' </summary>
    Public Shared Function getDGVRealIndex(dg As DataGridView, index As Integer) As Integer
        For i As Int32 = 0 To dg.Columns.Count - 1
            If dg.Columns(i).DisplayIndex = index Then Return i
        Next
    End Function

    ''' <summary>
    ''' Parses on sep1 and sep2. Column 0 of the data is not copied, so fields fill grid
    ''' columns 1 and up, and the grid needs at least as many columns as the data.
    ''' </summary>
    Public Shared Function dataGridViewStufferWithIcon(ByVal impList As String, ByRef dgView As DataGridView, Optional ByVal NoClear As Boolean = False, Optional ByVal sep1 As String = vbCrLf, Optional ByVal sep2 As String = ",", Optional ByVal fit As Boolean = False, Optional ByRef ilist As ImageList = Nothing, Optional ByVal iSize As Int32 = 64, Optional ByVal ipathCol As Int32 = 0) As Boolean

        ' A blank string returns False before anything is cleared, so the grid's existing rows
        ' survive.
        If String.IsNullOrWhiteSpace(impList) Then Return False
        Dim list(,) As String = stringToArray(impList, False, sep1, sep2)


        If NoClear = False Then dgView.Rows.Clear()

        If list IsNot Nothing Then
            For nrow As Int32 = 0 To list.GetUpperBound(0)
                Dim tvr As New DataGridViewRow
                ' Each row is set to 40 pixels high before its cells are created from the grid's
                ' templates.
                tvr.Height = 40
                tvr.CreateCells(dgView)
                For ncol As Int32 = 1 To list.GetUpperBound(1)
                    tvr.Cells(ncol).Value = list(nrow, ncol)
                Next
                dgView.Rows.AddRange(New DataGridViewRow() {tvr})
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Turns grid rows into delimited text, each row followed by rowSplitChar including the last.
    ''' Image columns are written as "Icon". Combo box cells give their value, followed by "\item"
    ''' for each item when getAllListBoxVals is set. With wrapStr, each field is CSV-quoted through
    ''' wrap.
    ''' </summary>
    Public Shared Function dataGridViewtoString(ByRef dgView As DataGridView, Optional ByVal wrapStr As Boolean = True, Optional ByVal rowSplitChar As String = vbCrLf, Optional ByVal fieldSplitChar As String = ",", Optional ByVal onlySelectedItems As Boolean = False, Optional ByVal getAllListBoxVals As Boolean = False) As String

        ' Rows.Count includes the blank new-row placeholder when the grid allows adding rows, so
        ' that row is written too, usually as empty fields.
        Dim rowcount As Int64 = dgView.Rows.Count
        If rowcount = 0 Then Return ""
        Dim colcount As Int32 = dgView.ColumnCount
        Dim s1 As String = ""
        Dim s2 As String = ""

        If Not onlySelectedItems Then
            For rowi As Int32 = 0 To rowcount - 1
                s1 = ""
                s2 = ""
                For coli As Int32 = 0 To colcount - 1
                    ' Image column contents are not serialised; the fixed word "Icon" keeps the
                    ' column's place.
                    If dgView.Columns(coli).GetType = GetType(DataGridViewImageColumn) Then
                        s2 = "Icon"
                    ElseIf dgView.Columns(coli).GetType = GetType(DataGridViewComboBoxColumn) Then
                        Dim cb As DataGridViewComboBoxCell = CType(dgView.Rows(rowi).Cells(coli), DataGridViewComboBoxCell)
                        s2 = cb.Value
                        ' This "\"-joined list is the format dataGridViewStuffer splits back into
                        ' combo box items.
                        If getAllListBoxVals Then
                            For Each c As String In cb.Items
                                s2 &= "\" & c
                            Next
                        End If
                    Else : s2 = dgView.Rows(rowi).Cells(coli).Value
                    End If

                    ' wrap turns a Nothing cell into a pair of quotes, so empty cells still
                    ' produce a field.
                    If wrapStr Then s2 = wrap(s2)
                    ' The field separator goes between fields only, so a two-column row with
                    ' wrapping gives "a","b" followed by the row separator.
                    If coli <> colcount - 1 Then s2 &= fieldSplitChar
                    s1 &= s2

                Next
                dataGridViewtoString &= s1 & rowSplitChar
            Next
        Else
            ' Rows come from SelectedRows, so their order follows that collection rather than the
            ' grid's display order.
            For rowi As Int32 = 0 To dgView.SelectedRows.Count - 1
                s1 = ""
                s2 = ""
                For coli As Int32 = 0 To colcount - 1
                    If dgView.Columns(coli).GetType = GetType(DataGridViewImageColumn) Then
                        s2 = "Icon"
                    ElseIf dgView.Columns(coli).GetType = GetType(DataGridViewComboBoxColumn) Then
                        Dim cb As DataGridViewComboBoxCell = CType(dgView.SelectedRows(rowi).Cells(coli), DataGridViewComboBoxCell)
                        s2 = cb.Value
                        If getAllListBoxVals Then
                            For Each c As String In cb.Items
                                s2 &= "\" & c
                            Next
                        End If
                    Else : s2 = dgView.SelectedRows(rowi).Cells(coli).Value
                    End If
                    If wrapStr Then s2 = wrap(s2)
                    If coli <> colcount - 1 Then s2 &= fieldSplitChar
                    s1 &= s2

                Next
                dataGridViewtoString &= s1 & rowSplitChar
            Next
        End If

    End Function

    ''' <summary>
    ''' Copies grid cells into a 2-D array, optionally with the headers as an extra row 0. Returns
    ''' Nothing when the grid has no data rows. Any cell that fails to read becomes "".
    ''' </summary>
    Public Shared Function dataGridViewtoStringArray(ByRef dGrid As DataGridView, Optional ByVal onlySelected As Boolean = False, Optional includeColumnHeaders As Boolean = False, Optional getAllListBoxVals As Boolean = False) As String(,)
        Dim maxrows As Int64 = dGrid.Rows.Count - 1
        ' Leaves out the new-row placeholder, which is the last row, when the grid allows adding
        ' rows.
        If dGrid.AllowUserToAddRows Then maxrows -= 1
        If maxrows < 0 Then Return Nothing
        ' Header texts are collected first so either branch can put them on top of its result.
        Dim cH(dGrid.Columns.Count - 1) As String
        For i As Int32 = 0 To dGrid.Columns.Count - 1
            Dim colH = dGrid.Columns.Item(i)
            cH(i) = colH.HeaderText
        Next

        If Not onlySelected Then
            Dim maxcol As Int32 = dGrid.Columns.Count - 1
            Dim arr(maxrows, maxcol) As String
            For row As Int32 = 0 To maxrows
                For col As Int32 = 0 To maxcol
                    Try
                        If dGrid.Columns(col).GetType = GetType(DataGridViewComboBoxColumn) Then
                            Dim cb As DataGridViewComboBoxCell = CType(dGrid.Rows(row).Cells(col), DataGridViewComboBoxCell)
                            Dim st As String = cb.Value
                            If getAllListBoxVals Then
                                For Each c As String In cb.Items
                                    st &= "\" & c
                                Next
                            End If
                            arr(row, col) = st
                        Else : arr(row, col) = dGrid.Rows(row).Cells(col).Value
                        End If

                    Catch ex As Exception
                        arr(row, col) = ""
                    End Try

                Next
            Next
            ' The headers go in row 0 and every data row moves down one. Both dimensions come from
            ' Columns.Count, so the widths match.
            If includeColumnHeaders Then
                Dim arr2(arr.GetUpperBound(0) + 1, Math.Max(arr.GetUpperBound(1), cH.GetUpperBound(0))) As String
                For i As Int32 = 0 To cH.GetUpperBound(0)
                    arr2(0, i) = cH(i)
                Next
                For i As Int32 = 0 To arr.GetUpperBound(0)
                    For j As Int32 = 0 To arr.GetUpperBound(1)
                        arr2(i + 1, j) = arr(i, j)
                    Next
                Next
                Return arr2
            Else
                Return arr
            End If
        Else
            Dim maxcol As Int32 = dGrid.Columns.Count - 1
            ' SelectedRows never contains the placeholder, so no adjustment is made here. No
            ' selection gives an array with zero rows.
            maxrows = dGrid.SelectedRows.Count - 1
            Dim arr(maxrows, maxcol) As String
            For row As Int32 = 0 To maxrows
                For col As Int32 = 0 To maxcol
                    Try

                        If dGrid.Columns(col).GetType = GetType(DataGridViewComboBoxColumn) Then
                            Dim cb As DataGridViewComboBoxCell = CType(dGrid.SelectedRows(row).Cells(col), DataGridViewComboBoxCell)
                            Dim st As String = cb.Value
                            If getAllListBoxVals Then
                                For Each c As String In cb.Items
                                    st &= "\" & c
                                Next
                            End If
                            arr(row, col) = st
                        Else : arr(row, col) = dGrid.SelectedRows(row).Cells(col).Value
                        End If

                    Catch ex As Exception
                        arr(row, col) = ""
                    End Try
                Next
            Next
            If includeColumnHeaders Then
                Dim arr2(arr.GetUpperBound(0) + 1, Math.Max(arr.GetUpperBound(1), cH.GetUpperBound(0))) As String
                For i As Int32 = 0 To cH.GetUpperBound(0)
                    arr2(0, i) = cH(i)
                Next
                For i As Int32 = 0 To arr.GetUpperBound(0)
                    For j As Int32 = 0 To arr.GetUpperBound(1)
                        arr2(i + 1, j) = arr(i, j)
                    Next
                Next
                Return arr2
            Else
                Return arr
            End If
        End If
    End Function

    ''' <summary>
    ''' Copies grid rows, or only the selected ones, into an array that always has seven columns
    ''' (upper bound 6). The grid must have no more than seven columns. Blank or whitespace cells
    ''' become "", and columns past the grid's count stay Nothing.
    ''' </summary>
    Public Shared Function dataGridViewtoStringArrayHeader(ByRef dGrid As DataGridView, Optional ByVal onlySelected As Boolean = False, Optional includeHeaders As Boolean = False) As String(,)
        ' A grid with no rows at all returns Nothing.
        If dGrid.Rows.Count - 1 < 0 Then Return Nothing
        Dim rows As New List(Of DataGridViewRow)
        If onlySelected = True Then
            For Each t As DataGridViewRow In dGrid.SelectedRows
                rows.Add(t)
            Next
        Else
            For Each t As DataGridViewRow In dGrid.Rows
                rows.Add(t)
            Next
        End If

        Dim maxrows As Int64 = rows.Count - 1
        Dim lasthead As Int32 = 0
        ' Headers take row 0, so the array gets one more row and every data row is written at its
        ' index plus one.
        If includeHeaders Then maxrows += 1 : lasthead = 1

        Dim arr(maxrows, 6) As String


        If includeHeaders Then
            For i As Int32 = 0 To dGrid.Columns.Count - 1
                arr(0, i) = dGrid.Columns(i).HeaderText
            Next
        End If


        ' For 3 rows with headers, maxrows is 3 and lasthead 1, so source rows 0 to 2 fill array
        ' rows 1 to 3.
        For i As Int32 = 0 To maxrows - lasthead
            For j As Int32 = 0 To dGrid.Columns.Count - 1
                If rows(i).Cells(j).Value IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(rows(i).Cells(j).Value.ToString) Then
                    arr(i + lasthead, j) = rows(i).Cells(j).Value
                Else
                    arr(i + lasthead, j) = ""
                End If
            Next
        Next

        Return arr
    End Function


End Class
