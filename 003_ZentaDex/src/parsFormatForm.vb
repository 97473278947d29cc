' A Windows Forms dialog for picking Revit parameter names and setting how each is laid out as
' text, with a live preview. The constructor fills the list box with candidate names and the grid
' with any saved rows. Adding a name builds an eight-value row: name, leading spaces, prefix,
' sample value, suffix, tab flag, line-break flag and decimal places. Every grid edit, row
' addition or row removal rebuilds the preview by passing each row to the shared
' bldParPreviewString, which callers outside the form can use too. The shared
' internalSampleElement supplies real sample values, and OK copies the grid into the shared
' retArr.
Imports Autodesk.Revit.DB
Imports System.Windows.Forms
Imports System.Management 'This allows for serial number of processor and motherboard retrieval
Imports ZentaDex.Utils
Imports ZentaDex.ExtensionsModule
Imports ZentaDex.formControls

Public Class parsFormatForm
    ''' <summary>
    ''' Set only by cmdOK_Click, and Nothing when the grid had no rows; being Shared, it stays
    ''' readable after the form closes.
    ''' </summary>
    Public Shared retArr(,) As String
    ''' <summary>
    ''' Shared, so an element passed to an earlier instance is still used when a later constructor
    ''' call passes none.
    ''' </summary>
    Public Shared internalSampleElement As Element = Nothing

    Public Sub New(Optional possiblePars() As String = Nothing, Optional selectedPars(,) As String = Nothing, Optional sampleElement As Element = Nothing)
        InitializeComponent()
        Me.HelpProvider1.HelpNamespace = Command.arHelpFile

        If sampleElement IsNot Nothing Then
            internalSampleElement = sampleElement
        End If

        Dim impList() As String
        impList = possiblePars
        ListBoxStuffer(impList, lbPars, False, vbCrLf, ",", False)

        'Adding additional columns to oldarray if they are missing
        If selectedPars IsNot Nothing Then
            ' GetUpperBound counts from zero, so a value below 7 means fewer than the eight fields
            ' that rows from cmdAdd_Click carry.
            If selectedPars.GetUpperBound(1) < 7 Then
                selectedPars = Utils.addColumnstoArray(selectedPars, 1, "0")
            End If
        End If
        formControls.dataGridViewStuffer(selectedPars, dgvPars, False, 64, False, Nothing, False, False, False, False, Nothing, True)

        ' Sets the button states for the starting selection before the user touches anything.
        activateToggles()

    End Sub

    ''' <summary>
    ''' Joins eight fields with "|" in the same order as a grid row; a missing prefix becomes the
    ''' name plus ": ", so "Mark" with defaults gives "Mark|0|Mark: |parValue||False|True|0".
    ''' </summary>
    Public Shared Function getFormattedParString(parName As String, Optional spaces As Integer = 0, Optional prefix As String = Nothing, Optional sampleVal As String = "parValue", Optional suffix As String = "", Optional tab As Boolean = False, Optional crlf As Boolean = True, Optional places As Integer = 0) As Object
        If prefix Is Nothing Then prefix = parName & ": "
        Return parName & "|" & spaces.ToString & "|" & prefix & "|" & sampleVal & "|" & suffix & "|" & tab.ToString & "|" & crlf.ToString & "|" & places.ToString
    End Function

    ''' <summary>
    ''' Adds each entry of impList in order, after clearing unless NoClear; a Nothing array leaves
    ''' the box without items, and an item whose Add throws is skipped.
    ''' </summary>
    Public Shared Function ListBoxStuffer(impList() As String, ByRef ListBox As ListBox, Optional NoClear As Boolean = False, Optional sep1 As String = vbCrLf, Optional sep2 As String = ",", Optional fit As Boolean = False) As Boolean
        Dim items() As String = impList
        If Not NoClear Then
            ListBox.Items.Clear()
        End If
        If items IsNot Nothing Then
            For i As Integer = 0 To items.GetUpperBound(0)
                Try
                    ListBox.Items.Add(items(i))
                Catch ex As Exception

                End Try
            Next
        End If
    End Function

    Private Sub lbPars_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles lbPars.MouseDoubleClick
        ' cmdAdd_Click never reads its arguments, so passing Nothing behaves exactly like a button
        ' press.
        cmdAdd_Click(Nothing, Nothing)
    End Sub

    Private Sub lbPars_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lbPars.SelectedIndexChanged
        activateToggles()
    End Sub

    ''' <summary>
    ''' Up is off when the first row is selected, Down is off when the last row is selected, and
    ''' with one row or fewer Down and Remove are both off; Add needs at least one list selection.
    ''' </summary>
    Private Function activateToggles()

        '*********************Set up move cmds********************
        If dgvPars.SelectedRows.Count > 0 Then
            cmdUp.Enabled = True
            cmdDN.Enabled = True
            cmdRemove.Enabled = True

            If dgvPars.SelectedRows.Contains(dgvPars.Rows(0)) Then
                cmdUp.Enabled = False
            End If

            If dgvPars.RowCount > 1 Then
                If dgvPars.SelectedRows.Contains(dgvPars.Rows(dgvPars.Rows.GetLastRow(Windows.Forms.DataGridViewElementStates.None))) Then
                    cmdDN.Enabled = False
                End If
            Else
                cmdDN.Enabled = False
                cmdRemove.Enabled = False
            End If

        Else
            cmdRemove.Enabled = False
        End If

        If lbPars.SelectedItems.Count > 0 Then
            cmdAdd.Enabled = True
        Else
            cmdAdd.Enabled = False
        End If

    End Function

    Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdAdd.Click
        ' With no selected grid row, new rows go to the end.
        Dim Rownum As Integer = dgvPars.Rows.Count
        Dim blnInsertion As Boolean = False 'Flag to see if we are just adding to the end of the list
        If dgvPars.SelectedRows.Count > 0 Then
            blnInsertion = True
            ' New rows are inserted above the row at SelectedRows(0).
            Rownum = dgvPars.SelectedRows(0).Index
        End If

        For Each i As String In lbPars.SelectedItems
            Dim prefixVal As Object = ""
            If cbPrefix.Checked Then
                prefixVal = i & ": "
            End If
            'Get sample value
            Dim sampleText As String = i
            'Get default number of decimal places
            Dim places As Integer = -1
            If internalSampleElement IsNot Nothing Then
                ' Reads the parameter's current value from the sample element; a Nothing result is
                ' turned into an empty string just below.
                sampleText = Utils.GetSetParVal(internalSampleElement, i, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
            End If
            If sampleText Is Nothing Then sampleText = ""
            Dim pars As List(Of Parameter) = Nothing
            If internalSampleElement IsNot Nothing Then pars = internalSampleElement.GetParameters(i)
            If pars IsNot Nothing Then
                If pars.Count > 0 Then
                    Dim par As Parameter = pars.First
                    If par.StorageType = StorageType.Double Then
                        If sampleText.Contains(".") Then
                            Dim intLen As Integer = sampleText.Length
                            Dim intLastperiod As Integer = sampleText.LastIndexOf(".")
                            ' Decimal places are counted from the sample text, e.g. "12.345" has
                            ' length 6 and last period at 2, giving 6 - (2 + 1) = 3.
                            places = intLen - (intLastperiod + 1)
                        Else
                            places = 0
                        End If

                    ElseIf par.StorageType = StorageType.Integer Then
                        places = 0
                    End If

                End If
            End If


            ' Every value is stored as a string, so the flags become "False" and "True", matching
            ' what bldParPreviewString parses back with CBool and CInt.
            Dim newRow() As String = {i, "0", prefixVal, sampleText, "", False, True, places}
            If blnInsertion Then
                dgvPars.Rows.Insert(Rownum, newRow)
                ' Moving the insert point down after each row keeps several selected names in list
                ' order.
                Rownum += 1
            Else
                dgvPars.Rows.Add(newRow)
            End If

        Next
    End Sub

    Private Sub deleteRowButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        If dgvPars.SelectedRows.Count > 0 Then
            For Each row As DataGridViewRow In dgvPars.SelectedRows
                dgvPars.Rows.RemoveAt(row.Index)
            Next
            dgvPars.Update()
        End If
    End Sub

    Private Sub cmdUp_Click(sender As Object, e As EventArgs) Handles cmdUp.Click
        MoveItemsInDatatGridView(dgvPars, True)
    End Sub

    Private Sub cmdDN_Click(sender As Object, e As EventArgs) Handles cmdDN.Click
        MoveItemsInDatatGridView(dgvPars, False)
    End Sub

    Private Function preview()
        Dim strOut As String = ""
        ' A row with a blank name yields Nothing, which adds nothing to the preview text.
        For rownum As Integer = 0 To dgvPars.Rows.Count - 1
            Dim params(dgvPars.ColumnCount - 1) As String
            For columnnum As Integer = 0 To params.GetUpperBound(0)
                params(columnnum) = dgvPars.Rows(rownum).Cells(columnnum).Value
            Next
            strOut &= parsFormatForm.bldParPreviewString(params)
        Next
        tbPreview.Text = strOut
        tbPreview.Update()

    End Function

    ''' <summary>
    ''' Formats one row: a numeric sample with no quotes is rounded to v(7) places, or to 0 places
    ''' when v has fewer than eight fields. For example, {"Width","2","W:
    ''' ","3.14159","mm","False","True","2"} becomes spaceFill(2) &amp; "W: " &amp; "3.14mm" &amp;
    ''' addReturn(True). A blank name gives Nothing.
    ''' </summary>
    Public Shared Function bldParPreviewString(v() As String, Optional swapv3 As String = Nothing) As String
        Try
            If Not String.IsNullOrWhiteSpace(v(0)) Then
                If swapv3 IsNot Nothing Then
                    ' Lets a caller format a real value with the layout stored in a saved row.
                    v(3) = swapv3
                End If
                'Replace subsequent carriage return:tab with carriage return
                ' Assuming that the user will include his own formatting for carriage returns
                Dim vout As String = v(3)
                If vout.Contains(vbLf) Then
                    vout = vout.Replace(vbLf, vbLf & vbTab)
                End If

                ' Collapses the double tab that results when the value already had a tab after a
                ' line feed.
                If vout.Contains(ControlChars.Tab & ControlChars.Tab) Then vout = vout.Replace(ControlChars.Tab & ControlChars.Tab, ControlChars.Tab)

                'Check if numeric, etc
                If IsNumeric(v(3)) Then
                    If v.GetUpperBound(0) >= 7 Then
                        If IsNumeric(v(7)) Then
                            If Not myContainsQuotes(v(3)) Then
                                vout = FormatNumber(v(3), CInt(v(7)))
                            Else
                                vout = v(3)
                            End If
                        Else
                            vout = v(3)
                        End If
                    Else
                        If Not myContainsQuotes(v(3)) Then
                            vout = FormatNumber(v(3), 0)
                        Else
                            vout = v(3)
                        End If
                    End If

                End If


                Dim outVal As String = spaceFill(CInt(v(1))) & v(2) & addTab(CBool(v(5))) & vout & v(4) & addReturn(CBool(v(6)))
                'handle carriage returns
                If outVal.TrimEnd.Contains(vbLf) Then
                    Dim outarr() As String = outVal.TrimEnd.Split(CChar(vbLf))
                    'Clean up and remove prefix if it's in the first line
                    If outarr(0).Contains(v(2)) And Not String.IsNullOrWhiteSpace(v(2)) Then
                        ' The prefix is removed from the first line because the loop below puts
                        ' the prefix back on every line, so without this it would appear twice.
                        outarr(0) = outarr(0).Replace(v(2), "")
                    End If
                    'Pad existing formatted lines with spaces
                    For i As Integer = 0 To outarr.GetUpperBound(0)
                        outarr(i) = spaceFill(CInt(v(1))) & v(2) & outarr(i).Trim
                    Next
                    outVal = arrayToString(outarr, vbLf, True) & addReturn(True)
                End If

                ' For names containing "marks" with the tab flag on, v(7) is passed to
                ' myMultiReplace as a count. A non-numeric v(7) makes CDbl throw, so the catch
                ' makes the call return Nothing.
                If v(0).ToLower.Contains("marks") Then
                    If CBool(v(5)) Then
                        If CDbl(v(7)) > 0 Then
                            outVal = myMultiReplace(outVal, "/ ", ControlChars.NewLine & ControlChars.Tab, CInt(v(7)))
                        End If
                    End If
                End If


                Return outVal
            Else
                Return Nothing
            End If
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Copies row index of a two-dimensional array into a flat array and formats it with the
    ''' overload above; a Nothing array or an out-of-range index yields Nothing.
    ''' </summary>
    Public Shared Function bldParPreviewString(v(,) As String, index As Integer, Optional swapv3 As String = Nothing) As String

        Try
            If v Is Nothing Then Return Nothing
            Dim vv(v.GetUpperBound(1)) As String
            For i As Integer = 0 To v.GetUpperBound(1)
                vv(i) = v(index, i)
            Next
            If swapv3 IsNot Nothing Then
                If vv.GetUpperBound(0) >= 3 Then vv(3) = swapv3
            End If
            Return bldParPreviewString(vv, swapv3)
        Catch ex As Exception

        End Try
    End Function


    Private Sub MoveItemsInDatatGridView(ByRef dgView As DataGridView, ByVal blnMoveUp As Boolean)
        Try
            Dim numHigh As Integer = dgView.RowCount - 1

            ' Create a sorted set of the Selected row indexes in the ListView.
            Dim rowsSet As New SortedSet(Of Integer)
            For Each row As DataGridViewRow In dgView.SelectedRows
                rowsSet.Add(row.Index)
            Next
            ' Now move the ListView items.
            If blnMoveUp Then
                ' Move up from an upper index to a lower index.
                For Each index As Integer In rowsSet
                    Dim row As DataGridViewRow = dgView.Rows(index)
                    dgView.Rows.RemoveAt(index)
                    ' Re-inserting the same row object keeps its cell values. It is re-selected
                    ' because removing it dropped the selection. Moving row 0 up makes Insert(-1)
                    ' throw, which is traced below.
                    dgView.Rows.Insert(index - 1, row)
                    dgView.Rows(index - 1).Selected = True
                Next
            Else
                ' Move down the opposite way.
                For Each index As Integer In rowsSet.Reverse
                    Dim row As DataGridViewRow = dgView.Rows(index)
                    dgView.Rows.RemoveAt(index)
                    dgView.Rows.Insert(index + 1, row)
                    dgView.Rows(index + 1).Selected = True
                Next
            End If
        Catch ex As System.Exception
            Trace.WriteLine("MoveItemsInListView() has thrown an exception: " & ex.Message)
        Finally
            ' Runs whether or not a move threw, giving focus back to the grid.
            dgView.Focus()
        End Try
    End Sub

    Private Sub dgvPars_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvPars.CellValueChanged
        preview()
    End Sub

    Private Sub dgvPars_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dgvPars.CurrentCellDirtyStateChanged
        ' Committing at once makes checkbox toggles raise CellValueChanged and refresh the preview
        ' without the user leaving the cell.
        If dgvPars.IsCurrentCellDirty Then dgvPars.CommitEdit(DataGridViewDataErrorContexts.Commit)
        preview()
    End Sub

    ''' <summary>
    ''' Handling the event keeps the grid from showing its default error dialog for values it cannot
    ''' convert.
    ''' </summary>
    Private Sub dgvPars_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvPars.DataError
        'Ignore
    End Sub

    Private Sub dgvPars_KeyPress(sender As Object, e As KeyPressEventArgs) Handles dgvPars.KeyPress
        preview()
    End Sub

    Private Sub dgvPars_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs) Handles dgvPars.RowsAdded
        preview()
    End Sub

    Private Sub dgvPars_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs) Handles dgvPars.RowsRemoved
        preview()
    End Sub

    Private Sub dgvPars_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPars.SelectionChanged
        activateToggles()
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        ' Taken from the grid as it stands when OK is clicked.
        retArr = dataGridViewtoStringArray(dgvPars)
    End Sub

    ''' <summary>
    ''' Copies every cell into a rows-by-columns string array, with "" for empty cells or cells that
    ''' fail to convert; a grid with no rows gives Nothing.
    ''' </summary>
    Public Shared Function dataGridViewtoStringArray(ByRef dGrid As DataGridView) As String(,)
        Dim result(,) As String
        Dim rowCount As Long = dGrid.Rows.Count
        If rowCount = 0 Then
            result = Nothing
        Else
            Dim colCount As Integer = dGrid.Columns.Count
            Dim arr(CInt(rowCount - 1), colCount - 1) As String
            For r As Integer = 0 To CInt(rowCount - 1)
                For c As Integer = 0 To colCount - 1
                    Try
                        arr(r, c) = dGrid.Rows(r).Cells(c).Value
                        If arr(r, c) Is Nothing Then
                            arr(r, c) = ""
                        End If
                    Catch ex As Exception
                        arr(r, c) = ""
                    End Try
                Next
            Next
            result = arr
        End If
        Return result
    End Function

    Private Sub fixRefForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        dgvRemoveNonVisibleRowsfromSelectedRows(dgvPars)
        ' Mode True here and False on load, so the same getsetForm call serves both the closing
        ' and opening of the form.
        setvars(True)
    End Sub

    Private Sub fixRefForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        setvars(False)
    End Sub

    Public Sub setvars(mode As Boolean)
        Dim f As Form = Me
        getsetForm(f, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub
End Class
