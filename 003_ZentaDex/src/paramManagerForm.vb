''' <summary>
''' The Parameter Manager dialog of parameterRenamer: Find and the scan buttons close it for a
''' new list of project and family parameters; each action button closes it with
''' parameterRenamer.formRet holding the action and the selected rows ("action}" then one
''' "{cell{cell...}" per row, the grid's cells from the second field on).
''' </summary>
Public Class paramManagerForm

    Private Sub action_Click(sender As Object, e As EventArgs) Handles cmdCopyParameter.Click, cmdRename.Click, cmdDelete.Click, cmdDeleteAll.Click,
            cmdMergeSelect.Click, cmdMerge.Click, cmdMergeAny.Click, cmdOpenFamily.Click, cmdOpenView.Click
        Dim btn As System.Windows.Forms.Button = CType(sender, System.Windows.Forms.Button)
        If dgview.SelectedRows.Count = 0 Then
            MsgBox("Select the parameters first.")
            DialogResult = System.Windows.Forms.DialogResult.None
            Exit Sub
        End If
        Dim ret As String = btn.Name.Substring(3) & "}"
        For Each r As System.Windows.Forms.DataGridViewRow In dgview.SelectedRows
            For Each c As System.Windows.Forms.DataGridViewCell In r.Cells
                ret &= "{" & myValue(c)
            Next
            ret &= "}"
        Next
        parameterRenamer.formRet = ret
    End Sub

    ''' <summary>
    ''' The grid rows (only the selected ones with selectedOnly) as lines of a shared parameter
    ''' file, in group 1: PARAM, GUID, name, data type, data category, group, visible,
    ''' description, user modifiable. Rows without a GUID are left out.
    ''' </summary>
    Public Shared Function pardGViewtoStringArray(dgv As System.Windows.Forms.DataGridView, selectedOnly As Boolean) As String(,)
        Dim rows As New List(Of System.Windows.Forms.DataGridViewRow)
        For Each r As System.Windows.Forms.DataGridViewRow In dgv.Rows
            If selectedOnly AndAlso Not r.Selected Then Continue For
            Dim g As String = myValue(r.Cells(2))
            If String.IsNullOrWhiteSpace(g) OrElse g.Contains("Not") Then Continue For
            rows.Add(r)
        Next
        If rows.Count = 0 Then Return Nothing
        Dim arr(rows.Count - 1, 8) As String
        For i As Integer = 0 To rows.Count - 1
            Dim c As System.Windows.Forms.DataGridViewCellCollection = rows(i).Cells
            arr(i, 0) = "PARAM"
            arr(i, 1) = myValue(c(2))
            arr(i, 2) = myValue(c(1))
            arr(i, 3) = myValue(c(6))
            arr(i, 4) = ""
            arr(i, 5) = "1"
            arr(i, 6) = If(isTrue(myValue(c(4))), "1", "0")
            arr(i, 7) = myValue(c(8))
            arr(i, 8) = If(isTrue(myValue(c(5))), "1", "0")
        Next
        Return arr
    End Function

    ''' <summary>
    ''' Colours each grid row by its parameter in projPars (same name, GUID and family or
    ''' category): shared parameters whose GUID clashes with another's in light red, names
    ''' defined more than once ("Multi Def") in light yellow, the rest plain.
    ''' </summary>
    Public Shared Function setDGColors(dgv As System.Windows.Forms.DataGridView, projPars As List(Of projParClass)) As Boolean
        If dgv Is Nothing OrElse projPars Is Nothing Then Return False
        For Each r As System.Windows.Forms.DataGridViewRow In dgv.Rows
            Dim nm As String = myValue(r.Cells(1)), g As String = myValue(r.Cells(2)), cf As String = myValue(r.Cells(9))
            Dim pc As projParClass = projPars.FirstOrDefault(Function(p) p.Name = nm AndAlso p.GUID = g AndAlso p.CatFamStr = cf)
            Dim col As System.Drawing.Color = System.Drawing.Color.Empty
            If pc IsNot Nothing AndAlso pc.GUIDConflict Then
                col = System.Drawing.Color.LightCoral
            ElseIf myValue(r.Cells(0)).Contains("Multi Def") Then
                col = System.Drawing.Color.LightYellow
            End If
            r.DefaultCellStyle.BackColor = col
        Next
        Return True
    End Function
End Class
