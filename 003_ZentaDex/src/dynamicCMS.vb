' Attaches a generated right-click menu to a DataGridView or ListView and carries out its
' commands. Each constructor builds a list of menu items, then calls createCMS, which puts them on
' a new strip and routes each click by the item's text. The built-in items select all, select
' none, export to Excel and fit columns. Any other item copies the visible selected grid rows into
' one delimited string. It then closes the assigned Form with OK, so the caller reads Result and
' selectedRows after the dialog returns.
Imports System.Windows.Forms
Public Class dynamicCMS


    ''' <summary>
    ''' Shared by every instance, so changing either separator changes the output of all menus built
    ''' from this class.
    ''' </summary>
    Public Shared fieldsplitchar As String = "{"
    Public Shared rowsplitchar As String = "}"
    Private WithEvents dgv As New DataGridView
    Private WithEvents lv As New ListView
    Private WithEvents cmds As List(Of ToolStripMenuItem)


    ''' <summary>
    ''' A ListView menu has no Fit Columns item. Clearing DataGridView first makes Select All,
    ''' Select None and Export fall through to their ListView branches, because those handlers check
    ''' the grid first.
    ''' </summary>
    Sub New(ByRef lvList As ListView, Optional CMSName As String = "cmsPurge", Optional sorted As Boolean = True, Optional fillColumns As Boolean = True)
        DataGridView = Nothing
        cmds = New List(Of ToolStripMenuItem)
        cmds.Add(New Windows.Forms.ToolStripMenuItem With {.Name = "Select All", .Text = "Select All"})
        cmds.Add(New Windows.Forms.ToolStripMenuItem With {.Name = "Select None", .Text = "Select None"})
        cmds.Add(New Windows.Forms.ToolStripMenuItem With {.Name = "Export to Excel", .Text = "Export to Excel"})

        mName = CMSName
        mSortSel = sorted
        FillCols = fillColumns
        Me.createCMS()
        lv = lvList
        lvList.ContextMenuStrip = cmsPub
    End Sub
    ''' <summary>
    ''' Clearing ListView keeps the grid as the only target. Fit Columns is added only here.
    ''' </summary>
    Sub New(ByRef dg As DataGridView, Optional CMSName As String = "cmsPurge", Optional sorted As Boolean = True, Optional fillColumns As Boolean = True)
        ListView = Nothing
        cmds = New List(Of ToolStripMenuItem)
        cmds.Add(New Windows.Forms.ToolStripMenuItem With {.Name = "Select All", .Text = "Select All"})
        cmds.Add(New Windows.Forms.ToolStripMenuItem With {.Name = "Select None", .Text = "Select None"})
        cmds.Add(New Windows.Forms.ToolStripMenuItem With {.Name = "Export to Excel", .Text = "Export to Excel"})
        cmds.Add(New Windows.Forms.ToolStripMenuItem With {.Name = "Fit Columns", .Text = "Fit Columns"})

        mName = CMSName
        mSortSel = sorted
        FillCols = fillColumns
        Me.createCMS()
        dgv = dg
        dg.ContextMenuStrip = cmsPub
    End Sub
    ''' <summary>
    ''' Each row of vals gives one item: column 0 is the shown text and column 1 the Name later
    ''' returned in Result. Rows whose text is blank are skipped, and a Nothing array gives an empty
    ''' menu. The strip is attached to the grid held in dgv, which is the field's own new
    ''' DataGridView unless DataGridView is set.
    ''' </summary>
    Sub New(vals As String(,), Optional CMSName As String = "cmsPurge",
            Optional sorted As Boolean = True, Optional fillColumns As Boolean = True)
        cmds = New List(Of ToolStripMenuItem)
        If vals IsNot Nothing Then
            For a = 0 To vals.GetUpperBound(0)
                If Not String.IsNullOrWhiteSpace(vals(a, 0)) Then
                    Dim cms As New ToolStripMenuItem With {.Name = vals(a, 1), .Text = vals(a, 0)}
                    cmds.Add(cms)
                End If
            Next
        End If
        mName = CMSName
        mSortSel = sorted
        FillCols = fillColumns
        Me.createCMS()
        dgv.ContextMenuStrip = cmsPub
    End Sub
    ''' <summary>
    ''' Read only by createCMS, so changing Name after construction does not rename a strip that
    ''' already exists.
    ''' </summary>
    Dim mName As String = "cmsPurge"
    Public Property Name As String
        Get
            Return mName
        End Get
        Set(value As String)
            mName = value
        End Set
    End Property
    Public Property DataGridView As DataGridView
        Get
            Return dgv
        End Get
        Set(value As DataGridView)
            dgv = value
        End Set
    End Property
    Public Property ListView As ListView
        Get
            Return lv
        End Get
        Set(value As ListView)
            lv = value
        End Set
    End Property

    Private WithEvents mCMSStrip As ContextMenuStrip
    ''' <summary>
    ''' Assigning a new strip here does not attach it to the grid or list; the constructors do that
    ''' themselves.
    ''' </summary>
    Public Property cmsPub As ContextMenuStrip
        Get
            Return mCMSStrip
        End Get
        Set(value As ContextMenuStrip)
            mCMSStrip = value
        End Set
    End Property

    ''' <summary>
    ''' Items are matched by Text, not Name. A custom item whose text is "Select All" therefore gets
    ''' the built-in handler instead of cmdClicked.
    ''' </summary>
    Public Sub createCMS()
        cmsPub = New ContextMenuStrip With {.Name = mName}
        For Each cms In cmds
            cmsPub.Items.Add(cms)
            Select Case cms.Text
                Case "Select All"
                    AddHandler cms.Click, AddressOf SelAll_Click
                Case "Select None"
                    AddHandler cms.Click, AddressOf selNone_Click
                Case "Export to Excel"
                    AddHandler cms.Click, AddressOf export
                Case "Fit Columns"
                    AddHandler cms.Click, AddressOf fit_columns
                Case Else
                    AddHandler cms.Click, AddressOf cmdClicked
            End Select
        Next
    End Sub
    Dim mResult As String = Nothing
    Public Property Result As String
        Get
            Return mResult
        End Get
        Set(value As String)
            mResult = value
        End Set
    End Property
    ''' <summary>
    ''' Reached only through an item whose text is "Fit Columns".
    ''' </summary>
    Private Sub fit_columns(sender As Object, e As EventArgs)
        dgv.myFitColumns
    End Sub
    ''' <summary>
    ''' Works only on a grid, and Form must be set before the click, because the last step sets its
    ''' DialogResult. For two selected rows with cells a,b and c,d, the loops build a{b{ and c{d{
    ''' with rowsplitchar after each row. trimEnd is applied to the trailing separators, giving
    ''' a{b}c{d as selectedRows.
    ''' </summary>
    Public Sub cmdClicked(s As Object, e As EventArgs)
        mResult = (TryCast(s, ToolStripMenuItem)).Name.ToString
        Dim mystr = ""

        Dim mylist As List(Of DataGridViewRow) = orderGrid()
        For Each itm As DataGridViewRow In mylist
            For a = 0 To itm.Cells.Count - 1
                mystr &= itm.Cells(a).myValue & fieldsplitchar
            Next
            mystr = trimEnd(mystr, fieldsplitchar)
            mystr = mystr & rowsplitchar
        Next
        mystr = trimEnd(mystr, rowsplitchar)
        mSelectedRows = mystr
        mForm.DialogResult = DialogResult.OK
    End Sub

    Dim mSelectedRows As String = Nothing
    Public Property selectedRows As String
        Get
            Return mSelectedRows
        End Get
        Set(value As String)
            mSelectedRows = value
        End Set
    End Property
    ''' <summary>
    ''' The parameterless signature is still accepted as a Click handler because Visual Basic
    ''' relaxes delegate signatures.
    ''' </summary>
    Private Sub SelAll_Click()
        If DataGridView IsNot Nothing Then
            For d = 0 To Me.DataGridView.rows.count - 1
                DataGridView.Rows(d).Selected = True
            Next
            Exit Sub
        End If
        For d = 0 To ListView.Items.Count - 1
            ListView.Items(d).Selected = True
        Next
    End Sub
    Private Sub selNone_Click()
        If DataGridView IsNot Nothing Then
            For d = 0 To Me.DataGridView.rows.count - 1
                DataGridView.Rows(d).Selected = False
            Next
            Exit Sub
        End If

        For d = 0 To ListView.Items.Count - 1
            ListView.Items(d).Selected = False
        Next
    End Sub
    ''' <summary>
    ''' If the file prompt returns Nothing or sets its ByRef flag, nothing is written. Excel is
    ''' opened only when ExcelWrite reports success.
    ''' </summary>
    Private Sub export()
        If DataGridView IsNot Nothing Then
            Dim Strs(,) As String = formControls.dataGridViewtoStringArray(DataGridView, False, True, False)
            Dim autodel = False
            Dim file = browseForExcelFile("Export", Nothing, False, "File to export to", False, False, autodel)
            If file Is Nothing Then Exit Sub
            If autodel Then Exit Sub
            If ExcelWrite(file, Strs, Nothing, True, False, False, Nothing, True, False, True, Nothing, False, False, ":") Then
                ExcelOpen(file, False, False)
            End If
            Exit Sub
        End If
        Dim mStrs(,) As String = ListViewtoStringArray(ListView)
        Dim bdel = False
        Dim sfile = browseForExcelFile("Export", Nothing, False, "File to export to", False, False, bdel)
        If sfile Is Nothing Then Exit Sub
        If bdel Then Exit Sub
        If Utils.ExcelWrite(sfile, mStrs, Nothing, True, False, False, Nothing, True, False, True, Nothing, False, False, ":") Then
            ExcelOpen(sfile, False, False)
        End If
    End Sub
    Private WithEvents mForm As Form = Nothing
    Public Property Form As Form
        Get
            Return mForm
        End Get
        Set(value As Form)
            mForm = value

        End Set
    End Property


    Public Property FillCols As Boolean = True
    Private mSortSel As Boolean = True
    ''' <summary>
    ''' Hidden rows are dropped even if they are selected. With sorting off, the rows come back in
    ''' the reverse of SelectedRows order.
    ''' </summary>
    Private Function orderGrid() As List(Of DataGridViewRow)
        Dim mylist As New List(Of DataGridViewRow)
        For Each itm As DataGridViewRow In DataGridView.SelectedRows
            If itm.Visible Then mylist.Add(itm)
        Next
        If mSortSel Then
            mylist.Sort(AddressOf Me.sortDG)
            Return mylist
        End If
        Dim myrev As New List(Of DataGridViewRow)
        For i = mylist.Count - 1 To 0 Step -1
            myrev.Add(mylist.ElementAt(i))
        Next
        Return myrev
    End Function
    ''' <summary>
    ''' Picks the compare column in this order: the grid's SortedColumn; else the first column
    ''' showing a sort glyph; else the first visible column; else column 0. A glyph column that is
    ''' hidden still jumps to the compare, but with column 0 and the grid's own SortOrder. A value
    ''' that is missing or not IComparable makes the two rows compare as equal. Descending order
    ''' swaps the operands.
    ''' </summary>
    Private Function sortDG(x As Object, y As Object) As Object
        Dim col As Object = 0
        Dim sod = DataGridView.SortOrder
        If DataGridView.SortedColumn IsNot Nothing Then
            col = DataGridView.SortedColumn.Index

        Else

            For Each dgrvi As DataGridViewColumn In DataGridView.Columns
                If dgrvi.HeaderCell.SortGlyphDirection <> Windows.Forms.SortOrder.None Then
                    If dgrvi.Visible Then
                        col = dgrvi.Index
                        sod = dgrvi.HeaderCell.SortGlyphDirection
                    End If
                    GoTo columnFound
                End If
            Next
            For Each hcc As DataGridViewColumn In DataGridView.Columns
                If hcc.Visible Then
                    col = hcc.Index
                    Exit For
                End If
            Next

        End If
columnFound:
        Dim xx = TryCast(x.Cells(col).Value, IComparable)
        Dim yy = TryCast(y.Cells(col).Value, IComparable)
        Dim result = 0
        If xx IsNot Nothing AndAlso yy IsNot Nothing Then
            If sod = Windows.Forms.SortOrder.Descending Then

                result = yy.CompareTo(xx)
            Else
                result = xx.CompareTo(yy)
            End If
        End If

        Return result
    End Function
End Class
