''' <summary>
''' Dialog that shows the menu grid and writes each tick straight to the ribbon object that
''' menuControl.menuList holds under the row's ID; hiding Help is refused, and a menu command
''' re-shows every unticked entry.
''' </summary>
Public Class menuControlForm
    Sub New()

        InitializeComponent()

        HelpProvider1.HelpNamespace = Command.arHelpFile
        setvars(False)
    End Sub
    ''' <summary>
    ''' Called with False when the form is built and True when it closes, always with
    ''' resizeFormOnly.
    ''' </summary>
    Sub setvars(ByVal mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub


    Private Sub dgMenu_CellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgMenu.CellClick
        ' Column 2 is the visible tick, and header clicks (row -1) are ignored. The edit is
        ' committed first, then Visible and Enabled get the negation of the tick value read back.
        If e.ColumnIndex = 2 And e.RowIndex <> -1 Then
            Dim dgNew As DataGridView = DirectCast(sender, DataGridView)
            Dim currRowNew As DataGridViewRow = dgNew.Rows(e.RowIndex)
            If currRowNew.Cells(1).Value = "Help" Then
                MsgBox("The HELP menu cannot be hidden.")
                currRowNew.Cells(2).Value = True
                dgNew.CancelEdit()
                Return
            End If
            dgNew.CommitEdit(DataGridViewDataErrorContexts.Commit)

            Dim currRow As DataGridViewRow = dgNew.Rows(e.RowIndex)
            Dim mvis As Boolean = currRow.Cells(2).Value
            Dim mID As Integer = currRow.Cells(3).Value
            menuControl.menuList(mID).Visible = Not (mvis)
            menuControl.menuList(mID).Enabled = Not (mvis)
        End If
    End Sub
    Private Sub menuControlForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub
    Private Sub menuControlForm_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
    End Sub

    Private Sub menuControlForm_Resize(sender As System.Object, e As System.EventArgs) Handles Me.Resize
        ' Keeps fixed margins of 60 and 103 pixels around the grid.
        dgMenu.Size = New Size(Me.Width - 60, Me.Height - 103)
    End Sub

    Private Sub EnableAllToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EnableAllToolStripMenuItem.Click
        For Each mr As DataGridViewRow In dgMenu.Rows
            ' Only unticked rows change: each is ticked, and its ribbon object is shown and
            ' enabled.
            If Not CBool(mr.Cells(2).Value) Then
                mr.Cells(2).Value = True
                Dim mID As Integer = mr.Cells(3).Value
                menuControl.menuList(mID).Visible = True
                menuControl.menuList(mID).Enabled = True
            End If
        Next
    End Sub
End Class
