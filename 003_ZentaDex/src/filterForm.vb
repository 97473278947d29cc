' Lets the user build a filter expression over a set of parameter names, either through four
' chained simple rows (parameter, condition, value, joined by And/Or) or by free editing of a text
' expression with insertion buttons. The constructor picks which of the two tab pages to keep from
' whether the incoming filter has parentheses. The pages are swapped later by removing one and
' re-adding the saved TabPage reference of the other. Expressions take the form
' Param\condition\"value" joined by & or |: preview builds that string from the simple rows,
' stuffSimpleFilterPanel parses it back, and decodeCondition maps either operator form to the
' combo's "Label,symbol" item. On OK the showing page's expression lands in the shared pubFilter.
Imports ZentaDex.selectionUtils
Imports ZentaDex.stdUtils

Public Class filterForm
    Public Shared pubParsUsed As New List(Of parFormat)
    Public Shared pubParsSorting As sortVals()
    Public Shared pubItemiseall As Boolean = True
    ''' <summary>
    ''' Result of the form, set by cmdOK_Click from whichever page is showing; being shared, it
    ''' outlives the form instance.
    ''' </summary>
    Public Shared pubFilter As String
    Public Shared pubRevisioning As Boolean
    Public Shared pubGrandTotals As Boolean
    Public Shared pubGrandTotalText As String
    Private staticCnt As Integer = 1
    Private curTotPar As parFormat = Nothing
    ''' <summary>
    ''' Passes the form to formControls.getsetForm with the given mode and the locationOnly option;
    ''' the constructor calls it with False and the Closed handler with True.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.locationOnly, False, False, False, "", False, Nothing)
    End Sub

    ''' <summary>
    ''' Shared array of 13 colours, indexes 0 to 12.
    ''' </summary>
    Public Shared cols(12) As Color
    ''' <summary>
    ''' Whether "(Pick)" is offered; copied from the constructor argument and read by loadcomboBox
    ''' and loadlistBox. Being shared, the value from the most recently constructed form is what
    ''' every instance sees.
    ''' </summary>
    Public Shared pubAddPick As Boolean = False

    ''' <summary>
    ''' Allpars becomes the parameter list used by every later reload, and filter is the starting
    ''' expression that decides which page survives. filter must not be Nothing, since Contains is
    ''' called on it.
    ''' </summary>
    Sub New(Allpars As String(), filter As String, Optional addPick As Boolean = False)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        setvars(False)
        pubAddPick = addPick
        TabControl1.SelectTab(0)
        allTabs = TabControl1.TabPages

        ' A filter counts as complex only when it holds "(" and is not exactly "(Pick)"; e.g.
        ' Height\>\"5" stays simple while (Height\>\"5") goes to the text page.
        Dim complexfilter As Boolean = False
        If filter.Contains("(") Then
            If filter = "(Pick)" Then
            Else
                complexfilter = True
            End If

        End If
        mAllpars = Allpars
        Utils.listBoxStuffer(Allpars, lbFilPars, False, vbCrLf, ",", False)
        ' Only the first combo gets (Pick) here; the reload in the tab handler adds it to all four
        ' combos when pubAddPick is set.
        Utils.comboBoxStuffer(Allpars, comboFilA1, False, pubAddPick)
        Utils.comboBoxStuffer(Allpars, comboFilA2, False, False)
        Utils.comboBoxStuffer(Allpars, comboFilA3, False, False)
        Utils.comboBoxStuffer(Allpars, comboFilA4, False, False)

        ' Every page other than the two filter pages is dropped. The filter pages are remembered
        ' in tpfc and tpF even when removed, so cmdFilterSimple_Click can add them back later.
        For Each t As TabPage In TabControl1.TabPages
            Dim tname As String = t.Name.ToLower
            ' The complex page is matched with Contains but the simple page with Equals, so a name
            ' that merely contains tabfiltercomplex still takes this branch.
            If tname.Contains("tabfiltercomplex") Then
                tpfc = t
                If Not complexfilter Then
                    TabControl1.TabPages.Remove(t)
                    ' The simple page is kept, so the incoming filter is parsed into its four
                    ' rows.
                    stuffSimpleFilterPanel(filter)
                End If
            ElseIf tname.Equals("tabfilter") Then
                tpF = t
                If complexfilter Then
                    TabControl1.TabPages.Remove(t)
                    ' A complex filter goes straight into the text box unparsed.
                    tbFilterText.Text = filter
                End If
            Else
                TabControl1.TabPages.Remove(t)
            End If

        Next


    End Sub
