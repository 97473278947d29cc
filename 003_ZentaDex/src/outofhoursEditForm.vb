Public Class outofhoursEditForm
    ' stuff to allow resizing
    Dim undoText As String = "" ' text to reinstate on the undo button...

    ' conditions for resize
    Private w As Integer = Me.Width ' original size of the form
    Private h As Integer = Me.Height

    ' Position of panel1 - these are set to the original position is code
    Dim x As Integer
    Dim y As Integer

    ' Original textbox dimensions
    Dim tbW As Integer ' width
    Dim tbH As Integer ' height

    ' difference between the form side and the textbox
    Dim wdiff As Integer 
    Dim hdiff As Integer

    Dim tbph As Integer ' height of panel 1

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        HelpProvider1.HelpNamespace = Command.arHelpFile

        ' do the form and positions
        outofhoursEditForm_ResizeBegin(Nothing, Nothing)
        ' Every Resize, not just the end of a drag, goes through the handler below, so maximizing
        ' or a size set in code also moves the controls.
        AddHandler Me.Resize, AddressOf outofhoursEditForm_ResizeEnd
    End Sub

    ' sets some stuff before resize
    Private Sub outofhoursEditForm_ResizeBegin(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        ' get the sizes of the form etc
        w = Me.Width ' original size of the form
        h = Me.Height
        x = Panel1.Location.X
        y = Panel1.Location.Y
        tbW = tbText.Width
        tbH = tbText.Height
        wdiff = w - tbW
        hdiff = h - tbH
        tbph = Panel1.Height
    End Sub

    ''' <summary>
    ''' Sizes are offsets from the baseline captured at the last ResizeBegin. For example, widening
    ''' the form by 100 moves Panel1 100 right and makes tbText 100 wider.
    ''' </summary>
    Private Sub outofhoursEditForm_ResizeEnd(sender As Object, e As EventArgs)
        ' resize to match the new size
        Dim wd As Integer = Me.Width - w ' diff on the width (+ side is bigger)
        Dim hd As Integer = Me.Height - h ' diff on the height (+ bigger)
        Panel1.Location = New Point(x + wd, y) ' move panel1
        tbText.Width = tbW + wd ' sort out textbox
        tbText.Height = tbH + hd
        ' The sample list is kept the same height as the script box.
        lbBits.Height = tbText.Height
        Panel1.Height = tbph + hd
    End Sub

    ' sort out position of the form and its items
    Private Sub outofhoursEditForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        getsetForm(Me, True, formControls.setFormLocationType.resizeFormAndControls, False, False, False, "", False, Nothing)
    End Sub
    Private Sub outofhoursEditForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' If restoring changes the form size, the Resize handler rearranges the controls against
        ' the baseline taken in the constructor.
        getsetForm(Me, False, formControls.setFormLocationType.resizeFormAndControls, False, False, False, "", False, Nothing)
    End Sub

    Private Sub lbBits_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbBits.DoubleClick, cmdInsert.Click

        ' There is only one level of undo; each edit overwrites the saved text.
        undoText = tbText.Text
        Dim cp As Integer = tbText.GetFirstCharIndexOfCurrentLine
        'first character at start of current line

        Dim np As Long = cp + lbBits.Text.Length + 2
        tbText.Text = tbText.Text.Insert(cp, lbBits.Text & vbCrLf)
        ' The +2 is for vbCrLf, so the caret lands at the start of the line after the insert. For
        ' example, inserting "purge" at 10 puts it at 17.
        tbText.SelectionStart = CInt(np)
    End Sub

    Private Sub cmdUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUndo.Click
        Dim ut As String = tbText.Text
        tbText.Text = undoText
        ' The texts are swapped, so pressing Undo again redoes the change.
        undoText = ut
    End Sub

    ''' <summary>
    ''' Moves the start of the selection back to char_index, the start of its first line, keeping
    ''' its end. With nothing selected, the caret moves there.
    ''' </summary>
    Private Sub selectFromLineStart(char_index As Integer)
        If tbText.SelectionLength > 0 Then
            tbText.Select(char_index, tbText.SelectionStart + tbText.SelectionLength - char_index)
        Else
            tbText.SelectionStart = char_index
        End If
    End Sub

    Private Sub cmdComment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdComment.Click
        undoText = tbText.Text

        Dim it As String = tbText.SelectedText
        Dim line_index As Integer = tbText.GetLineFromCharIndex(tbText.SelectionStart)
        Dim char_index As Integer = tbText.GetFirstCharIndexFromLine(line_index)
        ' The selection now starts at the beginning of its line, so the first line gets its quote
        ' at the line start.
        selectFromLineStart(char_index)

        If tbText.SelectionLength = 0 Then
            Dim start As String = tbText.Text.Substring(0, char_index)
            Dim finish As String = tbText.Text.Substring(char_index)
            tbText.Text = start + "'" + finish
            tbText.SelectionStart = start.Length
        Else
            Dim start As String = tbText.Text.Substring(0, char_index)
            Dim finish As String = tbText.Text.Substring(char_index + tbText.SelectionLength)
            ' Each selected line break is followed by a quote, so "a" vbCrLf "b" becomes "'a"
            ' vbCrLf "'b".
            Dim mid As String = "'" + tbText.SelectedText.Replace(vbCrLf, vbCrLf & "'")
            tbText.Text = start & mid & finish
            tbText.SelectionStart = start.Length
            tbText.SelectionLength = mid.Length
        End If
    End Sub

    Private Sub cmdUnco_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUnco.Click
        undoText = tbText.Text

        Dim it As String = tbText.SelectedText
        Dim line_index As Integer = tbText.GetLineFromCharIndex(tbText.SelectionStart)
        Dim char_index As Integer = tbText.GetFirstCharIndexFromLine(line_index)
        selectFromLineStart(char_index)

        If tbText.SelectionLength = 0 Then
            Dim start As String = tbText.Text.Substring(0, char_index)
            Dim finish As String = tbText.Text.Substring(char_index)
            ' Only a quote at the very start of the line is removed.
            If finish.StartsWith("'") Then finish = finish.Substring(1)
            tbText.Text = start + finish
            tbText.SelectionStart = start.Length
        Else
            Dim start As String = tbText.Text.Substring(0, char_index)
            Dim finish As String = tbText.Text.Substring(char_index + tbText.SelectionLength)
            ' Every quote in the selection is removed, including trailing remarks such as "'2014
            ' onwards".
            Dim mid As String = tbText.SelectedText.Replace("'", "")
            tbText.Text = start & mid & finish
            tbText.SelectionStart = start.Length
            tbText.SelectionLength = mid.Length
        End If

        'Copied from the code that adds the apostrophes

    End Sub

    Private Sub tbText_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Asc(e.KeyChar) = 1 Then
            tbText.SelectAll()
        End If

    End Sub

    Private Sub cmdWiz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWiz.Click
        Dim ooWF As New ooWizardForm
        If ooWF.ShowDialog = DialogResult.OK Then
            ' Any answer other than Append or OverWrite leaves the script unchanged.
            Dim overwrite As overwriteMergeForm.overwritemerge = Utils.getOverwriteMergeResponse(False)
            ' do the overwrite merge form...
            If overwrite = overwriteMergeForm.overwritemerge.Append Then
                tbText.Text = tbText.Text & vbCrLf & ooWizardForm.script
            ElseIf overwrite = overwriteMergeForm.overwritemerge.OverWrite Then
                tbText.Text = ooWizardForm.script
            End If
        End If
    End Sub

End Class
