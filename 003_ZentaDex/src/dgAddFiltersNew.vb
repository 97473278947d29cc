' Builds a row of filter combo boxes above a DataGridView, one per column, named cbFil00, cbFil01
' and so on, placed in the grid's parent control and paired with their columns in LinkedFilts.
' Text typed into a combo runs filterDGV, which hides every row that some active filter rejects,
' using the small operator language in compareVals and minorCompare. Filter texts and the chosen
' column list are stored through getSetStrVar, keyed by callingRoutine and the parent's name,
' saved on text changes and on closing, and reloaded during construction and when the form is
' shown. Grid events (width, display index, state, scroll, rows added) are attached and detached
' together by handlerControl, and every handler checks handlersEnabled, so the code's own changes
' to widths, texts and rows do not run back into the filtering. The constructors must run
' setSizeModes, setDGForm, the context menu setup and callingRoutine before addFilters.
Imports System.Windows.Forms.DataGridView
Imports System.Drawing

Public Class dgAddFiltersNew
    ''' <summary>
    ''' Pairs each filter combo with its grid column. After a full build in addFilters, position i
    ''' matches column i; filtsActive and refillValues rely on this.
    ''' </summary>
    Private mfilts As New List(Of myLinkedFilter)
    Public Property mUsedEles As List(Of Autodesk.Revit.DB.Element)
    Public Property mAllPars As List(Of String)
    Public Property usedPars As List(Of String)
    Public Property mDefaultPars As List(Of String)
    ''' <summary>
    ''' Horizontal pitch used for new combos: x = row header width + xS + DisplayIndex * xW, so
    ''' DisplayIndex 2 with a 41-pixel row header gives 41 + 10 + 200 = 251.
    ''' </summary>
    Private xW As Integer = 100
    ''' <summary>
    ''' Gap kept between combos: each combo is its column's width minus xS.
    ''' </summary>
    Private xS As Integer = 10
    ''' <summary>
    ''' Three times this value (30 pixels) is the default band above the grid where the combos sit,
    ''' and a new combo starts 2 * xH high.
    ''' </summary>
    Private xH As Double = 10
    Private dgH As Double
    Private dgW As Double
    ''' <summary>
    ''' Set by dgv_ColumnDisplayIndexChanged and cleared in updateFilters, so a column drag saves
    ''' the filters without filtering the rows again.
    ''' </summary>
    Private moveColEvent As Boolean = False
    Public Property LinkedFilts As List(Of myLinkedFilter)
        Get
            Return mfilts
        End Get
        Set(value As List(Of myLinkedFilter))
            mfilts = value
        End Set
    End Property
    ''' <summary>
    ''' The combos are added to and looked up in this immediate parent of the grid, not the form.
    ''' </summary>
    Private WithEvents dgParent As Control
    ''' <summary>
    ''' Topmost ancestor of the grid when it is a Form; its Load, Shown and FormClosing events
    ''' restore and save the filter state.
    ''' </summary>
    Private WithEvents dgMainForm As Form
    ''' <summary>
    ''' The constructors replace this initial instance with the caller's grid, which moves the
    ''' Handles bindings onto that grid.
    ''' </summary>
    Private WithEvents dgv As New System.Windows.Forms.DataGridView
    ''' <summary>
    ''' getSetFilters(True) writes only while this is True; it is set after a build and around each
    ''' filter text change.
    ''' </summary>
    Private update As Boolean = False
    Private allowCMSParameterPick As Boolean = False
    ''' <summary>
    ''' Constructor for grids driven by a parameter list: it reads the saved column list before
    ''' addFilters, so when usedPars exists, addFilters lets refillValues(False) query the values
    ''' again. defaultParsIn must not be Nothing, because .ToList is called on it.
    ''' </summary>
    Public Sub New(ByRef dg As DataGridView, allparsIn() As String, defaultParsIn() As String, elementsToUse As List(Of Autodesk.Revit.DB.Element), adjustDGV As Boolean,
                   Optional silent As Boolean = True, Optional yAdjust As Integer = 0, Optional locclearFilters As Boolean = False, Optional useParPickerCMS As Boolean = True,
                   Optional CallingRoutineIn As String = Nothing, Optional CMSselectPars As Boolean = True)
        dgv = dg
        ' Column autosizing is switched off while the combos are placed so that column widths stay
        ' fixed; dgMainForm_Load restores the saved modes.
        setSizeModes(setSaveAutosize.SaveAndClear)
        dgv.AllowUserToOrderColumns = True
        allowCMSParameterPick = CMSselectPars
        setDGForm(dg)
        ' FormClosing is also handled by mainForm_FormClosing through Handles, so both run when
        ' the form closes.
        If dgMainForm IsNot Nothing Then AddHandler dgMainForm.FormClosing, AddressOf formClosing
        createCMS()
        createCMSTyp()
        ' With useParPickerCMS True (the default), the grid's own context menu is replaced even if
        ' it already had one.
        If dg.ContextMenuStrip Is Nothing Or useParPickerCMS = True Then
            dg.ContextMenuStrip = cmsTyp
        End If
        ' The callingRoutine setter keeps only the first non-blank value, so this assignment is
        ' part of the key for all saved strings.
        If CallingRoutineIn Is Nothing Then
            callingRoutine = getCallingRoutine()
        Else
            callingRoutine = CallingRoutineIn
        End If
        If allparsIn IsNot Nothing Then
            mAllPars = allparsIn.ToList
        End If
        mDefaultPars = defaultParsIn.ToList
        mUsedEles = elementsToUse
        getSetUsedParameters(False)
        ' VB is case-insensitive, so this sets the ClearFilters property; when True,
        ' getSetFilters(0) does not load saved filter texts.
        clearFilters = locclearFilters
        addFilters(dg, Nothing, adjustDGV, silent, yAdjust, locclearFilters)
    End Sub
    Private WithEvents mcmsPub As ContextMenuStrip
    Public Property cmsPub As ContextMenuStrip
        Get
            Return mcmsPub
        End Get
        Set(value As ContextMenuStrip)
            mcmsPub = value
        End Set
    End Property
    Private WithEvents mt1Pub As ToolStripMenuItem
    Public Property t1pub As ToolStripMenuItem
        Get
            Return mt1Pub
        End Get
        Set(value As ToolStripMenuItem)
            mt1Pub = value
        End Set
    End Property
    Private mClearFilters As Boolean
    Public Property ClearFilters As Boolean
        Get
            Return mClearFilters
        End Get
        Set(value As Boolean)
            mClearFilters = value
        End Set
    End Property
    Private mhandlersEnabled As Boolean = False
    Public Property handlersEnabled As Boolean
        Get
            Return mhandlersEnabled
        End Get
        Set(value As Boolean)
            mhandlersEnabled = value
        End Set
    End Property
    Private sizemodes As New SortedList(Of Integer, AutoSizeMode)
    ''' <summary>
    ''' SaveAndClear records each column's mode by column index on the first call only, so later
    ''' calls keep the original modes, and then sets every column that is not None to None. Restore
    ''' writes the recorded modes back for the columns both lists share. It returns True when any
    ''' column changed; filterDGV uses this to restore only what it cleared. Example: modes Fill,
    ''' None, AllCells are recorded as {0:Fill, 1:None, 2:AllCells}, columns 0 and 2 become None,
    ''' and the result is True.
    ''' </summary>
    Private Function setSizeModes(mode As setSaveAutosize) As Boolean
        Dim retval As Boolean = False
        If mode = setSaveAutosize.SaveAndClear Then
            If sizemodes.Count = 0 Then
                For Each col As DataGridViewColumn In dgv.Columns
                    sizemodes.Add(col.Index, col.AutoSizeMode)
                Next
            End If
            For Each col As DataGridViewColumn In dgv.Columns
                If col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None Then
                    Continue For
                End If
                Try
                    col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    retval = True
                Catch ex As Exception
                End Try
            Next
        ElseIf mode = dgAddFiltersNew.setSaveAutosize.Restore Then
            ' sizemodes(i) looks up by key, and the keys are column indexes 0..n-1, so key i is
            ' column i.
            For i As Integer = 0 To Math.Min(sizemodes.Count, dgv.Columns.Count) - 1
                If dgv.Columns(i).AutoSizeMode = sizemodes(i) Then
                    Continue For
                End If
                Try
                    dgv.Columns(i).AutoSizeMode = sizemodes(i)
                    retval = True
                Catch ex As Exception
                End Try
            Next
        End If
        Return retval
    End Function
    Public Enum setSaveAutosize
        SaveAndClear = 0
        Restore = 1
    End Enum
    ''' <summary>
    ''' Autosizing comes back once the form is laid out. If nothing has been filtered yet, the
    ''' non-blank "Dummy" value forces filterDGV to go through every row against the filter texts
    ''' that were restored.
    ''' </summary>
    Private Sub dgMainForm_Load(sender As Object, e As EventArgs) Handles dgMainForm.Load
        setSizeModes(dgAddFiltersNew.setSaveAutosize.Restore)
        If hasbeenFiltered = False Then
            filterDGV(1, "Dummy", dgv)
        End If
    End Sub
    ''' <summary>
    ''' Constructor for a ready string table vals(rows, columns). With no elements or parameter
    ''' list, usedPars stays Nothing, column picking is off by default, and the grid's context menu
    ''' is set only when it has none.
    ''' </summary>
    Public Sub New(ByRef dg As DataGridView, vals(,) As String, adjustDGV As Boolean,
                   Optional silent As Boolean = True, Optional yAdjust As Integer = 0, Optional locclearFilters As Boolean = False,
                   Optional callingRoutineIn As String = Nothing, Optional CMSselectPars As Boolean = False)
        dgv = dg
        setSizeModes(setSaveAutosize.SaveAndClear)
        allowCMSParameterPick = CMSselectPars
        setDGForm(dg)
        If dgMainForm IsNot Nothing Then AddHandler dgMainForm.FormClosing, AddressOf formClosing
        createCMS()
        createCMSTyp()
        If dg.ContextMenuStrip Is Nothing Then
            dg.ContextMenuStrip = cmsTyp
        End If
        If callingRoutineIn Is Nothing Then
            callingRoutine = getCallingRoutine()
        Else
            callingRoutine = callingRoutineIn
        End If
        clearFilters = locclearFilters
        addFilters(dg, vals, adjustDGV, silent, yAdjust, locclearFilters)

    End Sub
    ''' <summary>
    ''' Assigning the WithEvents fields rebinds their Handles subscriptions. dgMainForm becomes
    ''' Nothing when the top ancestor is not a Form, for example a grid that has not been placed on
    ''' a form yet.
    ''' </summary>
    Public Sub setDGForm(dg As DataGridView)
        Dim p As Control = dg
        dgParent = p.Parent
        Do Until p.Parent Is Nothing
            p = p.Parent
        Loop
        dgMainForm = TryCast(p, Form)
    End Sub
    Dim mYadjust As Integer
    ''' <summary>
    ''' Has two paths. If cbFil00 already exists and clearing was not asked for, it refreshes the
    ''' existing combos' lists, removes combos left past the last data column, reloads saved texts
    ''' and filters, and returns unless a combo was missing or removed. Otherwise, or after such a
    ''' change, it does a full build: it links a combo to each column, wires TextChanged, loads the
    ''' saved texts and enables the grid handlers.
    ''' </summary>
    Public Sub addFilters(ByRef dg As DataGridView, vals(,) As String, adjustDGV As Boolean, Optional silent As Boolean = True, Optional yAdjust As Integer = 0, Optional locClearFilters As Boolean = False)
        Debug.Print("Add Filters")
        getCallingRoutine()
        clearFilters = locClearFilters
        If locClearFilters = True Then
            LinkedFilts.Clear()
        End If
        mYadjust = yAdjust
        ' With usedPars set, refillValues(False) rebuilds the grid and calls addFilters itself
        ' with fresh values. vals stays Nothing here, so this call then leaves at the check below,
        ' without a message by default.
        If vals Is Nothing Then
            If usedPars IsNot Nothing Then
                refillValues(False)
            Else
                vals = dataGridViewtoStringArray(dg, False, False, False)
            End If
        End If
        update = False
        If dg Is Nothing OrElse vals Is Nothing Then
            If silent = False Then
                MsgBox("DataGrid or Data is nothing. Filtering has not been applied.")
            End If
            Exit Sub
        End If
        setDGForm(dg) 'superfluous as done at initialisation, but safest.
        If dgParent.Controls("cbFil00") IsNot Nothing AndAlso locClearFilters = False Then
            'Typically code comes here via update to added columns when changing parameter sets.
            'Need to update values to show the current ones, then add any additional
            'Add new filters or update existing ones to make sure that all columns are
            'represented.
            Dim lastCol As Boolean = False
            ' Names are padded to two digits (column 7 gives cbFil07, column 12 gives cbFil12),
            ' because combobox_textchanged reads the last two characters back as the column index.
            For i As Integer = 0 To vals.GetUpperBound(1)
                Dim ind As String = i.ToString
                If i < 10 Then
                    ind = "0" & i
                End If
                Dim cbName As String = "cbFil" & ind
                ' Controls.Item returns Nothing for an unknown name, which marks that a full build
                ' is needed.
                Dim cb As ComboBox = dgParent.Controls.Item(cbName)
                If cb Is Nothing Then
                    lastCol = True 'not found and removed from last processing cycle
                Else
                    If dg.Columns.Item(i).Visible = False Then
                        cb.Visible = False
                    Else
                        setListBoxData(vals, i, cb)
                    End If
                End If
            Next i
            ' Combos left from a wider earlier column set are removed from both LinkedFilts and
            ' the parent, checking up to 51 names past the last column and stopping at the first
            ' one that does not exist.
            For i As Integer = vals.GetUpperBound(1) + 1 To vals.GetUpperBound(1) + 51 'All potential columns picked as parameters
                Dim ind As String = i.ToString
                If i < 10 Then
                    ind = "0" & i
                End If
                Dim cbName As String = "cbFil" & ind
                Dim cb As ComboBox = dgParent.Controls.Item(cbName)
                If cb Is Nothing Then
                    Exit For 'No combobox and no visible column
                End If
                myRemove(LinkedFilts, cbName)
                'if control not yet created then this should still work.
                dgParent.Controls.Remove(cb)
                lastCol = True 'final column might have been deleted
            Next i
            getSetFilters(0)
            filterDGV(1, "Dummy", dgv)
            update = True
            ' Refreshing is enough only when every column had its combo and nothing was removed;
            ' otherwise the full build below reuses the existing combos by name.
            If lastCol = False Then
                Exit Sub
            End If
        End If
        dgv = dg
        LinkedFilts.Clear()
        Dim rowHeaderWidth As Integer = 0
        If dgv.RowHeadersVisible Then
            rowHeaderWidth = dgv.RowHeadersWidth
        End If
        ' Combos are placed at the grid's top minus mYadjust; the default is 3 * xH = 30 pixels.
        If mYadjust = 0 Then
            mYadjust = 3 * xH
        End If
        ' adjustDGV makes room: the grid loses 30 pixels of height and moves down 30, and the
        ' offset is forced to 30 whatever yAdjust was passed. ndgv is the same grid object.
        If adjustDGV Then
            Dim ndgv = dgv
            ndgv.Height = ndgv.Height - 3 * xH
            mYadjust = 3 * xH
            dgv.Location = New Point(dgv.Location.X, dgv.Location.Y + mYadjust)
        End If
        ' Data columns past the grid's column count get no combo, and the reverse is also true.
        For i As Integer = 0 To Math.Min(vals.GetUpperBound(1), dgv.ColumnCount - 1)
            Dim ind As String = i.ToString
            If i < 10 Then
                ind = "0" & i
            End If
            Dim cbName As String = "cbFil" & ind
            Dim loc As Point = New Point(rowHeaderWidth + xS + dgv.Columns.Item(i).DisplayIndex * xW, dgv.Location.Y - mYadjust)
            Dim cb As ComboBox = Nothing
            Try
                cb = dgParent.Controls.Item(cbName)
            Catch ex As Exception

            End Try

            If cb Is Nothing Then
                cb = New ComboBox With {
                    .Name = cbName,
                    .FormattingEnabled = True,
                    .Location = loc,
                    .Size = New Size(xW - xS, xH * 2),
                    .TabIndex = 0
                }
            End If
            ' Existing combos take the column width as well, overriding the default size they were
            ' created with.
            cb.Width = dgv.Columns.Item(i).Width - xS
            If dg.Columns.Item(i).Visible = False Then
                cb.Visible = False
            Else
                ' Hidden columns get a hidden combo; filtsActive ignores hidden combos even when
                ' they hold text.
                setListBoxData(vals, i, cb)
            End If
            cb.Sorted = True
            cb.ContextMenuStrip = cmsPub
            dgParent.Controls.Add(cb)
            Dim newLink As New myLinkedFilter
            newLink.cb = cb
            newLink.col = dg.Columns(i)
            Me.LinkedFilts.Add(newLink)
        Next i
        For i As Integer = 0 To Math.Min(vals.GetUpperBound(1), dgv.ColumnCount - 1)
            Dim ind As String = i.ToString
            If i < 10 Then
                ind = "0" & i
            End If
            Dim cbName As String = "cbFil" & ind
            ' Removing before adding keeps a reused combo from getting a second TextChanged
            ' subscription.
            RemoveHandler dgParent.Controls.Item(cbName).TextChanged, AddressOf combobox_textchanged
            AddHandler dgParent.Controls.Item(cbName).TextChanged, AddressOf combobox_textchanged
        Next i
        update = True
        dgv.SuspendLayout()
        Try
            ' Widening and then narrowing column 0 by one pixel leaves its width unchanged but
            ' raises ColumnWidthChanged twice, so any enabled handler aligns the combos again. The
            ' Try blocks cover a grid with no columns.
            dgv.Columns(0).Width = dgv.Columns(0).Width + 1
        Catch ex As Exception

        End Try
        Try
            dgv.Columns(0).Width = dgv.Columns(0).Width - 1
        Catch ex As Exception

        End Try
        dgv.ResumeLayout()
        ' If handlers are still off, the restored texts do not run combobox_textchanged; the rows
        ' are filtered later by filterDGV, for example from dgMainForm_Load.
        getSetFilters(0)
        handlerControl(True)
    End Sub
    Public Sub createCMS()
        ' Menu given to every filter combo; its one item runs clearAllFilters.
        mcmsPub = New ContextMenuStrip With {.Name = "cmsClear"}
        mt1Pub = New ToolStripMenuItem With {.Name = "ClearAll", .Text = "Clear All Filters"}
        mcmsPub.Items.Add(mt1Pub)
    End Sub
    ''' <summary>
    ''' Grid menu. The column picker item is always created but is added only when
    ''' allowCMSParameterPick is set, so its handler cannot run otherwise.
    ''' </summary>
    Public Sub createCMSTyp()
        mcmsTyp = New ContextMenuStrip With {.Name = "cmsTyp"}
        t1TypSelAll = New ToolStripMenuItem With {.Name = "SelectAll", .Text = "Select All"}
        t1TypSelNone = New ToolStripMenuItem With {.Name = "SelectNone", .Text = "Select None"}
        t1TypExport = New ToolStripMenuItem With {.Name = "Export", .Text = "Export to Excel"}
        t1TypPars = New ToolStripMenuItem With {.Name = "Parameters", .Text = "Select columns"}
        t1TypFitCols = New ToolStripMenuItem With {.Name = "FitCols", .Text = "Fit Columns"}
        mcmsTyp.Items.Add(t1TypSelAll)
        mcmsTyp.Items.Add(t1TypSelNone)
        mcmsTyp.Items.Add(t1TypExport)
        If allowCMSParameterPick Then
            mcmsTyp.Items.Add(t1TypPars)
        End If
        mcmsTyp.Items.Add(t1TypFitCols)

    End Sub
    Private WithEvents mcmsTyp As ContextMenuStrip
    Public Property cmsTyp As ContextMenuStrip
        Get
            Return mcmsTyp
        End Get
        Set(value As ContextMenuStrip)
            mcmsTyp = value
        End Set
    End Property
    Private WithEvents t1TypSelAll As ToolStripMenuItem
    Private WithEvents t1TypSelNone As ToolStripMenuItem
    Private WithEvents t1TypExport As ToolStripMenuItem
    Private WithEvents t1TypPars As ToolStripMenuItem
    Private WithEvents t1TypFitCols As ToolStripMenuItem

    ''' <summary>
    ''' Handlers are turned off first so that blanking each combo does not filter the rows once per
    ''' combo. update must be True for the blank filters to be saved.
    ''' </summary>
    Public Sub clearAllFilters(s As Object, e As EventArgs) Handles mt1Pub.Click
        handlerControl(False)
        For Each l As myLinkedFilter In LinkedFilts
            l.cb.Text = ""
            l.cb.BackColor = SystemColors.Window
        Next
        For Each row As DataGridViewRow In dgv.Rows
            row.Visible = True
        Next
        dgv.GridColor = SystemColors.ControlDark
        update = True
        getSetFilters(True)
        handlerControl(True)
    End Sub
    ''' <summary>
    ''' Detaches the grid handlers when the form closes.
    ''' </summary>
    Public Function formClosing()
        handlerControl(False)
    End Function
    ''' <summary>
    ''' Subscribes or unsubscribes the grid handlers together. The flag makes repeated calls do
    ''' nothing, so a handler is never attached twice or removed when absent.
    ''' </summary>
    Public Function handlerControl(enable As Boolean)
        If enable Then
            If handlersEnabled = False Then
                AddHandler dgv.ColumnWidthChanged, AddressOf Me.dgvcolWidth_Changed
                AddHandler dgv.ColumnDisplayIndexChanged, AddressOf Me.dgvcolDisplayIndex_Changed
                AddHandler dgv.ColumnStateChanged, AddressOf Me.dgvcolState_Changed
                AddHandler dgv.Scroll, AddressOf Me.dgv_Scroll
                AddHandler dgv.RowsAdded, AddressOf Me.dgv_RowsAdded
                handlersEnabled = True
            End If
        Else
            If handlersEnabled = True Then
                RemoveHandler dgv.ColumnWidthChanged, AddressOf Me.dgvcolWidth_Changed
                RemoveHandler dgv.ColumnDisplayIndexChanged, AddressOf Me.dgvcolDisplayIndex_Changed
                RemoveHandler dgv.ColumnStateChanged, AddressOf Me.dgvcolState_Changed
                RemoveHandler dgv.Scroll, AddressOf Me.dgv_Scroll
                RemoveHandler dgv.RowsAdded, AddressOf Me.dgv_RowsAdded
                handlersEnabled = False
            End If
        End If
    End Function
    Dim lastSaveStr As String = ""
    ''' <summary>
    ''' mode True saves and mode False (callers pass 0) loads. Saving sorts LinkedFilts with
    ''' myLinkedFilterComparer and joins "header" &amp; ChrW(2) &amp; "text" entries with "{", so
    ''' headers Name and Level with texts "wall" and "" give "Name&lt;2&gt;wall{Level&lt;2&gt;". The
    ''' name it is stored under is callingRoutine &amp; "-" &amp; the combos' parent name.
    ''' </summary>
    Public Function getSetFilters(mode As Boolean)
        Debug.Print("Get Set Filters")
        getCallingRoutine()
        Dim allStr As String = ""
        Dim setString As String = ""
        If LinkedFilts Is Nothing OrElse LinkedFilts.Count = 0 Then
            'probably no dgv
            GoTo ende
        End If
        If mode Then
            '1 to save, 0 to retrieve
            If update Then
                Dim setdic = New SortedList(Of Integer, String)
                LinkedFilts.Sort(New myLinkedFilterComparer)
                ' One entry for each link, up to the number of grid columns.
                For i As Integer = 0 To Math.Min(LinkedFilts.Count, dgv.Columns.Count) - 1
                    Dim col As DataGridViewColumn = LinkedFilts(i).col
                    Dim cb As ComboBox = LinkedFilts(i).cb
                    If setdic.ContainsKey(i) Then
                        GoTo ende
                    End If
                    setdic.Add(i, col.HeaderText & ChrW(2) & cb.Text)
                Next
                For i As Integer = 0 To setdic.Count - 1
                    allStr = allStr & setdic(i) & "{"
                Next
                ' Drops the trailing "{" separator.
                allStr = allStr.Substring(0, allStr.Length - 1)
                Debug.Print("Filter Save: " & allStr)
                getSetStrVar("DGFilters", allStr, callingRoutine & "-" & LinkedFilts(0).cb.Parent.Name, mode, "", False, Nothing)
                lastSaveStr = allStr
            End If
        Else
            If ClearFilters = False Then
                ' The loaded text is read back from allStr after this call; when ClearFilters is
                ' set, allStr stays blank and every combo is emptied below.
                getSetStrVar("DGFilters", allStr, callingRoutine & "-" & LinkedFilts(0).cb.Parent.Name, mode, "", False, Nothing)
            End If
            setString = allStr
            Debug.Print("Filter Load: " & allStr)
            Dim cbStr() As String = setString.Split("{")
            Dim filtered As Boolean = False
            Dim splChar As String = ChrW(2)
            ' Text without ChrW(2) is split on "|" instead.
            If setString.Contains(splChar) = False Then
                splChar = "|"
            End If
            For i As Integer = 0 To Math.Min(LinkedFilts.Count - 1, cbStr.GetUpperBound(0))
                Dim setstr() As String = cbStr(i).Split(splChar)
                ' An entry with no separator is taken as plain filter text for the combo at the
                ' same position.
                If setstr.GetUpperBound(0) = 0 Then
                    LinkedFilts.Item(i).cb.Text = cbStr(i)
                    If String.IsNullOrWhiteSpace(cbStr(i)) = False Then
                        LinkedFilts.Item(i).cb.BackColor = Color.LightGreen
                        filtered = True
                    Else
                        LinkedFilts.Item(i).cb.BackColor = System.Drawing.SystemColors.Window
                    End If
                Else
                    Dim l As myLinkedFilter = LinkedFilts.Item(i)
                    'Assume string in correct place is likely.
                    If l.col.HeaderText <> setstr(0) Then
                        l = Nothing
                        For Each lx As myLinkedFilter In LinkedFilts
                            If lx.col.HeaderText = setstr(0) Then
                                l = lx
                                Exit For
                            End If
                        Next
                        If l Is Nothing Then
                            Continue For
                        End If
                        l.cb.Items.Clear()
                        l.cb.Text = ""
                    End If
                    l.cb.Text = setstr(1)
                    If String.IsNullOrWhiteSpace(setstr(1)) = False Then
                        l.cb.BackColor = Color.LightGreen
                        filtered = True
                    Else
                        l.cb.BackColor = SystemColors.Window
                    End If
                End If
            Next
            ' The green grid lines show that at least one saved filter is non-blank.
            If filtered Then
                dgv.GridColor = Color.LightGreen
            Else
                dgv.GridColor = SystemColors.ControlDark
            End If
        End If
