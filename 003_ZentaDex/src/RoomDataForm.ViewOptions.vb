' Holds the view and tagging option handlers of RoomDataForm. It fills a combo box with line style
' names and opens a tagViewForm dialog to edit the plan or elevation auto-tag settings. Values go
' to the dialog and come back through members reached by the name tagViewForm, not through the
' tRoomDataForm instance. Before the dialog opens, the handlers copy the form's text boxes into
' those members; after it closes, they write the members back. The remaining handlers enable or
' disable dependent controls, fill the grid family list on demand, and load a family.
Imports ZentaDex.Utils
Imports Autodesk.Revit.DB

Partial Public Class RoomDataForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to True after the plan tag dialog closes; nothing in this part of the class reads it.
    ''' </summary>
    Public Shared updatePub As Boolean

    ''' <summary>
    ''' Adds "&lt;None&gt;" and "&lt;HideCrop&gt;" first, then each line category name from
    ''' listCatsAll that is not excluded, adding each name only once.
    ''' </summary>
    Public Shared Function lineStylestoCombobox(ByVal cb As ComboBox)
        ' listCatsAll returns one string with one name per line, so it is split into names and
        ' each name is trimmed inside the loop.
        Dim allCats As String() = listCatsAll("Lines", True, True, Nothing).Split(vbCrLf)
        Dim uCats As New List(Of String)
        Dim elements As New List(Of Element)

        cb.Items.Add("<None>")
        cb.Items.Add("<HideCrop>")

        ' Each name is lowercased before it is checked against this list, and the match must be
        ' exact, so every entry has to be the full lowercased category name as listCatsAll returns
        ' it.
        uCats.Add("<area boundary")
        uCats.Add("<room separation>")
        uCats.Add("<sketch>")
        uCats.Add("<space separation>")
        uCats.Add("axis of rotation")
        uCats.Add("insulation batting lines")
        uCats.Add("landing center>")
        uCats.Add("riser>")
        uCats.Add("run>")
        uCats.Add("boundary>")
        uCats.Add("broken section line") 'Leaders?? Not a line?

        For i As Integer = 0 To allCats.GetUpperBound(0)
            Dim cat As String = allCats(i).Trim
            Try
                ' Excluded names are skipped; for example "Axis of Rotation" lowercases to "axis
                ' of rotation" and is never added.
                If uCats.Contains(cat.ToLower) Then
                    Continue For
                End If

                ' The Contains check stops a repeated name, or one equal to the two fixed entries,
                ' from being added twice.
                If Not cb.Items.Contains(cat) Then cb.Items.Add(cat)

            Catch ex As Exception

            End Try
        Next

    End Function

    Private Sub cbAutoTagPlan_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cbAutoTagPlan.MouseUp
        ' if roomDataForm is opening using existing tag parameters, open tagViewForm autopopulated.. 
        Dim cb As CheckBox = TryCast(sender, CheckBox)

        ' A right click forces the box checked, so it always opens the dialog; a left click opens
        ' it only when the box ends up checked.
        If e.Button = MouseButtons.Right Then
            cb.Checked = True
        End If

        'set checked..
        If cb.Checked = True Then
            cb.BackColor = System.Drawing.Color.Green 'indicates is selected
            ' The second constructor argument is True here and False in the elevation handler;
            ' that is the only difference in how the two dialogs are built.
            Dim tRoomDataForm As New tagViewForm(True, True)
            ' The OK and delete controls are hidden so the dialog is used only to choose settings.
            tRoomDataForm.cmdOK.Visible = False
            tRoomDataForm.cbDelExi.Visible = False
            tRoomDataForm.cmdDeleteExi.Visible = False
            tRoomDataForm.cmdDelAllTags.Visible = False
            tRoomDataForm.lbMultiCat.Text = tbTagMultiCatFamPlan.Text
            'make it be the correct list...is this iterating?
            Dim tagCatsPlanString = tbTagCatsPlanString.Text

            ' An empty string leaves selectedCats as it was, so the dialog shows the previous
            ' category list.
            If Not String.IsNullOrWhiteSpace(tagCatsPlanString) Then
                ' Both "{" and "\" are accepted as separators, but the result is always saved back
                ' with "\"; "Doors\Windows" becomes ["Doors", "Windows"].
                If tagCatsPlanString.Contains("{") Then
                    tagViewForm.selectedCats = tagCatsPlanString.Split("{").ToList
                Else
                    tagViewForm.selectedCats = tagCatsPlanString.Split("\").ToList
                End If
            End If

            tagViewForm.clashDetect = tbTagClashDetectPlan.Text
            tagViewForm.tagRotation = tbTagRotationPlan.Text
            tagViewForm.tagOrigin = tbTagOriginPlan.Text
            tagViewForm.withLeader = tbwithLeaderPlan.Text
            ' If subFams rejects the text, the text box is overwritten with the current subFams
            ' value, so the two stay in step.
            Try
                tagViewForm.subFams = tbTagSubFamsPlan.Text
            Catch ex As Exception
                tbTagSubFamsPlan.Text = tagViewForm.subFams
                Debug.Print("hi")
            End Try
            'dont follow selection?
            tagViewForm.dataToForm(tRoomDataForm.cblCats)
            ' ShowDialog is modal, so every read-back below sees the values left when the dialog
            ' closed.
            tRoomDataForm.ShowDialog()

            updatePub = True 'set from original tagform datatoform sub... but this class uses tagViewForm.datatoform to update stuff in that view...

            tagCatsPlan = tagViewForm.selectedCats
            listBoxStuffer(tagCatsPlan.ToArray, lbTagCatsPlanString, False, vbCrLf, ",", False)
            tbTagCatsPlanString.Text = arrayToString(tagCatsPlan.ToArray, "\", False)
            tbTagMultiCatFamPlan.Text = tRoomDataForm.lbMultiCat.Text
            ' CInt converts the rotation and origin to whole numbers for display; text that is not
            ' numeric would throw here.
            tbTagRotationPlan.Text = CInt(tagViewForm.tagRotation)
            tbTagOriginPlan.Text = CInt(tagViewForm.tagOrigin)
            tbTagClashDetectPlan.Text = tagViewForm.clashDetect
            tbwithLeaderPlan.Text = False
            tbTagSubFamsPlan.Text = tagViewForm.subFams


        Else
            cb.BackColor = System.Drawing.Color.Red 'indicates is not selected - turn off those options if checked..
        End If
    End Sub

    ''' <summary>
    ''' Elevation counterpart of the plan handler; it reads the multi-category family from
    ''' multiCatFamilyName, copies withLeader back and does not set updatePub.
    ''' </summary>
    Private Sub cbAutoTagElev_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cbAutoTagElev.MouseUp
        Dim cb As CheckBox = TryCast(sender, CheckBox)

        If e.Button = MouseButtons.Right Then
            cb.Checked = True
        End If

        'set checked..
        If cb.Checked = True Then
            cb.BackColor = System.Drawing.Color.Green 'indicates is selected
            Dim tRoomDataForm As New tagViewForm(True, False)
            tRoomDataForm.cmdOK.Visible = False
            tRoomDataForm.cbDelExi.Visible = False
            tRoomDataForm.cmdDeleteExi.Visible = False
            tRoomDataForm.cmdDelAllTags.Visible = False
            'Make sure correct combos are selected
            tRoomDataForm.lbMultiCat.Text = tbTagMultiCatFamElev.Text
            'make it be the correct list...is this iterating?
            Dim tagCatsElevString = tbTagCatsElevString.Text

            If Not String.IsNullOrWhiteSpace(tagCatsElevString) Then
                If tagCatsElevString.Contains("{") Then
                    tagViewForm.selectedCats = tagCatsElevString.Split("{").ToList
                Else
                    tagViewForm.selectedCats = tagCatsElevString.Split("\").ToList
                End If
            End If

            tagViewForm.clashDetect = tbTagClashDetectElev.Text
            tagViewForm.tagRotation = tbTagRotationElev.Text
            tagViewForm.tagOrigin = tbTagOriginElev.Text
            tagViewForm.withLeader = tbWithLeaderElev.Text

            'dont follow selection?
            Try
                tagViewForm.subFams = tbTagSubFamsElev.Text
            Catch ex As Exception
                Debug.Print("hi")
                ' Same fallback as in the plan handler: a rejected subFams value is replaced by
                ' the current one.
                tbTagSubFamsElev.Text = tagViewForm.subFams
            End Try
            tagViewForm.dataToForm(tRoomDataForm.cblCats)
            tRoomDataForm.ShowDialog()
            'When OK is pressed, we just plop these values into RData...
            tagCatsElev = tagViewForm.selectedCats
            listBoxStuffer(tagCatsElev.ToArray, lbTagCatsElevString, False, vbCrLf, ",", False)
            tbTagCatsElevString.Text = arrayToString(tagCatsElev.ToArray, "\", False)
            tbTagRotationElev.Text = CInt(tagViewForm.tagRotation)
            tbTagOriginElev.Text = CInt(tagViewForm.tagOrigin)
            tbWithLeaderElev.Text = tagViewForm.withLeader
            tbTagClashDetectElev.Text = tagViewForm.clashDetect
            tbTagMultiCatFamElev.Text = tagViewForm.multiCatFamilyName
            tbTagSubFamsElev.Text = tagViewForm.subFams
        Else
            cb.BackColor = System.Drawing.Color.Red 'indicates is not selected - turn off those options if checked..
        End If
    End Sub

    ''' <summary>
    ''' Creates a shared text parameter named by roomData.extraFamPar, bound to the Rooms category,
    ''' then shows whatever error text the call returned.
    ''' </summary>
    Private Sub cmdAddPar_Click(sender As Object, e As EventArgs)
        Dim cat = getCat("Rooms", "", Nothing, BuiltInCategory.INVALID)
        Dim catSet = New CategorySet
        catSet.Insert(cat)
        Dim errMsg = ""
        chkCreateSharedProjectParameterAndAssociateToProjectOrCatsForge(roomData.extraFamPar, True, SpecTypeId.[String].Text, True,
                                                                         Nothing, False, True, catSet, errMsg, False, BuiltInParameterGroup.INVALID, False, "")
        MsgBox(errMsg)
    End Sub

    Private Sub cmdEditExcel_Click(sender As Object, e As EventArgs)

        Dim projPath = getRevitProjectPath(Nothing, False)
        ' The project path and file name are joined by plain concatenation, with no separator
        ' added.
        Dim paramDefFile = projPath & roomData.extrasfile
        If Not IO.File.Exists(paramDefFile) Then
            If vbYes = MsgBox("Extra Families file does not exist. Copy sample file to project folder?", vbYesNo) Then
                Try
                    ' The sample file is looked up under Command.arData as "sample" followed by
                    ' the same file name.
                    IO.File.Copy(Command.arData & "sample" & roomData.extrasfile, paramDefFile)
                    MsgBox($"Created file {myWrap(paramDefFile, """", False, False)}")
                Catch ex As Exception
                    MsgBox("File copy failed." & myRepeat(vbCrLf, 2) & ex.Message)
                    ' A failed copy ends the handler, so Excel is not opened on a file that could
                    ' not be created.
                    Exit Sub
                End Try
            End If
        End If
        Call ExcelOpen(paramDefFile, False, False)


    End Sub

    ''' <summary>
    ''' Runs on Click and fills the list only once: any entry that is not blank and not
    ''' "&lt;None&gt;" makes it exit at once.
    ''' </summary>
    Private Sub lbGridFam_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lbGridFam.Click
        For Each item As String In lbGridFam.Items
            If Not String.IsNullOrWhiteSpace(item) And Not item.Contains("<None>") Then
                Exit Sub
            End If
        Next
        lbGridFam.Items.Clear()
        lbGridFam.Items.Insert(0, "<None>")
        ' The family names come from symbols that match roomData.gridFam in the active document; a
        ' Nothing result leaves just "<None>".
        Dim canFams = getFamilySymbols(roomData.gridFam, MYactiveDoc.doc, True, Nothing)
        If canFams IsNot Nothing Then

            For Each fam In canFams
                lbGridFam.Items.Add(fam.Name)
            Next
            ' "<None>" was inserted above, so the count is at least one and index 0, "<None>", is
            ' always selected.
            If lbGridFam.Items.Count > 0 Then
                lbGridFam.SelectedIndex = 0
            End If
        End If

    End Sub

    Private Sub cbLOH_CheckedChanged(sender As Object, e As EventArgs) Handles cbLOH.Click
        If cbLOH.Checked Then
            ' Runs on Click, so the family is loaded only when the click leaves the box checked.
            loadZentaDexFamily(roomData.lohFam, Nothing, Nothing, Nothing, Nothing, False, True, Nothing, Nothing, False, True)
        End If
    End Sub

    Private Sub lbSheetTemplate_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lbSheetTemplate.SelectedIndexChanged
        Dim enableRest As Boolean = False
        ' The sheet layout controls stay enabled only while no sheet template is chosen.
        If lbSheetTemplate.Text = "<None>" Then
            enableRest = True
        Else
            enableRest = False
        End If
        cbPlansFirst.Enabled = enableRest
        cbSingleSheet.Enabled = enableRest
        lbTblock.Enabled = enableRest
        lbViewport.Enabled = enableRest
    End Sub

    Private Sub cbMulti3DSame_CheckedChanged(sender As Object, e As EventArgs) Handles cbMulti3DSame.CheckedChanged
        ' The second 3D template list is enabled only when this box is checked.
        If cbMulti3DSame.Checked Then
            lb3DTemplate2.Enabled = True
        Else
            lb3DTemplate2.Enabled = False
        End If
    End Sub

    Private Sub cbMulti3D_CheckedChanged(sender As Object, e As EventArgs) Handles cbMulti3D.CheckedChanged
        ' Turning this on enables the second template list whatever the state of cbMulti3DSame,
        ' which itself only becomes editable here.
        If cbMulti3D.Checked = True Then
            cbMulti3DSame.Enabled = True
            lb3DTemplate2.Enabled = True
        Else
            cbMulti3DSame.Enabled = False
            lb3DTemplate2.Enabled = False
        End If
    End Sub

    Private Sub cbMultiElev_CheckedChanged(sender As Object, e As EventArgs) Handles cbMultiElev.CheckedChanged
        ' The minimum length option applies only when multiple elevations are on.
        If cbMultiElev.Checked = True Then
            cbMinLength.Enabled = True
        Else
            cbMinLength.Enabled = False
        End If
    End Sub

    Private Sub cmdViewCreate_Click(sender As Object, e As EventArgs) Handles cmdViewCreate.Click

        ' Deselects rows that are hidden, so the selection covers only visible rows.
        For Each row As DataGridViewRow In dgv.SelectedRows
            If row.Visible = False Then
                row.Selected = False
            End If
        Next

    End Sub
End Class
