' Adds a row of ComboBox filter boxes above a DataGridView, one per column, and hides rows whose
' cells don't match the text typed in them. All state is Shared, so one grid and one set of boxes
' are tracked at a time. addFilters finds, reuses or creates boxes named cbFil00, cbFil01 and so
' on. It hooks their TextChanged and the grid's column and scroll events, then restores saved
' texts through getSetFilters. Typing runs filterDGV, which tests rows through compareVals,
' minorCompare and checkLikeMatch and saves the texts. Column and scroll events run updateFilters,
' which moves and resizes the boxes to follow their columns.
Imports System.Drawing
Imports System.Windows.Forms
Public Class dgAddFilters
    Public Shared dgH As Double
    Public Shared dgW As Double
    ''' <summary>
    ''' Form or container holding the grid; boxes are looked up by name in its Controls and added
    ''' there.
    ''' </summary>
    Public Shared dgform As Control
    ''' <summary>
    ''' Boxes in column order: filts(j) filters grid column index j, and updateFilters, filterDGV
    ''' and getSetFilters all rely on that alignment.
    ''' </summary>
    Public Shared filts As New List(Of ComboBox)
    ''' <summary>
    ''' xW is the horizontal step per display position for newly created boxes. xS is the gap
    ''' subtracted from a column width to size its box, so a 100-wide column gets a 90-wide box. xH
    ''' is the unit for box height (2 * xH) and for the vertical offset (3 * xH).
    ''' </summary>
    Public Shared xW As Integer = 100
    Public Shared xS As Integer = 10
    Public Shared xH As Double = 10.0
    ''' <summary>
    ''' Grid currently filtered; the constructor and addFilters replace this initial instance, and
    ''' the event handlers act on whatever grid it holds.
    ''' </summary>
    Public Shared dgv As New DataGridView
    ''' <summary>
    ''' Gate for saving: getSetFilters(True) does nothing while this is False, so text changes made
    ''' while addFilters rebuilds the boxes don't overwrite stored filters.
    ''' </summary>
    Public Shared update As Boolean = False
    ''' <summary>
    ''' Tracks whether the grid handlers are attached; the event handlers and filterDGV check it and
    ''' do nothing while it is False.
    ''' </summary>
    Public Shared handlersEnabled As Boolean = False
    ''' <summary>
    ''' Name of the calling type found by getCallingRoutine; it prefixes the key under which filter
    ''' texts are stored.
    ''' </summary>
    Public Shared callingRoutine As String

    ''' <summary>
    ''' Points the shared grid and form fields at dg; since the fields are Shared, a new instance
    ''' redirects every other use of this class too.
    ''' </summary>
    Public Sub New(ByRef dg As DataGridView)
        dgv = dg
        dgform = dg.Parent
    End Sub

    ''' <summary>
    ''' Returns the declaring type name of the stack frame frameNo levels up, where frame 0 is this
    ''' function. With the default 3 and a call from addFilters, that is the type that called the
    ''' caller of addFilters. A method without a declaring type gives "Unknown".
    ''' </summary>
    Public Shared Function getCallingRoutine(Optional frameNo As Integer = 3) As String
        Dim stackTrace = New StackTrace()
        Dim method = stackTrace.GetFrame(frameNo).GetMethod()
        If Not method.DeclaringType Is Nothing Then
            getCallingRoutine = method.DeclaringType.Name
        Else
            getCallingRoutine = "Unknown"
        End If
        Return getCallingRoutine
    End Function
    ''' <summary>
    ''' Builds a fresh context menu with one Clear All Filters item on each addFilters call; because
    ''' t1Pub is declared WithEvents, assigning it moves the Handles t1Pub.Click binding of clear to
    ''' the new item.
    ''' </summary>
    Public Shared Sub addCMS()
        cmsPub = New ContextMenuStrip With {.Name = "cmsClear"}
        t1Pub = New ToolStripMenuItem() With {.Name = "ClearAll", .Text = "Clear All Filters"}
        cmsPub.Items.Add(t1Pub)
    End Sub

    Public Shared WithEvents t1Pub As ToolStripMenuItem

    Public Shared WithEvents cmsPub As ContextMenuStrip

    ''' <summary>
    ''' Blanks every box; each text that changes fires TextChanged, so while handlers are enabled
    ''' the grid is refiltered and the empty texts are saved.
    ''' </summary>
    Public Shared Sub clear(s As Object, e As EventArgs) Handles t1Pub.Click
        For Each x In filts
            x.Text = ""
        Next
    End Sub


    ''' <summary>
    ''' Attaches filter boxes to dg by one of three paths: reattach named boxes on the form when the
    ''' tracked grid has a differently named parent, refresh existing boxes when cbFil00 is present
    ''' and clearFilters is False, or create and place boxes. vals holds cell texts as (row,
    ''' column). adjustDGV shrinks and shifts the grid to make room, and yAdjust sets how far above
    ''' the grid the boxes sit, with 0 meaning 30.
    ''' </summary>
    Public Shared Sub addFilters(ByRef dg As DataGridView, vals As String(,), adjustDGV As Boolean, Optional silent As Boolean = True, Optional yAdjust As Integer = 0, Optional clearFilters As Boolean = False)
        addCMS()
        ' Captured first so that every path below stores and restores filters under this caller's
        ' key.
        callingRoutine = dgAddFilters.getCallingRoutine
        mYadjust = yAdjust
        'Get Form from DGV
        If vals Is Nothing Then
            ' With no values supplied, they are read from the grid itself.
            vals = formControls.dataGridViewtoStringArray(dg, False, False, False)
        End If
        ' Saving stays off until the boxes are wired; each of the three paths sets it back to True
        ' at its end, while the early exit below leaves it False.
        update = False
        If dg Is Nothing OrElse vals Is Nothing Then
            If Not silent Then
                MsgBox("DataGrid or Data is nothing. Filtering has not been applied.")
            End If
            Exit Sub
        End If
        dgform = dg.Parent
        If Not dgv Is Nothing AndAlso Not dgform Is Nothing Then
            ' Reattach path: taken when the tracked grid's parent name differs from the new form's
            ' name.
            If Not dgv.Parent Is Nothing AndAlso dgv.Parent.Name <> dgform.Name Then
                filts.Clear()
                Dim ctrlFound As Boolean = False
                ' Handlers come off the old grid before dgv is reassigned, otherwise they would
                ' stay attached to it.
                handlerControl(False)
                dgv = dg
                ' Names carry the index as two digits, e.g. column 3 gives cbFil03 and column 12
                ' gives cbFil12; combobox_textchanged reads those two digits back to find the
                ' column.
                For j = 0 To System.Math.Min(vals.GetUpperBound(1), (dgv.ColumnCount - 1))
                    Dim s As String = j.ToString
                    If j < 10 Then s = "0" & j
                    Dim fltr As String = "cbFil" & s
                    If Not dgform.Controls(fltr) Is Nothing Then
                        AddHandler dgform.Controls(fltr).TextChanged, AddressOf combobox_textchanged
                        dgform.Controls(fltr).ContextMenuStrip = cmsPub
                        filts.Add(dgform.Controls(fltr))
                        ctrlFound = True
                    Else
                        ' Without cbFil00 the form has no boxes and the search stops; later gaps
                        ' are just skipped.
                        If j = 0 Then Exit For
                    End If
                Next
                ' Any box found ends the call here, with handlers on but without refreshing lists
                ' or restoring saved texts.
                If ctrlFound Then
                    handlerControl(True)
                    update = True
                    Exit Sub
                End If
            End If
        End If
        ' Refresh path: boxes beyond the grid's column count are removed, boxes of hidden columns
        ' are hidden, and the rest get fresh drop-down values.
        If Not dgform.Controls("cbFil00") Is Nothing AndAlso clearFilters = False Then
            Dim boxMissing As Boolean = False
            For j = 0 To vals.GetUpperBound(1)
                Dim s As String = j.ToString
                If j < 10 Then s = "0" & j
                Dim fltr As String = "cbFil" & s
                Dim box As ComboBox = dgform.Controls(fltr)
                If box Is Nothing Then
                    boxMissing = True
                    ' One missing name sends control on to the creation path, which reuses the
                    ' boxes it finds and builds the missing ones.
                    Exit For
                End If
                If j > (dg.ColumnCount - 1) Then
                    dgform.Controls.Remove(box)
                Else
                    If Not dg.Columns(j).Visible Then
                        box.Visible = False
                    Else
                        setListBoxData(vals, j, box)
                    End If
                End If
            Next
            If Not boxMissing Then
                ' Handlers are detached only if attached and before dgv changes, so they come off
                ' the grid they were added to.
                If handlersEnabled Then handlerControl(False)
                dgv = dg
                filts.Clear()
                For j = 0 To System.Math.Min(vals.GetUpperBound(1), (dgv.ColumnCount - 1))
                    Dim s As String = j.ToString
                    If j < 10 Then s = "0" & j
                    Dim box As ComboBox = dgform.Controls("cbFil" & s)
                    box.ContextMenuStrip = cmsPub
                    ' Removing before adding keeps exactly one TextChanged subscription per box
                    ' when addFilters runs again on the same boxes.
                    RemoveHandler box.TextChanged, AddressOf combobox_textchanged
                    AddHandler box.TextChanged, AddressOf combobox_textchanged
                    filts.Add(box)
                Next
                handlerControl(True)
                ' Restores saved texts after handlers are on, so any text that changes fires
                ' TextChanged and filters the grid; update is still False, so that pass saves
                ' nothing.
                getSetFilters(False)
                update = True
                Exit Sub
            End If
        End If

        dgv = dg
        filts.Clear()
        Dim rowHeadAdj As Integer = 0
        If dgv.RowHeadersVisible Then
            rowHeadAdj = dgv.RowHeadersWidth
        End If


        ' Default vertical offset is 3 * xH = 30 pixels above the grid.
        If mYadjust = 0 Then
            mYadjust = 3 * xH
        End If
        ' The grid loses 2 * xH = 20 pixels of height and moves down 30, so boxes placed at the
        ' new top minus 30 land at its old top.
        If adjustDGV Then
            dgv.Height -= (2 * xH)
            mYadjust = 3 * xH
            dgv.Location = New Point(dgv.Location.X, dgv.Location.Y + mYadjust)
        End If

        For j = 0 To System.Math.Min(vals.GetUpperBound(1), (dgv.ColumnCount - 1))
            Dim s As String = j.ToString
            If j < 10 Then s = "0" & j
            Dim fltr As String = "cbFil" & s
            ' Initial position steps by display order: a 41-pixel row header and DisplayIndex 2
            ' give 41 + 10 + 2 * 100 = 251. updateFilters later moves the box to the real column
            ' position.
            Dim loc As New Point(rowHeadAdj + xS + (dgv.Columns(j).DisplayIndex * xW), dgv.Location.Y - mYadjust)
            Dim filter As ComboBox = Nothing
            Try
                ' A box already on the form under this name is reused rather than created.
                filter = dgform.Controls(fltr)
            Catch ex As Exception

            End Try

            If filter Is Nothing Then
                filter = New ComboBox With {
                    .Name = fltr,
                    .FormattingEnabled = True,
                    .Location = loc,
                    .Size = New Size(xW - xS, xH * 2),
                    .TabIndex = 0
                }
            End If
            ' Sized to the column less the xS gap, e.g. a 120-wide column gets a 110-wide box.
            filter.Width = (dgv.Columns(j).Width - xS)
            If Not dg.Columns(j).Visible Then
                filter.Visible = False
            Else
                setListBoxData(vals, j, filter)
            End If
            ' Sorted keeps the distinct values from setListBoxData in alphabetical order in the
            ' drop-down.
            filter.Sorted = True
            filter.ContextMenuStrip = cmsPub
            dgform.Controls.Add(filter)
            AddHandler dgform.Controls(fltr).TextChanged, AddressOf combobox_textchanged
            filts.Add(dgform.Controls(fltr))
        Next
        ' Widening then narrowing column 0 by one pixel leaves its width unchanged but raises
        ' ColumnWidthChanged twice; errors, such as on a grid with no columns, are ignored.
        Try
            dgv.Columns(0).Width += 1
        Catch ex As Exception

        End Try
        Try
            dgv.Columns(0).Width -= 1
        Catch ex As Exception

        End Try
        update = True
        ' Handlers go on after update is True, so the texts restored next both filter the grid and
        ' are saved.
        handlerControl(True) 'enable handlers
        getSetFilters(False)
    End Sub
    ''' <summary>
    ''' Vertical gap in pixels between the boxes and the grid's top, shared by addFilters and
    ''' updateFilters; 0 means use the 30-pixel default.
    ''' </summary>
    Public Shared mYadjust As Integer

    ''' <summary>
    ''' Attaches or detaches the width, display index, state and scroll handlers on the grid dgv
    ''' holds at call time and records this in handlersEnabled; callers must detach before
    ''' reassigning dgv.
    ''' </summary>
    Public Shared Function handlerControl(enable As Boolean)
        If enable Then
            AddHandler dgv.ColumnWidthChanged, AddressOf dgvcolWidth_Changed
            AddHandler dgv.ColumnDisplayIndexChanged, AddressOf dgvcolDisplayIndex_Changed
            AddHandler dgv.ColumnStateChanged, AddressOf dgvcolState_Changed
            AddHandler dgv.Scroll, AddressOf dgv_Scroll
            handlersEnabled = True
            Debug.Print("Enabled")
        Else
            handlersEnabled = False
            RemoveHandler dgv.ColumnWidthChanged, AddressOf dgvcolWidth_Changed
            RemoveHandler dgv.ColumnDisplayIndexChanged, AddressOf dgvcolDisplayIndex_Changed
            RemoveHandler dgv.ColumnStateChanged, AddressOf dgvcolState_Changed
            RemoveHandler dgv.Scroll, AddressOf dgv_Scroll
            Debug.Print("Disabled")
        End If
    End Function
    ''' <summary>
    ''' mode True saves, joining each column's header and box text as header|text with { between
    ''' entries; mode False loads the string for the same key. Both then apply the string to the
    ''' boxes, turning non-blank boxes and the grid lines light green when any filter is set. The
    ''' key is callingRoutine, a dash and the form name.
    ''' </summary>
    Public Shared Function getSetFilters(mode As Boolean)

        Dim saveStr As String = ""
        ' With no boxes, the call is still made with an empty string keyed by dgform's name, and
        ' nothing is applied.
        If filts Is Nothing OrElse filts.Count = 0 Then
            Utils.getSetStrVar("DGFilters", saveStr, callingRoutine & "-" & dgform.Name, mode, "", False, Nothing)
            Exit Function
        End If

        If mode Then ' get filters
            ' Saves are skipped while addFilters is still wiring boxes.
            If Not update Then Exit Function
            For j = 0 To System.Math.Min(filts.Count, dgv.Columns.Count) - 1
                saveStr &= (dgv.Columns(j).HeaderText & "|" & filts(j).Text) & "{"
            Next
            ' Drops the trailing { added after the last entry.
            saveStr = saveStr.Substring(0, saveStr.Length - 1)
            Utils.getSetStrVar("DGFilters", saveStr, callingRoutine & "-" & filts(0).Parent.Name, mode, "", False, Nothing)
        Else
            ' The split below expects this load call to have filled saveStr; an empty string
            ' yields one blank entry, which clears the first box.
            Utils.getSetStrVar("DGFilters", saveStr, callingRoutine & "-" & filts(0).Parent.Name, mode, "", False, Nothing)
        End If

        Dim sList() As String = saveStr.Split("{")
        Dim filtFound As Boolean = False
        ' Entries are applied by position, not by header, so box j takes entry j even if columns
        ' were renamed or reordered since saving.
        For j = 0 To System.Math.Min(filts.Count - 1, sList.GetUpperBound(0))
            Dim val As String()
            ' Splitting into at most two parts keeps OR filters intact: "Name|a|b" gives header
            ' "Name" and text "a|b".
            val = sList(j).Split(New Char() {"|"c}, 2)
            ' An entry without a separator is applied whole as the box text.
            If val.GetUpperBound(0) = 0 Then
                filts(j).Text = sList(j)
                If String.IsNullOrWhiteSpace(sList(j)) Then
                    filts(j).BackColor = Drawing.SystemColors.Window
                Else
                    filts(j).BackColor = Color.LightGreen
                    filtFound = True
                End If

            Else
                filts(j).Text = val(1)
                If String.IsNullOrWhiteSpace(val(1)) Then
                    filts(j).BackColor = Drawing.SystemColors.Window
                Else
                    filts(j).BackColor = Color.LightGreen
                    filtFound = True
                End If
            End If

        Next
        If filtFound = True Then
            dgv.GridColor = Color.LightGreen
        Else
            dgv.GridColor = Drawing.SystemColors.ControlDark
        End If

    End Function
    ''' <summary>
    ''' Returns the column shown at display position di, or Nothing when no column has it.
    ''' </summary>
    Public Shared Function getColatDisplayedIndex(di As Integer, dg As DataGridView) As DataGridViewColumn
        For Each dc As DataGridViewColumn In dg.Columns
            If dc.DisplayIndex.Equals(di) Then Return dc
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Fills lb with the distinct non-blank values of column index, unless they are too varied to
    ''' be useful. The distinct count is divided by the array's last row index and compared with
    ''' percent / 100. With 10 rows (last index 9), 8 distinct values give 0.89 &gt; 0.6 and the
    ''' list is emptied; 3 give 0.33 and those values are added.
    ''' </summary>
    Public Shared Function setListBoxData(str As String(,), index As Integer, ByRef lb As ComboBox, Optional percent As Double = 60) As Boolean
        Dim tList As New List(Of String)
        Dim upper As Integer = str.GetUpperBound(0)
        For j = 0 To upper
            ' Blank values count among the distinct ones here but are not added to the list.
            If Not tList.Contains(str(j, index)) Then
                tList.Add(str(j, index))
            End If
        Next

        If (tList.Count / str.GetUpperBound(0)) > (percent / 100) Then
            lb.Items.Clear()
            Return False
        Else
            lb.Items.Clear()
            For Each tStr In tList
                If Not String.IsNullOrWhiteSpace(tStr) Then lb.Items.Add(tStr)
            Next
        End If
    End Function
    ''' <summary>
    ''' Realigns the boxes after a column or scroll change, with handlers detached first because
    ''' moving and resizing could raise the same events again. The changed column's box is resized,
    ''' then every box is hidden, shown or moved to match its column's on-screen rectangle. Outside
    ''' scrolling, the rows are then refiltered and texts saved.
    ''' </summary>
    Public Shared Sub updateFilters(locCol As DataGridViewColumn, Optional scrollEvent As Boolean = False)
        handlerControl(False)
        Debug.Print(locCol.Name)
        Dim dgIndex As Integer = locCol.Index
        Dim ColW As Double = locCol.Width
        Dim lbW As Double
        ' A column with no matching box leaves everything as is and reattaches the handlers.
        Try
            lbW = filts(dgIndex).Width
        Catch ex As Exception
            handlerControl(True)
            Exit Sub
        End Try
        lbW = ColW - xS
        filts(dgIndex).Width = lbW