ende:
    End Function
    ''' <summary>
    ''' Works only when an element set exists. Saving writes the header texts in display order
    ''' joined by "{", so columns Name (display 1) and Id (display 0) give "Id{Name". Loading splits
    ''' that back into usedPars, or uses mDefaultPars itself (the same list object) when nothing was
    ''' saved.
    ''' </summary>
    Public Function getSetUsedParameters(mode As Boolean)
        Debug.Print("Get Set Used Pars")
        getCallingRoutine()
        If mUsedEles Is Nothing Then
            Exit Function
        End If
        Dim allStr As String = ""
        If mode Then
            '1 to save, 0 to retrieve
            Dim setdic = New SortedList(Of Integer, String)
            For i As Integer = 0 To dgv.Columns.Count - 1
                ' Display indexes are distinct and run 0..n-1, so setdic(i) below reads them back
                ' in display order.
                setdic.Add(dgv.Columns(i).DisplayIndex, dgv.Columns(i).HeaderText)
            Next
            For i As Integer = 0 To dgv.Columns.Count - 1
                allStr = allStr & setdic(i) & "{"
            Next
            allStr = allStr.Substring(0, allStr.Length - 1)
            Debug.Print("Par Save: " & allStr)
            ' The name here joins callingRoutine and the parent without a dash and ends in
            ' "-Pars", so it never matches the name used for filter texts.
            getSetStrVar("DGFilters", allStr, callingRoutine & dgv.myControlParent(Nothing) & "-Pars", mode, "", False, Nothing)
        Else
            getSetStrVar("DGFilters", allStr, callingRoutine & dgv.myControlParent(Nothing) & "-Pars", mode, "", False, Nothing)
            Debug.Print("Par Reload: " & allStr)
            If String.IsNullOrWhiteSpace(allStr) = False Then
                Dim vals() As String = allStr.Split("{")
                usedPars = New List(Of String)
                For i As Integer = 0 To vals.GetUpperBound(0)
                    usedPars.Add(vals(i))
                Next
            Else
                usedPars = mDefaultPars
            End If
        End If
    End Function
    ''' <summary>
    ''' Write-once: a value is accepted only while the stored name is blank.
    ''' </summary>
    Public Property callingRoutine As String
        Get
            Return mCallingRoutine
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(mCallingRoutine) = True Then
                mCallingRoutine = value
            End If
        End Set
    End Property
    Private mCallingRoutine As String
    Private hasbeenFiltered As Boolean = False

    ''' <summary>
    ''' Collects the distinct values of column index. When distinct values exceed percent of the
    ''' rows (7 of 10 is 70% &gt; 60%), the list is emptied so the user types freely; otherwise it
    ''' holds the non-blank distinct values. With zero rows the ratio is 0/0, NaN, so the comparison
    ''' is False and the list is just cleared.
    ''' </summary>
    Public Function setListBoxData(ByVal str(,) As String, index As Integer, ByRef lb As ComboBox, Optional percent As Double = 60.0) As Boolean
        Dim n = New List(Of String)
        Dim str0 As String = lb.Text
        Dim itemsWasThere As Boolean = lb.Items.Contains(lb.Text)
        For i As Integer = 0 To str.GetUpperBound(0)
            If n.Contains(str(i, index)) = False Then
                n.Add(str(i, index))
            End If
        Next
        If (n.Count / (str.GetUpperBound(0) + 1)) > percent / 100.0 Then
            lb.Items.Clear()
            Return False
        End If
        lb.Items.Clear()
        For Each s As String In n
            If String.IsNullOrWhiteSpace(s) = False Then
                lb.Items.Add(s)
            End If
        Next
        ' The typed text is cleared only when it used to be one of the list items and is not in
        ' the new list; free text stays.
        If String.IsNullOrWhiteSpace(str0) = False And itemsWasThere = True Then
            If lb.Items.Contains(str0) = False Then
                lb.Text = ""
            End If
        End If

    End Function
    ''' <summary>
    ''' Finds the link whose header matches the column, sizes its combo, calls alignCombo on every
    ''' link, and then either filters the rows and saves, or only saves after a scroll or column
    ''' move. If no header matches, myFilt stays Nothing, reading its width throws, and the method
    ''' turns handlers back on and returns.
    ''' </summary>
    Public Sub updateFilters(locCol As DataGridViewColumn, Optional scrollEvent As Boolean = False)
        Debug.Print("Update Filters")
        getCallingRoutine()
        ' A column already removed from its grid has no DataGridView, so there is nothing to
        ' align.
        If locCol.DataGridView Is Nothing Then
            Exit Sub
        End If
        handlerControl(False)
        Debug.Print("Update Filters for: " & locCol.Name)
        Dim myFilt As myLinkedFilter
        For Each l As myLinkedFilter In LinkedFilts
            If l.col.HeaderText = locCol.HeaderText Then
                myFilt = l
                Exit For
            End If
        Next
        Dim dwidth As Double = locCol.Width
        Dim scale As Double
        Try
            scale = CDbl(myFilt.cb.Width)
        Catch ex As Exception
            handlerControl(True)
            Exit Sub
        End Try
        Dim cbWidth As Double = dwidth - xS
        myFilt.cb.Width = cbWidth
        Dim dgv = locCol.DataGridView
        Dim dgloc As Point
        Try
            dgloc = dgv.Location 'crazy cases where dg is invisible
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            GoTo ende
        End Try
        Dim dic = New SortedList(Of Integer, DataGridViewColumn)
        For Each myC As DataGridViewColumn In dgv.Columns
            dic.Add(myC.DisplayIndex, myC)
        Next
        Dim dindex As New List(Of Integer)
        Dim currentX As Integer = dgloc.X
        If dgv.RowHeadersVisible Then
            currentX = currentX + dgv.RowHeadersWidth
        End If
        dindex.Add(currentX)
        For i As Integer = 0 To dic.Count - 1
            If dic.ElementAt(i).Value.Visible = False Then
                dindex.Add(currentX)
                Continue For
            End If
            currentX = currentX + dic.ElementAt(i).Value.Width
            dindex.Add(currentX)
        Next
        If mYadjust = 0 Then
            mYadjust = 3 * xH
        End If
        For i As Integer = 0 To Me.LinkedFilts.Count - 1
            LinkedFilts.Item(i).alignCombo()
        Next
ende:
        ' After a scroll or column drag the rows do not change, so only the texts are saved and
        ' the move flag is reset.
        If scrollevent = False And moveColEvent = False Then
            filterDGV(1, "Dummy", dgv)
            getSetFilters(True)
        Else
            moveColEvent = False
            getSetFilters(True)
        End If
        handlerControl(True)


    End Sub
    ''' <summary>
    ''' Scrolling shifts every column, so column 0 is simply the trigger for aligning all combos
    ''' again.
    ''' </summary>
    Public Sub dgv_Scroll(sender As Object, e As ScrollEventArgs)
        If handlersEnabled = False Then
            Exit Sub
        End If
        updateFilters(dgv.Columns(0), True)
    End Sub
    ''' <summary>
    ''' Only state changes that can move or hide columns, such as Visible, lead to realignment;
    ''' display, frozen, read-only, resizable and selection changes are ignored.
    ''' </summary>
    Public Sub dgvcolState_Changed(sender As Object, e As DataGridViewColumnStateChangedEventArgs)
        If handlersEnabled = False Then
            Exit Sub
        End If
        Select Case e.StateChanged
            Case DataGridViewElementStates.Displayed, DataGridViewElementStates.Frozen, DataGridViewElementStates.ReadOnly, DataGridViewElementStates.Resizable, DataGridViewElementStates.ResizableSet, DataGridViewElementStates.Selected
                Exit Sub
        End Select
        updateFilters(e.Column)
    End Sub
    Public Sub dgvcolDisplayIndex_Changed(sender As Object, e As DataGridViewColumnEventArgs)
        If handlersEnabled = False Then
            Exit Sub
        End If
        updateFilters(e.Column)
    End Sub
    Public Sub dgvcolWidth_Changed(sender As Object, e As DataGridViewColumnEventArgs)
        If handlersEnabled = False Then
            Exit Sub
        End If
        updateFilters(e.Column)
    End Sub
    ''' <summary>
    ''' The column index comes from the last two characters of the name ("cbFil03" gives 3). update
    ''' is True only for this save and is then reset, so later getSetFilters(True) calls from layout
    ''' events do not write.
    ''' </summary>
    Public Sub combobox_textchanged(sender As Object, e As EventArgs)
        If handlersEnabled = False Then
            Exit Sub
        End If
        Dim cb As ComboBox = TryCast(sender, ComboBox)
        Dim cbCount As Integer = CInt(cb.Name.Substring(cb.Name.Length - 2))
        handlerControl(False)
        ' Handlers are off while rows are hidden or shown so that the grid's events do not start
        ' another update.
        dgv.SuspendLayout()
        filterDGV(cbCount, cb.Text, dgv)
        dgv.ResumeLayout()
        handlerControl(True)
        update = True
        getSetFilters(True)
        update = False
    End Sub
    Public Function listFilts()
        For Each l As myLinkedFilter In LinkedFilts
            Debug.Print(l.cb.Name & ": " & l.cb.Text)
        Next
    End Function
    ''' <summary>
    ''' filtsActive runs first, filling activeFilts and setting the colours. A non-blank val forces
    ''' the row pass even with no active filter, and then every row ends visible. Each row is
    ''' visible unless some active filter rejects it.
    ''' </summary>
    Public Sub filterDGV(col As Integer, val As String, ByRef dgv As DataGridView)
        'filter table on this column header
        Dim activeFilts As List(Of Integer)
        hasbeenFiltered = True
        Debug.Print("Filter DGV")
        getCallingRoutine()
        dgMainForm.Refresh()
        dgv.SuspendLayout()
        Dim sizechange = setSizeModes(setSaveAutosize.SaveAndClear)
        If filtsActive(activeFilts) = True Or String.IsNullOrWhiteSpace(val) = False Then
            For Each row As DataGridViewRow In dgv.Rows
                ' The loop stops at the grid's new-row placeholder, which is always last.
                If row.IsNewRow = True Then
                    'Seem to be problems when the row is the last "New Row"  seems to be possible to make invisible in some circumstances. Checking this doesn't seem to help
                    Exit For
                End If
                Dim myVis As Boolean = True
                For i As Integer = 0 To activeFilts.Count - 1
                    Dim activeFilt As myLinkedFilter = LinkedFilts(activeFilts(i))
                    Dim val1 As String = activeFilt.cb.Text
                    Dim cell As DataGridViewCell = row.Cells(activeFilt.col.Index)
                    ' Image cells are not compared, so myVis keeps the result from the previous
                    ' filter for that row.
                    If cell.GetType = GetType(DataGridViewImageCell) Then
                        'Just igore and mask other filters
                    Else
                        ' An empty cell does not count against that filter.
                        If cell.Value Is Nothing Then
                            Continue For
                        End If
                        ' The filter text is lowercased here; minorCompare lowercases the cell
                        ' text.
                        myVis = compareVals(cell.Value, val1.ToLower)
                    End If
                    If myVis = False Then
                        Exit For
                        'We've decided to make the row invisible so we can stop here
                    End If
                Next
                ' Setting Visible can throw for some rows; such a row keeps its visibility.
                Try
                    If row.Visible <> myVis Then
                        row.Visible = myVis
                    End If
                Catch ex As Exception

                End Try

            Next
        Else
            'No active filters so make rows visible.
            Try
                For Each row As DataGridViewRow In dgv.Rows
                    If Not row.Visible Then
                        row.Visible = True
                    End If
                Next
            Catch ex As Exception
            End Try
        End If
        ' Autosizing is restored only when this call switched some of it off.
        If sizechange Then setSizeModes(setSaveAutosize.Restore)
        dgv.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Returns True and lists LinkedFilts positions whose combo is visible and non-blank. Colours
    ''' all combos by text alone, hidden ones included, and colours the grid lines by the result.
    ''' </summary>
    Public Function filtsActive(Optional ByRef activeFilts As List(Of Integer) = Nothing) As Boolean
        'Find which columns have active filters and which combobox they are connected to and compile list.
        activeFilts = New List(Of Integer)
        Dim retval As Boolean = False
        For i As Integer = 0 To LinkedFilts.Count - 1
            If LinkedFilts.Item(i).cb.Visible AndAlso String.IsNullOrWhiteSpace(LinkedFilts.Item(i).cb.Text) = False Then
                retval = True
                activeFilts.Add(i)
            End If
        Next
        For Each l As myLinkedFilter In LinkedFilts
            If String.IsNullOrWhiteSpace(l.cb.Text) Then
                l.cb.BackColor = SystemColors.Window
            Else
                l.cb.BackColor = Color.LightGreen
            End If
        Next
        If retval = True Then
            dgv.GridColor = Color.LightGreen
        Else
            dgv.GridColor = SystemColors.ControlDark
        End If
        Return retval
    End Function
    ''' <summary>
    ''' "&amp;" takes precedence: text containing "&amp;" is split only on "&amp;" and every part
    ''' must match, so "a&amp;b|c" tests "a" and the plain substring "b|c". "|" splits only when no
    ''' "&amp;" is present, and then any part may match. Example: "wall&amp;!ext" accepts "Wall-Int"
    ''' because it contains "wall" and not "ext".
    ''' </summary>
    Public Function compareVals(val As String, equation As String) As Boolean
        If equation.Contains("&") Then
            Dim equa() As String = equation.Split("&")
            For i As Integer = 0 To equa.GetUpperBound(0)
                If minorCompare(val, equa(i)) = False Then
                    Return False
                End If
            Next
            Return True
        ElseIf equation.Contains("|") Then
            Dim equa() As String = equation.Split("|")
            For i As Integer = 0 To equa.GetUpperBound(0)
                If minorCompare(val, equa(i)) Then
                    Return True
                End If
            Next
            Return False
        End If
        Return minorCompare(val, equation)
    End Function
    ''' <summary>
    ''' The first character after trimming picks the test: "&lt;" and "&gt;" compare numbers
    ''' inclusively, "!" means does not contain, "^" starts with, "~" ends with, and anything else
    ''' means contains; all text tests ignore case. Blank text, or a bare "&lt;" or "&gt;", matches
    ''' everything.
    ''' </summary>
    Public Function minorCompare(val As String, equation As String) As Boolean
        If String.IsNullOrWhiteSpace(equation) Then
            Return True
        End If
        equation = equation.Trim
        Dim firstChar As Char = equation.Chars(0)
        Select Case firstChar
            Case "<"c
                If equation.Length.Equals(1) Then
                    Return True
                End If
                ' Both sides go through findFirstNum, one on the cell text and one on the text
                ' after the sign, so "<5" matches a cell whose number is 5.
                Dim val1 As Double = CDbl(Utils.findFirstNum(val, 1))
                Dim val2 As Double = CDbl(findFirstNum(equation.Substring(1), 1))
                If String.IsNullOrWhiteSpace(val1) = False And String.IsNullOrWhiteSpace(val2) = False Then
                    Return val1 <= val2
                End If
                Return False
            Case ">"c
                If equation.Length.Equals(1) Then
                    Return True
                End If
                Dim val1 As Double = CDbl(findFirstNum(val, 1))
                Dim val2 As Double = CDbl(findFirstNum(equation.Substring(1), 1))
                Return val1 >= val2
            Case "!"c
                Dim myEq As String = equation.TrimStart("!"c)
                If String.IsNullOrWhiteSpace(myEq) Then
                    Return True
                End If
                Return Not val.ToLower.Contains(myEq.ToLower)
            Case "^"c
                Dim myEq As String = equation.TrimStart("^"c)
                If String.IsNullOrWhiteSpace(myEq) Then
                    Return True
                End If
                ' IndexOf returns 0 only for a match at the start, so "^lev" matches "Level 1".
                Return val.ToLower.IndexOf(myEq.ToLower) = 0
            Case "~"c
                Dim myEq As String = equation.TrimStart("~"c)
                If String.IsNullOrWhiteSpace(myEq) Then
                    Return True
                End If
                ' Ends-with test on the last nC characters: "~mm" matches "200mm"; text shorter
                ' than the pattern cannot match.
                Dim nC As Integer = myEq.Length
                If nC <= val.Length Then
                    Dim tmpStr As String = val.Substring(val.Length - nC).ToLower
                    Return tmpStr.Equals(myEq.ToLower)
                End If
                Return False
            Case Else
                Dim myEq As String = equation
                'Next function will include overlapping due to one at the start or end but not both
                Return val.ToLower.Contains(myEq.ToLower)

        End Select
    End Function
    ''' <summary>
    ''' Bound through Handles, so it runs even while handlersEnabled is False; the flags it sets
    ''' make the following updateFilters save without filtering.
    ''' </summary>
    Private Sub dgv_ColumnDisplayIndexChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles dgv.ColumnDisplayIndexChanged
        update = True
        moveColEvent = True
    End Sub
    Public Sub dgv_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgv.ColumnHeaderMouseClick
        If mUsedEles Is Nothing Then
            Exit Sub
        End If
        ' A right-click on a header opens the column picker, but only for grids built from
        ' elements.
        If e.Button = MouseButtons.Right Then
            refillValues()
        End If
    End Sub
    ''' <summary>
    ''' Moves "id" and "uniqueid" (any case) to the front. Each is inserted at 0, so the one found
    ''' later comes first: [Name, Id, UniqueId] becomes [UniqueId, Id, Name].
    ''' </summary>
    Public Function setIDUniqueIDFirst(l As List(Of String)) As List(Of String)
        If l Is Nothing Then
            Return Nothing
        End If
        Dim m As New List(Of String)
        For i = 0 To l.Count - 1
            If l.ElementAt(i).ToLower.Equals("id") Then
                m.Insert(0, l.ElementAt(i))
            ElseIf l.ElementAt(i).ToLower.Equals("uniqueid") Then
                m.Insert(0, l.ElementAt(i))
            Else
                m.Add(l.ElementAt(i))
            End If
        Next
        Return m
    End Function
    ''' <summary>
    ''' With pickPars it saves and reloads the column order, fetches every parameter name for the
    ''' first element's category and asks the user to choose; otherwise it keeps usedPars. It then
    ''' snapshots each filter by parameter name, moves or drops columns to match the new list,
    ''' queries values for the chosen parameters, refills the grid, rebuilds the combos with
    ''' addFilters and puts the old texts and items back by name.
    ''' </summary>
    Public Sub refillValues(Optional pickPars As Boolean = True)
        Debug.Print("Refill Values")
        getCallingRoutine()
        Dim newPars As New List(Of String)
        If pickPars = True Then
            Me.getSetUsedParameters(True)
            Me.getSetUsedParameters(False)

            Dim parCats As New List(Of Autodesk.Revit.DB.Category)
            parCats.Add(mUsedEles.First.Category)

            mAllPars = CType(ImportExportAnything.tableParVals(parCats, False, True, False, Nothing, True, Nothing, False, False, ":", True, Nothing, False, mUsedEles, Nothing, False, False, False, False), String()).ToList
            If mAllPars Is Nothing Or usedPars Is Nothing Then
                MsgBox("Unable to pick parameters at present")
                Exit Sub
            End If
            newPars = parsSelect(mAllPars.ToArray, usedPars.ToArray, True, 0, Nothing).ToList
        Else
            newPars = usedPars
        End If
        newPars = setIDUniqueIDFirst(newPars)

        Dim oldFilts As New List(Of filtItemClass)
        If LinkedFilts IsNot Nothing Then
            If usedPars IsNot Nothing Then
                ' The snapshot pairs usedPars(i) with LinkedFilts(i), relying on links being in
                ' column order.
                For i As Integer = 0 To Math.Min(LinkedFilts.Count - 1, usedPars.Count - 1)
                    Dim newFilt = New filtItemClass(usedPars(i), LinkedFilts(i).cb)
                    oldFilts.Add(newFilt)

                Next
                ' Compares the old and new lists position by position: a parameter that was not
                ' shown before clears that combo and drops its column, and one that moved has its
                ' column's display index set to its new position. Failures on single entries are
                ' skipped.
                For i As Integer = 0 To Math.Min(newPars.Count, usedPars.Count) - 1
                    Try
                        If newPars(i) <> usedPars(i) Then
                            If usedPars.Contains(newPars(i)) = False Then 'column is no longer there
                                Dim tmpLink As myLinkedFilter = LinkedFilts(i)
                                tmpLink.cb.Items.Clear()
                                tmpLink.cb.Text = ""
                                tmpLink.dgv.Columns.RemoveAt(tmpLink.col.Index)
                            Else
                                Dim myLink = myGet(LinkedFilts, newPars(i))
                                myLink.col.DisplayIndex = i
                                myLink.alignCombo()
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next
                For Each lastPar In usedPars
                    If newPars.Contains(lastPar) = False Then
                        'we need to remove 
                        Dim cols As New List(Of Integer)
                        For Each c As DataGridViewColumn In dgv.Columns
                            If c.HeaderText = lastPar Then
                                cols.Add(c.Index)
                            End If
                        Next
                        ' Columns are removed from the highest index down, so the indexes still
                        ' waiting to be removed do not shift.
                        cols.Sort()
                        cols.Reverse()
                        For Each i As Integer In cols
                            dgv.Columns.RemoveAt(i)
                        Next

                        myRemove(LinkedFilts, lastPar)
                    End If
                Next
            Else
                ' Without a saved parameter list, filters are rebuilt from what the grid already
                ' shows.
                Dim vals(,) As String = dataGridViewtoStringArray(dgv, False, False, False)
                addFilters(dgv, vals, False)
                Exit Sub
            End If
        End If

        usedPars = newPars
        Dim tmplist As New List(Of Autodesk.Revit.DB.Category)
        tmplist.Add(mUsedEles.First.Category)
        Dim newVals(,) As String = ImportExportAnything.tableParVals(tmplist, False, True, False, usedPars.ToArray, False, Nothing, False, False, ":", True, Nothing, False, mUsedEles, Nothing, False, False, False, False)
        ' On success addFilters turns the handlers back on; if the grid refill fails, they are
        ' restored here only if they were on before.
        Dim wasEnabled As Boolean = handlersEnabled
        If handlersEnabled Then handlerControl(False)
        Dim goodData = dataGridViewStuffer(newVals, dgv, False, 64, True, usedPars.ToArray, True, False, False, False, Nothing, True)
        If goodData = True Then
            addFilters(dgv, newVals, False)
            For i As Integer = 0 To usedPars.Count - 1
                Dim oneVal As String = usedPars(i)
                ' Saved text and list items are restored by parameter name, so they follow a
                ' column to its new position.
                Dim newFilt As filtItemClass = myGetFilt(oldFilts, oneVal)
                If newFilt IsNot Nothing Then
                    LinkedFilts(i).cb.Text = newFilt.FilterValue
                    LinkedFilts(i).cb.Items.Clear()
                    For Each s As String In newFilt.Items
                        LinkedFilts(i).cb.Items.Add(s)
                    Next
                End If
            Next
        ElseIf wasEnabled Then
            handlerControl(True)
        End If

    End Sub
    ''' <summary>
    ''' Saves filters (only while update is True) and the column order before the form goes.
    ''' </summary>
    Private Sub mainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles dgMainForm.FormClosing
        handlerControl(False)
        getSetFilters(True)
        getSetUsedParameters(True)
    End Sub
    ''' <summary>
    ''' Selection follows the filter: hidden rows are deselected.
    ''' </summary>
    Private Sub t1TypSelAll_Click(sender As Object, e As EventArgs) Handles t1TypSelAll.Click
        For i As Integer = 0 To dgv.Rows.Count - 1
            If dgv.Rows(i).Visible = True Then
                dgv.Rows(i).Selected = True
            Else
                dgv.Rows(i).Selected = False
            End If
        Next
    End Sub
    Private Sub t1TypPars_Click(sender As Object, e As EventArgs) Handles t1TypPars.Click
        refillValues()
        For i As Integer = 0 To LinkedFilts.Count - 1
            LinkedFilts.Item(i).alignCombo()
        Next
    End Sub
    Private Sub t1TypSelNone_Click(sender As Object, e As EventArgs) Handles t1TypSelNone.Click
        For i As Integer = 0 To dgv.Rows.Count - 1
            dgv.Rows(i).Selected = False
        Next
    End Sub
    Private Sub t1TypExport_Click(sender As Object, e As EventArgs) Handles t1TypExport.Click
        Dim str(,) As String = dataGridViewtoStringArray(dgv, True, True, False)
        Dim file As String
        Dim ex As Boolean = False
        ' The workbook is written and opened only when a file was chosen and the returned flag is
        ' False.
        file = browseForExcelFile("Export", Nothing, False, "File to export to", False, False, ex)
        If Not file Is Nothing Then
            If ex = False Then
                If Utils.ExcelWrite(file, str, Nothing, True, False, False, Nothing, True, False, True, Nothing, False, False, ":") = True Then
                    Utils.ExcelOpen(file, False, False)
                End If

            End If
        End If
    End Sub

    Private Sub t1TypFitCols_Click(sender As Object, e As EventArgs) Handles t1TypFitCols.Click
        myFitColumns(dgv)
    End Sub
    ''' <summary>
    ''' Turns handlers on and loads the filters if construction did not already do it, then puts the
    ''' columns in usedPars order. Setting one DisplayIndex shifts others, so the pass repeats until
    ''' nothing moves. The placed list makes repeated header names map to distinct columns.
    ''' </summary>
    Private Sub dgMainForm_Shown(sender As Object, e As EventArgs) Handles dgMainForm.Shown
        If handlersEnabled = False Then
            handlerControl(True)
            getSetFilters(0)
        End If
        Dim movedColumns As Boolean = False
        Do
            movedColumns = False
            If usedPars Is Nothing Then
                Exit Do
            End If
            Dim placed As New List(Of DataGridViewColumn)
            For i As Integer = 0 To Math.Min(usedPars.Count, dgv.ColumnCount) - 1
                Dim param As String = usedPars(i)
                For Each nCol As DataGridViewColumn In dgv.Columns
                    If nCol.HeaderText = param AndAlso Not placed.Contains(nCol) Then
                        placed.Add(nCol)
                        If nCol.DisplayIndex <> i Then
                            nCol.DisplayIndex = i
                            movedColumns = True
                        End If
                        Exit For
                    End If
                Next
            Next
        Loop Until movedColumns = False

        ' Combos are aligned once the final column order is in place.
        For Each l In LinkedFilts
            l.alignCombo()
        Next
    End Sub

    ''' <summary>
    ''' New rows trigger a full re-query of values for the current parameters, so the combo lists
    ''' include the new data.
    ''' </summary>
    Private Sub dgv_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs)
        If handlersEnabled Then
            refillValues(False)
        End If
    End Sub

    ''' <summary>
    ''' Returns the short type name of the method frameNo frames up the current stack, or "Unknown"
    ''' for a frame with no declaring type. Most callers in this class discard the result and only
    ''' print it.
    ''' </summary>
    Public Shared Function getCallingRoutine(Optional frameNo As Integer = 3) As String
        'Theory says should always be frame 2 but seems more likely that frame 3 should give the right result
        Dim retval As String
        Dim methodName As System.Reflection.MethodBase = New StackTrace().GetFrame(frameNo).GetMethod
        If methodName.DeclaringType IsNot Nothing Then
            Debug.Print("Called by: " & methodName.DeclaringType.FullName)
            retval = methodName.DeclaringType.Name
        Else
            retval = "Unknown"
        End If
        Return retval

    End Function
End Class
