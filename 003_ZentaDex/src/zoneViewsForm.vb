' Lets the user edit a table of zone view definitions, in which each dgViews row gives a view type
' (column 3), a view template (4), a level (5), a title block (13) and tagging options (14–21),
' alongside a scope box grid. setvars drives loading and saving. With mode False it fills the
' dropdowns from the Revit document, reads the spreadsheet in zoneControlFile into a string array,
' pads it to 22 columns, and pushes the array into zoneViews.viewList and the grid. With mode True
' it reads the grid back and writes the spreadsheet when cellsChanged is set. The shared flag
' pushed is raised while code writes cells, so the grid event handlers count only user edits as
' changes. Those handlers rebuild the per-row dropdowns and read-only state whenever the view type
' changes, and closing the form saves through setvars(True).
Imports Autodesk.Revit.DB

<Serializable()> Partial Public Class zoneViewsForm
    Inherits System.Windows.Forms.Form

#Region "Class variables"
    Protected m_treeTypeNodes As New ArrayList()
    Protected m_types As New ArrayList()
    ''' <summary>
    ''' Set by the grid handlers and the row copy menus when the user edits while pushed is False,
    ''' and by setvars when it pads the table. It is cleared after a successful ExcelWrite. On save
    ''' it decides whether the spreadsheet is rewritten. Being Shared, the value is seen by every
    ''' instance and by the Shared helpers.
    ''' </summary>
    Public Shared cellsChanged As Boolean = False
    ''' <summary>
    ''' Built once, when the class is first used, from Command.arData and the name returned by
    ''' Utils.excelFileName("zoneviews"). setvars reads and writes the table through this path.
    ''' </summary>
    Public Shared zoneControlFile As String = Command.arData & Utils.excelFileName("zoneviews")
    ''' <summary>
    ''' Shared helpers such as setCellReadWrite raise it themselves and lower it again only if they
    ''' were the ones that raised it, so a caller that already holds it True keeps it True.
    ''' </summary>
    Public Shared pushed As Boolean = True ' This is true when a value is being added / changed in code, to block Celldirty state
    ''' <summary>
    ''' Raised together with cellsChanged whenever the table is padded or kept as changed, and
    ''' lowered again after the spreadsheet is written successfully.
    ''' </summary>
    Public Shared embedded As Boolean = False ' Set this to add the table to the array as it is not yet embedded.
    Public Shared tagCatsElev As List(Of String)
    Public Shared tagCatsPlan As List(Of String)
#End Region
    ''' <summary>
    ''' Row and column of the last mouse-down in dgViews, -1 until the first click. CMSDup_Opening
    ''' reads cdx to decide whether the Enable/Disable menu items are limited to one value.
    ''' </summary>
    Dim rdx As Integer = -1, cdx As Integer = -1
    Dim cell As DataGridViewCell = Nothing
    ''' <summary>
    ''' Text of the last clicked non-empty cell. When non-blank, Enable/Disable all touch only the
    ''' rows whose column 1 equals it. A click on an empty cell leaves the earlier text in place.
    ''' </summary>
    Dim cellVal As String = ""