#Region "handlers"

    Private Sub TabControl1_TabIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        ' Only the simple page at index 0 needs its lists rebuilt; the complex page gets the full
        ' parameter list back.
        Dim ind As Integer = TabControl1.SelectedIndex
        Select Case ind
            Case 0
                ' Because pages are swapped rather than hidden, index 0 can be either page; the
                ' name check tells which one is showing.
                If TabControl1.SelectedTab IsNot Nothing AndAlso TabControl1.SelectedTab.Name.ToLower.Equals("tabfiltercomplex") Then
                    Utils.listBoxStuffer(mAllpars, lbFilPars, False, vbCrLf, ",", False)
                    Exit Sub
                End If
                ' Reloading keeps each combo's current choice where it is still in the list, then
                ' the panel enables are recomputed from the restored texts.
                loadcomboBox(comboFilA1)
                loadcomboBox(comboFilA2)
                loadcomboBox(comboFilA3)
                loadcomboBox(comboFilA4)
                initFilAPans()
                loadlistBox(lbFilPars)
        End Select
    End Sub
    ''' <summary>
    ''' Rebuilds a combo from mAllpars: "(none)" first, "(Pick)" when pubAddPick is set, then each
    ''' parameter whose name does not contain "Static" (a case-sensitive substring test). The
    ''' previous text is restored if it is still an item, and a blank previous text becomes
    ''' "(none)".
    ''' </summary>
    Private Sub loadcomboBox(cb As ComboBox)
        Dim selpar As String = cb.Text
        cb.Items.Clear()
        cb.Items.Add("(none)")
        If pubAddPick Then cb.Items.Add("(Pick)")
        For Each par As String In mAllpars
            If Not par.Contains("Static") Then cb.Items.Add(par)
        Next
        If cb.Items.Contains(selpar) Then cb.Text = selpar
        If String.IsNullOrWhiteSpace(selpar) Then cb.Text = "(none)"
    End Sub
    ''' <summary>
    ''' Same rebuild as loadcomboBox, applied to a list box, where setting Text selects the matching
    ''' item.
    ''' </summary>
    Private Sub loadlistBox(lb As ListBox, Optional str() As String = Nothing)
        Dim selpar As String = lb.Text
        lb.Items.Clear()
        lb.Items.Add("(none)")
        If pubAddPick Then lb.Items.Add("(Pick)")
        For Each par As String In mAllpars
            If Not par.Contains("Static") Then lb.Items.Add(par)
        Next
        If lb.Items.Contains(selpar) Then lb.Text = selpar
        If String.IsNullOrWhiteSpace(selpar) Then lb.Text = "(none)"
    End Sub

    ''' <summary>
    ''' Shifts the selected block of items one place by moving the neighbouring item across it.
    ''' Needs at least one selected item, since inds(0) is read unconditionally. Down: with A B C D
    ''' and B,C selected, target is 3, D is removed and inserted at 1, giving A D B C. Up: target is
    ''' 0, A is removed and reinserted at the old highest selected index 2, giving B C A D. At
    ''' either end of the list nothing moves.
    ''' </summary>
    Private Function moveListBoxItem(lb As ListBox, Optional ByVal moveUp As Boolean = False)
        Dim inds As ListBox.SelectedIndexCollection = lb.SelectedIndices
        Dim maxIndex As Integer = lb.Items.Count - 1
        Dim minIndex As Integer = inds(0)
        Dim maxIndexSelected As Integer = inds(inds.Count - 1)
        Dim minIndexSelected As Integer = minIndex
        Dim targetIndex As Integer
        If moveUp = False Then
            targetIndex = maxIndexSelected + 1
            minIndexSelected = minIndex
            If targetIndex <= maxIndex And minIndexSelected >= 0 Then
                Dim its As String = lb.Items(targetIndex)
                lb.Items.Remove(lb.Items(targetIndex))
                lb.Items.Insert(minIndexSelected, its)
            End If

        Else
            minIndexSelected = maxIndexSelected
            targetIndex = minIndex - 1
            If targetIndex >= 0 And minIndexSelected <= maxIndex Then
                Dim ita As String = lb.Items(targetIndex)
                lb.Items.Remove(lb.Items(targetIndex))
                lb.Items.Insert(minIndexSelected, ita)
            End If

        End If

    End Function
    ''' <summary>
    ''' Rebuilds the preview expression on any edit in the four rows. Rows nest: row 2 is read only
    ''' when row 1 names a parameter, row 3 only when row 2 does, and so on, so the first empty row
    ''' ends the expression.
    ''' </summary>
    Private Sub preview() Handles tbFilAtext4.TextChanged, comboFilACond4.TextChanged, rbFilA4And.CheckedChanged, comboFilA4.TextChanged,
            tbFilAtext3.TextChanged, comboFilACond3.TextChanged, rbFilA3And.CheckedChanged, comboFilA3.TextChanged,
            tbFilAtext2.TextChanged, comboFilACond2.TextChanged, rbFilA2And.CheckedChanged, comboFilA2.TextChanged,
            tbFilAtext1.TextChanged, comboFilACond1.TextChanged, comboFilA1.TextChanged
        Dim tfilter As String = ""
        ' Condition items are "Label,symbol" pairs and the label part is written, e.g. "Greater
        ' Than,>" yields "Greater Than"; decodeCondition accepts either form when parsing back.
        Dim cond As String() = comboFilACond1.Text.Split(",")
        If comboFilA1.Text <> "(none)" And comboFilA1.Text <> "(Pick)" And Not String.IsNullOrWhiteSpace(comboFilA1.Text) Then
            ' Quotes typed into the value are dropped and the value is wrapped in quotes. Example:
            ' Height, Greater Than, 45, then Or, Depth, Equals, 90 gives Height\Greater
            ' Than\"45"|Depth\Equals\"90".
            tfilter = tfilter & comboFilA1.Text & "\" & cond(0) & "\" & Chr(34) & tbFilAtext1.Text.Replace(Chr(34), "") & Chr(34)
            panFilA2.Enabled = True
            ' The joiner belongs to the row being appended: that row's own Or button chooses |
            ' instead of &.
            Dim andor As String = "&"
            If rbFilA2Or.Checked Then andor = "|"
            If panFilA2.Enabled And comboFilA2.Text <> "(none)" And Not String.IsNullOrWhiteSpace(comboFilA2.Text) Then
                cond = comboFilACond2.Text.Split(",")
                tfilter = tfilter & andor & comboFilA2.Text & "\" & cond(0) & "\" & Chr(34) & tbFilAtext2.Text.Replace(Chr(34), "") & Chr(34)
                panFilA3.Enabled = True
                andor = "&"
                If rbFilA3Or.Checked Then andor = "|"
                If panFilA3.Enabled And comboFilA3.Text <> "(none)" And Not String.IsNullOrWhiteSpace(comboFilA3.Text) Then
                    cond = comboFilACond3.Text.Split(",")
                    tfilter = tfilter & andor & comboFilA3.Text & "\" & cond(0) & "\" & Chr(34) & tbFilAtext3.Text.Replace(Chr(34), "") & Chr(34)
                    panFilA4.Enabled = True
                    andor = "&"
                    If rbFilA4Or.Checked Then andor = "|"
                    If panFilA4.Enabled And comboFilA4.Text <> "(none)" And Not String.IsNullOrWhiteSpace(comboFilA4.Text) Then
                        cond = comboFilACond4.Text.Split(",")
                        tfilter = tfilter & andor & comboFilA4.Text & "\" & cond(0) & "\" & Chr(34) & tbFilAtext4.Text.Replace(Chr(34), "") & Chr(34)
                    End If
                End If

            End If
        ElseIf comboFilA1.Text = "(Pick)" Then
            ' (Pick) in row 1 makes it the entire filter, and the other rows are ignored.
            tfilter = "(Pick)"
        End If
        tbFilApreview.Text = tfilter
        ' Enable states are refreshed after each edit so the next row opens as soon as the current
        ' one names a parameter.
        initfilA1()
        initFilAPans()
    End Sub
    Private Sub comboFilA1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboFilA1.SelectedIndexChanged
        initfilA1()
        initFilAPans()

    End Sub
    Private Sub comboFilA2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboFilA2.SelectedIndexChanged
        initfilA2()
        initFilAPans()
    End Sub
    Private Sub comboFilA3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboFilA3.SelectedIndexChanged
        initfilA3()
        initFilAPans()
    End Sub
    Private Sub comboFilA4_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboFilA4.SelectedIndexChanged
        initfilA4()
        initFilAPans()
    End Sub

    ''' <summary>
    ''' Opens each later row only when the one before it names a real parameter. Rows 3 and 4 also
    ''' require the previous combo to be enabled, so a disabled row cannot open the next one.
    ''' </summary>
    Private Sub initFilAPans()
        If String.IsNullOrWhiteSpace(comboFilA1.Text) Or comboFilA1.Text = "(none)" Or comboFilA1.Text = "(Pick)" Then
            panFilA2.Enabled = False
        Else
            panFilA2.Enabled = True
        End If
        If String.IsNullOrWhiteSpace(comboFilA2.Text) Or comboFilA2.Text = "(none)" Or comboFilA2.Enabled = False Then
            panFilA3.Enabled = False
        Else
            panFilA3.Enabled = True
        End If
        If String.IsNullOrWhiteSpace(comboFilA3.Text) Or comboFilA3.Text = "(none)" Or comboFilA3.Enabled = False Then
            panFilA4.Enabled = False
        Else
            panFilA4.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Row 1's condition and value are usable only for a real parameter; (Pick) needs neither.
    ''' </summary>
    Private Sub initfilA1()
        Dim filtext As String = comboFilA1.Text
        Dim En As Boolean
        If String.IsNullOrWhiteSpace(filtext) Or filtext = "(none)" Or filtext = "(Pick)" Then
            En = False
        Else
            En = True
        End If
        comboFilACond1.Enabled = En
        tbFilAtext1.Enabled = En
        initFilAPans()
    End Sub
    ''' <summary>
    ''' Same rule as initfilA1 for row 2, where (Pick) gets no special treatment.
    ''' </summary>
    Private Sub initfilA2()
        Dim filtext As String = comboFilA2.Text
        Dim En As Boolean
        If String.IsNullOrWhiteSpace(filtext) Or filtext = "(none)" Then
            En = False
        Else
            En = True
        End If
        comboFilACond2.Enabled = En
        tbFilAtext2.Enabled = En
        initFilAPans()

    End Sub
    Private Sub initfilA3()
        Dim filtext As String = comboFilA3.Text
        Dim En As Boolean
        If String.IsNullOrWhiteSpace(filtext) Or filtext = "(none)" Then
            En = False
        Else
            En = True
        End If
        comboFilACond3.Enabled = En
        tbFilAtext3.Enabled = En
        initFilAPans()
    End Sub
    Private Sub initfilA4()
        Dim filtext As String = comboFilA4.Text
        Dim En As Boolean
        If String.IsNullOrWhiteSpace(filtext) Or filtext = "(none)" Then
            En = False
        Else
            En = True
        End If
        comboFilACond4.Enabled = En
        tbFilAtext4.Enabled = En
        initFilAPans()
    End Sub

    ''' <summary>
    ''' Handles both page-switch buttons and tells them apart by sender.ToString, which for a
    ''' WinForms Button includes its caption, so changing the Complex Filter button's text changes
    ''' which branch runs.
    ''' </summary>
    Private Sub cmdFilterSimple_Click(sender As Object, e As EventArgs) Handles cmdFilterComplex.Click, cmdFilterSimple.Click
        Dim mLine As String = ""

        If sender.ToString.Contains("Complex Filter") Then
            'go to complex filter
            mLine = tbFilApreview.Text
            ' The simple page is swapped out and the saved complex page added in its place, so the
            ' complex page becomes index 0.
            For Each t As TabPage In TabControl1.TabPages
                If t.Name.ToLower.Equals("tabfilter") Then
                    TabControl1.TabPages.Remove(t)
                    TabControl1.TabPages.Add(tpfc)
                    Exit For
                End If
            Next
            If String.IsNullOrWhiteSpace(mLine) Then
                ' With no simple rows filled, the text box is seeded with a sample expression.
                tbFilterText.Text = "Height\<\45&Depth\equals\90|Angle\contains\20"
            Else
                tbFilterText.Text = mLine
            End If


        Else
            'go to simple filter
            mLine = tbFilterText.Text
            If mLine <> "(Pick)" Then
                ' Parentheses cannot be shown in the rows; on Yes they are stripped, which can
                ' change how & and | group the terms.
                If mLine.Contains("(") Or mLine.Contains(")") Then
                    If MsgBoxResult.Yes <> MsgBox("Unable to convert complex filter to simple filter. Continue?", MsgBoxStyle.YesNo) Then
                        Exit Sub
                    Else
                        mLine = mLine.Replace("(", "").Replace(")", "")
                    End If

                End If
            End If
            For Each t As TabPage In TabControl1.TabPages
                If t.Name.ToLower.Equals("tabfiltercomplex") Then
                    TabControl1.TabPages.Remove(t)
                    TabControl1.TabPages.Add(tpF)
                End If
            Next
            ' The simple page is re-added before parsing so the rows are filled on the page now
            ' showing.
            stuffSimpleFilterPanel(mLine)

        End If
        TabControl1.SelectTab(0)
    End Sub

    ''' <summary>
    ''' Parses an expression into the four simple rows after resetting them. Segments are the pieces
    ''' between (, ), &amp; and |; each must hold at least parameter, condition and value separated
    ''' by backslashes, otherwise a message is shown and the rows stay cleared.
    ''' </summary>
    Private Function stuffSimpleFilterPanel(ByVal multi As String)
        clearSimpleRows()
        If Not String.IsNullOrWhiteSpace(multi) Then
            Dim chars As Char() = {"(", ")", "&", "|"}
            Dim complexfilter As Boolean = False
            For i As Integer = 0 To chars.GetUpperBound(0)
                If multi.Contains(chars(i)) Then
                    complexfilter = True
                    Exit For
                End If
            Next

            If multi = "(Pick)" Then
                complexfilter = False
                comboFilA1.Text = multi
            Else
                For Each seg As String In multi.Split(chars)
                    ' e.g. Height\>\5 splits into 3 parts and passes, while Height>5 gives 1 part
                    ' and stops the parse.
                    If seg.Split("\").Length < 3 Then
                        MsgBox("Unable to convert complex filter to simple filter.")
                        Exit Function
                    End If
                Next
                If Not complexfilter Then
                    Dim tstrings As String() = multi.Split("\")
                    comboFilA1.Text = tstrings(0)
                    ' Doubled quotes in the value collapse to one. Surrounding quotes stay in the
                    ' text box, and preview strips them again when it rebuilds the expression.
                    tbFilAtext1.Text = tstrings(2).Replace(Chr(34) & Chr(34), Chr(34))
                    comboFilACond1.Text = decodeCondition(tstrings(1))
                End If


                ' Only the first four segments are read; any further ones are dropped.
                Dim strings As String() = multi.Split(chars)
                If strings.GetUpperBound(0) > -1 Then
                    Dim linestrings As String() = strings(0).Split("\")
                    comboFilA1.Text = linestrings(0)
                    tbFilAtext1.Text = linestrings(2).Replace(Chr(34) & Chr(34), Chr(34))
                    comboFilACond1.Text = decodeCondition(linestrings(1))
                End If
                If strings.GetUpperBound(0) > 0 Then

                    ' The joiner sits right after the earlier segments: its index is their summed
                    ' lengths plus one per joiner already passed. For A\=\1|B\>\2&C\<\3, multi(5)
                    ' is | so row 2 becomes Or, and multi(5+5+1) = multi(11) is & so row 3 keeps
                    ' the And set by clearSimpleRows.
                    If multi(strings(0).Length) = "|" Then
                        rbFilA2Or.Checked = True
                    End If
                    Dim linestrings As String() = strings(1).Split("\")
                    comboFilA2.Text = linestrings(0)
                    tbFilAtext2.Text = linestrings(2).Replace(Chr(34) & Chr(34), Chr(34))
                    comboFilACond2.Text = decodeCondition(linestrings(1))
                End If

                If strings.GetUpperBound(0) > 1 Then
                    If multi(strings(0).Length + strings(1).Length + 1) = "|" Then
                        rbFilA3Or.Checked = True
                    End If
                    Dim linestrings As String() = strings(2).Split("\")
                    comboFilA3.Text = linestrings(0)
                    tbFilAtext3.Text = linestrings(2).Replace(Chr(34) & Chr(34), Chr(34))
                    comboFilACond3.Text = decodeCondition(linestrings(1))
                End If

                If strings.GetUpperBound(0) > 2 Then
                    If multi(strings(0).Length + strings(1).Length + strings(2).Length + 2) = "|" Then
                        rbFilA4Or.Checked = True
                    End If
                    Dim linestrings As String() = strings(3).Split("\")
                    comboFilA4.Text = linestrings(0)
                    tbFilAtext4.Text = linestrings(2).Replace(Chr(34) & Chr(34), Chr(34))
                    comboFilACond4.Text = decodeCondition(linestrings(1))
                End If
            End If

        End If
    End Function
    ''' <summary>
    ''' Resets every row to (none) and every joiner to And, so stuffSimpleFilterPanel only has to
    ''' set Or where it finds |.
    ''' </summary>
    Private Sub clearSimpleRows()
        For Each cb As ComboBox In {comboFilA1, comboFilA2, comboFilA3, comboFilA4}
            cb.Text = "(none)"
        Next
        rbFilA2And.Checked = True
        rbFilA3And.Checked = True
        rbFilA4And.Checked = True
    End Sub
#End Region

    ''' <summary>
    ''' Maps a condition given as a word or a symbol, matched on the lowercased rule, to the
    ''' "Label,symbol" text used by the condition combos. Example: "&gt;" or "greater than" both
    ''' give "Greater Than,&gt;". An unrecognised rule shows a message and returns Nothing.
    ''' </summary>
    Public Shared Function decodeCondition(ByVal rule As String) As String
        Dim ruleA As String
        Select Case rule.ToLower
            Case "equals", "=", "=="
                ruleA = "Equals,="
            Case "does not equal", "!=", "<>"
                ruleA = "Does Not Equal,!="
            Case "greater than", ">"
                ruleA = "Greater Than,>"
            Case "greater than or equal", ">="
                ruleA = "Greater than or Equal,>="
            Case "less than", "<"
                ruleA = "Less Than,<"
            Case "less than or equal", "<="
                ruleA = "Less Than or Equal,<="
            Case "contains", "*"
                ruleA = "Contains,*"
            Case "contains exact", "*E", "*e"
                ruleA = "Contains Exact,*E"
            Case "does not contain", "!*"
                ruleA = "Does Not Contain,!*"
            Case "does not contain exact", "!*E", "!*e"
                ruleA = "Does not Contain Exact,!*E"
            Case "begins with", "^"
                ruleA = "Begins With,^"
            Case "begins with exact", "^E", "^e"
                ruleA = "Begins With Exact,^E"
            Case "ends with", "$"
                ruleA = "Ends With,$"
            Case "ends with exact", "$E", "$e"
                ruleA = "Ends with exact,$E"
            Case "does not begin with", "!^"
                ruleA = "Does not begin With,!^"
            Case "does not begin with exact", "!^E", "!^e"
                ruleA = "Does not begin with Exact,!^E"
            Case "does not end with", "!$"
                ruleA = "Does not end with,!$"
            Case "does not end with exact", "!$E", "!$e"
                ruleA = "Does not end with exact,!$E"
            Case Else
                MsgBox("Unknown comparison operator.")
                Return Nothing
        End Select

        Return ruleA
    End Function
    ''' <summary>
    ''' Inserts str into tbFilterText at filtextpos, replacing any current selection, then puts the
    ''' caret after the inserted text and returns focus to the box. Example: "Height" with the caret
    ''' at 6 and str "\&gt;\" gives "Height\&gt;\" with the caret at 9. With a selection, the
    ''' selected length is removed starting at filtextpos, which assumes filtextpos equals the
    ''' selection start.
    ''' </summary>
    Private Function addtext(ByVal str As String)
        Dim otext As String = tbFilterText.Text
        Dim stext As String = tbFilterText.SelectedText

        Dim ntext As String = ""

        If stext = "" Then
            If otext = "" Then
                ntext = str
                filtextpos = str.Length
            Else
                ntext = otext.Insert(filtextpos, str)
                filtextpos += str.Length
            End If
        Else

            If stext.Length > 0 Then
                ntext = otext.Remove(filtextpos, stext.Length)
            End If
            ntext = ntext.Insert(filtextpos, str)
            filtextpos += str.Length

        End If
        ' Assigning Text raises TextChanged, whose handler overwrites filtextpos from
        ' SelectionStart, so the position is saved and restored around the assignment.
        Dim p As Integer = filtextpos
        tbFilterText.Text = ntext
        filtextpos = p
        tbFilterText.Select(filtextpos, 0)
        tbFilterText.SelectionStart = filtextpos

        tbFilterText.Focus()
    End Function
    ''' <summary>
    ''' Insertion point for addtext, refreshed by the click, drag-over and text-changed handlers on
    ''' tbFilterText.
    ''' </summary>
    Private filtextpos As Integer

    Private Sub tbFilterText_Click(sender As Object, e As EventArgs) Handles tbFilterText.DragOver, tbFilterText.Click
        filtextpos = tbFilterText.SelectionStart
    End Sub

    Private Sub lbFilPars_Click(sender As Object, e As EventArgs) Handles lbFilPars.Click
        tbFilterText.Focus()
    End Sub

    Private Sub tbFilterText_TextChanged(sender As Object, e As EventArgs) Handles tbFilterText.TextChanged

        filtextpos = tbFilterText.SelectionStart
    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Inserts a single double-quote character.
        Const quote As Char = Chr(34)
        addtext(quote)
    End Sub

    Private Sub cmdLeft_Click(sender As Object, e As EventArgs) Handles cmdFilLeft.Click
        addtext("(")
    End Sub

    Private Sub cmdRight_Click(sender As Object, e As EventArgs) Handles cmdFilRight.Click
        addtext(")")
    End Sub

    Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdFilAdd.Click
        If lbFilPars.SelectedItems.Count > 0 Then
            addtext(lbFilPars.SelectedItem)
        Else
            MsgBox("Select a parameter first.")
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking a parameter inserts its name, as the Add button does but without the
    ''' selection check.
    ''' </summary>
    Private Sub lbFilPars_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lbFilPars.DoubleClick
        addtext(lbFilPars.SelectedItem)
    End Sub

    Private Sub cmdFilAND_Click(sender As Object, e As EventArgs) Handles cmdFilAND.Click
        addtext("&")
    End Sub

    Private Sub cmdFilOR_Click(sender As Object, e As EventArgs) Handles cmdFilOR.Click
        addtext("|")
    End Sub

    Private Sub cmdFilPlus_Click(sender As Object, e As EventArgs) Handles cmdFilPlus.Click
        addtext("+")
    End Sub

    Private Sub cmdFilMinus_Click(sender As Object, e As EventArgs) Handles cmdFilMinus.Click
        addtext("-")
    End Sub

    Private Sub cmdFilTimes_Click(sender As Object, e As EventArgs) Handles cmdFileTimes.Click
        addtext("*")
    End Sub

    Private Sub cmdFilDivide_Click(sender As Object, e As EventArgs) Handles cmdFilDivide.Click
        addtext("/")
    End Sub

    ''' <summary>
    ''' Condition items are "Label,symbol"; the symbol part is inserted between backslashes, e.g.
    ''' "Greater Than,&gt;" inserts \&gt;\.
    ''' </summary>
    Private Sub cmdFilCondition_Click(sender As Object, e As EventArgs) Handles cmdFilCondition.Click
        If lbFilCondition.SelectedItems.Count > 0 Then
            Dim strgs As String() = lbFilCondition.SelectedItem.ToString.Split(",")
            addtext("\" & strgs(1) & "\")
        Else
            MsgBox("Select a Condition item first.")
        End If
    End Sub

    Private Sub cmdFilCondition_DoubleClick(sender As Object, e As EventArgs) Handles lbFilCondition.DoubleClick
        Dim strgs As String() = lbFilCondition.SelectedItem.ToString.Split(",")
        addtext("\" & strgs(1) & "\")

    End Sub

    ''' <summary>
    ''' Selects every item in whichever list box opened the context menu, found through the menu
    ''' item's owner strip and its SourceControl. With a single-select list box only the last item
    ''' stays selected.
    ''' </summary>
    Private Sub cmsAll(sender As Object, e As EventArgs) Handles cmsSelAll.Click
        Dim tsmi As ToolStripItem = TryCast(sender, ToolStripItem)

        If tsmi IsNot Nothing Then

            Dim cms As ContextMenuStrip = TryCast(tsmi.Owner, ContextMenuStrip)

            If cms IsNot Nothing Then
                Dim lb As ListBox = cms.SourceControl
                For par As Integer = 0 To lb.Items.Count - 1
                    lb.SetSelected(par, True)
                Next

            End If

        End If
    End Sub

    ''' <summary>
    ''' Clears the selection in the list box that opened the context menu, found the same way as in
    ''' cmsAll.
    ''' </summary>
    Private Sub cmsNone_Click(sender As Object, e As EventArgs) Handles cmsNone.Click
        Dim tsmi As ToolStripItem = TryCast(sender, ToolStripItem)

        If tsmi IsNot Nothing Then

            Dim cms As ContextMenuStrip = TryCast(tsmi.Owner, ContextMenuStrip)

            If cms IsNot Nothing Then
                Dim lb As ListBox = cms.SourceControl
                lb.SelectedItems.Clear()
            End If
        End If
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        ' Whichever page is at index 0 is the one showing, since the other has been removed. The
        ' name comparison is case-sensitive against "tabFilter".
        If TabControl1.TabPages(0).Name = "tabFilter" Then
            pubFilter = tbFilApreview.Text
        Else
            pubFilter = tbFilterText.Text
        End If

    End Sub
    ''' <summary>
    ''' Default parameter list, replaced by the constructor's Allpars and used by every combo and
    ''' list reload.
    ''' </summary>
    Private mAllpars As String() = {"Height", "Width", "Depth", "Static", "Description", "Count"}
    ''' <summary>
    ''' Saved page references, so a removed page can be re-added when switching modes.
    ''' </summary>
    Private tpF As TabPage
    Private tpfc As TabPage
    Private allTabs As TabControl.TabPageCollection
    Private Sub filterForm_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        setvars(True)
    End Sub
End Class
