''' <summary>
''' A dialog that collects tagging options: disciplines, element categories, tag origin, tag
''' rotation, leader, nested families, clash detection and a multi-category tag family. It hands
''' them to other code through Shared fields, which outlive each instance. The constructor picks a
''' settings group for plan or elevation use. It then calls setvars(False) to load saved values into
''' the controls. OK, Cancel in room-data mode, and FormClosing call setvars(True) to store them
''' back. setFilter rebuilds the category list whenever the discipline, model or tag choices change.
''' For that reason, saved category checks are restored only after the list is rebuilt. On closing,
''' a checked "All" row is expanded into every listed category before selectedCats is replaced.
''' </summary>
Public Class tagViewForm

    Public Shared selNode As String = ""
    ''' <summary>
    ''' Current tag anchor point. Defaults to TopRight until a saved value or an origin click
    ''' replaces it.
    ''' </summary>
    Public Shared tagOrigin As tagView.textOrigin = tagView.textOrigin.TopRight
    Public Shared withLeader As Boolean = False
    Public Shared subFams As Boolean = False
    Public mcbTag As Boolean
    Public mcbModel As Boolean
    ''' <summary>
    ''' Holds the lbMultiCat text, either "&lt;None&gt;" or "Family:Type" as built in setvars.
    ''' </summary>
    Public Shared multiCatFamilyName As Object = "<None>"
    ''' <summary>
    ''' Set by the rotation radio buttons, the leader box and the saved "TagRotation" value, which
    ''' defaults to 2 when nothing is stored.
    ''' </summary>
    Public Shared tagRotation As tagRot
    Public Shared clashDetect As Boolean = True
    ''' <summary>
    ''' Stays Nothing until the first constructor runs. It is replaced as a whole on each
    ''' FormClosing.
    ''' </summary>
    Public Shared selectedCats As List(Of String)
    Private roomDataMode As Boolean = False
    ''' <summary>
    ''' Settings group name for every getsetStrVar call. The constructor sets it, so plan and
    ''' elevation keep separate saved choices.
    ''' </summary>
    Private saveSet As String = "CatMultiPickerElev"
    ''' <summary>
    ''' Discipline flags copied from cblDisc rows 0 to 4 by setFilter.
    ''' </summary>
    Public cbArch, cbMech, cbStruct, cbElec, cbPipe As Boolean


    ''' <summary>
    ''' Checks each row whose exact text is in selectedCats and clears the rest. It needs
    ''' selectedCats to exist, which the constructor guarantees, and it always returns Nothing.
    ''' </summary>
    Public Shared Function dataToForm(cblCats As CheckedListBox)
        For i As Integer = 0 To cblCats.Items.Count - 1
            Dim tt As String = cblCats.Items(i).ToString
            If selectedCats.Contains(tt) Then
                cblCats.SetItemChecked(i, True)
            Else
                cblCats.SetItemChecked(i, False)
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' rmDataMode makes Cancel store the settings as well. planMode switches the settings group and
    ''' reduces the origin group to the middle-center box.
    ''' </summary>
    Public Sub New(Optional ByVal rmDataMode As Boolean = False, Optional ByVal planMode As Boolean = False)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile
        If rmDataMode Then roomDataMode = True
        If planMode Then
            saveSet = "CatMultiPickerPlan"
        Else
            saveSet = "CatMultiPickerElev"
        End If

        ' Created only once, so categories chosen in an earlier dialog survive into the next one.
        If selectedCats Is Nothing Then selectedCats = New List(Of String)

        setvars(False)
        ' Runs after loading so the plan-mode control states override any saved ones.
        If planMode Then setplanmode()
    End Sub
    ''' <summary>
    ''' Only changes check boxes. tagOrigin keeps whatever value setvars loaded.
    ''' </summary>
    Public Sub setplanmode()
        For Each c As Control In GroupBox1.Controls
            c.Visible = False
        Next
        cbMC.Visible = True
        cbMC.Checked = True
        cbSideTag.Visible = False
        cbSideTag.Checked = False
    End Sub
    ''' <summary>
    ''' mode True stores control state and mode False loads it. Each getsetStrVar call pairs a value
    ''' with a key under saveSet, and its fifth argument serves as the default when loading.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)
        formControls.getsetForm(CType(Me, Form), mode, formControls.setFormLocationType.resizeFormOnly, True)

        Dim sDisc As String = ""
        Dim sCats As String = ""

        ' Saving builds comma lists of checked row indices. For example, discipline rows 0 and 2
        ' checked give "0,2".
        If mode Then
            For Each i As Integer In cblDisc.CheckedIndices
                sDisc = sDisc + i.ToString + ","
            Next
            sDisc = TrimEnd(sDisc, ",")
            For Each i As Integer In cblCats.CheckedIndices
                sCats = sCats + i.ToString + ","
            Next
            sCats = TrimEnd(sCats, ",")
        Else
            ' Loading rebuilds the family list with "<None>" first, followed by each
            ' multi-category tag as Family:Type.
            lbMultiCat.Items.Clear()
            lbMultiCat.Items.Add("<None>")
            For Each f As Autodesk.Revit.DB.FamilySymbol In getMultiCatTagFamilies()
                lbMultiCat.Items.Add(f.Family.Name & ":" & f.Name)
            Next
            ' The count is at least 1 here, so "<None>" is selected before the saved lbMultiCat
            ' text is applied.
            If lbMultiCat.Items.Count > 0 Then
                lbMultiCat.SelectedIndex = 0
            End If
        End If

        getsetStrVar(saveSet, sDisc, "Disciplines", mode, "0")
        ' With nothing saved, discipline row 0 and category rows 0 and 1 are restored.
        getsetStrVar(saveSet, sCats, "Categories", mode, "0,1")
        getsetStrVar(saveSet, cbModel.Checked, "Model", mode, True)
        getsetStrVar(saveSet, lbMultiCat.Text, "lbMultiCat", mode, "", False, lbMultiCat)

        ' After loading, Model is forced on regardless of its saved value.
        If Not mode Then cbModel.Checked = True

        getsetStrVar(saveSet, cbTag.Checked, "Tags", mode, False)
        getsetStrVar(saveSet, cbDelExi.Checked, "RedoTags", mode, False)
        getsetStrVar(saveSet, cbIncLinks.Checked, "IncLinks", mode, False)
        If cbSubFamilies IsNot Nothing Then
            getsetStrVar(saveSet, cbSubFamilies.Checked, "TagNested", mode, False)
        Else
            Debug.Print("Huh?")
        End If

        getsetStrVar(saveSet, rbVertTag.Checked, "TagVert", mode, False)
        getsetStrVar(saveSet, rbHorizTag.Checked, "TagHori", mode, False)
        getsetStrVar(saveSet, rbFreeTags.Checked, "TagFree", mode, True)
        getsetStrVar(saveSet, tagRotation, "TagRotation", mode, 2)

        If Not mode Then
            ' Any other rotation value leaves the radio buttons as loaded.
            Select Case tagRotation
                Case tagRot.Free
                    rbFreeTags.Checked = True
                Case tagRot.Horizontal
                    rbHorizTag.Checked = True
                Case tagRot.Vertical
                    rbVertTag.Checked = True
                Case Else

            End Select
        End If

        ' After loading, Tags is always cleared.
        If Not mode Then cbTag.Checked = False
        ' A failed origin read is swallowed and leaves tagOrigin unchanged.
        Try
            getsetStrVar(saveSet, tagOrigin, "Origin", mode, tagView.textOrigin.MiddleCenter)
        Catch ex As Exception

        End Try

        ' A Nothing sender sends the handler down its numeric branch, with the enum value passed
        ' as the integer i.
        origin_CheckedChanged(Nothing, Nothing, tagOrigin)

        ' These flags are copied again after the second group of reads below, so the later copy is
        ' the one that holds.
        withLeader = cbSideTag.Checked
        clashDetect = cbClashDetect.Checked

        If cbSubFamilies IsNot Nothing Then
            subFams = cbSubFamilies.Checked
        Else
            Debug.Print("Huh?")
        End If


        getsetStrVar(saveSet, cbSideTag.Checked, "withLeader", mode, False)
        getsetStrVar(saveSet, cbClashDetect.Checked, "clashDetect", mode, False)
        If cbSubFamilies IsNot Nothing Then
            getsetStrVar(saveSet, cbSubFamilies.Checked, "TagNested", mode, False)
        Else
            Debug.Print("Huh?")
        End If

        withLeader = cbSideTag.Checked
        clashDetect = cbClashDetect.Checked

        If cbSubFamilies IsNot Nothing Then
            subFams = cbSubFamilies.Checked
        Else
            Debug.Print("Huh?")
        End If


        ' Rebuilds the discipline checks from the index list. Entries that cannot be used, such as
        ' an empty string, are skipped by the Try.
        If Not mode Then
            checkOrigins(tagOrigin)
            For i As Integer = 0 To cblDisc.Items.Count - 1
                cblDisc.SetItemChecked(i, False)
            Next
            Dim s = sDisc.Split(",")
            For i As Integer = 0 To s.GetUpperBound(0)
                Try
                    cblDisc.SetItemChecked(s(i), True)
                Catch ex As Exception

                End Try
            Next
            ' The category list must be rebuilt first, because the saved category indices refer to
            ' its rows, with row 0 being "All".
            setFilter()
        End If

        If Not mode Then
            For i As Integer = 0 To cblCats.Items.Count - 1
                cblCats.SetItemChecked(i, False)
            Next
            Dim s = sCats.Split(",")
            For i As Integer = 0 To s.GetUpperBound(0)
                Try
                    cblCats.SetItemChecked(s(i), True)
                Catch ex As Exception

                End Try
            Next

        End If

    End Sub
    ''' <summary>
    ''' Copies Model, Tag and the first five discipline rows into the fields. It then rebuilds
    ''' cblCats with "All" at row 0, followed by the names getCatsAsStringList returns. Clearing the
    ''' list drops every check, and cblDisc must hold at least five rows. No value is assigned, so
    ''' the function returns False.
    ''' </summary>
    Private Function setFilter() As Boolean
        mcbModel = cbModel.Checked
        mcbTag = cbTag.Checked
        cbArch = cblDisc.GetItemChecked(0)
        cbStruct = cblDisc.GetItemChecked(1)
        cbMech = cblDisc.GetItemChecked(2)
        cbElec = cblDisc.GetItemChecked(3)
        cbPipe = cblDisc.GetItemChecked(4)

        Dim t = getCatsAsStringList(mcbModel, mcbTag, True, cbArch, cbStruct, cbMech, cbElec, cbPipe)

        cblCats.Items.Clear()
        cblCats.Items.Add("All")
        For Each i In t
            cblCats.Items.Add(i)
        Next

    End Function
    Private Sub cblDisc_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cblDisc.SelectedIndexChanged
        setFilter()
    End Sub

    Private Sub cbModel_CheckedChanged(sender As Object, e As EventArgs) Handles cbModel.CheckedChanged
        setFilter()
    End Sub

    Private Sub cbTag_CheckedChanged(sender As Object, e As EventArgs) Handles cbTag.CheckedChanged
        setFilter()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        ' Outside room-data mode nothing is stored here, but FormClosing still stores the settings
        ' when the form closes.
        If roomDataMode Then setvars(True)
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        setvars(True)
    End Sub

    ''' <summary>
    ''' Collects the checked category names. If "All" is checked (case-insensitive), the result
    ''' becomes every row except "All". For example, with rows All, Doors and Walls and All checked,
    ''' the result is Doors and Walls.
    ''' </summary>
    Private Sub catSelectorMultiForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim rv As New List(Of String)
        Dim checked = cblCats.CheckedItems
        Dim all As Boolean = False
        For Each c In checked
            If c.ToString.ToLower = "all" Then
                all = True
                Exit For
            End If
            rv.Add(c.ToString)
        Next
        If all Then
            rv.Clear()
            For Each s In cblCats.Items
                rv.Add(s.ToString)
            Next
            rv.Remove("All")
        End If
        selectedCats = rv
        setvars(True)
    End Sub

    ''' <summary>
    ''' Acts only when the selected row is "All". If it reads checked, every other row is cleared;
    ''' otherwise every other row is checked. A SelectedIndex of -1 does nothing.
    ''' </summary>
    Private Sub cblCats_MouseClick(sender As Object, e As MouseEventArgs) Handles cblCats.MouseClick
        Dim box As CheckedListBox = TryCast(sender, CheckedListBox)
        Dim g As Integer = box.SelectedIndex
        If box.SelectedIndex = 0 Then
            If box.GetItemChecked(box.SelectedIndex) Then
                For i As Integer = 1 To box.Items.Count - 1
                    box.SetItemChecked(i, False)
                Next
            Else
                For i As Integer = 1 To box.Items.Count - 1
                    box.SetItemChecked(i, True)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' A click unchecks every CheckBox in GroupBox1 with two-letter text except the clicked one,
    ''' then sets tagOrigin from the clicked box's name. With no sender, i is matched against digits
    ''' 1 to 9, laid out like a numeric keypad (7 is top-left, 3 is bottom-right). Any other value
    ''' leaves all boxes cleared and tagOrigin unchanged.
    ''' </summary>
    Private Sub origin_CheckedChanged(sender As Object, e As EventArgs, Optional i As Integer = -1) Handles cbBR.Click, cbTC.Click, cbTL.Click, cbTR.Click, _
        cbML.Click, cbMC.Click, cbBL.Click, cbBC.Click, cbMR.Click
        If sender IsNot Nothing Then
            Dim t = TryCast(sender, CheckBox)
            For Each control In GroupBox1.Controls
                Dim b = TryCast(control, CheckBox)
                If b IsNot Nothing AndAlso b.Text.Length = 2 Then
                    If Not b.Name.Equals(t.name) Then
                        b.Checked = False
                    Else
                        Select Case t.name
                            Case "cbTL"
                                tagOrigin = tagView.textOrigin.TopLeft
                            Case "cbTC"
                                tagOrigin = tagView.textOrigin.TopCenter
                            Case "cbTR"
                                tagOrigin = tagView.textOrigin.TopRight
                            Case "cbML"
                                tagOrigin = tagView.textOrigin.MiddleLeft
                            Case "cbMC"
                                tagOrigin = tagView.textOrigin.MiddleCenter
                            Case "cbMR"
                                tagOrigin = tagView.textOrigin.MiddleRight
                            Case "cbBL"
                                tagOrigin = tagView.textOrigin.BottomLeft
                            Case "cbBC"
                                tagOrigin = tagView.textOrigin.BottomCenter
                            Case "cbBR"
                                tagOrigin = tagView.textOrigin.BottomRight
                        End Select
                    End If
                End If
            Next
        Else
            For Each control In GroupBox1.Controls
                Dim b = TryCast(control, CheckBox)
                b.Checked = False
            Next
            Select Case i.ToString
                Case "7"
                    tagOrigin = tagView.textOrigin.TopLeft
                    cbTL.Checked = True
                Case "8"
                    tagOrigin = tagView.textOrigin.TopCenter
                    cbTC.Checked = True
                Case "9"
                    tagOrigin = tagView.textOrigin.TopRight
                    cbTR.Checked = True
                Case "4"
                    tagOrigin = tagView.textOrigin.MiddleLeft
                    cbML.Checked = True
                Case "5"
                    tagOrigin = tagView.textOrigin.MiddleCenter
                    cbMC.Checked = True
                Case "6"
                    tagOrigin = tagView.textOrigin.MiddleRight
                    cbMR.Checked = True
                Case "1"
                    tagOrigin = tagView.textOrigin.BottomLeft
                    cbBL.Checked = True
                Case "2"
                    tagOrigin = tagView.textOrigin.BottomCenter
                    cbBC.Checked = True
                Case "3"
                    tagOrigin = tagView.textOrigin.BottomRight
                    cbBR.Checked = True
                Case Else

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Shows oType in the origin boxes without changing tagOrigin. Only CheckBoxes with two-letter
    ''' text are cleared first.
    ''' </summary>
    Private Sub checkOrigins(oType As tagView.textOrigin)

        For Each control As Control In GroupBox1.Controls
            Dim b = TryCast(control, CheckBox)
            If b IsNot Nothing AndAlso b.Text.Length = 2 Then
                b.Checked = False
            End If
        Next
        Select Case oType
            Case tagView.textOrigin.TopLeft
                cbTL.Checked = True
            Case tagView.textOrigin.TopCenter
                cbTC.Checked = True
            Case tagView.textOrigin.TopRight
                cbTR.Checked = True
            Case tagView.textOrigin.MiddleLeft
                cbML.Checked = True
            Case tagView.textOrigin.MiddleCenter
                cbMC.Checked = True
            Case tagView.textOrigin.MiddleRight
                cbMR.Checked = True
            Case tagView.textOrigin.BottomLeft
                cbBL.Checked = True
            Case tagView.textOrigin.BottomCenter
                cbBC.Checked = True
            Case tagView.textOrigin.BottomRight
                cbBR.Checked = True
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Turning the leader on forces horizontal rotation and disables the free and vertical choices.
    ''' Turning it off re-enables them but leaves horizontal selected.
    ''' </summary>
    Private Sub cbSideTag_CheckedChanged(sender As Object, e As EventArgs) Handles cbSideTag.Click
        If TryCast(sender, CheckBox).Checked Then
            withLeader = True
            rbFreeTags.Checked = False
            rbFreeTags.Enabled = False
            rbVertTag.Checked = False
            rbVertTag.Enabled = False
            rbHorizTag.Checked = True
            tagRotation = tagRot.Horizontal
            rbHorizTag.Enabled = True
        Else
            withLeader = False
            rbFreeTags.Enabled = True
            rbVertTag.Enabled = True
        End If
    End Sub

    Private Sub lbMultiCat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lbMultiCat.SelectedIndexChanged
        multiCatFamilyName = lbMultiCat.Text
    End Sub

    ''' <summary>
    ''' These handlers are bound to Click, so the Checked changes setvars makes in code do not run
    ''' them.
    ''' </summary>
    Private Sub rbHorizTag_CheckedChanged(sender As Object, e As EventArgs) Handles rbHorizTag.Click
        tagRotation = tagRot.Horizontal
    End Sub

    Private Sub rbVertTag_CheckedChanged(sender As Object, e As EventArgs) Handles rbVertTag.Click
        tagRotation = tagRot.Vertical
    End Sub

    Private Sub rbFreeTags_CheckedChanged(sender As Object, e As EventArgs) Handles rbFreeTags.Click
        tagRotation = tagRot.Free
    End Sub

    ''' <summary>
    ''' Like the two menu handlers below, this includes the "All" row at index 0.
    ''' </summary>
    Private Sub cmsNone_Click(sender As Object, e As EventArgs) Handles cmsNone.Click
        For i As Integer = 0 To cblCats.Items.Count - 1
            cblCats.SetItemChecked(i, False)
        Next
    End Sub

    Private Sub csmAll_Click(sender As Object, e As EventArgs) Handles csmAll.Click
        For i As Integer = 0 To cblCats.Items.Count - 1
            cblCats.SetItemChecked(i, True)
        Next
    End Sub

    Private Sub cmsInverse_Click(sender As Object, e As EventArgs) Handles cmsInverse.Click
        For i As Integer = 0 To cblCats.Items.Count - 1
            ' Anything not fully checked, including an indeterminate row, becomes checked.
            If cblCats.GetItemCheckState(i) = CheckState.Checked Then
                cblCats.SetItemChecked(i, False)
            Else
                cblCats.SetItemChecked(i, True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Bound to CheckedChanged, so loads done in code also update subFams.
    ''' </summary>
    Private Sub cbSubFamilies_CheckedChanged(sender As Object, e As EventArgs) Handles cbSubFamilies.CheckedChanged
        subFams = cbSubFamilies.Checked
    End Sub
End Class
