' Plain stand-in for the ObjectListView library's tree list (namespace BrightIdeasSoftware),
' written from ZentaDex's calls only; no registry serves the library. A TreeListView is a
' WinForms ListView in Details view that lists the model objects given to SetObjects and, under
' each expanded object, the children that ChildrenGetter returns, indented. Column texts and the
' check state are read from the models' properties named by AspectName and CheckedAspectName.
' A branch opens and closes by double click or the Right and Left keys; Expanding is raised
' before it opens.

Public Class OLVColumn
    Inherits ColumnHeader

    Public Property AspectName As String
    Public Property FillsFreeSpace As Boolean
End Class

Public Class OLVListItem
    Inherits ListViewItem

    Public Sub New(rowObject As Object)
        Me.RowObject = rowObject
    End Sub

    Public ReadOnly Property RowObject As Object
End Class

Public Class TreeBranchExpandingEventArgs
    Inherits EventArgs

    Public Sub New(model As Object, item As OLVListItem)
        Me.Model = model
        Me.Item = item
    End Sub

    Public ReadOnly Property Model As Object
    Public ReadOnly Property Item As OLVListItem
    Public Property Canceled As Boolean
End Class

Public Class TreeListView
    Inherits ListView
    Implements System.ComponentModel.ISupportInitialize

    Public Delegate Function CanExpandGetterDelegate(model As Object) As Boolean
    Public Delegate Function ChildrenGetterDelegate(model As Object) As IEnumerable

    Public Event Expanding As EventHandler(Of TreeBranchExpandingEventArgs)

    Private mRoots As New List(Of Object)
    Private ReadOnly mExpanded As New HashSet(Of Object)
    Private mFilling As Boolean = False

    Public Sub New()
        View = View.Details
        FullRowSelect = True
    End Sub

    Public ReadOnly Property AllColumns As New List(Of OLVColumn)
    Public Property CheckedAspectName As String
    Public Property CanExpandGetter As CanExpandGetterDelegate
    Public Property ChildrenGetter As ChildrenGetterDelegate
    ''' <summary>
    ''' CellEditUseWholeCell, ShowImagesOnSubItems and TriStateCheckBoxes are only stored in this
    ''' stub and change nothing, whereas the library uses them for cell editing, sub-item images and
    ''' three-state checks.
    ''' </summary>
    Public Property CellEditUseWholeCell As Boolean
    Public Property ShowImagesOnSubItems As Boolean
    Public Property TriStateCheckBoxes As Boolean
    ' The rows are always real ListView items; the setting is kept for the designer only.
    Public Shadows Property VirtualMode As Boolean

    Public Sub SetObjects(objects As IEnumerable)
        mRoots = New List(Of Object)
        mExpanded.Clear()
        If objects IsNot Nothing Then
            For Each o As Object In objects
                mRoots.Add(o)
            Next
        End If
        fill()
    End Sub

    Public ReadOnly Property SelectedObject As Object
        Get
            If SelectedItems.Count = 0 Then Return Nothing
            Return CType(SelectedItems(0), OLVListItem).RowObject
        End Get
    End Property

    ''' <summary>
    ''' The listed objects whose check aspect is True, or whose row is checked when there is none.
    ''' </summary>
    Public ReadOnly Property CheckedObjects As ArrayList
        Get
            Dim res As New ArrayList
            For Each it As OLVListItem In Items
                If isChecked(it.RowObject, it.Checked) Then res.Add(it.RowObject)
            Next
            Return res
        End Get
    End Property

    Public Function CanExpand(model As Object) As Boolean
        Return CanExpandGetter IsNot Nothing AndAlso CanExpandGetter(model)
    End Function

    Public Function IsExpanded(model As Object) As Boolean
        Return mExpanded.Contains(model)
    End Function

    Public Sub Expand(model As Object)
        If Not openBranch(model) Then Exit Sub
        fill()
    End Sub

    Public Sub Collapse(model As Object)
        If mExpanded.Remove(model) Then fill()
    End Sub

    ''' <summary>
    ''' Opens every branch, deeper ones as their parents open, raising Expanding for each.
    ''' </summary>
    Public Sub ExpandAll()
        Dim opened As Boolean = True
        Do While opened
            opened = False
            For Each row As KeyValuePair(Of Object, Integer) In visibleRows()
                If openBranch(row.Key) Then opened = True
            Next
        Loop
        fill()
    End Sub

    Public Sub CollapseAll()
        mExpanded.Clear()
        fill()
    End Sub

    ''' <summary>
    ''' Lists the objects again, so changed children, texts and checks show.
    ''' </summary>
    Public Overrides Sub Refresh()
        fill()
        MyBase.Refresh()
    End Sub

    Private Function openBranch(model As Object) As Boolean
        If mExpanded.Contains(model) OrElse Not CanExpand(model) Then Return False
        Dim args As New TreeBranchExpandingEventArgs(model, findItem(model))
        RaiseEvent Expanding(Me, args)
        If args.Canceled Then Return False
        mExpanded.Add(model)
        Return True
    End Function

    Private Function children(model As Object) As IEnumerable
        If ChildrenGetter Is Nothing Then Return New List(Of Object)
        Return If(ChildrenGetter(model), New List(Of Object))
    End Function

    ''' <summary>
    ''' The listed objects in order, each with its depth.
    ''' </summary>
    Private Function visibleRows() As List(Of KeyValuePair(Of Object, Integer))
        Dim rows As New List(Of KeyValuePair(Of Object, Integer))
        For Each r As Object In mRoots
            addRows(r, 0, rows)
        Next
        Return rows
    End Function

    Private Sub addRows(model As Object, depth As Integer, rows As List(Of KeyValuePair(Of Object, Integer)))
        rows.Add(New KeyValuePair(Of Object, Integer)(model, depth))
        If Not mExpanded.Contains(model) Then Exit Sub
        For Each c As Object In children(model)
            addRows(c, depth + 1, rows)
        Next
    End Sub

    Private Function findItem(model As Object) As OLVListItem
        For Each it As OLVListItem In Items
            If it.RowObject Is model Then Return it
        Next
        Return Nothing
    End Function

    Private Sub fill()
        Dim rows As List(Of KeyValuePair(Of Object, Integer)) = visibleRows()
        Dim selected As Object = SelectedObject
        mFilling = True
        BeginUpdate()
        Try
            Dim same As Boolean = rows.Count = Items.Count
            For i As Integer = 0 To Items.Count - 1
                If Not same Then Exit For
                same = CType(Items(i), OLVListItem).RowObject Is rows(i).Key
            Next
            If Not same Then
                Items.Clear()
                For Each row As KeyValuePair(Of Object, Integer) In rows
                    Items.Add(New OLVListItem(row.Key))
                Next
            End If
            For i As Integer = 0 To rows.Count - 1
                showRow(CType(Items(i), OLVListItem), rows(i).Value)
                If rows(i).Key Is selected Then Items(i).Selected = True
            Next
        Finally
            EndUpdate()
            mFilling = False
        End Try
    End Sub

    Private Sub showRow(it As OLVListItem, depth As Integer)
        Dim model As Object = it.RowObject
        Dim glyph As String = "  "
        If mExpanded.Contains(model) Then
            glyph = "- "
        ElseIf CanExpand(model) Then
            glyph = "+ "
        End If
        Dim cols As New List(Of OLVColumn)
        For Each c As ColumnHeader In Columns
            Dim oc As OLVColumn = TryCast(c, OLVColumn)
            If oc IsNot Nothing Then cols.Add(oc)
        Next
        Dim texts As New List(Of String)
        For Each c As OLVColumn In cols
            texts.Add(aspectText(model, c.AspectName))
        Next
        If texts.Count = 0 Then texts.Add(If(model Is Nothing, "", model.ToString))
        ' The depth indent and the "+ " or "- " mark are written into the first column's text
        ' here, so reading a row's Text gives them back with the aspect value; the library draws
        ' the tree lines and expand glyphs itself and leaves the text as the aspect gives it.
        texts(0) = New String(" "c, depth * 4) & glyph & texts(0)
        it.Text = texts(0)
        Do While it.SubItems.Count < texts.Count
            it.SubItems.Add("")
        Loop
        For i As Integer = 1 To texts.Count - 1
            it.SubItems(i).Text = texts(i)
        Next
        If CheckBoxes Then it.Checked = isChecked(model, it.Checked)
    End Sub

    ''' <summary>
    ''' Only a property or public field whose name matches exactly is read here; a dotted path or a
    ''' method name, which the library's AspectName also accepts, finds nothing in this stub.
    ''' </summary>
    Private Shared Function aspect(model As Object, name As String, ByRef found As Boolean) As Object
        found = False
        If model Is Nothing OrElse String.IsNullOrEmpty(name) Then Return Nothing
        Dim p = model.GetType.GetProperty(name)
        If p IsNot Nothing Then found = True : Return p.GetValue(model, Nothing)
        Dim f = model.GetType.GetField(name)
        If f IsNot Nothing Then found = True : Return f.GetValue(model)
        Return Nothing
    End Function

    Private Shared Function aspectText(model As Object, name As String) As String
        Dim found As Boolean
        Dim v As Object = aspect(model, name, found)
        If Not found Then Return If(model Is Nothing OrElse Not String.IsNullOrEmpty(name), "", model.ToString)
        Return If(v Is Nothing, "", v.ToString)
    End Function

    Private Function isChecked(model As Object, rowChecked As Boolean) As Boolean
        Dim found As Boolean
        Dim v As Object = aspect(model, CheckedAspectName, found)
        If Not found Then Return rowChecked
        ' A Nothing check aspect reads as unchecked in this stub even when TriStateCheckBoxes is
        ' set, whereas the library shows such a row as indeterminate.
        Return v IsNot Nothing AndAlso CBool(v)
    End Function

    Protected Overrides Sub OnItemChecked(e As ItemCheckedEventArgs)
        If mFilling Then Exit Sub
        Dim it As OLVListItem = TryCast(e.Item, OLVListItem)
        If it IsNot Nothing AndAlso Not String.IsNullOrEmpty(CheckedAspectName) AndAlso it.RowObject IsNot Nothing Then
            Dim p = it.RowObject.GetType.GetProperty(CheckedAspectName)
            If p IsNot Nothing AndAlso p.CanWrite Then p.SetValue(it.RowObject, e.Item.Checked, Nothing)
        End If
        MyBase.OnItemChecked(e)
    End Sub

    Protected Overrides Sub OnDoubleClick(e As EventArgs)
        Dim model As Object = SelectedObject
        If model IsNot Nothing Then
            If mExpanded.Contains(model) Then Collapse(model) Else Expand(model)
        End If
        MyBase.OnDoubleClick(e)
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        Dim model As Object = SelectedObject
        If model IsNot Nothing AndAlso e.KeyCode = Keys.Right Then Expand(model) : e.Handled = True
        If model IsNot Nothing AndAlso e.KeyCode = Keys.Left Then Collapse(model) : e.Handled = True
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        Dim fixedWidth As Integer = 0, fillers As New List(Of OLVColumn)
        For Each c As ColumnHeader In Columns
            Dim oc As OLVColumn = TryCast(c, OLVColumn)
            If oc IsNot Nothing AndAlso oc.FillsFreeSpace Then fillers.Add(oc) Else fixedWidth += c.Width
        Next
        If fillers.Count = 0 Then Exit Sub
        Dim free As Integer = Math.Max(30, (ClientSize.Width - fixedWidth) \ fillers.Count)
        For Each oc As OLVColumn In fillers
            oc.Width = free
        Next
    End Sub

    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
    End Sub
End Class
