''' <summary>
''' Shows rows in a grid as a modal picker and returns the user's choice through shared fields. The
''' constructor resets that shared state and stores the options. Load calls setvars(False) and
''' FormClosed calls setvars(True), both around getsetForm. OK turns the visible selected rows into
''' one string in returnValue, using orderGrid and sortDG to set the row order. Closing is signalled
''' by DialogResult: OK from OK or a cell double-click, Cancel from the timer, Retry from the
''' parameter picker button.
''' </summary>
Public Class dataViewGridForm
    ''' <summary>
    ''' Shared by all instances. The constructor sets it to "" and OK and Cancel set it to Nothing,
    ''' so a timer close leaves "" while the Cancel button leaves Nothing.
    ''' </summary>
    Public Shared returnValue As String = ""
    Public Shared fieldsplitchar As String = ","
    Public Shared rowsplitchar As String = vbNewLine
    ''' <summary>
    ''' When set, its handlerControl(False) is called as this form closes.
    ''' </summary>
    Public Shared dgFilters As dgAddFiltersNew = Nothing
    ''' <summary>
    ''' Shared and set from the constructor's selAll argument. Both setvars and the Shown handler
    ''' read it.
    ''' </summary>
    Public Shared selectAll As Boolean = False
    Private m_basicLoad As Boolean = False
    Private suffix As String = ""
    ''' <summary>
    ''' A brace-delimited selection that is parsed and applied once, in setvars.
    ''' </summary>
    Public Shared selectVal As String = Nothing
    ''' <summary>
    ''' True sorts the returned rows with sortDG. False returns the SelectedRows order reversed.
    ''' </summary>
    Private m_SortSel As Boolean = True
    Private m_hideId As Boolean = True

    Private WithEvents mCMS As ContextMenuStrip
    Public Property CMS As ContextMenuStrip
        Get
            Return mCMS
        End Get
        Set(ByVal value As ContextMenuStrip)
            mCMS = value
        End Set
    End Property

    ''' <summary>
    ''' Clicking the assigned context menu accepts the dialog like OK does.
    ''' </summary>
    Private Sub mCMS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mCMS.Click
        Me.DialogResult = DialogResult.OK

    End Sub

    ''' <summary>
    ''' mode is False when called from Load and True when called from FormClosed. The save suffix is
    ''' passed only when the form is not a common (basic-load) form.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)
        If m_basicLoad Then
            getsetForm(Me, mode, setFormLocationType.resizeFormOnly, False, False, False, "", False, Nothing)
        Else
            getsetForm(Me, mode, setFormLocationType.resizeFormAndControls, False, False, False, suffix, False, Nothing)
        End If

        ' Moves the mouse onto OK only on the load pass. A failed move is reported only in debug
        ' mode.
        If mode = False Then
            Try
                Dim thisCursor As New Cursor(Cursor.Current.Handle)
                ' Integer Point rounds halves to even. OK of size 98x27 gives (49, 14) within the
                ' button, converted to screen coordinates.
                Cursor.Position = cmdOK.PointToScreen(New Point(cmdOK.Width / 2, cmdOK.Height / 2))
            Catch icmd As Exception
                If debugAr Then
                    MsgBox("Failed cursor move")
                End If
            End Try
        End If

        ' This runs during Load, and the Shown handler selects everything again once the form is
        ' visible.
        If selectAll = True Then
            Me.DataGridView.SelectAll()
            myFitColumns(Me.DataGridView)
        End If

        If Not String.IsNullOrWhiteSpace(selectVal) Then
            Dim selSetArray(,) As Object = stringToArray(selectVal, False, "}", "{", -1, -1)
            Dim success As Boolean = selectDataGridRowsByArray(Me.DataGridView, selSetArray, False)
            ' The saved selection is this form's own: a later grid of another list does not take it.
            selectVal = Nothing
        End If
    End Sub

    'Set up new
    Public Sub New(Optional ByVal timerSecs As Integer = Nothing, Optional ByVal addFilters As Boolean = True, Optional ByVal sortSelection As Boolean = True, Optional ByVal saveSuffix As String = "", Optional ByVal showParPicker As Boolean = False, Optional ByVal commonForm As Boolean = False, Optional ByVal hideID As Boolean = True, Optional ByVal selAll As Boolean = False)

        ' This call is required by the designer.
        InitializeComponent()
        HelpProvider1.HelpNamespace = arHelpFile
        Dim ctrlList As List(Of Control) = New List(Of Control)
        ctrlList.Add(Me.cmdCancel)
        ctrlList.Add(Me.cmdOK)
        ctrlList.Add(Me.cmdPickPars)
        Dim grow As growForm = New growForm(Me, Me.DataGridView, False, ctrlList, True)
        Dim cms As New dynamicCMS(Me.DataGridView, "cmsPurge", True, True)

        m_basicLoad = commonForm
        m_SortSel = sortSelection
        selectAll = selAll

        ' An omitted timerSecs is 0, which leaves the timer off. For example, 5 gives a 5000 ms
        ' interval, after which Tick cancels the dialog.
        If timerSecs > 0 Then
            Me.Timer1.Enabled = True
            Me.Timer1.Interval = (timerSecs * 1000)
        End If

        returnValue = ""

        ' The parameter picker button exists on every form but is shown only on request.
        If showParPicker = True Then
            Me.cmdPickPars.Visible = True
        Else
            Me.cmdPickPars.Visible = False
        End If

        m_hideId = hideID
        suffix = saveSuffix
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub dataviewGridForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Not dgFilters Is Nothing Then
            dgFilters.handlerControl(False)
        End If
    End Sub

    Private Sub export(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportToExcelToolStripMenuItem.Click
        Dim outputArr(,) As String = dataGridViewtoStringArray(Me.DataGridView, False, True, False)
        Dim cancelled As Boolean = False

        Dim filename As String = Utils.browseForExcelFile("Export", Nothing, False, "File to export to", False, False, cancelled)
        If filename IsNot Nothing AndAlso Not cancelled Then
            Dim success As Boolean = ExcelWrite(filename, outputArr, Nothing, True, False, False, Nothing, True, False, True, Nothing, False, False, ":")
            If success = True Then
                Call ExcelOpen(filename, False, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each cell value is followed by fieldsplitchar, and trailing separators are then trimmed.
    ''' Rows ("a","b") and ("c", empty) give "a,b" and "c", so a row's trailing empty cells vanish.
    ''' Every cell is included, even ones in hidden ID columns.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Dim myString As String = ""
        returnValue = Nothing

        For Each row As DataGridViewRow In orderGrid()
            For i As Integer = 0 To row.Cells.Count - 1
                If row.Cells(i).Value IsNot Nothing Then
                    myString = myString + (myValue(row.Cells(i))) + fieldsplitchar
                Else
                    myString += fieldsplitchar
                End If
            Next
            myString = myString.trimEnd(fieldsplitchar)
            myString += rowsplitchar
        Next
        myString = myString.trimEnd(rowsplitchar)
        returnValue = myString
    End Sub
    ''' <summary>
    ''' Only selected rows that are visible are returned. Filtered-out rows stay excluded even if
    ''' they are still selected.
    ''' </summary>
    Private Function orderGrid() As List(Of DataGridViewRow)

        Dim unordered As New List(Of DataGridViewRow)

        For Each row As DataGridViewRow In Me.DataGridView.SelectedRows
            If row.Visible = True Then
                unordered.Add(row)
            End If
        Next

        If m_SortSel Then

            unordered.Sort(AddressOf Me.sortDG)
            Return unordered
        Else
            Dim ordered As New List(Of DataGridViewRow)
            For i As Integer = unordered.Count - 1 To 0 Step -1
                ordered.Add(unordered.ElementAt(i))
            Next
            Return ordered
        End If
    End Function
    ''' <summary>
    ''' The key column is the grid's sorted column if there is one. Otherwise it is the first column
    ''' showing a sort glyph, and failing that the first visible column. If the first glyph column
    ''' is hidden, the key stays column 0 and the grid's own SortOrder is used.
    ''' </summary>
    Private Function sortDG(ByVal x As Object, ByVal y As Object)
        Dim firstColumnToSort As Integer = 0
        Dim testSort As SortOrder = Me.DataGridView.SortOrder
        If Not Me.DataGridView.SortedColumn Is Nothing Then
            firstColumnToSort = Me.DataGridView.SortedColumn.Index
        Else ' Find a column showing a sort glyph
            Dim glyphFound As Boolean = False
            For Each dgvc As DataGridViewColumn In Me.DataGridView.Columns
                If Not dgvc.HeaderCell.SortGlyphDirection = 0 Then
                    If dgvc.Visible Then
                        firstColumnToSort = dgvc.Index
                        testSort = dgvc.HeaderCell.SortGlyphDirection
                    End If
                    glyphFound = True
                    Exit For
                End If
            Next

            If Not glyphFound Then
                For Each dgvc As DataGridViewColumn In Me.DataGridView.Columns
                    If dgvc.Visible Then
                        firstColumnToSort = dgvc.Index
                        Exit For
                    End If
                Next
            End If
        End If
        ' Cell values are used directly as IComparable, so both must be of comparable types.
        Dim value1 As System.IComparable = x.Cells(firstColumnToSort).Value
        Dim value2 As System.IComparable = y.Cells(firstColumnToSort).Value

        ' If either value is Nothing, the function ends without a return. That result becomes 0,
        ' so such rows count as equal. A descending order swaps the operands.
        If value1 IsNot Nothing AndAlso value2 IsNot Nothing Then
            If testSort = SortOrder.Descending Then
                Return value2.CompareTo(value1)
            Else
                Return value1.CompareTo(value2)
            End If
        End If
    End Function


    Private Sub SelAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelAll.Click

        For i As Integer = 0 To DataGridView.Rows.Count - 1
            DataGridView.Rows(i).Selected = True
        Next

    End Sub

    Private Sub selNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles selNone.Click
        For i As Integer = 0 To DataGridView.Rows.Count - 1
            DataGridView.Rows(i).Selected = False
        Next
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        returnValue = Nothing
    End Sub

    ''' <summary>
    ''' Double-clicking a header (row index -1) resizes the columns. Double-clicking a cell accepts
    ''' the dialog with that selection.
    ''' </summary>
    Private Sub dataGridView_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView.CellMouseDoubleClick
        If e.RowIndex = -1 Then
            Me.DataGridView.SuspendLayout()

            For Each column As DataGridViewColumn In Me.DataGridView.Columns
                column.Width = column.GetPreferredWidth(DataGridViewAutoSizeColumnMode.DisplayedCells, True)
                Debug.Print(column.Width)
                ' If autosizing leaves any visible column under 10 px, the grid width is split
                ' evenly among the visible columns that have a positive width. For example, 601 px
                ' across 4 columns gives 150.25, which is stored as 150 each.
                If column.Visible = True AndAlso column.Width < 10 Then
                    Dim totalWidth As Integer = Me.DataGridView.Width
                    Dim visCount As Integer = visibleColumns(Me.DataGridView.Columns, True)
                    Dim visWidth As Integer = totalWidth / visCount
                    For Each tmpColumn As DataGridViewColumn In Me.DataGridView.Columns
                        If tmpColumn.Visible = True Then
                            If tmpColumn.Width > 0 Then
                                tmpColumn.Width = visWidth
                            End If
                        End If
                    Next
                    Exit For
                End If
            Next


            Me.DataGridView.ResumeLayout()
        Else
            ' The result is built before DialogResult is set, because setting it closes a modal
            ' form.
            cmdOK_Click(Nothing, Nothing)
            Me.DialogResult = DialogResult.OK
        End If

    End Sub
    Private Sub fixRefForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Call setvars(True)

    End Sub
    Private Sub fixRefForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call setvars(False)
        ' The match is case-sensitive, so "PID" is hidden but "Id" is not.
        If m_hideId Then
            For Each column As DataGridViewColumn In Me.DataGridView.Columns
                If column.HeaderText.Contains("ID") Then
                    column.Visible = False
                End If
            Next
        End If
        cmdOK.Focus()

        Dim thisCursor As New Cursor(Cursor.Current.Handle)
        ' Half-sizes are Doubles, so the sums are rounded when the Point is built. This runs after
        ' setvars, so it replaces the earlier cursor move onto OK.
        Cursor.Position = New Point(Me.Location.X + Me.Width / 2, Me.Location.Y + Me.Height / 2)

    End Sub

    Private Sub cmdPickPars_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPickPars.Click
        ' Retry lets the caller tell a parameter request apart from OK and Cancel.
        Me.DialogResult = DialogResult.Retry
    End Sub

    Private Sub dataGridView_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView.LocationChanged
        ' The grid's top edge is kept at or above y = 40, and any larger Y is pulled back to 40.
        If Me.DataGridView.Location.Y > 40 Then
            Me.DataGridView.Location = New System.Drawing.Point(Me.DataGridView.Location.X, 40)

        End If

    End Sub

    Private Sub dataviewGridForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If selectAll = True Then
            Me.DataGridView.SelectAll()
        End If
    End Sub
End Class
