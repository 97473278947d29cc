' Edits a table of naming templates kept in an Excel control file, and previews the name each
' template would produce for one example Revit element. The shared string array p holds the table:
' row 0 is a header, and each later row is one template. Column 0 is the template name, column 1
' the prefix, then six pairs of parameter name (even columns 2–12) and suffix (odd columns 3–13).
' setvars(False) loads the table into the template combo and fields, pArrayToFields copies a row
' into the controls, and updPreview copies the controls back into p on every edit. setvars(True)
' writes p to the file when it changed and stores the selection.
Imports Autodesk.Revit.DB

Public Class NameFormatForm
    ''' <summary>
    ''' Shared fields such as this one hold a single value for all instances of the form, and each
    ''' constructor call overwrites them; this one is the variable group key passed to getSetStrVar.
    ''' </summary>
    Shared varGrpName As String
    ''' <summary>
    ''' Row values supplied by the caller, whose element 0 is a template name; pArrayToFields later
    ''' replaces it with the row on display.
    ''' </summary>
    Dim impVals As String() = Nothing
    ''' <summary>
    ''' Element whose parameter values getval reads to build the preview.
    ''' </summary>
    Shared exampleEle As Element
    ''' <summary>
    ''' Template table. This initial size is replaced whenever a file is read, initPArray runs or
    ''' cmdAdd_Click grows the table.
    ''' </summary>
    Public Shared p(10, 20) As String
    Public Shared controlFile As String
    ''' <summary>
    ''' True when p holds changes that setvars(True) should offer to write to controlFile.
    ''' </summary>
    Dim updated As Boolean = False
    ''' <summary>
    ''' Row of p shown in the fields. It equals the combo's SelectedIndex + 1 because row 0 of p is
    ''' the header.
    ''' </summary>
    Public arrayIndex As Integer
    Public templateName As String


    Public Sub New(varGroup As String, File As String, pars As String(), element As Element,
                   Optional valset As String() = Nothing, Optional tempName As String = "")

        ' This call is required by the designer.

        InitializeComponent()
        exampleEle = element
        varGrpName = varGroup
        controlFile = File
        tbControlFile.Text = File
        templateName = tempName
        ' Add any initialization after the InitializeComponent() call.
        'this form needs to get the current naming scheme and work backwards to update the dialog
        impVals = valset

        ' All six parameter combos get the same list of parameter names.
        loadDropDown(lb1, pars)
        loadDropDown(lb2, pars)
        loadDropDown(lb3, pars)
        loadDropDown(lb4, pars)
        loadDropDown(lb5, pars)
        loadDropDown(lb6, pars)

        ' Loads the table before the requested template is selected, so tempName is only applied
        ' when the file or the defaults contain it.
        setvars(False)
        If Not String.IsNullOrWhiteSpace(tempName) Then
            If comboDrop.Items.Contains(tempName) Then
                comboDrop.Text = tempName
            End If
        End If

    End Sub
    Private Sub loadDropDown(cb As ComboBox, p As String())
        cb.Items.Clear()
        ' An empty array has upper bound -1, so the combo is left empty.
        For i = 0 To p.GetUpperBound(0)
            cb.Items.Add(p(i))
        Next
    End Sub

    Public Sub setvars(mode As Boolean)
        ' mode False loads the table and selection, and mode True saves them; getsetForm is called
        ' with the same flag first.
        getsetForm(Me, mode)
        If Not mode Then
            If IO.File.Exists(controlFile) Then
                p = ExcelRead(controlFile)
                If p Is Nothing Then
                    initPArray()
                Else
                    ' A caller-supplied template that is missing from the file can be added as a
                    ' new row, and the table is then marked as changed.
                    If impVals IsNot Nothing Then
                        Dim index1 As Integer
                        Dim index2 As Integer = -1
                        index1 = p.myGetRowIndexOfValue(impVals(0), , index2)
                        If index1.Equals(-1) Then
                            Dim str = "Your Naming file does not have an entry for " + myWrap(impVals(0)) + ". Create it?"
                            If MsgBoxResult.Yes = MsgBox(str, MsgBoxStyle.YesNo) Then
                                p = myInsertRow(p, impVals)
                                updated = True
                            End If
                        Else
                            If Not myEquals(myrowtoSingleArray(p, index1), impVals) Then
                                If MsgBoxResult.Yes = MsgBox("Your Naming file definition does not match the Project naming definition. ", MsgBoxStyle.YesNo) Then
                                    Debug.Print("HI")
                                End If


                            End If

                        End If
                    End If
                    comboDrop.Items.Clear()

                    ' Starts at 1 to skip the header row, so combo index n lists row n + 1.
                    For i As Integer = 1 To p.GetUpperBound(0)
                        comboDrop.Items.Add(p(i, 0))
                    Next
                End If
            Else
                ' No file exists yet, so the table starts from the single default template, and
                ' updated is forced True so that a save creates the file.
                initPArray()
                If impVals IsNot Nothing Then
                    Dim index2 As Integer = -1
                    Dim index1 As Integer = p.myGetRowIndexOfValue(impVals(0), , index2)
                    If index1.Equals(-1) Then
                        Dim str = $"Your Naming file does not have an entry for {myWrap(impVals(0))}. Create it?"
                        If MsgBoxResult.Yes = MsgBox(str, MsgBoxStyle.YesNo) Then
                            p = myInsertRow(p, impVals)
                            updated = True
                        End If
                    End If

                End If
                comboDrop.Items.Clear()

                For i As Integer = 1 To p.GetUpperBound(0)
                    comboDrop.Items.Add(p(i, 0))
                Next
                updated = True
                comboDrop.SelectedItem = "WD"
            End If
        Else
            If updated Then
                ' Writes only if fileOverwrite returns True; otherwise the in-memory table is kept
                ' and the user is told nothing was saved.
                If fileOverwrite(controlFile) Then
                    ExcelWrite(controlFile, p,,,,,, False,, True)
                Else
                    MsgBox("Changes not saved")

                End If

            End If

        End If
        Dim str2 = ""
        If impVals IsNot Nothing Then
            str2 = impVals(0)
        End If
        ' A caller-supplied template name, when present, takes precedence over any stored combo
        ' selection.
        getSetStrVar(varGrpName, comboDrop.SelectedItem, "comboDrop", mode, str2)
        If Not String.IsNullOrWhiteSpace(str2) Then
            comboDrop.Text = str2
        End If
        If mode Then
            Dim s As String = arrayToString(p)
            ' On save, the whole table and the current row are also stored as variables under
            ' "Pars" and "Index".
            getSetStrVar(varGrpName, s, "Pars", mode)
            getSetStrVar(varGrpName, arrayIndex, "Index", mode, "0")

        End If
        If comboDrop.SelectedIndex < 0 Then
            comboDrop.Text = ""
            ' Selecting index 0 raises SelectedIndexChanged, which loads that row; an empty combo
            ' throws and is left unselected.
            Try
                comboDrop.SelectedIndex = 0
            Catch ex As Exception
            End Try
        Else
            arrayIndex = comboDrop.SelectedIndex + 1
            templateName = comboDrop.Text
            ' Handlers are detached while the fields are filled, so that partial loads do not fire
            ' updPreview and write half-filled rows into p.
            handlers(False)
            pArrayToFields(arrayIndex)
        End If
        updPreview()
        handlers(True)
    End Sub
    Function initPArray()
        ' Builds 2 rows × 14 columns: the header, then one template "WD" whose preview is "WD",
        ' the Sheet Number value, "-", and the Sheet Name value.
        Dim q(1, 13) As String
        initArray(q)
        q(0, 0) = "Name"
        q(0, 1) = "Prefix"
        ' i = 2 gives Par2/Suf3, and so on up to i = 12, which gives Par12/Suf13, matching the
        ' even/odd column layout.
        For i As Integer = 2 To 12 Step 2
            q(0, i) = $"Par{i.ToString}"
            q(0, i + 1) = $"Suf{(i + 1).ToString}"
        Next
        comboDrop.Items.Clear()
        comboDrop.Items.Add("WD")
        q(1, 0) = "WD"
        q(1, 1) = "WD"
        q(1, 2) = "Sheet Number"
        q(1, 3) = "-"
        q(1, 4) = "Sheet Name"
        p = q
    End Function
    Private Sub reloadExcel(Optional selVal As String = "")
        Try
            ' Remembered so that the old position can be restored if selVal is not in the reloaded
            ' list.
            Dim i As Integer = comboDrop.SelectedIndex

            Dim q As String(,) = Nothing
            Try
                q = ExcelRead(tbControlFile.Text)
            Catch readEx As Exception
                MsgBox(readEx.Message)
                ' On a failed or empty read, p and the controls are left untouched.
                Exit Sub
            End Try
            If q Is Nothing Then
                MsgBox(tbControlFile.Text + " could not be read.")
                Exit Sub
            End If
            p = q
            handlers(False)
            ' The selection handler is detached as well, because it would otherwise copy the old
            ' fields into row arrayIndex of the newly read table.
            RemoveHandler comboDrop.SelectedIndexChanged, AddressOf comboDrop_SelectedIndexChanged
            ' The table now matches the file, so nothing is pending to save.
            updated = False
            comboDrop.Items.Clear()
            For j As Integer = 1 To p.GetUpperBound(0)
                comboDrop.Items.Add(p(j, 0))
            Next
            comboDrop.Text = ""
            comboDrop.SelectedItem = selVal
            ' A restored selection sets arrayIndex to its row; otherwise arrayIndex is still the old
            ' row number, and pArrayToFields resets it to 1 when the new table is shorter.
            If comboDrop.SelectedIndex >= 0 Then arrayIndex = comboDrop.SelectedIndex + 1
            pArrayToFields(arrayIndex, p)
            updPreview()
            handlers(True)
            AddHandler comboDrop.SelectedIndexChanged, AddressOf comboDrop_SelectedIndexChanged
            If comboDrop.SelectedIndex = -1 Then
                ' Raises SelectedIndexChanged now that handlers are attached; an out-of-range old
                ' index throws and is caught below, leaving no selection.
                comboDrop.SelectedIndex = i
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub cmdControlFile_Click(sender As Object, e As EventArgs) Handles cmdControlFile.Click
        tbControlFile.Text = browseForExcelFile(getFileNameOrPath(tbControlFile.Text),
                        getFileNameOrPath(tbControlFile.Text, True))
        controlFile = tbControlFile.Text
        ' A path that does not exist yet is created by saving the current table to it before
        ' reloading. Setting tbControlFile.Text has already triggered a reload through TextChanged
        ' when the file exists.
        If Not IO.File.Exists(tbControlFile.Text) Then
            updated = True
            setvars(True)
        End If

        reloadExcel()
    End Sub

    Private Sub comboDrop_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboDrop.SelectedIndexChanged
        handlers(False)
        ' The current fields are stored into the old row before arrayIndex moves; doing it after
        ' would copy the old template over the newly selected one.
        fieldsToPArray(arrayIndex)

        arrayIndex = comboDrop.SelectedIndex + 1

        templateName = comboDrop.Text
        pArrayToFields(arrayIndex)
        handlers(True)
        updPreview()
    End Sub
    Private Function setVal(obj As ComboBox, text As String)
        If String.IsNullOrWhiteSpace(text) Then
            obj.Text = ""
        Else
            ' SelectedItem picks a matching list entry, and Text then shows the value even when it
            ' is not in the list.
            obj.SelectedItem = text
            obj.Text = text

        End If
    End Function

    Private Sub pArrayToFields(index As Integer, Optional pLoc As String(,) = Nothing)
        If index < 1 Then
            index = 1
        End If
        If pLoc Is Nothing Then
            pLoc = p
        End If
        ' Out-of-range rows fall back to the first template; for example, index 5 on a table with
        ' upper bound 3 shows row 1.
        If index > pLoc.GetUpperBound(0) Then index = 1
        tbPre.Text = pLoc(index, 1)
        setVal(lb1, pLoc(index, 2))
        tbSuf1.Text = pLoc(index, 3)
        setVal(lb2, pLoc(index, 4))
        tbSuf2.Text = pLoc(index, 5)
        setVal(lb3, pLoc(index, 6))
        tbSuf3.Text = pLoc(index, 7)
        setVal(lb4, pLoc(index, 8))
        tbSuf4.Text = pLoc(index, 9)
        setVal(lb5, pLoc(index, 10))
        tbSuf5.Text = pLoc(index, 11)
        setVal(lb6, pLoc(index, 12))
        tbSuf6.Text = pLoc(index, 13)
        arrayIndex = index
        templateName = comboDrop.Text
        ' From here, impVals tracks the row on display.
        impVals = myrowtoSingleArray(pLoc, index)

    End Sub
    Private Function updPreview() As String
        Dim s1 As String = tbPre.Text
        s1 += getval(lb1.Text)
        s1 += tbSuf1.Text
        s1 += getval(lb2.Text)
        s1 += tbSuf2.Text
        s1 += getval(lb3.Text)
        s1 += tbSuf3.Text
        s1 += getval(lb4.Text)
        s1 += tbSuf4.Text
        s1 += getval(lb5.Text)
        s1 += tbSuf5.Text
        s1 += getval(lb6.Text)
        s1 += tbSuf6.Text
        tbPreview.Text = s1
        ' Every preview refresh also writes the fields into row arrayIndex, so p always holds the
        ' latest edits.
        fieldsToPArray(arrayIndex)
        Return s1
    End Function
    Private Function getval(par As String) As String
        ' A blank entry or "none" (any case) adds nothing to the name.
        If String.IsNullOrWhiteSpace(par) OrElse par.ToLower = "none" Then
            Return ""
        End If
        Dim v As String = GetSetParVal(exampleEle, par, "NotSet", False)
        If Not String.IsNullOrWhiteSpace(v) Then
            Return v
        End If

        ' If the element gives no value, the parameter name is passed through myWrap with a
        ' double-quote character, so the slot still appears in the preview.
        Return par.myWrap("""")

    End Function
    Private Function fieldsToPArray(i As Integer)
        ' Row 0 is the header and is never overwritten; columns 1–13 are filled in the same order
        ' that pArrayToFields reads them.
        If i < 1 Then Return False
        Dim j As Integer = 1
        p(i, j) = tbPre.Text : j += 1
        p(i, j) = lb1.Text : j += 1
        p(i, j) = tbSuf1.Text : j += 1
        p(i, j) = lb2.Text : j += 1
        p(i, j) = tbSuf2.Text : j += 1
        p(i, j) = lb3.Text : j += 1
        p(i, j) = tbSuf3.Text : j += 1
        p(i, j) = lb4.Text : j += 1
        p(i, j) = tbSuf4.Text : j += 1
        p(i, j) = lb5.Text : j += 1
        p(i, j) = tbSuf5.Text : j += 1
        p(i, j) = lb6.Text : j += 1
        p(i, j) = tbSuf6.Text
    End Function

    Private Sub cmdOpen_Click(sender As Object, e As EventArgs) Handles cmdOpen.Click
        If IO.File.Exists(tbControlFile.Text) Then
            ExcelOpen(tbControlFile.Text,, True)
            If MsgBoxResult.Yes = MsgBox("Reload excel file?", MsgBoxStyle.YesNo) Then
                updated = False
                ' The current template name is passed so that it stays selected after the reload.
                reloadExcel(comboDrop.Text)
            End If
        Else
            MsgBox(tbControlFile.Text + " does not exist. Use the export option.")
        End If
    End Sub

    Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdAdd.Click
        Dim ilf As New InputLineForm("Template Name", "New template name")
        If ilf.ShowDialog() <> DialogResult.OK Then Exit Sub
        Dim str As String = ilf.TextBox1.Text
        If String.IsNullOrWhiteSpace(str) Then Exit Sub
        comboDrop.Items.Add(str)
        'don't want to overwrite the selected template before adding the new one
        Dim k As Integer = p.GetUpperBound(0) + 1
        Dim m As Integer = p.GetUpperBound(1)

        Dim v(k, m) As String

        For i As Integer = 0 To k - 1
            For j As Integer = 0 To m
                v(i, j) = p(i, j)
            Next
        Next
        For j As Integer = 0 To m
            ' Because updPreview keeps row arrayIndex in step with the fields, the copy includes
            ' unsaved edits.
            v(k, j) = p(arrayIndex, j)
        Next
        v(k, 0) = str
        p = v
        ' Raises SelectedIndexChanged, which stores the fields into the old row and then shows the
        ' new row; this relies on combo order matching the row order.
        comboDrop.SelectedItem = str
        updated = True

    End Sub

    Private Function cbVal(cb As ComboBox) As String
        Return cb.Text

    End Function

    Private Sub handlers(enable As Boolean)
        ' All thirteen editable controls share one handler; adding twice without removing would
        ' run it twice per change.
        If enable Then
            AddHandler tbPre.TextChanged, AddressOf tbPre_TextChanged
            AddHandler tbSuf1.TextChanged, AddressOf tbPre_TextChanged
            AddHandler tbSuf2.TextChanged, AddressOf tbPre_TextChanged
            AddHandler tbSuf3.TextChanged, AddressOf tbPre_TextChanged
            AddHandler tbSuf4.TextChanged, AddressOf tbPre_TextChanged
            AddHandler tbSuf5.TextChanged, AddressOf tbPre_TextChanged
            AddHandler tbSuf6.TextChanged, AddressOf tbPre_TextChanged
            AddHandler lb1.TextChanged, AddressOf tbPre_TextChanged
            AddHandler lb2.TextChanged, AddressOf tbPre_TextChanged
            AddHandler lb3.TextChanged, AddressOf tbPre_TextChanged
            AddHandler lb4.TextChanged, AddressOf tbPre_TextChanged
            AddHandler lb5.TextChanged, AddressOf tbPre_TextChanged
            AddHandler lb6.TextChanged, AddressOf tbPre_TextChanged
        Else

            RemoveHandler tbPre.TextChanged, AddressOf tbPre_TextChanged
            RemoveHandler tbSuf1.TextChanged, AddressOf tbPre_TextChanged
            RemoveHandler tbSuf2.TextChanged, AddressOf tbPre_TextChanged
            RemoveHandler tbSuf3.TextChanged, AddressOf tbPre_TextChanged
            RemoveHandler tbSuf4.TextChanged, AddressOf tbPre_TextChanged
            RemoveHandler tbSuf5.TextChanged, AddressOf tbPre_TextChanged
            RemoveHandler tbSuf6.TextChanged, AddressOf tbPre_TextChanged
            RemoveHandler lb1.TextChanged, AddressOf tbPre_TextChanged
            RemoveHandler lb2.TextChanged, AddressOf tbPre_TextChanged
            RemoveHandler lb3.TextChanged, AddressOf tbPre_TextChanged
            RemoveHandler lb4.TextChanged, AddressOf tbPre_TextChanged
            RemoveHandler lb5.TextChanged, AddressOf tbPre_TextChanged
            RemoveHandler lb6.TextChanged, AddressOf tbPre_TextChanged

        End If
    End Sub

    Private Sub tbPre_TextChanged(sender As Object, e As EventArgs)
        updPreview()
        ' Any edit marks the table for saving.
        updated = True
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click,
        cmdCancel.Click
        ' OK and Cancel both run the save path, so changes flagged by updated are offered for
        ' writing either way.
        setvars(True)
    End Sub

    Private Sub tbControlFile_TextChanged(sender As Object, e As EventArgs) Handles tbControlFile.DoubleClick
        ' Despite its name, this runs on double-click and passes the path to ArExplorer.
        ArExplorer(tbControlFile.Text)
    End Sub
    Private Sub tbControlFile_TextChanged_1(sender As Object, e As EventArgs) Handles tbControlFile.TextChanged
        ' Only a path that already exists becomes the control file, so partially typed paths do
        ' not trigger reads.
        If IO.File.Exists(tbControlFile.Text) Then
            controlFile = tbControlFile.Text
            reloadExcel()

        End If
    End Sub
End Class
