''' <summary>
''' Shared WinForms helpers that size combo drop-downs to their widest item, find controls by name
''' through group boxes and tab pages, and save or restore form, grid and list state as delimited
''' strings. getsetForm drives persistence. On save it joins the output of getsetFormLocationAndSize
''' and, for resizeAndLoadData, getControlValues with "#" and stores the result through
''' Utils.getSetStrVar under the form name plus suffix. On load it splits on "#" and passes each
''' part back to the same two methods in set mode. Grid strings use "]" between rows and "[" between
''' fields by default, control strings use "{" and "}", and "@" attaches column or tab data to a
''' control's geometry. Each getter/setter pair must agree on separators and field positions.
''' </summary>
Public Class formControls
    ''' <summary>
    ''' Visits every cell of every row, including the new-row placeholder when present, and widens
    ''' each combo box cell through the cell overload of setComboWidth. No value is returned, so
    ''' callers get Nothing.
    ''' </summary>
    Public Shared Function setAllDropDownWidths(dg As DataGridView)
        For Each r As DataGridViewRow In dg.Rows
            For Each cc As DataGridViewCell In r.Cells
                If TypeOf cc Is DataGridViewComboBoxCell Then
                    ' The implicit conversion from DataGridViewCell needs Option Strict off; the
                    ' TypeOf test above guarantees the cast succeeds.
                    Dim qq As DataGridViewComboBoxCell = cc
                    setComboWidth(qq)
                End If
            Next
        Next
    End Function
    ''' <summary>
    ''' Recursion and resizing use exact type equality, so subclasses of TabControl, TabPage,
    ''' GroupBox or ComboBox are neither searched nor resized, and other containers such as Panel
    ''' are not entered.
    ''' </summary>
    Public Shared Function setAllComboWidths(ByRef cc As System.Windows.Forms.Control.ControlCollection)
        Dim c As Control
        For Each c In cc
            Dim typ As Type = c.GetType
            ' A TabControl's Controls collection holds its TabPages, so one recursion reaches the
            ' pages and a second reaches the controls on each page.
            If typ = GetType(TabControl) OrElse typ = GetType(TabPage) OrElse typ = GetType(GroupBox) Then
                setAllComboWidths(c.Controls)
            ElseIf typ = GetType(ComboBox) Then
                Dim q As ComboBox = c
                setComboWidth(q)
                c = q
            End If
        Next
    End Function
    ''' <summary>
    ''' The width starts from the current DropDownWidth and can only grow: each item is measured in
    ''' the combo's font and the vertical scrollbar width is added so the longest entry is not
    ''' hidden behind the bar. For example, with DropDownWidth 120, a 17-pixel scrollbar and items
    ''' measuring 90 and 130, the candidates are 107 and 147, so the result is 147.
    ''' </summary>
    Public Shared Function setComboWidth(ByRef cb As ComboBox)
        ' Short caps the width at 32767; a measured width above that makes CShort raise an
        ' OverflowException.
        Dim maxWidth As Short = cb.DropDownWidth
        Dim gr As Graphics = cb.CreateGraphics()
        Dim fnt As Font = cb.Font
        Dim scrollWidth As Integer = SystemInformation.VerticalScrollBarWidth
        Dim txtWidth As Integer
        ' Each item is converted to String by the loop variable's type, so items must be strings
        ' or convertible to them.
        For Each curItem As String In cb.Items
            txtWidth = CInt(gr.MeasureString(curItem, fnt).Width + scrollWidth)
            If (maxWidth < txtWidth) Then
                maxWidth = CShort(txtWidth)
            End If
        Next
        ' The Graphics from CreateGraphics holds a device context, so it is released here once
        ' measuring is done.
        gr.Dispose()
        cb.DropDownWidth = maxWidth
        ' Select(0, 0) places the caret at the start and clears any highlighted text in the edit
        ' portion.
        cb.Select(0, 0)
    End Function

    ''' <summary>
    ''' Same measurement as the ComboBox overload, but the Graphics and Font come from the owning
    ''' grid. The cell must therefore already belong to a DataGridView, and a font set in the cell's
    ''' own style is not taken into account.
    ''' </summary>
    Public Shared Function setComboWidth(ByRef cb As DataGridViewComboBoxCell)
        Dim maxWidth As Short = cb.DropDownWidth
        Dim gr As Graphics = cb.DataGridView.CreateGraphics()
        Dim fnt As Font = cb.DataGridView.Font
        Dim scrollWidth As Integer = SystemInformation.VerticalScrollBarWidth
        Dim txtWidth As Integer
        For Each curItem As String In cb.Items
            txtWidth = CInt(gr.MeasureString(curItem, fnt).Width + scrollWidth)
            If (maxWidth < txtWidth) Then
                maxWidth = CShort(txtWidth)
            End If
        Next
        gr.Dispose()
        cb.DropDownWidth = maxWidth
    End Function

    ''' <summary>
    ''' Fill mode makes columns share the grid's client width in proportion to their FillWeight. A
    ''' Nothing grid or one without columns is left unchanged.
    ''' </summary>
    Public Shared Sub dgvFill(dgv As DataGridView)
        If dgv IsNot Nothing AndAlso dgv.Columns.Count > 0 Then
            For Each hdr As DataGridViewColumn In dgv.Columns
                hdr.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Next
        End If
    End Sub
    ''' <summary>
    ''' Deselects hidden rows, for example rows hidden by a filter, so SelectedRows afterwards
    ''' refers only to visible rows. The selection state of visible rows is not touched.
    ''' </summary>
    Public Shared Sub dgvRemoveNonVisibleRowsfromSelectedRows(ByRef dgv As DataGridView)
        For Each ro As DataGridViewRow In dgv.Rows
            If Not ro.Visible Then ro.Selected = False

        Next
    End Sub
    ''' <summary>
    ''' Depth-first search in collection order. Each control's Name is tested first. The search then
    ''' enters a GroupBox's children, or each TabPage of a TabControl, testing the page name before
    ''' its contents. The first match wins, and Nothing means no match anywhere in that tree.
    ''' </summary>
    Public Shared Function getControl(cName As String, f As Windows.Forms.Control.ControlCollection) As Control
        Dim c As Control, t As TabControl, tp As TabPage
        For Each c In f
            If c.Name = cName Then Return c
            Dim typ As Type = c.GetType
            If typ = GetType(GroupBox) Then
                Dim c2 As Control = getControl(cName, c.Controls)
                ' The empty Then branch lets the search continue with the next sibling when the
                ' nested search found nothing.
                If c2 Is Nothing Then
                Else
                    Return c2
                End If
            ElseIf typ = GetType(TabControl) Then
                t = c
                For Each tp In t.TabPages
                    If tp.Name = cName Then Return tp
                    Dim c2 As Control = getControl(cName, tp.Controls)
                    If c2 Is Nothing Then
                    Else
                        Return c2
                    End If
                Next
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' The separate first pass means a nested control is returned only when no top-level control
    ''' anywhere on the form has that name, even one that comes after the container in the
    ''' collection.
    ''' </summary>
    Public Shared Function getControl(cName As String, f As Form) As Control
        'this checks for a top level control first. If none is found, then it checks for a child control inside a container
        Dim c As Control
        For Each c In f.Controls
            If c.Name = cName Then Return c
        Next
        Return getControl(cName, f.Controls)
    End Function

    ''' <summary>
    ''' Result layout is "name}x{y{w{h}", then one "header{index{displayIndex{visible{width}" block
    ''' per column, then "rowIndex|selected" pairs joined by "{" and closed with "}", then each
    ''' non-new-row cell value followed by "{". For example, grid "g" at (10,20), size 300x200, one
    ''' visible column "A" of width 100 and one unselected row holding "x" gives
    ''' "g}10{20{300{200}A{0{0{True{100}0|False}x{".
    ''' </summary>
    Public Shared Function dgvData(dgv As SortedDataGridView) As String
        dgvData = dgv.Name & "}" & dgv.Location.X & "{" & dgv.Location.Y & "{" & dgv.Width & "{" & dgv.Height & "}"
        Dim col As DataGridViewColumn
        For Each col In dgv.Columns
            dgvData &= col.HeaderText & "{" & col.Index & "{" & col.DisplayIndex & "{" & col.Visible & "{" & col.Width & "}"
        Next
        Dim r As DataGridViewRow
        For Each r In dgv.Rows
            dgvData &= r.Index & "|" & r.Selected.ToString & "{"
        Next
        ' Dropping the trailing "{" lets the row-selection block end in a single "}". With no rows
        ' the column section's closing "}" is followed directly by this one, giving "}}".
        dgvData = dgvData.trimEnd("{") & "}"
        For Each r In dgv.Rows
            If Not r.IsNewRow Then
                Dim c As DataGridViewCell
                For Each c In r.Cells
                    dgvData &= c.myValue & "{"
                Next c
            End If
        Next r
    End Function

    ''' <summary>
    ''' The result starts with the first displayed row index (-1 when nothing is displayed),
    ''' followed by each selected row index, each one followed by fieldsplit. For example, first
    ''' displayed row 5 and selected rows 7 and 9 give "5[7[9[", in SelectedRows collection order.
    ''' This is the format the string overload of dgvSetSelectedRows reads. When a list is passed
    ''' in, lineVals is appended to rather than cleared. arrayVals is rebuilt from all of its
    ''' entries joined with rowsplit.
    ''' </summary>
    Public Shared Function dgvGetSelectedRows(dgv As DataGridView, Optional rowsplit As Char = "]"c, Optional fieldsplit As Char = "["c, Optional ByRef lineVals As List(Of String) = Nothing, Optional ByRef arrayVals As String(,) = Nothing) As String
        dgvGetSelectedRows = dgv.FirstDisplayedScrollingRowIndex & fieldsplit
        If lineVals Is Nothing Then lineVals = New List(Of String)

        For i As Integer = 0 To dgv.SelectedRows.Count - 1
            dgvGetSelectedRows &= dgv.SelectedRows(i).Index & fieldsplit
            lineVals.Add(dgv.SelectedRows(i).myDGVRowValues(fieldsplit, rowsplit))
        Next
        Dim s As String = lineVals.myAsString(rowsplit)

        arrayVals = Utils.stringToArray(s, False, rowsplit, fieldsplit, -1, -1)
    End Function
    ''' <summary>
    ''' Selects rows by content instead of by index: a row is selected exactly when its
    ''' myDGVRowValues("[", "") string is in lineVals, and every other row is deselected. Rows with
    ''' identical content are all selected. The return value counts the selected rows. lineVals
    ''' entries only match if they were built with these same two separator arguments.
    ''' </summary>
    Public Shared Function dgvSetSelectedRows(dgv As DataGridView, Optional ByRef lineVals As List(Of String) = Nothing) As Integer
        If dgv Is Nothing Then Return 0
        Dim ct As Integer = 0

        ' An empty or missing list leaves the selection unchanged and returns 0, because Exit
        ' Function returns the Integer default.
        If lineVals Is Nothing OrElse lineVals.Count = 0 Then Exit Function

        For i As Integer = 0 To dgv.Rows.Count - 1
            Dim s As String = dgv.Rows(i).myDGVRowValues("[", "")
            If lineVals.Contains(s) Then
                dgv.Rows(i).Selected = True
                ct += 1
            Else
                dgv.Rows(i).Selected = False
            End If
        Next
        Return ct
    End Function
    ''' <summary>
    ''' Reads the string written by dgvGetSelectedRows: field 0 is the row to scroll to and fields 1
    ''' onwards are row indexes to select. A blank string is replaced by "0[0[", which in this
    ''' format means scroll to row 0 and select row 0.
    ''' </summary>
    Public Shared Function dgvSetSelectedRows(dgv As DataGridView, str As String, Optional ByVal rowsplit As Char = "]"c, Optional ByVal fieldsplit As Char = "["c) As Boolean
        If String.IsNullOrWhiteSpace(str) Then str = "0[0["
        Dim s() As String = Utils.stringToSingleArray(str, fieldsplit)
        ' With AllowUserToAddRows, a grid of one row holds only the new-row placeholder, so there
        ' is nothing to restore and True is returned.
        If dgv Is Nothing OrElse dgv.Rows.Count <= 1 Then Return True
        Dim upperbound As Integer = s.GetUpperBound(0)
        Dim firstrowindex As Integer = dgv.Rows.Count - 1
        If s Is Nothing Then
            Return False
        Else
            Dim currow As Integer = 0
            Try
                ' A non-numeric first field makes the whole call return False before any scrolling
                ' or selection change.
                currow = CInt(s(0))
            Catch ex As Exception
                Return False
            End Try

            Dim scrollingrowfailed As Boolean = False
            ' An out-of-range scroll index falls back to the top row rather than throwing.
            If s.GetUpperBound(0) > -1 Then
                firstrowindex = CInt(s(0))
                If firstrowindex >= dgv.RowCount Then
                    firstrowindex = 0
                End If
            End If
            If dgv.Rows.Count > 0 Then
                If Not scrollingrowfailed Then dgv.Rows(0).Selected = False
                If firstrowindex > -1 Then dgv.FirstDisplayedScrollingRowIndex = firstrowindex
                ' Both scroll values come from field 0. This second assignment is wrapped in Try
                ' because FirstDisplayedScrollingRowIndex raises an exception for rows that cannot
                ' be scrolled to, such as hidden rows.
                If currow > -1 And currow < dgv.RowCount Then
                    Try
                        dgv.FirstDisplayedScrollingRowIndex = currow
                    Catch ex As Exception
                    End Try
                End If
                ' Everything is deselected first, so afterwards the selection equals the stored
                ' set exactly.
                For i As Integer = 0 To dgv.RowCount - 1
                    dgv.Rows(i).Selected = False
                Next
                ' Works from the last field down to field 1, skipping blank fields (such as the
                ' one after the trailing separator) and indexes at or beyond the row count. For
                ' example, "3[2[5[" on a four-row grid scrolls to row 3, selects row 2 and ignores
                ' 5. Index fields must be numeric.
                For idx As Integer = upperbound To 1 Step -1
                    If Not String.IsNullOrWhiteSpace(s(idx)) AndAlso dgv.Rows.Count > CDbl(s(idx)) Then
                        dgv.Rows(CInt(s(idx))).Selected = True
                    End If
                Next
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Row 0 holds the sort state: "col[ascending[col[ascending" pairs for a SortedDataGridView,
    ''' "col[sortOrder" for a plain grid (SortOrder.Ascending is 1, so column 2 ascending gives
    ''' "2[1"), or an empty field when unsorted. Each later row is
    ''' "index[displayIndex[visible[width[header[cellType". CellType.ToString gives the full type
    ''' name, such as "System.Windows.Forms.DataGridViewTextBoxCell", which dgvSetColumnOrder
    ''' matches when it has to rebuild columns.
    ''' </summary>
    Public Shared Function dgvGetColumnOrder(dgv As DataGridView, Optional rowsplit As Char = "]"c, Optional fieldsplit As Char = "["c) As String
        dgvGetColumnOrder = ""
        Dim sdg As SortedDataGridView = TryCast(dgv, SortedDataGridView)
        If sdg IsNot Nothing Then
            For Each so As DataGridComparer.SortColDefn In sdg.SortedColumns
                dgvGetColumnOrder &= so.colNum & fieldsplit & CStr(so.ascending) & fieldsplit
            Next
            ' Trimming the final field separator leaves exactly the pairs. With no sorted columns,
            ' row 0 is just rowsplit, which dgvSetColumnOrder reads as "no sort" because its first
            ' field is blank.
            dgvGetColumnOrder = dgvGetColumnOrder.TrimEnd(fieldsplit) & rowsplit
        ElseIf dgv.SortedColumn IsNot Nothing Then
            dgvGetColumnOrder &= dgv.SortedColumn.Index & fieldsplit & CInt(dgv.SortOrder) & rowsplit
        Else
            dgvGetColumnOrder &= fieldsplit & rowsplit
        End If
        For i As Integer = 0 To dgv.Columns.Count - 1
            Dim col As DataGridViewColumn = dgv.Columns(i)
            Dim n As Integer = col.DisplayIndex
            dgvGetColumnOrder &= i & fieldsplit & n & fieldsplit & col.Visible & fieldsplit & col.Width &
                fieldsplit & col.HeaderText & fieldsplit & col.CellType.ToString & rowsplit
        Next
    End Function
    ''' <summary>
    ''' Writes one "index[displayIndex[width[name" row per column, with no sort row.
    ''' lvSetColumnOrder therefore starts reading at row 0, whereas the grid version starts at row
    ''' 1.
    ''' </summary>
    Public Shared Function lvGetColumnOrder(lv As ListView, Optional rowsplit As Char = "]"c, Optional fieldsplit As Char = "["c) As String
        lvGetColumnOrder = ""
        For i As Integer = 0 To lv.Columns.Count - 1
            Dim col As ColumnHeader = lv.Columns(i)
            Dim n As Integer = col.DisplayIndex
            lvGetColumnOrder &= i & fieldsplit & n & fieldsplit & col.Width &
                fieldsplit & col.Name & rowsplit
        Next
    End Function

    ''' <summary>
    ''' The parameter named dgv is a ListView. Columns are addressed by the stored index in field 0,
    ''' and only as many rows are applied as both the column count and the stored row count allow.
    ''' Display index, width and Name are restored in that order. No value is returned.
    ''' </summary>
    Public Shared Function lvSetColumnOrder(ByRef dgv As ListView, order As String, Optional rowsplit As Char = "]"c, Optional fieldsplit As Char = "["c)

        If Not String.IsNullOrWhiteSpace(order) Then
            Dim vals As String(,) = Utils.stringToArray(order, False, rowsplit, fieldsplit, -1, -1)
            For currow As Integer = 0 To dgv.Columns.Count - 1
                If currow > vals.GetUpperBound(0) Then Exit For
                If Not String.IsNullOrWhiteSpace(vals(currow, 0)) Then
                    Dim col As ColumnHeader = dgv.Columns(CInt(vals(currow, 0)))
                    If col IsNot Nothing Then
                        col.DisplayIndex = CInt(vals(currow, 1))
                        col.Width = CInt(vals(currow, 2))
                        col.Name = vals(currow, 3)

                    End If
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Reverses dgvGetColumnOrder: row 0 is the sort state and rows 1 onwards describe one column
    ''' each. The steps are: rebuild columns if the grid is empty, then apply display index,
    ''' visibility (only when setVis) and width to each column, then restore sorting.
    ''' </summary>
    Public Shared Function dgvSetColumnOrder(ByRef dgv As DataGridView, order As String, Optional rowsplit As Char = "]"c, Optional fieldsplit As Char = "["c, Optional setVis As Boolean = True)
        If Not String.IsNullOrWhiteSpace(order) Then
            Dim vals As String(,) = Utils.stringToArray(order, False, rowsplit, fieldsplit, -1, -1)
            ' A sixth field (index 5, the cell type) exists only in strings from
            ' dgvGetColumnOrder, so columns are rebuilt only from such strings and only into a
            ' grid that has none. A cell type not listed below creates no column, which shifts
            ' every later column's index relative to the stored one.
            If dgv.Columns.Count = 0 AndAlso vals.GetUpperBound(1) >= 5 Then
                'rebuild columns
                Dim prefix As String = "System.Windows.Forms."
                For currow As Integer = 1 To vals.GetUpperBound(0)
                    Select Case vals(currow, 5)
                        Case prefix & "DataGridViewTextBoxCell"
                            dgv.Columns.Add(New DataGridViewColumn With {.HeaderText = vals(currow, 4), .CellTemplate = New DataGridViewTextBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})
                        Case prefix & "DataGridViewComboBoxCell"
                            dgv.Columns.Add(New DataGridViewColumn With {.HeaderText = vals(currow, 4), .CellTemplate = New DataGridViewComboBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})
                        Case prefix & "DataGridViewImageCell"
                            dgv.Columns.Add(New DataGridViewColumn With {.HeaderText = vals(currow, 4), .CellTemplate = New DataGridViewImageCell, .SortMode = DataGridViewColumnSortMode.Automatic})

                        Case prefix & "DataGridViewButtonCell"
                            dgv.Columns.Add(New DataGridViewColumn With {.HeaderText = vals(currow, 4), .CellTemplate = New DataGridViewButtonCell, .SortMode = DataGridViewColumnSortMode.Automatic})
                        Case prefix & "DataGridViewCheckBoxCell"
                            dgv.Columns.Add(New DataGridViewColumn With {.HeaderText = vals(currow, 4), .CellTemplate = New DataGridViewCheckBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic})
                        Case prefix & "DataGridViewLinkCell"
                            dgv.Columns.Add(New DataGridViewColumn With {.HeaderText = vals(currow, 4), .CellTemplate = New DataGridViewLinkCell, .SortMode = DataGridViewColumnSortMode.Automatic})

                    End Select
                Next
                Debug.Print("Check to make sure")
            End If
            ' Columns are matched by their stored Index (field 0), not by header, so the grid must
            ' have the same columns in the same order as when the string was written. An invalid
            ' value skips the remaining properties of that column only.
            For currow As Integer = 1 To vals.GetUpperBound(0)
                If currow > vals.GetUpperBound(0) Then Exit For
                If Not String.IsNullOrWhiteSpace(vals(currow, 0)) AndAlso dgv.Columns.Count > CInt(vals(currow, 0)) Then
                    Dim col As DataGridViewColumn = dgv.Columns(CInt(vals(currow, 0)))
                    If col IsNot Nothing Then
                        Try
                            col.DisplayIndex = CInt(vals(currow, 1))
                            If setVis Then col.Visible = CBool(vals(currow, 2))
                            col.Width = CInt(vals(currow, 3))
                        Catch ex As Exception

                        End Try

                    End If
                End If
            Next
            ' For example, row 0 "2[True[0[False" becomes a sort on column 2 ascending, then
            ' column 0 descending, assigned in that stored order. Fields are read in pairs at even
            ' positions. Blank trailing fields, which occur where row 0 is shorter than the widest
            ' row, are skipped. Only a SortedDataGridView whose isSortable is True is re-sorted.
            If Not String.IsNullOrWhiteSpace(vals(0, 0)) Then
                Try
                    Dim sdgv As SortedDataGridView = TryCast(dgv, SortedDataGridView)
                    If sdgv IsNot Nothing AndAlso sdgv.isSortable Then
                        If sdgv IsNot Nothing Then
                            Dim sl As New List(Of DataGridComparer.SortColDefn)
                            For currow As Integer = 0 To vals.GetUpperBound(1) Step 2
                                If Not String.IsNullOrWhiteSpace(vals(0, currow)) Then
                                    Dim newSortCol As New DataGridComparer.SortColDefn
                                    newSortCol.colNum = CShort(vals(0, currow))
                                    newSortCol.ascending = CBool(vals(0, currow + 1))
                                    sl.Add(newSortCol)
                                End If
                            Next
                            Dim sl2 As New List(Of DataGridComparer.SortColDefn)
                            For ic As Integer = sl.Count - 1 To 0 Step -1
                                sl2.Add(sl.ElementAt(ic))
                            Next

                            sdgv.SortedColumns = sl
                        Else
                            dgv.Sort(dgv.Columns(CInt(vals(0, 0))), CInt(vals(0, 1)) - 1)

                        End If
                    End If
                Catch ex As Exception
                    ' Sorting failures are reported only when Command.debugAr is set; otherwise
                    ' the grid keeps whatever sort it had.
                    If Command.debugAr Then MsgBox("Failed sorting datagridview" & vbCrLf & ex.StackTrace)
                End Try
            End If
        End If
    End Function
    ''' <summary>
    ''' Debugging aid that writes each column's header, index, display index and visibility to the
    ''' Debug output. It returns Nothing.
    ''' </summary>
    Public Shared Function listdgvheadertext(ByVal dgv As DataGridView) As String
        Dim dgvc As DataGridViewColumn
        For Each dgvc In dgv.Columns
            Debug.Print(dgvc.HeaderText & ", Index: " & dgvc.Index & ", Display Index: " & dgvc.DisplayIndex & ", Visible: " & dgvc.Visible)
        Next
    End Function
    ''' <summary>
    ''' Returns True only when every requested header matches some column header exactly, using a
    ''' case-sensitive comparison. An empty array returns True.
    ''' </summary>
    Public Shared Function dataGridColumnsExist(ByRef datagridview1 As DataGridView, columnHeaders() As String) As Boolean
        For Each s As String In columnHeaders
            Dim found As Boolean = False
            For col As Integer = 0 To datagridview1.Columns.Count - 1
                Dim dgvc As DataGridViewColumn = datagridview1.Columns(col)
                If s = dgvc.HeaderText Then
                    found = True
                    Exit For
                End If
            Next
            If Not found Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' A column is shown when its header is in the list, and its DisplayIndex is set to the
    ''' header's position there. For example, {"Name", "Area"} puts Name at display position 0 and
    ''' Area at 1. A column headed "UniqueID" stays hidden even when listed, and every unlisted
    ''' column is hidden. Matching is case-sensitive.
    ''' </summary>
    Public Shared Function showDataGridColumns(ByRef datagridview1 As DataGridView, selectedroompars() As String)
        For col As Integer = 0 To datagridview1.Columns.Count - 1
            Dim dgvc As DataGridViewColumn = datagridview1.Columns(col)
            If selectedroompars.Contains(dgvc.HeaderText) And Not dgvc.HeaderText = "UniqueID" Then
                dgvc.Visible = True
                For idx As Integer = 0 To selectedroompars.GetUpperBound(0)
                    If selectedroompars(idx).Equals(dgvc.HeaderText) Then
                        dgvc.DisplayIndex = idx

                        Exit For
                    End If
                Next
            Else
                dgvc.Visible = False
            End If
        Next
    End Function
    ''' <summary>
    ''' Similar to showDataGridColumns, but with hideID any listed header containing "ID"
    ''' (case-sensitive, so "ElementID" but not "Width") is hidden. With setVis False, listed
    ''' columns keep their visibility while unlisted ones are still hidden. A missing or empty list
    ''' returns Nothing without touching the grid. For duplicate headers IndexOf uses the first
    ''' position.
    ''' </summary>
    Public Shared Function dgvOrderColumns(dgv As DataGridView, str() As String, Optional hideID As Boolean = True, Optional setVis As Boolean = True)
        If str Is Nothing OrElse str.Count = 0 Then Return Nothing
        Dim strlist As List(Of String) = str.ToList
        ' Layout is suspended so the many visibility and display-index changes cause a single
        ' relayout at ResumeLayout.
        dgv.SuspendLayout()
        For Each dgvc As DataGridViewColumn In dgv.Columns
            Dim headertext As String = dgvc.HeaderText
            If strlist.Contains(headertext) Then
                If hideID AndAlso headertext.Contains("ID") Then
                    dgvc.Visible = False
                Else
                    Dim targetidx As Integer = strlist.IndexOf(headertext)
                    If setVis Then dgvc.Visible = True
                    ' A target position beyond the column count makes the DisplayIndex setter
                    ' throw; this is swallowed and the column keeps its place.
                    Try
                        If Not dgvc.DisplayIndex = targetidx Then
                            Debug.Print("Index is: " & dgvc.DisplayIndex & ". Should be: " & targetidx)
                            dgvc.DisplayIndex = targetidx
                        End If
                    Catch ex As Exception

                    End Try
                End If
            Else
                dgvc.Visible = False
            End If
        Next

        dgv.ResumeLayout()

    End Function
    ''' <summary>
    ''' With no input, returns "index{displayIndex{header{visible{width" per column, joined by "}"
    ''' with no trailing "}". With input, it applies the string and returns Nothing. Columns are
    ''' matched by header text (field 2) rather than index, so the string still applies after
    ''' columns are added or reordered. Width is always set; display index and visibility are set
    ''' only when widthonly is False. For example, "0{1{Name{True{120" sets column "Name" to width
    ''' 120.
    ''' </summary>
    Public Shared Function getsetDGVcolumnState(dgv As DataGridView, Optional ByVal setDGVvals As String = "", Optional widthonly As Boolean = True) As String

        If String.IsNullOrWhiteSpace(setDGVvals) Then
            Dim s1 As String = ""
            For Each dgvc As DataGridViewColumn In dgv.Columns
                s1 &= dgvc.Index & "{" & dgvc.DisplayIndex & "{" & dgvc.HeaderText & "{" & dgvc.Visible & "{" & dgvc.Width & "}"
            Next
            Return s1.trimEnd("}")
        Else
            Dim setVals As String(,) = Utils.stringToArray(setDGVvals, False, "}", "{", -1, -1)
            For col As Integer = 0 To setVals.GetUpperBound(0)
                ' With duplicate headers only the first matching column receives the stored
                ' values.
                Dim dgvc As DataGridViewColumn = dgv.Columns.Cast(Of DataGridViewColumn)().FirstOrDefault(Function(x) x.HeaderText = setVals(col, 2))
                If dgvc IsNot Nothing Then
                    dgvc.Width = CInt(setVals(col, 4))
                    If Not widthonly Then
                        Try
                            dgvc.DisplayIndex = CInt(setVals(col, 1))
                            dgvc.Visible = CBool(setVals(col, 3))
                        Catch ex As Exception

                        End Try
                    End If
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' setLocationType = 0 (locationOnly), 1 (just resize the form), 2 (resize the form and control), 3 (LoadData)
    ''' </summary>
    ''' <param name="mustContainControl">This is used if the button to open a form relies on a database view and moves through the records. If the next record
    ''' for example, doesn't have a Treelist_Families5 item, then don't load the form because when the user clicks on an item inside the form, it'll call
    ''' and error due to the galleryTree variable not being set.</param>
    Public Shared Function getsetForm(ByRef form As Form, mode As Boolean, Optional locationOnly As setFormLocationType = setFormLocationType.resizeFormOnly, Optional setData As Boolean = True, Optional selectDataGridRowsOnly As Boolean = False, Optional projSpecific As Boolean = False, Optional formSuffix As String = "", Optional fillLists As Boolean = False, Optional mustContainControl As String = Nothing)
        ' mode True saves and mode False restores. The saved string is always the location part
        ' followed by "#"; the control values follow only for resizeAndLoadData, so setvals(1)
        ' exists, possibly empty, whenever the string came from this method. With projSpecific,
        ' the active document's PathName is stored under the same key plus "-Project".
        If mode Then
            Dim delim As String = "#"
            Dim setStr As String = ""
            setStr &= getsetFormLocationAndSize(form, , locationOnly) & delim
            If locationOnly = setFormLocationType.resizeAndLoadData Then
                setStr &= getControlValues(form.Controls, , True, False, , fillLists)
            End If

            Utils.getSetStrVar("Forms", setStr, form.Name & formSuffix, mode, "", False, Nothing)
            If projSpecific Then Utils.getSetStrVar("Forms", MYactiveDoc.doc.PathName, form.Name & formSuffix & "-Project", mode, MYactiveDoc.doc.PathName, False, Nothing)
        Else
            Dim setStr As String = ""
            Dim diffProject As Boolean = False
            Utils.getSetStrVar("Forms", setStr, form.Name & formSuffix, mode, "", False, Nothing)
            ' mustContainControl is tested as a substring of the whole stored string, so any
            ' occurrence of that text, not only a control name, lets the restore proceed.
            If mustContainControl Is Nothing OrElse setStr.Contains(mustContainControl) Then

                If projSpecific Then
                    Dim projname As String = ""
                    Utils.getSetStrVar("Forms", projname, form.Name & formSuffix & "-Project", mode, "", False, Nothing)
                    ' When the stored project path differs from the current document's, setData
                    ' becomes False. Geometry, text boxes, check boxes, radio buttons, tab
                    ' selection and grid column order are still restored, but list items and grid
                    ' rows are not.
                    If Not projname = MYactiveDoc.doc.PathName Then
                        diffProject = True
                    End If
                End If
                If Not String.IsNullOrWhiteSpace(setStr) Then
                    ' Only parts 0 and 1 are read, so any "#" inside saved control text cuts the
                    ' control data short at that point.
                    Dim setvals As String() = setStr.Split("#")
                    getsetFormLocationAndSize(form, setvals(0), locationOnly)
                    If setData And diffProject Then setData = False
                    If locationOnly = setFormLocationType.resizeAndLoadData Then getControlValues(form.Controls, setvals(1), setData, selectDataGridRowsOnly)
                End If
            End If


        End If
    End Function

    ''' <summary>
    ''' The values are ordered from least to most restored. When saving, both resizeFormAndControls
    ''' and resizeAndLoadData record control geometry. When restoring, only resizeFormAndControls
    ''' reapplies it; resizeAndLoadData restores grids through getControlValues instead.
    ''' </summary>
    Public Enum setFormLocationType
        locationOnly = 0
        resizeFormOnly = 1
        resizeFormAndControls = 2
        resizeAndLoadData = 3
    End Enum

    ''' <summary>
    ''' Set one or both for location and size selections and returns a string in this format. FormWidth{FormHeight{FormLocationX{FormLocationY{ControlName{ControlWidth{ControlHeight{ControlLocX{ControlLocY{newControlName{...
    ''' </summary>
    ''' <param name="allControls">Only resize (and get) the size and location of the form, form and controls, or just the form?</param>
    ''' <returns>the form size and location string</returns>
    Shared Function getsetFormLocationAndSize(ByRef form As Form, Optional setstr As String = Nothing, Optional allControls As setFormLocationType = setFormLocationType.resizeFormOnly) As String
        ' In VB a string compared with Nothing using = is also equal when empty, so an empty
        ' setstr also selects get mode. The get string is "W{H{X{Y" followed by "{name{w{h{x{y"
        ' for each top-level control, with children of tab controls and group boxes added as their
        ' own groups. For example, an 800x600 form at (50,40) with grid "dg" of 300x200 at (10,10)
        ' gives "800{600{50{40{dg{300{200{10{10@" followed by the column order.
        If setstr = Nothing Then
            Dim s As String = ""
            If allControls = setFormLocationType.resizeFormAndControls OrElse allControls = setFormLocationType.resizeAndLoadData Then
                For Each c As Control In form.Controls
                    s &= "{" & c.Name & "{" & c.Width & "{" & c.Height & "{" & c.Location.X & "{" & c.Location.Y
                    Dim typ As Type = c.GetType
                    If typ = GetType(DataGridView) OrElse typ = GetType(SortedDataGridView) Then
                        ' "@" attaches the column order to the Y field. The column order uses "["
                        ' and "]", so it does not break the "{" split in set mode, which separates
                        ' it again at "@".
                        s &= "@" & dgvGetColumnOrder(CType(c, DataGridView), , "["c)
                    ElseIf typ = GetType(ListView) Then
                        s &= "@" & lvGetColumnOrder(CType(c, ListView), , "["c)
                    ElseIf typ = GetType(TabControl) Then
                        ' A TabControl stores its selected index after "@". Its TabPages then
                        ' follow as ordinary five-field groups, which set mode finds through
                        ' getControl's recursive search.
                        s &= "@" & CType(c, TabControl).SelectedIndex.ToString
                        For Each cTab As Control In c.Controls
                            s &= "{" & cTab.Name & "{" & cTab.Width & "{" & cTab.Height & "{" & cTab.Location.X & "{" & cTab.Location.Y
                        Next

                    ElseIf typ = GetType(GroupBox) Then
                        For Each cTab As Control In c.Controls
                            s &= "{" & cTab.Name & "{" & cTab.Width & "{" & cTab.Height & "{" & cTab.Location.X & "{" & cTab.Location.Y
                        Next
                    End If

                Next
            End If
            getsetFormLocationAndSize = form.Width & "{" & form.Height & "{" & form.Location.X & "{" & form.Location.Y & s
        Else
            Dim sc() As System.Windows.Forms.Screen = System.Windows.Forms.Screen.AllScreens
            Dim s As String() = setstr.Split("{")
            If Not allControls.Equals(setFormLocationType.locationOnly) Then '0 doesn't set size
                ' Saved size is applied only to forms the user could resize or maximize; fixed
                ' dialogs keep their designed size.
                If form.MaximizeBox OrElse Not form.FormBorderStyle = FormBorderStyle.FixedDialog Then
                    form.Width = CInt(s(0))
                    form.Height = CInt(s(1))
                End If
            End If
            ' Manual start position stops WinForms from replacing the restored Location when the
            ' form is shown.
            form.StartPosition = FormStartPosition.Manual
            ' An X beyond the width of the first screen in AllScreens is used only when more than
            ' one monitor exists. For example, saved X 2500 with a single 1920-wide screen leaves
            ' Location unchanged by the saved value. The check below still recentres any form that
            ' overlaps no screen to (100,100).
            If CInt(s(2)) > sc(0).Bounds.Width Then
                If sc.Count > 1 Then
                    form.Location = New Point(CInt(s(2)), CInt(s(3)))
                End If
            Else
                form.Location = New Point(CInt(s(2)), CInt(s(3)))
            End If
            If Not IsVisibleOnAnyScreen(form.Bounds) Then
                form.Location = New Point(100, 100)
            End If
            ' Groups are read five fields at a time from index 4: name, width, height, x and y
            ' (optionally followed by "@extra"). For example, "dg{300{200{10{10@..." sets dg to
            ' 300x200 at (10,10) and then handles the extra part. Buttons are skipped, and names
            ' not found on the form are ignored.
            If s.GetUpperBound(0) > 3 And allControls = setFormLocationType.resizeFormAndControls Then
                For idx As Integer = 4 To s.GetUpperBound(0) Step 5
                    Dim ctrl As Control = getControl(s(idx), form)
                    If TypeOf ctrl Is Button Then
                        Continue For
                    ElseIf ctrl IsNot Nothing Then
                        ctrl.Width = CInt(s(idx + 1))
                        ctrl.Height = CInt(s(idx + 2))
                        Dim vals() As String = Nothing

                        If s(idx + 4).Contains("@") Then
                            vals = s(idx + 4).Split("@")
                            s(idx + 4) = vals(0)
                        End If
                        ctrl.Location = New Point(CInt(s(idx + 3)), CInt(s(idx + 4)))
                        If vals IsNot Nothing Then
                            ' The extra part is used only when exactly one "@" was present. It
                            ' goes to dgvSetColumnOrder for grids, to lvSetColumnOrder for list
                            ' views, or to SelectedIndex for tab controls.
                            If vals.GetUpperBound(0).Equals(1) Then
                                Select Case ctrl.GetType
                                    Case GetType(DataGridView), GetType(SortedDataGridView)
                                        dgvSetColumnOrder(ctrl, vals(1), , , True)
                                    Case GetType(ListView)
                                        lvSetColumnOrder(ctrl, vals(1))
                                    Case GetType(TabControl)
                                        CType(ctrl, TabControl).SelectedIndex = CInt(vals(1))
                                End Select
                            End If
                        End If

                    End If
                Next

            End If
        End If
    End Function

    ''' <summary>
    ''' A single pixel of overlap with any screen's working area counts as visible. Working areas
    ''' exclude taskbars, so a form lying only under a taskbar counts as off-screen.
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
    ''' Get mode writes one "name{value...}" record per control. A TabControl writes its selected
    ''' index and then the records of its pages' controls. A GroupBox writes no record of its own,
    ''' only its children's. List and combo boxes write "name{text{item{item...}", a CheckedListBox
    ''' writes "name{text{item{state...}", and a grid writes "name{rows{columnOrder{selection}".
    ''' Nested calls use the default getListVals of True, not the caller's value.
    ''' </summary>
    Public Shared Function getControlValues(cc As Control.ControlCollection, Optional setStr As String = Nothing, Optional setData As Boolean = True, Optional selectDataGridRowsOnly As Boolean = False, Optional setVis As Boolean = True, Optional getListVals As Boolean = True) As String
        If setStr = Nothing Then
            Dim s As String = ""
            Dim c As Control
            For Each c In cc
                Dim typ As Type = c.GetType

                If typ = GetType(TabControl) Then
                    s &= c.Name & "{" & CType(c, TabControl).SelectedIndex & "}"
                    Dim tp As TabPage
                    For Each tp In CType(c, TabControl).TabPages
                        s &= getControlValues(tp.Controls)
                    Next
                ElseIf typ = GetType(GroupBox) Then
                    s &= getControlValues(c.Controls)
                ElseIf typ = GetType(RadioButton) Then
                    s &= c.Name & "{" & CType(c, RadioButton).Checked.ToString & "}"

                ElseIf typ = GetType(TextBox) Then
                    s &= c.Name & "{" & CType(c, TextBox).Text & "}"
                ElseIf typ = GetType(CheckBox) Then
                    s &= c.Name & "{" & CType(c, CheckBox).Checked.ToString & "}"
                ElseIf typ = GetType(ListBox) Then
                    Dim l As ListBox = c
                    s &= c.Name & "{" & l.Text
                    For Each li As String In l.Items
                        s &= "{" & li
                    Next
                    s &= "}"
                ElseIf typ = GetType(CheckedListBox) Then
                    Dim l As CheckedListBox = c
                    s &= c.Name & "{" & l.Text
                    For idx As Integer = 0 To l.Items.Count - 1
                        s &= "{" & l.Items(idx).ToString & "{" & CInt(l.GetItemCheckState(idx))
                    Next
                    s &= "}"
                ElseIf typ = GetType(ComboBox) Then
                    Dim l As ComboBox = c
                    s &= c.Name & "{" & l.Text
                    For Each li As String In l.Items
                        s &= "{" & li
                    Next
                    s &= "}"
                ElseIf typ = GetType(DataGridView) OrElse typ = GetType(SortedDataGridView) Then
                    Dim dgv As DataGridView = c
                    s &= c.Name & "{"
                    ' Rows are written with "]" between rows and "[" between fields, without
                    ' wrapping, so a grid holding (a,b) and (c,d) contributes "a[b]c[d]".
                    ' getListVals decides whether combo cells carry their option lists.
                    s &= dataGridViewtoString(dgv, False, "]", "[", False, getListVals, True) & "{"
                    c = dgv
                    s &= dgvGetColumnOrder(c, , "["c) & "{"
                    s &= dgvGetSelectedRows(c)

                    s &= "}"
                End If
            Next
            Return s
        Else
            ' Set mode splits records on "}" and fields on "{" without trimming, so text box
            ' values keep their spaces. maxCount is the array's last field index and is shared by
            ' all rows, not each record's own length. Field 0 is looked up with getControl within
            ' cc, so controls inside group boxes and tab pages are found without their containers
            ' having records.
            Dim setvals As String(,) = Utils.stringToArrayNoTrim(setStr, False, "}", "{", -1, -1)
            Dim maxCount As Integer = setvals.GetUpperBound(1)
            For row As Integer = 0 To setvals.GetUpperBound(0)
                Dim ctrl As Control = getControl(setvals(row, 0), cc)
                If ctrl IsNot Nothing Then
                    If Not selectDataGridRowsOnly Then
                        Select Case ctrl.GetType
                            Case GetType(TabControl)
                                Try
                                    If maxCount >= 1 Then CType(ctrl, TabControl).SelectedIndex = CInt(setvals(row, 1))
                                Catch ex As Exception
                                End Try
                            Case GetType(RadioButton)
                                If maxCount >= 1 Then CType(ctrl, RadioButton).Checked = CBool(setvals(row, 1))
                            Case GetType(TextBox)
                                If maxCount >= 1 Then CType(ctrl, TextBox).Text = setvals(row, 1)
                            Case GetType(CheckBox)
                                If maxCount >= 1 Then CType(ctrl, CheckBox).Checked = CBool(setvals(row, 1))
                            Case GetType(ListBox)
                                ' List contents are replaced only when setData is True. Field 1 is
                                ' the text to select and fields 2 onwards are the items, with
                                ' blank fields dropped.
                                If setData Then
                                    Dim l As ListBox = CType(ctrl, ListBox)
                                    Dim items As New List(Of String)
                                    If maxCount >= 2 Then
                                        For j As Integer = 2 To setvals.GetUpperBound(1)
                                            If Not String.IsNullOrWhiteSpace(setvals(row, j)) Then items.Add(setvals(row, j))
                                        Next
                                    End If
                                    If maxCount >= 1 Then checkSetListItem(l, setvals(row, 1), items.ToArray)
                                End If
                            Case GetType(CheckedListBox)
                                If setData Then
                                    Dim l As CheckedListBox = CType(ctrl, CheckedListBox)
                                    Dim items As New List(Of String)
                                    Dim checks As New List(Of Integer)
                                    If maxCount >= 2 Then
                                        ' A CheckedListBox record alternates item and check state
                                        ' from field 2, so the fields are read in pairs.
                                        For j As Integer = 2 To setvals.GetUpperBound(1) Step 2
                                            If Not String.IsNullOrWhiteSpace(setvals(row, j)) Then
                                                items.Add(setvals(row, j))
                                                checks.Add(CInt(setvals(row, j + 1)))
                                            End If
                                        Next
                                    End If
                                    If maxCount >= 1 Then checkSetListItem(l, setvals(row, 1), items.ToArray, checks.ToArray)
                                End If
                            Case GetType(ComboBox)
                                If setData Then
                                    Dim l As ComboBox = CType(ctrl, ComboBox)
                                    Dim items As New List(Of String)
                                    If maxCount >= 2 Then
                                        For j As Integer = 2 To setvals.GetUpperBound(1)
                                            If Not String.IsNullOrWhiteSpace(setvals(row, j)) Then items.Add(setvals(row, j))
                                        Next
                                    End If
                                    If maxCount >= 1 Then checkSetListItem(l, setvals(row, 1), items.ToArray)
                                End If
                            ' Field 1 is the rows string, idx is the column order and idx+1 is the
                            ' selection string. Field 0 is normally a control name, so IsNumeric
                            ' fails and idx becomes 2, which matches the get layout
                            ' name{rows{order{selection}.
                            Case GetType(DataGridView), GetType(SortedDataGridView)
                                If maxCount >= 1 Then
                                    Dim setRowVals As String(,) = Utils.stringToArray(setvals(row, 1), False, "]", "[", -1, -1)
                                    If maxCount >= 2 Then
                                        Dim idx As Integer = 1
                                        Try
                                            If IsNumeric(setvals(row, 0)) Then
                                                Try
                                                    Dim i As Integer = CInt(setvals(row, 0))
                                                    If setvals(row, 1).ToLower = "true" Or setvals(row, 1).ToLower = "false" Then
                                                        idx = 1
                                                    Else
                                                        idx = 2
                                                    End If
                                                Catch ex As Exception
                                                    idx = 2
                                                End Try
                                            Else
                                                idx = 2
                                            End If
                                            If setData Then
                                                ' The column order must be applied first. When the
                                                ' grid has no columns this call creates them from
                                                ' the stored cell types, and the stuffer, which
                                                ' receives no headers here, returns False without
                                                ' adding rows if the grid has fewer columns than the
                                                ' data. The second call reapplies display order,
                                                ' visibility and width after stuffing.
                                                dgvSetColumnOrder(ctrl, setvals(row, idx), setVis:=setVis)
                                                dataGridViewStuffer(setRowVals, ctrl, , , , , True, , , , setvals(row, idx + 1))

                                                dgvSetColumnOrder(ctrl, setvals(row, idx), setVis:=setVis)

                                            Else
                                                dgvSetColumnOrder(ctrl, setvals(row, idx), setVis:=setVis)
                                            End If
                                            ' After a grid is restored, every column wraps text.
                                            ' Cells in columns whose header contains "Color" are
                                            ' parsed with ":" as separator, and the cell's back
                                            ' colour is set whenever the parse gives a colour
                                            ' other than the default.
                                            Dim dg As DataGridView = TryCast(ctrl, DataGridView)
                                            If dg IsNot Nothing Then
                                                For i As Integer = 0 To dg.Columns.Count - 1
                                                    dg.Columns(i).DefaultCellStyle.WrapMode = DataGridViewTriState.[True]

                                                    If dg.Columns(i).HeaderText.Contains("Color") Then
                                                        For r As Integer = 0 To dg.RowCount - 1
                                                            Dim c3 As Color = Utils.string2drawingColor(dg(i, r).Value, ":", False)
                                                            If c3 <> Nothing Then
                                                                dg(i, r).Style.BackColor = c3
                                                            End If
                                                        Next
                                                    End If

                                                Next
                                            End If

                                        Catch ex As Exception
                                            Debug.Print("hi")
                                        End Try
                                    End If


                                End If
                        End Select
                    Else
                        ' In this mode only grids are touched: field 3, the selection string, is
                        ' reapplied so the selection can be restored without reloading any data.
                        Select Case ctrl.GetType
                            Case GetType(DataGridView), GetType(SortedDataGridView)
                                If maxCount >= 1 Then
                                    Dim setRowVals As String(,) = Utils.stringToArray(setvals(row, 1), False, "]", "[", -1, -1)
                                    If setvals.GetUpperBound(1) >= 3 Then
                                        dgvSetSelectedRows(ctrl, setvals(row, 3))
                                    End If
                                End If
                        End Select
                    End If
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Collects the nodes below each root through the TreeNode overload. A root is added only when
    ''' includeRoot is True and the root is checked. With unCheckAll, every collected node is
    ''' unchecked after collection, and unchecked nodes in the list stay unchecked.
    ''' </summary>
    Public Shared Function getnodes(tv As TreeView, Optional checkedOnly As Boolean = True, Optional unCheckAll As Boolean = False, Optional includeRoot As Boolean = False) As List(Of TreeNode)
        Dim nodeList As New List(Of TreeNode)
        For Each rootnode As TreeNode In tv.Nodes
            If includeRoot AndAlso rootnode.Checked Then nodeList.Add(rootnode)
            For Each n As TreeNode In getnodes(rootnode, checkedOnly, includeRoot)
                nodeList.Add(n)
            Next
        Next
        If unCheckAll Then
            For Each n As TreeNode In nodeList
                n.Checked = False
            Next
        End If
        Return nodeList
    End Function
    ''' <summary>
    ''' With checkedOnly, an unchecked node and its whole subtree are skipped. Checked nodes are
    ''' added and then their children searched. Unchecked leaves are added only when checkedOnly is
    ''' False. For example, for B (checked) with leaf children C (unchecked) and D (checked), plus
    ''' an unchecked leaf E, checkedOnly gives B, D; otherwise B, C, D, E.
    ''' </summary>
    Public Shared Function getnodes(rootNode As TreeNode, Optional checkedOnly As Boolean = True, Optional includeRoot As Boolean = False) As List(Of TreeNode)
        Dim nodeList As New List(Of TreeNode)
        For Each subnode As TreeNode In rootNode.Nodes
            If checkedOnly And Not subnode.Checked Then Continue For
            If subnode.Checked Then nodeList.Add(subnode)
            If subnode.Nodes.Count > 0 Then
                Dim l As List(Of TreeNode) = getnodes(subnode, checkedOnly)
                For Each n As TreeNode In l
                    nodeList.Add(n)
                Next
            ElseIf Not subnode.Checked Then
                nodeList.Add(subnode)
            End If
        Next
        Return nodeList
    End Function
    ''' <summary>
    ''' Matching uses the exact control type, so subclasses fall through and return False. For each
    ''' list type, a non-Nothing vals replaces the items before the selection is set.
    ''' </summary>
    Public Shared Function checkSetListItem(ByRef c As Control, str As String, Optional vals() As String = Nothing, Optional chk() As Integer = Nothing) As Boolean

        Select Case c.GetType
            Case GetType(ListBox)
                Dim cb As ListBox = c
                If vals IsNot Nothing Then
                    cb.Items.Clear()
                    For Each v As String In vals
                        cb.Items.Add(v)
                    Next

                End If
                ' When str is not among the items, the first item is selected and False tells the
                ' caller the stored choice was missing.
                If cb.Items.Contains(str) Then
                    cb.Text = str
                    Return True
                Else
                    If cb.Items.Count > 0 Then cb.Text = cb.Items(0).ToString
                    Return False
                End If

            Case GetType(CheckedListBox)
                Dim cb As CheckedListBox = c
                ' chk needs at least as many entries as vals; a non-zero value checks the item.
                ' This branch ignores str and always returns False.
                If vals IsNot Nothing Then
                    cb.Items.Clear()
                    For idx As Integer = 0 To vals.GetUpperBound(0)
                        cb.Items.Add(vals(idx))
                        cb.SetItemChecked(idx, chk(idx))
                    Next

                End If
            Case GetType(ComboBox)
                Dim cb As ComboBox = c
                ' A data-bound combo's Items cannot be modified, so its list is left as bound and
                ' only the text is set.
                If vals IsNot Nothing AndAlso cb.DataSource Is Nothing Then
                    cb.Items.Clear()
                    For Each v As String In vals
                        cb.Items.Add(v)
                    Next

                End If
                ' Combos whose name contains "cbFil" accept any text, even text that is not an
                ' item. The loop below compares with VB's late-bound =, which can match a
                ' non-string item to str where Contains, using Equals, does not.
                If cb.Items.Contains(str) OrElse cb.Name.Contains("cbFil") Then
                    cb.Text = str
                    Return True
                Else
                    If cb.Items.Count > 0 Then
                        For idx As Integer = 0 To cb.Items.Count - 1
                            If cb.Items(idx) = str Then
                                cb.Text = str
                                Return True
                            End If
                        Next
                        cb.Text = cb.Items(0).ToString
                    End If
                    Return False
                End If
        End Select
        Return False
    End Function


    ''' <summary>
    ''' Fills the grid from a 2-D string array in which the first dimension is rows and the second
    ''' is fields. Rows are built against the grid's current cell templates, added in one AddRange,
    ''' then the selection and sort are reapplied and the original column widths restored. The
    ''' return is False for a missing array, or when columns are needed but no headers exist;
    ''' otherwise True, even if some cells failed.
    ''' </summary>
    Public Shared Function dataGridViewStuffer(impList As String(,), ByRef dGrid As DataGridView, Optional NoClear As Boolean = False, Optional iconsize As Integer = 64, Optional hideID As Boolean = False, Optional headers() As String = Nothing, Optional clearRowsIfFilled As Boolean = False, Optional clearAll As Boolean = False, Optional dataHasHeader As Boolean = False, Optional resolveColumns As Boolean = False, Optional selectString As String = Nothing, Optional resetColumnModes As Boolean = True) As Boolean
        If impList Is Nothing Then
            MsgBox("No list to assign to DataGridView")
            Return False
        End If
        ' Widths are captured by column index before anything changes and reapplied at the end
        ' when resetColumnModes is True, so reloading rows keeps the widths the user set. If
        ' columns are rebuilt, the old widths are applied to the new columns by position.
        Dim columnModes As New SortedList(Of Integer, Integer)
        For Each h As DataGridViewColumn In dGrid.Columns
            columnModes.Add(h.Index, h.Width)
        Next
        Try
            If dGrid Is Nothing Then Return False
            dGrid.SuspendLayout()

            If clearAll Then
                dGrid.Rows.Clear()
                dGrid.Columns.Clear()
            End If
            If headers Is Nothing Then
                If dataHasHeader Then
                    headers = impList.myrowtoSingleArray(0, 0, -1)
                End If
            End If
            ' Columns are rebuilt when the grid has none or is narrower than the data. For
            ' example, 3 columns (upper bound 2) and 5 fields per row (upper bound 4) trigger a
            ' rebuild. A "Select" header gets a check box column.
            If dGrid.Columns.Count = 0 Or dGrid.Columns.Count - 1 < impList.GetUpperBound(1) Then
                If headers Is Nothing Then Return False
                dGrid.Rows.Clear()
                dGrid.Columns.Clear()
                For Each c As String In headers
                    If c = "Select" Then
                        dGrid.Columns.Add(New DataGridViewColumn With {.HeaderText = c, .CellTemplate = New DataGridViewCheckBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic, .AutoSizeMode = DataGridViewAutoSizeColumnMode.None})
                    Else
                        Dim i As Integer = dGrid.Columns.Add(c, c)
                        dGrid.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    End If

                Next
                ' Data wider than the headers gets extra columns named after the last header plus
                ' a number. With headers {"A","B"} and field upper bound 3, the loop adds "B1" and
                ' "B2", giving four columns for four fields.
                If impList.GetUpperBound(1) > headers.GetUpperBound(0) Then
                    Dim hlist As List(Of String) = headers.ToList
                    For c As Integer = headers.GetUpperBound(0) To impList.GetUpperBound(1) - 1
                        Dim s As String = headers.Last & c.ToString
                        Dim i As Integer = dGrid.Columns.Add(s, s)
                        dGrid.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                        hlist.Add(s)
                    Next
                    headers = hlist.ToArray
                End If
            End If

            ' Rows are cleared unless NoClear is set, so clearRowsIfFilled matters only when
            ' NoClear is True.
            If Not NoClear Then dGrid.Rows.Clear()

            If clearRowsIfFilled And dGrid.Rows.Count > 0 Then
                dGrid.Rows.Clear()
            End If
        Catch ex As Exception
            Utils.writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, False, False)
        End Try


        Const iconhidden As Integer = -1
        ' With hideID, every header containing "ID" is hidden and idCol ends on the last such
        ' column. Without it, the loop stops at the first one and idCol stays -1. Icon lookup by
        ' element id therefore depends on hideID being True.
        Dim idCol As Integer = -1
        Dim ct As Integer = dGrid.ColumnCount - 1
        For i As Integer = 0 To ct
            Try
                If dGrid.Columns(i).HeaderText.Contains("ID") Then
                    If hideID Then
                        idCol = i
                        dGrid.Columns(i).Visible = False
                    Else
                        Exit For
                    End If
                End If
            Catch ex As Exception
                If Command.debugAr Then Utils.writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, False, False)
                If Command.debugAr Then Utils.writelog("Datagrid view stuffer, IDCol: " & idCol & vbCrLf & Utils.arrayToString(impList, vbCrLf, ",", False, False), "", False, False, False, False, False, False)
            End Try
        Next
        ' The icon column is the first whose header contains "icon" or "preview", ignoring case.
        ' Its data field is skipped during filling and replaced by an image.
        Dim iconcol As Integer = iconhidden
        For i As Integer = 0 To ct
            Try
                Dim s As String = dGrid.Columns(i).HeaderText.ToLower
                If s.Contains("icon") OrElse s.Contains("preview") Then
                    iconcol = i
                    Exit For
                End If
            Catch ex As Exception
                If Command.debugAr Then Utils.writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, False, False)
                If Command.debugAr Then Utils.writelog("Datagrid view stuffer, Iconcol: " & iconcol & " IDCol: " & idCol & vbCrLf & Utils.arrayToString(impList, vbCrLf, ",", False, False), "", False, False, False, False, False, False)
            End Try
        Next

        ' The path column is the first header containing "path", ignoring case. When it exists,
        ' icons come from the file in that cell instead of a document element.
        Dim pathcol As Integer = iconhidden
        For i As Integer = 0 To ct
            Try
                Dim s As String = dGrid.Columns(i).HeaderText.ToLower
                If s.Contains("path") OrElse s.Contains("file path") Then
                    pathcol = i
                    Exit For
                End If
            Catch ex As Exception
                If Command.debugAr Then Utils.writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, False, False)
                If Command.debugAr Then Utils.writelog("Datagrid view stuffer, PathCol: " & pathcol & " IDCol: " & idCol & vbCrLf & Utils.arrayToString(impList, vbCrLf, ",", False, False), "", False, False, False, False, False, False)
            End Try
        Next

        If headers IsNot Nothing Then
            ' Columns whose header is not in headers are removed from the highest index down, so
            ' each removal leaves the indexes still to be removed unchanged.
            If resolveColumns Then
                Dim dgColHeader As List(Of String) = headers.ToList
                Dim idxlist As New List(Of Integer)
                For Each dgvc As DataGridViewColumn In dGrid.Columns
                    If Not headers.Contains(dgvc.HeaderText) Then
                        idxlist.Add(dgvc.Index)
                    End If
                Next
                If idxlist.Count > 0 Then
                    For i As Integer = idxlist.Count - 1 To 0 Step -1
                        dGrid.Columns.RemoveAt(idxlist(i))
                    Next

                End If
            End If

        End If
        Dim rowlist As New List(Of DataGridViewRow)

        If impList IsNot Nothing Then
            Try

                ' Adds "Info" columns until every data field has a column, for example after
                ' resolveColumns removed some.
                While impList.GetUpperBound(1) > dGrid.ColumnCount - 1
                    dGrid.Columns.Add("col" & dGrid.ColumnCount, "Info")
                End While

                If headers IsNot Nothing Then
                    ' Header texts are overwritten by position, up to the smaller of the header
                    ' count and the column count.
                    For i As Integer = 0 To Math.Min(headers.Count, dGrid.ColumnCount) - 1
                        dGrid.Columns(i).HeaderText = headers(i)
                    Next
                End If
                Dim firstrow As Integer = 0

                If dataHasHeader Then firstrow = 1
                ' CreateCells gives the row one cell per column from the grid's templates, so each
                ' cell's type decides below how its text is converted. Rows are gathered and added
                ' in one AddRange instead of one at a time.
                For i As Integer = firstrow To impList.GetUpperBound(0)
                    Dim row As New DataGridViewRow
                    row.CreateCells(dGrid)
                    For j As Integer = 0 To impList.GetUpperBound(1)
                        If j = iconcol Then

                        Else
                            Try
                                ' Boolean-valued cells, such as check box cells, take True or
                                ' False from Utils.isTrue rather than the raw text.
                                If row.Cells(j).ValueType.Equals(GetType(Boolean)) Then
                                    If Utils.isTrue(impList(i, j)) Then
                                        row.Cells(j).Value = True
                                    Else
                                        row.Cells(j).Value = False
                                    End If

                                ElseIf row.Cells(j).GetType Is GetType(DataGridViewComboBoxCell) Then
                                    ' Combo text has the form "value\option\option". For example,
                                    ' "Steel\Steel\Wood" adds Steel and Wood as options if missing
                                    ' and selects Steel. A single part is added as an option
                                    ' itself, so it is always a valid choice. This is the form
                                    ' dataGridViewtoString writes when getAllListBoxVals is True.
                                    Dim lb() As String = impList(i, j).Split("\")
                                    Dim c As DataGridViewComboBoxCell = row.Cells(j)
                                    If lb.GetUpperBound(0) > 0 Then
                                        For k As Integer = 1 To lb.GetUpperBound(0)
                                            If Not c.Items.Contains(lb(k)) Then c.Items.Add(lb(k))
                                        Next
                                    ElseIf lb.GetUpperBound(0) = 0 Then

                                        If Not c.Items.Contains(lb(0)) Then c.Items.Add(lb(0))
                                    End If
                                    row.Cells(j).Value = lb(0)

                                Else
                                    row.Cells(j).Value = impList(i, j)

                                End If
                            Catch ex As Exception
                                If Command.debugAr Then Utils.writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, False, False)
                                If Command.debugAr Then Utils.writelog("Datagrid view stuffer, Iconcol: " & iconcol & " IDCol: " & idCol & vbCrLf & Utils.arrayToString(impList, vbCrLf, ",", False, False), "", False, False, False, False, False, False)
                            End Try

                        End If
                    Next j
                    ' Without a path column, the thumbnail comes from the active document's
                    ' element whose id sits in idCol, with quotes stripped, at iconsize. Any
                    ' failure, including idCol being -1, leaves the icon cell empty. With a path
                    ' column the preview is always 64 pixels, taken from the value already placed
                    ' in that row's path cell.
                    If iconcol <> iconhidden Then
                        If pathcol = -1 Then

                            Try
                                Dim b As Bitmap = Utils.thumbnail(MYactiveDoc.doc.GetElement(New Autodesk.Revit.DB.ElementId(CInt(Utils.stripQuote(impList(i, idCol))))), iconsize)
                                row.Cells(iconcol).Value = b

                            Catch ex As Exception
                                If Command.debugAr Then Utils.writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, False, False)
                                If Command.debugAr Then Utils.writelog("Datagrid view stuffer, Iconcol: " & iconcol & " IDCol: " & idCol & vbCrLf & Utils.arrayToString(impList, vbCrLf, ",", False, False), "", False, False, False, False, False, False)
                            End Try

                        Else
                            row.Cells(iconcol).Value = Utils.getFilePreviewIcon(row.Cells(pathcol).Value, 64)
                        End If
                    End If
                    rowlist.Add(row)
                Next

                dGrid.Rows.AddRange(rowlist.ToArray)
            Catch ex As Exception
                Debug.Print(ex.Message & vbCrLf & ex.StackTrace)
            End Try


        End If
        ' The selection is applied only after the rows exist, using the string format of
        ' dgvGetSelectedRows.
        If Not String.IsNullOrWhiteSpace(selectString) Then
            dgvSetSelectedRows(dGrid, selectString)
        End If
        ' For a SortedDataGridView, up to four sort columns are allowed, and the current sort list
        ' is passed back through the SortedColumns setter after the rows have been added.
        Dim sdgv As SortedDataGridView = TryCast(dGrid, SortedDataGridView)
        If sdgv IsNot Nothing Then
            sdgv.SuspendLayout()
            sdgv.MaxSortColumns = 4
            sdgv.SortedColumns = sdgv.SortedColumns
            sdgv.ResumeLayout()
        End If
        dGrid.ResumeLayout()
        ' AutoSizeMode is set to None before the width so the captured width stays; any auto-size
        ' mode would override it.
        If resetColumnModes Then
            For i As Integer = 0 To dGrid.ColumnCount - 1
                If columnModes.ContainsKey(i) Then
                    dGrid.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    dGrid.Columns(i).Width = columnModes.Item(i)
                End If

            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Maps a display position to the column's real index. When no column has that display index
    ''' the Integer default 0 is returned, the same as a match on column 0.
    ''' </summary>
    Public Shared Function getDGVRealIndex(dg As DataGridView, index As Integer) As Integer
        For i As Integer = 0 To dg.Columns.Count - 1
            If dg.Columns(i).DisplayIndex = index Then Return i
        Next
    End Function
    ''' <summary>
    ''' Splits on sep1 and sep2. Field 0 is an icon file name looked up under Command.arIcons plus
    ''' RevitIcons\. Its image goes to cell 0, and the other fields go to cells with the same index,
    ''' so the grid needs at least as many columns as there are fields.
    ''' </summary>
    Public Shared Function dataGridViewStufferWithIcon(impList As String, ByRef dgView As DataGridView, Optional NoClear As Boolean = False, Optional sep1 As String = vbCrLf, Optional sep2 As String = ",", Optional fit As Boolean = False, Optional ByRef ilist As ImageList = Nothing, Optional iSize As Integer = 64, Optional ipathCol As Integer = 0) As Boolean

        ' Empty input returns False without touching the grid. Each row is 40 pixels high and is
        ' added on its own.
        If String.IsNullOrWhiteSpace(impList) Then Return False

        Dim vals As String(,) = Utils.stringToArray(impList, False, sep1, sep2, -1, -1)

        If Not NoClear Then dgView.Rows.Clear()
        If vals IsNot Nothing Then
            For row As Integer = 0 To vals.GetUpperBound(0)
                Dim dr As New DataGridViewRow
                dr.Height = 40
                dr.CreateCells(dgView)
                dr.Cells(0).Value = Utils.getFilePreviewIcon(Command.arIcons & "RevitIcons\" & vals(row, 0), 64)

                For col As Integer = 1 To vals.GetUpperBound(1)
                    dr.Cells(col).Value = vals(row, col)
                Next col
                dgView.Rows.AddRange(New DataGridViewRow() {dr})
            Next row

        End If
        Return True
    End Function
    Public Shared Function dataGridViewtoString(ByRef dgView As DataGridView, Optional wrapStr As Boolean = True, Optional rowSplitChar As String = vbCrLf, Optional fieldSplitChar As String = ",", Optional onlySelectedItems As Boolean = False, Optional getAllListBoxVals As Boolean = False, Optional includeColNames As Boolean = False) As String
        ' The count excludes the new-row placeholder when users may add rows, and a grid with no
        ' data rows returns "" in both modes. Each row's cells are joined by fieldSplitChar, and
        ' every row, including the last, ends with rowSplitChar. A 2x2 grid holding a,b and c,d
        ' gives "a,b" + vbCrLf + "c,d" + vbCrLf with the defaults and no wrapping.
        Dim lng As Long = dgView.Rows.Count
        If dgView.AllowUserToAddRows Then lng -= 1
        If lng = 0 Then Return ""
        Dim c As Integer = dgView.ColumnCount

        Dim s As String = ""
        Dim sln As String = ""
        dataGridViewtoString = s
        Dim cell As String
        If Not onlySelectedItems Then
            For currow As Integer = 0 To lng - 1
                sln = ""
                cell = ""
                For curcol As Integer = 0 To c - 1
                    ' The exact column type is tested. Image columns are written as the literal
                    ' "Icon". Combo cells in columns created as plain DataGridViewColumn with a
                    ' combo template fall to the last branch and lose their option lists.
                    If dgView.Columns(curcol).GetType Is GetType(DataGridViewImageColumn) Then
                        cell = "Icon"
                    ElseIf dgView.Columns(curcol).GetType Is GetType(DataGridViewComboBoxColumn) Then
                        Dim lbc As DataGridViewComboBoxCell = CType(dgView.Rows(currow).Cells(curcol), DataGridViewComboBoxCell)
                        cell = lbc.Value

                        ' Options are appended after "\" in the form dataGridViewStuffer's combo
                        ' branch reads back.
                        If getAllListBoxVals Then
                            For Each li As String In lbc.Items
                                cell &= "\" & li
                            Next
                        End If
                    Else
                        cell = dgView.Rows(currow).Cells(curcol).Value
                    End If


                    If wrapStr Then cell = Utils.wrap(cell, False, False, ",")

                    If curcol <> c - 1 Then cell &= fieldSplitChar
                    sln &= cell
                Next
                s &= sln & rowSplitChar
            Next

        Else
            ' Selected mode walks SelectedRows in collection order, which need not match the rows'
            ' order in the grid.
            For currow As Integer = 0 To dgView.SelectedRows.Count - 1
                sln = ""
                cell = ""
                For curcol As Integer = 0 To c - 1
                    If dgView.Columns(curcol).GetType Is GetType(DataGridViewImageColumn) Then
                        cell = "Icon"
                    ElseIf dgView.Columns(curcol).GetType Is GetType(DataGridViewComboBoxColumn) Then
                        Dim lbc As DataGridViewComboBoxCell = CType(dgView.SelectedRows(currow).Cells(curcol), DataGridViewComboBoxCell)
                        cell = lbc.Value

                        If getAllListBoxVals Then
                            For Each li As String In lbc.Items
                                cell &= "\" & li
                            Next
                        End If
                    Else
                        cell = dgView.SelectedRows(currow).Cells(curcol).Value
                    End If


                    If wrapStr Then cell = Utils.wrap(cell, False, False, ",")

                    If curcol <> c - 1 Then cell &= fieldSplitChar
                    sln &= cell
                Next
                s &= sln & rowSplitChar
            Next

        End If
        Return s
    End Function

    Public Shared Function dataGridViewtoStringArray(ByRef dGrid As DataGridView, Optional onlySelected As Boolean = False, Optional includeColumnHeaders As Boolean = False, Optional getAllListBoxVals As Boolean = False) As String(,)
        dataGridViewtoStringArray = Nothing
        ' The first check subtracts one for the count and one more for a possible placeholder. For
        ' example, 3 rows with AllowUserToAddRows gives 1, which passes, and the all-rows branch
        ' then recalculates it as Rows.Count - 2 = 1, giving two data rows. A grid holding only
        ' the placeholder returns Nothing.
        Dim lng As Long = dGrid.Rows.Count - 1
        If dGrid.AllowUserToAddRows Then lng -= 1
        If lng < 0 Then Return Nothing
        Dim hlist(dGrid.Columns.Count - 1) As String
        For col As Integer = 0 To dGrid.Columns.Count - 1
            Dim h As DataGridViewColumn = dGrid.Columns(col)
            hlist(col) = h.HeaderText
        Next
        If Not onlySelected Then
            Dim c As Integer = dGrid.Columns.Count - 1
            If dGrid.Rows(dGrid.Rows.Count - 1).IsNewRow Then lng = dGrid.Rows.Count - 2

            Dim s(lng, c) As String
            For currow As Integer = 0 To lng
                For curCol As Integer = 0 To c
                    Try
                        If dGrid.Columns(curCol).GetType Is GetType(DataGridViewComboBoxColumn) Then
                            Dim lbc As DataGridViewComboBoxCell = CType(dGrid.Rows(currow).Cells(curCol), DataGridViewComboBoxCell)
                            Dim cel As String = lbc.Value
                            If getAllListBoxVals Then
                                For Each li As String In lbc.Items
                                    cel &= "\" & li
                                Next
                            End If
                            s(currow, curCol) = cel
                        ElseIf dGrid.Columns(curCol).GetType Is GetType(DataGridViewImageColumn) Then
                            s(currow, curCol) = ""
                        Else
                            ' Any cell whose value cannot be converted to a string becomes ""
                            ' through the Catch below, rather than stopping the export.
                            s(currow, curCol) = dGrid.Rows(currow).Cells(curCol).Value
                        End If

                    Catch ex As Exception
                        s(currow, curCol) = ""
                    End Try

                Next
            Next
            ' With headers, row 0 holds the column headers and every data row moves down one.
            If includeColumnHeaders Then
                Dim arr(s.GetUpperBound(0) + 1, Math.Max(s.GetUpperBound(1), hlist.GetUpperBound(0))) As String
                For col As Integer = 0 To hlist.GetUpperBound(0)
                    arr(0, col) = hlist(col)
                Next
                For cr As Integer = 0 To s.GetUpperBound(0)
                    For cc As Integer = 0 To s.GetUpperBound(1)
                        arr(cr + 1, cc) = s(cr, cc)
                    Next
                Next
                Return arr
            Else
                Return s
            End If

        Else
            Dim c As Integer = dGrid.Columns.Count - 1
            lng = dGrid.SelectedRows.Count - 1
            Dim s2(lng, c) As String
            For r As Integer = 0 To lng
                For c2 As Integer = 0 To c
                    Try
                        If dGrid.Columns(c2).GetType Is GetType(DataGridViewComboBoxColumn) Then
                            Dim lbc As DataGridViewComboBoxCell = CType(dGrid.SelectedRows(r).Cells(c2), DataGridViewComboBoxCell)
                            Dim cel As String = lbc.Value
                            If getAllListBoxVals Then
                                For Each li As String In lbc.Items
                                    cel &= "\" & li
                                Next
                            End If
                            s2(r, c2) = cel
                        Else
                            ' Selected mode has no image-column branch: converting an image value
                            ' fails and the Catch stores "".
                            s2(r, c2) = dGrid.SelectedRows(r).Cells(c2).Value
                        End If


                    Catch ex As Exception
                        s2(r, c2) = ""
                    End Try
                Next
            Next

            If includeColumnHeaders Then
                Dim arr(s2.GetUpperBound(0) + 1, Math.Max(s2.GetUpperBound(1), hlist.GetUpperBound(0))) As String
                For col As Integer = 0 To hlist.GetUpperBound(0)
                    arr(0, col) = hlist(col)
                Next
                For cr As Integer = 0 To s2.GetUpperBound(0)
                    For cc As Integer = 0 To s2.GetUpperBound(1)
                        arr(cr + 1, cc) = s2(cr, cc)
                    Next
                Next
                Return arr
            Else
                Return s2
            End If

        End If

    End Function
    ''' <summary>
    ''' Rows come from Rows, including any new-row placeholder, or from SelectedRows, in which case
    ''' ignoreHidden is forced off. They are written in reverse collection order: rows r0, r1, r2
    ''' come out as r2, r1, r0 after the optional header row. Cells whose value is Nothing stay
    ''' Nothing, and whitespace-only values become "".
    ''' </summary>
    Public Shared Function dataGridViewtoStringArrayHeader(dGrid As DataGridView, Optional onlySelected As Boolean = False, Optional includeHeaders As Boolean = False, Optional ignoreHidden As Boolean = False) As String(,)
        If dGrid.Rows.Count - 1 < 0 Then Return Nothing

        Dim datarows As New List(Of DataGridViewRow)
        If Not onlySelected Then

            For Each row As DataGridViewRow In dGrid.Rows
                datarows.Add(row)
            Next
        Else
            For Each row As DataGridViewRow In dGrid.SelectedRows
                datarows.Add(row)
            Next
            ignoreHidden = False

        End If

        Dim lng As Long = datarows.Count - 1
        Dim firstRow As Integer = 0
        If includeHeaders Then
            lng += 1
            firstRow = 1


        End If
        Dim lastcol As Integer = dGrid.Columns.Count - 1
        ' Hidden rows and columns shrink the array before it is allocated, so hidden entries leave
        ' no gaps. Counting over dGrid.Rows matches datarows here because this branch runs only in
        ' all-rows mode.
        If ignoreHidden Then
            For Each r As DataGridViewRow In dGrid.Rows
                If Not r.Visible Then
                    lng -= 1
                End If
            Next
            For Each c As DataGridViewColumn In dGrid.Columns
                If Not c.Visible Then
                    lastcol -= 1
                End If
            Next
        End If
        Dim s(lng, lastcol) As String
        If includeHeaders Then
            Dim idx As Integer = 0
            For col As Integer = 0 To dGrid.Columns.Count - 1
                If Not ignoreHidden OrElse dGrid.Columns(col).Visible Then
                    s(0, idx) = dGrid.Columns(col).HeaderText
                    idx += 1
                End If
            Next
        End If
        Dim currow As Integer = 0
        ' idx advances only for kept columns, so visible cells are packed to the left when hidden
        ' columns are skipped.
        For row As Integer = datarows.Count - 1 To 0 Step -1
            If Not ignoreHidden OrElse datarows(row).Visible Then
                Dim idx As Integer = 0
                For col As Integer = 0 To dGrid.Columns.Count - 1
                    If Not ignoreHidden OrElse datarows(row).Cells(col).OwningColumn.Visible Then
                        Dim cell As DataGridViewCell = datarows(row).Cells(col)

                        If cell.Value IsNot Nothing Then
                            If Not String.IsNullOrWhiteSpace(cell.myValue) Then
                                s(currow + firstRow, idx) = CStr(datarows(row).Cells(col).Value)
                            Else
                                s(currow + firstRow, idx) = ""
                            End If
                        End If
                        idx += 1
                    End If
                Next
                currow += 1

            End If
        Next
        Return s
    End Function
End Class