#Region "Get DataGridView Info"
        Dim locDG As DataGridView = locCol.DataGridView()
        Dim locLoc As Point = locDG.Location
        Dim colls As DataGridViewColumnCollection = locDG.Columns
        ' Columns keyed by DisplayIndex, so the loop below visits them left to right as shown.
        Dim sL As New SortedList(Of Integer, DataGridViewColumn)
        For Each c As DataGridViewColumn In locDG.Columns
            sL.Add(c.DisplayIndex, c)
        Next

        Dim colLoc As New List(Of Integer)
        Dim Cum As Integer = locLoc.X
        If locDG.RowHeadersVisible Then
            Cum += locDG.RowHeadersWidth
        End If
        colLoc.Add(Cum)
        For j = 0 To sL.Count - 1
            If Not sL.ElementAt(j).Value.Visible Then
                colLoc.Add(Cum)
            Else
                Cum += sL.ElementAt(j).Value.Width
                colLoc.Add(Cum)
            End If

        Next
        If mYadjust = 0 Then
            mYadjust = 3 * xH
        End If

        ' Boxes are indexed by the column's Index, not its display position, matching how filts
        ' was built.
        For j = 0 To System.Math.Min(filts.Count, sL.Count) - 1
            Try
                Dim currCol As DataGridViewColumn = sL.ElementAt(j).Value
                Dim di As Integer = currCol.Index
                If Not currCol.Visible Then
                    filts(di).Visible = False
                Else
                    filts.ElementAt(di).Visible = True
                    Dim loc As Point
                    ' Rectangle of the column within the visible area; with False, a partly
                    ' scrolled-off column gives a narrower rectangle than its width.
                    Dim rect = locDG.GetColumnDisplayRectangle(di, False)
                    Dim left = rect.Location.X
                    ' Columns at the left edge or only partly shown get their box parked at the
                    ' grid's top-left corner, e.g. a grid at (20, 80) puts it at (21, 81). Others
                    ' sit at the column's left edge, mYadjust above the grid.
                    If left <= 1 Or rect.Width <> currCol.Width Then
                        loc = New Point(locDG.Location.X + 1, locDG.Location.Y + 1)
                        filts(currCol.Index).Location = loc
                    Else

                        loc = New Point(locDG.Location.X + left, locDG.Location.Y - mYadjust)
                        filts(currCol.Index).Location = loc
                        filts(currCol.Index).Visible = True
                    End If

                End If


            Catch ex As Exception

            End Try

        Next
        handlerControl(True)
        ' Scroll events only move boxes; other events also refilter and save, since hiding a
        ' column changes which boxes count.
        If Not scrollEvent Then
            filterDGV(1, "Dummy", locDG)
            getSetFilters(True)  'Save Filters
        End If
        filtLocations()
