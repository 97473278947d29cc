' Loads a tab-separated key file into f1 and, optionally, a second one into f2, and shows their
' code, description and group rows in dgv1 and dgv2, colouring each row by how its code compares
' between the two files. Data flows from file or grid into the shared arrays, then createKeyList
' builds mList and its match flags, and dataGridViewStuffer draws the rows and reads those flags
' for colour, so createKeyList must run before each redraw. Clicking a row or using the match menu
' finds the same code in the other grid, and the search box refills dgv2 with matching dgv1 rows.
' Control values, window geometry and column widths are saved under "KeyNoteFind" on closing;
' control values are restored in the constructor, and geometry and widths in Form1_Shown.
Imports System.Collections.ObjectModel
Public Class KeynoteFinderForm


    ''' <summary>
    ''' Form size captured in the constructor; Form1_Resize measures its height and width changes
    ''' against these values.
    ''' </summary>
    Private w As Integer
    Private h As Integer

    Public Shared file1 As String
    Public Shared file2 As String

    ''' <summary>
    ''' Row-by-column text tables: column 0 holds the code, 1 the description, 2 the optional group.
    ''' </summary>
    Public Shared f1(,) As String
    Public Shared f2(,) As String
    ''' <summary>
    ''' True when paths came from the command line; setvars then writes file1 into Label1 instead of
    ''' taking file1 from Label1's restored text.
    ''' </summary>
    Public Shared extSet As Boolean = False

    ''' <summary>
    ''' Lines for duplicated codes, collected by createKeyList and shown once in Form1_Shown.
    ''' </summary>
    Private errlog As String = ""
    ''' <summary>
    ''' Entries from f1 keyed by code; createKeyList also sets the KeyMatched and matched flags that
    ''' dataGridViewStuffer turns into colours.
    ''' </summary>
    Private mList As New SortedList(Of String, myKeyClass)

    ''' <summary>
    ''' colMatch marks a code found in f2 with equal description and group, colVaries a code found
    ''' with differences, and colUnique a code missing from f2 when f2 is loaded.
    ''' </summary>
    Private colMatch As Color = Color.GreenYellow
    Private colVaries As Color = Color.LightBlue
    Private colUnique As Color = Color.PaleVioletRed

    Public Sub New()
        InitializeComponent()

        ' With one argument only file1 is set, and f1 is loaded later through Label1_TextChanged.
        ' With two arguments f2 is read right away, so it exists before the first createKeyList.
        Dim cmds As ReadOnlyCollection(Of String) = My.Application.CommandLineArgs
        If cmds.Count = 1 Then
            file1 = cmds(0)
            extSet = True
        End If
        If cmds.Count = 2 Then
            file1 = cmds(0)
            file2 = cmds(1)
            f2 = Utils.stringToArray(Utils.textFileRead(file2), False, vbCrLf, vbTab, -1, -1, True)
            extSet = True
        End If

        ' Taking w and h just before the Resize call makes both size changes zero, so the grids
        ' start at height 150 and dgv2 at y 244.
        w = Me.Width
        h = Me.Height
        Form1_Resize(Nothing, Nothing)
        setvars(False)
        ' Called directly so that f1 is loaded even when the restored text left Label1 unchanged
        ' and no TextChanged event fired.
        Label1_TextChanged(Nothing, Nothing)
        ' Applies any restored search text to dgv2 at once.
        tbSearch1_TextChanged(Nothing, Nothing)
        ' With two files, dgv2 shows file 2, compared with file 1.
        If cmds.Count = 2 Then Label2_Click(Nothing, Nothing)

    End Sub
    ''' <summary>
    ''' With mode True, saves control values, location and both grids' column widths. With False,
    ''' restores only the control values; location and widths are restored in Form1_Shown. In both
    ''' modes it then syncs file1 with Label1 and creates the three grid columns if they are
    ''' missing.
    ''' </summary>
    Private Sub setvars(ByVal mode As Boolean)
        Dim frmStr As String = getControlValues(Me.Controls)
        Dim locStr As String = getloc(Me)
        If mode Then
            Utils.getSetStrVar("KeyNoteFind", frmStr, "Vals", mode, "")
            Utils.getSetStrVar("KeyNoteFind", locStr, "Loc", mode, "")
            Utils.getSetStrVar("KeyNoteFind", getDGVColWidths(dgv1), "DG1", mode, "")
            Utils.getSetStrVar("KeyNoteFind", getDGVColWidths(dgv2), "DG2", mode, "")
        Else
            ' frmStr is then passed as setStr, so whatever text it holds after this call is parsed
            ' and applied to the controls. Label1 is one of those controls, which is how the last
            ' file path returns.
            Utils.getSetStrVar("KeyNoteFind", frmStr, "Vals", mode, "")
            getControlValues(Me.Controls, frmStr)

        End If
        If Not extSet Then
            file1 = Label1.Text
        Else
            Label1.Text = file1
        End If

        Dim headers() As String = {"Key", "Description", "Group"}

        If dgv1.Columns.Count = 0 Then
            For i As Integer = 0 To headers.GetUpperBound(0)
                dgv1.Columns.Add(headers(i), headers(i))
            Next
        End If

        If dgv2.Columns.Count = 0 Then
            For i As Integer = 0 To headers.GetUpperBound(0)
                dgv2.Columns.Add(headers(i), headers(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Without setStr, returns "X{Y{W{H", for example "100{50{800{600". With it, splits that form,
    ''' applies position and size, and returns the four parts; each part must convert with CInt.
    ''' </summary>
    Public Function getloc(ByRef form As Form, Optional setStr As String = Nothing) As Object

        If setStr = Nothing Then
            Return form.Location.X & "{" & form.Location.Y & "{" & form.Width & "{" & form.Height
        Else
            Dim vals() As String = Utils.stringToSingleArray(setStr, "{")

            Dim location As New Point(CInt(vals(0)), CInt(vals(1)))
            form.Location = location
            form.Width = CInt(vals(2))
            form.Height = CInt(vals(3))
            Return vals
        End If
    End Function


    ''' <summary>
    ''' Without setStr, returns the widths joined by "{", such as "120{300{80" for three columns.
    ''' With it, applies vals(c) to column c, so the string needs at least as many values as the
    ''' grid has columns.
    ''' </summary>
    Public Function getDGVColWidths(ByRef dgv As DataGridView, Optional setStr As String = Nothing) As Object
        If setStr = Nothing Then
            Dim widthStr As String = ""
            For c As Integer = 0 To dgv.Columns.Count - 1
                widthStr &= dgv.Columns(c).Width & "{"
            Next
            widthStr = widthStr.TrimEnd("{"c)
            Return widthStr
        Else
            Dim vals() As String = Utils.stringToSingleArray(setStr, "{")

            For c As Integer = 0 To dgv.Columns.Count - 1
                dgv.Columns(c).Width = CInt(vals(c))
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Saves each supported control as "name{value}" and concatenates them, descending into
    ''' GroupBoxes. A type must equal the listed type exactly, so subclasses are skipped. Values
    ''' must not contain "{" or "}", since restoring splits on them.
    ''' </summary>
    Public Shared Function getControlValues(ByVal f As Control.ControlCollection, Optional ByVal setStr As String = Nothing) As String
        If setStr = Nothing Then
            Dim tmp As String = ""
            For Each ctrl As Control In f
                Dim t As Type = ctrl.GetType

                If t = GetType(GroupBox) Then
                    tmp &= getControlValues(ctrl.Controls)
                ElseIf t = GetType(RadioButton) Then
                    tmp = tmp & ctrl.Name & "{" & TryCast(ctrl, RadioButton).Checked.ToString & "}"
                ElseIf t = GetType(TextBox) Then
                    tmp = tmp & ctrl.Name & "{" & TryCast(ctrl, TextBox).Text & "}"
                ElseIf t = GetType(CheckBox) Then
                    tmp = tmp & ctrl.Name & "{" & TryCast(ctrl, CheckBox).Checked.ToString & "}"
                ElseIf t = GetType(ListBox) Then
                    tmp = tmp & ctrl.Name & "{" & TryCast(ctrl, ListBox).Text & "}"
                ElseIf t = GetType(ComboBox) Then
                    tmp = tmp & ctrl.Name & "{" & TryCast(ctrl, ComboBox).Text & "}"
                ElseIf t = GetType(Label) Then
                    tmp = tmp & ctrl.Name & "{" & TryCast(ctrl, Label).Text & "}"
                End If
            Next
            Return tmp
        Else
            ' Rows split on "}" and fields on "{", so field 0 is the control name and field 1 its
            ' value; names with no matching control are ignored.
            Dim nvals(,) As String = Utils.stringToArray(setStr, False, "}", "{", -1, -1, False)

            For i As Integer = 0 To nvals.GetUpperBound(0)
                Dim ctrl As Control = getControl(nvals(i, 0), f)
                If Not ctrl Is Nothing Then
                    Dim t As Type = ctrl.GetType

                    If t = GetType(RadioButton) Then
                        TryCast(ctrl, RadioButton).Checked = CBool(nvals(i, 1))
                    ElseIf t = GetType(TextBox) Then
                        TryCast(ctrl, TextBox).Text = nvals(i, 1)
                    ElseIf t = GetType(CheckBox) Then
                        TryCast(ctrl, CheckBox).Checked = CBool(nvals(i, 1))
                    ElseIf t = GetType(ListBox) Then
                        TryCast(ctrl, ListBox).Text = nvals(i, 1)
                    ElseIf t = GetType(ComboBox) Then
                        TryCast(ctrl, ComboBox).Text = nvals(i, 1)
                    ElseIf t = GetType(Label) Then
                        TryCast(ctrl, Label).Text = nvals(i, 1)
                    End If
                End If
            Next

            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Depth-first search that descends only into GroupBoxes and returns the first control whose
    ''' name matches. A GroupBox's own name is never matched.
    ''' </summary>
    Public Shared Function getControl(ByVal cName As String, ByVal f As Control.ControlCollection) As Control
        For Each ctrl As Control In f
            If ctrl.GetType = GetType(GroupBox) Then
                Dim cx As Control = getControl(cName, ctrl.Controls)
                If Not cx Is Nothing Then
                    Return cx
                End If
            Else
                If ctrl.Name = cName Then
                    Return ctrl
                End If
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' A blank search returns 0 and leaves dg2 as it is. Otherwise dg2 is cleared and refilled with
    ''' every dg row whose code (column 0, when colCode) or description (column 1, when colDesc)
    ''' passes matchstring, compared in lower case.
    ''' </summary>
    Private Function findValsInDataGrid(findString As String, dg As DataGridView, ByRef dg2 As DataGridView, colCode As Boolean, colDesc As Boolean) As Integer
        If String.IsNullOrWhiteSpace(findString) Then Return 0
        findString = findString.ToLower
        dg2.Rows.Clear()

        For r As Integer = 0 To dg.Rows.Count - 1
            For c As Integer = 0 To 1
                If (c = 0 AndAlso Not colCode) OrElse (c = 1 AndAlso Not colDesc) Then Continue For
                Dim srcVal As String = dg.Rows(r).Cells(c).Value
                If Not String.IsNullOrWhiteSpace(srcVal) Then
                    If matchstring(findString, srcVal.ToLower, True) Then

                        Dim dgRow As New DataGridViewRow()
                        dgRow = CType(dg.Rows(r).Clone, DataGridViewRow)
                        ' Values are copied from the source row into the clone one cell at a time.
                        For i As Integer = 0 To dgRow.Cells.Count - 1
                            dgRow.Cells(i).Value = dg.Rows(r).Cells(i).Value
                        Next

                        Try
                            dg2.Rows.Add(dgRow)
                            ' Setting c to 1 ends the column loop after this pass, so a row whose
                            ' code and description both match is added only once.
                            c = 1
                        Catch ex As Exception

                        End Try

                    End If
                End If
            Next

        Next
        Return -1
    End Function
    ''' <summary>
    ''' Splits findString on ";" into terms, and a leading "^" makes a term a prefix test. With
    ''' logAnd every term must hit, and with it off any one hit is enough. Example: "ab;^c" with
    ''' logAnd matches "cab" but not "abc", where "c" is at index 2. An empty term, as in "ab;",
    ''' matches any value.
    ''' </summary>
    Private Function matchstring(findString As String, val1 As String, Optional logAnd As Boolean = True) As Boolean
        If String.IsNullOrWhiteSpace(findString) Then Return False
        Dim finds() As String = findString.Split(";"c)
        Dim tmpMatch As Boolean = False

        For i As Integer = 0 To finds.GetUpperBound(0)
            Dim startsWith As Boolean = False

            If finds(i).Length > 0 AndAlso finds(i)(0) = "^" Then
                startsWith = True
                finds(i) = finds(i).Substring(1)
            End If
            If startsWith Then
                If val1.IndexOf(finds(i)) = 0 Then
                    If logAnd Then
                        tmpMatch = True
                    Else
                        Return True
                    End If
                Else
                    If Not logAnd Then
                        Continue For
                    Else
                        Return False
                    End If
                End If
            Else
                If val1.Contains(finds(i)) Then
                    If Not logAnd Then
                        Return True
                    Else
                        tmpMatch = True
                    End If
                Else
                    If logAnd Then
                        Return False
                    End If
                End If
            End If
        Next
        ' With logAnd, every term either returned False or set tmpMatch, so reaching here means
        ' all matched. Without logAnd, reaching here means none did, and tmpMatch stays False.
        If tmpMatch Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Rebuilds mList and errlog from f1. A group is kept only when f1 has at least three columns
    ''' and the group cell is not blank; otherwise it is "". Each errlog line reads
    ''' "code{message{description{group".
    ''' </summary>
    Private Function createKeyList() As String
        If f1 Is Nothing Then Return ""

        Dim templist As SortedList = New SortedList()

        mList.Clear()
        errlog = ""
        For i As Integer = 0 To f1.GetUpperBound(0)
            If f1.GetUpperBound(1) >= 2 AndAlso Not String.IsNullOrWhiteSpace(f1(i, 2)) Then
                Dim tmpRow As New myKeyClass()
                tmpRow.Name = f1(i, 0)
                tmpRow.Des1 = f1(i, 1)
                tmpRow.grp1 = f1(i, 2)
                If Not templist.ContainsKey(f1(i, 2)) Then
                    templist.Add(f1(i, 2), "*")
                End If
                tmpRow.Source = "F1"
                ' The first row with a code wins and later ones go to errlog; the default string
                ' comparer keeps "A1" and "a1" as separate keys.
                If Not mList.ContainsKey(tmpRow.Name) Then
                    mList.Add(tmpRow.Name, tmpRow)
                Else
                    errlog &= tmpRow.Name & "{Key File Error: Duplicated Code. Omitted{" & tmpRow.Des1 & "{" & tmpRow.grp1 & vbCrLf
                End If
            Else
                Dim tmpRow As New myKeyClass()
                tmpRow.Name = f1(i, 0)
                tmpRow.Des1 = f1(i, 1)
                tmpRow.grp1 = ""
                tmpRow.Source = "F1"
                If Not mList.ContainsKey(tmpRow.Name) Then
                    mList.Add(tmpRow.Name, tmpRow)
                Else
                    errlog &= tmpRow.Name & "{Key File Error: Duplicated Code. Omitted{" & tmpRow.Des1 & "{" & tmpRow.grp1 & vbCrLf
                End If
            End If
        Next
        ' Each entry is then compared with the first row of f2 that has its code.
        If f2 Is Nothing Then Exit Function
        ' Flags start fresh on each run because mList was rebuilt above. Example: f1 "A1/Door/G1"
        ' and f2 "A1/Door/G2" set KeyMatched but not matched, which draws colVaries; a two-column
        ' f2 is compared against group "".
        For i As Integer = 0 To f2.GetUpperBound(0)
            If mList.ContainsKey(f2(i, 0)) AndAlso Not mList(f2(i, 0)).KeyMatched Then
                Dim kRow As myKeyClass = mList(f2(i, 0))
                kRow.KeyMatched = True
                kRow.matched = kRow.Des1 = f2(i, 1) AndAlso kRow.grp1 = If(f2.GetUpperBound(1) >= 2, f2(i, 2), "")
            End If
        Next

    End Function
    ''' <summary>
    ''' The grid is cleared before the empty-data checks, so loading nothing still empties it.
    ''' CreateCells sizes each row to the grid's columns, so only impList's first maxCols columns
    ''' are shown.
    ''' </summary>
    Private Function dataGridViewStuffer(impList(,) As String, ByRef dGrid As DataGridView, Optional NoClear As Boolean = False, Optional iconsize As Integer = 64, Optional maxCols As Integer = -1, Optional headers As String() = Nothing) As Boolean

        If NoClear = False Then dGrid.Rows.Clear()
        If impList Is Nothing Then Return False
        ' With no f1 entries, nothing is drawn, even for f2.
        If mList.Count = 0 Then Return False
        If maxCols = -1 Then
            maxCols = impList.GetUpperBound(1) + 1
        End If
        If headers Is Nothing Then
            headers = {"Key", "Description", "Group"}
        End If

        If dGrid.Columns.Count = 0 Then
            For i As Integer = 0 To headers.GetUpperBound(0)
                dGrid.Columns.Add(headers(i), headers(i))
            Next
        End If


        If Not impList Is Nothing Then

            For i As Integer = 0 To impList.GetUpperBound(0)
                Dim tmpRow As New DataGridViewRow()
                tmpRow.CreateCells(dGrid)
                Dim iRow As myKeyClass
                ' A code absent from mList gets a new myKeyClass, and its colour comes from that
                ' object's flags.
                If Not mList.ContainsKey(impList(i, 0)) Then
                    iRow = New myKeyClass()
                Else
                    iRow = mList(impList(i, 0))
                End If
                Dim kMatched As Boolean = iRow.matched
                Dim kNotChanged As Boolean = iRow.KeyMatched
                ' Cells are filled up to the smaller of the array width and maxCols; callers pass
                ' 3 to match the grid's columns. Colour order: matched gives colMatch, otherwise
                ' KeyMatched gives colVaries, otherwise colUnique only when f2 is loaded.
                For x As Integer = 0 To Math.Min(impList.GetUpperBound(1), maxCols - 1)

                    tmpRow.Cells(x).Value = impList(i, x)
                    If Not kMatched Then
                        If kNotChanged Then
                            tmpRow.Cells(x).Style.BackColor = colVaries
                        ElseIf f2 IsNot Nothing Then
                            tmpRow.Cells(x).Style.BackColor = colUnique
                        End If
                    Else
                        tmpRow.Cells(x).Style.BackColor = colMatch
                    End If
                Next
                dGrid.Rows.AddRange(tmpRow)
            Next
        End If
        Return True

    End Function
    ''' <summary>
    ''' Maps each non-blank code in column 0 to the index of its first row; later duplicates keep
    ''' that first index.
    ''' </summary>
    Private Function arrtoSortedList(arr(,) As Object) As SortedList(Of String, Long)

        Dim sl As New SortedList(Of String, Long)
        For i = 0 To arr.GetUpperBound(0)
            If String.IsNullOrWhiteSpace(arr(i, 0)) = False Then
                If Not sl.ContainsKey(arr(i, 0)) Then
                    sl.Add(arr(i, 0), i)
                End If
            End If
        Next
        Return sl

    End Function
    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub

    ''' <summary>
    ''' Both grids stay 72 px narrower than the form. Column 0's width is captured before the
    ''' resize, put back afterwards and copied to dgv2 so the code columns line up. The height
    ''' change is split between the grids: a form 100 px taller gives two grids of 200 and moves
    ''' dgv2 to y 294.
    ''' </summary>
    Private Sub Form1_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        Dim wChange As Integer = Me.Width - w
        Dim hChange As Integer = Me.Height - h

        Dim c0w As Integer = 0
        If dgv1.Columns.Count > 0 Then
            c0w = dgv1.Columns(0).Width
        End If
        dgv1.Width = Me.Width - 72
        If c0w > 0 Then
            dgv1.Columns(0).Width = c0w
        End If

        dgv2.Width = Me.Width - 72

        If c0w > 0 And dgv2.Columns.Count > 0 Then
            dgv2.Columns(0).Width = c0w
        End If

        dgv1.Height = CInt(150 + (hChange / 2))
        dgv2.Height = CInt(150 + (hChange / 2))

        dgv2.Location = New Point(26, CInt(244 + (hChange / 2)))

    End Sub



    ''' <summary>
    ''' Copies the clicked cell's value to the clipboard; the Try ignores any failure. It then
    ''' selects and scrolls to the first row in the other grid whose code equals this row's code,
    ''' ignoring case.
    ''' </summary>
    Private Sub dgv_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgv2.CellClick, dgv1.CellClick

        Dim dg As DataGridView = CType(sender, DataGridView)

        Dim col As Integer = e.ColumnIndex
        If col < 0 Then col = 0
        col = 0
        If dg.CurrentCell Is Nothing Then Exit Sub
        Dim codeToSearch As String = dg.Rows(dg.CurrentCell.RowIndex).Cells(0).Value

        If codeToSearch Is Nothing Then
            Exit Sub
        Else
            Try
                Clipboard.SetText(dg.CurrentCell.Value)
            Catch ex As Exception

            End Try
        End If
        codeToSearch = codeToSearch.ToLower
        Dim searchDG As DataGridView = dgv2
        If dg.Equals(dgv2) Then
            searchDG = dgv1

        End If
        For i As Integer = 0 To searchDG.Rows.Count - 1

            Dim srcVal As String = searchDG.Rows(i).Cells(col).Value
            If String.IsNullOrWhiteSpace(srcVal) = False Then
                If srcVal.ToLower = codeToSearch Then
                    ' Deselecting walks backwards because each deselected item leaves the
                    ' selection collection, which would shift the indices of a forward loop.
                    For ii As Integer = searchDG.SelectedRows.Count - 1 To 0 Step -1
                        searchDG.SelectedRows(ii).Selected = False
                    Next
                    For ii As Integer = searchDG.SelectedCells.Count - 1 To 0 Step -1
                        searchDG.SelectedCells(ii).Selected = False
                    Next
                    If Not searchDG.Rows(i).Displayed Then
                        searchDG.FirstDisplayedScrollingRowIndex = searchDG.Rows(i).Index
                    End If

                    searchDG.Rows(i).Selected = True
                    Exit For
                End If
            End If
        Next


    End Sub
    Private Sub cmdFile1_Click(sender As Object, e As EventArgs) Handles cmdFile1.Click

        ' Setting Label1.Text fires Label1_TextChanged, which loads the chosen file into f1 and
        ' redraws dgv1.
        file1 = Utils.browseForFile(Utils.getFileNameOrPath(file1, False, False), Utils.getFileNameOrPath(file1, True, False), "Select file", True, False, "Text", "txt")
        Label1.Text = file1

    End Sub
    Private Sub cmdFile2_Click(sender As Object, e As EventArgs)

        ' Only the path is stored; f2 keeps its current contents.
        file2 = Utils.browseForFile(Utils.getFileNameOrPath(file1, False, False), Utils.getFileNameOrPath(file2, True, False), "Select file", True, False, "Text", "txt")


    End Sub

    Private Sub cmdSwap_Click(sender As Object, e As EventArgs)
        ' Detached so that setting Label1 to the swapped path doesn't reload f1 from disk over the
        ' swapped array; it is reattached at the end.
        RemoveHandler Label1.TextChanged, AddressOf Label1_TextChanged
        Dim swap As String = file1
        file1 = file2
        file2 = swap

        Dim tmpd(,) As String = f1
        f1 = f2
        f2 = tmpd
        Label1.Text = file1


        dataGridViewStuffer(f1, dgv1, False, 64, 3, Nothing)
        dataGridViewStuffer(f2, dgv2, False, 64, 3, Nothing)
        AddHandler Label1.TextChanged, AddressOf Label1_TextChanged
    End Sub

    Private Sub Label1_TextChanged(sender As Object, e As EventArgs) Handles Label1.TextChanged
        ' A path that doesn't exist leaves f1 and dgv1 as they were.
        If IO.File.Exists(Label1.Text) Then
            f1 = Utils.stringToArray(Utils.textFileRead(Label1.Text), False, vbCrLf, vbTab, -1, -1, True)
            createKeyList()
            dataGridViewStuffer(f1, dgv1, False, 64, 3, Nothing)
        End If
    End Sub

    Private Sub Label2_Click(sender As Object, e As EventArgs)
        ' Rebuilds the key list first so dgv2's colours reflect the current f1 and f2.
        createKeyList()
        dataGridViewStuffer(f2, dgv2, False, 64, 3, Nothing)
        If dgv1.Columns.Count < 1 Then
            dataGridViewStuffer(f1, dgv1, False, 64, 3, Nothing)
        End If


    End Sub

    ''' <summary>
    ''' Reads both grids back into f1 and f2 so that edits made in the grids count in the
    ''' comparison. cmdRefresh.Click also runs tbSearch1_TextChanged.
    ''' </summary>
    Private Sub cmdRefresh_Click(sender As Object, e As EventArgs) Handles cmdRefresh.Click
        f1 = Utils.dataGridViewtoStringArray(dgv1, False)
        f2 = Utils.dataGridViewtoStringArray(dgv2, False)
        createKeyList()
        dataGridViewStuffer(f1, dgv1, False, 64, 3, Nothing)
        dataGridViewStuffer(f2, dgv2, False, 64, 3, Nothing)
    End Sub

    ''' <summary>
    ''' Copies group (column 2), description (1) or both (1 to 2) from the other grid's row with the
    ''' same code into each selected row. When no code matches, the row selected in the other grid
    ''' is used instead, so that grid must have a selected cell.
    ''' </summary>
    Private Sub tmsMatchGrp_Click(sender As Object, e As EventArgs) Handles tmsMatchAll.Click, tmsMatchGrp.Click, tmsMatchDes.Click
        Dim sMenu As ToolStripMenuItem = TryCast(sender, ToolStripMenuItem)
        Dim start As Integer = 2
        Dim endl As Integer = 2
        If sMenu.Name = tmsMatchDes.Name Then
            start = 1
            endl = 1
        End If
        If sMenu.Name = tmsMatchAll.Name Then
            start = 1
            endl = 2
        End If

        Dim selDG As DataGridView = CType(TryCast(sMenu.GetCurrentParent, ContextMenuStrip).SourceControl, DataGridView)
        Dim destDG As DataGridView = dgv2
        If selDG.Equals(dgv2) Then
            destDG = dgv1
        End If
        ' Read before the loop because each findValInDataGrid call changes the selection in
        ' destDG.
        Dim firstRow As Integer = destDG.SelectedCells(0).RowIndex

        Dim si As Integer = -1
        Dim di As Integer = -1

        ' Several selected cells in one row would otherwise process that row more than once.
        Dim usedSels As New SortedList(Of Integer, Integer)
        If selDG.SelectedCells.Count <= 0 Then Exit Sub
        For Each cell As DataGridViewCell In selDG.SelectedCells
            si = cell.RowIndex
            If usedSels.ContainsKey(si) Then Continue For
            usedSels.Add(si, si)

            ' An empty code cell (Nothing, or DBNull once cleared) reads as "", which matches no row.
            Dim tmp As String = selDG.Rows(cell.RowIndex).Cells(0).Value & ""
            ' Besides returning the index, this selects and scrolls to the row in destDG and,
            ' through dgv_CellContentClick, selects the matching row in selDG.
            di = findValInDataGrid(destDG, 0, tmp, True, False)
            If di = -1 Then
                di = firstRow
            End If


            If di = -1 Then Continue For
            For q As Integer = start To endl
                Dim tmpStr As String = destDG.Rows(di).Cells(q).Value
                selDG.Rows(si).Cells(q).Value = tmpStr
            Next
            compLines(selDG.Rows(si), destDG.Rows(di))
        Next

    End Sub

    ''' <summary>
    ''' Finds the first row whose cell in column col equals str, ignoring case, and returns its
    ''' index, or -1. On a hit it clears the selection, optionally selects the row, scrolls it into
    ''' view and raises the click logic so the other grid follows.
    ''' </summary>
    Private Function findValInDataGrid(dg As DataGridView, col As Integer, str As String, Optional selectRow As Boolean = True, Optional nested As Boolean = False) As Integer
        str = str.ToLower

        For i As Integer = 0 To dg.Rows.Count - 1
            Dim tmp As String = dg.Rows(i).Cells(col).Value

            If String.IsNullOrWhiteSpace(tmp) = False Then
                If tmp.ToLower = str Then
                    selectNone(dg)
                    If selectRow Then
                        dg.Rows(i).Selected = True
                        dg.CurrentCell = dg.Rows(i).Cells(0)
                    End If

                    If dg.Rows(i).Displayed = False Then
                        dg.FirstDisplayedScrollingRowIndex = dg.Rows(i).Index
                    End If
                    Dim e As New DataGridViewCellEventArgs(0, dg.Rows(i).Index)
                    If dg.Name = dgv1.Name Then
                        dgv_CellContentClick(dgv1, e)
                    Else
                        dgv_CellContentClick(dgv2, e)
                    End If
                    Return i
                End If
            End If
        Next
        Return -1
    End Function
    Private Function selectNone(dg As DataGridView) As Boolean
        For Each dgr As DataGridViewRow In dg.SelectedRows
            dgr.Selected = False
        Next

        For Each dgc As DataGridViewCell In dg.SelectedCells
            dgc.Selected = False
        Next
    End Function
    ''' <summary>
    ''' Returns early unless both rows have the same code; otherwise perfMatch turns False when the
    ''' description or group differs.
    ''' </summary>
    Private Sub compLines(ByRef dgr1 As DataGridViewRow, ByRef dgr2 As DataGridViewRow)
        If dgr1.Cells(0).Value <> dgr2.Cells(0).Value Then
            Exit Sub
        End If
        Dim perfMatch As Boolean = True

        For o As Integer = 1 To 2

            If dgr1.Cells(o).Value = dgr2.Cells(o).Value Then
            Else

                perfMatch = False

            End If
        Next


    End Sub
    ''' <summary>
    ''' Runs on search text edits, on Refresh, and when either column checkbox changes, so the
    ''' filtered dgv2 follows each of them.
    ''' </summary>
    Private Sub tbSearch1_TextChanged(sender As Object, e As EventArgs) Handles tbSearch1.TextChanged, cmdRefresh.Click, cbCode.CheckedChanged, cbDesc.CheckedChanged
        Dim findString As String = tbSearch1.Text
        Dim rv1 As Integer = findValsInDataGrid(findString, dgv1, dgv2, cbCode.Checked, cbDesc.Checked)
    End Sub
    Private Sub tbSearch2_TextChanged(sender As Object, e As EventArgs)
    End Sub

    ''' <summary>
    ''' Mirrors a width change into the other grid's column with the same index; the Try covers a
    ''' grid that has no such column.
    ''' </summary>
    Private Sub dgv1_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles dgv1.ColumnWidthChanged
        Dim w As Integer = e.Column.Width
        Dim i As Integer = e.Column.Index
        Try
            dgv2.Columns(i).Width = w
        Catch ex As Exception

        End Try
    End Sub
    Private Sub dgv2_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles dgv2.ColumnWidthChanged
        Dim w As Integer = e.Column.Width
        Dim i As Integer = e.Column.Index
        Try
            dgv1.Columns(i).Width = w
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Form1_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        Dim locStr As String = Nothing
        ' The current geometry is the fallback, so with nothing saved the window keeps its
        ' position and size.
        Utils.getSetStrVar("KeyNoteFind", locStr, "Loc", False, getloc(Me))
        Dim locs() As String = getloc(Me, locStr)
        Dim loc As Point = New Point(CInt(locs(0)), CInt(locs(1)))
        Me.Location = loc
        Me.Width = CInt(locs(2))
        Me.Height = CInt(locs(3))

        Dim dg1str1 As String = Nothing
        Utils.getSetStrVar("KeyNoteFind", dg1str1, "DG1", False, "")
        ' Column widths restored here and not in setvars, after the grids have their columns.
        getDGVColWidths(dgv1, dg1str1)
        Dim dg1str As String = Nothing
        Utils.getSetStrVar("KeyNoteFind", dg1str, "DG2", False, "")
        getDGVColWidths(dgv2, dg1str)
        ' Shows the duplicate-code lines gathered while loading, using the same four "{"-separated
        ' fields as each errlog line.
        Utils.advancedErrorlogbox(errlog, "Keynote File Errors", "OK", "{", vbCrLf, "Code{Error{Description{Group")

    End Sub
End Class
