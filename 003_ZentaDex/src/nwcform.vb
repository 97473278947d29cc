' Loads a clash report saved as HTML into the dgNWC grid and turns selected rows into text
' requests for Revit. main cuts the report after its body's first two tables, builds grid columns
' once from the second header row via getHeaders, and fills one grid row per content row, with
' cell 0 showing a preview of the image file that row names. Every command button packs a prefix
' plus the selected rows' cell text into a '{'/'}' delimited string, stores it in the handler's
' request and raises the external event. The form then stays disabled, except cmdFind, until
' WakeUp runs. setvars reads or writes the form's settings under the "nwcReview" section.
Imports System.IO
Imports Autodesk.Revit.DB

Public Class nwcform
    ''' <summary>
    ''' Form size captured when a resize starts; ResizeEnd applies the difference from these to the
    ''' grid and the cancel button.
    ''' </summary>
    Private w As Integer = 0
    Private h As Integer = 0
    Private m_nwcHandler As nwcRequestHandler
    Private m_nwcExEvent As Autodesk.Revit.UI.ExternalEvent

    'column assignments
    Public Shared cImage, cClashName, cStat, cDist, cGrid, cDesc, cDateFound, cClashPoint As Integer
    ''' <summary>
    ''' Shared, so these indices outlive any one form; the "1" fields take the first occurrence of a
    ''' repeated header and the "2" fields take later ones.
    ''' </summary>
    Public Shared id1, lay1, name1, type1 As Integer
    Public Shared id2, lay2, name2, type2 As Integer
    ''' <summary>
    ''' Only header row 1 (the second parsed header row) is read. Storing i - 1 matches each value's
    ''' position in the '{' separated row text built by dgNWC_CellContentDoubleClick, which starts
    ''' at grid column 1. For example, "Status" in header column 3 gives cStat = 2.
    ''' </summary>
    Public Sub setColumns(ByVal header As String(,))
        For i = 0 To header.GetUpperBound(1)
            Select Case header(1, i)
                Case "Image" : cImage = i - 1
                Case "Clash Name" : cClashName = i - 1
                Case "Status" : cStat = i - 1
                Case "Distance" : cDist = i - 1
                Case "Grid Location" : cGrid = i - 1
                Case "Description" : cDesc = i - 1
                Case "Date Found" : cDateFound = i - 1
                Case "Clash Point" : cClashPoint = i - 1

                ' The second item's column is recognised only because the first field is no longer
                ' zero when the header repeats.
                Case "Item ID" : If id1 = 0 Then id1 = i - 1 Else id2 = i - 1
                Case "Layer" : If lay1 = 0 Then lay1 = i - 1 Else lay2 = i - 1
                Case "Item Name" : If name1 = 0 Then name1 = i - 1 Else name2 = i - 1
                Case "Item Type" : If type1 = 0 Then type1 = i - 1 Else type2 = i - 1

                ' Headers not listed above are only printed to the debug output.
                Case Else : Debug.Print(header(1, i))
            End Select
        Next
    End Sub
    Public Sub New(ByVal exEvent As Autodesk.Revit.UI.ExternalEvent, ByVal handler As nwcRequestHandler)
        InitializeComponent()
        Me.HelpProvider1.HelpNamespace = Command.arHelpFile
        setActiveDoc()
        m_nwcHandler = handler
        m_nwcExEvent = exEvent

        ' Fills the sheet list with "family:type" names of title block symbols.
        For Each t As ElementId In getallTblockFamilies(False)
            Dim tb As FamilySymbol = t.myGetElement(Nothing)
            comboSheets.Items.Add(tb.Family.Name & ":" & tb.Name)
        Next

        'text style list
        Dim colText As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc) _
            .OfClass(GetType(TextNoteType)) _
            .WhereElementIsElementType() _
            .ToElements()

        For Each text As TextNoteType In colText
            comboTextStyle.Items.Add(text.Name)
        Next
        ' TextChanged is attached only after setvars and the first main call, so filling tbFile
        ' during construction does not start a second parse.
        setvars(False)
        main(tbFile.Text)
        AddHandler tbFile.TextChanged, AddressOf tbFile_TextChanged
        Dim gridFilters As New dgAddFiltersNew(dgNWC, Nothing, False, True, 0, False, Nothing, False)
    End Sub
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        ' Dispose of the external event object
        m_nwcExEvent.Dispose()
        m_nwcExEvent = Nothing
        ' Dispose of the request object
        m_nwcHandler = Nothing
        ' Settings are written here with mode True, after the event has been disposed.
        setvars(True)
    End Sub
    ''' <summary>
    ''' mode selects the direction passed to every getSetStrVar/getSetIntVar call. The
    ''' ResizeBegin/ResizeEnd pair around getsetForm turns any size change it makes into the same
    ''' grid and button layout as a manual resize.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)
        nwcform_ResizeBegin(Nothing, Nothing)
        getsetForm(Me, mode, setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)


        getSetStrVar("nwcReview", tbFile.Text, "HtmlFile", mode, "c:\test 1.html", False, Nothing)
        getSetStrVar("nwcReview", comboSheets.Text, "TblockSheet", mode, "", False, Nothing)
        getSetStrVar("nwcReview", comboTextStyle.Text, "TextStyle", mode, "", False, Nothing)
        getSetStrVar("nwcReview", tbScale.Text, "Scale", mode, "50", False, Nothing)

        getSetIntVar("nwcReview", cb3D.Checked, "3dView", mode, True)
        getSetIntVar("nwcReview", cbPlan.Checked, "PlanView", mode, True)
        getSetIntVar("nwcReview", cbNotes.Checked, "AddNote", mode, True)
        getSetIntVar("nwcReview", cbIsolate.Checked, "Isolate", mode, True)
        getSetIntVar("nwcReview", cbIso.Checked, "Iso", mode, True)
        getSetIntVar("nwcReview", cbOverride.Checked, "Override", mode, True)

        nwcform_ResizeEnd(Nothing, Nothing)

    End Sub
    ''' <summary>
    ''' The request text must be stored before Raise, because the handler runs later on Revit's side
    ''' and reads it from nwcRequest.
    ''' </summary>
    Private Sub nwcMakeRequest(ByVal request As String)
        m_nwcHandler.nwcRequest.make(request)
        m_nwcExEvent.Raise()
        DozeOff()
    End Sub
    Private Sub nwcEnableCommands(ByVal status As Boolean)

        ' Enable/disable command section
        For Each button As System.Windows.Forms.Control In Me.Controls
            button.Enabled = status
        Next
        ' cmdFind stays usable while the rest of the form is disabled.
        If Not status Then cmdFind.Enabled = True
    End Sub
    Private Sub DozeOff()
        nwcEnableCommands(False)
    End Sub
    Public Sub WakeUp()
        nwcEnableCommands(True)
    End Sub
    ''' <summary>
    ''' Checks that tbFile.Text exists, then reads the path named by filename.
    ''' </summary>
    Public Sub main(ByVal filename As String)
        If Not File.Exists(tbFile.Text) Then
            MsgBox("File does not exist. Please browse to a Navis Works report file.")
            Exit Sub
        End If
        ' address is used as the folder for the image files named in column 0 of each row.
        Dim address As String = getFileNameOrPath(filename, True, False)
        textFileRead(filename, True)
        Dim temp As String = textFileRead(filename, True)
        ' IndexOf is 0-based and Mid is 1-based, so +7 starts exactly after the 6-character
        ' "<body>". For example, a tag at index 100 gives Mid start 107, which is index 106.
        Dim t1 As String = Mid(temp, temp.IndexOf("<body>") + 7)

        ' Two cuts skip past the first two closing table tags, leaving the table that holds the
        ' clash rows.
        t1 = Mid(t1, t1.IndexOf("</table>") + 8)
        t1 = Mid(t1, t1.IndexOf("</table>") + 8)


        dgNWC.Rows.Clear()

        ' Columns are created only for the first report this form loads; later reports only
        ' replace rows.
        If dgNWC.Columns.Count = 0 Then

            Dim values2() As String = remBlanks(t1.Split(CChar(vbCr))) 'dg
            Dim header2 As String(,) = getHeaders(values2) 'header(row-column)

            setColumns(header2)

            For i = 0 To (header2.GetUpperBound(1))
                If i <> 0 Then
                    Dim Column1 As New DataGridViewTextBoxColumn()
                    Column1.HeaderText = header2(1, i)
                    Column1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    Column1.ReadOnly = True
                    dgNWC.Columns.Add(Column1)
                Else
                    Dim Column1 As New DataGridViewImageColumn()
                    Column1.HeaderText = header2(1, i)
                    Column1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    Column1.ReadOnly = True
                    dgNWC.Columns.Add(Column1)
                End If

            Next
        End If
        Dim strSplitter() As Char
        ReDim strSplitter(0)
        strSplitter(0) = vbCr
        ' Line breaks are removed and a CR is added after each "</td>", so each split entry holds
        ' one cell.
        Dim values() As String = t1.Replace(vbCrLf, "").Replace(vbCr, "").Replace("</td>", "</td>" & vbCr).Split(strSplitter, StringSplitOptions.RemoveEmptyEntries) 'dg
        Dim header As String(,) = getHeaders(values, True) 'header(row-column)

        For y = 0 To (header.GetUpperBound(0))
            Dim row As New DataGridViewRow()
            row.Height = 40
            row.CreateCells(dgNWC)
            row.Cells(0).Value = getFilePreviewIcon(address & "\" & header(y, 0), 64)
            For x = 1 To (header.GetUpperBound(1))
                row.Cells(x).Value = header(y, x)
            Next
            dgNWC.Rows.AddRange(row)
        Next

    End Sub
    ''' <summary>
    ''' A first pass counts header rows, plus header cells and content rows seen from the second
    ''' header row on. dataCount ends as an upper bound, so with 10 header cells it is 9. content
    ''' selects between the header-cell table and the content-row table.
    ''' </summary>
    Public Function getHeaders(ByVal vals() As String, Optional ByVal content As Boolean = False) As String(,)
        Dim headerrowCount As Integer = -1
        Dim dataCount As Integer = -1
        Dim contentRowCount As Integer = 0
        For j = 0 To vals.GetUpperBound(0)
            If vals(j).Contains("headerRow") Then
                headerrowCount += 1
            ElseIf headerrowCount >= 1 Then
                If vals(j).Contains("Header") Then dataCount += 1
                If vals(j).Contains("contentRow") Then contentRowCount += 1
            End If
        Next
        Dim strRet(,) As String

        If Not content Then
            Dim headerRows(headerrowCount, dataCount) As String
            headerrowCount = -1
            For y = 0 To vals.GetUpperBound(0)
                ' A Dim with no initializer inside a loop keeps its value between iterations, so
                ' the cell counter carries on until the next "headerRow" line resets it.
                Dim dataCount2 As Integer
                If vals(y).Contains("headerRow") Then
                    headerrowCount += 1
                    dataCount2 = 0
                End If
                If vals(y).Contains("Header") Then
                    headerRows(headerrowCount, dataCount2) = getVal(vals(y))
                    dataCount2 += 1
                End If
            Next
            strRet = headerRows
        Else
            ' Content rows are one entry wider than the counted header cells. Each "contentRow"
            ' entry and the dataCount entries after it fill one row.
            dataCount += 1
            Dim contentRows(contentRowCount - 1, dataCount) As String
            contentRowCount = 0
            For y = 0 To vals.GetUpperBound(0)
                If vals(y).Contains("contentRow") Then
                    Dim yy = y
                    For x = 0 To dataCount
                        contentRows(contentRowCount, x) = getVal(vals(yy + x))
                    Next
                    contentRowCount += 1
                    ' Together with Next, y advances by dataCount. With dataCount 10, a row read
                    ' from entries 5 to 15 resumes the scan at entry 15.
                    y += dataCount - 1
                End If
            Next
            strRet = contentRows
        End If
        Return strRet


    End Function
    ''' <summary>
    ''' Returns Nothing for text without both '&lt;' and '&gt;'. Otherwise it returns an image src
    ''' value, the text after the colon of an "Element ID" cell, or the text between the first
    ''' '&gt;' and the last '&lt;'.
    ''' </summary>
    Public Function getVal(ByVal s As String) As String
        If s.Contains("<") And s.Contains(">") Then
            'Header rows
            If s.Contains("src=") Then
                Dim temp As Integer = s.IndexOf("src=")
                ' Mid start temp + 6 skips the five characters of src=" so the value runs up to
                ' the next double quote.
                Dim t1 As String = Mid(s, temp + 6)
                Dim t2 As Integer = t1.IndexOf(Chr(34))
                Return Strings.Left(t1, t2).Trim
            ElseIf s.Contains("Element ID") Then
                Dim temp As Integer = s.IndexOf(":")
                Dim t1 As String = Mid(s, temp + 2)
                Dim t2 As Integer = t1.IndexOf("<")

                Return Strings.Left(t1, t2).Trim
            Else

                Dim r1 As Integer = s.IndexOf(">")
                Dim r2 As Integer = s.LastIndexOf("<")
                ' For "<td>ab</td>", r1 = 3 and r2 = 6, so Mid(s, 5, 2) gives "ab".
                Return Mid(s, r1 + 2, r2 - r1 - 1).Trim
            End If
        End If
        Return Nothing
    End Function
#Region "resize"
    Private Sub nwcform_ResizeBegin(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        h = Me.Height
        w = Me.Width
    End Sub
    Private Sub nwcform_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd


        Dim ew = Me.Width - w
        Dim eh = Me.Height - h

        dgNWC.Width = dgNWC.Width + ew

        ' Grid height is recomputed from the form height so it ends 50 pixels above the form's
        ' bottom edge, while its width only grows or shrinks by the width change.
        dgNWC.Height = Me.Height - dgNWC.Location.Y - 50
        cmdCancel.Location = New System.Drawing.Point(cmdCancel.Location.X + ew, cmdCancel.Location.Y)

    End Sub
#End Region
    ''' <summary>
    ''' Has no Handles clause and is called by the command handlers. The request starts with
    ''' headerRow, then for each selected row adds cells from column 1 on, each followed by "{", and
    ''' closes the row with "}". For example, prefix "viewBox{True}" and one row with cells A and B
    ''' gives "viewBox{True}A{B{}" before trimEnd. Nothing is sent when no row is selected.
    ''' </summary>
    Private Sub dgNWC_CellContentDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, Optional ByVal onlyFirst As Boolean = False, Optional headerRow As String = "}")
        Dim sep1 As String = "{"
        Dim sep2 As String = "}"


        If dgNWC.SelectedRows.Count > 0 Then
            For rwCnt = 0 To dgNWC.Rows.Count - 1
                Dim rw As DataGridViewRow = dgNWC.Rows(rwCnt)
                If rw.Selected Then
                    For colCnt = 1 To dgNWC.ColumnCount - 1
                        headerRow &= myValue(rw.Cells(colCnt)) & sep1
                    Next
                    headerRow &= sep2
                    ' With onlyFirst, the loop stops after the first selected row.
                    If onlyFirst Then Exit For
                End If

            Next

            headerRow = trimEnd(headerRow, sep2)
            nwcMakeRequest(headerRow)
        End If
    End Sub

    Private Sub mFind_Click(sender As Object, e As EventArgs) Handles mFind.Click
        ' Sends only the first selected row, after the default "}" prefix.
        dgNWC_CellContentDoubleClick(Nothing, Nothing, True)

    End Sub

    Private Sub mFit_Click(sender As Object, e As EventArgs) Handles mFit.Click
        For Each col As DataGridViewColumn In dgNWC.Columns
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Next
    End Sub

    ''' <summary>
    ''' When tbFile yields no folder and holds no backslash, the dialog opens in Command.arSaveTo.
    ''' Choosing a file sets tbFile.Text, which triggers the reload in tbFile_TextChanged.
    ''' </summary>
    Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) Handles cmdBrowse.Click
        Dim sIn = tbFile.Text
        Dim p As String = getFileNameOrPath(sIn, True, False)
        If p Is Nothing And Not sIn.Contains("\") Then
            p = Command.arSaveTo
        End If

        Dim ofd As New OpenFileDialog()
        ofd.InitialDirectory = p
        ofd.FileName = sIn
        ofd.Filter = "Html Files (*.html)|*.html|All files (*.*)|*.*"
        If ofd.ShowDialog() = DialogResult.OK Then tbFile.Text = ofd.FileName
    End Sub

    Private Sub tbFile_TextChanged(sender As Object, e As EventArgs)
        ' Paths that do not exist yet are ignored, so typing a partial path does nothing. A
        ' complete path saves the settings and then reloads the grid.
        If Not File.Exists(tbFile.Text) Then Exit Sub
        setvars(True)
        main(tbFile.Text)

    End Sub

    Private Sub cmdGrow_Click(sender As Object, e As EventArgs) Handles cmdGrow.Click
        nwcMakeRequest("Grow")
    End Sub

    Private Sub cmdShrink_Click(sender As Object, e As EventArgs) Handles cmdShrink.Click
        nwcMakeRequest("Shrink")
    End Sub
    Private Sub cmdDBL_Click(sender As Object, e As EventArgs) Handles dgNWC.CellContentDoubleClick
        ' Boolean values concatenate as "True" or "False".
        dgNWC_CellContentDoubleClick(Nothing, Nothing, False, "viewBox{" & cbIso.Checked & "}")
    End Sub
    Private Sub cmdViews_Click(sender As Object, e As EventArgs) Handles cmdViews.Click
        ' Fields after the prefix are sheet, 3D, plan, notes, scale, cbIsolate, override and text
        ' style. cmdFind sends the same order under "viewGen", with cbIso in the sixth field.
        dgNWC_CellContentDoubleClick(Nothing, Nothing, False, "viewFind{" & comboSheets.Text & "{" & cb3D.Checked & "{" & cbPlan.Checked & "{" & cbNotes.Checked & "{" & tbScale.Text & "{" & cbIsolate.Checked & "{" & cbOverride.Checked & "{" & comboTextStyle.Text & "}")
    End Sub

    Private Sub cbSheets_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboSheets.SelectedIndexChanged

    End Sub

    Private Sub cmdFind_Click(sender As Object, e As EventArgs) Handles cmdFind.Click
        dgNWC_CellContentDoubleClick(Nothing, Nothing, False, "viewGen{" & comboSheets.Text & "{" & cb3D.Checked & "{" & cbPlan.Checked & "{" & cbNotes.Checked & "{" & tbScale.Text & "{" & cbIso.Checked & "{" & cbOverride.Checked & "{" & comboTextStyle.Text & "}")
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub tbFile_MouseDoubleClick(sender As Object, e As EventArgs) Handles tbFile.MouseDoubleClick
        ArExplorerSelFile(tbFile.Text, 0)
    End Sub
End Class
