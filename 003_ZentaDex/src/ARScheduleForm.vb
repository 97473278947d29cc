' Edits named legend layout definitions for a Revit add-in and stores them as rows of an Excel
' control file, one row per template, with a header row. Other per-user settings go through
' getSetStrVar. The constructor fills the combo boxes from the document, then setvars(False)
' restores settings, loads the file into lvals through loadExcel and arraytoMyLegend, and attaches
' the switchable handlers. Choosing a template name runs loadVals, which copies that myLegendClass
' into the controls. Edit handlers write back into currentLeg and raise the shared changed flag.
' setvars(True) saves settings and, when changed or onGridUpdate is set, writes lvals back through
' myLegendListToArray.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB

<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)> <Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)> Partial Public Class ARScheduleForm
    ''' <summary>
    ''' Separator between the fields of one formatted-parameter entry, both in the stored ParString
    ''' and in each parameter cell.
    ''' </summary>
    Private fieldsplit As String = "|"
    ''' <summary>
    ''' Separator between formatted-parameter entries when fmtPars is flattened into one string, in
    ''' setvars and loadVals.
    ''' </summary>
    Private rowSplit As String = "}"
    ''' <summary>
    ''' Shared dirty flag raised by the edit handlers. setvars(True) writes the control file only
    ''' while this or onGridUpdate is set. Because it is Shared, its value outlives a single form
    ''' instance.
    ''' </summary>
    Public Shared changed As Boolean = False
    ''' <summary>
    ''' Raised by arraytoMyLegend after it converts rows from the older parameter layout, so the
    ''' next save writes them back in the current layout.
    ''' </summary>
    Public Shared onGridUpdate As Boolean = False
    ''' <summary>
    ''' Checked once when the form is first shown. When set, the X and Y spacing boxes are re-read
    ''' into currentLeg and the data is marked changed.
    ''' </summary>
    Public Shared gapChanged As Boolean = False
    ''' <summary>
    ''' Name of the last template view reported missing by loadVals. Selecting the same name again
    ''' skips the check and clears this value, so a third selection in a row warns again.
    ''' </summary>
    Public Shared lastwarning As String = ""

    ''' <summary>
    ''' Either 0 or 1, recording whether startHandlers has attached its handler set. It stops the
    ''' handlers from being added twice or removed when they are absent.
    ''' </summary>
    Private eventCnt As Integer = 0
    ''' <summary>
    ''' Order matters here. listStuffer must find a printable legend view whose name holds
    ''' "template" before any settings load. setvars(False) can attach handlers itself through
    ''' loadExcel, so the final startHandlers(False) only attaches them if loading has not already
    ''' done so.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile
        If Not listStuffer() Then
            ' The caller gets back a disposed instance when no usable legend template view exists.
            Me.Dispose()
            Exit Sub
        End If

        ' The wrap-text box is only hidden for version values of 14 and below; its setting is
        ' still read and written.
        If Command.RevitVersion <= 14 Then
            cbWrapText.Visible = False
        End If

        setvars(False)
        startHandlers(False)
    End Sub


    ''' <summary>
    ''' With mode False, stored settings are read into the controls and the control file is loaded.
    ''' With mode True, the control values are stored and the legend list is written to the control
    ''' file when it is dirty. The same getSetStrVar call serves both directions, so each setting
    ''' appears only once.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)
        ' Restores or saves the form size along with the other settings.
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)

        Dim pre As String = "ARLegend"
        ' The default control file sits in the add-in save folder, named by
        ' excelFileName("ARLegend").
        getSetStrVar(pre, tbControlFile.Text, "ControlFile", mode, Command.arSaveTo & excelFileName("ARLegend"), False, Nothing)

        Dim unitType As Integer = CInt(myForgeasOldInteger(getProjectDisplayUnitType(Nothing, Nothing)))

        ' Defaults in order: X spacing, Y spacing, page width, page height, dim offset, x gap, y
        ' gap. Unit codes 3 and 4 share one set, code 9 (marked metric) uses another, and every
        ' other code keeps this first set. The eighth entry in the other sets is never read here.
        Dim vals As Double() = {3000.0, 3000.0, 30000, 22500, 300, 300, 300}
        If unitType = 3 Or unitType = 4 Then
            vals = {12, 9, 4, 3, 0.05, 0.05, 0.05, 48.0}
        ElseIf unitType = 9 Then
            'metric
            vals = {4, 3, 1.2, 0.9, 0.01, 0.01, 0.01, 50.0}
        End If

        ' Each vals entry is the default handed to getSetStrVar for its setting.
        getSetStrVar(pre, tbX.Text, "XSpacing", mode, vals(0), False, Nothing)
        getSetStrVar(pre, tbY.Text, "YSpacing", mode, vals(1), False, Nothing)

        getSetStrVar(pre, tbPageWidth.Text, "Width", mode, vals(2), False, Nothing)
        getSetStrVar(pre, tbPageHeight.Text, "Height", mode, vals(3), False, Nothing)
        getSetStrVar(pre, tbDimOffset.Text, "DimOffset", mode, vals(4), False, Nothing)

        getSetStrVar(pre, tbXGap.Text, "xGap", mode, vals(5), False, Nothing)
        getSetStrVar(pre, tbYGap.Text, "yGap", mode, vals(6), False, Nothing)

        getSetStrVar(pre, tbFilter.Text, "Filter", mode, "", False, Nothing)
        getSetStrVar(pre, tbPars.Text, "Preview", mode, "Mark: Code, Description: My Description", False, Nothing)

        Dim parString As String = ""
        ' When saving, each fmtPars row becomes fields joined by fieldsplit, and the rows are
        ' joined by rowSplit. The result is a single string.
        If mode = True Then parString = arrayToString(fmtPars, rowSplit, fieldsplit, False, True)
        ' The default ParString holds two eight-field entries, Family Name and Name, separated by
        ' rowSplit.
        getSetStrVar(pre, parString, "ParString", mode,
              "Family Name|0|Family Name:|FamName||False|True|0" & rowSplit &
                     "Name|0|Name: |Name||False|False|0", False, Nothing)

        If mode = False Then
            Dim splitter As String = rowSplit
            ' A stored string with no rowSplit is treated as line-separated entries, so both forms
            ' can be read back.
            If Not parString.Contains(rowSplit) Then splitter = vbCrLf
            ' TrimEnd removes trailing whitespace and line breaks, so the line-break form does not
            ' produce an empty last row.
            fmtPars = stringToArrayNoTrim(parString.TrimEnd, False, splitter, fieldsplit, -1, -1)
            tbPars.Text = getFormattedParsPreview(fmtPars)

            Dim cnt As Integer = 0
            ' Title block types are inserted at the top of the sheet-size list as "Family:Type",
            ' in collection order. Names already present are skipped. cnt only advances on an
            ' insert, which keeps the new names in order ahead of the existing items.
            ' rowAndColCalculator recognises these entries by the colon.
            For Each ss As FamilySymbol In getTblockFamilies(Nothing)
                Dim str As String = ss.Family.Name & ":" & ss.Name
                If Not comboSS.Items.Contains(str) Then
                    comboSS.Items.Insert(cnt, str)
                    cnt = cnt + 1
                End If
            Next
        End If

        getSetStrVar(pre, cbDim.Checked, "Dims", mode, "1", False, Nothing)
        getSetStrVar(pre, cbWrapText.Checked, "Wrap", mode, "1", False, Nothing)
        getSetStrVar(pre, cbSwapXY.Checked, "SwapXY", mode, "0", False, Nothing)
        getSetStrVar(pre, cbOnGrid.Checked, "OnGrid", mode, "1", False, Nothing)
        ' Passing Nothing as the sender syncs the enabled state of the dimension controls without
        ' raising changed.
        cbDim_CheckedChanged(Nothing, Nothing)

        getSetStrVar(pre, comboDStyle.Text, "DimStyle", mode, "", False, Nothing)
        getSetStrVar(pre, comboLStyle.Text, "LineStyle", mode, "", False, Nothing)

        getSetStrVar(pre, comboLegType.Text, "LegType", mode, "Doors", False, Nothing)
        ' If no legend view is found by the name "Template", "Doors Template" becomes the default
        ' template view.
        Dim vTemplate As View = getViewByName("Template", Nothing, ViewType.Legend, False, True)
        Dim myView As String = "Doors Template"
        If vTemplate IsNot Nothing Then myView = vTemplate.Name
        getSetStrVar(pre, comboViewTemplate.Text, "ViewTemplate", mode, myView, False, Nothing)

        getSetStrVar(pre, comboLegTemplateName.Text, "comboSched", mode, "Doors", False, Nothing)
        getSetStrVar(pre, comboSortPar.Text, "SortPar", mode, "Family Name", False, Nothing)
        getSetStrVar(pre, comboSS.Text, "SheetSize", mode, "A1", False, Nothing)
        getSetStrVar(pre, tbUnits.Text, "Units", mode, myForgeasOldInteger(getProjectDisplayUnitType(Nothing, Nothing)), False, Nothing)

        ' Load path. If the control file exists but fails to load, the user is offered the file
        ' browser, and cancelling it leaves setvars before lockFields runs. A missing file gets a
        ' new template row written without a name prompt, and changed is raised so that row is
        ' saved.
        If mode = False Then
            changed = False
            If IO.File.Exists(tbControlFile.Text) Then
                If Not loadExcel(tbControlFile.Text) Then
                    Dim canc As Boolean = False
                    cmdControlFile_Click(Nothing, Nothing, canc)
                    If canc Then Exit Sub
                End If
            Else
                changed = True
                cmdNewTemplate_Click(Nothing, Nothing, False)
            End If
            ' A layout conversion during loading also forces a save.
            If onGridUpdate = True Then changed = True
            lockFields()
        End If
        ' Save path. The flags are cleared only after the file has been written from lvals with
        ' the standard header.
        If mode = True Then
            If changed Or onGridUpdate Then
                Dim lvalues = myLegendListToArray(lvals)
                ExcelWrite(tbControlFile.Text, lvalues, legendFileHeader(), True, False, False, Nothing, False, False, True, Nothing, False, False, ":")
                changed = False
                onGridUpdate = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the template view, legend type, dimension style and line style lists from the
    ''' document. Returns False only when there is no printable legend view whose name contains
    ''' "template" in any letter case.
    ''' </summary>
    Private Function listStuffer() As Boolean
        Dim cnt As Integer = 0

        Dim views As List(Of Autodesk.Revit.DB.Element) = New FilteredElementCollector(ARSchedule.mdoc.Document).OfClass(GetType(View)).ToElements()
        Dim myviews As List(Of Autodesk.Revit.DB.Element) =
            views.Where(Function(a As View) a.ViewType.Equals(ViewType.Legend) AndAlso a.Name.ToLower.Contains("template") AndAlso a.CanBePrinted).ToList

        If myviews.Count = 0 Then
            MsgBox("You must first create a legend view with template in its name. Refer to help for more information.")
            Return False
        End If

        For Each v As Autodesk.Revit.DB.View In myviews
            comboViewTemplate.Items.Add(v.Name)
        Next


        ' populate the legend types combo box on the form
        Dim categories As CategorySet = allCatsBindable(False, 2, False)
        ' Walls are added explicitly to the bindable categories.
        categories.Insert(ARSchedule.mdoc.Document.Settings.Categories.Item(BuiltInCategory.OST_Walls))

        ' Keying a SortedList by the trimmed name removes duplicate categories and puts the list
        ' in alphabetical order. Blank names are skipped when the combo box is filled.
        Dim CatsDict As SortedList = New SortedList
        For Each lt As Autodesk.Revit.DB.Category In categories
            If Not CatsDict.ContainsKey(lt.Name.Trim) Then
                CatsDict.Add(lt.Name.Trim, lt.Name)
            End If

        Next
        comboLegType.Items.Clear()

        For cnt = 0 To CatsDict.Count - 1
            If CatsDict.GetKey(cnt) <> "" Then
                comboLegType.Items.Add(CatsDict.GetKey(cnt))
            End If
        Next

        ' Only linear dimension types that carry at least one parameter are offered as dimension
        ' styles.
        Dim filters = New ElementClassFilter(GetType(DimensionType))
        Dim dStyleCol = New FilteredElementCollector(MYactiveDoc.doc).WherePasses(filters).ToElements()
        Dim dStyles = New List(Of Element)
        For cnt = 0 To dStyleCol.Count - 1
            Dim ds = TryCast(dStyleCol(cnt), DimensionType)
            If ds.StyleType.Equals(Global.Autodesk.Revit.DB.DimensionStyleType.Linear) And ds.Parameters.Size > 0 Then
                comboDStyle.Items.Add(ds.Name)
                dStyles.Add(ds)
            End If
        Next

        ' The line style names come back separated by carriage returns. The Trim below removes any
        ' line feed left on each name.
        Dim lStylesVals() As String = listCatsAll("Lines", True, True, Nothing).Split(vbCr)
        Dim lStyles As New List(Of String)
        Dim lineStyles As New List(Of Element)

        ' Names are compared in lower case. An entry that starts with "<" or has no closing ">"
        ' must equal a complete style name; the others match the end of a name that starts with "<".
        lStyles.Add("<area boundary>")
        lStyles.Add("<room separation>")
        lStyles.Add("<sketch>")
        lStyles.Add("<space separation>")
        lStyles.Add("axis of rotation")
        lStyles.Add("insulation batting lines")
        lStyles.Add("landing center>")
        lStyles.Add("riser>")
        lStyles.Add("run>")
        lStyles.Add("boundary>")
        lStyles.Add("broken section line")

        For cnt = 0 To lStylesVals.GetUpperBound(0)
            Dim l As String = lStylesVals(cnt).Trim
            Try
                ' For example, "<Sketch>" lowercases to the listed "<sketch>" and is excluded.
                ' "<Stair Riser>" starts with "<" and ends with the suffix entry "riser>", so it
                ' is excluded too. Excluded names fall into the empty branch, and errors on a
                ' single name are swallowed so the rest still load.
                If lStyles.Contains(l.ToLower) OrElse (l.StartsWith("<") AndAlso lStyles.Any(Function(s) s.EndsWith(">") AndAlso Not s.StartsWith("<") AndAlso l.ToLower.EndsWith(s))) Then
                Else
                    If Not comboLStyle.Items.Contains(l) Then comboLStyle.Items.Add(l)
                End If

            Catch ex As Exception
            End Try
        Next

        Return True


    End Function
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click, cmdUpd.Click
        ' cmdUpd shares this handler. The settings are always stored; the control file is written
        ' only when changed or onGridUpdate is set, and an upgraded file sets them.
        setvars(True)
    End Sub
    ''' <summary>
    ''' retCancel reports back to setvars and reloadExcel that the user dismissed the browser.
    ''' Choosing the path already shown does nothing. A different path triggers a reload, and a
    ''' reload that fails comes back here, so the user is asked again until a file loads or the
    ''' browser is cancelled.
    ''' </summary>
    Private Sub cmdControlFile_Click(sender As Object, e As EventArgs, Optional ByRef retCancel As Boolean = False) Handles cmdBrowse.Click
        Dim message As String = "File for excel import/export"
        Dim sval As String = browseForExcelFile(tbControlFile.Text, Nothing, False, message, False, True, False)
        If Not sval Is Nothing Then
            If tbControlFile.Text <> sval Then
                tbControlFile.Text = sval
                Me.reloadExcel()
            End If
        Else
            MsgBox("No file selected.")
            retCancel = True
        End If
    End Sub

    ''' <summary>
    ''' changed is raised before setvars(True), so the current lvals are written to the newly chosen
    ''' file even without edits. The file is then reloaded from that path.
    ''' </summary>
    Private Sub cmdSaveAs_Click(sender As Object, e As EventArgs) Handles cmdSaveAs.Click
        Dim message As String = "File for excel import/export"
        Dim sval As String = browseForExcelFile(tbControlFile.Text, Nothing, False, message, True, False, False)
        If Not sval Is Nothing Then
            tbControlFile.Text = sval
            changed = True
            setvars(True)
            reloadExcel()
            changed = False
            onGridUpdate = False
        Else
            MsgBox("No file selected.")
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Converts a control-file array into legends keyed by name. Row 0 is skipped when its first
    ''' cell reads "name" in any case. An array with fewer than two rows returns Nothing. A cell
    ''' that CBool cannot read throws out of this function, and loadExcel then reports the load as
    ''' failed.
    ''' </summary>
    Public Function arraytoMyLegend(ByVal arr As String(,)) As SortedList(Of String, myLegendClass)
        Dim myLegends As New SortedList(Of String, myLegendClass)
        Dim offset As Integer = 0
        If arr(0, 0).ToLower = "name" Then offset = 1
        If arr.GetUpperBound(0) < 1 Then Return Nothing


        Dim newParFormat As Boolean = False
        ' A column 14 header containing "par" marks the older layout, where parameter columns
        ' began five places earlier. parStart is lowered for this conversion and restored in the
        ' Finally block, even when a row throws.
        If arr(0, 14).ToLower.Contains("par") Then
            newParFormat = True
            parStart -= 5
            MsgBox("Updating ARLegend values to NEW TEMPLATE FORMAT." & vbCrLf &
               "Please check values for Page Width & Height, Item Gaps, and X & Y Spacing")
        End If

        Try
        For x As Integer = offset To arr.GetUpperBound(0)
            Dim l As New myLegendClass
            l.Name = arr(x, 0)
            l.ViewTemplate = arr(x, 1)
            l.LegendType = arr(x, 2)
            ' Lengths are stored in internal units, converted from the project display units the
            ' file was written in.
            l.xSpacing = unitsProjtoNative(arr(x, 3), Nothing)
            l.ySpacing = unitsProjtoNative(arr(x, 4), Nothing)
            l.xGap = unitsProjtoNative(arr(x, 5), Nothing)
            l.yGap = unitsProjtoNative(arr(x, 6), Nothing)

            l.SheetSize = arr(x, 7)
            l.dimension = CBool(arr(x, 8))
            l.DimOffset = unitsProjtoNative(arr(x, 9), Nothing)

            l.SortBy = arr(x, 10)
            l.DimStyle = arr(x, 11)
            l.LineStyle = arr(x, 12)
            l.SwapXY = CBool(arr(x, 13))

            Dim pc As Integer
            If Not newParFormat Then
                ' In the current layout the display-unit column 17 is not read back; the project's
                ' present unit code is stamped instead. A wrap-text cell that is missing or cannot
                ' be read becomes True.
                l.OnGrid = CBool(arr(x, 14))
                l.pageWidth = unitsProjtoNative(arr(x, 15), Nothing)
                l.pageHeight = unitsProjtoNative(arr(x, 16), Nothing)
                l.Filter = arr(x, 18)
                Try
                    l.wrapText = CBool(arr(x, 19))

                Catch ex As Exception
                    l.wrapText = True
                End Try

                ' Zero page sizes are replaced with 40 and 30 in internal units.
                If l.pageWidth = 0 Then l.pageWidth = 40
                If l.pageHeight = 0 Then l.pageHeight = 30
                l.displayUnitType = CInt(myForgeasOldInteger(getProjectDisplayUnitType(Nothing, Nothing)))
            Else
                ' The older layout has no on-grid, page size, gap or filter columns, so fixed
                ' values are used. The message above asks the user to check them.
                l.OnGrid = False
                l.pageWidth = 40
                l.pageHeight = 30
                l.xGap = 1
                l.yGap = 1
                l.Filter = ""
                l.displayUnitType = CInt(myForgeasOldInteger(getProjectDisplayUnitType(Nothing, Nothing)))
            End If
            ' Parameters are read from parStart up to the first blank cell; anything after a gap
            ' is ignored.
            For pc = parStart To arr.GetUpperBound(1)
                If String.IsNullOrWhiteSpace(arr(x, pc)) Then Exit For
                l.parametersS.Add(arr(x, pc))
            Next

            l.Preview = getFormattedParsPreview(l)

            ' When a name repeats, the first row wins and each later row with that name only
            ' produces a message.
            If Not myLegends.ContainsKey(l.Name) Then
                myLegends.Add(l.Name, l)
            Else
                MsgBox("Duplicate legend definition ignored: " & l.Name)
            End If
        Next
        Finally
            If newParFormat Then parStart += 5
        End Try

        If newParFormat Then
            onGridUpdate = True
        End If
        Return myLegends
    End Function

    ''' <summary>
    ''' Rows come out in the name order of the SortedList, with no header row, since callers pass
    ''' the header to ExcelWrite separately. Booleans become "True" or "False", which
    ''' arraytoMyLegend reads back with CBool. Cells that are never assigned stay Nothing.
    ''' </summary>
    Public Shared Function myLegendListToArray(ByVal legList As SortedList(Of String, myLegendClass)) As String(,)
        Dim arr(legList.Count - 1, 30) As String

        Dim i As Integer = 0
        For Each l As myLegendClass In legList.Values
            arr(i, 0) = l.Name
            arr(i, 1) = l.ViewTemplate
            arr(i, 2) = l.LegendType
            arr(i, 3) = unitsNativetoProjDisplay(l.xSpacing, Nothing, 2)
            arr(i, 4) = unitsNativetoProjDisplay(l.ySpacing, Nothing, 2)
            arr(i, 5) = unitsNativetoProjDisplay(l.xGap, Nothing, 2)
            arr(i, 6) = unitsNativetoProjDisplay(l.yGap, Nothing, 2)
            arr(i, 7) = l.SheetSize
            arr(i, 8) = l.dimension
            arr(i, 9) = unitsNativetoProjDisplay(l.DimOffset, Nothing, 2)

            arr(i, 10) = l.SortBy
            arr(i, 11) = l.DimStyle
            arr(i, 12) = l.LineStyle
            arr(i, 13) = l.SwapXY
            arr(i, 14) = l.OnGrid
            arr(i, 15) = unitsNativetoProjDisplay(l.pageWidth, Nothing, 2)
            arr(i, 16) = unitsNativetoProjDisplay(l.pageHeight, Nothing, 2)
            ' The unit code is saved with each row so that loadExcel can detect a file written
            ' under different project units.
            arr(i, 17) = l.displayUnitType
            arr(i, 18) = l.Filter
            arr(i, 19) = l.wrapText

            Dim pc As Integer = parStart
            For Each itm As String In l.parametersS
                arr(i, pc) = itm
                pc += 1
            Next
            i += 1
        Next
        Return arr
    End Function

    ''' <summary>
    ''' Reads the control file, then converts units, inserts missing columns, parses the rows into
    ''' lvals and rebuilds the template-name list. It returns False when the user declines a unit
    ''' mismatch or when any step throws. A missing file instead creates a template with a name
    ''' prompt.
    ''' </summary>
    Private Function loadExcel(ByVal filename As String) As Boolean
        Try
            If IO.File.Exists(filename) Then

                Dim xdata As Object = ExcelRead(filename, 0, 0, False, -1, "", False, False, False, False, "Select Sheet")
                Dim vals(,) As String = CType(xdata, String(,))

                'check units
                Dim uType As String = myForgeasOldInteger(getProjectDisplayUnitType(Nothing, Nothing)).ToString
                Dim utype_ft As Autodesk.Revit.DB.ForgeTypeId = getProjectDisplayUnitType(Nothing, Nothing)
                ' The unit check only runs when column 17 is headed "Display Unit". A file holding
                ' just the header returns True at once, and lvals is left as it was.
                If vals.GetUpperBound(1) >= 17 Then
                    If vals(0, 17) = "Display Unit" Then
                        If vals.GetUpperBound(0) < 1 Then Return True
                        ' Only row 1's unit code is compared and used as the source unit for every
                        ' row.
                        If uType <> vals(1, 17) Then
                            If vbYes <> MsgBox("This excel file " & myWrap(filename, """", False, False) & " is not appropriate for the units used in this project. " & myRepeat(vbCrLf, 2) & "This may cause issues with unit conversion. Continue loading?", vbYesNo) Then Return False
                            For x = 1 To vals.GetUpperBound(0)
                                Dim ind As Integer = 3
                                ' The converted columns are 3 to 6 (spacing and gaps), 9 (dim
                                ' offset), and 15 and 16 (page width and height). Each one goes
                                ' from the file's unit to the project's unit. Column 17 is then
                                ' restamped, and changed is raised so the next save stores the
                                ' converted numbers.
                                Dim utype_old As Autodesk.Revit.DB.ForgeTypeId = myIntegerAsForgeTypeId(CInt(vals(1, 17)))
                                vals(x, ind) = CStr(Autodesk.Revit.DB.UnitUtils.Convert(CDbl(vals(x, ind)), utype_old, utype_ft)) : ind += 1
                                vals(x, ind) = CStr(Autodesk.Revit.DB.UnitUtils.Convert(CDbl(vals(x, ind)), utype_old, utype_ft)) : ind += 1
                                vals(x, ind) = CStr(Autodesk.Revit.DB.UnitUtils.Convert(CDbl(vals(x, ind)), utype_old, utype_ft)) : ind += 1
                                vals(x, ind) = CStr(Autodesk.Revit.DB.UnitUtils.Convert(CDbl(vals(x, ind)), utype_old, utype_ft)) : ind += 1

                                ind = 9
                                vals(x, ind) = CStr(Autodesk.Revit.DB.UnitUtils.Convert(CDbl(vals(x, ind)), utype_old, utype_ft)) : ind += 1

                                ind = 15
                                vals(x, ind) = CStr(Autodesk.Revit.DB.UnitUtils.Convert(CDbl(vals(x, ind)), utype_old, utype_ft)) : ind += 1
                                vals(x, ind) = CStr(Autodesk.Revit.DB.UnitUtils.Convert(CDbl(vals(x, ind)), utype_old, utype_ft)) : ind += 1
                            Next
                            For x = 1 To vals.GetUpperBound(0)
                                vals(x, 17) = CStr(CInt(uType))
                            Next
                            changed = True
                        End If
                    End If
                End If
                ' A file without the Filter column gets one inserted at 18, and every later column
                ' shifts right by one. For example, the old column 18 becomes 19. Saving the
                ' upgraded file is optional, but the upgraded array is used either way.
                If vals(0, 18) <> "Filter" Then
                    Dim nvals(vals.GetUpperBound(0), vals.GetUpperBound(1) + 1) As String
                    initArray(nvals, "", False)
                    For x = 0 To vals.GetUpperBound(0)
                        For y = 0 To 17
                            nvals(x, y) = vals(x, y)
                        Next
                        For y = 18 To vals.GetUpperBound(1)
                            nvals(x, y + 1) = vals(x, y)
                        Next
                        nvals(0, 18) = "Filter"
                    Next
                    vals = nvals
                    If vbYes = MsgBox("Updated old format ARLegend control file. Save?", vbYesNo) Then
                        ExcelWrite(filename, nvals, Nothing, True, False, False, Nothing, False, False, True, Nothing, False, False, ":")
                    End If
                End If

                ' In the same way, a Wrap Text column is inserted at 19, and each data row is set
                ' to "True".
                If vals(0, 19) <> "Wrap Text" Then
                    Dim nvals(vals.GetUpperBound(0), vals.GetUpperBound(1) + 1) As String
                    initArray(nvals, "", False)
                    For x = 0 To vals.GetUpperBound(0)
                        For y = 0 To 18
                            nvals(x, y) = vals(x, y)
                        Next
                        For y = 19 To vals.GetUpperBound(1)
                            nvals(x, y + 1) = vals(x, y)
                        Next
                        nvals(0, 19) = "Wrap Text"
                        If x <> 0 Then nvals(x, 19) = "True"
                    Next
                    vals = nvals
                    If vbYes = MsgBox("Updated old format ARLegend control file to include 'Wrap Text'. Save?", vbYesNo) Then
                        ExcelWrite(filename, nvals, Nothing, True, False, False, Nothing, False, False, True, Nothing, False, False, ":")
                    End If
                End If
                lvals = arraytoMyLegend(vals)

                ' The typed template name is kept so the same template can be reselected after the
                ' list is rebuilt from lvals.
                Dim custText As String = comboLegTemplateName.Text
                comboLegTemplateName.Items.Clear()
                For Each l As myLegendClass In lvals.Values
                    comboLegTemplateName.Items.Add(l.Name)
                Next
                ' Handlers are attached before the name is set, so the selection event can load
                ' the values. The explicit loadVals call then loads them whether or not the event
                ' fired.
                startHandlers()
                If comboLegTemplateName.Items.IndexOf(custText) > -1 Then
                    comboLegTemplateName.Text = custText ' this fires and calls the function
                    comboLeg_SelectedIndexChanged(Nothing, Nothing)
                End If
            Else
                cmdNewTemplate_Click(Nothing, Nothing)
            End If
            Return True
        Catch ex As Exception
            ' The error is logged and False is returned. Callers respond by offering the file
            ' browser.
            writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, False, False)
            Return False
        End Try
    End Function

    Private Sub comboLeg_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        loadVals(comboLegTemplateName.SelectedIndex)
    End Sub

    ''' <summary>
    ''' Only runs once the form is visible, so text set during construction is ignored. TextChanged
    ''' fires on each edit, so the new-template prompt opens as soon as the typed text matches no
    ''' item.
    ''' </summary>
    Private Sub comboLegTemplateName_TextChanged(sender As Object, e As EventArgs)
        If Not Me.Visible Then Exit Sub
        If Not String.IsNullOrWhiteSpace(comboLegTemplateName.Text) Then
            If Not comboLegTemplateName.Items.Contains(comboLegTemplateName.Text) Then
                cmdNewTemplate_Click(Nothing, Nothing, True)
                changed = True

            End If
        End If
    End Sub
    ''' <summary>
    ''' Before switching, pending edits are stored back by putting currentLeg in place of the entry
    ''' under its name. The template is then looked up by the combo box text, which must be a key of
    ''' lvals.
    ''' </summary>
    Private Sub loadVals(cnt As Integer)

        If changed Then
            If currentLeg.Name IsNot Nothing Then
                lvals.Remove(currentLeg.Name)
                lvals.Add(currentLeg.Name, currentLeg)
            End If
        End If

        cnt = cnt + 1
        currentLeg = lvals(comboLegTemplateName.Text)

        comboViewTemplate.Text = currentLeg.ViewTemplate

        ' An empty template view name stops here, so the remaining controls keep the values they
        ' showed before.
        If comboViewTemplate.Text = "" Then Exit Sub
        If Not lastwarning = comboViewTemplate.Text Then
            Dim view As View = Nothing
            ' Names of two characters or fewer never produce a warning. When the view is found,
            ' its scale is shown in the group title.
            If Not chkViewExists_Delete(comboViewTemplate.Text, False, view, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing) And comboViewTemplate.Text.Length > 2 Then
                MsgBox("Template View " & wrap(comboViewTemplate.Text, False, False, ",") & " does not exist. Please create.")
                lastwarning = comboViewTemplate.Text
            End If
            If view IsNot Nothing Then
                GroupBox3.Text = "Legend Layout : Scale = 1:" & view.Scale
            End If
        Else
            lastwarning = ""
        End If

        ' The switchable handlers are detached while the controls are filled, so those writes
        ' neither feed back into currentLeg nor raise changed. Handlers bound with Handles, such
        ' as the sheet size and the check boxes, still run and can raise changed.
        startHandlers(True)
        comboLegType.Text = currentLeg.LegendType

        tbX.Text = unitsNativetoProjDisplay(currentLeg.xSpacing, Nothing, 2)
        tbY.Text = unitsNativetoProjDisplay(currentLeg.ySpacing, Nothing, 2)
        tbXGap.Text = unitsNativetoProjDisplay(currentLeg.xGap, Nothing, 2)
        tbYGap.Text = unitsNativetoProjDisplay(currentLeg.yGap, Nothing, 2)

        comboSS.Text = currentLeg.SheetSize


        cbDim.Checked = currentLeg.dimension
        cbWrapText.Checked = currentLeg.wrapText
        tbDimOffset.Text = unitsNativetoProjDisplay(currentLeg.DimOffset, Nothing, 2)

        comboSortPar.Text = currentLeg.SortBy

        comboDStyle.Text = currentLeg.DimStyle
        ' If the stored style is not in the list, the first entry is shown, or "No Entries" when
        ' the list is empty.
        setComboEntry(comboDStyle, currentLeg.DimStyle)

        comboLStyle.Text = currentLeg.LineStyle
        setComboEntry(comboLStyle, currentLeg.LineStyle)

        cbSwapXY.Checked = currentLeg.SwapXY
        cbOnGrid.Checked = currentLeg.OnGrid
        tbPageWidth.Text = unitsNativetoProjDisplay(currentLeg.pageWidth, Nothing, 2)
        tbPageHeight.Text = unitsNativetoProjDisplay(currentLeg.pageHeight, Nothing, 2)

        tbPars.Text = currentLeg.Preview
        tbFilter.Text = currentLeg.Filter
        tbUnits.Text = currentLeg.displayUnitType
        tbFilter.Text = currentLeg.Filter

        ' The stored parameter cells are joined with rowSplit and split again into fmtPars. The
        ' sort list is then rebuilt from the first field of each entry. SortBy is applied again
        ' after the rebuild because the list was replaced.
        Dim tempstr As String = ""
        For Each pa As String In currentLeg.parametersS
            tempstr &= pa & rowSplit
        Next

        fmtPars = stringToArrayNoTrim(tempstr, False, rowSplit, fieldsplit, -1, -1)

        array2combo(comboSortPar, fmtPars)
        comboSortPar.Text = currentLeg.SortBy

        Me.Refresh()
        startHandlers(False)

    End Sub

    ''' <summary>
    ''' For example, asking for "Dash" when the items are "Solid" and "Hidden" shows "Solid".
    ''' </summary>
    Public Shared Function setComboEntry(ByRef cb As ComboBox, val As String)

        If cb.Items.Contains(val) Then
            cb.Text = val
        Else
            If cb.Items.Count > 0 Then
                cb.Text = cb.Items(0).ToString()
            Else
                cb.Text = "No Entries"
            End If
        End If
    End Function
    ''' <summary>
    ''' These 24 names fix the column indices used throughout: Display Unit at 17, Filter at 18,
    ''' Wrap Text at 19, and Par1 to Par4 at 20 to 23. loadExcel detects older files by checking for
    ''' these header names.
    ''' </summary>
    Public Shared Function legendFileHeader() As String()
        Return stringToSingleArray("Name|Template View|Legend Type|Spacing X|Spacing Y|xGap|yGap|SheetSize|Dimension|Dim Offset|SortBy|Dim Style|LineStyle|SwapXY|OnGrid|Page Width|Page Height|Display Unit|Filter|Wrap Text|Par1|Par2|Par3|Par4", "|")
    End Function
    ''' <summary>
    ''' Builds one row from the current control values. With no file yet, a header row is added and
    ''' a new file is written. Otherwise the row is appended to the existing file. With prompt set,
    ''' the user must pick a name not already in lvals, and cancelling offers "Exported Item", which
    ''' repeats the loop if that name is taken. Without a prompt the name is "Doors".
    ''' </summary>
    Private Sub cmdNewTemplate_Click(sender As Object, e As EventArgs, Optional ByVal prompt As Boolean = True) Handles cmdNewTemplate.Click
        Dim templ(0, 50) As String
        Dim defaultCnt As Integer = 0

        If Not IO.File.Exists(tbControlFile.Text) Then
            ReDim templ(1, 50)
            templ(0, 0) = "Name"
            templ(0, 1) = "Template View"
            templ(0, 2) = "Legend Type"
            templ(0, 3) = "Spacing X"
            templ(0, 4) = "Spacing Y"
            templ(0, 5) = "xGap"
            templ(0, 6) = "yGap"
            templ(0, 7) = "SheetSize"
            templ(0, 8) = "Dimension"
            templ(0, 9) = "Dimension Offset"
            templ(0, 10) = "Sort by"
            templ(0, 11) = "Dim Style"
            templ(0, 12) = "Line Style"
            templ(0, 13) = "Swap XY"
            templ(0, 14) = "On Grid"
            templ(0, 15) = "Page Width"
            templ(0, 16) = "Page Height"
            templ(0, 17) = "Display Unit"
            templ(0, 18) = "Filter"
            templ(0, 19) = "Wrap Text"

            ' The new file gets parameter headers Par1 to Par10, starting at column parStart.
            For cnt = 1 To 10
                templ(0, cnt + parStart - 1) = "Par" & cnt.ToString
            Next
            defaultCnt = 1
        End If

        Dim legname As String = "Doors"
        If prompt Then
            Dim myForm As InputLineForm
            Do
                myForm = New InputLineForm("Template Name Form", "New Legend Template Name")
                myForm.TextBox1.Text = comboLegTemplateName.Text
                myForm.ShowDialog()

                If myForm.DialogResult = DialogResult.OK Then
                    legname = myForm.TextBox1.Text
                Else
                    legname = "Exported Item"
                End If
                If Not lvals.ContainsKey(legname) Then Exit Do
                MsgBox("Template name is already in use. Please try a new name.")
            Loop

            ' The current legend object is reused under the new name; a new one is created only
            ' when none is current.
            Dim newleg = currentLeg
            If newleg Is Nothing Then
                newleg = New myLegendClass
            End If
            newleg.Name = legname
            lvals.Add(legname, newleg)
            currentLeg = newleg
        End If

        ' Values are copied as the text shown, which is in display units, matching the units
        ' arraytoMyLegend expects when reading.
        templ(defaultCnt, 0) = legname
        templ(defaultCnt, 1) = comboViewTemplate.Text
        templ(defaultCnt, 2) = comboLegType.Text
        templ(defaultCnt, 3) = tbX.Text
        templ(defaultCnt, 4) = tbY.Text
        templ(defaultCnt, 5) = tbXGap.Text
        templ(defaultCnt, 6) = tbYGap.Text
        templ(defaultCnt, 7) = comboSS.Text
        templ(defaultCnt, 8) = cbDim.Checked.ToString
        templ(defaultCnt, 9) = tbDimOffset.Text
        templ(defaultCnt, 10) = comboSortPar.Text
        templ(defaultCnt, 11) = comboDStyle.Text
        templ(defaultCnt, 12) = comboLStyle.Text
        templ(defaultCnt, 13) = cbSwapXY.Checked
        templ(defaultCnt, 14) = cbOnGrid.Checked
        templ(defaultCnt, 15) = tbPageWidth.Text
        templ(defaultCnt, 16) = tbPageHeight.Text
        templ(defaultCnt, 17) = myForgeasOldInteger(getProjectDisplayUnitType(Nothing, Nothing)).ToString
        templ(defaultCnt, 18) = tbFilter.Text
        templ(defaultCnt, 19) = cbWrapText.Checked
        ' Every new row starts with four sample parameters: family, type, width and height.
        templ(defaultCnt, parStart) = parsFormatForm.getFormattedParString("Family Name", 0, "Family: ", "myFamily", "", False, True, 0)
        templ(defaultCnt, parStart + 1) = parsFormatForm.getFormattedParString("Name", 0, "Type: ", "myType", "", False, True, 0)

        templ(defaultCnt, parStart + 2) = parsFormatForm.getFormattedParString("Width", 0, "Width: ", "900", "", False, True, 2)
        templ(defaultCnt, parStart + 3) = parsFormatForm.getFormattedParString("Height", 0, "Height: ", "2100", "", False, True, 2)

        ' If the new file cannot be written, the path is reset to the default workbook and the
        ' settings are saved before returning.
        If defaultCnt = 1 Then
            If Not ExcelWrite(tbControlFile.Text, templ, Nothing, False, False, False, Nothing, True, False, True, Nothing, False, False, ":") Then
                MsgBox("Invalid file name " & wrap(tbControlFile.Text, False, False, ",") & ". Resetting to default.")
                tbControlFile.Text = Command.arSaveTo & "ARLegend.xlsx"
                setvars(True)
                Exit Sub
            End If
        Else
            ExcelAddToVals(tbControlFile.Text, templ, False)
        End If

        ' Reloading picks up the added row. The new name is then selected, and changed is raised
        ' so the row is saved.
        reloadExcel(legname)
        If Not comboLegTemplateName.Items.Contains(legname) Then
            comboLegTemplateName.Items.Add(legname)
        End If
        comboLegTemplateName.Text = legname
        comboLegTemplateName.SelectedItem = legname
        changed = True
    End Sub
    ''' <summary>
    ''' Returns False when the user cancels the file browser after a failed load, or when the
    ''' reload throws.
    ''' </summary>
    Private Function reloadExcel(Optional ByVal selVal As String = "") As Boolean
        ' The selection is remembered and the handlers are detached before the file is parsed. The
        ' flags are cleared, so only a unit change or layout upgrade made during this load marks
        ' the data dirty.
        Try
            Dim selIdx As Integer = comboLegTemplateName.SelectedIndex
            Dim selText As String = comboLegTemplateName.Text

            startHandlers(True)
            Dim filecanc As Boolean = False
            changed = False
            onGridUpdate = False
            If Not loadExcel(tbControlFile.Text) Then
                cmdControlFile_Click(Nothing, Nothing, filecanc)
                If filecanc Then
                    startHandlers(False)
                    Return False
                End If
            End If

            startHandlers(False)
            ' The text is cleared first, so that setting the same name again still counts as a
            ' change.
            If comboLegTemplateName.Items.Contains(selVal) Then
                comboLegTemplateName.Text = ""
                comboLegTemplateName.Text = selVal
            End If
            ' If nothing got selected, the old index is restored when it still exists. In VB a
            ' missing item compares equal to "", so no selection also falls back to index 0. An
            ' empty list makes that assignment throw, and the Catch logs it.
            If comboLegTemplateName.SelectedIndex = -1 AndAlso selIdx < comboLegTemplateName.Items.Count Then comboLegTemplateName.SelectedIndex = selIdx
            If comboLegTemplateName.SelectedItem = "" Then comboLegTemplateName.SelectedIndex = 0
        Catch ex As Exception
            writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, False, False)
            startHandlers(False)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Pending edits are written first, so the workbook opened in Excel shows them. Reloading
    ''' afterwards brings any edits made in Excel back into the form.
    ''' </summary>
    Private Sub cmdOpen_Click(sender As Object, e As EventArgs) Handles cmdOpen.Click
        If changed = True Then setvars(True)

        If IO.File.Exists(tbControlFile.Text) Then
            ExcelOpen(tbControlFile.Text, False, True)
            If MsgBox("Reload excel file?", vbYesNo) = vbYes Then
                reloadExcel(comboLegTemplateName.Text)
            End If
        Else
            MsgBox(tbControlFile.Text & " does not exist. Use the export option.")
        End If

    End Sub
    ''' <summary>
    ''' Unlike loadVals, this check only accepts legend views. It warns on every selection of a
    ''' missing name longer than two characters.
    ''' </summary>
    Private Sub lbViewTemplate_SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim view As View = Nothing
#Disable Warning BC42016
        If Not chkViewExists_Delete(comboViewTemplate.Text, False, view, ViewType.Legend, Nothing, False, Nothing, Nothing, Nothing) And comboViewTemplate.Text.Length > 2 Then
            MsgBox("Template View " & wrap(comboViewTemplate.Text, False, False, ",") & " does not exist. Please create.")
        End If
#Enable Warning BC42016
        currentLeg.ViewTemplate = comboViewTemplate.Text
        If view IsNot Nothing Then
            GroupBox3.Text = "Legend Layout : Scale = 1:" & view.Scale
        End If
        changed = True
    End Sub
    Private Sub lbLegType_SelectedIndexChanged(sender As Object, e As EventArgs)
        currentLeg.LegendType = comboLegType.Text
        changed = True
    End Sub
    Private Sub tbFilter_TextChanged(sender As Object, e As EventArgs)
        currentLeg.Filter = tbFilter.Text
        changed = True
    End Sub
    ''' <summary>
    ''' After the parameters change, the sort list is refilled. If the previous sort parameter is
    ''' gone, the first entry is chosen with a message; for example, a removed "Width" gives way to
    ''' the first remaining parameter.
    ''' </summary>
    Private Sub tbPars_TextChanged(sender As Object, e As EventArgs)
        Dim curt As String = comboSortPar.Text

        array2combo(comboSortPar, fmtPars)
        comboSortPar.Text = curt

        If comboSortPar.SelectedIndex < 0 And curt <> "" Then
            MsgBox("Resetting " & wrap("Sort By Parameter", False, False, ",") & " field. " & curt & " no longer valid.")
            comboSortPar.SelectedIndex = 0
        End If

        currentLeg.SortBy = comboSortPar.Text
        changed = True
    End Sub
    ''' <summary>
    ''' Bound to Leave, not TextChanged. Text that cannot be converted leaves the old spacing in
    ''' place, but changed is still raised and the sheet area is recalculated.
    ''' </summary>
    Private Sub tbX_TextChanged(sender As Object, e As EventArgs) Handles tbX.Leave
        Try
            currentLeg.xSpacing = unitsProjtoNative(tbX.Text, Nothing)
        Catch ex As Exception
        End Try

        changed = True
        rowAndColCalculator()
    End Sub
    Private Sub tbY_TextChanged(sender As Object, e As EventArgs) Handles tbY.Leave
        Try
            currentLeg.ySpacing = unitsProjtoNative(tbY.Text, Nothing)
        Catch ex As Exception
        End Try
        changed = True
        rowAndColCalculator()
    End Sub
    Private Sub tbPageWidth_TextChanged(sender As Object, e As EventArgs) Handles tbPageWidth.Leave
        Try
            currentLeg.pageWidth = unitsProjtoNative(tbPageWidth.Text, Nothing)
        Catch ex As Exception
        End Try
        changed = True
        rowAndColCalculator()
    End Sub
    ''' <summary>
    ''' Copies the "width:height" text from tbRowsCols into the page size boxes, then pushes both
    ''' into currentLeg.
    ''' </summary>
    Private Sub CopyToPageWidthHeightToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToPageWidthHeightToolStripMenuItem.Click

        Dim vals() As String = tbRowsCols.Text.Split(":")

        tbPageWidth.Text = vals(0)
        tbPageHeight.Text = vals(1)
        tbPageHeight_TextChanged(Nothing, Nothing)
        tbPageWidth_TextChanged(Nothing, Nothing)
        changed = True
    End Sub
    Private Sub tbPageHeight_TextChanged(sender As Object, e As EventArgs) Handles tbPageHeight.Leave
        Try
            currentLeg.pageHeight = unitsProjtoNative(tbPageHeight.Text, Nothing)
        Catch ex As Exception
        End Try
        changed = True
        rowAndColCalculator()
    End Sub
    Private Sub tbXGap_TextChanged(sender As Object, e As EventArgs) Handles tbXGap.Leave
        Try
            currentLeg.xGap = unitsProjtoNative(tbXGap.Text, Nothing)
        Catch ex As Exception
        End Try
        changed = True
    End Sub
    Private Sub tbyGap_TextChanged(sender As Object, e As EventArgs) Handles tbYGap.Leave
        Try
            currentLeg.yGap = unitsProjtoNative(tbYGap.Text, Nothing)
        Catch ex As Exception
        End Try
        changed = True
    End Sub
    ''' <summary>
    ''' Pushes all six spacing, gap and page boxes into currentLeg at once.
    ''' </summary>
    Private Sub forceupdate()

        tbX_TextChanged(Nothing, Nothing)
        tbY_TextChanged(Nothing, Nothing)
        tbXGap_TextChanged(Nothing, Nothing)
        tbyGap_TextChanged(Nothing, Nothing)
        tbPageWidth_TextChanged(Nothing, Nothing)
        tbPageHeight_TextChanged(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Always attached, unlike the selection handler, so typing a size also updates currentLeg and
    ''' recalculates the sheet area.
    ''' </summary>
    Private Sub comboSS_TextChanged(sender As Object, e As EventArgs) Handles comboSS.TextChanged
        currentLeg.SheetSize = comboSS.Text
        changed = True
        rowAndColCalculator()
    End Sub
    Private Sub cbWrapText_CheckedChanged(sender As Object, e As EventArgs) Handles cbWrapText.CheckedChanged
        currentLeg.wrapText = cbWrapText.Checked.ToString
        ' A Nothing sender marks a programmatic call, which does not raise changed.
        If sender IsNot Nothing Then changed = True
    End Sub

    ''' <summary>
    ''' Dimension style, line style and offset can only be edited while dimensioning is on.
    ''' </summary>
    Private Sub cbDim_CheckedChanged(sender As Object, e As EventArgs) Handles cbDim.CheckedChanged
        currentLeg.dimension = cbDim.Checked.ToString
        If sender IsNot Nothing Then changed = True
        If cbDim.Checked = True Then
            comboDStyle.Enabled = True
            comboLStyle.Enabled = True
            tbDimOffset.Enabled = True
        Else
            comboDStyle.Enabled = False
            comboLStyle.Enabled = False
            tbDimOffset.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Returns the one-based position of the typed name, or 0 when it is not in the list. For
    ''' example, the second item gives 2.
    ''' </summary>
    Private Function getTemplateIdx() As Integer
        Return comboLegTemplateName.Items.IndexOf(comboLegTemplateName.Text) + 1
    End Function
    Private Sub tbDimOffset_TextChanged(sender As Object, e As EventArgs) Handles tbDimOffset.Leave
        Try
            currentLeg.DimOffset = unitsProjtoNative(tbDimOffset.Text, Nothing)
        Catch ex As Exception
        End Try
        changed = True
    End Sub
    Private Sub ComboSort_SelectedIndexChanged(sender As Object, e As EventArgs)
        currentLeg.SortBy = comboSortPar.Text
        changed = True
    End Sub
    Private Sub ComboDStyle_SelectedIndexChanged(sender As Object, e As EventArgs)
        currentLeg.DimStyle = comboDStyle.Text
        changed = True
    End Sub

    Private Sub comboLStyle_SelectedIndexChanged(sender As Object, e As EventArgs)
        currentLeg.LineStyle = comboLStyle.Text
        changed = True
    End Sub
    Private Sub cbSwapXY_CheckedChanged(sender As Object, e As EventArgs) Handles cbSwapXY.CheckedChanged
        currentLeg.SwapXY = cbSwapXY.Checked
        changed = True
        lockFields()
    End Sub
    Private Sub cbOnGrid_CheckedChanged(sender As Object, e As EventArgs) Handles cbOnGrid.CheckedChanged
        currentLeg.OnGrid = cbOnGrid.Checked
        changed = True
        lockFields()
    End Sub
    ''' <summary>
    ''' Off the grid, both spacing boxes are disabled. On the grid, only X can be edited, or only Y
    ''' when the axes are swapped.
    ''' </summary>
    Private Sub lockFields()
        If cbOnGrid.Checked Then
            If cbSwapXY.Checked = True Then
                tbY.Enabled = True
                tbX.Enabled = False
            Else
                tbY.Enabled = False
                tbX.Enabled = True
            End If
        Else
            tbX.Enabled = False
            tbY.Enabled = False
        End If
    End Sub
    Private Sub comboSS_SelectedIndexChanged(sender As Object, e As EventArgs)
        rowAndColCalculator()
        changed = True
    End Sub
    Private Sub tbControlFile_DoubleClick(sender As Object, e As EventArgs) Handles tbControlFile.MouseDoubleClick
        ArExplorerSelFile(tbControlFile.Text, 0)
    End Sub
    ''' <summary>
    ''' Cancel still saves the settings and writes any pending legend changes before the flags are
    ''' cleared.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        setvars(True)
        changed = False
        onGridUpdate = False
    End Sub
    ''' <summary>
    ''' Shows the usable legend area as "x:y" in display units: the clear sheet size multiplied by
    ''' the template view's scale. Named sizes come from sheetSize with a 0.33 margin. "Family:Type"
    ''' entries use the title block's clear area with no margin. The scale defaults to 50 when no
    ''' template view is found. Example: sizes 2.0 and 1.5 at scale 50 give (2.0-0.33)*50 = 83.5 and
    ''' (1.5-0.33)*50 = 58.5.
    ''' </summary>
    Private Function rowAndColCalculator() As String
        Dim x As Integer = 0

        Dim sizes() As Double = sheetSize(comboSS.Text)
        Dim unFound As Boolean = False
        If comboSS.Text.Contains(":") Then
            Dim ss As FamilySymbol = getTblockFamily(comboSS.Text, False, Nothing)
            If ss IsNot Nothing Then
                Dim resultcol As myTblockSizeClass
                resultcol = zoneViews.getTblockClearAreas(ss, zoneViews.SheetSizeDeterminedby.NotFound, Nothing)
                sizes = {resultcol.XClear, resultcol.YClear}
                unFound = True
            End If
        End If
        ' An unknown size name with no title block match leaves tbRowsCols unchanged.
        If sizes Is Nothing Then Exit Function

        Dim marginArea As Double = 0.33 ' this value is in feet although Revit elements are in internal units
        Dim legmax As Double = 50
        If unFound Then marginArea = 0
        Dim leg = getViewByName(comboViewTemplate.Text, Nothing, ViewType.Legend, False, True)
        If leg IsNot Nothing Then legmax = leg.Scale

        Dim xClear As Double = (sizes(0) - marginArea) * legmax
        Dim yClear As Double = (sizes(1) - marginArea) * legmax
        tbRowsCols.Text = unitsNativetoProjDisplay(xClear, Nothing, 2) & ":" & unitsNativetoProjDisplay(yClear, Nothing, 2)
    End Function
    ''' <summary>
    ''' An empty string leaves the items untouched and returns 0. A split string returns the last
    ''' index, so "a,b,c" adds three items and returns 2. A single value returns 1.
    ''' </summary>
    Public Shared Function str2combo(cb As ComboBox, str As String, Optional splitchar As String = ",") As Integer
        If str.Length = 0 Then Return 0
        cb.Items.Clear()
        If str.Contains(splitchar) Then
            Dim vals() As String = str.Split(splitchar)
            For x = 0 To vals.GetUpperBound(0)
                cb.Items.Add(vals(x))
            Next
            Return vals.GetUpperBound(0)
        End If
        cb.Items.Add(str)
        Return 1
    End Function
    ''' <summary>
    ''' Adds the non-blank first field of each row; a Nothing array leaves the items untouched.
    ''' </summary>
    Public Shared Function array2combo(cb As ComboBox, str As String(,))
        If str Is Nothing Then Return 0
        cb.Items.Clear()
        For x = 0 To str.GetUpperBound(0)

            If Not String.IsNullOrWhiteSpace(str(x, 0)) Then
                cb.Items.Add(str(x, 0))
            End If
        Next
    End Function

    ''' <summary>
    ''' Attaches or detaches the handlers that programmatic loads must not trigger. eventCnt limits
    ''' this to one attach and one detach, so it does not count nesting: a single enable undoes any
    ''' number of disables.
    ''' </summary>
    Private Function startHandlers(Optional ByVal disable As Boolean = False) As Boolean
        ' startup the event handlers
        If disable Then
            If eventCnt = 0 Then Exit Function

            RemoveHandler comboSS.SelectedIndexChanged, AddressOf comboSS_SelectedIndexChanged
            RemoveHandler tbPars.TextChanged, AddressOf tbPars_TextChanged
            RemoveHandler tbFilter.TextChanged, AddressOf tbFilter_TextChanged
            RemoveHandler comboSortPar.SelectedIndexChanged, AddressOf ComboSort_SelectedIndexChanged
            RemoveHandler comboDStyle.SelectedIndexChanged, AddressOf ComboDStyle_SelectedIndexChanged
            RemoveHandler comboLStyle.SelectedIndexChanged, AddressOf comboLStyle_SelectedIndexChanged

            RemoveHandler comboViewTemplate.SelectedIndexChanged, AddressOf lbViewTemplate_SelectedIndexChanged
            RemoveHandler comboLegType.SelectedIndexChanged, AddressOf lbLegType_SelectedIndexChanged
            RemoveHandler comboLegTemplateName.SelectedIndexChanged, AddressOf comboLeg_SelectedIndexChanged
            RemoveHandler comboLegTemplateName.TextChanged, AddressOf comboLegTemplateName_TextChanged

            eventCnt -= 1
        Else
            If eventCnt > 0 Then Exit Function

            AddHandler comboSS.SelectedIndexChanged, AddressOf comboSS_SelectedIndexChanged
            AddHandler tbPars.TextChanged, AddressOf tbPars_TextChanged
            AddHandler tbFilter.TextChanged, AddressOf tbFilter_TextChanged
            AddHandler comboSortPar.SelectedIndexChanged, AddressOf ComboSort_SelectedIndexChanged
            AddHandler comboDStyle.SelectedIndexChanged, AddressOf ComboDStyle_SelectedIndexChanged
            AddHandler comboLStyle.SelectedIndexChanged, AddressOf comboLStyle_SelectedIndexChanged

            AddHandler comboViewTemplate.SelectedIndexChanged, AddressOf lbViewTemplate_SelectedIndexChanged
            AddHandler comboLegType.SelectedIndexChanged, AddressOf lbLegType_SelectedIndexChanged
            AddHandler comboLegTemplateName.SelectedIndexChanged, AddressOf comboLeg_SelectedIndexChanged
            AddHandler comboLegTemplateName.TextChanged, AddressOf comboLegTemplateName_TextChanged

            eventCnt += 1
        End If
    End Function

    ''' <summary>
    ''' Runs once when the form first appears. If gapChanged is set, the X and Y spacing boxes are
    ''' re-read into currentLeg and the data is marked for saving.
    ''' </summary>
    Private Sub ARScheduleForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If gapChanged Then
            gapChanged = False
            tbX_TextChanged(Nothing, Nothing)
            tbY_TextChanged(Nothing, Nothing)
            changed = True
        End If
    End Sub
End Class
