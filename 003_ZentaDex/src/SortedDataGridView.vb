''' <summary>
''' A grid that sorts its rows on up to MaxSortColumns columns at once. SortedColumns holds the
''' sort keys, first key first; setting it sorts the rows. When isSortable is set, a click on a
''' column header (a double click when SortedColumnDoubleClick is set) makes that column the first
''' key, or reverses it when it already is, and the earlier keys follow it. A grid bound to a
''' DataTable or DataView is sorted through the view's Sort string.
''' </summary>
Public Class SortedDataGridView
    Inherits DataGridView

    Private mSortedColumns As New List(Of DataGridComparer.SortColDefn)
    Private mSuspendRepaint As Boolean = False

    Public Property isSortable As Boolean = False
    Public Property MaxSortColumns As Integer = 3
    Public Property SortedColumnDoubleClick As Boolean = False

    ''' <summary>
    ''' While set, the grid is not painted; clearing it repaints the grid.
    ''' </summary>
    Public Property SuspendRepaint As Boolean
        Get
            Return mSuspendRepaint
        End Get
        Set(value As Boolean)
            mSuspendRepaint = value
            If Not value Then Invalidate()
        End Set
    End Property

    Public Property SortedColumns As List(Of DataGridComparer.SortColDefn)
        Get
            Return mSortedColumns
        End Get
        Set(value As List(Of DataGridComparer.SortColDefn))
            ' A copy is kept, so the caller's list (or this grid's own) can be passed back in.
            Dim keys As New List(Of DataGridComparer.SortColDefn)
            If value IsNot Nothing Then keys.AddRange(value)
            If MaxSortColumns > 0 AndAlso keys.Count > MaxSortColumns Then keys.RemoveRange(MaxSortColumns, keys.Count - MaxSortColumns)
            mSortedColumns = keys
            applySort()
        End Set
    End Property

    ''' <summary>
    ''' Sorts on the current keys, or ascending on the first visible column when there are none.
    ''' </summary>
    Public Sub defaultSort()
        If mSortedColumns.Count = 0 Then
            Dim col As DataGridViewColumn = Columns.GetFirstColumn(DataGridViewElementStates.Visible)
            If col Is Nothing Then Exit Sub
            mSortedColumns.Add(New DataGridComparer.SortColDefn(col.Index, SortOrder.Ascending, col.HeaderText))
        End If
        applySort()
    End Sub

    Private Sub applySort()
        Dim keys As New List(Of DataGridComparer.SortColDefn)
        For Each k As DataGridComparer.SortColDefn In mSortedColumns
            If k IsNot Nothing AndAlso k.colNum >= 0 AndAlso k.colNum < ColumnCount Then keys.Add(k)
        Next
        For Each col As DataGridViewColumn In Columns
            If col.SortMode <> DataGridViewColumnSortMode.NotSortable Then col.HeaderCell.SortGlyphDirection = SortOrder.None
        Next
        If keys.Count = 0 OrElse RowCount = 0 Then Exit Sub
        Dim view As DataView = Nothing
        If TypeOf DataSource Is DataTable Then
            view = CType(DataSource, DataTable).DefaultView
        ElseIf TypeOf DataSource Is DataView Then
            view = CType(DataSource, DataView)
        End If
        If view IsNot Nothing Then
            Dim sortText As New List(Of String)
            For Each k As DataGridComparer.SortColDefn In keys
                Dim prop As String = Columns(k.colNum).DataPropertyName
                If Not String.IsNullOrEmpty(prop) Then sortText.Add("[" & prop & "]" & If(k.ascending, " ASC", " DESC"))
            Next
            view.Sort = String.Join(", ", sortText)
        ElseIf DataSource Is Nothing AndAlso Not VirtualMode Then
            Sort(New DataGridComparer(keys))
        Else
            Exit Sub
        End If
        For Each k As DataGridComparer.SortColDefn In keys
            Dim col As DataGridViewColumn = Columns(k.colNum)
            If col.SortMode <> DataGridViewColumnSortMode.NotSortable Then col.HeaderCell.SortGlyphDirection = If(k.ascending, SortOrder.Ascending, SortOrder.Descending)
        Next
    End Sub

    Private Sub sortOnHeader(colIndex As Integer)
        If colIndex < 0 Then Exit Sub
        Dim keys As New List(Of DataGridComparer.SortColDefn)(mSortedColumns)
        If keys.Count > 0 AndAlso keys(0).colNum = colIndex Then
            keys(0).ascending = Not keys(0).ascending
        Else
            keys.RemoveAll(Function(k) k.colNum = colIndex)
            keys.Insert(0, New DataGridComparer.SortColDefn(colIndex, SortOrder.Ascending, Columns(colIndex).HeaderText))
        End If
        SortedColumns = keys
    End Sub

    Private Sub takeOverSorting()
        ' The grid's own one-column sort would undo the keys, so a sortable grid sorts its columns
        ' itself.
        For Each col As DataGridViewColumn In Columns
            If col.SortMode = DataGridViewColumnSortMode.Automatic Then col.SortMode = DataGridViewColumnSortMode.Programmatic
        Next
    End Sub

    Protected Overrides Sub OnColumnHeaderMouseClick(e As DataGridViewCellMouseEventArgs)
        If isSortable AndAlso e.Button = MouseButtons.Left Then
            takeOverSorting()
            If Not SortedColumnDoubleClick Then sortOnHeader(e.ColumnIndex)
        End If
        MyBase.OnColumnHeaderMouseClick(e)
    End Sub

    Protected Overrides Sub OnColumnHeaderMouseDoubleClick(e As DataGridViewCellMouseEventArgs)
        If isSortable AndAlso SortedColumnDoubleClick AndAlso e.Button = MouseButtons.Left Then
            takeOverSorting()
            sortOnHeader(e.ColumnIndex)
        End If
        MyBase.OnColumnHeaderMouseDoubleClick(e)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        If Not mSuspendRepaint Then MyBase.OnPaint(e)
    End Sub
End Class

''' <summary>
''' Orders grid rows on several columns in turn. Empty cells come first; two numbers, or two texts
''' that both read as numbers, compare by value, anything else as text ignoring case. Rows equal
''' on every key keep their order.
''' </summary>
Public Class DataGridComparer
    Implements IComparer

    <Serializable()> Public Class SortColDefn
        Public colNum As Integer
        Public ascending As Boolean = True
        Public colName As String = ""

        Public Sub New()
        End Sub

        Public Sub New(colNum As Integer, order As SortOrder, colName As String)
            Me.colNum = colNum
            Me.ascending = order <> SortOrder.Descending
            Me.colName = colName
        End Sub
    End Class

    Private ReadOnly mKeys As List(Of SortColDefn)

    Public Sub New(keys As List(Of SortColDefn))
        mKeys = keys
    End Sub

    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Dim r1 As DataGridViewRow = x, r2 As DataGridViewRow = y
        For Each k As SortColDefn In mKeys
            Dim c As Integer = compareValues(r1.Cells(k.colNum).Value, r2.Cells(k.colNum).Value)
            If c <> 0 Then Return If(k.ascending, c, -c)
        Next
        Return r1.Index.CompareTo(r2.Index)
    End Function

    Public Shared Function compareValues(v1 As Object, v2 As Object) As Integer
        Dim empty1 As Boolean = v1 Is Nothing OrElse IsDBNull(v1) OrElse v1.ToString = ""
        Dim empty2 As Boolean = v2 Is Nothing OrElse IsDBNull(v2) OrElse v2.ToString = ""
        If empty1 OrElse empty2 Then Return empty2.CompareTo(empty1)
        If IsNumeric(v1) AndAlso IsNumeric(v2) Then Return CDbl(v1).CompareTo(CDbl(v2))
        Return String.Compare(v1.ToString, v2.ToString, StringComparison.CurrentCultureIgnoreCase)
    End Function
End Class
