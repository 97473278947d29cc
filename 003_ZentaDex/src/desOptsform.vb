' Lists the views that show Revit design options, and sends requests to colour those options with
' graphic overrides or to remove the overrides. The Overrides grid holds one row per design
' option: name, colour text, line weight and fill pattern name. regenOvers fills that grid from
' generated colour ramps, and simpleStringToOgs turns its rows back into OverrideGraphicSettings.
' The buttons build a text command and hand it to desoptsRequestHandler through an ExternalEvent;
' the command holds a line of flags, then the Views rows, then the Overrides rows, with '}'
' between rows and '{' between fields. Raising the event disables the form's controls until WakeUp
' runs. The constructor subscribes to ViewActivated and OnFormClosed removes it, and while
' subscribed the active view's row stays selected.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.ExternalService
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Public Class desOptsForm
    Dim myOverrides As String
    ''' <summary>
    ''' Column titles for the Views grid, split on '{'. OptionID sits at index 4 and ViewID at index
    ''' 5, which the double-click, delete and active-view code read as Cells(4) and Cells(5).
    ''' </summary>
    Dim headers As String = "Design Set{Design Option{View Name{View Type{OptionID{ViewID{Option Color"
    ''' <summary>
    ''' Form size minus control size, taken in the constructor so desOptionsForm_Resize keeps each
    ''' margin fixed. A form 800 wide with a grid 760 wide gives 40, and widening the form to 1000
    ''' makes the grid 960.
    ''' </summary>
    Dim dgWidthDif, dgHeightDif As Integer
    Dim dgViewWidthDif, dgViewHeightDif As Integer
    Dim tabControlWidthDif, tabControlHeightDif As Integer
    ''' <summary>
    ''' Distances from the form's right edge to each button's left side, used to keep the buttons
    ''' pinned to the right edge on resize.
    ''' </summary>
    Dim cmdRegenX, cmdCancelX, cmdOKX, cmdDELX As Integer


    ''' <summary>
    ''' Handler that receives the command text, and the external event that runs it in Revit's API
    ''' context. OnFormClosed releases both.
    ''' </summary>
    Private m_desoptsHandler As desoptsRequestHandler
    Private m_desoptsExEvent As ExternalEvent
    Private m_ViewChange As EventHandler(Of ViewActivatedEventArgs)
    ''' <summary>
    ''' Mode flags set by the button handlers before a command is built. rbCurrent or rbAll picks
    ''' current view versus all views, and cbOverride and cbRemove travel as the first and fifth
    ''' flags of the command.
    ''' </summary>
    Dim rbCurrent, rbAll, cbOverride, cbRemove As Boolean
    Dim tabPage As System.Windows.Forms.TabPage

    Sub New(ByVal exEvent As Autodesk.Revit.UI.ExternalEvent, ByVal handler As desoptsRequestHandler)
        ' This call is required by the designer.
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile

        ' Add any initialization after the InitializeComponent() call.
        m_desoptsHandler = handler
        m_desoptsExEvent = exEvent
        ' The subscription would keep calling into the form after it closes, so OnFormClosed
        ' removes it.
        AddHandler MYactiveControlledUIApp.uiapp.ViewActivated, AddressOf setCurrentRowtoActiveView
        ' The differences are taken from the designer layout before setvars(False) runs, because
        ' setvars calls desOptionsForm_Resize, which reads them.
        dgWidthDif = Me.Width - dgOverrides.Width
        dgHeightDif = Me.Height - dgOverrides.Height
        dgViewWidthDif = Me.Width - dgViews.Width
        dgViewHeightDif = Me.Height - dgViews.Height
        tabControlWidthDif = Me.Width - TabControl1.Width
        tabControlHeightDif = Me.Height - TabControl1.Height
        cmdRegenX = Me.Width - cmdRegen.Location.X
        cmdCancelX = Me.Width - cmdCancel.Location.X
        cmdDELX = Me.Width - cmdDelCurrent.Location.X
        tabPage = TabControl1.TabPages(1)

        ' Called with mode False here. cmdOK_Click, cmdCancel_Click and OnFormClosed call it with
        ' True.
        setvars(False)
        ' Column 3 of the Overrides grid is a combo box of fill pattern names. simpleStringToOgs
        ' later resolves the chosen name back to an element with getFillPatternElementByName.
        Dim DWC As DataGridViewComboBoxColumn = dgOverrides.Columns(3)
        Dim fp As List(Of FillPatternElement) = getFillPatterns()
        ' With no fill patterns the upper bound is -1, which gives an empty array and an empty
        ' combo list.
        Dim names(fp.Count - 1) As String
        For i = 0 To fp.Count - 1
            names(i) = fp(i).Name
        Next
        DWC.DataSource = names

        ' An empty saved string means there is nothing to restore, so colours are generated from
        ' the project's design options. Otherwise the saved rows are loaded as they are.
        If String.IsNullOrWhiteSpace(myOverrides) Then
            regenOvers()

        Else
            dataGridViewStufferSimpleOverrides(stringToArray(myOverrides), dgOverrides)
        End If


        ' Called once with Nothing arguments so the active view's row is selected before any
        ' ViewActivated event arrives.
        setCurrentRowtoActiveView(Nothing, Nothing)
        Dim afr As New dgAddFiltersNew(dgViews, Nothing, False)

    End Sub

    ''' <summary>
    ''' Builds sets × subitems overrides in set-major order. Each set takes a base colour from
    ''' getPrimaryColor(i), and subitem h darkens every channel by h/(2·subitems) of its value. With
    ''' a red channel of 200 and subitems 4 the step is 25, giving 200, 175, 150 and 125. A nonzero
    ''' channel never loses half of its value. Every entry uses line weight 6 and the 'Solid fill'
    ''' pattern. If sets or subitems is 0, the list is empty.
    ''' </summary>
    Public Shared Function newCreateOverrideGraphicsSet(sets As Integer, subitems As Integer) As List(Of OverrideGraphicSettings)
        Dim response As New List(Of OverrideGraphicSettings)


        Dim newColors As New List(Of Color)
        For i = 0 To sets - 1
            Dim c As Color = getPrimaryColor(i)
            For h = 0 To subitems - 1
                Dim red = c.Red
                Dim green = c.Green
                Dim blue = c.Blue
                ' The channel arithmetic yields a Double, which is narrowed back to a byte value
                ' when the Color is built.
                Dim newc As New Color(c.Red - (h * (c.Red / (subitems * 2))),
                                        c.Green - (h * (c.Green / (subitems * 2))),
                                        c.Blue - (h * (c.Blue / (subitems * 2))))

                newColors.Add(newc)
            Next
        Next
        For i = 0 To (sets * subitems) - 1
            Dim ogs As New OverrideGraphicSettings() ' Override Graphics Settings
            ogs.SetCutForegroundPatternColor(newColors(i))
            ogs.SetCutBackgroundPatternColor(newColors(i))
            ogs.SetSurfaceForegroundPatternColor(newColors(i))
            ogs.SetSurfaceBackgroundPatternColor(newColors(i))

            ogs.SetCutLineColor(newColors(i))
            ogs.SetProjectionLineColor(newColors(i))
            ogs.SetProjectionLineWeight(6)
            ogs.SetCutLineWeight(6)

            ' Resolved against MYactiveDoc.doc, so the active document must be set before this is
            ' called.
            Dim newFpid As ElementId = getFillPatternElementByName("Solid fill", MYactiveDoc.doc).Id
            ogs.SetCutForegroundPatternId(newFpid)
            ogs.SetCutForegroundPatternVisible(True)

            ogs.SetSurfaceForegroundPatternId(newFpid)
            ogs.SetSurfaceForegroundPatternVisible(True)
            ogs.SetSurfaceBackgroundPatternId(newFpid)
            ogs.SetSurfaceBackgroundPatternVisible(True)
            response.Add(ogs)
        Next
        Return response
    End Function


    ''' <summary>
    ''' Uses the same colour ramp as newCreateOverrideGraphicsSet, but sets only the foreground fill
    ''' colour and pattern for cut and surface, with no background layers. Only the cut foreground
    ''' pattern is marked visible.
    ''' </summary>
    Public Shared Function createOverrideGraphicsSet(sets As Integer, subitems As Integer) As List(Of OverrideGraphicSettings)
        Dim response As New List(Of OverrideGraphicSettings)

        Dim newColors As New List(Of Color)
        For i = 0 To sets - 1
            Dim c As Color = getPrimaryColor(i)
            For h = 0 To subitems - 1
                Dim red = c.Red
                Dim green = c.Green
                Dim blue = c.Blue
                Dim newc As New Color(c.Red - (h * (c.Red / (subitems * 2))),
                                        c.Green - (h * (c.Green / (subitems * 2))),
                                        c.Blue - (h * (c.Blue / (subitems * 2))))

                newColors.Add(newc)
            Next
        Next
        For i = 0 To (sets * subitems) - 1
            Dim newOgs As New OverrideGraphicSettings() ' Override Graphics Settings

            newOgs.SetCutForegroundPatternColor(newColors(i))
            newOgs.SetCutLineColor(newColors(i))

            newOgs.SetSurfaceForegroundPatternColor(newColors(i))
            newOgs.SetProjectionLineColor(newColors(i))
            newOgs.SetProjectionLineWeight(6)
            newOgs.SetCutLineWeight(6)

            Dim newFpid As ElementId = getFillPatternElementByName("Solid fill", MYactiveDoc.doc).Id
            newOgs.SetCutForegroundPatternId(newFpid)
            newOgs.SetCutForegroundPatternVisible(True)
            newOgs.SetSurfaceForegroundPatternId(newFpid)
            response.Add(newOgs)
        Next
        Return response
    End Function

    ''' <summary>
    ''' Releases the external event and handler, detaches the ViewActivated handler and saves
    ''' settings. The empty Catch lets the save still run if detaching fails.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        m_desoptsExEvent.Dispose()
        m_desoptsExEvent = Nothing
        m_desoptsHandler = Nothing
        Try
            RemoveHandler MYactiveControlledUIApp.uiapp.ViewActivated, AddressOf setCurrentRowtoActiveView
        Catch ex As Exception
        End Try
        setvars(True)
    End Sub

    ''' <summary>
    ''' Stores the command text on the handler and queues the external event, so Revit runs the
    ''' handler when it can accept API calls. It then disables the form's controls, which stay
    ''' disabled until WakeUp is called.
    ''' </summary>
    Private Sub desoptsMakeRequest(ByVal request As String)
        m_desoptsHandler.desoptsRequest.make(request)
        m_desoptsExEvent.Raise()
        DozeOff()

    End Sub

    ''' <summary>
    ''' Toggles only the form's direct child controls. Controls nested in a container follow the
    ''' container's Enabled state.
    ''' </summary>
    Private Sub desoptsEnableCommands(ByVal status As Boolean)
        For Each opt As System.Windows.Forms.Control In Me.Controls
            opt.Enabled = status
        Next
    End Sub

    Private Sub DozeOff()
        desoptsEnableCommands(False)
    End Sub

    Public Sub WakeUp()
        desoptsEnableCommands(True)
    End Sub

    ''' <summary>
    ''' Loads or saves the form's placement and the IgnPrimary and HideMain checkbox values,
    ''' depending on mode, then reapplies the layout through the resize handler.
    ''' </summary>
    Public Sub setvars(mode As Boolean)
        getsetForm(Me, mode, setFormLocationType.resizeAndLoadData, True)
        desOptionsForm_Resize(Nothing, Nothing)
        Dim desOptSGroup As String = "DesignOptions"
        Dim formName As String = "DesignOptions"
        getSetStrVar(formName, cbIgnorePrimary.Checked, "IgnPrimary", mode, True)
        getSetStrVar(desOptSGroup, cbHideMain.Checked, "HideMain", mode, True)
    End Sub

    ''' <summary>
    ''' Shared by three buttons. List All only refreshes the view list. Override Current sets
    ''' current-view override flags, and Remove Current sets the same flags plus cbRemove. Settings
    ''' are saved first, so the checkbox values read below are the ones persisted.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdListall.Click,
                                                              cmdOverCurrent.Click,
                                                              cmdCurrRemOverride.Click

        setActiveDoc()
        setvars(True)
        Dim whichbtn As String = TryCast(sender, Button).Name
        If whichbtn = cmdListall.Name Then
            rbCurrent = False
            rbAll = True
            cbOverride = False
            cbRemove = False

        ElseIf whichbtn = cmdOverCurrent.Name Then
            rbCurrent = True
            rbAll = False
            cbOverride = True
            cbRemove = False

        ElseIf whichbtn = cmdCurrRemOverride.Name Then
            rbCurrent = True
            rbAll = False
            cbOverride = True
            cbRemove = True

        End If
        ' Asks for confirmation before any request whose flags cover every view with overrides on.
        If rbAll And cbOverride Then
            If MsgBoxResult.Yes <> MsgBox("Really override graphics in all views?", MsgBoxStyle.YesNo) Then
                Exit Sub
            End If
        End If
        ' The Overrides grid is converted into settings and passed with the flags to
        ' listOverrideDesignOptions. That call returns the Views rows as a 2D array, or Nothing
        ' when the project has no design options.
        Dim overList As List(Of OverrideGraphicSettings) = simpleStringToOgs(dataGridViewtoStringArray(dgOverrides, False))
        Dim listArr(,) As String = desoptsRequestHandler.listOverrideDesignOptions(True, "{", "}",
                                                                                   cbOverride, overList,
                                                                                   False, False,
                                                                                   cbIgnorePrimary.Checked, cbHideMain.Checked,
                                                                                   True, Nothing)

        If listArr Is Nothing Then
            MsgBox("There are no design options")
            dgViews.Rows.Clear()
            Exit Sub
        End If

        ' Refills dgViews under the seven headers; '{' splits the fields and '}' the rows.
        stuffDGView(dgViews, listArr, "Design Options", "OK", "{", headers, False, 1, "}", True)

        ' Only override requests go to Revit, so List All ends after the grid refresh. Line one of
        ' the command is cbOverride{rbCurrent{IgnorePrimary{HideMain{cbRemove, line two the Views
        ' grid and line three the Overrides grid. Not rbAll is passed as the last argument when
        ' the Views grid is turned into text.
        If cbOverride Then
            Dim cmd As String = cbOverride & "{" & rbCurrent & "{" & cbIgnorePrimary.Checked & "{" & cbHideMain.Checked & "{" & cbRemove & vbCrLf & dataGridViewtoString(dgViews, False, "}", "{", Not rbAll) & vbCrLf & dataGridViewtoString(dgOverrides, False, "}", "{")
            desoptsMakeRequest(cmd)

        End If


    End Sub

    ''' <summary>
    ''' Applies or removes overrides for the rows selected in the Views grid, from either the
    ''' buttons or the context menu. Any sender whose Name contains 'Rem' sets cbRemove.
    ''' </summary>
    Private Sub cmsViewOverride_Click(sender As Object, e As EventArgs) _
            Handles cmsViewOverride.Click,
                   cmdOverSelected.Click,
                   cmdSelRemOverride.Click,
                   cmsViewRemoveOverride.Click
        ' Both casts are tried because the handler serves Button and ToolStripMenuItem senders;
        ' any other sender exits.
        Dim send1 As Button = TryCast(sender, Button)
        Dim send2 As ToolStripMenuItem = TryCast(sender, ToolStripMenuItem)
        Dim buttonname As String = ""
        If send1 IsNot Nothing Then
            buttonname = send1.Name
        ElseIf send2 IsNot Nothing Then
            buttonname = send2.Name
        Else
            Exit Sub
        End If

        If buttonname.Contains("Rem") Then cbRemove = True Else cbRemove = False

        Dim overList As List(Of OverrideGraphicSettings) = simpleStringToOgs(dataGridViewtoStringArray(dgOverrides, False))

        Dim viewlist As String(,) = dataGridViewtoStringArray(dgViews, True)

        cbOverride = True
        rbAll = False
        rbCurrent = False
        ' Selected row indexes are saved now because stuffDGView clears and refills the grid, and
        ' the selection is lost.
        Dim index As New List(Of Integer)
        For i = 0 To dgViews.SelectedRows.Count - 1
            index.Add(dgViews.SelectedRows(i).Index)
        Next

        Dim listarr(,) As String = desoptsRequestHandler.listOverrideDesignOptions(True, "{", "}",
                                                                                   cbOverride, overList,
                                                                                   False, rbCurrent,
                                                                                   cbIgnorePrimary.Checked,
                                                                                   cbHideMain.Checked,
                                                                                   True,
                                                                                   Nothing)
        If listarr Is Nothing Then
            MsgBox("There are no design options")
            Exit Sub
        End If
        stuffDGView(dgViews, listarr, "Design Options", "OK", "{", headers, False, 1, "}", True)
        ' Deselects the first row, which can end up selected after the refill. It then reapplies
        ' the saved indexes by position and scrolls to the first one if it is hidden.
        dgViews.Rows(0).Selected = False
        For i = 0 To index.Count - 1
            dgViews.Rows(index(i)).Selected = True
        Next
        If index.Count > 0 AndAlso Not dgViews.Rows(index(0)).Displayed Then dgViews.FirstDisplayedScrollingRowIndex = index(0)

        ' The flags line is fixed to override True and current view False. The Views grid is
        ' converted with True as its last argument, as cmdOK_Click does for current-view requests.
        Dim cmd As String = True & "{" & False & "{" & cbIgnorePrimary.Checked & "{" & cbHideMain.Checked & "{" & cbRemove & vbCrLf & dataGridViewtoString(dgViews, False, "}", "{", True) & vbCrLf & dataGridViewtoString(dgOverrides, False, "}", "{")
        desoptsMakeRequest(cmd)

    End Sub

    ''' <summary>
    ''' Rebuilds the Overrides grid with one row per design option, taking colours from the
    ''' generated ramp. The first pass finds optCount, the largest number of options in one set, by
    ''' counting runs of equal set ids in key order. This counts correctly only when a set's options
    ''' sit next to each other among the sorted keys.
    ''' </summary>
    Private Function regenOvers() As Boolean


        ' Keys are display names joined with ' - ', and the list is sorted by them.
        Dim lists As SortedList(Of String, DesignOption) = getDesignOptionsAsSortedList(" - ")

        If lists.Count = 0 Then
            MsgBox("This project has no design options")
            dgViews.Rows.Clear()

            Exit Function
        End If
        Dim setCount As Integer = 1
        Dim optCount As Integer = 1
        Dim tempCount As Integer = 1
        Dim tempID As ElementId = lists.ElementAt(0).Value.get_Parameter(BuiltInParameter.OPTION_SET_ID_PARAM).AsElementId
        For i = 1 To lists.Count - 1
            Dim thisid As ElementId = lists.ElementAt(i).Value.get_Parameter(BuiltInParameter.OPTION_SET_ID_PARAM).AsElementId
            ' Example: set ids A, A, A, B, B give runs of 3 and 2, so optCount becomes 3.
            If tempID.IntegerValue <> thisid.IntegerValue Then
                setCount += 1
                tempID = thisid
                If tempCount > optCount Then
                    optCount = tempCount
                End If
                tempCount = 1
            Else
                tempCount += 1
            End If
        Next
        ' The last run is checked after the loop, because inside it a run is compared only when
        ' the next set starts.
        If tempCount > optCount Then optCount = tempCount


        ' getDesignOptionsCount supplies the two ramp dimensions. ogsToString2019on, with its
        ' default counter column, gives one row per generated override whose column 0 is the row
        ' index.
        Dim ocount() As Integer = getDesignOptionsCount()
        Dim ogs As List(Of OverrideGraphicSettings) = newCreateOverrideGraphicsSet(ocount(0), ocount(1))
        Dim arr(,) As String = stringToArray(ogsToString2019on(ogs), False, "}", "{")

        ' The second pass writes each option's name into column 0, and set c starts at row
        ' (c-1)*optCount. With runs of 3 and 2, set one fills rows 0–2 and set two rows 3–4. Rows
        ' left untouched keep counter text such as '5', which is dropped later.
        Dim r As Integer = 1, c As Integer = 1
        tempID = lists.ElementAt(0).Value.get_Parameter(BuiltInParameter.OPTION_SET_ID_PARAM).AsElementId
        arr(0, 0) = lists.ElementAt(0).Key
        For i = 1 To lists.Count - 1
            Dim thisid As ElementId = lists.ElementAt(i).Value.get_Parameter(BuiltInParameter.OPTION_SET_ID_PARAM).AsElementId
            If tempID.IntegerValue <> thisid.IntegerValue Then
                c += 1
                tempID = thisid
                r = (c - 1) * optCount
                arr(r, 0) = lists.ElementAt(i).Key
                r += 1
            Else
                arr(r, 0) = lists.ElementAt(i).Key
                r += 1
            End If
        Next
        ' Reads columns 0, 2, 4 and 6 of the array: name, cut fill colour, cut fill pattern id and
        ' cut line weight.
        dataGridViewStufferOverrides(arr, dgOverrides)

    End Function

    ''' <summary>
    ''' Loads a string array into dgViews, the grid every caller passes. Columns are added only when
    ''' the grid's column count differs from the array's; when they match, the existing columns and
    ''' their sizing stay. Header text comes from header split on fieldSplitChar, or from the
    ''' array's first row when header is Nothing.
    ''' </summary>
    Private Function stuffDGView(dg As DataGridView,
                                 data As String(,),
                                 titleText As String,
                                 Optional cmdButton As String = "Apply",
                                 Optional fieldSplitChar As String = ",",
                                 Optional header As String = Nothing,
                                 Optional returnSelection As Boolean = False,
                                 Optional widthMultiplier As Integer = 1,
                                 Optional rowsplitchar As String = vbCrLf,
                                 Optional asArray As Boolean = False)

        Dim hasColumns As Boolean = False
        ' With the seven-column Views data this becomes True after the first fill, so later calls
        ' only replace rows.
        If dg.ColumnCount = data.GetUpperBound(1) + 1 Then hasColumns = True

        dg.Rows.Clear()
        Dim headers() As String
        Dim fields As String
        If header IsNot Nothing Then
            headers = header.Split(fieldSplitChar)
        Else
            ReDim headers(data.GetUpperBound(1))
            For i = 0 To headers.GetUpperBound(0)
                headers(i) = data(0, i)
            Next
        End If
        ' asArray adds unbound rows; otherwise the grid is bound to a DataTable built from the
        ' array and headers.
        If asArray Then
            If Not hasColumns Then
                For i = 0 To headers.GetUpperBound(0)
                    dgViews.Columns.Add(headers(i), headers(i))
                Next
            End If
            dataGridViewStuffer(data, dgViews)
        Else
            dgViews.DataSource = arrayToDataTable(data, headers)
        End If

        For i = 0 To dgViews.Columns.Count - 1
            If Not hasColumns Then dgViews.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            dgViews.Columns(i).DefaultCellStyle.WrapMode = DataGridViewTriState.True

            ' Cells in the colour column get a background matching their colour text, parsed by
            ' string2drawingColor. Empty cells are skipped.
            If dgViews.Columns(i).HeaderText = "Option Color" Then
                For j = 0 To dgViews.RowCount - 1
                    Dim coloredCell As DataGridViewCell = dgViews.Item(i, j)
                    If coloredCell.Value IsNot Nothing Then
                        Dim cellcolor As System.Drawing.Color = string2drawingColor(coloredCell.Value)
                        dgViews.Item(i, j).Style.BackColor = cellcolor
                    End If
                Next
            End If
        Next

        fields = ""
        If dgViews.SelectedRows.Count > 0 Then
            For i = 0 To dgViews.SelectedRows.Count - 1
                For j = 0 To dgViews.SelectedRows(i).Cells.Count - 1
                    fields += myValue(dgViews.SelectedRows(i).Cells(j)) & fieldSplitChar
                Next
                fields = trimEnd(fields, fieldSplitChar)
                fields += rowsplitchar
            Next
            trimEnd(fields, rowsplitchar)
        End If

    End Function

    ''' <summary>
    ''' Loads rows already in the four-column grid layout (name, colour text, weight, pattern name)
    ''' and tints each colour cell. string2RevitColor reads the colour text with ':' as separator. A
    ''' Nothing array shows a message and returns False. Rows whose first field is shorter than
    ''' three characters are skipped.
    ''' </summary>
    Public Shared Function dataGridViewStufferSimpleOverrides(ByVal impList(,) As String, ByVal dgrid As DataGridView, Optional clearGrid As Boolean = False) As Boolean
        If impList Is Nothing Then
            MsgBox("No list to assign to DataGridView")
            Return False
        End If

        ' clearGrid defaults to False, so the constructor appends to the grid while the Excel
        ' import replaces its rows.
        If clearGrid Then dgrid.Rows.Clear()

        Dim drow As DataGridViewRow
        If impList IsNot Nothing Then
            For i = 0 To impList.GetUpperBound(0)
                drow = New DataGridViewRow()
                If impList(i, 0).Length >= 3 Then
                    drow.CreateCells(dgrid)

                    drow.Cells(0).Value = impList(i, 0)
                    drow.Cells(1).Value = impList(i, 1)
                    Dim col As Color = string2RevitColor(impList(i, 1), ":")

                    Dim sysColor As System.Drawing.Color = System.Drawing.Color.FromArgb(255, col.Red, col.Green, col.Blue)
                    drow.Cells(1).Style.BackColor = sysColor

                    drow.Cells(2).Value = impList(i, 2)
                    drow.Cells(3).Value = impList(i, 3)

                    dgrid.Rows.AddRange(New DataGridViewRow() {drow})
                End If
            Next

        End If
        Return True
    End Function

    ''' <summary>
    ''' Maps a full override table, counter column first as ogsToString2019on writes it, onto the
    ''' four grid columns. Column 0 becomes the name, column 2 the colour, column 6 the weight, and
    ''' column 4's element id is resolved to a pattern name. The grid is cleared first unless
    ''' NoClear is set.
    ''' </summary>
    Public Shared Function dataGridViewStufferOverrides(ByVal impList(,) As String, ByRef dGrid As DataGridView, Optional NoClear As Boolean = False, Optional iconsize As Integer = 64) As Boolean


        If impList Is Nothing Then
            MsgBox("No list to assign to DataGridView")
            Return False
        End If

        If Not NoClear Then dGrid.Rows.Clear()


        Dim drow As DataGridViewRow
        Dim colorcol As Integer = -1

        For i = 0 To dGrid.ColumnCount - 1
            Try
                If dGrid.Columns(i).HeaderText.Contains("Color") Then
                    colorcol = i
                    Exit For
                End If
            Catch ex As Exception
                writelog(ex.Message & vbCrLf & ex.StackTrace)
                writelog("Datagrid view stuffer, ColorCol: " & colorcol & vbCrLf & arrayToString(impList))
            End Try
        Next
        If impList IsNot Nothing Then
            For i = 0 To impList.GetUpperBound(0)
                drow = New DataGridViewRow()
                ' Column-0 values under three characters are skipped, which drops the rows
                ' regenOvers left holding only the counter.
                If impList(i, 0).Length >= 3 Then
                    drow.CreateCells(dGrid)

                    drow.Cells(0).Value = impList(i, 0)
                    drow.Cells(1).Value = impList(i, 2)
                    Dim c As Color = string2RevitColor(impList(i, 2), ":")


                    Dim sysColor As System.Drawing.Color = System.Drawing.Color.FromArgb(255, c.Red, c.Green, c.Blue)
                    drow.Cells(1).Style.BackColor = sysColor

                    drow.Cells(2).Value = impList(i, 6)
                    ' An id that does not resolve to an element in the active document falls back
                    ' to the name 'Solid fill'.
                    Dim e As Element = MYactiveDoc.doc.GetElement(New ElementId(CInt(impList(i, 4))))
                    If e IsNot Nothing Then
                        drow.Cells(3).Value = e.Name
                    Else
                        drow.Cells(3).Value = "Solid fill"
                    End If
                    dGrid.Rows.AddRange(New DataGridViewRow() {drow})
                End If
            Next

        End If
        Return True
    End Function

    ''' <summary>
    ''' Writes each override as one record ending in '}', fields separated by '{', in retHeader's
    ''' order. The order is: optional counter, then cut visibility, fill colour, line colour, fill
    ''' and line pattern ids and weight, then the same six for surface and projection, then detail
    ''' level, halftone and transparency. With the counter that makes 16 fields, so the cut fill
    ''' colour is column 2, its pattern id column 4 and the cut weight column 6. useNames writes
    ''' element names instead of integer ids.
    ''' </summary>
    Public Shared Function ogsToString2019on(ByVal ogl As List(Of OverrideGraphicSettings), Optional ByRef retHeader As String = Nothing, Optional includeCounter As Boolean = True, Optional useNames As Boolean = False) As String
        retHeader = "Cut Fill Visible{" &
                       "Cut Fill Color{" &
                       "Cut Line Color{" &
                       "Cut Fill Pattern Id{" &
                       "Cut Line Pattern Id{" &
                       "Cut Line Weigth{" &
                       "Proj Fill Visible{" &
                       "Proj Fill Color{" &
                       "Proj Line Color{" &
                       "Proj Fill Pattern Id{" &
                       "Proj Line Pattern Id{" &
                       "Proj Line Weigth{" &
                       "Detail Level{" &
                       "Half Tone{" &
                       "Transparency"
        ' retHeader is ByRef, so callers can read back the column titles that match the values.
        If includeCounter Then retHeader = "Count{" & retHeader
        Dim vals As String = ""
        Dim rcd As String = "}"
        Dim fs As String = "{"
        For i = 0 To ogl.Count - 1
            If includeCounter Then vals += i.ToString & fs
            With ogl.Item(i)
                vals += .IsCutForegroundPatternVisible & fs
                vals += revitColor2String(.CutForegroundPatternColor) & fs
                vals += revitColor2String(.CutLineColor) & fs

                If Not useNames Then
                    vals += .CutForegroundPatternId.IntegerValue & fs
                    vals += .CutLinePatternId.IntegerValue & fs
                Else
                    vals += myGetElement(.CutForegroundPatternId).myname & fs
                    vals += myGetElement(.CutLinePatternId).myname & fs
                End If


                vals += .CutLineWeight.ToString & fs

                vals += .IsSurfaceForegroundPatternVisible & fs
                vals += revitColor2String(.SurfaceForegroundPatternColor) & fs
                vals += revitColor2String(.ProjectionLineColor) & fs
                If Not useNames Then
                    vals += .SurfaceForegroundPatternId.IntegerValue & fs
                    vals += .ProjectionLinePatternId.IntegerValue & fs
                Else
                    vals += myGetElement(.SurfaceForegroundPatternId).myname & fs
                    vals += myGetElement(.ProjectionLinePatternId).myname & fs
                End If
                vals += .ProjectionLineWeight.ToString & fs

                vals += .DetailLevel.ToString & fs
                vals += .Halftone.ToString & fs
                ' The last field is followed by the record separator in place of a field
                ' separator; Booleans concatenate as True or False text.
                vals += .Transparency & rcd

            End With
        Next
        Return vals
    End Function

    ''' <summary>
    ''' Uses the same record format with 21 value fields, 22 with the counter, adding background
    ''' visibility, colour and pattern id for cut and surface. stringToOgs reads this layout.
    ''' </summary>
    Public Shared Function oldOgsToString(ByVal ogl As List(Of OverrideGraphicSettings), Optional ByRef retHeader As String = Nothing, Optional includeCounter As Boolean = True, Optional useNames As Boolean = False) As String
        retHeader = "Cut Foreground Fill Visible{" &
                        "Cut Foreground Fill Color{" &
                        "Cut Background Fill Visible{" &
                        "Cut Background Fill Color{" &
                        "Cut Line Color{" &
                        "Cut Foreground Fill Pattern Id{" &
                        "Cut Background Fill Pattern Id{" &
                        "Cut Line Pattern Id{" &
                        "Cut Line Weigth{" &
                        "Surface Foreground Fill Visible{" &
                        "Surface Foreground Fill Color{" &
                        "Surface Background Fill Visible{" &
                        "Surface Background Fill Color{" &
                        "Proj Line Color{" &
                        "Surface Foreground Fill Pattern Id{" &
                        "Surface Background Fill Pattern Id{" &
                        "Proj Line Pattern Id{" &
                        "Proj Line Weigth{" &
                        "Detail Level{" &
                        "Half Tone{" &
                        "Transparency"
        If includeCounter Then retHeader = "Count{" & retHeader
        Dim vals As String = ""
        Dim rcd As String = "}"
        Dim fs As String = "{"
        For i = 0 To ogl.Count - 1
            If includeCounter Then vals += i.ToString & fs
            With ogl.Item(i)
                vals += .IsCutForegroundPatternVisible & fs
                vals += revitColor2String(.CutForegroundPatternColor) & fs
                vals += .IsCutBackgroundPatternVisible & fs
                vals += revitColor2String(.CutBackgroundPatternColor) & fs
                vals += revitColor2String(.CutLineColor) & fs

                If Not useNames Then
                    vals += .CutForegroundPatternId.IntegerValue & fs
                    vals += .CutBackgroundPatternId.IntegerValue & fs
                    vals += .CutLinePatternId.IntegerValue & fs
                Else
                    vals += myGetElement(.CutForegroundPatternId).myname & fs
                    vals += myGetElement(.CutBackgroundPatternId).myname & fs
                    vals += myGetElement(.CutLinePatternId).myname & fs
                End If


                vals += .CutLineWeight.ToString & fs

                vals += .IsSurfaceForegroundPatternVisible & fs
                vals += revitColor2String(.SurfaceForegroundPatternColor) & fs
                vals += .IsSurfaceBackgroundPatternVisible & fs
                vals += revitColor2String(.SurfaceBackgroundPatternColor) & fs
                vals += revitColor2String(.ProjectionLineColor) & fs
                If Not useNames Then
                    vals += .SurfaceForegroundPatternId.IntegerValue & fs
                    vals += .SurfaceBackgroundPatternId.IntegerValue & fs
                    vals += .ProjectionLinePatternId.IntegerValue & fs
                Else
                    vals += myGetElement(.SurfaceForegroundPatternId).myname & fs
                    vals += myGetElement(.SurfaceBackgroundPatternId).myname & fs
                    vals += myGetElement(.ProjectionLinePatternId).myname & fs
                End If
                vals += .ProjectionLineWeight.ToString & fs

                vals += .DetailLevel.ToString & fs
                vals += .Halftone.ToString & fs
                vals += .Transparency & rcd

            End With
        Next
        Return vals
    End Function

    ''' <summary>
    ''' Parses records in oldOgsToString's layout back into settings. Field 0 is skipped as the
    ''' counter, so the text must have been written with includeCounter True. j then walks the
    ''' fields in write order, so a change to either function must be mirrored in the other. The
    ''' detail level is parsed by enum name, matching the ToString used when writing.
    ''' </summary>
    Public Shared Function stringToOgs(ByVal str As String) As List(Of OverrideGraphicSettings)
        Dim rcd As String = "}"
        Dim fs As String = "{"

        Dim vals(,) As String = stringToArray(str, , rcd, fs)
        Dim [overRides] As New List(Of OverrideGraphicSettings)
        For i = 0 To vals.GetUpperBound(0)
            Dim newOgs As New OverrideGraphicSettings() ' Override Graphics Settings
            Dim j = 1

            newOgs.SetCutForegroundPatternVisible(CBool(vals(i, j))) : j += 1
            newOgs.SetCutForegroundPatternColor(string2RevitColor(vals(i, j), ":")) : j += 1

            newOgs.SetCutBackgroundPatternVisible(CBool(vals(i, j))) : j += 1
            newOgs.SetCutBackgroundPatternColor(string2RevitColor(vals(i, j), ":")) : j += 1

            newOgs.SetCutLineColor(string2RevitColor(vals(i, j), ":")) : j += 1

            newOgs.SetCutForegroundPatternId(New ElementId(CInt(vals(i, j)))) : j += 1
            newOgs.SetCutBackgroundPatternId(New ElementId(CInt(vals(i, j)))) : j += 1
            newOgs.SetCutLinePatternId(New ElementId(CInt(vals(i, j)))) : j += 1

            newOgs.SetCutLineWeight(CInt(vals(i, j))) : j += 1

            newOgs.SetSurfaceForegroundPatternVisible(CBool(vals(i, j))) : j += 1
            newOgs.SetSurfaceForegroundPatternColor(string2RevitColor(vals(i, j), ":")) : j += 1

            newOgs.SetSurfaceBackgroundPatternVisible(CBool(vals(i, j))) : j += 1
            newOgs.SetSurfaceBackgroundPatternColor(string2RevitColor(vals(i, j), ":")) : j += 1


            newOgs.SetProjectionLineColor(string2RevitColor(vals(i, j), ":")) : j += 1

            newOgs.SetSurfaceForegroundPatternId(New ElementId(CInt(vals(i, j)))) : j += 1
            newOgs.SetSurfaceBackgroundPatternId(New ElementId(CInt(vals(i, j)))) : j += 1
            newOgs.SetProjectionLinePatternId(New ElementId(CInt(vals(i, j)))) : j += 1
            newOgs.SetProjectionLineWeight(CInt(vals(i, j))) : j += 1

            newOgs.SetDetailLevel(CType([Enum].Parse(GetType(ViewDetailLevel), vals(i, j)), ViewDetailLevel)) : j += 1
            newOgs.SetHalftone(CBool((vals(i, j)))) : j += 1
            ' The Transparency field is applied as surface transparency.
            newOgs.SetSurfaceTransparency(CInt(vals(i, j))) : j += 1

            [overRides].Add(newOgs)
        Next
        Return [overRides]
    End Function

    ''' <summary>
    ''' Turns Overrides grid rows into settings, keeping row order so the i-th override matches the
    ''' i-th row. Column 1's colour goes to cut fill, cut lines, surface fill and projection lines.
    ''' Column 2 is the weight for cut and projection lines, and column 3's pattern name sets the
    ''' cut and surface foreground pattern. A Nothing array gives an empty list.
    ''' </summary>
    Public Shared Function simpleStringToOgs(vals(,) As String) As List(Of OverrideGraphicSettings)
        Dim [overRides] As New List(Of OverrideGraphicSettings)
        If vals Is Nothing Then Return [overRides]

        For i = 0 To vals.GetUpperBound(0)
            Dim newOgs As New OverrideGraphicSettings() ' Override Graphics Settings
            Dim j = 1

            newOgs.SetCutForegroundPatternColor(string2RevitColor(vals(i, 1), ":")) : j += 1
            newOgs.SetCutLineColor(string2RevitColor(vals(i, 1), ":")) : j += 1

            newOgs.SetCutForegroundPatternId(getFillPatternElementByName(vals(i, 3), MYactiveDoc.doc).Id)
            newOgs.SetCutLineWeight(CInt(vals(i, 2)))
            newOgs.SetSurfaceForegroundPatternColor(string2RevitColor(vals(i, 1), ":"))
            newOgs.SetProjectionLineColor(string2RevitColor(vals(i, 1), ":"))
            newOgs.SetSurfaceForegroundPatternId(getFillPatternElementByName(vals(i, 3), MYactiveDoc.doc).Id)
            newOgs.SetProjectionLineWeight(CInt(vals(i, 2)))
            [overRides].Add(newOgs)
        Next
        Return [overRides]
    End Function

    ''' <summary>
    ''' A click in the colour column opens a colour picker seeded with the cell's current
    ''' background. On OK it updates both the background and the stored text, and EndEdit commits
    ''' the value before the grid is read again.
    ''' </summary>
    Private Sub dgOverrides_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgOverrides.CellContentClick
        If e.ColumnIndex = 1 Then
            Dim colorOpener As New ColorDialog
            Dim sndr As DataGridView = sender
            Dim thiscolor As System.Drawing.Color = sndr.CurrentCell.Style.BackColor
            colorOpener.Color = thiscolor
            If colorOpener.ShowDialog = Windows.Forms.DialogResult.OK Then
                sndr.CurrentCell.Style.BackColor = colorOpener.Color
                sndr.CurrentCell.Value = drawingColor2String(colorOpener.Color)
                sndr.EndEdit()
                sndr.Update()
            End If
        End If
    End Sub

    Private Sub desOptsForm_MouseHover(sender As Object, e As EventArgs) Handles Me.Enter
    End Sub

    Private Sub desOptsForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        dgvRemoveNonVisibleRowsfromSelectedRows(dgViews)
    End Sub

    ''' <summary>
    ''' Keeps the form at least 591 wide and resizes the grids and tab control from the stored
    ''' differences. Comparing to Nothing means comparing to zero for an Integer, so layout waits
    ''' until the constructor has recorded the differences. The override and remove buttons reuse
    ''' the Cancel offset and line up in its column; the delete buttons use their own.
    ''' </summary>
    Private Sub desOptionsForm_Resize(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        If Me.Width < 591 Then
            Me.Width = 591
        End If
        If dgHeightDif <> Nothing Then
            dgOverrides.Height = Me.Height - dgHeightDif
            dgOverrides.Width = Me.Width - dgWidthDif
            dgViews.Height = Me.Height - dgViewHeightDif
            dgViews.Width = Me.Width - dgViewWidthDif
            TabControl1.Height = Me.Height - tabControlHeightDif
            TabControl1.Width = Me.Width - tabControlWidthDif
            cmdCancel.Location = New System.Drawing.Point(Me.Width - cmdCancelX, cmdCancel.Location.Y)
            cmdRegen.Location = New System.Drawing.Point(Me.Width - cmdRegenX, cmdRegen.Location.Y)
            cmdOverCurrent.Location = New System.Drawing.Point(Me.Width - cmdCancelX, cmdOverCurrent.Location.Y)
            cmdOverSelected.Location = New System.Drawing.Point(Me.Width - cmdCancelX, cmdOverSelected.Location.Y)

            cmdCurrRemOverride.Location = New System.Drawing.Point(Me.Width - cmdCancelX, cmdCurrRemOverride.Location.Y)
            cmdSelRemOverride.Location = New System.Drawing.Point(Me.Width - cmdCancelX, cmdSelRemOverride.Location.Y)

            cmdDelCurrent.Location = New System.Drawing.Point(Me.Width - cmdDELX, cmdDelCurrent.Location.Y)
            cmdDelSelected.Location = New System.Drawing.Point(Me.Width - cmdDELX, cmdDelSelected.Location.Y)

        End If
    End Sub

    Private Sub cmdRegen_Click(sender As Object, e As EventArgs) Handles cmdRegen.Click
        regenOvers()

    End Sub

    ''' <summary>
    ''' Exports whichever grid the context menu was opened on, found through the menu item's owner
    ''' strip. A cancelled file dialog returns Nothing and ends the export.
    ''' </summary>
    Private Sub cmsExport_Click(sender As Object, e As EventArgs) Handles cmsViewExport.Click, cmsExport.Click
        Dim ownr = TryCast(sender.owner, ContextMenuStrip)
        Dim dg As DataGridView = ownr.SourceControl

        Dim tdat(,) As String = dataGridViewtoStringArray(dg, False)
        Dim xlfile As String = browseForExcelFile("ExportValues", Nothing, False, "File to export to")
        If xlfile Is Nothing Then
            Exit Sub
        End If

        ExcelWrite(xlfile, tdat)
        ExcelOpen(xlfile)
    End Sub

    Private Sub cmsImport_Click(sender As Object, e As EventArgs) Handles cmsImport.Click
        Dim xlfile As String = browseForExcelFile("ExportValues", Nothing, False, "File to import from", False, True)
        If xlfile Is Nothing Then
            Exit Sub
        End If

        Dim vals(,) As String = ExcelRead(xlfile)

        For i = 0 To vals.GetUpperBound(0)
            For j = 0 To vals.GetUpperBound(1)
                ' Strips leading apostrophes from every cell, so '12 becomes 12. TrimStart removes
                ' all of them, not only the first.
                If vals(i, j).IndexOf("'"c) = 0 Then vals(i, j) = vals(i, j).TrimStart("'"c)
            Next
        Next

        ' The Overrides grid replaces its rows; any other source is loaded as the Views grid with
        ' the view headers.
        If TryCast(sender.owner, ContextMenuStrip).SourceControl.Equals(dgOverrides) Then
            dataGridViewStufferSimpleOverrides(vals, dgOverrides, True)
        Else
            stuffDGView(dgViews, vals, "Views", "OK", "{", headers, False, 1, "}", True)
        End If

    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        ' Saves settings before closing; OnFormClosed saves them again.
        setvars(True)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Uses the first selected row, not necessarily the row that was clicked: column 5 gives the
    ''' view id and column 4 the design option id. It opens that view, then zooms to and selects the
    ''' elements in it that belong to that option.
    ''' </summary>
    Private Sub dataGridView_CellContentDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgViews.CellContentDoubleClick
        If dgViews.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        Dim idview As New ElementId(CInt(dgViews.SelectedRows(0).Cells(5).Value))
        Dim idsch As New ElementId(CInt(dgViews.SelectedRows(0).Cells(4).Value))
        Dim v As View = openView(idview, Nothing)
        ' A collector scoped to the view limits the results to elements visible in that view.
        Dim fltr As New FilteredElementCollector(MYactiveDoc.doc, idview)
        Dim DesignOptFltr As ElementFilter = New ElementDesignOptionFilter(idsch)


        zoomToAndSelectElements(fltr.WherePasses(DesignOptFltr).ToElements, v.Id)


    End Sub

    ''' <summary>
    ''' Sends a request whose first line is 'Delete' and whose second is the active view's id, or
    ''' the selected rows' view ids joined by '{'. ids, kept free of duplicates, then decides which
    ''' grid rows to drop.
    ''' </summary>
    Private Sub cmsViewDelete_Click(sender As Object, e As EventArgs) Handles cmsViewDelete.Click, cmdDelCurrent.Click, cmdDelSelected.Click

        Dim delstr As String = "Delete" & vbCrLf
        Dim ids As New List(Of String)
        Dim whichbtn As String = ""
        Dim send1 As Button = TryCast(sender, Button)
        Dim send2 As ToolStripMenuItem = TryCast(sender, ToolStripMenuItem)
        ' A sender that is not a Button is taken to be a menu item.
        If send1 IsNot Nothing Then
            whichbtn = send1.Name
        Else
            whichbtn = send2.Name
        End If

        If whichbtn = cmdDelCurrent.Name Then
            rbCurrent = False
            rbAll = True
            cbOverride = False
            ids.Add(MYactiveDoc.doc.ActiveView.Id.ToString)
            delstr += MYactiveDoc.doc.ActiveView.Id.ToString

        Else
            For i = 0 To dgViews.SelectedRows.Count - 1
                Dim id As String = CStr(dgViews.SelectedRows(i).Cells(5).Value)
                If Not ids.Contains(id) Then ids.Add(id)
                delstr += id & "{"
            Next
            delstr = trimEnd(delstr, "{")
        End If
        desoptsMakeRequest(delstr)
        ' Each open view listed in ids lowers count, and count reaches 0 only when every open view
        ' is in ids. That last view is then taken out of ids so its row stays. Example: two open
        ' views, both chosen: count goes 2, 1, 0 and the second view's row is kept.
        Dim count As Integer = MYactiveUIDoc.uidoc.GetOpenUIViews.Count
        Dim l = CType(MYactiveUIDoc.uidoc.GetOpenUIViews, List(Of UIView))
        For Each uv As UIView In l
            If ids.Contains(uv.ViewId.ToString) Then
                count -= 1
                If count = 0 Then
                    Dim v As View = MYactiveDoc.doc.GetElement(uv.ViewId)
                    ids.Remove(v.Id.ToString)
                End If
            End If
        Next

        ' Walks backwards so removing a row does not shift the indexes still to be visited.
        For i = dgViews.Rows.Count - 1 To 0 Step -1
            Dim tempID As String = CStr(dgViews.Rows(i).Cells(5).Value)
            If ids.Contains(tempID) Then dgViews.Rows.RemoveAt(i)
        Next
    End Sub

    Public Shared Sub c()
        MsgBox("Hi there")
    End Sub

    ''' <summary>
    ''' Keeps the Views grid pointed at the active view. A perspective 3D view disables the form and
    ''' stops here. Any other view re-enables it, which also ends the disabled state left by
    ''' desoptsMakeRequest.
    ''' </summary>
    Private Sub setCurrentRowtoActiveView(sender As Object, e As ViewActivatedEventArgs)
        Dim selectRowsOnly As Boolean = True
        Dim activeViewID As String = MYactiveDoc.doc.ActiveView.Id.ToString
        Dim v_3D As View3D = TryCast(MYactiveDoc.doc.ActiveView, View3D)
        If v_3D IsNot Nothing AndAlso v_3D.IsPerspective Then
            MsgBox("Design Options Form disabled due to the current View being a 3D Perspective.")
            DozeOff()
            Exit Sub
        End If
        WakeUp()
        ' If the active view's row is already selected, the selection stays as it is. The only
        ' changes are scrolling to that row and deselecting row 0 when row 0 is not that row.
        If dgViews.SelectedRows.Count > 0 Then
            For i = 0 To dgViews.SelectedRows.Count - 1
                If dgViews.SelectedRows(i).Cells(5).Value = activeViewID Then
                    If Not dgViews.SelectedRows(i).Displayed Then dgViews.FirstDisplayedScrollingRowIndex = dgViews.SelectedRows(i).Index
                    If selectRowsOnly And dgViews.SelectedRows(i).Index <> 0 Then dgViews.Rows(0).Selected = False

                    Exit Sub

                End If
            Next
        End If

        ' Otherwise the first row whose view id matches is scrolled into view and added to the
        ' selection, and row 0 is deselected unless it is the match. With no match the grid is
        ' left unchanged.
        For i = 0 To dgViews.Rows.Count - 1
            Dim thisID As String = CStr(dgViews.Rows(i).Cells(5).Value)
            If activeViewID.Equals(thisID) Then
                If Not dgViews.Rows(i).Displayed Then dgViews.FirstDisplayedScrollingRowIndex = i
                If selectRowsOnly And i <> 0 Then dgViews.Rows(0).Selected = False
                dgViews.Rows(i).Selected = True
                Exit Sub
            End If
        Next
    End Sub

End Class