#Region "Form loading"
    ''' <summary>
    ''' When reset is True, the saved form location is not restored, and setvars receives
    ''' defaultDialog True, so the form values stored in the project are not loaded either.
    ''' </summary>
    Public Sub New(obj As Object, Optional reset As Boolean = False)

        ' This call is required by the designer.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        Me.HelpProvider1.HelpNamespace = Command.arHelpFile

        ' The two helpers let dgScopeBoxes and dgViews grow with the form when it is resized.
        Dim growScopes As New growForm(Me, dgScopeBoxes, True, Nothing, True) ' A helper to enable the form to be resized to see more.
        Dim growViews As New growForm(Me, dgViews, False, Nothing, True) ' A helper to enable the form to be resized to see more.

        ' Cleared here because the flag is Shared and would otherwise carry a previous instance's
        ' unsaved state into this one.
        cellsChanged = False

        ' Read the form location control file.
        If Not reset Then
            ' Restores location and size before any data is loaded; skipped on reset so the
            ' designer layout is used.
            getsetForm(Me, False, setFormLocationType.resizeFormAndControls, True, False, True, "", False, Nothing)
        End If

        AddHandler dgViews.CellValueChanged, AddressOf dgViews_CellValueChanged

        ' Loads all data with pushed held True inside setvars, so filling the grid does not mark
        ' the table as changed.
        setvars(False, reset)

        reset = False

        AddHandler dgViews.CellValueChanged, AddressOf dgViews_CellValueChanged
        ' Attached only after the load, so that filling combo cells in code does not run the
        ' dirty-state handler.
        AddHandler dgViews.CurrentCellDirtyStateChanged, AddressOf dgPars_CurrentCellDirtyStateChanged
        AddHandler dgViews.RowsRemoved, AddressOf dgViews_RowsRemoved

        ' From here on, user edits in the grid set cellsChanged.
        pushed = False

    End Sub

    ''' <summary>
    ''' With mode False the method loads controls and the table; with mode True it saves them.
    ''' defaultDialog True skips reading the form values stored in the project and the final form
    ''' resize. The steps run in this order: raise pushed, call transStart, read project form
    ''' values, load or save the table, read or write each control through getSetStrVar, call
    ''' transStop, lower pushed.
    ''' </summary>
    Public Sub setvars(mode As Boolean, Optional defaultDialog As Boolean = False)

        pushed = True

        ' Paired with the transStop call near the end of the method.
        Dim rc As Boolean = transStart("SetVars", False)

        ' Starts False and is passed to getsetFormValsinProject. Nothing else assigns it, so only
        ' a value set by that call can send the load into the comparison branch below.
        Dim reset As Boolean = False
        ' Group name under which every control value below is stored by getSetStrVar.
        Dim rTN As String = "ZoneViews"

        If Not defaultDialog Then getsetFormValsinProject(Me, mode, "", reset, False, False)

        If Not mode Then ' load up dropdown data into the form form project settings.
            ' Set this out here because we are going to use the data in the SB table.
            If lbTblock.Items.Count = 0 Then
                ' Entries use the "FamilyName:TypeName" form, the same form stuffTblockCell uses
                ' for the title block cells, so saved values match in both places.
                For Each fs As FamilySymbol In getTblockFamilies(Nothing) ' Title Blocks
                    lbTblock.Items.Add(fs.Family.Name & ":" & fs.Name)
                Next
                If lbTblock.Items.Count > 0 Then lbTblock.SelectedIndex = 0 ' Insists on having a selected index.
            End If
            If lbViewport.Items.Count = 0 Then
                For Each fst As ElementType In getViewportLabelFamilies(Nothing)
                    lbViewport.Items.Add(fst.Name)
                Next
                If lbViewport.Items.Count > 0 Then lbViewport.SelectedIndex = 0 ' Insists on having a selected index.
            End If
            If lbViewportMin.Items.Count = 0 Then
                ' Filled from the same getViewportLabelFamilies call as lbViewport, so the two
                ' lists offer identical choices.
                For Each fst As ElementType In getViewportLabelFamilies(Nothing)
                    lbViewportMin.Items.Add(fst.Name)
                Next
                If lbViewportMin.Items.Count > 0 Then lbViewportMin.SelectedIndex = 0 ' Insists on having a selected index.
            End If
            ' Load up the levels
            If lbDefaultLevel.Items.Count = 0 Then
                ' Takes the Values of the collection getLevels returns. stuffLevelCell uses the
                ' same call as a SortedList keyed by Double, so the levels come out in key order.
                For Each doc As Level In getLevels(Nothing, Nothing, False, False, False).Values()
                    lbDefaultLevel.Items.Add(doc.Name)
                Next
                If lbDefaultLevel.Items.Count > 0 Then lbDefaultLevel.SelectedIndex = 0 ' Insists on having a selected index.
            End If

            Dim Arr As String(,)
            ' Reads the whole sheet into a two-dimensional string array, rows in dimension 0 and
            ' columns in dimension 1.
            Arr = ExcelRead(zoneControlFile, 0, 0, False, -1, "", False, False, False, False, "Select Sheet")

            ' If nothing could be read, the rest of the load is skipped and the grid stays as it
            ' is.
            If Arr Is Nothing Then Exit Sub

            Dim changedLayout As Boolean = False
            ' The table must have 22 columns, indices 0 to 21, the last one being the sub-family
            ' tagging flag. For example, a sheet read with upper bound 20 gets 21 − 20 = 1 new
            ' column filled with "False". It is flagged as changed so that the next save writes
            ' the wider layout back.
            If Arr.GetUpperBound(1) <> 21 Then
                Arr = addColumnstoArray(Arr, 21 - Arr.GetUpperBound(1), "False")
                cellsChanged = True
                embedded = True
                pushed = True
                changedLayout = True
            End If

            ' Rows that already have column 21 but leave it blank are also given "False", so the
            ' tagging dialog always finds a Boolean-like value there.
            For idx As Integer = 0 To Arr.GetUpperBound(0)
                If String.IsNullOrWhiteSpace(Arr(idx, 21)) Then
                    Arr(idx, 21) = "False"
                    cellsChanged = True
                    embedded = True
                    pushed = True
                    changedLayout = True
                End If
            Next

            ' The notice appears once per load, whether the padding came from missing columns,
            ' blank cells, or both.
            If changedLayout Then
                MsgBox("View Tagging Update: 'Shared nested families' can now be tagged. A save to Excel will be required.")
            End If

            If reset Then ' We have been though this once and want to ensure that we uses the default view and not a user modified view. 
                ' Current grid contents in the same array shape as the file, used for the
                ' comparison below.
                Dim dgvArr As String(,) = dataGridViewtoStringArray(dgViews, False, True, False)
                Dim cols As New List(Of Integer) ' Compare these columns to see if anything has changed.
                Dim diffstr As String = ""
                cols.Add(0) ' Column 0 contains the descriptor line.
                ' Only column 0 is compared. diffstr receives a text description of the rows that
                ' differ, which is then shown to the user.
                If Not myEquals(dgvArr, Arr, cols, diffstr) Then ' There were changes. Ask user "do you want to reset to default values?"
                    ' Converts the list into a datagrid without changing the defaults. 
                    Dim zd As New zoneViewsDiff()
                    ' Splits diffstr into rows on CRLF and into cells on commas, so that
                    ' zoneViewsDiff can list the differences in its own grid.
                    Dim dsa As String(,) = stringToArray(diffstr, False, vbCrLf, ",", -1, -1) 'Second instance of string ot array but for a different purposes
                    dataGridViewStuffer(dsa, zd.dgv, False, 64, False, Nothing, False, False, False, False, Nothing, False)
                    If zd.ShowDialog() = Windows.Forms.DialogResult.Yes Then
                        ' zd.DialogResult.ToString() = Yes: User wants to delete old settings; CANCEL: Do not change settings.
                        Arr.myReplace("<ScopeBox>", "<ScopeBoxName>") ' Adapt the the revised column name - ScopeBox -> ScopeBoxName
                        ' viewList is rebuilt from the file array before the grid is filled, so
                        ' both hold the same rows.
                        zoneViews.viewList = zoneViews.importZones(Arr, True)
                        dataGridViewStuffer(Arr, dgViews, False, 64, False, Nothing, True, False, True, False, Nothing, True)
                        ' Runs after dataGridViewStuffer because the combo rebuilds read the
                        ' values that were just written into each row.
                        stuffLevelsandTblocks(dgViews, cbAllLevels.Checked)
                        setViewTemplatePulldowns(dgViews)
                        stuffScopeBoxSetTypes(dgScopeBoxes.Columns(2))  ' Column 2 for Scope SetTypes on dgScopeBoxes
                    Else
                        ' Without Yes, the user's grid is kept. It is marked as changed, and
                        ' viewList is rebuilt from the grid rather than from the file.
                        cellsChanged = True
                        embedded = True
                        pushed = True
                        Arr = dataGridViewtoStringArray(dgViews, False, True, False)
                        zoneViews.viewList = zoneViews.importZones(Arr, True)
                        If vbYes = MsgBox("Overwrite the settings in " & Utils.excelFileName("zoneviews") & "? Failure to do so can result in unexpected results.", vbYesNo) Then
                            ' A successful write makes the file match the grid, so both change
                            ' flags are cleared; a failed write leaves them set for the next save.
                            If ExcelWrite(zoneControlFile, Arr, Nothing, True, False, False, Nothing, False, False, False, Nothing, False, False, ":") Then
                                cellsChanged = False
                                embedded = False
                            Else
                                MsgBox("Failed to overwrite '" & Utils.excelFileName("zoneviews") & "'")
                            End If
                        Else
                            MsgBox("'" & Utils.excelFileName("Zoneviews") & "' not overwritten!")
                        End If
                    End If
                Else
                    ' No differences in column 0: the grid is left as it is and only viewList is
                    ' refreshed from it.
                    zoneViews.viewList = zoneViews.importZones(dgvArr, True)
                End If
            Else
                Arr.myReplace("<ScopeBox>", "<ScopeBoxName>") ' Adapt the the revised column name - ScopeBox -> ScopeBoxName
                ' Normal load path: the file array feeds viewList and the grid, then the level,
                ' title block, template and scope set dropdowns are rebuilt over the loaded
                ' values.
                zoneViews.viewList = zoneViews.importZones(Arr, True)
                dataGridViewStuffer(Arr, dgViews, False, 64, False, Nothing, True, False, True, False, Nothing, True)
                stuffLevelsandTblocks(dgViews, cbAllLevels.Checked)
                setViewTemplatePulldowns(dgViews)
                stuffScopeBoxSetTypes(dgScopeBoxes.Columns(2))  ' Column 2 for Scope SetTypes on dgScopeBoxes
            End If
        Else
            ' Get note on any changes made so that the user gets a 
            ' choice of saving the current settings or retaining the old ones. 
            Dim dgvArr As String(,) = dataGridViewtoStringArray(dgViews, False, True, False)
            ' The grid is the source when saving. The spreadsheet is read only when the grid
            ' produces no array.
            Dim v As String(,) = dgvArr
            If v Is Nothing Then
                v = ExcelRead(zoneControlFile, 0, 0, False, -1, "", False, False, False, False, "Select Sheet")
            End If
            ' Applies the same 22-column padding as the load path, so a grid or file in the older
            ' layout is saved in the new one.
            If v.GetUpperBound(1) <> 21 Then
                v = addColumnstoArray(v, 21 - v.GetUpperBound(1), "False")
                cellsChanged = True
                embedded = True
                pushed = True
            End If

            For idx As Integer = 0 To v.GetUpperBound(0)
                If String.IsNullOrWhiteSpace(v(idx, 21)) Then
                    v(idx, 21) = "False"
                    cellsChanged = True
                    embedded = True
                    pushed = True
                End If
            Next

            zoneViews.viewList = zoneViews.importZones(v, True) ' This should be a refresh based on the datagrid data, not the data from file. 
            ' Refills the grid from the padded array, so any column added above appears in the
            ' grid as well.
            dataGridViewStuffer(v, dgViews, False, 64, False, Nothing, True, False, True, False, Nothing, True)
            ' Written only when something changed and the grid has more than one row; the flags
            ' stay set if ExcelWrite fails.
            If cellsChanged And dgViews.RowCount > 1 Then
                If ExcelWrite(zoneControlFile, v, Nothing, True, False, False, Nothing, True, False, False, Nothing, False, False, ":") Then
                    cellsChanged = False
                    embedded = False
                End If
            End If
        End If

        ' Each call pairs one control with a key under the ZoneViews group and a default used when
        ' nothing is stored, such as "0.5" for the 3D offset or True for recreating views. mode
        ' picks the direction, the same as for the table above.
        getSetStrVar(rTN, tb3DSkew.Text, "threeDOffset", mode, "0.5", True, Nothing)
        getSetStrVar(rTN, lbSheetTemplate.Text, "ShtTemplate", mode, "", False, lbSheetTemplate)
        getSetStrVar(rTN, lbTblock.Text, "lbTBlock", mode, "", False, lbTblock)
        getSetStrVar(rTN, lbViewport.Text, "lbViewport", mode, "", False, lbViewport)
        getSetStrVar(rTN, lbViewportMin.Text, "lbViewportmin", mode, "", False, lbViewportMin)
        getSetStrVar(rTN, lbDefaultLevel.Text, "lbDefLvls", mode, "", False, lbDefaultLevel)
        getSetStrVar(rTN, cbAllLevels.Checked, "allLevels", mode, False, False, Nothing)
        getSetStrVar(rTN, cbRecreateViews.Checked, "Recreate", mode, True, False, Nothing)
        getSetStrVar(rTN, cbLeaveOpen.Checked, "Leaveopen", mode, True, False, Nothing)
        getSetStrVar(rTN, cbUseNos.Checked, "ElevUseNos", mode, False, False, Nothing)

        ' Stores or restores the form layout a second time, but only when dgScopeBoxes is exactly
        ' 201 wide and this is not a default-dialog call.
        If dgScopeBoxes.Size.Width = 201 AndAlso Not defaultDialog Then getsetForm(Me, mode, setFormLocationType.resizeFormAndControls, True, False, False, "", False, Nothing)

        Dim rslt As Boolean

        transStop(True, False, rslt)

        ' Lowered last, so every cell write made during this method is ignored by the change
        ' tracking.
        pushed = False

    End Sub

    ''' <summary>
    ''' For each row, rebuilds the level combo (column 5) and the title block combo (column 13) from
    ''' the document, then applies the read-only rules. setCellReadWrite runs last because it may
    ''' write "&lt;NA&gt;" or "&lt;Default&gt;" into column 5, and stuffLevelCell has by then added
    ''' both of those to the cell's items.
    ''' </summary>
    Public Shared Function stuffLevelsandTblocks(ByRef dg As DataGridView, allLevels As Boolean)
        ' Over a copy of the rows: Mono takes the new row out and puts it back when a combo cell is set.
        For Each r As DataGridViewRow In dg.Rows.Cast(Of DataGridViewRow).ToList()
            Dim cell As DataGridViewComboBoxCell
            cell = r.Cells(5)
            Debug.Print(cell.Value)
            stuffLevelCell(cell, allLevels)
            cell = r.Cells(13)
            Debug.Print(cell.Value)
            stuffTblockCell(cell)
            setCellReadWrite(r)
        Next
    End Function
    ''' <summary>
    ''' Rebuilds the template combo of every row, keeping each row's current choice where the new
    ''' list still contains it.
    ''' </summary>
    Public Shared Function setViewTemplatePulldowns(ByRef dg As DataGridView)
        For Each r As DataGridViewRow In dg.Rows
            setViewTemplate(r)
        Next
    End Function
    ''' <summary>
    ''' The view type in column 3 decides the rules. Plan, RCP, Area, Structural and Schedule make
    ''' the level editable and grey out column 7 with "&lt;NA&gt;". 3DLevel makes both editable,
    ''' with column 7 defaulting to "1". 3D, Section and Elevation grey out the level with
    ''' "&lt;NA&gt;" and leave column 7 editable, and Elevation forces it to "4". Column 14
    ''' (tagging) is editable only for Plan, RCP, Area, Structural, Section and Elevation. A type
    ''' matching no case changes nothing.
    ''' </summary>
    Public Shared Function setCellReadWrite(ByRef r As DataGridViewRow) ' Sets up the appropriate levels type as read only dependent on type.
        Dim greyOut As New DataGridViewCellStyle()
        greyOut.BackColor = SystemColors.GrayText
        greyOut.ForeColor = SystemColors.InfoText
        ' True only when this call raised pushed itself, so the reset at the end never lowers a
        ' flag the caller had raised.
        Dim alreadyPushed As Boolean = False
        If Not pushed Then
            pushed = True
            alreadyPushed = True
        End If
        Dim vType As String = r.Cells(3).Value
        Select Case vType
            Case "Plan", "RCP", "Area", "Structural", "Schedule" ' Disable
                r.Cells(5).ReadOnly = False
                r.Cells(5).Style = Nothing
                If r.Cells(5).Value = "<NA>" Then
                    r.Cells(5).Value = "<Default>"
                End If
                ' Column 7 ends up holding "<NA>", because the later assignment in this case
                ' overwrites the 1.
                r.Cells(7).Value = 1
                r.Cells(7).ReadOnly = True
                r.Cells(7).Style = greyOut
                r.Cells(7).Value = "<NA>"
            Case "3DLevel" ' RW
                r.Cells(5).ReadOnly = False
                r.Cells(5).Style = Nothing
                If r.Cells(5).Value = "<NA>" Then
                    r.Cells(5).Value = "<Default>"
                End If
                r.Cells(7).ReadOnly = False
                r.Cells(7).Style = Nothing
                ' A 3DLevel row coming from a type that showed "<NA>" gets "1" as its starting
                ' value; any other existing value is kept.
                If r.Cells(7).Value = "<NA>" Then r.Cells(7).Value = "1"
            Case "3D", "Section", "Elevation" ' NA
                r.Cells(5).ReadOnly = True
                r.Cells(5).Style = greyOut
                r.Cells(5).Value = "<NA>"
                DirectCast(r.Cells(5), DataGridViewComboBoxCell).Style = greyOut ' Odd that this needs to be done like this.
                r.Cells(7).ReadOnly = False
                r.Cells(7).Style = Nothing
                If vType.Equals("Elevation") Then
                    ' Elevation always resets column 7 to "4"; 3D and Section keep whatever value
                    ' it had.
                    r.Cells(7).Value = "4"
                End If
        End Select
        Dim v As Object = r.Cells(3).Value
        ' Compared as late-bound Objects. An empty cell (Nothing) matches neither list, so column
        ' 14 is left untouched for it.
        If v = "Plan" Or v = "RCP" Or v = "Area" Or v = "Structural" Or v = "Section" Or v = "Elevation" Then
            r.Cells(14).ReadOnly = False
            r.Cells(14).Style = Nothing
        ElseIf v = "3D" Or v = "3DLevel" Or v = "Schedule" Then
            r.Cells(14).ReadOnly = True
            r.Cells(14).Style = greyOut
        End If
        If alreadyPushed Then pushed = False
    End Function
    ''' <summary>
    ''' Items are "&lt;Default&gt;", then the level names, then "&lt;NA&gt;". The current value is
    ''' kept if it is one of the level names, otherwise the cell becomes "&lt;Default&gt;".
    ''' "&lt;NA&gt;" is added after that check, so a cell holding "&lt;NA&gt;" is reset to
    ''' "&lt;Default&gt;" here; setCellReadWrite puts "&lt;NA&gt;" back for 3D, Section and
    ''' Elevation rows. For example, a cell naming a level that no longer exists becomes
    ''' "&lt;Default&gt;".
    ''' </summary>
    Public Shared Function stuffLevelCell(ByRef cell As DataGridViewComboBoxCell, useAllLevels As Boolean)
        Dim rdx As Integer = cell.RowIndex
        Dim cdx As Integer = cell.ColumnIndex

        Dim lookupItem As String = cell.Value
        cell.Items.Clear()
        cell.Items.Add("<Default>")

        ' useAllLevels comes from cbAllLevels and is passed through to getLevels to choose which
        ' levels are offered.
        Dim lvls As SortedList(Of Double, Level) = getLevels(Nothing, Nothing, False, useAllLevels, False)
        For Each lvl As Level In lvls.Values
            cell.Items.Add(lvl.Name)
        Next
        If lookupItem IsNot Nothing AndAlso cell.Items.Contains(lookupItem) Then
            cell.Value = lookupItem
        Else
            cell.Value = "<Default>"
        End If
        cell.Items.Add("<NA>")

    End Function

#Region "All Form Cell Setup and handling"
    ''' <summary>
    ''' Works on the row at e.RowIndex only, refreshing that row's template list and read-only cells
    ''' from its view type in column 3.
    ''' </summary>
    Private Sub dgViews_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs)
        Dim c As Integer = 3
        Dim r As Integer = e.RowIndex
        Dim cell As DataGridViewCell = dgViews(c, r)
        Dim column As DataGridViewColumn = dgViews.Columns(c)
        Dim v As String = ""
        ' Column 3 is read as a string, unless the cell is a checkbox, in which case isTrue
        ' converts its value.
        If cell.ValueType.Equals(GetType(Boolean)) Then
            v = isTrue(DirectCast(cell, DataGridViewCheckBoxCell).Value)
        Else
            v = cell.Value
        End If
        Dim cdxtweak As Integer = 0 'This is a place holder for non dg global variable data.
        Select Case c
            Case 3 + cdxtweak ' changing the view type also entails setting the view template and row type Autofill numbers 
                Dim dr As DataGridViewRow = cell.OwningRow
                setViewTemplate(dr)
                dr = cell.OwningRow
                setCellReadWrite(dr)
        End Select
    End Sub
    ''' <summary>
    ''' Any committed edit outside column 0 marks the table as changed unless code is writing
    ''' (pushed). An edit to the view type in column 3 also rebuilds that row's template list and
    ''' read-only state.
    ''' </summary>
    Private Sub dgViews_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        Dim c As Integer = e.ColumnIndex
        If Not pushed Then
            If c <> 0 Then cellsChanged = True ' Set change on cell change event
        End If
        If c = 3 Then
            Dim r As Integer = e.RowIndex
            Dim cell As DataGridViewCell = dgViews(c, r)
            Dim column As DataGridViewColumn = dgViews.Columns(c)
            Dim v As String = ""
            If cell.ValueType.Equals(GetType(Boolean)) Then
                v = isTrue(DirectCast(cell, DataGridViewCheckBoxCell).Value)
            Else
                v = cell.Value
            End If
            Dim cdxtweak As Integer = 0 'This is a place holder for non dg global variable data.
            Select Case c
                Case 3 + cdxtweak ' changing the view type also entails setting the view template and row type Autofill numbers 
                    Dim dr As DataGridViewRow = cell.OwningRow
                    setViewTemplate(dr)
                    dr = cell.OwningRow
                    setCellReadWrite(dr)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Same logic as CellValueChanged, for the value-pushed event the grid raises in virtual mode.
    ''' </summary>
    Private Sub dgViews_CellValuePushed(sender As Object, e As DataGridViewCellValueEventArgs) Handles dgViews.CellValuePushed
        Dim c As Integer = e.ColumnIndex
        If Not pushed Then
            If c <> 0 Then cellsChanged = True ' Set change on cell change event
        End If
        If c = 3 Then
            Dim r As Integer = e.RowIndex
            Dim cell As DataGridViewCell = dgViews(c, r)
            Dim column As DataGridViewColumn = dgViews.Columns(c)
            Dim v As String = ""
            If cell.ValueType.Equals(GetType(Boolean)) Then
                v = isTrue(DirectCast(cell, DataGridViewCheckBoxCell).Value)
            Else
                v = cell.Value
            End If
            Dim cdxtweak As Integer = 0 'This is a place holder for non dg global variable data.
            Select Case c
                Case 3 + cdxtweak ' changing the view type also entails setting the view template and row type Autofill numbers 
                    Dim dr As DataGridViewRow = cell.OwningRow
                    setViewTemplate(dr)
                    dr = cell.OwningRow
                    setCellReadWrite(dr)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Handling this event stops the grid from showing its own error dialog, for example when a
    ''' combo cell holds a value missing from its items; the details go only to the debug output.
    ''' </summary>
    Private Sub dgViews_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgViews.DataError
        Debug.Print(e.Exception.Message & vbCrLf & e.Exception.StackTrace)
    End Sub
    ''' <summary>
    ''' Commits every edit as soon as the cell becomes dirty, so a combo or checkbox choice takes
    ''' effect at once instead of when the cell loses focus. The level (5) and title block (13)
    ''' columns are left to commit normally.
    ''' </summary>
    Private Sub dgPars_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim c As Integer = dgViews.CurrentCell.ColumnIndex
        If Not ((c = 5) Or (c = 13)) Then
            Dim r As Integer = dgViews.CurrentCell.RowIndex
            ' Committing here raises CellValueChanged, which does the change tracking before the
            ' handling below runs.
            dgViews.CommitEdit(DataGridViewDataErrorContexts.Commit)
            dgViews.Update()
            Debug.Print("Col: " & c & " Row: " & r)
            Debug.Print("DG Cols: " & dgViews.ColumnCount & " DG Rows: " & dgViews.RowCount)
            Debug.Print("ViewList Count: " & zoneViews.viewList.Count)
            Dim cell As DataGridViewCell = dgViews.CurrentCell
            Dim column As DataGridViewColumn = cell.OwningColumn
            Dim v As String
            If cell.ValueType.Equals(GetType(Boolean)) Then
                v = isTrue(DirectCast(cell, DataGridViewCheckBoxCell).Value)
            Else
                v = cell.Value
            End If
            Dim cdxtweak As Integer = 0 'This is a place holder for non dg global variable data.
            Select Case c
                Case 3 + cdxtweak ' changing the view type also entails setting the view template and row type Autofill numbers 
                    ' The template combo sits in the column just right of the view type.
                    Dim cellA As DataGridViewComboBoxCell = dgViews(c + 1, r) 'Cell containing view template
                    Dim selectedItem As String = cellA.Value
                    cellA.Items.Clear()
                    ' Each view type lists the view family types of its own family; 3D and 3DLevel
                    ' share the three-dimensional list. Schedule matches no case, so its list is
                    ' left empty.
                    Select Case v
                        Case "Plan"
                            For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.FloorPlan, Nothing, Nothing, True)
                                cellA.Items.Add(vft.Name)
                            Next
                        Case "RCP"
                            For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.CeilingPlan, Nothing, Nothing, True)
                                cellA.Items.Add(vft.Name)
                            Next
                        Case "3D"
                            For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.ThreeDimensional, Nothing, Nothing, True)
                                cellA.Items.Add(vft.Name)
                            Next
                        Case "3DLevel"
                            For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.ThreeDimensional, Nothing, Nothing, True)
                                cellA.Items.Add(vft.Name)
                            Next
                        Case "Elevation"
                            For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.Elevation, Nothing, Nothing, True)
                                ' Elevation types rejected by checkSingleDirectionElevMarker are
                                ' still listed, but with a "Disabled:" prefix so they can be told
                                ' apart from the valid ones.
                                If zoneViews.checkSingleDirectionElevMarker(vft) Then
                                    cellA.Items.Add(vft.Name)
                                Else
                                    cellA.Items.Add("Disabled:" & vft.Name) ' Invalid for use. Will be removed
                                End If
                            Next
                        Case "Section"
                            For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.Section, Nothing, Nothing, True)
                                cellA.Items.Add(vft.Name)
                            Next
                        Case "Area"
                            For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.AreaPlan, Nothing, Nothing, True)
                                cellA.Items.Add(vft.Name)
                            Next
                        Case "Structural"
                            For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.StructuralPlan, Nothing, Nothing, True)
                                cellA.Items.Add(vft.Name)
                            Next
                    End Select
                    ' Keeps the previous template if the new type still offers it, otherwise falls
                    ' back to the first entry (an empty list leaves the cell as it is).
                    If cellA.Items.Contains(selectedItem) Then
                        cellA.Value = selectedItem
                    ElseIf cellA.Items.Count > 0 Then
                        cellA.Value = cellA.Items(0)
                    End If
                    dgViews.CommitEdit(DataGridViewDataErrorContexts.Commit)
                    Dim dr As DataGridViewRow = cell.OwningRow
                    setCellReadWrite(dr)

                    If Not pushed Then cellsChanged = True

                    dgViews.CommitEdit(DataGridViewDataErrorContexts.Commit)
                ' Clicking into a name column opens the naming dialog, and a non-blank result
                ' replaces the cell text.
                Case 8 + cdxtweak, 9 + cdxtweak, 11 + cdxtweak, 12 + cdxtweak ' ViewName, ViewSheetName, Sheetname, SheetNumber
                    ' Here we handle the change to name. We want to build the name from the template in the column
                    ' For the first row only. 
                    Dim lvl As Level = getLevels(Nothing, Nothing, False, False, False).Values.First 'This might cause duplicate names if the level is not termined a 1st floor. 
                    Dim zb As String() = {"ScopeBoxName"}
                    v = dgViews(3, r).Value ' The view type
                    Dim vals As String = generateNamingParString(lvl, "ScopeDataP", Command.arData & Utils.excelFileName("ScopeBoxNames"), zb)
                    ' A blank result leaves the cell unchanged. This is what happens when the
                    ' dialog is not confirmed, because generateNamingParString then returns
                    ' Nothing.
                    If Not String.IsNullOrWhiteSpace(vals) Then
                        If Not pushed Then cellsChanged = True
                        cell.Value = vals ' Needs the level ID and a time stamp. or a level name and a date stamp.
                        dgViews.CommitEdit(DataGridViewDataErrorContexts.Commit)
                    End If
            End Select
            dgViews.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
        'Means we must put checks in cellvaluechanged for the three combo boxes. 
    End Sub
    ''' <summary>
    ''' Builds the parameter choices as "None", then extraPars, then the element's parameter names
    ''' with quotes removed, and shows NameFormatForm with them. On OK it takes the chosen row of
    ''' NameFormatForm.p: column 1 is the prefix, and columns 2 and 3, 4 and 5, and so on, are
    ''' parameter and suffix pairs stored into s1 and s2 from index 1. Without OK, every part stays
    ''' Nothing and the result is Nothing.
    ''' </summary>
    Public Shared Function generateNamingParString(ele As Autodesk.Revit.DB.Element, varGrp As String, templateFile As String, Optional extraPars As String() = Nothing) As String

        Dim vars As String = ""
        Dim sids As String
        ' Each array has indices 0 to 7, and index 0 is never filled. A row with more than seven
        ' pairs throws at index 8, and the empty Catch below stops the copying there.
        Dim s1(7), s2(7) As String
        vars = ListPars(ele.Parameters, "", False, True, False, Nothing, ",", False, vbCrLf, False, Nothing, False)
        ' If ListPars returns "Comments,Mark" and extraPars is {"ScopeBoxName"}, vars becomes
        ' "None,ScopeBoxName,Comments,Mark".
        vars = "None" & "," & arrayToString(extraPars, vbCrLf, False) & "," & vars.Replace("""", "")
        Dim templateName As String
        Dim V As String() = Utils.stringToSingleArray(vars, ",") ' Puts all the variables into an array. 
        Dim dlog As New NameFormatForm(varGrp, templateFile, V, ele, Nothing, "")
        If DialogResult.OK = dlog.ShowDialog Then
            Dim Arr As String(,) = NameFormatForm.p
            Dim idx As Integer = dlog.arrayIndex
            sids = Arr(idx, 1)
            Dim cdx As Integer = 1
            Try
                For jdx As Integer = 2 To Arr.GetUpperBound(1) Step 2
                    s1(cdx) = Arr(idx, jdx)
                    s2(cdx) = Arr(idx, jdx + 1)
                    cdx += 1
                Next
            Catch ex As Exception
            End Try
            templateName = Arr(idx, 0)
            templateFile = NameFormatForm.controlFile
        End If
        ' Reached on both paths; without OK, bldName gets a Nothing prefix and empty arrays and
        ' returns Nothing.
        Return bldName(templateName, sids, s1, s2)

    End Function

    Public Shared Function bldName(printNameTemplate As String, namprefix As String, par As String(), suf As String()) As String
        bldName = namprefix
        Dim idx As Integer = 1 ' starts of with the printname template - user defined.
        ' Checked before the first pass, so a blank par(1) returns the prefix alone. A Nothing
        ' entry compares equal to "" here and throws nothing.
        Do Until String.IsNullOrWhiteSpace(par(idx)) = True Or par(idx) = "None" Or par(idx) = "<None>"
            bldName = bldName & "<" & par(idx) & ">" & suf(idx)
            idx += 1
            If idx > 6 Then Exit Do
        Loop
    End Function
    ''' <summary>
    ''' Handles clicks outside the level and title block columns. Column 3 rebuilds the template
    ''' list, columns 8, 9, 11 and 12 open the naming dialog, and column 14 toggles tagging. For a
    ''' header click, e.RowIndex is -1, so the cell lookup throws and the handler leaves through the
    ''' Catch.
    ''' </summary>
    Private Sub dgViews_CellClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgViews.CellClick
        Dim c As Integer = e.ColumnIndex
        If Not ((c = 5) Or (c = 13)) Then
            Dim r As Integer = e.RowIndex
            dgViews.Update()
            Debug.Print("Col: " & c & " Row: " & r)
            Debug.Print("DG Cols: " & dgViews.ColumnCount & " DG Rows: " & dgViews.RowCount)
            Debug.Print("ViewList Count: " & zoneViews.viewList.Count)
            Dim cell As DataGridViewCell
            Dim v As String
            Try
                dgViews.UpdateCellValue(c, r)
                cell = dgViews(c, r)
            Catch ex As System.Exception
                Exit Sub
            End Try
            Dim column As DataGridViewColumn = dgViews.Columns(c)
            If cell.ValueType.Equals(GetType(Boolean)) Then
                v = isTrue(DirectCast(cell, DataGridViewCheckBoxCell).Value)
            Else
                v = cell.Value
            End If
            Dim cdxtweak As Integer = 0 'This is a place holder for non dg global variable data.
            Select Case c
                Case 3 + cdxtweak ' changing the view type also entails setting the view template and row type Autofill numbers 
                    Dim cellA As DataGridViewComboBoxCell = dgViews(c + 1, r) 'Cell containing view template
                    ' Unlike the dirty-state handler, this rebuild does not reassign the cell's
                    ' value from the new list.
                    cellA.Items.Clear()
                    Select Case v
                        Case "Plan"
                            For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.FloorPlan, Nothing, Nothing, True)
                                cellA.Items.Add(vft.Name)
                            Next
                        Case "RCP"
                            For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.CeilingPlan, Nothing, Nothing, True)
                                cellA.Items.Add(vft.Name)
                            Next
                        Case "3D"
                            For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.ThreeDimensional, Nothing, Nothing, True)
                                cellA.Items.Add(vft.Name)
                            Next
                        Case "3DLevel"
                            For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.ThreeDimensional, Nothing, Nothing, True)
                                cellA.Items.Add(vft.Name)
                            Next
                        Case "Elevation"
                            For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.Elevation, Nothing, Nothing, True)
                                If zoneViews.checkSingleDirectionElevMarker(vft) Then
                                    cellA.Items.Add(vft.Name)
                                Else
                                    cellA.Items.Add("Disabled:" & vft.Name) ' Invalid for use. Will be removed
                                End If
                            Next
                        Case "Section"
                            For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.Section, Nothing, Nothing, True)
                                cellA.Items.Add(vft.Name)
                            Next
                        Case "Area"
                            For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.AreaPlan, Nothing, Nothing, True)
                                cellA.Items.Add(vft.Name)
                            Next
                        Case "Structural"
                            For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.StructuralPlan, Nothing, Nothing, True)
                                cellA.Items.Add(vft.Name)
                            Next
                    End Select
                    Dim dr As DataGridViewRow = cell.OwningRow
                    setCellReadWrite(dr)
                    If Not pushed Then cellsChanged = True
                    dgViews.Update()
                    ' Leaves at once, so the final change tracking at the end of the Select is not
                    ' repeated for this column.
                    Exit Sub
                Case 8 + cdxtweak, 9 + cdxtweak, 11 + cdxtweak, 12 + cdxtweak ' ViewName, ViewSheetName, Sheetname, SheetNumber
                    ' Here we handle the change to name. We want to build the name from the template in the column
                    ' For the first row only. 
                    Dim lvl As Level = getLevels(Nothing, Nothing, False, False, False).Values.First 'This might cause duplicate names if the level is not termined a 1st floor. 
                    Dim zb As String() = {"ScopeBoxName"}
                    v = dgViews(3, r).Value
                    Dim vals As String = generateNamingParString(lvl, "ScopeDataP", Command.arData & Utils.excelFileName("ScopeBoxNames"), zb)
                    If Not String.IsNullOrWhiteSpace(vals) Then
                        If Not pushed Then cellsChanged = True
                        cell.Value = vals
                        ' Redraws the cell so the new name shows without waiting for the grid to
                        ' refresh.
                        dgViews.UpdateCellValue(c, r)
                        Exit Sub
                    End If
                ' A click while tagging is off opens the tag dialog and turns tagging on; a click
                ' while it is on turns it off and keeps the stored tag settings in columns 15 to
                ' 21.
                Case 14 + cdxtweak ' Set tags
                    ' If tags are present in the tag dropdown then there is no chance of ClashDetect or the other options.
                    ' Lets get the tag types
                    If Not Utils.isTrue(v) Then
                        If cell.ValueType.Equals(GetType(Boolean)) Then
                            v = DirectCast(cell, DataGridViewCheckBoxCell).TrueValue
                        Else
                            v = cell.Value
                        End If
                        ' Get the datatype
                        v = dgViews(3, r).Value
                        Dim tag As tagViewForm
                        ' Plan and RCP open the dialog with the flags True, True, while Elevation
                        ' and Section use True, False. Any other type shows a message and leaves
                        ' without changing the row.
                        Select Case v
                            Case "Plan", "RCP"
                                tag = New tagViewForm(True, True)
                            Case "Elevation", "Section"
                                tag = New tagViewForm(True, False)
                            Case Else
                                MsgBox("Unable to tag views of type: " & v)
                                Exit Sub
                        End Select
                        ' set the form to only deal with selecting tags
                        If v = "Plan" OrElse v = "RCP" OrElse v = "Elevation" OrElse v = "Section" Then
                            ' Hides the buttons that act on the model, so the dialog is used only
                            ' to choose tag settings.
                            tag.cmdOK.Visible = False
                            tag.cbDelExi.Visible = False
                            tag.cmdDeleteExi.Visible = False
                            tag.cmdDelAllTags.Visible = False
                            ' Now populate the parameters with the data from the table
                            tag.lbMultiCat.Text = dgViews(15 + cdxtweak, r).Value
                            ' Split on "\" to match the join with "\" used when the settings are
                            ' written back below.
                            If Not String.IsNullOrWhiteSpace(dgViews(16 + cdxtweak, r).Value) Then tagViewForm.selectedCats = myValue(dgViews(16 + cdxtweak, r)).Split("\").ToList
                            tagViewForm.clashDetect = isTrue(dgViews(17 + cdxtweak, r).Value)
                            tagViewForm.tagRotation = getEnumVal(tagViewForm.tagRotation, myValue(dgViews(18 + cdxtweak, r)))
                            tagViewForm.tagOrigin = getEnumVal(tagViewForm.tagOrigin, myValue(dgViews(19 + cdxtweak, r)))
                            tagViewForm.withLeader = dgViews(20 + cdxtweak, r).Value
                            Try
                                ' An empty column 21, as in rows from the older layout, is set to
                                ' False first. If its value cannot be converted to a checkbox
                                ' state, the Catch unticks the box instead.
                                If dgViews(21 + cdxtweak, r).Value = Nothing Then dgViews(21 + cdxtweak, r).Value = False
                                tag.cbSubFamilies.Checked = dgViews(21 + cdxtweak, r).Value
                            Catch ex As Exception
                                tag.cbSubFamilies.Checked = False
                            End Try
                            ' Results are read back from the dialog's Shared fields and controls
                            ' however it was closed, and tagging is then switched on.
                            tagViewForm.dataToForm(tag.cblCats)
                            tag.ShowDialog()
                            ' Collect the parameters and set them on the table
                            dgViews(14 + cdxtweak, r).Value = True
                            dgViews(15 + cdxtweak, r).Value = tag.lbMultiCat.Text
                            dgViews(16 + cdxtweak, r).Value = arrayToString(tagViewForm.selectedCats.ToArray, "\", False)
                            dgViews(17 + cdxtweak, r).Value = tagViewForm.clashDetect
                            dgViews(18 + cdxtweak, r).Value = tagViewForm.tagRotation.ToString
                            dgViews(19 + cdxtweak, r).Value = tagViewForm.tagOrigin.ToString
                            dgViews(20 + cdxtweak, r).Value = tagViewForm.withLeader
                            dgViews(21 + cdxtweak, r).Value = tag.cbSubFamilies.Checked
                        End If
                    Else
                        dgViews(14 + cdxtweak, r).Value = False
                    End If
                    Dim dr As DataGridViewRow = cell.OwningRow
                    setCellReadWrite(dr)
                    If Not pushed Then cellsChanged = True
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Deleting rows counts as a change unless code is clearing the grid.
    ''' </summary>
    Private Sub dgViews_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs)
        If Not pushed Then cellsChanged = True
    End Sub
    ''' <summary>
    ''' AddCopy copies only the row's formatting, not its values, so the loop copies every cell
    ''' value from the current row into the new last row. The copy is always marked as changed, even
    ''' while pushed is set.
    ''' </summary>
    Private Sub CMSDup_Click(sender As Object, e As EventArgs) Handles CopyToEndToolStripMenuItem.Click
        Dim idx As Integer = dgViews.CurrentRow.Index
        Dim v = dgViews.CurrentRow
        Dim idy As Integer = dgViews.Rows.AddCopy(idx) ' Copies to the end
        Dim rowy As DataGridViewRow = dgViews.Rows(idy)
        For Each a As DataGridViewCell In rowy.Cells
            a.Value = v.Cells(a.ColumnIndex).Value
        Next
        cellsChanged = True
    End Sub
    Private Sub CMSDup1_Click(sender As Object, e As EventArgs) Handles CopyBeforeToolStripMenuItem.Click, CopyAfterToolStripMenuItem.Click
        Dim idx As Integer = dgViews.CurrentRow.Index
        Dim v = dgViews.CurrentRow
        ' Both menu items insert the copy at the current index, which moves the source row down
        ' one place. v still refers to the source row object, so its values are copied into the
        ' new row.
        dgViews.Rows.InsertCopy(idx, idx) ' Copies to the current position
        Dim rowy As DataGridViewRow = dgViews.Rows(idx)
        For Each a As DataGridViewCell In rowy.Cells
            a.Value = v.Cells(a.ColumnIndex).Value
        Next
        cellsChanged = True
    End Sub
#End Region

    ''' <summary>
    ''' Clears hidden rows from the selection, then saves the controls and the table through setvars
    ''' with mode True.
    ''' </summary>
    Private Sub zoneviewsForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        dgvRemoveNonVisibleRowsfromSelectedRows(dgViews)

        setvars(True, False)

    End Sub
#End Region

#Region "Context menun handling"
    Private Sub SelectAll_Click(sender As Object, e As EventArgs) Handles SelectAll.Click
        dgScopeBoxes.SelectAll()
    End Sub

    Private Sub SelectNone_Click(sender As Object, e As EventArgs) Handles SelectNone.Click
        ' Suspends layout while each selected row is deselected, so the grid redraws once at the
        ' end.
        dgScopeBoxes.SuspendLayout()
        For Each row As DataGridViewRow In dgScopeBoxes.SelectedRows
            row.Selected = False
        Next
        dgScopeBoxes.PerformLayout()
    End Sub
#End Region

    ''' <summary>
    ''' Resets the form to defaults. It captures the combo values through getSetMyCombos, then
    ''' deletes this form's saved layout value and the ZoneViews settings key from the user
    ''' registry, ignoring errors when they are absent. It then deletes the form's project
    ''' parameter, clears the grid without marking a change, shows only columns 0 to 14, and reloads
    ''' through setvars with defaultDialog True.
    ''' </summary>
    Private Sub cmdUpd_Click(sender As Object, e As EventArgs) Handles cmdUpd.Click
        ' Delete the users program settings if they exist
        zoneViews.savVals = zoneViews.getSetMyCombos(Me, "")

        ' OpenSubKey returns Nothing when the key is missing, so the DeleteValue below then throws
        ' and is ignored by the empty Catch.
        Dim myUserKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ZentaDex\Forms", True)
        Try
            myUserKey.DeleteValue(Me.Name)
        Catch ex As Exception
        End Try
        If myUserKey IsNot Nothing Then myUserKey.Close()
        Try
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKey("Software\VB and VBA Program Settings\ZentaDex\ZoneViews")
        Catch ex As Exception
        End Try
        Dim t As Boolean = transStart("DeleteProjPar", False)
        chkDeleteProjParameter(Me.Name & "_ZentaDex", True, Nothing)
        ' Held True while rows are removed, so the RowsRemoved handler does not set cellsChanged.
        pushed = True ' This causes it not to mark the table as changed.
        dgViews.Rows.Clear()
        For Each dgc As DataGridViewColumn In dgViews.Columns
            If dgc.Index < 15 Then
                dgc.Visible = True
            Else
                dgc.Visible = False
            End If
        Next
        pushed = False
        Dim rslt As Boolean = transStop(True, False, False)
        ' With defaultDialog True, the saved project form values are skipped and the table and
        ' dropdowns are reloaded.
        setvars(False, True)

    End Sub
