' Edits a grid of parameter rows, each naming an action (add, rename, replace, update, delete and
' so on) for a project, shared or built-in parameter, loaded from and saved back to the file in
' m_usedParFile. The constructor reads every definition in the shared parameter file into pList
' and fills the group combo columns with built-in group labels, then calls setvars(False) to load
' the grid; the OK button calls setvars(True) to flatten the grid and write it out. Cell events
' keep the action column colRenRep in step with edits and refuse changes not allowed for shared or
' built-in parameters. Mouse and drag events let selected rows be reordered, and the grid is
' resized with the form.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Public Class sharedParsForm

    ''' <summary>
    ''' Row and field delimiters used when setvars flattens the grid to text and parses it again, so
    ''' cell values must not contain either character or they would be split into extra rows or
    ''' fields.
    ''' </summary>
    Private rowSplitChar As String = "}"
    Private fieldSplitChar As String = "{"
    ''' <summary>
    ''' Form size captured when a resize begins.
    ''' </summary>
    Private formWidth As Integer
    Private formHeight As Integer
    Private parGroups(200) As String
    ''' <summary>
    ''' Every external definition in the shared parameter file, filled once by the constructor and
    ''' read by parPicker and getValidPars.
    ''' </summary>
    Private pList As IList(Of par) = New List(Of par)
    Private m_usedParFile As String
    Private m_sharedParsFile As String = ""
    ''' <summary>
    ''' Set by any committed cell value change and cleared after the grid is loaded; the Cancel
    ''' button only prompts when it is True.
    ''' </summary>
    Private cellsChanged As Boolean
    ''' <summary>
    ''' fromIndex is the row under the mouse press; dragIndex is the insertion point during a drop,
    ''' advanced after each inserted row.
    ''' </summary>
    Private fromIndex, dragIndex As Integer
    ''' <summary>
    ''' Area the pointer must leave before a drag starts, or Empty when the press was not on a row.
    ''' </summary>
    Private dragRect As System.Drawing.Rectangle

    ''' <summary>
    ''' Moves the selected rows by first inserting clones at the drop position and only then
    ''' removing the originals, so that no row data is lost before the copies exist.
    ''' </summary>
    Private Sub DataGridView1_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles dgPars.DragDrop
        Dim clientPoint As System.Drawing.Point = dgPars.PointToClient(New System.Drawing.Point(e.X, e.Y))
        ' HitTest gives -1 when the drop lands outside any row; that case is mapped below to
        ' RowCount - 1, just before the grid's last row.
        dragIndex = dgPars.HitTest(clientPoint.X, clientPoint.Y).RowIndex
        If e.Effect = DragDropEffects.Move Then
            Dim movedRows As New List(Of DataGridViewRow)
            For Each dragRow As DataGridViewRow In dgPars.SelectedRows
                If dragIndex < 0 Then dragIndex = dgPars.RowCount - 1
                Try
                    dgPars.Rows.Insert(dragIndex, dragRow.myCloneWithValues)
                    ' Advancing the index keeps several dropped rows together, in the order
                    ' SelectedRows yields them.
                    dragIndex += 1
                Catch ex As Exception
                    Debug.Print(ex.Message)
                End Try
            Next
            ' Indexes are read after the inserts, so they already reflect any shift caused by
            ' clones inserted above the originals.
            Dim selIndexes As New List(Of Integer)
            For Each selRow As DataGridViewRow In dgPars.SelectedRows
                selIndexes.Add(selRow.Index)
            Next
            selIndexes.Sort()
            ' Removing from the highest index down keeps the lower indexes valid; for selected
            ' rows 2 and 5, row 5 goes first, then row 2.
            For i As Integer = selIndexes.Count - 1 To 0 Step -1
                dgPars.Rows.RemoveAt(selIndexes(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Always offering Move is what lets the Effect test in the drop handler pass.
    ''' </summary>
    Private Sub DataGridView1_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles dgPars.DragOver
        e.Effect = DragDropEffects.Move
    End Sub

    Private Sub DataGridView1_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles dgPars.MouseDown
        ' For a press at (100,50) with a 4x4 drag size, the rectangle spans (98,48) to (102,52);
        ' any move beyond it starts a drag.
        fromIndex = dgPars.HitTest(e.X, e.Y).RowIndex
        If fromIndex > -1 Then
            Dim dragSize As System.Drawing.Size = SystemInformation.DragSize
            dragRect = New System.Drawing.Rectangle(New System.Drawing.Point(CInt(e.X - dragSize.Width / 2), CInt(e.Y - dragSize.Height / 2)), dragSize)
        Else
            dragRect = System.Drawing.Rectangle.Empty
        End If
    End Sub

    Private Sub DataGridView1_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles dgPars.MouseMove
        ' A drag starts only with the left button held, a press that began on a row, and the
        ' pointer outside the drag rectangle. The drop handler works from SelectedRows, not from
        ' the row passed here.
        If (e.Button And MouseButtons.Left) = MouseButtons.Left AndAlso dragRect <> System.Drawing.Rectangle.Empty AndAlso Not dragRect.Contains(e.X, e.Y) Then
            dgPars.DoDragDrop(dgPars.Rows(fromIndex), DragDropEffects.Move)
        End If
    End Sub

    ''' <summary>
    ''' Opens the shared parameter file, caches its definitions, fills the combo lists and loads the
    ''' grid. If the file cannot be opened, it returns before loading the grid or attaching the
    ''' change handlers.
    ''' </summary>
    Sub New(usedParFile As String, sharedParsFile As String)
        ' This call is required by the designer.
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile
        ' Add any initialization after the InitializeComponent() call.
        m_sharedParsFile = sharedParsFile
        m_usedParFile = usedParFile

        ' Group labels start with "Automatic" at index 0, followed by one label per
        ' BuiltInParameterGroup value, so the array is one longer than the enum.
        Dim bpgs As Integer() = System.[Enum].GetValues(GetType(BuiltInParameterGroup))
        Dim bpgStrs(bpgs.GetUpperBound(0) + 1) As String
        bpgStrs(0) = "Automatic"
        For j = 0 To bpgs.GetUpperBound(0)
            Dim paramOb As BuiltInParameterGroup = CType(bpgs(j), BuiltInParameterGroup)
            bpgStrs(j + 1) = LabelUtils.GetLabelFor(paramOb)
        Next

        Dim userCats As Autodesk.Revit.DB.CategorySet = getCats(True, True, False, True, True, True, True, True)
        ' Sized Size + 1 so that "All" can sit at index 0 ahead of each category name.
        Dim famCats(userCats.Size) As String
        Dim icat As Integer = 1
        famCats(0) = "All"
        For Each cat As Category In userCats
            famCats(icat) = cat.Name
            icat += 1
        Next

        ' Both group columns get the same list; dataGridViewStuffer and
        ' matchValfromComboColumnList later match loaded and picked values against these items.
        CType(Me.dgPars.Columns("colParGroup"), DataGridViewComboBoxColumn).Items.AddRange(bpgStrs)
        CType(Me.dgPars.Columns("colNewParGroup"), DataGridViewComboBoxColumn).Items.AddRange(bpgStrs)


        Dim currentsharedParamFile As DefinitionFile
        ' The application's shared parameter filename is switched before opening, so
        ' OpenSharedParameterFile reads the file passed to this form.
        MYactiveApp.app.SharedParametersFilename = sharedParsFile
        currentsharedParamFile = MYactiveApp.app.OpenSharedParameterFile
        If currentsharedParamFile Is Nothing Then
            MsgBox("Unable to opend shared defintion file " & Utils.wrap(sharedParsFile, False, False, ","), MsgBoxStyle.OkOnly)
            Return
        End If

        ReDim Preserve parGroups(currentsharedParamFile.Groups.Size)

        ' Each definition is stored with its name, its owner group name and a type string that
        ' getValidPars and matchValfromComboColumnList compare against.
        For Each defGroup As DefinitionGroup In currentsharedParamFile.Groups
            Dim defs As DefinitionSet = defGroup.Definitions
            For Each def As ExternalDefinition In defs
                Dim par As New par
                par.Name = def.Name
                par.Group = def.OwnerGroup.Name.ToString
                par.Type = def.GetDataType.myGetForgeName(True)
                pList.Add(par)
            Next
        Next




        ' The grid is loaded before these handlers are attached, so filling it does not mark cells
        ' changed or run the edit checks.
        setvars(False)
        AddHandler dgPars.CellValueChanged, AddressOf Me.dgPars_CellValueChanged
        AddHandler dgPars.CurrentCellDirtyStateChanged, AddressOf Me.dgPars_CurrentCellDirtyStateChanged

    End Sub

    ''' <summary>
    ''' mode True saves and mode False loads. Saving flattens the grid, parses it back into a
    ''' two-dimensional array and writes it, with a header row, to m_usedParFile. Loading reads that
    ''' file back into the grid.
    ''' </summary>
    Sub setvars(mode As Boolean)
        getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        Dim myList As String = ""
        If mode Then
            myList = datagridToString(dgPars, fieldSplitChar, rowSplitChar)
            Dim impStrings As String(,) = stringToArray(myList, False, rowSplitChar, fieldSplitChar, -1, -1)
            ' One header caption per grid column, in column order and split on fieldSplitChar, so
            ' this list must change whenever columns are added or reordered.
            Dim comboCols As String() = stringToSingleArray("No Change/Update/Rename/Replace/Add/Rename and Add/Replace and Add/Delete{" &
"Family Type{Parameter Name{Blank{" &
"Parameter Type{Parameter Project/Shared{Parameter Group{Is Instance{" &
"Name for Rename/Replace operation{Blank{Project/Shared{New Group{Is Instance{New Value{Change Case", fieldSplitChar)
            ExcelWrite(m_usedParFile, impStrings, comboCols, True, False, False, Nothing, False, False, True, Nothing, False, False, ":")
        End If

        getSetStrVar("HOTF", myList, "SharedPars", mode, "", False, Nothing)
        If Not mode Then
            ' The read data is added with skipHeader True, so its first row is treated as the
            ' header and dropped; NoClear True keeps rows already in the grid.
            Dim readStrings As String(,) = CType(ExcelRead(m_usedParFile, 0, 0, False, -1, "", False, False, False, False, "Select Sheet"), String(,))
            dataGridViewStuffer(readStrings, dgPars, True, True, -1)
            cellsChanged = False
        End If

    End Sub

    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        setvars(True)
    End Sub

    ''' <summary>
    ''' Prompts only when cells have changed. Answering No to the cancel question saves the grid
    ''' through setvars(True); otherwise this handler does nothing.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        If cellsChanged Then
            If MsgBox("Really cancel your changes?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                setvars(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs after an edit is committed and fills dependent cells. A new name, or a typed parameter
    ''' name, is treated as a project parameter and defaults its group to "Automatic". Edits to the
    ''' value, instance or case columns raise a "No Change" action to "Update".
    ''' </summary>
    Private Sub dgPars_CellEndEdit(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgPars.CellEndEdit
        With dgPars
            If .CurrentRow Is Nothing Then Exit Sub
            Dim thisRow As Integer = .CurrentRow.Index
            If .CurrentCell Is Nothing Then Exit Sub
            Dim thiscol As Integer = .CurrentCell.ColumnIndex
            'check for new para name and set proj shared automatically
            If .CurrentCell.ColumnIndex = .Columns("colNewParName").Index Then
                ' The blank test is taken before colProjShared is overwritten; only a row that had
                ' no kind yet is also set to the "Add" action.
                Dim projSharedWasBlank As Boolean = String.IsNullOrWhiteSpace(CType(.CurrentRow.Cells("colProjShared").Value, String))
                .CurrentRow.Cells("colProjShared").Value = "Project Parameter"
                If projSharedWasBlank Then
                    .Rows(thisRow).Cells("colNewParGroup").Value = "Automatic"
                    .Rows(thisRow).Cells("colRenRep").Value = "Add"
                Else
                    .Rows(thisRow).Cells("colNewParGroup").Value = "Automatic"
                End If
            ElseIf .CurrentCell.ColumnIndex = .Columns("colParName").Index Then
                .CurrentRow.Cells("colProjShared").Value = "Project Parameter"
                .Rows(thisRow).Cells("colParGroup").Value = "Automatic"
                .Rows(thisRow).Cells("colRenRep").Value = "Add"
            ElseIf .CurrentCell.ColumnIndex = .Columns("colNewValue").Index Then
                If .CurrentRow.Cells("colRenRep").Value = "No Change" Then .CurrentRow.Cells("colRenRep").Value = "Update"
            ElseIf .CurrentCell.ColumnIndex = .Columns("colNewIsInstance").Index Then
                If .CurrentRow.Cells("colRenRep").Value = "No Change" Then .CurrentRow.Cells("colRenRep").Value = "Update"
            ElseIf .CurrentCell.ColumnIndex = .Columns("colChangeCase").Index Then
                If .CurrentRow.Cells("colRenRep").Value = "No Change" Then .CurrentRow.Cells("colRenRep").Value = "Update"
            End If
        End With

    End Sub
    ''' <summary>
    ''' Runs when the current cell first becomes dirty, before the value is committed. RefreshEdit
    ''' throws away the pending edit and EndEdit commits it. The handler detaches itself while
    ''' working because those calls and the cell writes could raise this event again, then
    ''' reattaches at the end.
    ''' </summary>
    Private Sub dgPars_CurrentCellDirtyStateChanged(sender As System.Object, e As System.EventArgs)
        RemoveHandler dgPars.CurrentCellDirtyStateChanged, AddressOf Me.dgPars_CurrentCellDirtyStateChanged
        With dgPars
            Dim idx As Integer = .CurrentCell.ColumnIndex

            If idx = .Columns("colRenRep").Index Then
                ' Matches any action containing "Rename", which covers both "Rename" and "Rename
                ' and Add".
                If .CurrentRow.Cells("colProjShared").myValue = "Shared Parameter" And .CurrentRow.Cells("colRenRep").EditedFormattedValue.ToString.Contains("Rename") Then
                    MsgBox("You cannot rename shared parameters via this routine.", MsgBoxStyle.OkOnly)
                    .RefreshEdit()
                End If
                If .CurrentCell.EditedFormattedValue = "Delete" AndAlso .CurrentRow.Cells("colProjShared").Value = "BuiltInParameter" Then
                    MsgBox("You cannot delete Builtin Parameters", MsgBoxStyle.OkOnly)
                    .RefreshEdit()
                End If
            ElseIf idx = .Columns("colParName").Index Then
                If .CurrentRow.Cells("colProjShared").Value = "Shared Parameter" Then
                    MsgBox("You cannot rename shared parameters via this routine. Use the 'Pick' to select another shared parameter.", MsgBoxStyle.OkOnly)
                    .RefreshEdit()
                End If
            ElseIf idx = .Columns("colParType").Index Then
                If .CurrentRow.Cells("colProjShared").Value = "Shared Parameter" Then
                    MsgBox("You cannot change the parameter type for shared parameters.", MsgBoxStyle.OkOnly)
                    .RefreshEdit()
                End If
            ElseIf idx = .Columns("colProjShared").Index Then
                ' Choosing "Shared Parameter" here is reverted to "Project Parameter", since
                ' shared ones come from the Pick button; any other choice needs a Yes to be
                ' committed.
                If .CurrentRow.Cells("colProjShared").EditedFormattedValue = "Shared Parameter" Then
                    MsgBox("You should use 'Pick' to select shared parameters.", MsgBoxStyle.OkOnly)
                    .CurrentRow.Cells("colProjShared").Value = "Project Parameter"
                    .RefreshEdit()
                ElseIf MsgBox("Changing a shared parameter to a Project Parameter is not recommended. Really change it?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    .EndEdit()
                Else
                    .RefreshEdit()
                End If
            ElseIf idx = .Columns("colNewIsInstance").Index OrElse idx = .Columns("colIsInstance").Index Then
                ' For a non built-in parameter, a No answer copies the original instance setting
                ' into the new one. For a built-in parameter, the edit is discarded without
                ' asking.
                If Not .CurrentRow.Cells("colProjShared").myValue.ToLower.Contains("built") Then
                    If MsgBoxResult.Yes = MsgBox("Do you really want to change the parameter Type/Instance setting.", MsgBoxStyle.YesNo) Then
                        .EndEdit()
                    Else
                        .CurrentRow.Cells("colNewIsInstance").Value = .CurrentRow.Cells("colIsInstance").Value
                        .RefreshEdit()
                    End If
                Else
                    .RefreshEdit()
                End If
            ElseIf idx = .Columns("colChangeCase").Index Then
                ' Case changes are allowed only when the parameter type is exactly "Text".
                If .CurrentRow.Cells("colParType").Value <> "Text" Then
                    MsgBox("You cannot change the Case for non text parameters.", MsgBoxStyle.OkOnly)
                    .RefreshEdit()
                End If
            End If

        End With
        AddHandler dgPars.CurrentCellDirtyStateChanged, AddressOf Me.dgPars_CurrentCellDirtyStateChanged
    End Sub
    ''' <summary>
    ''' Attached in the constructor after the initial load; any later committed change marks the
    ''' grid as changed.
    ''' </summary>
    Private Sub dgPars_CellValueChanged(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
        cellsChanged = True
    End Sub

    Private Sub dgPars_CellClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgPars.CellClick
        ' Clicks on the column header row (-1) or the row header column are ignored.
        If e.RowIndex < 0 Then Exit Sub

        With dgPars
            Dim row As Integer = e.RowIndex
            Dim col As Integer = e.ColumnIndex
            Dim newValue As String = ""
            If col < 0 Then Exit Sub
            newValue = CStr(.Rows(row).Cells(col).EditedFormattedValue)
            Dim isBuiltIn As Boolean = False
            Dim isShared As Boolean = True
            ' isShared starts True but is always overwritten from colProjShared before any use.
            isBuiltIn = (.Rows(row).Cells("colProjShared").Value = "BuiltInParameter")
            isShared = (.Rows(row).Cells("colProjShared").Value = "Shared Parameter")
            Select Case col
                Case .Columns("colPickShared").Index
                    ' parPicker returns Nothing when the picker is cancelled, which leaves the row
                    ' untouched.
                    Dim newPar As par = parPicker()
                    If newPar Is Nothing Then Exit Sub
                    Try
                        .Rows(row).Cells("colParName").Value = newPar.Name
                        .Rows(row).Cells("colParGroup").Value = "Automatic"
                        ' A "MultipleCategories" group always sets the family type to "All"; any
                        ' other group only fills a family type that is still empty.
                        If newPar.Group = "MultipleCategories" Then
                            .Rows(row).Cells("colFamType").Value = "All"
                        ElseIf .Rows(row).Cells("colFamType").Value Is Nothing Then
                            .Rows(row).Cells("colFamType").Value = newPar.Group
                        End If

                        ' The type is mapped to the combo item with the same text regardless of
                        ' case; if none matches, the cell receives Nothing.
                        .Rows(row).Cells("colParType").Value = matchValfromComboColumnList(.Columns("colParType"), newPar.Type)
                        .Rows(row).Cells("colProjShared").Value = "Shared Parameter"
                        .Rows(row).Cells("colRenRep").Value = "Add"
                        .EndEdit()
                    Catch ex As Exception

                    End Try

                Case .Columns("colNewPickShared").Index
                    If isBuiltIn Then
                        MsgBox("You cannot rename or replace BuiltInParameters", MsgBoxStyle.OkOnly)
                        .Rows(row).Cells("colNewPickShared").Value = ""
                        Exit Sub
                    End If
                    Dim famType As String = .Rows(row).Cells("colFamType").Value
                    Dim parType As String = .Rows(row).Cells("colParType").Value
                    ' Both the family type and parameter type are needed, because getValidPars
                    ' filters on them.
                    If famType Is Nothing Or parType Is Nothing Then
                        MsgBox("This can only be used when renaming or replacing an existing parameter.", MsgBoxStyle.OkOnly)
                        Exit Sub
                    End If
                    Dim availPars() As String = getValidPars(famType, parType)
                    ' getValidPars returns this sentinel as its only entry when nothing matches,
                    ' and has already told the user.
                    If availPars(0) = "No matching Pars" Then Exit Sub
                    Dim newPar As String = mypickList(availPars)
                    If newPar Is Nothing Then Exit Sub
                    Try
                        .Rows(row).Cells("colNewParName").Value = newPar
                        .Rows(row).Cells("colNewParGroup").Value = "Automatic"
                        .Rows(row).Cells("colNewProjShared").Value = "Shared Parameter"
                        .Rows(row).Cells("colNewIsInstance").Value = .Rows(row).Cells("colIsInstance").Value
                        ' "No Change" becomes "Replace" and "Add" becomes "Replace and Add"; any
                        ' other action is left as it was.
                        Dim renrep As String = .Rows(row).Cells("colRenRep").Value
                        If renrep = "No Change" Then
                            .Rows(row).Cells("colRenRep").Value = "Replace"
                        ElseIf renrep = "Add" Then
                            .Rows(row).Cells("colRenRep").Value = "Replace and Add"
                        ElseIf renrep = "Rename and Update" Then
                            .Rows(row).Cells("colRenRep").Value = "Rename and Update"
                        End If
                    Catch ex As Exception
                    End Try

                Case .Columns("colFamType").Index
                    Dim catSelect As New catSelectorForm
                    If catSelect.ShowDialog = Windows.Forms.DialogResult.OK Then
                        ' The chosen category is read from the shared selNode member of the
                        ' selector form type, not from the dialog instance.
                        dgPars.CurrentCell.Value = catSelectorForm.selNode
                    End If

                Case .Columns("colIsInstance").Index, .Columns("colNewIsInstance").Index
                    If isBuiltIn Then
                        MsgBox("You cannot change Type/Instance of BuiltInParameters", MsgBoxStyle.OkOnly)
                        .Rows(row).Cells("colNewIsInstance").Value = .Rows(row).Cells("colIsInstance").Value
                        Exit Sub
                    Else
                        If CStr(.Rows(row).Cells("colRenRep").Value) = "No Change" Then .Rows(row).Cells("colRenRep").Value = "Update"
                    End If

                Case .Columns("colNewParName").Index
                    If isBuiltIn Or isShared Then
                        MsgBox("You cannot rename Shared or BuiltInParameters", MsgBoxStyle.OkOnly)
                        .Rows(row).Cells("colNewParName").Value = ""
                        Exit Sub
                    End If
                    ' Only a row with no action and a non-empty new name becomes "Rename Only",
                    ' with the group reset to "Automatic".
                    If CStr(.Rows(row).Cells("colRenRep").Value) = "No Change" And Not String.IsNullOrEmpty(newValue) Then
                        .Rows(row).Cells("colRenRep").Value = "Rename Only"
                        .Rows(row).Cells("colNewParGroup").Value = "Automatic"
                    End If

                Case .Columns("colNewProjShared").Index
                    If isBuiltIn Then
                        MsgBox("You cannot rename or replace BuiltInParameters", MsgBoxStyle.OkOnly)
                        .Rows(row).Cells("colNewProjShared").Value = ""
                        Exit Sub
                    Else
                        If CStr(.Rows(row).Cells("colRenRep").Value) = "No Change" Then .Rows(row).Cells("colRenRep").Value = "Update"
                    End If

                Case .Columns("colNewParGroup").Index
                    If isBuiltIn Then
                        MsgBox("You cannot change the group of BuiltInParameters", MsgBoxStyle.OkOnly)
                        .Rows(row).Cells("colNewParGroup").Value = ""
                        Exit Sub
                    Else
                        If CStr(.Rows(row).Cells("colRenRep").Value) = "No Change" Then .Rows(row).Cells("colRenRep").Value = "Update"
                    End If
                Case .Columns("colChangeCase").Index
                    Dim curcase As String = .Rows(row).Cells("colChangeCase").Value
                    If CStr(.Rows(row).Cells("colRenRep").Value) = "No Change" Then .Rows(row).Cells("colRenRep").Value = "Update"
            End Select


        End With
    End Sub
    Private Sub sharedParsForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Sizes the grid once when the form is first shown, using the same rule as a finished
        ' resize.
        addProjectParsForm_ResizeEnd(Nothing, Nothing)
    End Sub
    Private Sub addProjectParsForm_ResizeBegin(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        formWidth = Width
        formHeight = Height
    End Sub

    Private Sub addProjectParsForm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        Dim wd As Integer = Me.Width - formWidth
        Dim ht As Integer = Me.Height - formHeight
        ' The grid keeps fixed margins from the form's outer size, so an 800x600 form gives a
        ' 759x500 grid.
        dgPars.Width = Me.Width - 41
        dgPars.Height = Me.Height - 100
    End Sub

    ''' <summary>
    ''' Builds a new par from the picker's three text controls when the dialog returns OK, otherwise
    ''' returns Nothing.
    ''' </summary>
    Private Function parPicker() As par
        Dim parPickerF As New parPickerForm(pList)
        If Windows.Forms.DialogResult.OK = parPickerF.ShowDialog Then
            Dim newpar As New par
            newpar.Type = parPickerF.tbParType.Text
            newpar.Name = parPickerF.comboPar.Text
            newpar.Group = parPickerF.comboGroup.Text
            Return newpar
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the names of shared parameters whose type matches parameterValueType, ignoring case.
    ''' The first pass keeps those whose group is the family category or "MultipleCategories". If
    ''' none match, a second pass accepts any group. If still none, it returns the single entry "No
    ''' matching Pars" after showing a message.
    ''' </summary>
    Private Function getValidPars(familyCategory As String, parameterValueType As String) As String()
        ' Holds at most 51 names; a further match throws inside the Try, is caught and is skipped
        ' without being counted.
        Dim retSA(50) As String
        Dim iList As Integer = 0
        For Each par In pList
            Try
                ' For type "Text" and category "Doors", a "Text" definition in group "Doors" or
                ' "MultipleCategories" matches, while one in "Walls" matches only in the fallback
                ' pass.
                If (par.Type.ToLower.Equals(parameterValueType.ToLower) And par.Group.ToLower.Equals(familyCategory.ToLower)) _
                    Or (par.Group.ToLower.Equals("MultipleCategories".ToLower) And par.Type.ToLower.Equals(parameterValueType.ToLower)) Then
                    retSA(iList) = par.Name
                    iList += 1
                End If
            Catch ex As Exception

            End Try
        Next
        If iList = 0 Then
            ' if any text allowed then can try for any family type
            For Each par In pList
                Try
                    If par.Type.ToLower.Equals(parameterValueType.ToLower) Then
                        retSA(iList) = par.Name
                        iList += 1
                    End If
                Catch ex As Exception

                End Try
            Next
        End If
        If iList = 0 Then
            retSA(0) = "No matching Pars"
            MsgBox("There are no matching SHARED parameters for family type " & familyCategory & " parameter type " & parameterValueType & ". Try setting the family type to All.")
            iList += 1
        End If
        ' Trims the array to the filled slots; in the sentinel case iList was raised to 1, so
        ' exactly one entry remains.
        ReDim Preserve retSA(iList - 1)
        Return retSA


    End Function

    ''' <summary>
    ''' Joins each row's cell values with fieldSplitChar and the rows with rowSplitChar. Check box
    ''' cells give "True" or "False", and image cells contribute only an empty field. The grid's
    ''' last row is left out unless includeLastRow is True.
    ''' </summary>
    Public Shared Function datagridToString(dg As DataGridView, Optional fieldSplitChar As String = "{", Optional rowSplitChar As String = "}", Optional includeLastRow As Boolean = False) As String
        Dim retString As String = ""
        Dim maxRow As Integer = dg.Rows.Count
        ' With the last row excluded, a grid of 3 rows emits rows 0 and 1; an empty grid gives -1
        ' and the loop does not run.
        If Not includeLastRow Then maxRow -= 1
        For row As Integer = 0 To maxRow - 1 ' ignore last row of grid as will be blank to enable additions
            Dim dgvrow As DataGridViewRow = dg.Rows(row)
            For Each dgcell As DataGridViewCell In dgvrow.Cells
                Dim t As Type = dgcell.GetType
                If t = GetType(DataGridViewComboBoxCell) Then
                    Dim comboCell As DataGridViewComboBoxCell = dgcell
                    retString += comboCell.myValue

                ElseIf t = GetType(DataGridViewTextBoxCell) Then
                    Dim textCell As DataGridViewTextBoxCell = dgcell
                    retString += textCell.myValue

                ElseIf t = GetType(DataGridViewImageCell) Then
                    Dim imageCell As DataGridViewImageCell = dgcell
                    Dim thisImage As Object = imageCell.Value

                ElseIf t = GetType(DataGridViewButtonCell) Then
                    Dim buttonCell As DataGridViewButtonCell = dgcell
                    retString += buttonCell.myValue

                ElseIf t = GetType(DataGridViewCheckBoxCell) Then
                    Dim cBCell As DataGridViewCheckBoxCell = dgcell
                    If cBCell Is Nothing Then
                        retString += "False"
                    Else
                        If CBool(cBCell.Value) Then
                            retString += "True"
                        Else
                            retString += "False"
                        End If
                    End If
                ElseIf t = GetType(DataGridViewLinkCell) Then
                    Dim linkCell As DataGridViewLinkCell = dgcell
                    retString += linkCell.myValue
                End If
                retString += fieldSplitChar
            Next
            ' Trailing empty cells lose their separators too: cells "A", "", "" give "A{{{", which
            ' becomes "A}" here, so parsed rows may have fewer fields than the grid has columns.
            retString = retString.trimEnd(fieldSplitChar) & rowSplitChar
        Next
        ' Also drops the separators of trailing rows that came out completely empty.
        retString = retString.trimEnd(rowSplitChar)
        Return retString
    End Function

    ''' <summary>
    ''' Appends one grid row per array row, starting at row 1 when skipHeader is True and filling
    ''' columns 0 to maxCol, where -1 means the array's last column. The rows are cleared first
    ''' unless NoClear is True. It returns False only when impList is Nothing, and maxCol must not
    ''' exceed the grid's last column index.
    ''' </summary>
    Public Shared Function dataGridViewStuffer(impList As String(,), ByRef dGrid As System.Windows.Forms.DataGridView, Optional NoClear As Boolean = False, Optional skipHeader As Boolean = False, Optional maxCol As Integer = -1) As Boolean
        Dim comboCol As DataGridViewComboBoxColumn

        If impList Is Nothing Then
            MsgBox("No list to assign to DataGridView")
            Return False
        Else
            If Not NoClear Then dGrid.Rows.Clear()
            Dim impCols As Integer = 0
            Dim impRows As Integer = 0
            Dim newRow As DataGridViewRow
            Dim newCell As DataGridViewCell

            Dim iStart As Integer = 0
            If skipHeader Then iStart = 1
            If maxCol = -1 Then maxCol = impList.GetUpperBound(1)
            For iRow = iStart To impList.GetUpperBound(0)
                newRow = New DataGridViewRow()
                ' CreateCells builds cells matching the grid's columns, so each cell type follows
                ' its column's type.
                newRow.CreateCells(dGrid)

                For iCol = 0 To maxCol
                    If dGrid.Columns(iCol).GetType.Equals(GetType(DataGridViewComboBoxColumn)) Then
                        Dim comboVal As String
                        comboVal = matchValfromComboColumnList(dGrid.Columns(iCol), impList(iRow, iCol))
                        ' A value not found in the combo list is added to both the column and this
                        ' cell's items, so a value that was saved but is now unknown still shows
                        ' instead of being rejected.
                        If comboVal Is Nothing Then
                            comboVal = impList(iRow, iCol)
                            CType(dGrid.Columns(iCol), DataGridViewComboBoxColumn).Items.Add(comboVal)
                            CType(newRow.Cells(iCol), DataGridViewComboBoxCell).Items.Add(comboVal)
                        End If
                        newRow.Cells(iCol).Value = comboVal

                    ElseIf dGrid.Columns(iCol).GetType.Equals(GetType(DataGridViewCheckBoxColumn)) Then
                        If Not String.IsNullOrWhiteSpace(impList(iRow, iCol)) Then
                            newRow.Cells(iCol).Value = impList(iRow, iCol)
                        Else
                            ' A blank check box value becomes False rather than an empty string.
                            newRow.Cells(iCol).Value = False

                        End If
                    Else
                        newRow.Cells(iCol).Value = impList(iRow, iCol)
                    End If
                Next

                dGrid.Rows.AddRange(New DataGridViewRow() {newRow})
            Next
        End If
        Return True

    End Function
    ''' <summary>
    ''' Looks for an item equal to find regardless of case and returns the item's own text, so
    ''' "text" returns "Text". It returns Nothing when no item matches.
    ''' </summary>
    Public Shared Function matchValfromComboColumnList(dgvCBC As System.Windows.Forms.DataGridViewComboBoxColumn, find As String) As String ' find closest match for value in a datagridview combobox column
        Dim values(20) As String
        Dim i As Integer = 0
        Dim ival As Integer
        For Each item In dgvCBC.Items
            If item.ToString.ToLower = find.ToLower Then
                Return item.ToString
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Handling DataError with an empty body stops the grid from showing its default error dialog
    ''' for values it cannot display or commit.
    ''' </summary>
    Private Sub dgPars_DataError(sender As Object, e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgPars.DataError

    End Sub

    Private Sub dgPars_CellContentClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)

    End Sub
End Class
