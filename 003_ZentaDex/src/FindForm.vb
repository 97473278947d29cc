' Runs a modeless Revit dialog that searches the active document for text across chosen element
' categories, lists the hits in a grid and sends actions on the selected rows back to Revit. A
' search runs straight from cmdOK_Click through shared findRequestHandler methods, each adding
' three-field strings separated by "{" to one list. Row actions and Cancel are encoded as command
' strings, stored in the handler's findRequest and carried out when the ExternalEvent is raised.
' While a request is pending the form disables its controls until WakeUp is called. setvars saves
' and restores the options and the last grid contents, using "}" between rows and "{" between
' fields.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Public Class FindForm

    ''' <summary>
    ''' Baseline size for resizing: refreshed at each ResizeBegin so that ResizeEnd can work out how
    ''' far the width changed.
    ''' </summary>
    Public oWidth As Integer = Width
    Public oHeight As Integer = Height
    Public colsort As Integer
    Public lvSelItem As Integer
    ''' <summary>
    ''' Records the last context-menu action: 1 for Favourites or Delete, 2 for Process.
    ''' </summary>
    Public cMenuItem As Integer
    ''' <summary>
    ''' Serialized grid contents (rows split by rowSplitChar, fields by fieldSplitChar), saved under
    ''' lastSearch or lastSearchSel depending on the mode.
    ''' </summary>
    Public dataGridViewItems As String

    Dim myFilters As dgAddFiltersNew
    ''' <summary>
    ''' The same separators are used to rebuild the grid, so a field value that contains either
    ''' character is split apart when it is reloaded.
    ''' </summary>
    Dim rowSplitChar As String = "}"
    Dim fieldSplitChar As String = "{"
    ''' <summary>
    ''' When not Nothing, setvars fills the grid from this array instead of from the saved search
    ''' text.
    ''' </summary>
    Public fill As String(,) = Nothing
    Public selectModePub As Boolean = False

    Dim ilistdgFindImages As New ImageList

    Private m_findHandler As findRequestHandler
    Private m_findExEvent As ExternalEvent

    ' Constructor from command
    Public Sub New(ByVal exEvent As ExternalEvent,
                   ByVal handler As findRequestHandler,
                   Optional ByVal fillList As String(,) = Nothing,
                   Optional selectMode As Boolean = False)

        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile

        ' Save Data
        m_findHandler = handler
        m_findExEvent = exEvent

        ' fill and selectModePub must be set before setvars runs, because setvars reads both to
        ' choose the storage keys and the grid source.
        fill = fillList
        selectModePub = selectMode

        setvars(False)
        ' Built after setvars has filled dgFind, so the filter helper starts from the restored
        ' rows.
        myFilters = New dgAddFiltersNew(dgFind, fillList, False, True, 0, False, getCallingRoutine(3), False)

        If selectMode Then
            gbFilt.Visible = False
            gbSearch.Visible = False
            ' Select mode hides both panels, so the grid moves left to the panels' X position and
            ' widens to the form width minus 50.
            dgFind.Location = New System.Drawing.Point(gbSearch.Location.X, dgFind.Location.Y)
            dgFind.Width = Me.Width - 50
            miProcess.Text = "Open / Select"
            dgFind.isSortable = False
            HelpProvider1.SetHelpKeyword(Me, "CHECK PERFORMANCE")
        Else
            gbFilt.Visible = True
            gbSearch.Visible = True
            dgFind.Location = New System.Drawing.Point(306, 61)
            dgFind.Width = Me.Width - 338
            miProcess.Text = "Process"
            dgFind.isSortable = True
        End If
    End Sub

    ''' <summary>
    ''' mode True stores the current control values and grid; mode False restores them. Both
    ''' directions share one key list under "Find", so a new option needs only one more line here.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)
        Dim mm As Boolean

        If Not selectModePub Then
            getsetForm(Me, mode, formControls.setFormLocationType.resizeFormAndControls, False, False, False, "", False, "cbWallInstances")
        Else
            getsetForm(Me, mode, formControls.setFormLocationType.resizeFormAndControls, False, False, False, "Select", False, Nothing)
        End If
        getSetStrVar("Find", tbFind.Text, "FindString", mode, "level", False, Nothing)
        getSetStrVar("Find", cbViews.Checked, "Findviews", mode, True, False, Nothing)
        getSetStrVar("Find", cbWalls.Checked, "Findwalls", mode, True, False, Nothing)
        getSetStrVar("Find", cbWallInstances.Checked, "FindWallIns", mode, True, False, Nothing)
        getSetStrVar("Find", cbIncPars.Checked, "IncludePars", mode, True, False, Nothing)
        getSetStrVar("Find", tbSpecificPar.Text, "SpecificPar", mode, "", False, Nothing)
        getSetStrVar("Find", cbwallDet.Checked, "Findwallsdet", mode, True, False, Nothing)
        getSetStrVar("Find", cbFamilies.Checked, "FindFamilies", mode, True, False, Nothing)
        getSetStrVar("Find", cbFamInstances.Checked, "FindFamInst", mode, True, False, Nothing)
        getSetStrVar("Find", cbAnnotations.Checked, "FindAnnotations", mode, True, False, Nothing)
        getSetStrVar("Find", cbRooms.Checked, "FindRooms", mode, True, False, Nothing)
        getSetStrVar("Find", cbNoteText.Checked, "FindNotes", mode, True, False, Nothing)
        getSetStrVar("Find", cbIgnoreCase.Checked, "IgnoreCase", mode, True, False, Nothing)

        ' When saving, the grid is serialized first so that the call below stores its current
        ' rows. When loading, mm stays False.
        If mode Then
            mm = selectModePub
            dataGridViewItems = dataGridViewtoString(dgFind, False, rowSplitChar, fieldSplitChar, False, False, False)
        End If
        getSetStrVar("Find", mm, "FormMode", mode, selectModePub, False, Nothing)

        ' Separate keys let select mode and normal search each remember their own last grid.
        If selectModePub Then
            getSetStrVar("Find", dataGridViewItems, "lastSearchSel", mode, "", False, Nothing)
        Else
            getSetStrVar("Find", dataGridViewItems, "lastSearch", mode, "", False, Nothing)
        End If

        If Not mode Then
            ' With no caller array, rows are rebuilt from the saved text. Otherwise the caller's
            ' array is shown and highlighted.
            If fill Is Nothing Then
                Dim vals() As String = stringToSingleArray(dataGridViewItems, rowSplitChar)
                dataGridViewStuffer(dgFind, vals, 64, fieldSplitChar)
            Else
                formControls.dataGridViewStuffer(fill, dgFind, False, 64, True, Nothing, False, False, False, False, Nothing, True)
                myHighlightVals(dgFind, True, Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Releases the external event and the handler before saving settings, so no further request
    ''' can be raised from this form.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        m_findExEvent.Dispose()
        m_findExEvent = Nothing
        m_findHandler = Nothing

        setvars(True)
    End Sub

    Private Sub findMakeRequest(ByVal request As String)

        ' The request must be stored before Raise, because the handler reads it when Revit runs
        ' the event.
        m_findHandler.findRequest.make(request)

        ' Raise external event, this will cause Revit to run the task we set up in the event handler.
        ' This allows us to call the API from the modeless dialog
        m_findExEvent.Raise()
        DozeOff()
    End Sub
    ''' <summary>
    ''' Only top-level controls are toggled; controls inside group boxes follow their container.
    ''' cmdOK stays usable while the others are disabled.
    ''' </summary>
    Private Sub findEnableCommands(ByVal status As Boolean)
        For Each ctl As Control In Me.Controls
            ctl.Enabled = status
        Next
        If status = False Then
            cmdOK.Enabled = True
        End If
    End Sub
    Private Sub DozeOff()
        findEnableCommands(False)
    End Sub
    Public Sub WakeUp()
        findEnableCommands(True)
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from saved row strings. For example, "A{B{123" fills cells 0–2 with "A",
    ''' "B" and "123", and cell 3 gets a thumbnail of element 123. Rows with fewer than three fields
    ''' are skipped, and the third field must be a numeric element id for CInt.
    ''' </summary>
    Private Function dataGridViewStuffer(ByVal dgView As DataGridView, ByVal vals() As String,
                                         Optional ByVal iconsize As Integer = 64,
                                         Optional ByVal fieldSplitChar As String = "{")
        Dim s
        dgView.Rows.Clear()
        If vals IsNot Nothing Then
            For i As Integer = 0 To UBound(vals)
                s = Split(vals(i), fieldSplitChar)

                If UBound(s) >= 2 Then
                    Dim dgRow As DataGridViewRow = New DataGridViewRow
                    dgRow.CreateCells(dgView)

                    dgRow.Cells(0).Value = s(0).ToString
                    dgRow.Cells(1).Value = s(1).ToString
                    dgRow.Cells(2).Value = s(2).ToString

                    Dim b As Bitmap = thumbnail(MYactiveDoc.doc.GetElement(New ElementId(CInt(stripQuote(CStr(s(2)))))), iconsize)
                    ' Only the image assignment is guarded; if it fails, the row is still added
                    ' without a picture.
                    Try
                        dgRow.Cells(3).Value = b
                    Catch ex As Exception
                    End Try

                    dgView.Rows.AddRange(dgRow)
                End If
            Next
        End If
        dgView.Update()

    End Function

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        setvars(True)
        ' The Boolean concatenates as "True" or "False", giving for example "Cancel{False".
        findMakeRequest("Cancel{" & selectModePub)
    End Sub

    ''' <summary>
    ''' Saves settings, then runs each checked category search into one shared list. Only entries
    ''' that split into exactly three fields are kept; they are copied into a two-dimensional array
    ''' for the grid and its filters.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        setActiveDoc()
        setvars(True)
        dgFind.SelectAll()
        findRequestHandler.ignoreCase = cbIgnoreCase.Checked
        Dim lst As New List(Of String)
        If cbAnnotations.Checked Then
            findRequestHandler.findFillPattern(tbFind.Text, lst)
            findRequestHandler.findLineAndTextAttrSymbol(tbFind.Text, lst)
        End If
        If cbViews.Checked Then findRequestHandler.findViews(tbFind.Text, lst, cbIncPars.Checked, tbSpecificPar.Text)
        If cbWalls.Checked Then findRequestHandler.findHostObjectTypes(tbFind.Text, lst, cbwallDet.Checked, cbIncPars.Checked, tbSpecificPar.Text)
        If cbWallInstances.Checked Then findRequestHandler.findHostObjects(tbFind.Text, lst, cbIncPars.Checked, tbSpecificPar.Text)
        If cbFamilies.Checked Then findRequestHandler.findFamilyTypes(tbFind.Text, lst, cbIncPars.Checked, tbSpecificPar.Text)
        If cbFamInstances.Checked Then findRequestHandler.findFamsInstance(tbFind.Text, lst, "", cbIncPars.Checked, tbSpecificPar.Text)
        If cbRooms.Checked Then findRequestHandler.findRooms(tbFind.Text, lst, cbIncPars.Checked, tbSpecificPar.Text)
        If cbNoteText.Checked Then findRequestHandler.findNotes(tbFind.Text, lst, False)

        ' OrElse skips the prompt for 100 hits or fewer. With 150 hits it asks "150 Items found.
        ' Continue?", and No leaves the current grid untouched.
        If lst.Count <= 100 OrElse (MsgBox(lst.Count & " Items found. Continue?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes) Then

            dgFind.Rows.Clear()

            Dim l1 As New List(Of String())
            If (lst IsNot Nothing) Then
                For Each f As String In lst
                    If f IsNot Nothing Then
                        Dim v = Split(f, "{")
                        ' Exactly three fields are required, so "a{b{c{d" is dropped, unlike the
                        ' loader above, which accepts three or more.
                        If UBound(v) = 2 Then
                            l1.Add(v)
                        End If
                    End If
                Next
            End If

            Dim r As Integer
            Dim ii As Integer
            Dim v1 As String()
            ' With no hits, l1 is empty and this array has zero rows (upper bound -1).
            Dim fillList(l1.Count - 1, 2) As String

            For r = 0 To l1.Count - 1
                v1 = l1.ElementAt(r)
                For ii = 0 To 2
                    fillList(r, ii) = v1(ii)
                Next
            Next

            formControls.dataGridViewStuffer(fillList, dgFind, False, 64, True, Nothing, True, False, False, False, Nothing, True)

            ' Filters are rebuilt over the new array so that they match the fresh rows.
            myFilters.addFilters(dgFind, fillList, False, True, 0, True)

        End If

    End Sub

    Private Sub FindForm_ResizeBegin(sender As Object, e As EventArgs) Handles MyBase.ResizeBegin
        oWidth = Width
        oHeight = Height
    End Sub

    Private Sub FindForm_ResizeEnd(sender As Object, e As EventArgs) Handles MyBase.ResizeEnd

        ' The grid width grows by the form's width change; the height is recomputed to leave 50
        ' pixels below the grid. Column fitting is then reapplied, which takes effect only in
        ' select mode.
        Dim wDiff As Integer = Width - oWidth
        Dim hDiff As Integer = Height - oHeight

        dgFind.Width = dgFind.Width + wDiff
        dgFind.Height = Height - dgFind.Location.Y - 50
        FindForm_Shown(Nothing, Nothing)

    End Sub

    Private Sub dgfind_CellContentDoubleClick(sender As Object, e As DataGridViewCellEventArgs,
                                              Optional ByVal onlyFirst As Boolean = False,
                                              Optional ByVal headerRow As String = "}") _
                                              Handles dgFind.CellContentDoubleClick
        ' Settings are saved before the request so that the current grid and options persist.
        setvars(True)
        Dim request As String = getDataGridSelectedItemsAsString(dgFind, "DoubleClick", False)
        findMakeRequest(request)
    End Sub

    ''' <summary>
    ''' Builds "cmd{mode}" followed by each selected row's cells (all but the last column), each
    ''' field ending in "{" and each row ending in "}". Two rows give "Delete{False}a{b{c{}d{e{f{"
    ''' once the final "}" is trimmed. With onlyFirst the first row returns untrimmed. With no
    ''' selection the result is Nothing.
    ''' </summary>
    Private Function getDataGridSelectedItemsAsString(ByVal dgv As DataGridView, ByVal cmd As String,
                                                      Optional ByVal onlyFirst As Boolean = False) As String

        Dim fieldSplit As String = "{"
        Dim rowSplit As String = "}"

        Dim request As String = cmd & "{" & selectModePub & rowSplit

        ' Rows hidden by filtering are dropped from the selection so that they are not sent.
        Call dgvRemoveNonVisibleRowsfromSelectedRows(dgv)
        If dgv.SelectedRows.Count > 0 Then
            For i As Integer = 0 To dgv.SelectedRows.Count - 1
                Dim row As DataGridViewRow = dgv.SelectedRows(i)
                For c As Integer = 0 To dgv.ColumnCount - 2
                    request = request & myValue(row.Cells(c)) & fieldSplit
                Next
                request = request & rowSplit
                If onlyFirst Then Return request
            Next
            Return trimEnd(request, rowSplit)
        End If
    End Function

    Private Sub miPlace_Click(sender As Object, e As EventArgs) Handles miFavourites.Click
        cMenuItem = 1
        Dim request As String = getDataGridSelectedItemsAsString(dgFind, "Favourites", False)
        findMakeRequest(request)
    End Sub

    Private Sub miDelete_Click(sender As Object, e As EventArgs) Handles miDelete.Click
        cMenuItem = 1
        Dim request As String = getDataGridSelectedItemsAsString(dgFind, "Delete", False)
        ' The request is built and sent before the rows are removed, since it is read from the
        ' current selection.
        findMakeRequest(request)
        For Each selectedrow As DataGridViewRow In dgFind.SelectedRows
            dgFind.Rows.RemoveAt(selectedrow.Index)
        Next
    End Sub

    ''' <summary>
    ''' Clearing Walls also clears the wall detail option, which the handler below ties to Walls.
    ''' </summary>
    Private Sub cbWalls_CheckedChanged(sender As Object, e As EventArgs) Handles cbWalls.CheckedChanged
        If Not cbWalls.Checked Then
            cbwallDet.Checked = False
        End If
    End Sub

    Private Sub cmdAll_Click(sender As Object, e As EventArgs) Handles cmdAll.Click
        changeCheck(True)
    End Sub
    ''' <summary>
    ''' Sets every category box; the parameter and ignore-case options are left as they are.
    ''' </summary>
    Private Function changeCheck(ByVal mode As Boolean)
        cbAnnotations.Checked = mode
        cbFamilies.Checked = mode
        cbFamInstances.Checked = mode
        cbViews.Checked = mode
        cbwallDet.Checked = mode
        cbWalls.Checked = mode
        cbWallInstances.Checked = mode
        cbRooms.Checked = mode
        cbNoteText.Checked = mode
    End Function

    Private Sub cmdNone_Click(sender As Object, e As EventArgs) Handles cmdNone.Click
        changeCheck(False)
    End Sub

    Private Sub cbwallDet_CheckedChanged(sender As Object, e As EventArgs) Handles cbwallDet.CheckedChanged
        ' Wall detail searching rides on the wall type search, so choosing it also turns Walls on.
        If cbwallDet.Checked = True Then
            cbWalls.Checked = True
        End If
    End Sub

    Private Sub tbFind_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbFind.KeyPress
        ' Enter in the search box runs the same search as the OK button.
        If CStr(e.KeyChar) = vbCr OrElse CStr(e.KeyChar) = vbCrLf OrElse CStr(e.KeyChar) = vbLf Then
            Debug.Print("Return pressed")
            cmdOK_Click(Nothing, Nothing)
        End If
        Return
    End Sub

    Private Sub ProcessToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles miProcess.Click
        cMenuItem = 2
        ' Process sends the same "DoubleClick" command as double-clicking a row; only its label
        ' differs between modes.
        Dim request As String = getDataGridSelectedItemsAsString(dgFind, "DoubleClick", False)
        findMakeRequest(request)
    End Sub

    Private Sub FindForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Also called from ResizeEnd with Nothing arguments to refit the columns after resizing.
        If selectModePub Then myFitColumns(dgFind)
    End Sub

End Class
