' Collects the settings for renumbering doors, windows or elevation views as one grid row whose
' cells are joined, in on-screen column order, into a sample number shown in lblSample. The
' constructor stores the mode string, builds the designer controls, runs setvars(False) to fill
' the row, then relabels the number column. Closing the form or pressing the renumber button runs
' setvars(True), the same routine with the opposite direction flag. The shared alpha field passes
' the chosen number style from the cell handlers to buildNo.
Imports System.Windows.Forms
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB.Architecture

Public Class RenumDoorsForm
    ''' <summary>
    ''' Shared by every instance: 0 means numeric, 1 uppercase letters, 2 lowercase letters, as read
    ''' by number2alpha.
    ''' </summary>
    Public Shared alpha As Integer = 0
    ''' <summary>
    ''' Only "Doors", "Windows" and "Elevations" match the branches; the value is also the group key
    ''' handed to each getSetStrVar call.
    ''' </summary>
    Public formType As String = ""
    Public fw As Integer
    Public fh As Integer
    Public dgw As Integer
    ''' <summary>
    ''' Passes mode unchanged to getsetForm and to every getSetStrVar call, so one routine serves
    ''' both directions; any exception is logged and not rethrown.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)
        getsetForm(Me, mode, setFormLocationType.resizeAndLoadData, True, False, False, formType, False, Nothing)
        Try
            Dim c1 As DataGridViewCell
            Dim c2 As DataGridViewCell
            Dim c3 As DataGridViewCell
            Dim c4 As DataGridViewCell
            Dim c5 As DataGridViewCell
            ' Row 0 must exist before its cells are read, so an empty grid gets one row.
            If dgDoor.Rows.Count = 0 Then
                dgDoor.Rows.Add()
            End If
            c1 = dgDoor.Rows(0).Cells(0)
            c2 = dgDoor.Rows(0).Cells(1)
            c3 = dgDoor.Rows(0).Cells(2)
            c4 = dgDoor.Rows(0).Cells(3)            '4
            c5 = dgDoor.Rows(0).Cells(4)
            ' The default prefix depends on the form type ("D", "W" or empty), and only the door
            ' form shows the filter controls.
            If formType = "Doors" Then
                If Not c1 Is Nothing Then getSetStrVar(formType, c1.Value, "Prefix", mode, "D", False, Nothing)
                Me.Text = "Renumber Doors Form"
                cmdAllDoors.Visible = True
                Label18.Visible = True
                cmdFilterSet.Visible = True
                tbFilter.Visible = True
            ElseIf formType = "Windows" Then
                If Not c1 Is Nothing Then getSetStrVar(formType, c1.Value, "Prefix", mode, "W", False, Nothing)
                Me.Text = "Renumber Windows Form"
                cmdAllDoors.Visible = False
                Label18.Visible = False
                cmdFilterSet.Visible = False
                tbFilter.Visible = False
            ElseIf formType = "Elevations" Then
                If Not c1 Is Nothing Then getSetStrVar(formType, c1.Value, "Prefix", mode, "", False, Nothing)
                Me.Text = "Renumber Elevations Form"
                cmdAllDoors.Visible = False
                Label18.Visible = False
                cmdFilterSet.Visible = False
                tbFilter.Visible = False
            End If
            If Not c2 Is Nothing Then getSetStrVar(formType, c2.Value, "RmNo", mode, "G.01", False, Nothing)
            ' Elevations default to the " - Elevation " separator and other types default to ".".
            If Not c3 Is Nothing Then getSetStrVar(formType, c3.Value, "Break2", mode, If(formType = "Elevations", " - Elevation ", "."), False, Nothing)
            If Not c4 Is Nothing Then getSetStrVar(formType, c4.Value, "No2", mode, "Numeric", False, Nothing)  '4
            If Not c5 Is Nothing Then getSetStrVar(formType, c5.Value, "Suffix", mode, "", False, Nothing)

            ' The filter text is handled for every type, even when its textbox is hidden.
            getSetStrVar(formType, tbFilter.Text, "Filter", mode, "", False, Nothing)
        Catch ex As System.Exception
            writelog("failed in doorwin setvars. " & ex.Message & ex.StackTrace, "", False, False, False, False, True, False)
        End Try
    End Sub
    Private Sub dgDoor_ColumnDisplayIndexChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles dgDoor.ColumnDisplayIndexChanged
        ' Reordering columns changes the order of the parts, so the sample is rebuilt.
        If dgDoor.Rows.Count > 0 Then lblSample.Text = "Sample: " & buildNo(dgDoor.Rows(0))
    End Sub
    ''' <summary>
    ''' Walks row cells in display order, appending each cell's value except the colDrNo cell, which
    ''' becomes the first number in the chosen style and also updates the shared alpha. With display
    ''' order D, G.01, ".", AlphaUpper and an empty suffix, the result is "DG.01.A". A null row or
    ''' first cell gives "", and an exception is logged and returns Nothing.
    ''' </summary>
    Function buildNo(ByVal rv As DataGridViewRow) As String
        Try
            If Not rv Is Nothing Then
                If Not rv.Cells(0) Is Nothing Then
                    Dim dg As DataGridView
                    dg = rv.Cells(0).DataGridView
                    Dim ords() As Integer = getColumnOrder(dg)
                    Dim r As String = ""
                    For i = 0 To ords.GetUpperBound(0)
                        If dg.Columns(ords(i)).Name = "colDrNo" Then
                            Dim t As String = rv.Cells(ords(i)).Value
                            If t = "AlphaUpper" Then
                                alpha = 1
                            ElseIf t = "AlphaLower" Then
                                alpha = 2
                            ElseIf t = "Numeric" Then
                                alpha = 0
                            End If
                            r = r & number2alpha(1, alpha)
                        Else
                            r = r & myValue(rv.Cells(ords(i)))
                        End If
                    Next
                    Return r
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        Catch ex As System.Exception
            writelog(ex.Message & ":" & ex.StackTrace, "", False, False, False, False, True, False)
        End Try

    End Function
    ''' <summary>
    ''' Inverts DisplayIndex so element k holds the column shown in position k. Three columns with
    ''' DisplayIndex 2, 0, 1 yield {1, 2, 0}. On an exception it returns Nothing.
    ''' </summary>
    Public Shared Function getColumnOrder(ByVal dg As DataGridView) As Integer()
        Try
            Dim columns(dg.Columns.Count - 1) As Integer
            For i = 0 To columns.GetUpperBound(0)
                Dim column As DataGridViewColumn = dg.Columns(i)
                columns(column.DisplayIndex) = i
            Next
            Return columns
        Catch ex As System.Exception
            writelog(ex.Message & ":" & ex.StackTrace, "", False, False, False, False, True, False)
        End Try
    End Function
    ''' <summary>
    ''' Reads fixed positions 0 to 6 regardless of display order, so the row needs at least seven
    ''' cells. dno is added after cell 0 and after cell 4 only when cells 1 and 5 respectively are
    ''' not "None".
    ''' </summary>
    Public Shared Function buildNoold(ByVal rmNo As String, ByVal dno As String, ByVal rv As DataGridViewRow) As String
        Dim r As String = rv.Cells(0).Value
        If myValue(rv.Cells(1)) <> "None" Then r = r & dno
        r = r & myValue(rv.Cells(2)) & rmNo & myValue(rv.Cells(4))
        If myValue(rv.Cells(5)) <> "None" Then r = r & dno
        r = r & myValue(rv.Cells(6))
        Return r
    End Function

    ''' <summary>
    ''' formType must be set first because setvars reads it, and setvars must follow
    ''' InitializeComponent because it touches the designer controls.
    ''' </summary>
    Public Sub New(type As String)
        formType = type
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.HelpProvider1.HelpNamespace = Command.arHelpFile
        setvars(False)
        Dim colDoor As DataGridViewColumn
        ' Finds the number column by name rather than by index, so its position in the designer
        ' can change.
        For Each col As DataGridViewColumn In dgDoor.Columns
            If col.Name = "colDrNo" Then
                colDoor = col
                Exit For
            End If
        Next
        If type = "Doors" Then
            colDoor.HeaderText = "Door No."
            cmdRenum.Text = "Renumber Doors"
            Me.HelpProvider1.SetHelpKeyword(Me, "RENUMBER DOORS")
        ElseIf type = "Windows" Then
            colDoor.HeaderText = "Window No."
            cmdRenum.Text = "Renumber Windows"
            Me.HelpProvider1.SetHelpKeyword(Me, "RENUMBER WINDOWS")
        ElseIf type = "Elevations" Then
            colDoor.HeaderText = "Elev No."
            cmdRenum.Text = "Renumber Elevations"
            Me.HelpProvider1.SetHelpKeyword(Me, "RENUMBER ELEVATIONS")
        End If
        ' Sizes are recorded after setvars so that they serve as the baseline for widening the
        ' grid.
        fh = Me.Height
        fw = Me.Width
        dgw = dgDoor.Width
    End Sub

    Private Sub thisFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub

    Private Sub cmdRenum_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRenum.Click
        setvars(True)
    End Sub

    ''' <summary>
    ''' Style 0 gives decimal text, style 1 gives Chr(i + 64) so 1 becomes "A", and any other style
    ''' gives Chr(i + 96) so 1 becomes "a".
    ''' </summary>
    Public Shared Function number2alpha(ByVal i As Integer, ByVal alphaLocal As Integer) As String
        If alphaLocal = 0 Then
            Return i.ToString
        ElseIf alphaLocal = 1 Then
            Return Chr(i + 64)
        Else
            Return Chr(i + 96)
        End If
    End Function

    Private Sub dgDoor_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDoor.CurrentCellDirtyStateChanged
        Dim c1 As DataGridViewCell = dgDoor.CurrentCell
        ' Committing at once makes Value hold the new combo choice before it is read below.
        dgDoor.CommitEdit(DataGridViewDataErrorContexts.Commit)
        If c1.RowIndex <> -1 Then
            ' Only columns 1 and 5 are checked for a number-style choice; the sample is always
            ' rebuilt from row 0.
            If c1.ColumnIndex = 1 Or c1.ColumnIndex = 5 Then
                Dim t As String = dgDoor.Rows(c1.RowIndex).Cells(c1.ColumnIndex).Value
                If t = "AlphaUpper" Then
                    alpha = 1
                ElseIf t = "AlphaLower" Then
                    alpha = 2
                ElseIf t = "Numeric" Then
                    alpha = 0
                End If
            End If
            lblSample.Text = "Sample: " & buildNo(dgDoor.Rows(0))
        End If
    End Sub

    Public Sub dgDoor_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgDoor.CellValueChanged
        If e.RowIndex <> -1 Then
            ' Only a dirty cell has anything to commit; Mono's CommitEdit would raise this event again.
            If dgDoor.IsCurrentCellDirty Then dgDoor.CommitEdit(DataGridViewDataErrorContexts.Commit)
            ' Same style mapping as the dirty-state handler, so either event leaves alpha
            ' consistent before buildNo runs.
            If e.ColumnIndex = 1 Or e.ColumnIndex = 5 Then
                Dim t As String = dgDoor.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
                If t = "AlphaUpper" Then
                    alpha = 1
                ElseIf t = "AlphaLower" Then
                    alpha = 2
                ElseIf t = "Numeric" Then
                    alpha = 0
                End If
            End If
            lblSample.Text = "Sample: " & buildNo(dgDoor.Rows(0))
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Finalize()
    End Sub

    Private Sub RenumDoorsForm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        'resize dgDoor when rezhing window
        Dim ws As Integer = Me.Width - fw
        Dim hs As Integer = Me.Height - fh
        dgDoor.Width = dgw + ws
    End Sub
End Class