#Region "Sort List Handler"

    Private Sub dgScopeBoxes_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgScopeBoxes.CellClick
        ' Only clicks in the first two columns of a real row count (RowIndex 0 or more), and they
        ' select that row, so checkbox clicks also build the selection.
        If e.ColumnIndex < 2 AndAlso e.RowIndex >= 0 Then ' Only catch if it is a checkbox being a clicked, this allows us to deselect the selected rows. 
            dgScopeBoxes.BeginEdit(True)
            dgScopeBoxes.Rows(e.RowIndex).Selected = True
            dgScopeBoxes.EndEdit()
            dgScopeBoxes.Update()
        End If
    End Sub

    Private Sub dgScopeBoxes_CellContentClick_1(sender As Object, e As DataGridViewCellEventArgs) Handles dgScopeBoxes.CellContentClick

    End Sub

#End Region
    ''' <summary>
    ''' Unticks the column 0 checkbox of the dgViews rows. Rows with an empty column 1 are skipped.
    ''' When cellVal holds a value, only rows whose column 1 equals it are changed; for example,
    ''' right-clicking a column 1 cell showing "Zone A" limits the change to rows showing "Zone A".
    ''' </summary>
    Private Sub DisableAllMenuItem_Click(sender As Object, e As EventArgs) Handles DisableAllMenuItem.Click

        dgScopeBoxes.BeginEdit(True)
        For Each dr As DataGridViewRow In dgViews.Rows
            Dim dc As DataGridViewCheckBoxCell
            If dr.Cells(1).Value Is Nothing Then
            Else
                dc = dr.Cells(0)
                If String.IsNullOrWhiteSpace(cellVal) Then
                    dc.Value = False
                Else
                    If myValue(dr.Cells(1)) = cellVal Then
                        dc.Value = False
                    End If
                End If
            End If
        Next
        dgScopeBoxes.EndEdit()
        dgScopeBoxes.Update()

    End Sub

    ''' <summary>
    ''' Mirror of DisableAllMenuItem_Click that ticks column 0 instead, with the same skipping of
    ''' empty rows and the same cellVal filter.
    ''' </summary>
    Private Sub EnableAllMenuItem_Click(sender As Object, e As EventArgs) Handles EnableAllMenuItem.Click

        dgScopeBoxes.BeginEdit(True)
        For Each dr As DataGridViewRow In dgViews.Rows
            Dim dc As DataGridViewCheckBoxCell
            If dr.Cells(1).Value Is Nothing Then
            Else
                dc = dr.Cells(0)
                If String.IsNullOrWhiteSpace(cellVal) Then
                    dc.Value = True
                Else
                    If myValue(dr.Cells(1)) = cellVal Then
                        dc.Value = True
                    End If
                End If
            End If
        Next
        dgScopeBoxes.EndEdit()
        dgScopeBoxes.Update()
    End Sub

    ''' <summary>
    ''' The menu labels name cellVal only when the last mouse-down was in column 1. From any other
    ''' column, cellVal is cleared, so the Enable/Disable items apply to every row.
    ''' </summary>
    Private Sub CMSDup_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles CMSDup.Opening
        If cdx = 1 Then
            EnableAllMenuItem.Text = "Enable all " & cellVal
            DisableAllMenuItem.Text = "Disable all " & cellVal
        Else
            EnableAllMenuItem.Text = "Enable all"
            DisableAllMenuItem.Text = "Disable all"
            cellVal = ""
        End If
    End Sub
    ''' <summary>
    ''' Records every mouse-down position before the context menu opens. Header clicks store -1 and
    ''' leave cell and cellVal as they were.
    ''' </summary>
    Private Sub dgViews_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgViews.CellMouseDown
        cdx = e.ColumnIndex
        rdx = e.RowIndex
        If rdx < 0 OrElse cdx < 0 Then Exit Sub
        cell = dgViews.Rows(rdx).Cells(cdx)
        If Not cell.Value Is Nothing Then cellVal = myValue(cell)
    End Sub
    ''' <summary>
    ''' Each cell in the given column (dgScopeBoxes column 2 in this form) offers Major, Minor, Alt
    ''' 1 and Alt 2. A current value outside those four, or an empty one, becomes "Major".
    ''' </summary>
    Public Shared Function stuffScopeBoxSetTypes(ByRef col As DataGridViewColumn)
        Dim cdx As Integer = col.Index
        For Each dr As DataGridViewRow In col.DataGridView.Rows
            Dim cell As DataGridViewComboBoxCell
            cell = dr.Cells(cdx)
            Dim lookup As String = dr.Cells(cdx).Value
            cell.Items.Clear()
            cell.Items.Add("Major")
            cell.Items.Add("Minor")
            cell.Items.Add("Alt 1")
            cell.Items.Add("Alt 2")
            If lookup IsNot Nothing AndAlso cell.Items.Contains(lookup) Then
                cell.Value = lookup
            Else
                cell.Value = "Major"
            End If
        Next
    End Function
    ''' <summary>
    ''' Items are "&lt;Default&gt;" followed by each title block as "Family:Type". The current value
    ''' is kept if it is listed, otherwise the cell becomes "&lt;Default&gt;". Unlike the level
    ''' cell, no "&lt;NA&gt;" entry is added.
    ''' </summary>
    Public Shared Function stuffTblockCell(ByRef cell As DataGridViewComboBoxCell) ' Leave this to show all levels
        Dim rdx As Integer = cell.RowIndex
        Dim cdx As Integer = cell.ColumnIndex

        Dim lookupItem As String = cell.Value
        cell.Items.Clear()
        cell.Items.Add("<Default>")

        For Each ft As FamilySymbol In getTblockFamilies(Nothing)
            cell.Items.Add(ft.Family.Name & ":" & ft.Name)
        Next
        If lookupItem IsNot Nothing AndAlso cell.Items.Contains(lookupItem) Then
            cell.Value = lookupItem
        Else
            cell.Value = "<Default>"
        End If

    End Function
    ''' <summary>
    ''' Uses the same per-type lists as the grid handlers. The previous template is kept if it is
    ''' still listed, otherwise the first entry is chosen. With no entries, as for Schedule or an
    ''' empty type, the value is left unchanged.
    ''' </summary>
    Public Shared Function setViewTemplate(ByRef rowRef As DataGridViewRow)
        ' Takes the view type from this row and sets the apropriate view types and selects the first one.
        Dim rdx As Integer = rowRef.Index
        Dim cellref As DataGridViewComboBoxCell = rowRef.Cells(4)
        Dim viewname As String = rowRef.Cells(3).Value
        Dim lookupItem As String = cellref.Value
        cellref.Items.Clear()
        Select Case viewname
            Case "Plan"
                For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.FloorPlan, Nothing, Nothing, True)
                    cellref.Items.Add(vft.Name)
                Next
            Case "RCP"
                For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.CeilingPlan, Nothing, Nothing, True)
                    cellref.Items.Add(vft.Name)
                Next
            Case "3D"
                For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.ThreeDimensional, Nothing, Nothing, True)
                    cellref.Items.Add(vft.Name)
                Next
            Case "3DLevel"
                For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.ThreeDimensional, Nothing, Nothing, True)
                    cellref.Items.Add(vft.Name)
                Next
            Case "Elevation"
                For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.Elevation, Nothing, Nothing, True)
                    If zoneViews.checkSingleDirectionElevMarker(vft) Then
                        cellref.Items.Add(vft.Name)
                    Else
                        cellref.Items.Add("Disabled:" & vft.Name) ' Invalid for use. Will be removed
                    End If
                Next
            Case "Section"
                For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.Section, Nothing, Nothing, True)
                    cellref.Items.Add(vft.Name)
                Next
            Case "Area"
                For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.AreaPlan, Nothing, Nothing, True)
                    cellref.Items.Add(vft.Name)
                Next
            Case "Structural"
                For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.StructuralPlan, Nothing, Nothing, True)
                    cellref.Items.Add(vft.Name)
                Next
        End Select
        If lookupItem IsNot Nothing AndAlso cellref.Items.Contains(lookupItem) Then
            cellref.Value = lookupItem
        Else
            If cellref.Items.Count > 0 Then cellref.Value = cellref.Items(0)
        End If
    End Function

End Class