#End Region
    End Sub

    Public Shared Sub filtLocations()
    End Sub
    ''' <summary>
    ''' Index of the first visible row, or -1 when every row is hidden or there are none.
    ''' </summary>
    Public Shared Function getFirstVisRow(dg As DataGridView) As Integer
        For Each dr As DataGridViewRow In dg.Rows
            If dr.Visible Then Return dr.Index
        Next
        Return -1
    End Function

    Public Shared Sub dgv_Scroll(sender As Object, e As ScrollEventArgs)
        If handlersEnabled Then
            ' Scrolling has no column of its own, so column 0 is passed and scrollEvent skips
            ' refiltering.
            updateFilters(dgv.Columns(0), True)
        End If


    End Sub

    ''' <summary>
    ''' Column state, display index and width changes all pass the affected column to updateFilters.
    ''' </summary>
    Public Shared Sub dgvcolState_Changed(sender As Object, e As DataGridViewColumnStateChangedEventArgs)
        If handlersEnabled Then
            updateFilters(e.Column)
        End If
    End Sub

    Public Shared Sub dgvcolDisplayIndex_Changed(sender As Object, e As DataGridViewColumnEventArgs)
        If handlersEnabled Then
            updateFilters(e.Column)
        End If
    End Sub

    Public Shared Sub dgvcolWidth_Changed(sender As Object, e As DataGridViewColumnEventArgs)
        If handlersEnabled Then
            updateFilters(e.Column)

        End If
    End Sub

    ''' <summary>
    ''' The column index comes from the last two characters of the box name, e.g. cbFil07 gives 7.
    ''' filterDGV then reapplies all boxes, not only this one, and the texts are saved.
    ''' </summary>
    Public Shared Sub combobox_textchanged(sender As Object, e As EventArgs)
        If handlersEnabled Then
            Dim TB As ComboBox = TryCast(sender, ComboBox)
            filterDGV(CInt(TB.Name.Substring(TB.Name.Length - 2)), TB.Text, dgv)
            getSetFilters(True) 'save filters 

        End If
    End Sub

    Public Shared Function listFilts()
        For Each fl In filts
        Next
    End Function

    ''' <summary>
    ''' Shows a row only if, for every visible box with non-blank text, its cell at the same column
    ''' index is non-null and matches that text through compareVals. With no active box, every row
    ''' is shown again. Each pass reads all boxes, so it works the same whichever col and val are
    ''' passed.
    ''' </summary>
    Public Shared Sub filterDGV(col As Integer, val As String, ByRef dgv As DataGridView)

        If Not handlersEnabled Then
            Exit Sub
        End If
        If filtsActive() Then
            ' Only columns that have both a grid column and a box are tested.
            Dim colU As Integer = System.Math.Min(dgv.ColumnCount, filts.Count) - 1

            For Each row As DataGridViewRow In dgv.Rows
                ' The new-row entry ends the pass; in a grid that shows it, it is the last row.
                If row.IsNewRow Then Exit Sub
                Dim include As Boolean = True

                For j = 0 To colU
                    If filts(j).Visible Then
                        Dim filt As String = filts(j).Text
                        If Not String.IsNullOrWhiteSpace(filt) Then
                            Dim cel As DataGridViewCell = row.Cells(j)
                            If Not cel.Value Is Nothing Then

                                ' The filter text is lowercased and ignCase is True, so matching
                                ' ignores case; the cell value is converted to String for the
                                ' call.
                                If compareVals(cel.Value, filt.ToLower, True) Then
                                    Continue For
                                Else
                                    include = False
                                    Exit For
                                End If
                            Else
                                include = False
                                Exit For
                            End If

                        End If
                    End If
                Next
                Try
                    ' Visible is set only when it differs, avoiding needless layout work;
                    ' DataGridView can throw for rows it can't hide, such as the current row of a
                    ' bound grid, and those rows keep their state.
                    If row.Visible <> include Then
                        row.Visible = include
                    End If
                Catch ex As Exception

                End Try
            Next
        Else

            ' Layout is suspended while every hidden row is shown again, then redone once.
            dgv.SuspendLayout()
            Try
                For Each row As DataGridViewRow In dgv.Rows
                    If Not row.Visible Then row.Visible = True
                Next
            Catch ex As Exception
                Debug.Print("Hi")
            End Try

            dgv.ResumeLayout()
            dgv.PerformLayout()
        End If
    End Sub
    ''' <summary>
    ''' True when at least one visible box has non-blank text.
    ''' </summary>
    Public Shared Function filtsActive() As Boolean
        For i = 0 To filts.Count - 1
            If filts(i).Visible AndAlso Not String.IsNullOrWhiteSpace(filts(i).Text) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Splits the filter on &amp; or |, with &amp; taking precedence: "a&amp;b" needs both parts to
    ''' match, "a|b" either. Mixed text splits on &amp; only, so "a&amp;b|c" checks "a" and then
    ''' "b|c" as one literal part.
    ''' </summary>
    Public Shared Function compareVals(val As String, equation As String, Optional ignCase As Boolean = True) As Boolean
        If equation.Contains("&") Then
            Dim eq() As String = equation.Split("&")
            For i = 0 To eq.GetUpperBound(0)
                If minorCompare(val, eq(i), ignCase) Then
                    Continue For
                Else
                    Return False
                End If
            Next
            Return True
        ElseIf equation.Contains("|") Then
            Dim eq() As String = equation.Split("|")
            For i = 0 To eq.GetUpperBound(0)
                If minorCompare(val, eq(i), ignCase) Then
                    Return True
                Else
                    Continue For

                End If
            Next
            Return False
        Else
            Return minorCompare(val, equation, ignCase)
        End If

    End Function

    ''' <summary>
    ''' Matches one filter term against val, with a leading marker choosing the test. &lt; and &gt;
    ''' compare the first numbers from Utils.findFirstNum, testing whether val's is &lt;= or &gt;=
    ''' the term's. ! negates the rest, ^ means starts with, $ or ~ means ends with, and anything
    ''' else means contains. Wildcards switch the ^, $, ~ and default tests to a Like match.
    ''' </summary>
    Public Shared Function minorCompare(val As String, equation As String, Optional ignCase As Boolean = True) As Boolean

        Dim wasLikeChar As Boolean
        ' A blank term matches everything.
        If String.IsNullOrWhiteSpace(equation) Then
            Return True
        End If

        equation = equation.Trim
        Dim likeCheck As String = equation.Last
        ' A trailing $ or ~ is moved to the front, so "abc$" becomes "$abc" and is treated as ends
        ' with.
        If likeCheck = "$" Or likeCheck = "~" Then  'endswith
            equation = equation.trimEnd(likeCheck)
            equation = likeCheck & equation 'move the trailing marker to the start
        End If
        Select Case equation(0)
            Case "<"
                Dim num As Integer = equation.Length
                ' A lone < has no number to compare and matches every value; > alone does the same
                ' below.
                If num.Equals(1) Then
                    Return True
                Else
                    Dim firstNum As Double = Utils.findFirstNum(val, 1)
                    Dim secNum As Double = Utils.findFirstNum(equation.Substring(1), 1)
                    If Not String.IsNullOrWhiteSpace(firstNum) And Not String.IsNullOrWhiteSpace(secNum) Then
                        Return firstNum <= secNum
                    Else
                        Return False
                    End If
                End If
            Case ">"
                Dim num As Integer = equation.Length
                If num.Equals(1) Then
                    Return True
                Else
                    Dim firstNum As Double = CDbl(Utils.findFirstNum(val, 1))
                    Dim secNum As Double = CDbl(Utils.findFirstNum(equation.Substring(1), 1))
                    Return firstNum >= secNum

                End If

            Case "!"
                Dim eq = equation.TrimStart("!")
                If String.IsNullOrWhiteSpace(eq) Then Return True
                ' The negated term is matched ignoring case whatever ignCase is, e.g. "!abc" hides
                ' values containing abc.
                Return Not (minorCompare(val, eq, True))
            Case "^" 'starts with filter
                Dim eq As String = equation.TrimStart("^")
                If String.IsNullOrWhiteSpace(eq) Then Return True
                wasLikeChar = False
                Dim wcMatch As Boolean = checkLikeMatch(val, eq, ignCase, wasLikeChar)
                If wasLikeChar Then Return wcMatch
                If ignCase Then
                    ' Starts with: "^ab" matches "abc" but not "cab".
                    Return val.ToLower.IndexOf(eq.ToLower) = 0
                Else
                    Return val.IndexOf(eq) = 0
                End If

            Case "$", "~" 'ends with filter
                ' Both markers are stripped, whichever one was moved to the front.
                Dim eq As String = equation.TrimStart("~").TrimStart("$")
                If String.IsNullOrWhiteSpace(eq) Then Return True
                wasLikeChar = False

                Dim wcMatch As Boolean = checkLikeMatch(val, eq, ignCase, wasLikeChar)
                If wasLikeChar Then Return wcMatch

                Dim eqLen As Integer = eq.Length

                ' A term longer than the value can't be its ending: "$xyz" against "yz" is False.
                If eqLen <= val.Length Then
                    Dim end0f As String = val.Substring(val.Length - eqLen)
                    If ignCase Then
                        Return end0f.ToLower.Equals(eq.ToLower)
                    Else
                        Return end0f.Equals(eq)
                    End If
                Else
                    Return False
                End If
            Case Else
                Dim wasLikeChar2 As Boolean = False
                ' Default test: "ab" matches any value containing ab; with wildcards, the whole
                ' value must fit the pattern.
                Dim wCardMatch As Boolean = checkLikeMatch(val, equation, ignCase, wasLikeChar2)
                If wasLikeChar2 Then
                    Return wCardMatch
                Else
                    If ignCase Then
                        Return val.ToLower.Contains(equation.ToLower)
                    Else
                        Return val.Contains(equation)
                    End If

                End If

        End Select
    End Function

    ''' <summary>
    ''' With ?, * or # in the term, uses VB Like, where ? is one character, * any run and # one
    ''' digit, and the pattern must cover the whole value: "ab*" matches "abc" but not "xabc".
    ''' Without those characters it falls back to a contains test. usesLike tells the caller which
    ''' test ran.
    ''' </summary>
    Public Shared Function checkLikeMatch(val As String, equation As String, ignCase As Boolean, ByRef usesLike As Boolean) As Boolean
        If equation.Contains("?") Or equation.Contains("*") Or equation.Contains("#") Then
            usesLike = True
            If ignCase Then
                ' Both sides are lowercased so the Like match ignores case.
                val = val.ToLower
                equation = equation.ToLower
            End If
            If val Like equation Then
                Return True
            Else
                Return False
            End If
        Else
            usesLike = False
            If ignCase Then
                Return val.ToLower.Contains(equation.ToLower)
            Else
                Return val.Contains(equation)
            End If
        End If
    End Function
End Class
