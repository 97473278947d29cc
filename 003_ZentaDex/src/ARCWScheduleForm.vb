' Edits the curtain-wall legend templates used by the ARCWSchedule command. Each template is a
' myCWLegendClass row kept in ARCWSchedule.lvals under its name, and ARCWSchedule.currentLeg is
' the row being edited. setvars(False) fills the pick lists from the model and restores saved
' control values through getSetStrVar. loadExcel then reads the control file, arraytoMyLegend
' turns its rows into legend objects, and loadVals copies the chosen row into the controls.
' Control handlers write edits back into currentLeg and raise the shared changed flag, and
' setvars(True) writes every row back through myLegendListToArray when changed or onGridUpdate is
' set.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
''' <summary>
''' Manual transaction mode means any model change made during the command needs its own
''' Transaction; the code in this form never opens one itself.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual),
Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class ARCWScheduleForm
    ''' <summary>
    ''' Dirty flag shared by the whole form. Almost every handler sets it, and writes or reloads
    ''' clear it. It decides whether setvars(True) rewrites the control file and whether loadVals
    ''' stores currentLeg back into lvals before switching rows.
    ''' </summary>
    Public Shared changed As Boolean = False

    ''' <summary>
    ''' Public so other code can ask for a rewrite of the control file. This form only reads it,
    ''' treats it like changed, and clears it after a write or reload.
    ''' </summary>
    Public Shared onGridUpdate As Boolean = False

    ''' <summary>
    ''' Consumed once by the Shown handler, which turns it into changed so that the next save writes
    ''' the file.
    ''' </summary>
    Public Shared gapChanged As Boolean = False
    Public Shared lastwarning As String = ""

    Public Shared activeSettings As New myCWLegendClass
    Dim fieldsplit As String = "|"
    Dim rowSplit As String = "}"
    ''' <summary>
    ''' Guard counter for startHandlers. Handlers are added only while it is 0 or below and removed
    ''' only while it is non-zero. For example, enable moves it from 0 to 1, a second enable does
    ''' nothing, and disable moves it back to 0, so repeated enable calls never attach a handler
    ''' twice.
    ''' </summary>
    Dim eventCnt As Integer = 0
    ''' <summary>
    ''' Settings group under which every value in setvars is stored and read.
    ''' </summary>
    Dim pGroup As String = "ARCWLegend"
    ''' <summary>
    ''' Order matters: the pick lists are filled, then setvars restores values and loads the control
    ''' file, and finally the runtime-wired handlers are attached. The eventCnt guard stops a second
    ''' attachment when loadExcel has already attached them.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        HelpProvider1.HelpNamespace = Command.arHelpFile
        ' The pick lists are filled before setvars so that the restored selections have items to
        ' match. On a False result the form is disposed and construction ends.
        If Not listStuffer() Then
            MyBase.Dispose()
            Exit Sub
        End If

        setvars(False)
        startHandlers(False)
    End Sub
    ''' <summary>
    ''' The same sequence of getSetStrVar calls runs in both directions, so every key read in load
    ''' mode is the key written in save mode. Load mode also rebuilds the model-driven lists and
    ''' reads the control file; save mode writes the legend rows to the control file when they are
    ''' dirty.
    ''' </summary>
    Sub setvars(ByVal mode As Boolean)    'false get the information, true, set the environment.
        getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)

        ' The control file path defaults to the Command.arSaveTo folder plus the name
        ' excelFileName produces for "ARCWLegend".
        getSetStrVar(pGroup, tbControlFile.Text, "ControlFile", mode,
                     Command.arSaveTo & excelFileName("ARCWLegend"), False, Nothing)

        Dim projectDisplayUnit As Autodesk.Revit.DB.ForgeTypeId = getProjectDisplayUnitType(Nothing, Nothing)
        ' Default values per unit system, used by position: index 2 is page width, 3 page height,
        ' 4 dimension offset, 5 x gap, 6 y gap and 7 view scale. Indices 0 and 1 are not read in
        ' this method.
        Dim temps As Double() = {3000, 3000, 600, 400, 10, 10, 10, 50} ' metric.


        ' Only Inches or Feet display units switch to the second set. A project in Feet therefore
        ' defaults to page 4 by 3, gaps and offset 0.05, and scale 48. Any other display unit
        ' keeps 600 by 400, 10, 10, 10 and 50.
        If projectDisplayUnit = UnitTypeId.Inches Or projectDisplayUnit = UnitTypeId.Feet Then
            temps = {12, 9, 4, 3, 0.05, 0.05, 0.05, 48} 'imperial feet and inches.
        End If

        getSetStrVar(pGroup, tbPlanNamingTemplate.Text, "NameTemplate", mode, "CurtainWall-<Mark>", False, Nothing)
        getSetStrVar(pGroup, tbElevNamingTemplate.Text, "ElevNameTemplate", mode, "CurtainWall-<Mark>", False, Nothing)

        getSetStrVar(pGroup, tbPageWidth.Text, "Width", mode, temps(2), False, Nothing)

        getSetStrVar(pGroup, tbPageHeight.Text, "Height", mode, temps(3), False, Nothing)

        getSetStrVar(pGroup, tbDimOffset.Text, "DimOffset", mode, temps(4), False, Nothing)

        getSetStrVar(pGroup, tbXGap.Text, "xGap", mode, temps(5), False, Nothing)

        getSetStrVar(pGroup, tbYGap.Text, "yGap", mode, temps(6), False, Nothing)

        getSetStrVar(pGroup, tbFilter.Text, "Filter", mode, "", False, Nothing)

        ' Checkbox settings use "0" and "1" as their stored defaults.
        getSetStrVar(pGroup, cbRecreateViews.Checked, "RecreateViews", mode, "0", False, Nothing)
        getSetStrVar(pGroup, cbSheet.Checked, "CreateSheet", mode, "1", False, Nothing)
        getSetStrVar(pGroup, cbIncLinks.Checked, "IncLinks", mode, "0", False, Nothing)
        Dim errmsg As String = ""

        ' Load-only work: it builds the model-driven lists, checks that the chosen view types
        ' exist, and reads the control file.
        If mode = False Then
            Dim splitChar As String = rowSplit

            ' get a list of title block sheet sizes.
            Dim cnt As Integer = 0
            ' Title block types go to the top of comboSS as "Family:Type", inserted at a rising
            ' index so they keep collector order ahead of the preset sheet sizes. The Contains
            ' check stops repeated loads from adding duplicates.
            For Each tbFamSym As FamilySymbol In getTblockFamilies(Nothing)
                Dim tempstr As String = tbFamSym.Family.Name + ":" + tbFamSym.Name
                If Not comboSS.Items.Contains(tempstr) Then
                    comboSS.Items.Insert(cnt, tempstr)
                    cnt += 1
                End If
            Next

            ' This list is rebuilt on every load with "<None>" at index 0, so index 0 always means
            ' "no title block" in this list.
            lbTBlock.Items.Clear()
            lbTBlock.Items.Add("<None>")
            ' get a list of title block sheet sizes.
            For Each tbFamSym As FamilySymbol In getTblockFamilies(Nothing)
                lbTBlock.Items.Add(tbFamSym.Family.Name + ":" + tbFamSym.Name)
            Next
            If lbTBlock.Items.Count > 0 Then
                lbTBlock.SelectedIndex = 0
            End If

            lbViewport.Items.Clear()
            For Each viewPortFamSym As ElementType In getViewportLabelFamilies(Nothing)
                lbViewport.Items.Add(viewPortFamSym.Name)
            Next
            If lbViewport.Items.Count > 0 Then
                lbViewport.SelectedIndex = 0
            End If

            ' Filled only when empty. The default choice is the first type whose lower-case name
            ' contains "room" or "rds", and otherwise the first type. For example, the list "Floor
            ' Plan", "RDS Plan" selects index 1.
            If lbPlanTemplate.Items.Count = 0 Then
                For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.FloorPlan, Nothing, Nothing, True)
                    lbPlanTemplate.Items.Add(vft.Name)
                Next
                If lbPlanTemplate.Items.Count > 0 Then
                    lbPlanTemplate.SelectedIndex = 0
                    For kk As Integer = 0 To lbPlanTemplate.Items.Count - 1
                        Dim tln As String = lbPlanTemplate.Items(kk).ToString.ToLower
                        If tln.Contains("room") Or tln.Contains("rds") Then
                            lbPlanTemplate.SelectedIndex = kk
                            Exit For
                        End If
                    Next
                End If
            End If
            ' A selected plan type that no longer exists adds a message to errmsg. The type name
            ' is wrapped in "{" markers and each message ends with "}".
            If cbPlan.Checked = True Then
                If getviewfamilytypes(ViewFamily.FloorPlan, Nothing, lbPlanTemplate.Text, False).Count = 0 Then
                    errmsg = errmsg & "The required 'Plan' view type{" & lbPlanTemplate.Text & "{is missing. This will cause issues.}"
                End If
            End If

            ' Same fill rule as the plan list, except that the preferred elevation type is the
            ' first whose lower-case name contains "inte".
            If lbElevTemplate.Items.Count = 0 Then
                For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.Elevation, Nothing, Nothing, True)
                    lbElevTemplate.Items.Add(vft.Name)
                Next
                If lbElevTemplate.Items.Count > 0 Then
                    lbElevTemplate.SelectedIndex = 0
                    For kk As Integer = 0 To lbElevTemplate.Items.Count - 1
                        If lbElevTemplate.Items(kk).ToString.ToLower.Contains("inte") Then
                            lbElevTemplate.SelectedIndex = kk
                            Exit For
                        End If
                    Next
                End If
            End If

            If cbElev.Checked = True Then
                If getviewfamilytypes(ViewFamily.Elevation, Nothing, lbElevTemplate.Text, False).Count = 0 Then
                    errmsg = errmsg & "The required 'Elevation' view type{" & lbElevTemplate.Text & "{is missing. This will cause issues.}"
                End If
            End If

            ' The preferred default is applied again whether or not the list was just filled. Any
            ' earlier selection is reset here before the saved "lbPlan" and "lbelev" values are
            ' restored near the end of setvars.
            If lbPlanTemplate.Items.Count > 0 Then
                lbPlanTemplate.SelectedIndex = 0
                For kk As Integer = 0 To lbPlanTemplate.Items.Count - 1
                    Dim tln As String = lbPlanTemplate.Items(kk).ToString.ToLower
                    If tln.Contains("room") Or tln.Contains("rds") Then
                        lbPlanTemplate.SelectedIndex = kk
                        Exit For
                    End If
                Next
            End If
            If lbElevTemplate.Items.Count > 0 Then
                lbElevTemplate.SelectedIndex = 0
                For kk As Integer = 0 To lbElevTemplate.Items.Count - 1
                    If lbElevTemplate.Items(kk).ToString.ToLower.Contains("inte") Then
                        lbElevTemplate.SelectedIndex = kk
                        Exit For
                    End If
                Next
            End If

        End If


        getSetStrVar(pGroup, cbDim.Checked, "Dims", mode, "1", False, Nothing)

        getSetStrVar(pGroup, cbEDimAcross.Checked, "DimsEAcross", mode, "0", False, Nothing)
        getSetStrVar(pGroup, cbEdimCL.Checked, "DimsECL", mode, "1", False, Nothing)
        getSetStrVar(pGroup, cbEDimFaces.Checked, "DimsEFace", mode, "1", False, Nothing)
        getSetStrVar(pGroup, cbEDimOverall.Checked, "DimsEOver", mode, "1", False, Nothing)

        getSetStrVar(pGroup, cbPDimCL.Checked, "DimsPCL", mode, "1", False, Nothing)
        getSetStrVar(pGroup, cbPDimFaces.Checked, "DimsPFace", mode, "1", False, Nothing)
        getSetStrVar(pGroup, cbPDimOverall.Checked, "DimsPOver", mode, "1", False, Nothing)

        getSetStrVar(pGroup, cbPlan.Checked, "CreatePlan", mode, "1", False, Nothing)
        getSetStrVar(pGroup, cbElev.Checked, "CreateElev", mode, "1", False, Nothing)
        ' Called with a Nothing sender, so it only recomputes which dimension controls are enabled
        ' and leaves changed untouched.
        cbDim_CheckedChanged(Nothing, Nothing)

        getSetStrVar(pGroup, comboDStyle.Text, "DimStyle", mode, "", False, Nothing)
        getSetStrVar(pGroup, comboTagPlan.Text, "Tag", mode, "<None>", False, Nothing)

        getSetStrVar(pGroup, comboTagElev.Text, "TagElev", mode, "<None>", False, Nothing)
        getSetStrVar(pGroup, comboTagPanel.Text, "TagPanel", mode, "<None>", False, Nothing)

        getSetStrVar(pGroup, lbTBlock.Text, "TBlock", mode, "", False, lbTBlock)
        getSetStrVar(pGroup, lbViewport.Text, "ViewPortType", mode, "", False, lbViewport)

        getSetStrVar(pGroup, tbViewScale.Text, "ViewScale", mode, temps(7), False, Nothing)

        getSetStrVar(pGroup, tbViewExtension.Text, "ViewExtension", mode, "0", False, Nothing)
        getSetStrVar(pGroup, comboLegTemplateName.Text, "comboSched", mode, "Doors", False, Nothing)

        getSetStrVar(pGroup, comboSortPar.Text, "SortPar", mode, "Mark", False, Nothing)

        getSetStrVar(pGroup, comboSS.Text, "SheetSize", mode, "A1", False, Nothing)
        ' Units are stored as the integer form of the project display unit, the same form that
        ' column 12 of the control file holds.
        getSetStrVar(pGroup, tbUnits.Text, "Units", mode, getProjectDisplayUnitType(Nothing, Nothing).myForgeasOldInteger, False, Nothing)
        ' On load: a readable file fills lvals. A file that fails for another reason opens the
        ' browse dialog, and cancelling there leaves setvars early, skipping the rest of the
        ' restore. An old-format file, which loadExcel has already deleted, or a missing file gets
        ' a fresh "Default" row built from the current control values.
        If mode = False Then
            changed = False
            If IO.File.Exists(tbControlFile.Text) Then
                Dim oldVersion As Boolean = False

                If Not loadExcel(tbControlFile.Text, oldVersion) Then
                    If Not oldVersion Then
                        Dim browseCancelled As Boolean = False
                        cmdControlFile_Click(Nothing, Nothing, browseCancelled)
                        If browseCancelled Then
                            Exit Sub
                        End If
                    Else
                        changed = True
                        cmdNewTemplate_Click(Nothing, Nothing, False)
                    End If
                End If
            Else
                changed = True
                cmdNewTemplate_Click(Nothing, Nothing, False)
            End If
            ' A pending grid update forces the freshly loaded rows to be written on the next save.
            If onGridUpdate Then
                changed = True
            End If
            lockFields()
        Else
            ' Saving converts every legend row to a string grid and writes it with
            ' legendFileHeader as the heading row, then clears both dirty flags so a second save
            ' does not write again.
            If changed = True Or onGridUpdate = True Then
                Dim arr As String(,) = myLegendListToArray(ARCWSchedule.lvals)
                ExcelWrite(tbControlFile.Text, arr, legendFileHeader(), True, False, False, Nothing, False, False, True, Nothing, True, False, ":")
                changed = False
                onGridUpdate = False
            End If
        End If

        ' Both view-type lists are rebuilt from the model after the control file load. The saved
        ' "lbelev" and "lbPlan" choices restored just below are then matched against complete
        ' lists.
        If mode = False Then
            lbPlanTemplate.Items.Clear()
            lbElevTemplate.Items.Clear()
            For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.FloorPlan, Nothing, Nothing, True)
                lbPlanTemplate.Items.Add(vft.Name)
            Next
            For Each vft As ViewFamilyType In getviewfamilytypes(ViewFamily.Elevation, Nothing, Nothing, True)
                lbElevTemplate.Items.Add(vft.Name)
            Next
        End If

        getSetStrVar(pGroup, lbElevTemplate.Text, "lbelev", mode, "", False, lbElevTemplate)
        getSetStrVar(pGroup, lbPlanTemplate.Text, "lbPlan", mode, "", False, lbPlanTemplate)

        getSetStrVar(pGroup, tbSheetNum.Text, "shtNum", mode, "CW-01", False, Nothing)
        getSetStrVar(pGroup, tbSheetName.Text, "shtName", mode, "Curtain Wall Schedule", False, Nothing)

        ' Blank sort and naming fields fall back to "Mark" and "CurtainWall-<Mark>", so that view
        ' names always contain at least one parameter token.
        If String.IsNullOrWhiteSpace(comboSortPar.Text) Then
            comboSortPar.Text = "Mark"
        End If
        If String.IsNullOrWhiteSpace(tbPlanNamingTemplate.Text) Then
            tbPlanNamingTemplate.Text = "CurtainWall-<Mark>"
        End If
        If String.IsNullOrWhiteSpace(tbElevNamingTemplate.Text) Then
            tbElevNamingTemplate.Text = "CurtainWall-<Mark>"
        End If
        ' Syncs the enabled state of the sheet group with the restored cbSheet value.
        cbSheet_CheckedChanged_1(Nothing, Nothing)
    End Sub

    Private Function getNameTemplateFromFile(ByVal fileName As String) As String
        If IO.File.Exists(Command.arData & fileName) Then
            Dim fileN As String = Command.arData & fileName
            Dim startCol As Long = 0
            Dim startRow As Long = 0
            Dim importFirstRowAsHeading As Boolean = False
            Dim sheetIndex As Integer = -1
            Dim sheetName As String = ""
            Dim promptForSheet As Boolean = False

            Dim readHyperlink As Boolean = False
            Dim arr As String(,) = ExcelRead(fileN, startCol, startRow, importFirstRowAsHeading, sheetIndex, sheetName, promptForSheet, readHyperlink, False, False, "Select Sheet")
            Dim namingTemplate As String = ""
            If arr.GetUpperBound(0) >= 1 Then
                For kk As Integer = 1 To arr.GetUpperBound(1)
                    If String.IsNullOrWhiteSpace(arr(1, kk)) Then
                        Continue For
                    End If
                    If Not arr(1, kk).ToLower = "none" Then
                        If kk = 2 Or kk = 4 Or kk = 6 Or kk = 8 Or kk = 10 Or kk = 12 Then
                            namingTemplate += "<" & arr(1, kk) & ">"
                        Else
                            namingTemplate += arr(1, kk)
                        End If
                    End If
                Next
                Return namingTemplate
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Fills the dimension-style and tag combos from the active document. Each tag combo starts
    ''' with two fixed entries, "&lt;None&gt;" and a "Load …" entry, followed by "Family:Type"
    ''' names. The Contains checks let it run again after a tag family is loaded without adding
    ''' duplicates. The title block and viewport lists are filled only when empty.
    ''' </summary>
    Private Function listStuffer() As Boolean
        Dim cnt As Integer = 0
        Dim ecf As New ElementClassFilter(GetType(DimensionType))
        Dim dtypes As IList(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).WherePasses(ecf).ToElements
        Dim uniqueList As New List(Of Element)
        For kk As Integer = 0 To dtypes.Count - 1
            Dim dtype As DimensionType = dtypes(kk)
            Dim ntype As DimensionStyleType = dtype.StyleType
            ' Only linear dimension types that expose parameters are offered as dimension styles.
            If ntype.Equals(DimensionStyleType.Linear) And dtype.Parameters.Size > 0 Then
                comboDStyle.Items.Add(dtype.Name)
                uniqueList.Add(dtype)
            End If
            setComboWidth(comboDStyle)
        Next
        ' One tag list, fetched by built-in category, feeds both the plan and the elevation tag
        ' combos.
        Dim tagSymList As List(Of FamilySymbol) = getTagTypesOfCategory(CType(-2005011, BuiltInCategory), Nothing, False)
        If Not comboTagPlan.Items.Contains("<None>") Then
            comboTagPlan.Items.Add("<None>")
        End If
        If Not comboTagPlan.Items.Contains("Load ARCurtainWallTag") Then
            comboTagPlan.Items.Add("Load ARCurtainWallTag")
        End If
        For j As Integer = 0 To tagSymList.Count - 1
            Dim n As String = tagSymList(j).FamilyName & ":" & tagSymList(j).Name.Trim
            ' A failure on one tag entry is swallowed so the remaining entries are still added.
            Try
                If Not comboTagPlan.Items.Contains(n) Then
                    comboTagPlan.Items.Add(n)
                End If
                setComboWidth(comboTagPlan)
            Catch ex As Exception
            End Try
        Next

        If Not comboTagElev.Items.Contains("<None>") Then
            comboTagElev.Items.Add("<None>")
        End If
        If Not comboTagElev.Items.Contains("Load ARCurtainWallTag") Then
            comboTagElev.Items.Add("Load ARCurtainWallTag")
        End If
        For j As Integer = 0 To tagSymList.Count - 1
            Dim n As String = tagSymList(j).FamilyName & ":" & tagSymList(j).Name.Trim
            Try
                If Not comboTagElev.Items.Contains(n) Then
                    comboTagElev.Items.Add(n)
                End If
                setComboWidth(comboTagElev)
            Catch ex As Exception
            End Try
        Next

        If Not comboTagPanel.Items.Contains("<None>") Then
            comboTagPanel.Items.Add("<None>")
        End If
        If Not comboTagPanel.Items.Contains("Load ARCurtainPanelTag") Then
            comboTagPanel.Items.Add("Load ARCurtainPanelTag")
        End If

        ' Panel tags come from a separate built-in category.
        Dim tagSymList2 As List(Of FamilySymbol) = getTagTypesOfCategory(CType(-2005012, BuiltInCategory), Nothing, False)
        For j As Integer = 0 To tagSymList2.Count - 1
            Dim n As String = tagSymList2(j).FamilyName & ":" & tagSymList2(j).Name.Trim
            Try
                If Not comboTagPanel.Items.Contains(n) Then
                    comboTagPanel.Items.Add(n)
                End If
                setComboWidth(comboTagPanel)
            Catch ex As Exception
            End Try
        Next
        If lbTBlock.Items.Count = 0 Then
            If Not lbTBlock.Items.Contains("<None>") Then
                lbTBlock.Items.Add("<None>")
            End If
            For Each tbFamSym As FamilySymbol In getTblockFamilies(Nothing)
                lbTBlock.Items.Add(tbFamSym.Family.Name + ":" + tbFamSym.Name)
            Next
            If lbTBlock.Items.Count > 0 Then
                lbTBlock.SelectedIndex = 0
            End If
        End If

        If lbViewport.Items.Count = 0 Then
            For Each viewportTypes As ElementType In getViewportLabelFamilies(Nothing)
                lbViewport.Items.Add(viewportTypes.Name)
            Next
            If lbViewport.Items.Count > 0 Then
                lbViewport.SelectedIndex = 0
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Settings and the control file are written only when the form is dirty; otherwise OK leaves
    ''' them as they are.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        If changed = True Then
            setvars(True)
        End If
        Exit Sub

    End Sub

    ''' <summary>
    ''' retCancel lets callers such as setvars and reloadExcel learn that no file was chosen and
    ''' stop their own work. The file is reloaded only when the chosen path differs from the current
    ''' one.
    ''' </summary>
    Private Sub cmdControlFile_Click(sender As Object, e As EventArgs, Optional ByRef retCancel As Boolean = False) Handles cmdBrowse.Click
        Dim excelFileName As String
        Dim dialogCancelled As Boolean = False
        excelFileName = browseForExcelFile(tbControlFile.Text, Nothing, False, "File for excel import/export", False, True, dialogCancelled)
        If excelFileName IsNot Nothing Then
            If Not tbControlFile.Text = excelFileName Then
                tbControlFile.Text = excelFileName
                reloadExcel()

            End If
        Else
            MsgBox("No file selected.")
            retCancel = True
            Exit Sub

        End If
    End Sub
    ''' <summary>
    ''' The new path is set first and changed is forced, so that setvars(True) writes the current
    ''' lvals into the new file. The file is then read back and both flags cleared, because file and
    ''' memory now match.
    ''' </summary>
    Private Sub cmdSaveAs_Click(sender As Object, e As EventArgs) Handles cmdSaveAs.Click
        Dim excelFileName As String
        Dim dialogCancelled As Boolean = False
        excelFileName = browseForExcelFile(tbControlFile.Text, Nothing, False, "File for excel import/export", True, False, dialogCancelled)
        If excelFileName IsNot Nothing Then
            tbControlFile.Text = excelFileName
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
    ''' Inverse of myLegendListToArray, and the column order must stay the same in both methods and
    ''' in legendFileHeader. Length columns (gaps, offset, page size) are converted from project
    ''' units to native units. Columns 0 to 26 must be present. The later column groups sit in Try
    ''' blocks: when a row is too short, each group takes its values from the current controls, so
    ''' older narrower files still load.
    ''' </summary>
    Public Function arraytoMyLegend(ByVal arr As String(,)) As SortedList(Of String, myCWLegendClass)
        Dim tempList As New SortedList(Of String, myCWLegendClass)
        Dim startRow As Integer = 0
        ' A heading row, detected by "name" in cell (0,0), is skipped.
        If arr(0, 0).ToLower = "name" Then
            startRow = 1
        End If
        ' A grid with fewer than two rows yields an empty list.
        If arr.GetUpperBound(0) < 1 Then
            Return New SortedList(Of String, myCWLegendClass)
        End If
        For kk As Integer = startRow To arr.GetUpperBound(0)

            Dim tClass As New myCWLegendClass
            Dim n As Integer = 0
            tClass.Name = arr(kk, n)
            n += 1
            tClass.ViewPlanNameTemplate = arr(kk, n)
            n += 1

            tClass.xGap = unitsProjtoNative(arr(kk, n), Nothing)
            n += 1
            tClass.yGap = unitsProjtoNative(arr(kk, n), Nothing)
            n += 1
            tClass.SheetSize = arr(kk, n)
            n += 1
            tClass.cbDim = arr(kk, n)
            n += 1
            tClass.DimOffset = unitsProjtoNative(arr(kk, n), Nothing)
            n += 1
            tClass.SortBy = arr(kk, n)
            n += 1
            tClass.DimStyleString = arr(kk, n)
            n += 1
            tClass.TagPlanString = arr(kk, n)
            n += 1

            tClass.pageWidth = unitsProjtoNative(arr(kk, n), Nothing)
            n += 1
            tClass.pageHeight = unitsProjtoNative(arr(kk, n), Nothing)
            n += 1
            tClass.displayUnitType = arr(kk, n)
            n += 1
            tClass.Filter = arr(kk, n)
            n += 1
            tClass.ViewScale = arr(kk, n)
            n += 1
            tClass.TitleBlock = arr(kk, n)
            n += 1
            tClass.ViewportType = arr(kk, n)
            n += 1
            ' A width or height that converts to 0 becomes 4 or 3 native units, so later layout
            ' never works with a zero page size.
            If tClass.pageWidth = 0 Then
                tClass.pageWidth = 4
            End If
            If tClass.pageHeight = 0 Then
                tClass.pageHeight = 3
            End If

            ' The stored unit is replaced with the current project unit, because loadExcel has
            ' already converted the length columns to it.
            tClass.displayUnitType = getProjectDisplayUnitType(Nothing, Nothing).myForgeasOldInteger
            tClass.cbRecreateViews = arr(kk, n)
            n += 1
            tClass.cbSheet = arr(kk, n)
            n += 1

            ' Columns 19 to 26 hold the create-plan and create-elevation flags and their dimension
            ' sub-flags.
            Dim extraCnt As Integer = n
            tClass.cbPlan = arr(kk, extraCnt)
            extraCnt += 1
            tClass.cbPDimOverall = arr(kk, extraCnt)
            extraCnt += 1
            tClass.cbPDimCL = arr(kk, extraCnt)
            extraCnt += 1
            tClass.cbPDimFaces = arr(kk, extraCnt)
            extraCnt += 1
            tClass.cbElev = arr(kk, extraCnt)
            extraCnt += 1

            tClass.cbEDimOverall = arr(kk, extraCnt)
            extraCnt += 1
            tClass.cbEdimCL = arr(kk, extraCnt)
            extraCnt += 1
            tClass.cbEDimFaces = arr(kk, extraCnt)
            extraCnt += 1
            ' Column 27 was added later; a row without it marks the form dirty so the next save
            ' writes the full column set.
            Try
                tClass.cbEDimAcross = arr(kk, extraCnt)
                extraCnt += 1
            Catch ex As Exception
                changed = True
            End Try
            ' Columns 28 to 31 form one group: sheet name, sheet number, plan view type and
            ' elevation view type. If any cell is missing, all four take the current control
            ' values.
            Try
                tClass.SheetNameTemplate = arr(kk, extraCnt)
                extraCnt += 1
                tClass.SheetNumberingTemplate = arr(kk, extraCnt)
                extraCnt += 1

                tClass.PlanTypeName = arr(kk, extraCnt)
                extraCnt += 1
                tClass.ElevTypeName = arr(kk, extraCnt)
                extraCnt += 1
            Catch ex As Exception
                tClass.SheetNameTemplate = tbSheetName.Text
                tClass.SheetNumberingTemplate = tbSheetNum.Text
                tClass.PlanTypeName = lbPlanTemplate.Text
                tClass.ElevTypeName = lbElevTemplate.Text
            End Try

            ' Columns 32 and 33 hold the elevation and panel tags, with the tag combos as
            ' fallback.
            Try
                tClass.TagElevString = arr(kk, extraCnt)
                extraCnt += 1

                tClass.TagPanelString = arr(kk, extraCnt)
                extraCnt += 1
            Catch ex As Exception
                tClass.TagElevString = comboTagElev.Text

                tClass.TagPanelString = comboTagPanel.Text
            End Try
            ' Columns 34 and 35 hold the elevation name template and the view extension, with the
            ' matching text boxes as fallback.
            Try
                tClass.ViewElevNameTemplate = arr(kk, extraCnt)
                extraCnt += 1

                tClass.ViewExtensionProjectUnits = arr(kk, extraCnt)
                extraCnt += 1
            Catch ex As Exception
                tClass.ViewElevNameTemplate = tbElevNamingTemplate.Text
                tClass.ViewExtensionProjectUnits = tbViewExtension.Text
            End Try


            ' On a duplicate name the first row wins; the later one is reported and dropped.
            If Not tempList.ContainsKey(tClass.Name) Then
                tempList.Add(tClass.Name, tClass)
            Else
                MsgBox("Duplicate legend definition ignored: " & tClass.Name)

            End If
        Next
        Return tempList
    End Function

    ''' <summary>
    ''' Turns the legend list into a string grid with one row per template and no heading row, in
    ''' key order. Lengths are converted from native units to project display units with 2 decimals.
    ''' The column count comes from legendFileHeader: 36 names, indices 0 to 35.
    ''' </summary>
    Public Shared Function myLegendListToArray(ByVal legList As SortedList(Of String, myCWLegendClass)) As String(,)
        Dim test As String() = "Name|PlanNameTemplate|xGap|yGap|SheetSize|Dimension|Dim Offset|SortBy|Dim Style|Plan Tag Type|Page Width|Page Height|Display Unit|Filter|ViewScale|TitleBlock|ViewPort Type|Recreate Views|Create Sheet|Create Plan|Plan:Overall Dim|Plan:Centre Line Dim|Plan:Mullion Face Dim|Create Elevation|Elev:Overall Dim|Elev:Centre Line Dim|Elev:Mullion Face Dim|Elev:Horizontal Dim|Sheet Name|Sheet Number|Plan View Type|Elev View Type|Elev Tag Type|Panel Tag Type|ElevNameTemplate|ViewExtension".Split("|")

        test = legendFileHeader()
        If legList Is Nothing Then
            legList = New SortedList(Of String, myCWLegendClass)
        End If

        ' A Nothing or empty list gives an upper bound of -1 in the first dimension, which is a
        ' grid with zero rows.
        Dim arr(legList.Count - 1, test.GetUpperBound(0)) As String
        Dim j As Integer = 0
        Dim tlegClass As myCWLegendClass
        For Each tlegClass In legList.Values
            Dim i As Integer = 0
            arr(j, i) = (tlegClass.Name)
            i += 1
            arr(j, i) = (tlegClass.ViewPlanNameTemplate)
            i += 1

            arr(j, i) = unitsNativetoProjDisplay(tlegClass.xGap, Nothing, 2)
            i += 1
            arr(j, i) = unitsNativetoProjDisplay(tlegClass.yGap, Nothing, 2)
            i += 1

            arr(j, i) = tlegClass.SheetSize
            i += 1
            arr(j, i) = tlegClass.cbDim
            i += 1
            arr(j, i) = unitsNativetoProjDisplay(tlegClass.DimOffset, Nothing, 2)
            i += 1
            arr(j, i) = tlegClass.SortBy
            i += 1
            arr(j, i) = tlegClass.DimStyleString
            i += 1
            arr(j, i) = tlegClass.TagPlanString
            i += 1

            arr(j, i) = unitsNativetoProjDisplay(tlegClass.pageWidth, Nothing, 2)
            i += 1
            arr(j, i) = unitsNativetoProjDisplay(tlegClass.pageHeight, Nothing, 2)
            i += 1
            arr(j, i) = tlegClass.displayUnitType
            i += 1
            arr(j, i) = tlegClass.Filter
            i += 1
            arr(j, i) = tlegClass.ViewScale
            i += 1
            arr(j, i) = (tlegClass.TitleBlock)
            i += 1
            arr(j, i) = (tlegClass.ViewportType)
            i += 1
            arr(j, i) = tlegClass.cbRecreateViews
            i += 1
            arr(j, i) = tlegClass.cbSheet
            i += 1
            arr(j, i) = tlegClass.cbPlan
            i += 1
            arr(j, i) = tlegClass.cbPDimOverall
            i += 1
            arr(j, i) = tlegClass.cbPDimCL
            i += 1
            arr(j, i) = tlegClass.cbPDimFaces
            i += 1
            arr(j, i) = tlegClass.cbElev
            i += 1
            arr(j, i) = tlegClass.cbEDimOverall
            i += 1
            arr(j, i) = tlegClass.cbEdimCL
            i += 1
            arr(j, i) = tlegClass.cbEDimFaces
            i += 1
            arr(j, i) = tlegClass.cbEDimAcross
            i += 1
            arr(j, i) = tlegClass.SheetNameTemplate
            i += 1
            arr(j, i) = tlegClass.SheetNumberingTemplate
            i += 1
            arr(j, i) = tlegClass.PlanTypeName
            i += 1
            arr(j, i) = tlegClass.ElevTypeName
            i += 1
            arr(j, i) = tlegClass.TagElevString
            i += 1
            arr(j, i) = tlegClass.TagPanelString
            i += 1
            arr(j, i) = tlegClass.ViewElevNameTemplate
            i += 1
            arr(j, i) = tlegClass.ViewExtensionProjectUnits
            i += 1
            j = j + 1
        Next

        Return arr
    End Function

    ''' <summary>
    ''' Reads the control file into lvals and refreshes the template combo. Cell (0,16) must read
    ''' "ViewPort Type" to mark the current layout; anything else is treated as old format, and the
    ''' file is deleted with oldVersion set. A file in a different display unit is converted only if
    ''' the user agrees. Errors are logged and return False.
    ''' </summary>
    Private Function loadExcel(ByVal filename As String, ByRef oldVersion As Boolean) As Boolean
        Try
            oldVersion = False
            If IO.File.Exists(filename) Then
                Dim startCol As Long = 0
                Dim startRow As Long = 0
                Dim importFirstRowAsHeading As Boolean = False
                Dim sheetIndex As Integer = -1
                Dim sheetName As String = ""
                Dim promptForSheet As Boolean = False

                Dim readHyperlink As Boolean = False
                Dim arr As String(,) = ExcelRead(filename, startCol, startRow, importFirstRowAsHeading, sheetIndex, sheetName, promptForSheet, readHyperlink, False, False, "Select Sheet")

                Dim projectDisplayUnit As Autodesk.Revit.DB.ForgeTypeId = getProjectDisplayUnitType(Nothing, Nothing)
                Dim unitIdx = 12
                ' A sheet narrower than 17 columns throws here and ends in the Catch with False
                ' while oldVersion is still False; setvars then opens the browse dialog.
                If Not arr(0, 16) = "ViewPort Type" Then
                    oldVersion = True
                    MsgBox("Your Control File is an old format. File will be deleted and a new Control File created.")
                    ' Both branches return False. When the delete fails, the user is told and
                    ' ArExplorerSelFile is called with the path.
                    If Not fileDelete(filename, True) Then
                        MsgBox("Your file " & filename.myWrap("""", False, False) & " could not be deleted. Please delete manually and try again.")
                        ArExplorerSelFile(filename, 0)
                        Return False
                    Else
                        Return False
                    End If

                End If
                If arr.GetUpperBound(1) >= unitIdx Then
                    If arr(0, unitIdx) = "Display Unit" Then
                        If arr.GetUpperBound(0) >= 1 Then
                            ' Only data row 1 is checked, and its unit is applied to every row.
                            ' For example, a file saved in millimetres opened in a Feet project
                            ' turns an xGap of 10 into about 0.0328.
                            If Not projectDisplayUnit.myForgeasOldInteger = arr(1, unitIdx) Then
                                If MsgBox("This excel file " & filename.myWrap("""", False, False) & " is not appropriate for the units used in this project. " & myRepeat(vbNewLine, 2) & "This may cause issues with unit conversion. Continue loading?", vbYesNo) <> vbYes Then
                                    Return False
                                End If

                                For jj As Integer = 1 To arr.GetUpperBound(0)

                                    Dim j As Integer = 3
                                    Dim lastProjectDisplayUnit As Integer = projectDisplayUnit.myForgeasOldInteger
                                    ' The file's unit integer is turned back into a ForgeTypeId
                                    ' for UnitUtils.Convert. Only the length columns 2, 3, 6, 10
                                    ' and 11 are converted.
                                    Dim scval As ForgeTypeId = CInt(arr(1, unitIdx)).myIntegerAsForgeTypeId
                                    j = 2 ' Gap X
                                    arr(jj, j) = UnitUtils.Convert(arr(jj, j), scval, projectDisplayUnit)
                                    j = 3 ' Gap Y
                                    arr(jj, j) = UnitUtils.Convert(arr(jj, j), scval, projectDisplayUnit)
                                    j = 6  'Dim offset
                                    arr(jj, j) = UnitUtils.Convert(arr(jj, j), scval, projectDisplayUnit)
                                    j = 10  'Page Width
                                    arr(jj, j) = UnitUtils.Convert(arr(jj, j), scval, projectDisplayUnit)
                                    j = 11  'Page Height

                                    arr(jj, j) = UnitUtils.Convert(arr(jj, j), scval, projectDisplayUnit)
                                Next
                                ' Every row is stamped with the project unit and the form marked
                                ' dirty, so the converted file is written on the next save.
                                For jj As Integer = 1 To arr.GetUpperBound(0)
                                    arr(jj, unitIdx) = projectDisplayUnit.myForgeasOldInteger
                                Next
                                changed = True
                            End If
                        End If
                    End If
                End If

                ' Replaces the shared template list; loadVals later looks up the current row from
                ' it by name.
                ARCWSchedule.lvals = arraytoMyLegend(arr)

                ' The typed or selected name is kept across the refill, so the same template is
                ' reselected when it still exists.
                Dim combTxt As String = comboLegTemplateName.Text
                comboLegTemplateName.Items.Clear()
                If Not ARCWSchedule.lvals Is Nothing Then
                    For Each tlegClass As myCWLegendClass In ARCWSchedule.lvals.Values
                        comboLegTemplateName.Items.Add(tlegClass.Name)
                    Next
                Else
                    comboLegTemplateName.Items.Add("Default")
                    combTxt = "Default"
                End If
                ' Handlers are attached before the name is set back, and the selection handler is
                ' then called directly so that loadVals runs even if setting Text raises no event.
                startHandlers()
                If Not comboLegTemplateName.Items.IndexOf(combTxt) = -1 Then
                    comboLegTemplateName.Text = combTxt
                    comboLeg_SelectedIndexChanged()
                End If

            Else
                ' A missing file starts a new template, prompting the user for its name.
                cmdNewTemplate_Click(Nothing, Nothing, True)
            End If
            Return True
        Catch ex As Exception
            writelog(ex.Message & vbNewLine & ex.StackTrace, "", False, False, False, False, Command.debugAr, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Optional parameters allow direct calls from code as well as event wiring.
    ''' </summary>
    Private Sub comboLeg_SelectedIndexChanged(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)
        loadVals(comboLegTemplateName.SelectedIndex)
    End Sub
    ''' <summary>
    ''' Typing a name that is not in the list creates a new template, with the typed text offered in
    ''' the prompt. The Visible check keeps this from firing while the constructor fills the combo.
    ''' </summary>
    Private Sub comboLegTemplateName_TextChanged(sender As Object, e As EventArgs)
        If Me.Visible Then
            If Not String.IsNullOrWhiteSpace(comboLegTemplateName.Text) Then
                If Not comboLegTemplateName.Items.Contains(comboLegTemplateName.Text) Then
                    cmdNewTemplate_Click(Nothing, Nothing, True)
                    changed = True
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' When the form is dirty, the edited row is stored back under its name (Remove then Add
    ''' replaces it). The next row is then chosen by the combo text, not by cnt, so the text must be
    ''' a key of lvals or the SortedList lookup throws.
    ''' </summary>
    Private Sub loadVals(ByVal cnt As Integer)   ' cnt = 0 will reload current leg
        If changed = True Then
            If Not ARCWSchedule.currentLeg.Name Is Nothing Then
                ARCWSchedule.lvals.Remove(ARCWSchedule.currentLeg.Name)
                ARCWSchedule.lvals.Add(ARCWSchedule.currentLeg.Name, ARCWSchedule.currentLeg)
            End If

        End If
        cnt = cnt + 1
        If Not ARCWSchedule.lvals Is Nothing Then
            If ARCWSchedule.lvals.Count > 0 Then
                ARCWSchedule.currentLeg = ARCWSchedule.lvals(comboLegTemplateName.Text)
            End If
        End If

        Dim setitem As Boolean = True

        ' Detaches the runtime-wired handlers while controls are filled. Handlers bound with
        ' Handles, such as comboSS.TextChanged, tbSheetName.TextChanged and
        ' lbTBlock.SelectedIndexChanged, still run and write the same values back into currentLeg
        ' while setting changed.
        startHandlers(setitem)
        tbPlanNamingTemplate.Text = ARCWSchedule.currentLeg.ViewPlanNameTemplate
        tbElevNamingTemplate.Text = ARCWSchedule.currentLeg.ViewElevNameTemplate
        tbXGap.Text = unitsNativetoProjDisplay(ARCWSchedule.currentLeg.xGap, Nothing, 2)
        tbYGap.Text = unitsNativetoProjDisplay(ARCWSchedule.currentLeg.yGap, Nothing, 2)
        comboSS.Text = ARCWSchedule.currentLeg.SheetSize
        tbDimOffset.Text = unitsNativetoProjDisplay(ARCWSchedule.currentLeg.DimOffset, Nothing, 2)
        comboSortPar.Text = ARCWSchedule.currentLeg.SortBy
        comboDStyle.Text = ARCWSchedule.currentLeg.DimStyleString
        ' setComboEntry replaces a stored name that is missing from the list with the first item,
        ' so the combo never shows a style the model lacks.
        setComboEntry(comboDStyle, ARCWSchedule.currentLeg.DimStyleString)

        comboTagPlan.Text = ARCWSchedule.currentLeg.TagPlanString
        setComboEntry(comboTagPlan, ARCWSchedule.currentLeg.TagPlanString)

        comboTagElev.Text = ARCWSchedule.currentLeg.TagElevString
        setComboEntry(comboTagElev, ARCWSchedule.currentLeg.TagElevString)

        comboTagPanel.Text = ARCWSchedule.currentLeg.TagPanelString
        setComboEntry(comboTagPanel, ARCWSchedule.currentLeg.TagPanelString)

        tbViewScale.Text = ARCWSchedule.currentLeg.ViewScale
        tbViewExtension.Text = ARCWSchedule.currentLeg.ViewExtensionProjectUnits

        tbPageWidth.Text = unitsNativetoProjDisplay(ARCWSchedule.currentLeg.pageWidth, Nothing, 2)
        tbPageHeight.Text = unitsNativetoProjDisplay(ARCWSchedule.currentLeg.pageHeight, Nothing, 2)
        tbFilter.Text = ARCWSchedule.currentLeg.Filter
        tbUnits.Text = ARCWSchedule.currentLeg.displayUnitType

        ' lbTBlock's Handles-bound change handler copies its text into comboSS, so a title block
        ' selection here can replace the sheet size shown above.
        lbTBlock.Text = ARCWSchedule.currentLeg.TitleBlock
        lbViewport.Text = ARCWSchedule.currentLeg.ViewportType

        cbRecreateViews.Checked = ARCWSchedule.currentLeg.cbRecreateViews
        cbSheet.Checked = ARCWSchedule.currentLeg.cbSheet
        cbDim.Checked = ARCWSchedule.currentLeg.cbDim
        cbEDimAcross.Checked = ARCWSchedule.currentLeg.cbEDimAcross
        cbEdimCL.Checked = ARCWSchedule.currentLeg.cbEdimCL
        cbEDimFaces.Checked = ARCWSchedule.currentLeg.cbEDimFaces
        cbEDimOverall.Checked = ARCWSchedule.currentLeg.cbEDimOverall

        cbPDimCL.Checked = ARCWSchedule.currentLeg.cbPDimCL
        cbPDimFaces.Checked = ARCWSchedule.currentLeg.cbPDimFaces
        cbPDimOverall.Checked = ARCWSchedule.currentLeg.cbPDimOverall

        cbPlan.Checked = ARCWSchedule.currentLeg.cbPlan
        cbElev.Checked = ARCWSchedule.currentLeg.cbElev

        tbSheetName.Text = ARCWSchedule.currentLeg.SheetNameTemplate
        tbSheetNum.Text = ARCWSchedule.currentLeg.SheetNumberingTemplate

        lbElevTemplate.Text = ARCWSchedule.currentLeg.ElevTypeName
        lbPlanTemplate.Text = ARCWSchedule.currentLeg.PlanTypeName
        comboSortPar.Text = ARCWSchedule.currentLeg.SortBy
        Me.Refresh()

        ' Reattaches the runtime handlers once every field holds the new row.
        startHandlers()

    End Sub

    ''' <summary>
    ''' A Nothing value leaves the combo untouched. A listed value is selected. An unlisted value
    ''' falls back to the first item, or to the text "No Entries" when the list is empty.
    ''' </summary>
    Public Shared Function setComboEntry(ByRef cb As ComboBox, ByVal val As String) As Object
        If Not val Is Nothing Then
            If cb.Items.Contains(val) Then
                cb.Text = val
            Else
                If cb.Items.Count > 0 Then
                    cb.Text = cb.Items(0)
                Else
                    cb.Text = "No Entries"
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' The 36 column names of the control file. Index 12, "Display Unit", and index 16, "ViewPort
    ''' Type", are the cells loadExcel checks, and the name order must match arraytoMyLegend and
    ''' myLegendListToArray.
    ''' </summary>
    Public Shared Function legendFileHeader() As String()
        Return stringToSingleArray("Name|PlanViewNameTemplate|xGap|yGap|SheetSize|Dimension|Dim Offset|SortBy|Dim Style|Plan Tag Type|Page Width|Page Height|Display Unit|Filter|ViewScale|TitleBlock|ViewPort Type|RecreateViews|Create Sheet|Create Plan|Plan:Overall Dim|Plan:Centre Line Dim|Plan:Mullion Face Dim|Create Elevation|Elev:Overall Dim|Elev:Centre Line Dim|Elev:Mullion Face Dim|Elev:Horizontal Dim|Sheet Name|Sheet Number|Plan View Type|Elev View Type|Elev Tag Type|Panel Tag Type|ElevNameTemplate|ViewExtension", "|")
    End Function
    ''' <summary>
    ''' Builds one legend row from the current control values and adds it to the control file. A
    ''' missing file is written fresh with the heading row at row 0 and the data at row 1; an
    ''' existing file gets the row appended. The file is then reloaded so the new row reaches lvals
    ''' from the file.
    ''' </summary>
    Private Sub cmdNewTemplate_Click(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing, Optional ByVal prompt As Boolean = True) Handles cmdNewTemplate.Click

        ' Sized wide enough for the appended single row. The new-file case replaces it with a
        ' two-row grid exactly as wide as the heading.
        Dim temps(0, 50) As String  'Name | PlanView Name Template | xGap |yGap|SheetSize|Dimension|Dim Offset|SortBy|Dim Style|Plan Tag Type|Page Width|Page Height|Display Unit|Filter|ViewScale|TitleBlock|ViewPort Type
        'this is for exporting to excel.
        Dim rowAdded As Integer = 0
        If IO.File.Exists(tbControlFile.Text) = False Then
            Dim fileH() As String = legendFileHeader()
            Dim arr(1, fileH.GetUpperBound(0)) As String
            Dim i As Integer = 0
            temps = arr
            For j As Integer = 0 To fileH.GetUpperBound(0)
                temps(0, j) = fileH(j)
                i = i + 1
            Next

            rowAdded = 1
        End If

        Dim langName As String = "Default"
        If prompt = True Then
            ' The prompt repeats until the name is unused. Cancelling proposes "Exported Item",
            ' and if that name is taken the user is asked again.
            Do
                Dim letForm As New InputLineForm("Template Name Form", "New Legend Template Name")
                letForm.TextBox1.Text = comboLegTemplateName.Text
                letForm.ShowDialog()
                If letForm.DialogResult = System.Windows.Forms.DialogResult.OK Then
                    langName = letForm.TextBox1.Text
                Else
                    langName = "Exported Item"
                End If
                If Not ARCWSchedule.lvals.ContainsKey(langName) Then
                    Exit Do
                Else
                    MsgBox("Template name is already in use. Please try a new name.")
                End If
            Loop

            'determine if we are adding or replacing.

            Dim currentLeg As myCWLegendClass = ARCWSchedule.currentLeg
            ' The row being edited is renamed and stored under the new name, so its current values
            ' carry over to the new template.
            If currentLeg Is Nothing Then
                currentLeg = New myCWLegendClass
            End If

            currentLeg.Name = langName
            ARCWSchedule.lvals.Add(langName, currentLeg)
            ARCWSchedule.currentLeg = currentLeg

        End If

        Dim rc As Integer = 0
        temps(rowAdded, rc) = langName
        rc = rc + 1
        temps(rowAdded, rc) = tbPlanNamingTemplate.Text
        rc = rc + 1
        temps(rowAdded, rc) = tbXGap.Text
        rc = rc + 1
        temps(rowAdded, rc) = tbYGap.Text
        rc = rc + 1
        temps(rowAdded, rc) = comboSS.Text
        rc = rc + 1
        temps(rowAdded, rc) = cbDim.Checked.ToString
        rc = rc + 1
        temps(rowAdded, rc) = tbDimOffset.Text
        rc = rc + 1
        temps(rowAdded, rc) = comboSortPar.Text
        rc = rc + 1
        temps(rowAdded, rc) = comboDStyle.Text
        rc = rc + 1
        temps(rowAdded, rc) = comboTagPlan.Text
        rc = rc + 1

        temps(rowAdded, rc) = tbPageWidth.Text
        rc = rc + 1
        temps(rowAdded, rc) = tbPageHeight.Text
        rc = rc + 1
        ' The unit column always records the current project unit, in its integer form.
        temps(rowAdded, rc) = getProjectDisplayUnitType(Nothing, Nothing).myForgeasOldInteger
        rc = rc + 1
        temps(rowAdded, rc) = tbFilter.Text
        rc = rc + 1
        temps(rowAdded, rc) = tbViewScale.Text
        rc = rc + 1
        temps(rowAdded, rc) = lbTBlock.Text
        rc = rc + 1
        temps(rowAdded, rc) = lbViewport.Text
        rc = rc + 1
        ' Booleans are stored as their "True" or "False" text through implicit conversion.
        temps(rowAdded, rc) = cbRecreateViews.Checked
        rc = rc + 1
        temps(rowAdded, rc) = cbSheet.Checked
        rc = rc + 1
        temps(rowAdded, rc) = cbPlan.Checked
        rc = rc + 1
        temps(rowAdded, rc) = cbPDimOverall.Checked
        rc = rc + 1

        temps(rowAdded, rc) = cbPDimCL.Checked
        rc = rc + 1
        temps(rowAdded, rc) = cbPDimFaces.Checked
        rc = rc + 1
        temps(rowAdded, rc) = cbElev.Checked
        rc = rc + 1
        temps(rowAdded, rc) = cbEDimOverall.Checked
        rc = rc + 1
        temps(rowAdded, rc) = cbEdimCL.Checked
        rc = rc + 1
        temps(rowAdded, rc) = cbEDimFaces.Checked
        rc = rc + 1
        temps(rowAdded, rc) = cbEDimAcross.Checked
        rc = rc + 1
        temps(rowAdded, rc) = tbSheetName.Text
        rc = rc + 1
        temps(rowAdded, rc) = tbSheetNum.Text
        rc = rc + 1
        temps(rowAdded, rc) = lbPlanTemplate.Text
        rc = rc + 1
        temps(rowAdded, rc) = lbElevTemplate.Text
        rc = rc + 1
        temps(rowAdded, rc) = comboTagElev.Text
        rc = rc + 1
        temps(rowAdded, rc) = comboTagPanel.Text
        rc = rc + 1
        temps(rowAdded, rc) = tbElevNamingTemplate.Text
        rc = rc + 1
        temps(rowAdded, rc) = tbViewExtension.Text
        rc = rc + 1
        ' If writing the new file fails, the path is reset to Command.arSaveTo plus
        ' "ARCWLegend.xlsx", that setting is saved, and the method ends without reloading.
        If rowAdded = 1 Then
            If Not ExcelWrite(tbControlFile.Text, temps, Nothing, False, False, False, Nothing, True, False, True, Nothing, True, False, ":") Then
                MsgBox("Invalid file name " & wrap(tbControlFile.Text, False, False, ",") & ". Resetting to default.")
                tbControlFile.Text = Command.arSaveTo & "ARCWLegend.xlsx"
                setvars(True)
                Exit Sub
            End If
        Else
            ExcelAddToVals(tbControlFile.Text, temps, False)
        End If
        ' Reloads the file and selects the new name, leaving the form dirty so the settings are
        ' saved on OK.
        reloadExcel(langName)
        If Not comboLegTemplateName.Items.Contains(langName) Then
            comboLegTemplateName.Items.Add(langName)
        End If
        comboLegTemplateName.Text = langName
        comboLegTemplateName.SelectedItem = langName
        changed = True
    End Sub

    ''' <summary>
    ''' Re-reads the control file while keeping the user's place: the selection is remembered and
    ''' handlers detached during the load. A failed load opens the browse dialog, and a cancel there
    ''' returns False. Afterwards it selects selVal, else the previous index, else index 0.
    ''' Exceptions are swallowed and True returned.
    ''' </summary>
    Private Function reloadExcel(Optional ByVal selVal As String = "") As Boolean
        Try
            Dim iSel As Integer = comboLegTemplateName.SelectedIndex
            Dim ttext As String = comboLegTemplateName.Text

            startHandlers(True)
            Dim browseCancelled As Boolean = False
            Dim oldVersion As Boolean = False
            If Not loadExcel(tbControlFile.Text, oldVersion) Then
                cmdControlFile_Click(Nothing, Nothing, browseCancelled)
                If browseCancelled Then
                    Return False
                End If

            End If
            startHandlers(False)
            changed = False
            onGridUpdate = False


            If comboLegTemplateName.Items.Contains(selVal) Then
                ' Clearing the text first forces a change event even when selVal is already shown.
                ' The empty text is ignored by the TextChanged guard, and the real name then
                ' triggers loadVals.
                comboLegTemplateName.Text = ""
                comboLegTemplateName.Text = selVal
            End If
            If comboLegTemplateName.SelectedIndex = -1 Then
                comboLegTemplateName.SelectedIndex = iSel
            End If
            ' An unselected combo has a Nothing item, which compares equal to "" here, so index 0
            ' is selected. On an empty list this throws and is swallowed.
            If comboLegTemplateName.SelectedItem = "" Then
                comboLegTemplateName.SelectedIndex = 0
            End If
        Catch ex As Exception
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Pending edits are saved first so that the opened file shows them. After it is opened the
    ''' user may reload it, keeping the current template selected.
    ''' </summary>
    Private Sub cmdOpen_Click(sender As Object, e As EventArgs) Handles cmdOpen.Click
        If changed Then
            setvars(True)
        End If

        If System.IO.File.Exists(tbControlFile.Text) Then
            ExcelOpen(tbControlFile.Text, False, True)
            If MsgBox("Reload excel file?", MsgBoxStyle.YesNo) = vbYes Then
                reloadExcel(comboLegTemplateName.Text)
            End If
        Else
            MsgBox(tbControlFile.Text & " does not exist. Use the export option.")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Runtime-wired title block handler; it stores the selection and marks the form dirty.
    ''' </summary>
    Private Sub lbcomboTBlock_SelectedIndexChanged(sender As Object, e As EventArgs)
        ARCWSchedule.currentLeg.TitleBlock = lbTBlock.Text
        changed = True
    End Sub
    ''' <summary>
    ''' Runtime-wired, so filter text typed while handlers are detached is not stored until the next
    ''' change.
    ''' </summary>
    Private Sub tbFilter_TextChanged(sender As Object, e As EventArgs)
        ARCWSchedule.currentLeg.Filter = tbFilter.Text
        changed = True
    End Sub


    ''' <summary>
    ''' Runs on Leave, not on every keystroke. Text that fails to convert keeps the previous native
    ''' value, but the form is still marked dirty.
    ''' </summary>
    Private Sub tbPageWidth_TextChanged(sender As Object, e As EventArgs) Handles tbPageWidth.Leave
        Try
            ARCWSchedule.currentLeg.pageWidth = unitsProjtoNative(tbPageWidth.Text, Nothing)
        Catch ex As Exception

        End Try

        changed = True

    End Sub

    ''' <summary>
    ''' tbRowsCols holds "width:height" as written by rowAndColCalculator; for example "2.50:1.80"
    ''' fills width 2.50 and height 1.80. The Leave handlers are called directly because setting
    ''' Text does not raise Leave. Text without ":" throws on the second element.
    ''' </summary>
    Private Sub CopyToPageWidthHeightToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToPageWidthHeightToolStripMenuItem.Click
        Dim ar As String() = tbRowsCols.Text.Split(":")
        tbPageWidth.Text = ar(0)
        tbPageHeight.Text = ar(1)
        tbPageHeight_TextChanged()
        tbPageWidth_TextChanged(Nothing, Nothing)

        changed = True
    End Sub

    ''' <summary>
    ''' Optional parameters let this Leave handler be called directly from code as well.
    ''' </summary>
    Private Sub tbPageHeight_TextChanged(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing) Handles tbPageHeight.Leave
        Try
            ARCWSchedule.currentLeg.pageHeight = unitsProjtoNative(tbPageHeight.Text, Nothing)
        Catch ex As Exception

        End Try

        changed = True
    End Sub
    ''' <summary>
    ''' Stores the horizontal gap in native units; text that fails to convert leaves the old value.
    ''' </summary>
    Private Sub tbXGap_TextChanged(sender As Object, e As EventArgs) Handles tbXGap.Leave
        Try
            ARCWSchedule.currentLeg.xGap = unitsProjtoNative(tbXGap.Text, Nothing)
        Catch ex As Exception

        End Try
        changed = True
    End Sub
    ''' <summary>
    ''' Stores the vertical gap in native units; text that fails to convert leaves the old value.
    ''' </summary>
    Private Sub tbyGap_TextChanged(sender As Object, e As EventArgs) Handles tbYGap.Leave
        Try
            ARCWSchedule.currentLeg.yGap = unitsProjtoNative(tbYGap.Text, Nothing)
        Catch ex As Exception

        End Try

        changed = True
    End Sub
    ''' <summary>
    ''' Pushes all four length fields into currentLeg without waiting for focus to leave them.
    ''' </summary>
    Private Sub forceupdate()
        tbXGap_TextChanged(Nothing, Nothing)
        tbyGap_TextChanged(Nothing, Nothing)
        tbPageWidth_TextChanged(Nothing, Nothing)
        tbPageHeight_TextChanged(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Bound with Handles, so it also runs on programmatic text changes such as those in loadVals
    ''' and lbTBlock_SelectedIndexChanged, refreshing the usable-area readout each time.
    ''' </summary>
    Private Sub comboSS_TextChanged(sender As Object, e As EventArgs) Handles comboSS.TextChanged
        ARCWSchedule.currentLeg.SheetSize = comboSS.Text
        changed = True
        rowAndColCalculator()
    End Sub

    ''' <summary>
    ''' A Nothing sender marks a call from code, which only refreshes enabled states. Style and
    ''' offset follow cbDim alone, while each set of plan or elevation sub-flags needs both cbDim
    ''' and its view checkbox. For example, cbDim on with cbPlan off disables the plan sub-flags.
    ''' </summary>
    Private Sub cbDim_CheckedChanged(sender As Object, e As EventArgs) Handles cbDim.CheckedChanged
        ARCWSchedule.currentLeg.cbDim = cbDim.Checked.ToString
        If Not sender Is Nothing Then
            changed = True
        End If

        Dim enabled As Boolean = cbDim.Checked
        Dim ePlanEnable As Boolean = cbDim.Checked And cbPlan.Checked
        Dim eElevEnable As Boolean = cbDim.Checked And cbElev.Checked
        comboDStyle.Enabled = enabled
        tbDimOffset.Enabled = enabled

        cbEDimAcross.Enabled = eElevEnable
        cbEdimCL.Enabled = eElevEnable
        cbEDimFaces.Enabled = eElevEnable
        cbEDimOverall.Enabled = eElevEnable

        cbPDimCL.Enabled = ePlanEnable
        cbPDimFaces.Enabled = ePlanEnable
        cbPDimOverall.Enabled = ePlanEnable
    End Sub

    ''' <summary>
    ''' One-based position of the typed name; 0 when the name is not listed.
    ''' </summary>
    Private Function getTemplateIdx() As Integer
        Return comboLegTemplateName.Items.IndexOf(comboLegTemplateName.Text) + 1
    End Function

    ''' <summary>
    ''' Leave handler for the dimension offset; text that fails to convert keeps the previous value.
    ''' </summary>
    Private Sub tbDimOffset_TextChanged(sender As Object, e As EventArgs) Handles tbDimOffset.Leave
        Try
            ARCWSchedule.currentLeg.DimOffset = unitsProjtoNative(tbDimOffset.Text, Nothing)
        Catch ex As Exception

        End Try
        changed = True
    End Sub

    Private Sub ComboSort_SelectedIndexChanged(sender As Object, e As EventArgs)
        ARCWSchedule.currentLeg.SortBy = comboSortPar.Text
        changed = True
    End Sub

    Private Sub ComboDStyle_SelectedIndexChanged(sender As Object, e As EventArgs)
        ARCWSchedule.currentLeg.DimStyleString = comboDStyle.Text
        changed = True
    End Sub

    ''' <summary>
    ''' Choosing the "Load ARCurtainWallTag" entry loads that family, refreshes every list through
    ''' listStuffer and selects its default type. A failed load falls back to "&lt;None&gt;". Either
    ''' way the final text is stored in currentLeg.
    ''' </summary>
    Private Sub comboTagPlan_SelectedIndexChanged(sender As Object, e As EventArgs)
        If comboTagPlan.Text = "Load ARCurtainWallTag" Then

            Dim famSym As FamilySymbol = Nothing
            Dim loadMsg As String = Nothing
            Dim loadFile As String = Nothing
            If Not IsNothing(loadZentaDexFamily("ARCurtainWallTag", Nothing, Nothing, famSym, Nothing, False, True, loadMsg, loadFile, False, True)) Then
                listStuffer()

                comboTagPlan.Text = "ARCurtainWallTag:ARCurtainWallTag"
            Else
                comboTagPlan.Text = "<None>"
            End If

        End If
        ARCWSchedule.currentLeg.TagPlanString = comboTagPlan.Text
        comboTagPlan.Update()
        changed = True
    End Sub

    ''' <summary>
    ''' Same load-on-demand rule as the plan tag, stored as the elevation tag.
    ''' </summary>
    Private Sub comboTagElev_SelectedIndexChanged(sender As Object, e As EventArgs)
        If comboTagElev.Text = "Load ARCurtainWallTag" Then
            Dim famSym As FamilySymbol = Nothing
            Dim loadMsg As String = Nothing
            Dim loadFile As String = Nothing
            If Not IsNothing(loadZentaDexFamily("ARCurtainWallTag", Nothing, Nothing, famSym, Nothing, False, True, loadMsg, loadFile, False, True)) Then
                listStuffer()

                comboTagElev.Text = "ARCurtainWallTag:ARCurtainWallTag"
            Else
                comboTagElev.Text = "<None>"
            End If

        End If
        ARCWSchedule.currentLeg.TagElevString = comboTagElev.Text
        comboTagElev.Update()
        changed = True
    End Sub

    ''' <summary>
    ''' Same load-on-demand rule, using the ARCurtainPanelTag family for panel tags.
    ''' </summary>
    Private Sub comboTagPanel_SelectedIndexChanged(sender As Object, e As EventArgs)
        If comboTagPanel.Text = "Load ARCurtainPanelTag" Then
            Dim famSym As FamilySymbol = Nothing
            Dim loadMsg As String = Nothing
            Dim loadFile As String = Nothing
            If Not IsNothing(loadZentaDexFamily("ARCurtainPanelTag", Nothing, Nothing, famSym, Nothing, False, True, loadMsg, loadFile, False, True)) Then
                listStuffer()

                comboTagPanel.Text = "ARCurtainPanelTag:ARCurtainPanelTag"
            Else
                comboTagPanel.Text = "<None>"
            End If

        End If
        ARCWSchedule.currentLeg.TagPanelString = comboTagPanel.Text
        comboTagPanel.Update()
        changed = True
    End Sub


    Private Sub lockFields()

    End Sub

    ''' <summary>
    ''' Runtime-wired companion of comboSS_TextChanged; it refreshes the usable-area readout when a
    ''' list item is picked.
    ''' </summary>
    Private Sub comboSS_SelectedIndexChanged(sender As Object, e As EventArgs)
        rowAndColCalculator()
        changed = True

    End Sub

    Private Sub tbControlFile_DoubleClick(sender As Object, e As EventArgs) Handles tbControlFile.MouseDoubleClick
        ArExplorerSelFile(tbControlFile.Text, 0)
    End Sub

    ''' <summary>
    ''' Cancel still runs setvars(True), which saves the form settings and writes the control file
    ''' when the form is dirty, and then clears both flags.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        setvars(True)
        changed = False
        onGridUpdate = False
        Return
    End Sub
    ''' <summary>
    ''' Fills tbRowsCols with "width:height" in project display units. A combo text containing ":"
    ''' that names a title block type uses that family's clear area. Otherwise the preset from
    ''' sheetSize is reduced by a 0.33 native margin on each side; for example, a preset of 3.0 by
    ''' 2.0 gives 2.67 and 1.67 before display conversion. No match and no preset leave the readout
    ''' unchanged.
    ''' </summary>
    Private Function rowAndColCalculator() As String
        If comboSS.Text Is Nothing Then comboSS.Text = "A1"
        Dim ar As Double() = sheetSize(comboSS.Text)
        Dim usedFamily As Boolean = False
        If comboSS.Text.Contains(":") Then
            Dim tFamSym As FamilySymbol = getTblockFamily(comboSS.Text, False, Nothing)
            If Not tFamSym Is Nothing Then
                Dim sizeFrom As zoneViews.SheetSizeDeterminedby = zoneViews.SheetSizeDeterminedby.NotFound
                Dim sizeMsg As String = Nothing
                Dim cArea As myTblockSizeClass = zoneViews.getTblockClearAreas(tFamSym, sizeFrom, sizeMsg)
                ar = {cArea.XClear, cArea.YClear}
                tbRowsCols.Text = unitsNativetoProjDisplay(cArea.Width, Nothing, 2) & ":" & unitsNativetoProjDisplay(cArea.Height, Nothing, 2)
                usedFamily = True
            End If
        End If
        If usedFamily = False Then
            If Not ar Is Nothing Then
                Dim Margin As Double = 0.33
                Dim xsheet As Double = ar(0) - Margin
                Dim ysheet As Double = ar(1) - Margin

                tbRowsCols.Text = unitsNativetoProjDisplay(xsheet, Nothing, 2) & ":" & unitsNativetoProjDisplay(ysheet, Nothing, 2)
            End If
        End If
    End Function

    ''' <summary>
    ''' Replaces the combo items with the delimited parts. "a,b,c" adds three items and returns 2,
    ''' the upper bound of the split array. Text with no delimiter adds one item and returns 1. An
    ''' empty string returns 0 and leaves the items untouched.
    ''' </summary>
    Public Shared Function str2combo(ByVal cb As ComboBox, ByVal str As String, Optional ByVal splitchar As String = ",") As Integer
        Dim ar1() As String
        If str.Length = 0 Then
            Return 0
        End If
        cb.Items.Clear()
        If str.Contains(splitchar) Then
            ar1 = str.Split(splitchar)
            For j As Integer = 0 To ar1.GetUpperBound(0)
                cb.Items.Add(ar1(j))
            Next
            str2combo = ar1.GetUpperBound(0)
        Else
            cb.Items.Add(str)
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Loads column 0 of each grid row into the combo, skipping blank cells; a Nothing grid leaves
    ''' the combo as it is.
    ''' </summary>
    Public Shared Function array2combo(ByVal cb As ComboBox, ByVal str As String(,))
        If str Is Nothing Then Return 0
        cb.Items.Clear()

        For j As Integer = 0 To str.GetUpperBound(0)
            If Not String.IsNullOrWhiteSpace(str(j, 0)) Then
                cb.Items.Add(str(j, 0))
            End If
        Next
    End Function

    ''' <summary>
    ''' Attaches or detaches the eleven handlers that are wired at runtime rather than by Handles.
    ''' Callers detach them around bulk fills so that loading a row does not overwrite currentLeg or
    ''' create templates from interim combo text. eventCnt keeps each attach and detach from
    ''' repeating.
    ''' </summary>
    Private Function startHandlers(Optional ByVal disable As Boolean = False) As Boolean
        If disable Then
            If eventCnt <> 0 Then
                RemoveHandler comboSS.SelectedIndexChanged, AddressOf comboSS_SelectedIndexChanged
                RemoveHandler tbFilter.TextChanged, AddressOf tbFilter_TextChanged
                RemoveHandler comboSortPar.SelectedIndexChanged, AddressOf ComboSort_SelectedIndexChanged
                RemoveHandler comboDStyle.SelectedIndexChanged, AddressOf ComboDStyle_SelectedIndexChanged

                RemoveHandler comboTagPlan.SelectedIndexChanged, AddressOf comboTagPlan_SelectedIndexChanged
                RemoveHandler comboTagElev.SelectedIndexChanged, AddressOf comboTagElev_SelectedIndexChanged
                RemoveHandler comboTagPanel.SelectedIndexChanged, AddressOf comboTagPanel_SelectedIndexChanged
                RemoveHandler lbTBlock.SelectedIndexChanged, AddressOf lbcomboTBlock_SelectedIndexChanged
                RemoveHandler comboLegTemplateName.SelectedIndexChanged, AddressOf comboLeg_SelectedIndexChanged
                RemoveHandler comboLegTemplateName.TextChanged, AddressOf comboLegTemplateName_TextChanged
                RemoveHandler lbViewport.SelectedIndexChanged, AddressOf lbViewport_SelectedIndexChanged
                eventCnt -= 1

            End If
        Else
            If eventCnt <= 0 Then
                AddHandler comboSS.SelectedIndexChanged, AddressOf comboSS_SelectedIndexChanged
                AddHandler tbFilter.TextChanged, AddressOf tbFilter_TextChanged
                AddHandler comboSortPar.SelectedIndexChanged, AddressOf ComboSort_SelectedIndexChanged
                AddHandler comboDStyle.SelectedIndexChanged, AddressOf ComboDStyle_SelectedIndexChanged

                AddHandler comboTagPlan.SelectedIndexChanged, AddressOf comboTagPlan_SelectedIndexChanged
                AddHandler comboTagElev.SelectedIndexChanged, AddressOf comboTagElev_SelectedIndexChanged
                AddHandler comboTagPanel.SelectedIndexChanged, AddressOf comboTagPanel_SelectedIndexChanged

                AddHandler lbTBlock.SelectedIndexChanged, AddressOf lbcomboTBlock_SelectedIndexChanged
                AddHandler comboLegTemplateName.SelectedIndexChanged, AddressOf comboLeg_SelectedIndexChanged
                AddHandler comboLegTemplateName.TextChanged, AddressOf comboLegTemplateName_TextChanged
                AddHandler lbViewport.SelectedIndexChanged, AddressOf lbViewport_SelectedIndexChanged
                eventCnt += 1
            End If

        End If

    End Function

    ''' <summary>
    ''' Turns a gap change made before the form was shown into a pending save.
    ''' </summary>
    Private Sub arcwscheduleForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If gapChanged Then
            gapChanged = False
            changed = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the naming dialog for plan views and stores the result only when it differs, so an
    ''' unchanged name does not mark the form dirty.
    ''' </summary>
    Private Sub cmdPlanViewName_Click(sender As Object, e As EventArgs) Handles cmdPlanViewName.Click
        viewnameClick("ARCWLegend", "ARCWLegendName.xlsx", tbPlanNamingTemplate, tbPlanNamingTemplate)

        If Not ARCWSchedule.currentLeg.ViewPlanNameTemplate = tbPlanNamingTemplate.Text Then
            ARCWSchedule.currentLeg.ViewPlanNameTemplate = tbPlanNamingTemplate.Text
            changed = True
        End If
    End Sub
    ''' <summary>
    ''' Same as the plan name button, for the elevation view name template.
    ''' </summary>
    Private Sub cmdElevName_Click(sender As Object, e As EventArgs) Handles cmdElevViewName.Click
        viewnameClick("ARCWLegend", "ARCWLegendName.xlsx", tbElevNamingTemplate, tbElevNamingTemplate)
        If Not ARCWSchedule.currentLeg.ViewElevNameTemplate = tbElevNamingTemplate.Text Then
            ARCWSchedule.currentLeg.ViewElevNameTemplate = tbElevNamingTemplate.Text
            changed = True
        End If
    End Sub
    ''' <summary>
    ''' Needs one sample curtain wall to list its parameters: the first in the host document, or,
    ''' when links are included, the first linked wall, read through its link document. With no wall
    ''' it returns "" and changes nothing. The saved parameter table and choice are passed to the
    ''' dialog, and written back only after a name is accepted.
    ''' </summary>
    Private Function viewnameClick(ByVal vargrp As String, ByVal file As String, ByRef tb As TextBox, ByRef tbDrop As TextBox) As Object
        Dim wallList As System.Collections.Generic.List(Of Wall) = ARCWSchedule.getAllCurtainWalls(Nothing, True)
        Dim cWall As Wall = Nothing

        If Not wallList Is Nothing AndAlso wallList.Count > 0 Then
            cWall = wallList.First
        Else
            If cbIncLinks.Checked Then
                Dim wrefList As System.Collections.Generic.List(Of Reference) = ARCWSchedule.getAllCurtainWallsAsRefs(Nothing, True, True, True)
                If Not wrefList Is Nothing Then
                    Dim eRef As Reference = wrefList.First()
                    Dim linst As RevitLinkInstance = eRef.myGetLinkInstance()
                    Dim linkDoc As Document = linst.GetLinkDocument
                    cWall = eRef.myGetElement(linkDoc)
                End If
            End If
        End If

        If cWall Is Nothing Then Return ""

        Dim exiVals As String(,) = Nothing
        Dim nameDrop As String = Nothing
        ' Returns the saved template text and fills exiVals and nameDrop from the settings group.
        Dim getTemplate As String = getNameTemplatefromReg(vargrp, exiVals, nameDrop)

        Dim retIndex As Integer = -1
        If String.IsNullOrWhiteSpace(tbDrop.Text) Then
            tbDrop.Text = nameDrop
        End If
        Dim nameString As String = generateNamingParString(cWall, vargrp, Command.arData & file, tbDrop.Text, getTemplate, exiVals, retIndex, tbDrop.Text)

        If Not nameString Is Nothing Then
            tb.Text = nameString

            setNameTemplateInReg(vargrp, exiVals, tbDrop.Text, retIndex)
        End If
    End Function

    ''' <summary>
    ''' Saves the parameter table as one string under "Pars", using "}" and "{" as delimiters, and
    ''' the chosen entry name under "comboDrop". The row index is saved under "Index" only when the
    ''' table string is not blank. A Nothing table saves nothing and returns False.
    ''' </summary>
    Private Function setNameTemplateInReg(ByVal varGrpName As String, ByVal arr As String(,), ByVal nameSet As String, ByVal arrayindex As Integer) As Boolean
        'to keep it simple..  save to registry the console list and the selected entry.
        If arr Is Nothing Then Return False

        Dim parStr As String = arrayToString(arr, "}", "{", False, False)
        getSetStrVar(varGrpName, parStr, "Pars", True, "", False, Nothing)

        getSetStrVar(varGrpName, nameSet, "comboDrop", True, "", False, Nothing)
        If String.IsNullOrWhiteSpace(parStr) Then
            Return ""
        Else
            getSetStrVar(varGrpName, arrayindex, "Index", True, "0", False, Nothing)
            Return True
        End If

    End Function
    ''' <summary>
    ''' Reads back what setNameTemplateInReg saved and returns the concatenated non-blank cells of
    ''' the saved row, column 0 included. For example, row ["Std", "CW-", "Mark"] returns
    ''' "StdCW-Mark". A blank "Pars" returns "" and leaves arr untouched.
    ''' </summary>
    Private Function getNameTemplatefromReg(ByVal varGrpName As String, Optional ByRef arr As String(,) = Nothing, Optional ByRef nameSet As String = Nothing) As String
        'to keep it simple..  save to registry the console list and the selected entry.

        Dim parStr As String
        Dim getTemplate As String

        getSetStrVar(varGrpName, parStr, "Pars", False, "", False, Nothing)
        getSetStrVar(varGrpName, nameSet, "comboDrop", False, "", False, Nothing)

        If String.IsNullOrWhiteSpace(parStr) Then
            Return ""
        Else
            Dim retval As Integer = 0
            getSetStrVar(varGrpName, retval, "Index", False, "0", False, Nothing)
            arr = Utils.stringToArray(parStr, False, "}", "{", -1, -1)
            getTemplate = ""
            ' A saved index past the last row is clamped; for example, 5 with three rows becomes
            ' 2.
            If retval > arr.GetUpperBound(0) Then
                retval = arr.GetUpperBound(0)
            End If
            Try


                For jj As Integer = 0 To arr.GetUpperBound(1)
                    If Not String.IsNullOrWhiteSpace(arr(retval, jj)) Then
                        getTemplate = getTemplate & arr(retval, jj)
                    End If
                Next
            Catch ex As Exception
                writelog(ex.Message & vbNewLine & ex.StackTrace, "", False, False, False, False, False, False)
            End Try
            Return getTemplate
        End If
    End Function

    ''' <summary>
    ''' Lists the element's parameters with quotes stripped and "None" first, and finds the saved
    ''' row whose column 0 equals exiDrop. It then shows NameFormatForm. On OK the chosen row of the
    ''' shared NameFormatForm.p grid gives the leading text in column 1 and parameter/suffix pairs
    ''' from column 2 on, and the name is built by bldName. exiDrop, retIndex and templateName
    ''' return the choice; a cancel returns Nothing.
    ''' </summary>
    Public Shared Function generateNamingParString(ByVal ele As Autodesk.Revit.DB.Element, ByVal varGrp As String,
                                 ByVal templateFile As String,
                                 Optional ByRef exiDrop As String = Nothing,
                                 Optional ByVal curNameStr As String = Nothing,
                                 Optional ByVal exiVals As String(,) = Nothing,     'loaded values from excel file tempalteFile.
                                 Optional ByRef retIndex As Integer = -1,
                                 Optional ByRef templateName As String = Nothing) As String

        Dim retval As String = ""
        Dim tempName As String
        Dim pref(6) As String
        Dim suffix(6) As String

        retval = ListPars(ele.Parameters, "", False, True, False, ele, ",", False, vbCrLf, False, Nothing, False)

        retval = "None," & retval.Replace(Chr(34), "")

        Dim parArray As String() = stringToSingleArray(retval, ",")
        Dim existingArray As String() = Nothing

        If Not exiDrop Is Nothing Then
            If Not exiVals Is Nothing Then
                For j As Integer = 0 To exiVals.GetUpperBound(0)
                    If exiVals(j, 0).Equals(exiDrop) Then
                        existingArray = exiVals.myrowtoSingleArray(j, 0, -1)
                        Exit For
                    End If
                Next
            End If
        End If

        Dim dialog As NameFormatForm = New NameFormatForm(varGrp, templateFile, parArray, ele, existingArray, exiDrop)

        If System.Windows.Forms.DialogResult.OK = dialog.ShowDialog() Then

            Dim temps As String(,) = NameFormatForm.p

            Dim iArray As Integer = dialog.arrayIndex
            tempName = temps(iArray, 1)
            templateName = dialog.templateName
            Dim k As Integer = 1
            Try
                ' pref and suffix hold slots 1 to 6. A seventh pair would index past the end, and
                ' the Try ends collection there.
                For jj As Integer = 2 To temps.GetUpperBound(1) Step 2
                    pref(k) = temps(iArray, jj)
                    suffix(k) = temps(iArray, jj + 1)
                    k = k + 1
                Next
            Catch ex As Exception
            End Try
            Dim tlistName As String = temps(iArray, 0)
            exiDrop = tlistName
            templateFile = NameFormatForm.controlFile
            retIndex = iArray

            Return bldName(tlistName, tempName, pref, suffix)

        Else
            Return Nothing
        End If


    End Function

    Public Shared Function bldName(ByVal printNameTemplate As String, ByVal namprefix As String, ByVal par() As String, ByVal suf() As String) As String

        Dim pp As String = namprefix
        For kk As Integer = 1 To 6
            If String.IsNullOrWhiteSpace(par(kk)) Or par(kk) = "None" Or par(kk) = "<None>" Then
                Exit For
            End If
            pp = pp + "<" & par(kk) & ">" & suf(kk)


        Next
        Return pp

    End Function

    ''' <summary>
    ''' Bound to Click, so only user clicks reach it and programmatic Checked changes in loadVals do
    ''' not. The plan dimension sub-flags are enabled only while both cbPlan and cbDim are checked.
    ''' </summary>
    Private Sub cbPlan_CheckedChanged(sender As Object, e As EventArgs) Handles cbPlan.Click
        ARCWSchedule.currentLeg.cbPlan = cbPlan.Checked
        changed = True
        Dim enabled As Boolean = cbPlan.Checked And cbDim.Checked
        cbPDimCL.Enabled = enabled
        cbPDimFaces.Enabled = enabled
        cbPDimOverall.Enabled = enabled

    End Sub

    ''' <summary>
    ''' Click handler for the overall plan dimension flag.
    ''' </summary>
    Private Sub cbPDimOverall_CheckedChanged(sender As Object, e As EventArgs) Handles cbPDimOverall.Click
        ARCWSchedule.currentLeg.cbPDimOverall = cbPDimOverall.Checked
        changed = True
    End Sub


    ''' <summary>
    ''' Click handler for the centre-line plan dimension flag.
    ''' </summary>
    Private Sub cbPDimCL_CheckedChanged(sender As Object, e As EventArgs) Handles cbPDimCL.Click
        ARCWSchedule.currentLeg.cbPDimCL = cbPDimCL.Checked
        changed = True
    End Sub

    ''' <summary>
    ''' Click handler for the mullion-face plan dimension flag.
    ''' </summary>
    Private Sub cbPDimFaces_CheckedChanged(sender As Object, e As EventArgs) Handles cbPDimFaces.Click
        ARCWSchedule.currentLeg.cbPDimFaces = cbPDimFaces.Checked
        changed = True
    End Sub

    ''' <summary>
    ''' Mirrors cbPlan for elevations, and also enables the elevation view-type list only while
    ''' elevations are created.
    ''' </summary>
    Private Sub cbElev_CheckedChanged(sender As Object, e As EventArgs) Handles cbElev.Click
        ARCWSchedule.currentLeg.cbElev = cbElev.Checked
        changed = True

        Dim enabled As Boolean = cbElev.Checked And cbDim.Checked
        cbEDimAcross.Enabled = enabled

        cbEdimCL.Enabled = enabled
        cbEDimFaces.Enabled = enabled
        cbEDimOverall.Enabled = enabled
        lbElevTemplate.Enabled = cbElev.Checked
    End Sub

    ''' <summary>
    ''' Click handler for the overall elevation dimension flag.
    ''' </summary>
    Private Sub cbEDimOverall_CheckedChanged(sender As Object, e As EventArgs) Handles cbEDimOverall.Click
        ARCWSchedule.currentLeg.cbEDimOverall = cbEDimOverall.Checked
        changed = True
    End Sub

    ''' <summary>
    ''' Click handler for the centre-line elevation dimension flag.
    ''' </summary>
    Private Sub cbEdimCL_CheckedChanged(sender As Object, e As EventArgs) Handles cbEdimCL.Click
        ARCWSchedule.currentLeg.cbEdimCL = cbEdimCL.Checked
        changed = True

    End Sub

    ''' <summary>
    ''' Click handler for the mullion-face elevation dimension flag.
    ''' </summary>
    Private Sub cbEDimFaces_CheckedChanged(sender As Object, e As EventArgs) Handles cbEDimFaces.Click
        ARCWSchedule.currentLeg.cbEDimFaces = cbEDimFaces.Checked
        changed = True
    End Sub

    ''' <summary>
    ''' Click handler for the horizontal elevation dimension flag.
    ''' </summary>
    Private Sub cbEDimAcross_CheckedChanged(sender As Object, e As EventArgs) Handles cbEDimAcross.Click
        ARCWSchedule.currentLeg.cbEDimAcross = cbEDimAcross.Checked
        changed = True

    End Sub

    ''' <summary>
    ''' Bound to TextChanged, so it also fires while loadVals fills the box. Text that is not a
    ''' number keeps the previous scale but still marks the form dirty.
    ''' </summary>
    Private Sub tbViewScale_TextChanged(sender As Object, e As EventArgs) Handles tbViewScale.TextChanged
        Try
            ARCWSchedule.currentLeg.ViewScale = CDbl(tbViewScale.Text)
        Catch ex As Exception

        End Try

        changed = True
    End Sub

    ''' <summary>
    ''' Same parse rule as the view scale; the extension is kept in project units, not native units.
    ''' </summary>
    Private Sub tbViewExtension_TextChanged(sender As Object, e As EventArgs) Handles tbViewExtension.TextChanged
        Try
            ARCWSchedule.currentLeg.ViewExtensionProjectUnits = CDbl(tbViewExtension.Text)
        Catch ex As Exception

        End Try

        changed = True
    End Sub


    ''' <summary>
    ''' Copying the title block into comboSS fires comboSS_TextChanged, which updates SheetSize and
    ''' the usable-area readout before the readout is recomputed here.
    ''' </summary>
    Private Sub lbTBlock_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lbTBlock.SelectedIndexChanged
        ARCWSchedule.currentLeg.TitleBlock = lbTBlock.Text
        comboSS.Text = lbTBlock.Text
        changed = True
        rowAndColCalculator()
    End Sub

    ''' <summary>
    ''' Bound to Click and also attached to SelectedIndexChanged by startHandlers, so either event
    ''' stores the viewport type.
    ''' </summary>
    Private Sub lbViewport_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lbViewport.Click
        ARCWSchedule.currentLeg.ViewportType = lbViewport.Text
        changed = True
    End Sub

    ''' <summary>
    ''' Click handler for the recreate-views flag.
    ''' </summary>
    Private Sub cbRecreateViews_CheckedChanged(sender As Object, e As EventArgs) Handles cbRecreateViews.Click
        ARCWSchedule.currentLeg.cbRecreateViews = cbRecreateViews.Checked
        changed = True
    End Sub

    ''' <summary>
    ''' Click handler storing the create-sheet flag; enabling and disabling is left to the
    ''' CheckedChanged handler below.
    ''' </summary>
    Private Sub cbSheet_CheckedChanged(sender As Object, e As EventArgs) Handles cbSheet.Click
        ARCWSchedule.currentLeg.cbSheet = cbSheet.Checked
        changed = True
    End Sub

    ''' <summary>
    ''' Enables or disables every control in GroupBox3 with the sheet checkbox. cbSheet is then
    ''' re-enabled, so that if it sits inside that group it can still be switched back on.
    ''' </summary>
    Private Sub cbSheet_CheckedChanged_1(sender As Object, e As EventArgs) Handles cbSheet.CheckedChanged
        Dim val As Boolean = cbSheet.Checked
        For Each ctrl As Control In GroupBox3.Controls
            ctrl.Enabled = val
        Next
        cbSheet.Enabled = True
    End Sub

    ''' <summary>
    ''' TextChanged-bound, so the sheet name template is stored on every edit, including fills made
    ''' by loadVals.
    ''' </summary>
    Private Sub tbSheetName_TextChanged(sender As Object, e As EventArgs) Handles tbSheetName.TextChanged
        ARCWSchedule.currentLeg.SheetNameTemplate = tbSheetName.Text
        changed = True
    End Sub

    ''' <summary>
    ''' TextChanged-bound, like the sheet name, so the numbering template follows every edit.
    ''' </summary>
    Private Sub tbSheetNum_TextChanged(sender As Object, e As EventArgs) Handles tbSheetNum.TextChanged
        ARCWSchedule.currentLeg.SheetNumberingTemplate = tbSheetNum.Text
        changed = True
    End Sub

    ''' <summary>
    ''' Stores the plan view type name on every selection change, including the resets made during
    ''' setvars.
    ''' </summary>
    Private Sub lbPlanTemplate_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lbPlanTemplate.SelectedIndexChanged
        ARCWSchedule.currentLeg.PlanTypeName = lbPlanTemplate.Text


        changed = True
    End Sub

    ''' <summary>
    ''' Stores the elevation view type name on every selection change, including the resets made
    ''' during setvars.
    ''' </summary>
    Private Sub lbElevTemplate_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lbElevTemplate.SelectedIndexChanged
        ARCWSchedule.currentLeg.ElevTypeName = lbElevTemplate.Text
        changed = True
    End Sub


End Class
