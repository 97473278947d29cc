' Synchronises the room data form's settings with values stored under the "RoomData" category. The
' direction is chosen by the mode flag, which is passed unchanged to every getsetFormValsinProject
' and getSetStrVar call, and all the work runs between transStart and transStop. A bulk
' getsetFormValsinProject pass runs on every call. When it leaves modVar True and mode is False, a
' validation branch fills any empty template, family, type and line-style list from the active
' project and checks each chosen name, gathering missing ones into one report. Otherwise settings
' are handled one key at a time, and with mode False every list is rebuilt before its stored
' selection is applied. On every call the auto-tag checkboxes are then coloured and the tooltips
' refreshed.
Option Explicit On
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Electrical
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports System.Reflection

Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing

Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Menu
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Button
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Window
Imports System.Management

Partial Public Class RoomDataForm
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' With mode False the branch that refills lists from the project runs. With mode True, in-memory
  ''' arrays such as selectedRoomPars, tagCatsElev and tagCatsPlan are first joined back into their
  ''' text boxes and then passed on.
  ''' </summary>
  Public Sub setvars(mode As Boolean)
    ' Paired with transStop at the end of the method. Every project query and setting call below
    ' runs between the two, so any new call that needs this belongs before transStop.
    transStart("SetVars", False)
    ' Starts False and is only read after being passed to getsetFormValsinProject, so its later
    ' value comes from that call. With mode False, a True value sends control into the validation
    ' branch.
    Dim modVar As Boolean = False
    ' Category under which every individual key in this method is stored or looked up.
    Dim cat As String = "RoomData"

    ' firstRun is a form-level flag. The extra pass with the final argument True happens only
    ' while it is set, and firstRun is cleared straight after. Only a True result from that pass
    ' clears the grid's columns.
    If firstRun Then
      If getsetFormValsinProject(Me, mode, "", modVar, True, True) Then
        dgv.Columns.Clear() 'only want to do when intialized and loading from project par
      End If
      firstRun = False
    End If
    ' Runs on every call, including the first, with the final argument False. Its effect on modVar
    ' decides which of the two large branches below executes.
    getsetFormValsinProject(Me, mode, "", modVar, True, False)
    ' In this validation branch each list is filled only while it is still empty, so values the
    ' bulk pass already loaded are kept. missingTemplate records that something had to be filled
    ' or is missing, and msgstr collects the missing names for one combined report.
    If modVar And Not mode Then
      Dim msgstr As String = ""
      Dim missingTemplate As Boolean = False
      If lbKeyTemplate.Items.Count = 0 Then
        missingTemplate = True
        ' Lists every floor plan view family type for the key plan choice.
        For Each dbView In Utils.getviewfamilytypes(ViewFamily.FloorPlan, Nothing, Nothing, True)
          lbKeyTemplate.Items.Add(dbView.Name)
        Next
        ' Index 0 is the fallback, then the first name containing room or rds in any case wins.
        ' Example: Floor Plan, Area Plan, RDS Plan selects index 2.
        If lbKeyTemplate.Items.Count > 0 Then
          lbKeyTemplate.SelectedIndex = 0
          'now try to find a match
          For i = 0 To lbKeyTemplate.Items.Count - 1
            ' Matching is done on the lower-cased text, so Room, ROOM and room all match.
            Dim str As String = lbKeyTemplate.Items.Item(i).ToString.ToLower
            If str.Contains("room") Or str.Contains("rds") Then
              lbKeyTemplate.SelectedIndex = i
              Exit For
            End If
          Next
        End If
      End If
      ' Looks up the type by the name now shown, and a zero count means that name is not in the
      ' project. Each report entry has three parts split by { and closed by }, matching the three
      ' headers and three column widths later given to advancedErrorlogbox.
      If cbKeyPlan.Checked AndAlso getviewfamilytypes(ViewFamily.FloorPlan, Nothing, lbKeyTemplate.Text, False).Count = 0 Then
        msgstr += "The required 'Key Plan' view type{" & lbKeyTemplate.Text & "{is missing. This will cause issues.}"
        missingTemplate = True
      End If

      ' Same fill and preselect rule as the key plan list, applied to the plan template list.
      If lbPlanTemplate.Items.Count = 0 Then
        missingTemplate = True
        For Each dbView In Utils.getviewfamilytypes(ViewFamily.FloorPlan, Nothing, Nothing, True)
          lbPlanTemplate.Items.Add(dbView.Name)
        Next
        If lbPlanTemplate.Items.Count > 0 Then
          lbPlanTemplate.SelectedIndex = 0
          'now try to find a match
          For i = 0 To lbPlanTemplate.Items.Count - 1
            Dim str As String = lbPlanTemplate.Items.Item(i).ToString.ToLower
            If str.Contains("room") Or str.Contains("rds") Then
              lbPlanTemplate.SelectedIndex = i
              Exit For
            End If
          Next
        End If
      End If
      ' Only checked when plans are to be created.
      If cbPlans.Checked AndAlso getviewfamilytypes(ViewFamily.FloorPlan, Nothing, lbPlanTemplate.Text, False).Count = 0 Then
        msgstr += "The required 'Plan' view type{" & lbPlanTemplate.Text & "{is missing. This will cause issues.}"
        missingTemplate = True
      End If

      ' Ceiling plan types feed the RCP choice. Unlike the two floor plan lists, filling this one
      ' does not set missingTemplate on its own.
      If lbRCPTemplate.Items.Count = 0 Then
        For Each dbView In Utils.getviewfamilytypes(ViewFamily.CeilingPlan, Nothing, Nothing, True)
          lbRCPTemplate.Items.Add(dbView.Name)
        Next
        If lbRCPTemplate.Items.Count > 0 Then
          lbRCPTemplate.SelectedIndex = 0
          'now try to find a match
          For i = 0 To lbRCPTemplate.Items.Count - 1
            Dim str As String = lbRCPTemplate.Items.Item(i).ToString.ToLower
            If str.Contains("room") Or str.Contains("rds") Then
              lbRCPTemplate.SelectedIndex = i
              Exit For
            End If
          Next
        End If
      End If
      If cbRCPs.Checked AndAlso getviewfamilytypes(ViewFamily.CeilingPlan, Nothing, lbRCPTemplate.Text, False).Count = 0 Then
        msgstr += "The required 'RCP' view type{" & lbRCPTemplate.Text & "{is missing. This will cause issues.}"
        missingTemplate = True
      End If

      ' Elevation types are preselected by the substring inte instead of room or rds. Filling this
      ' list does not set missingTemplate either.
      If lbElevTemplate.Items.Count = 0 Then
        For Each dbView In Utils.getviewfamilytypes(ViewFamily.Elevation, Nothing, Nothing, True)
          lbElevTemplate.Items.Add(dbView.Name)
        Next
        If lbElevTemplate.Items.Count > 0 Then
          lbElevTemplate.SelectedIndex = 0
          'now try to find a match
          For i = 0 To lbElevTemplate.Items.Count - 1
            Dim str As String = lbElevTemplate.Items.Item(i).ToString.ToLower
            If str.Contains("inte") Then
              lbElevTemplate.SelectedIndex = i
              Exit For
            End If
          Next
        End If
      End If
      If cbElev.Checked AndAlso getviewfamilytypes(ViewFamily.Elevation, Nothing, lbElevTemplate.Text, False).Count = 0 Then
        msgstr += "The required 'Elevation' view type{" & lbElevTemplate.Text & "{is missing. This will cause issues.}"
        missingTemplate = True
      End If


      ' <None> is inserted before the project types, so after filling the count is at least 1 and
      ' missingTemplate is always set when this list started empty. Index 0 leaves <None>
      ' selected.
      If lbGridFillRegionType.Items.Count = 0 Then
        lbGridFillRegionType.Items.Insert(0, "<None>")
        For Each FR In Utils.getFillRegionTypes(Nothing, Nothing)
          lbGridFillRegionType.Items.Add(FR.Name)
        Next
        If lbGridFillRegionType.Items.Count > 0 Then
          lbGridFillRegionType.SelectedIndex = 0
          missingTemplate = True
        End If
      End If
      ' <None> skips the lookup. Any other name must return at least one matching fill region
      ' type.
      If lbGridFillRegionType.Text <> "<None>" AndAlso Utils.getFillRegionTypes(Nothing, lbGridFillRegionType.Text).Count = 0 Then
        msgstr += "The required 'Fill Region' type{" & lbGridFillRegionType.Text & "{is missing. This will cause issues.}"
        missingTemplate = True
      End If

      ' If getFamilySymbols returns Nothing, the list keeps only <None> and this block does not
      ' set missingTemplate.
      If lbGridFam.Items.Count = 0 Then
        lbGridFam.Items.Insert(0, "<None>")
        Dim lohfam = Utils.getFamilySymbols(roomData.gridFam, MYactiveDoc.doc, False, Nothing)
        If lohfam IsNot Nothing Then
          For Each f In lohfam
            lbGridFam.Items.Add(f.Name)
          Next
          If lbGridFam.Items.Count > 0 Then
            lbGridFam.SelectedIndex = 0
            missingTemplate = True
          End If
        End If
      End If
      ' An empty or whitespace selection is treated like <None>. For any other name, a Nothing
      ' result from the lookup flags the family type as missing.
      If lbGridFam.Text <> "<None>" And Not String.IsNullOrWhiteSpace(lbGridFam.Text) AndAlso Utils.getFamilySymbols(roomData.gridFam, MYactiveDoc.doc, False, lbGridFam.Text) Is Nothing Then
        msgstr += "The required 'LOH Family' type{" & lbGridFam.Text & "{is missing. This will cause issues.}"
        missingTemplate = True
      End If

      ' Filling the first 3D list does not set missingTemplate, while filling the second one below
      ' does.
      If lb3DTemplate.Items.Count = 0 Then
        For Each dbView In Utils.getviewfamilytypes(ViewFamily.ThreeDimensional, Nothing, Nothing, True)
          lb3DTemplate.Items.Add(dbView.Name)
        Next
        If lb3DTemplate.Items.Count > 0 Then
          lb3DTemplate.SelectedIndex = 0
        End If
      End If
      If cb3D.Checked AndAlso getviewfamilytypes(ViewFamily.ThreeDimensional, Nothing, lb3DTemplate.Text, False).Count = 0 Then
        msgstr += "The required '3D' view type{" & lb3DTemplate.Text & "{is missing. This will cause issues.}"
        missingTemplate = True
      End If

      If lb3DTemplate2.Items.Count = 0 Then
        For Each dbView In Utils.getviewfamilytypes(ViewFamily.ThreeDimensional, Nothing, Nothing, True)
          lb3DTemplate2.Items.Add(dbView.Name)
        Next
        If lb3DTemplate2.Items.Count > 0 Then
          lb3DTemplate2.SelectedIndex = 0
          missingTemplate = True
        End If
      End If
      ' The second 3D type is only required when both cb3D and cbMulti3DSame are checked.
      If cb3D.Checked And cbMulti3DSame.Checked AndAlso getviewfamilytypes(ViewFamily.ThreeDimensional, Nothing, lb3DTemplate2.Text, False).Count = 0 Then
        msgstr += "The required '3D' view type{" & lb3DTemplate2.Text & "{is missing. This will cause issues.}"
        missingTemplate = True
      End If

      ' The single schedule list and the checked schedule list are both filled from
      ' getScheduleTemplates.
      If lbSchedTemplate.Items.Count = 0 Then
        For Each dbView In getScheduleTemplates(Nothing)
          lbSchedTemplate.Items.Add(dbView.Name)
        Next
        If lbSchedTemplate.Items.Count > 0 Then
          lbSchedTemplate.SelectedIndex = 0
          missingTemplate = True
        End If
      End If

      If clbSchedTemplate.Items.Count = 0 Then
        For Each dbView In getScheduleTemplates(Nothing)
          clbSchedTemplate.Items.Add(dbView.Name)
        Next
        If clbSchedTemplate.Items.Count > 0 Then
          clbSchedTemplate.SelectedIndex = 0
          missingTemplate = True
        End If
      End If
      ' Each ticked schedule name is matched against the project's schedule templates by exact
      ' name. Every name without a match adds its own entry to msgstr.
      If cbSchedule.Checked Then
        Dim coll = getScheduleTemplates(Nothing)
        For i = 0 To clbSchedTemplate.Items.Count - 1
          ' GetItemCheckState returns a CheckState, and any value other than Unchecked converts to
          ' True, so an indeterminate item is tested here as well.
          If clbSchedTemplate.GetItemCheckState(i) Then
            Dim itm = clbSchedTemplate.Items.Item(i)
            Dim fnd As Boolean = False
            For Each dbView In coll
              If dbView.Name = itm Then
                fnd = True
              End If
            Next
            If fnd = False Then
              msgstr += "The required 'Schedule Template'{" & itm & "{is missing. This will cause issues.}"
              missingTemplate = True
            End If
          End If
        Next
      End If
      ' Entries are written as family name, colon, type name. getTblockFamily below receives that
      ' same text to find the type.
      If lbTblock.Items.Count = 0 Then
        For Each fs In Utils.getTblockFamilies(Nothing)
          lbTblock.Items.Add(fs.Family.Name & ":" & fs.Name)
        Next
        If lbTblock.Items.Count > 0 Then
          lbTblock.SelectedIndex = 0
          missingTemplate = True
        End If
      End If
      If cbSheet.Checked AndAlso getTblockFamily(lbTblock.Text, False, Nothing) Is Nothing Then
        msgstr += "The required 'title Block' type{" & lbTblock.Text & "{is missing. This will cause issues.}"
        missingTemplate = True
      End If

      ' Viewport label families are only filled here, and no existence check follows for the
      ' selected one.
      If lbViewport.Items.Count = 0 Then
        For Each vpf In getViewportLabelFamilies(Nothing)
          lbViewport.Items.Add(vpf.Name)
        Next
        If lbViewport.Items.Count > 0 Then
          lbViewport.SelectedIndex = 0
          missingTemplate = True
        End If
      End If

      ' <None> is added first, so the list is never empty after filling and missingTemplate is set
      ' whenever it started empty.
      If lbSheetTemplate.Items.Count = 0 Then
        lbSheetTemplate.Items.Add("<None>")
        For Each dbSheet As ViewSheet In Utils.getAllViewsOfType(GetType(ViewSheet), ViewType.DrawingSheet, "template", Nothing, False, True, False, Nothing, True)
          lbSheetTemplate.Items.Add(dbSheet.Name)
        Next
        If lbSheetTemplate.Items.Count > 0 Then
          lbSheetTemplate.SelectedIndex = 0
          missingTemplate = True
        End If
      End If
      ' Any selection other than <None> must still be found by name as a drawing sheet view.
      If lbSheetTemplate.Text <> "<None>" AndAlso Utils.getViewByName(lbSheetTemplate.Text, Nothing, ViewType.DrawingSheet, False, False) Is Nothing Then
        msgstr += "The required 'Template Sheet'{" & lbSheetTemplate.Text & "{is missing. This will cause issues.}"
        missingTemplate = True
      End If

      If comboKeyLineStyle.Items.Count = 0 Then
        lineStylestoCombobox(comboKeyLineStyle)
        If comboKeyLineStyle.Items.Count > 0 Then
          comboKeyLineStyle.SelectedIndex = 0
          missingTemplate = True
        End If
      End If
      ' Scratch ComboBox used only as a reference list of the project's line styles, and never
      ' shown. It is filled by whichever of the four style checks runs first and reused by the
      ' rest.
      Dim cb As New System.Windows.Forms.ComboBox
      ' <None> skips the check. Otherwise the chosen style must appear in the reference list.
      If comboKeyLineStyle.Text <> "<None>" Then
        If cb.Items.Count = 0 Then lineStylestoCombobox(cb)
        If Not cb.Items.Contains(comboKeyLineStyle.Text) Then
          msgstr += "The required 'Key Plan Line Style' type{" & comboKeyLineStyle.Text & "{is missing. This will cause issues.}"
          missingTemplate = True
        End If
      End If
      If comboPlanLineStyle.Items.Count = 0 Then
        lineStylestoCombobox(comboPlanLineStyle)
        If comboPlanLineStyle.Items.Count > 0 Then
          comboPlanLineStyle.SelectedIndex = 0
          missingTemplate = True
        End If
      End If
      If comboPlanLineStyle.Text <> "<None>" Then
        If cb.Items.Count = 0 Then lineStylestoCombobox(cb)
        If Not cb.Items.Contains(comboPlanLineStyle.Text) Then
          msgstr += "The required 'Plan Border Line Style' type{" & comboPlanLineStyle.Text & "{is missing. This will cause issues.}"
          missingTemplate = True
        End If
      End If
      If comboElevLineStyle.Items.Count = 0 Then
        lineStylestoCombobox(comboElevLineStyle)
        If comboElevLineStyle.Items.Count > 0 Then
          comboElevLineStyle.SelectedIndex = 0
          missingTemplate = True
        End If
      End If
      If comboElevLineStyle.Text <> "<None>" Then
        If cb.Items.Count = 0 Then lineStylestoCombobox(cb)
        If Not cb.Items.Contains(comboElevLineStyle.Text) Then
          msgstr += "The required 'Elevation Border Line Style' type{" & comboElevLineStyle.Text & "{is missing. This will cause issues.}"
          missingTemplate = True
        End If
      End If
      ' Filling the 3D line style list does not set missingTemplate, unlike the other three style
      ' lists.
      If combo3DLineStyle.Items.Count = 0 Then
        lineStylestoCombobox(combo3DLineStyle)
        If combo3DLineStyle.Items.Count > 0 Then
          combo3DLineStyle.SelectedIndex = 0
        End If
      End If
      If combo3DLineStyle.Text <> "<None>" Then
        If cb.Items.Count = 0 Then lineStylestoCombobox(cb)
        If Not cb.Items.Contains(combo3DLineStyle.Text) Then
          msgstr += "The required '3D Border Line Style' type{" & combo3DLineStyle.Text & "{is missing. This will cause issues.}"
          missingTemplate = True
        End If
      End If

      ' A blank list, or the single entry uniqueid, is replaced with the six-field default.
      ' selectedRoomPars is split from it at once so the text and the array stay in step.
      If String.IsNullOrWhiteSpace(tbRoomPars.Text) OrElse tbRoomPars.Text.ToLower = "uniqueid" Then
        tbRoomPars.Text = "UniqueID\Number\Name\Department\Level\Phase"
        roomData.selectedRoomPars = stringToSingleArray(tbRoomPars.Text, "\")
        missingTemplate = True
      End If
      ' A tag origin text containing tag rereads all twelve tag settings with their defaults and
      ' forces the later bulk pass through missingTemplate. If either auto-tag box is ticked, the
      ' user is also told to set tagging up again.
      If tbTagOriginElev.Text.ToLower.Contains("tag") Then
        getSetStrVar(cat, tbTagOriginElev.Text, "TagOrigin", mode, tagView.textOrigin.TopCenter, False, Nothing)
        getSetStrVar(cat, tbTagRotationElev.Text, "TagRotElev", mode, tagRot.Free, False, Nothing)
        getSetStrVar(cat, tbWithLeaderElev.Text, "withLeader", mode, False, False, Nothing)
        getSetStrVar(cat, tbTagClashDetectPlan.Text, "tagClashDetectPlan", mode, False, False, Nothing)
        getSetStrVar(cat, tbTagClashDetectElev.Text, "tagClashDetectElev", mode, False, False, Nothing)
        getSetStrVar(cat, tbTagOriginPlan.Text, "TagOriginPlan", mode, tagView.textOrigin.TopCenter, False, Nothing)
        getSetStrVar(cat, tbTagMultiCatFamElev.Text, "TagMultiCatFamElev", mode, "<None>", False, Nothing)
        getSetStrVar(cat, tbTagRotationPlan.Text, "TagRotPlan", mode, tagRot.Free, False, Nothing)
        getSetStrVar(cat, tbwithLeaderPlan.Text, "withLeaderPlan", mode, False, False, Nothing)
        getSetStrVar(cat, tbTagMultiCatFamPlan.Text, "TagMultiCatFamPlan", mode, "<None>", False, Nothing)
        getSetStrVar(cat, tbTagSubFamsPlan.Text, "tagSubFamsPlan", mode, False, False, Nothing)
        getSetStrVar(cat, tbTagSubFamsElev.Text, "tagSubFamsElev", mode, False, False, Nothing)
        missingTemplate = True
        If cbAutoTagElev.Checked Or cbAutoTagPlan.Checked Then
          MsgBox("Due to program modifications please re-establish Auto Tagging settings in your project.")
        End If
      End If
      ' updatePub is a form-level flag that this method also sets when cbMinLength is blank, so
      ' that case makes a later call repeat the bulk pass too. The arguments match the earlier
      ' unconditional call.
      If missingTemplate Or updatePub Then
        getsetFormValsinProject(Me, mode, "", modVar, True, False)
      End If
      ' The report is shown only when at least one missing name was recorded. Filling an empty
      ' list sets missingTemplate but adds no text.
      If Not String.IsNullOrWhiteSpace(msgstr) Then
        msgstr += "}}Items required by 'Room Data and Views' are missing from your project.}These may have been purged, renamed, deleted}You will need to determine how these missing items will affect running the 'Room Data and Views' command.}Another option is to Rescan your project}"
        ' The { and } characters are passed as the separators used throughout msgstr, together
        ' with three Item column headers and widths of 300, 100 and 150.
        advancedErrorlogbox(msgstr, "MISSING PROJECT ELEMENTS", "OK", "{", "}", "Item{Item{Item", False, "MISSING ITEMS", False, 2.0, 0, 0, Nothing, False, True, New String() {"300", "100", "150"}, True, True, True, "", False, False, Nothing, False, Nothing, False)
      End If
    End If
    ' Equivalent to mode Or Not modVar, so the per-key pass is skipped only when the validation
    ' branch above has just run. Example: modVar True with mode False skips it, modVar True with
    ' mode True runs it, and modVar False runs it in either mode.
    If (modVar And mode) Or Not modVar Then
      ' Each call passes the category, the control value, the stored key, mode and a default. The
      ' default for the template file is rdsTemplate.docx inside Command.arData.
      getSetStrVar(cat, tbFile.Text, "TemplateFile", mode, Command.arData & "rdsTemplate.docx", False, Nothing)
      getSetStrVar(cat, cbKeyPlan.Checked, "CreateKey", mode, False, False, Nothing)
      getSetStrVar(cat, cbPlans.Checked, "CreatePlans", mode, True, False, Nothing)
      getSetStrVar(cat, cbRCPs.Checked, "CreateRCP", mode, True, False, Nothing)
      getSetStrVar(cat, cbElev.Checked, "CreateElev", mode, True, False, Nothing)
      getSetStrVar(cat, cb3D.Checked, "Create3d", mode, True, False, Nothing)
      getSetStrVar(cat, cbMulti3DSame.Checked, "Create3dSame", mode, False, False, Nothing)
      getSetStrVar(cat, cbSchedule.Checked, "CreateSched", mode, True, False, Nothing)
      getSetStrVar(cat, cbSheet.Checked, "CreateSheet", mode, True, False, Nothing)
      getSetStrVar(cat, cbCSheet.Checked, "CSheet", mode, True, False, Nothing)
      ' Name-pattern defaults come from the matching get...NameString call, with the literal
      ' pattern used when that returns nothing. The RCP sheet name has only a literal default.
      getSetStrVar(cat, tbElevName.Text, "ElevName", mode, useIfNullorEmpty(getElevNameString(), "<Number>-<Name>-Elevation"), False, Nothing)
      getSetStrVar(cat, tbPlanName.Text, "PlanName", mode, useIfNullorEmpty(getPlanNameString(), "<Number>-<Name>-Plan"), False, Nothing)
      getSetStrVar(cat, tbElevShtName.Text, "ElevShtName", mode, useIfNullorEmpty(getElevOnSheetNameString(), "<Name>-Elevation"), False, Nothing)
      getSetStrVar(cat, tbPlanShtName.Text, "PlanShtName", mode, useIfNullorEmpty(getPlanOnSheetNameString(), "<Name>-Plan"), False, Nothing)
      getSetStrVar(cat, tbRCPShtName.Text, "RCPShtName", mode, "<Name>-RCP", False, Nothing)
      getSetStrVar(cat, tbRDSName.Text, "RDSName", mode, useIfNullorEmpty(getRDSNameString(), "<Number>-<Name>"), False, Nothing)
      getSetStrVar(cat, tbSheetName.Text, "ShtName", mode, useIfNullorEmpty(getSheetNameString(), "<Number>-<Name>"), False, Nothing)
      getSetStrVar(cat, tb3DName.Text, "ThreeDName", mode, useIfNullorEmpty(getSheetNameString(), "<Number>-<Name>-3D"), False, Nothing)
      getSetStrVar(cat, tbSchedName.Text, "SchedName", mode, useIfNullorEmpty(getSheetNameString(), "<Number>-<Name>"), False, Nothing)
      ' All the keys ending in DD default to RDS.
      getSetStrVar(cat, tbElevNameDD.Text, "ElevNameDD", mode, "RDS", False, Nothing)
      getSetStrVar(cat, tbPlanNameDD.Text, "PlanNameDD", mode, "RDS", False, Nothing)
      getSetStrVar(cat, tbElevShtNameDD.Text, "ElevShtNameDD", mode, "RDS", False, Nothing)
      getSetStrVar(cat, tbPlanShtNameDD.Text, "PlanShtNameDD", mode, "RDS", False, Nothing)
      getSetStrVar(cat, tbRCPShtNameDD.Text, "RCPShtNameDD", mode, "RDS", False, Nothing)
      getSetStrVar(cat, tbRDSNameDD.Text, "RDSNameDD", mode, "RDS", False, Nothing)
      getSetStrVar(cat, tbSheetNameDD.Text, "ShtNameDD", mode, "RDS", False, Nothing)
      getSetStrVar(cat, tb3DNameDD.Text, "ThreeDNameDD", mode, "RDS", False, Nothing)
      getSetStrVar(cat, tbSchedNameDD.Text, "SchedNameDD", mode, "RDS", False, Nothing)
      getSetStrVar(cat, tbSheetNum.Text, "ShtNum", mode, "A700.00", False, Nothing)
      getSetStrVar(cat, tbViewScale.Text, "ViewScale", mode, "50", False, Nothing)
      getSetStrVar(cat, cbMultiPage.Checked, "MultiPage", mode, False, False, Nothing)
      getSetStrVar(cat, tbOutFolder.Text, "Output", mode, Command.arData, False, Nothing)
      getSetStrVar(cat, cbAutoTagElev.Checked, "AutoTag", mode, False, False, Nothing)
      getSetStrVar(cat, cbAutoTagPlan.Checked, "AutoTagPlan", mode, False, False, Nothing)
      getSetStrVar(cat, cbDependent.Checked, "Dependent", mode, False, False, Nothing)
      getSetStrVar(cat, cbLOH.Checked, "loh", mode, False, False, Nothing)
      ' The fifth argument is True only for the offset, spacing, extension, skew and
      ' minimum-length entries. Every other key passes False.
      getSetStrVar(cat, tbPlanOffset.Text, "PlanOffset", mode, "1", True, Nothing)
      getSetStrVar(cat, tbViewSpace.Text, "ViewSpace", mode, "0", True, Nothing)
      ' Caps view spacing at 0.1 in native units. The text is converted to native units and
      ' compared, and a larger value is replaced by 0.1 converted back to project units. Example:
      ' a native 0.25 is shown as the project-unit form of 0.1.
      If CDbl(unitsProjtoNative(tbViewSpace.Text, Nothing)) > 0.1 Then
        tbViewSpace.Text = unitsNativetoProj(0.1, Nothing, True, True, Nothing)
      End If
      getSetStrVar(cat, tbElevOffset.Text, "ElevationOffset", mode, "3", True, Nothing)
      getSetStrVar(cat, tbElevExtend.Text, "ElevationExtend", mode, "1", True, Nothing)
      getSetStrVar(cat, tb3DSkew.Text, "threeDOffset", mode, "0.5", True, Nothing)
      getSetStrVar(cat, tb3DFloorSkew.Text, "threeDFloorOffset", mode, "0.5", True, Nothing)
      getSetStrVar(cat, cbPlansFirst.Checked, "PlansFirst", mode, False, False, Nothing)
      getSetStrVar(cat, cbShtNameInc.Checked, "IncSheetNames", mode, True, False, Nothing)
      getSetStrVar(cat, cbSingleSheet.Checked, "SingleSheet", mode, False, False, Nothing)
      getSetStrVar(cat, cb3DWallsVis.Checked, "threeDWallsVis", mode, False, False, Nothing)
      getSetStrVar(cat, cbMulti3D.Checked, "Multi3D", mode, False, False, Nothing)
      getSetStrVar(cat, cbUseNos.Checked, "NumberElev", mode, False, False, Nothing)
      getSetStrVar(cat, cbMinLength.Text, "MinLength", mode, "3", True, Nothing)
      getSetStrVar(cat, cbMultiElev.Checked, "MultiElev", mode, False, False, Nothing)
      ' The twelve tag keys are handled here on every run of this branch, not only in the repair
      ' case above.
      getSetStrVar(cat, tbTagOriginElev.Text, "TagOrigin", mode, tagView.textOrigin.TopCenter, False, Nothing)
      getSetStrVar(cat, tbTagRotationElev.Text, "TagRotElev", mode, tagRot.Free, False, Nothing)
      getSetStrVar(cat, tbWithLeaderElev.Text, "withLeader", mode, False, False, Nothing)
      getSetStrVar(cat, tbTagClashDetectPlan.Text, "tagClashDetectPlan", mode, False, False, Nothing)
      getSetStrVar(cat, tbTagClashDetectElev.Text, "tagClashDetectElev", mode, False, False, Nothing)
      getSetStrVar(cat, tbTagOriginPlan.Text, "TagOriginPlan", mode, tagView.textOrigin.TopCenter, False, Nothing)
      getSetStrVar(cat, tbTagMultiCatFamElev.Text, "TagMultiCatFamElev", mode, "<None>", False, Nothing)
      getSetStrVar(cat, tbTagRotationPlan.Text, "TagRotPlan", mode, tagRot.Free, False, Nothing)
      getSetStrVar(cat, tbwithLeaderPlan.Text, "withLeaderPlan", mode, False, False, Nothing)
      getSetStrVar(cat, tbTagMultiCatFamPlan.Text, "TagMultiCatFamPlan", mode, "<None>", False, Nothing)
      getSetStrVar(cat, tbTagSubFamsPlan.Text, "tagSubFamsPlan", mode, False, False, Nothing)
      getSetStrVar(cat, tbTagSubFamsElev.Text, "tagSubFamsElev", mode, False, False, Nothing)
      getSetStrVar(cat, cbIncLinks.Checked, "IncludeLinks", mode, True, False, Nothing)
      getSetStrVar(cat, cbProjOrigin.Checked, "GridPrjOrigin", mode, True, False, Nothing)
      ' With mode True, an in-memory parameter array whose upper bound is above 1, meaning at
      ' least three entries, is written back to the text box before the key is handled.
      If mode AndAlso roomData.selectedRoomPars IsNot Nothing AndAlso roomData.selectedRoomPars.GetUpperBound(0) > 1 Then
        tbRoomPars.Text = arrayToString(roomData.selectedRoomPars, "\", False)
      End If
      getSetStrVar(cat, tbRoomPars.Text, "RoomPars", mode, "UniqueID\Number\Name\Department\Level\Phase", False, Nothing)
      ' Same default rule as in the validation branch, applied after the stored value arrives.
      If String.IsNullOrWhiteSpace(tbRoomPars.Text) OrElse tbRoomPars.Text.ToLower = "uniqueid" Then
        tbRoomPars.Text = "UniqueID\Number\Name\Department\Level\Phase"
      End If
      ' The array is rebuilt from the text so it matches what was just stored or loaded.
      roomData.selectedRoomPars = stringToSingleArray(tbRoomPars.Text, "\")
      ' With mode True, a one-entry array (upper bound 0) is reset to the six defaults.
      If mode And roomData.selectedRoomPars.GetUpperBound(0) = 0 Then
        tbRoomPars.Text = "UniqueID\Number\Name\Department\Level\Phase"
        roomData.selectedRoomPars = stringToSingleArray(tbRoomPars.Text, "\")
      End If
      ' With mode True, the current elevation tag category list is joined with \ into the text box
      ' before the key is handled.
      If mode AndAlso tagCatsElev IsNot Nothing Then tbTagCatsElevString.Text = arrayToString(tagCatsElev.ToArray, "\", False)
      getSetStrVar(cat, tbTagCatsElevString.Text, "tagCats", mode, "Furniture", False, Nothing)
      ' A value separated by { is converted to \ separators before splitting. Example:
      ' Furniture{Casework becomes Furniture\Casework and yields a two-item list.
      If tbTagCatsElevString.Text.Contains("{") Then
        tbTagCatsElevString.Text = tbTagCatsElevString.Text.Replace("{", "\")
      End If
      tagCatsElev = stringToSingleArray(tbTagCatsElevString.Text, "\").ToList
      ' Plan tag categories go through the same join, store, normalise and split steps.
      If mode AndAlso tagCatsPlan IsNot Nothing Then tbTagCatsPlanString.Text = arrayToString(tagCatsPlan.ToArray, "\", False)
      getSetStrVar(cat, tbTagCatsPlanString.Text, "tagCatsPlan", mode, "Furniture", False, Nothing)
      If tbTagCatsPlanString.Text.Contains("{") Then
        tbTagCatsPlanString.Text = tbTagCatsPlanString.Text.Replace("{", "\")
      End If
      tagCatsPlan = stringToSingleArray(tbTagCatsPlanString.Text, "\").ToList

      ' Every list is cleared and rebuilt from the active project, then given the same default
      ' selections as in the validation branch. Stored selections are applied afterwards by the
      ' keyed calls that follow.
      If Not mode Then 'set values in controls
        lbKeyTemplate.Items.Clear()
        For Each dbView In Utils.getviewfamilytypes(ViewFamily.FloorPlan, Nothing, Nothing, True)
          lbKeyTemplate.Items.Add(dbView.Name)
        Next
        lbPlanTemplate.Items.Clear()
        lbRCPTemplate.Items.Clear()
        lbElevTemplate.Items.Clear()
        For Each dbView In Utils.getviewfamilytypes(ViewFamily.FloorPlan, Nothing, Nothing, True)
          lbPlanTemplate.Items.Add(dbView.Name)
        Next
        For Each dbView In Utils.getviewfamilytypes(ViewFamily.CeilingPlan, Nothing, Nothing, True)
          lbRCPTemplate.Items.Add(dbView.Name)
        Next
        For Each dbView In Utils.getviewfamilytypes(ViewFamily.Elevation, Nothing, Nothing, True)
          lbElevTemplate.Items.Add(dbView.Name)
        Next
        lb3DTemplate.Items.Clear()
        For Each dbView In Utils.getviewfamilytypes(ViewFamily.ThreeDimensional, Nothing, Nothing, True)
          lb3DTemplate.Items.Add(dbView.Name)
        Next
        lb3DTemplate2.Items.Clear()
        For Each dbView In Utils.getviewfamilytypes(ViewFamily.ThreeDimensional, Nothing, Nothing, True)
          lb3DTemplate2.Items.Add(dbView.Name)
        Next
        lbSchedTemplate.Items.Clear()
        For Each dbView In getScheduleTemplates(Nothing)
          lbSchedTemplate.Items.Add(dbView.Name)
        Next
        clbSchedTemplate.Items.Clear()
        For Each dbView In getScheduleTemplates(Nothing)
          clbSchedTemplate.Items.Add(dbView.Name)
        Next

        ' Key plan, plan and RCP lists prefer room or rds, while the elevation list prefers inte.
        If lbKeyTemplate.Items.Count > 0 Then
          lbKeyTemplate.SelectedIndex = 0
          'now try to find a match
          For i = 0 To lbKeyTemplate.Items.Count - 1
            Dim str As String = lbKeyTemplate.Items.Item(i).ToString.ToLower
            If str.Contains("room") Or str.Contains("rds") Then
              lbKeyTemplate.SelectedIndex = i
              Exit For
            End If
          Next
        End If
        If lbPlanTemplate.Items.Count > 0 Then
          lbPlanTemplate.SelectedIndex = 0
          'now try to find a match
          For i = 0 To lbPlanTemplate.Items.Count - 1
            Dim str As String = lbPlanTemplate.Items.Item(i).ToString.ToLower
            If str.Contains("room") Or str.Contains("rds") Then
              lbPlanTemplate.SelectedIndex = i
              Exit For
            End If
          Next
        End If
        If lbRCPTemplate.Items.Count > 0 Then
          lbRCPTemplate.SelectedIndex = 0
          'now try to find a match
          For i = 0 To lbRCPTemplate.Items.Count - 1
            Dim str As String = lbRCPTemplate.Items.Item(i).ToString.ToLower
            If str.Contains("room") Or str.Contains("rds") Then
              lbRCPTemplate.SelectedIndex = i
              Exit For
            End If
          Next
        End If
        If lbElevTemplate.Items.Count > 0 Then
          lbElevTemplate.SelectedIndex = 0
          'now try to find a match
          For i = 0 To lbElevTemplate.Items.Count - 1
            Dim str As String = lbElevTemplate.Items.Item(i).ToString.ToLower
            If str.Contains("inte") Then
              lbElevTemplate.SelectedIndex = i
              Exit For
            End If
          Next
        End If
        If lb3DTemplate.Items.Count > 0 Then
          lb3DTemplate.SelectedIndex = 0
        End If
        If lb3DTemplate2.Items.Count > 0 Then
          lb3DTemplate2.SelectedIndex = 0
        End If
        If lbSchedTemplate.Items.Count > 0 Then
          lbSchedTemplate.SelectedIndex = 0
        End If
        If clbSchedTemplate.Items.Count > 0 Then
          clbSchedTemplate.SelectedIndex = 0
        End If
        ' Title block entries keep the family:type form used by the lookup in the validation
        ' branch.
        lbTblock.Items.Clear()
        For Each fs In Utils.getTblockFamilies(Nothing)
          lbTblock.Items.Add(fs.Family.Name & ":" & fs.Name)
        Next
        If lbTblock.Items.Count > 0 Then
          lbTblock.SelectedIndex = 0
        End If
        lbViewport.Items.Clear()
        For Each vpf In getViewportLabelFamilies(Nothing)
          lbViewport.Items.Add(vpf.Name)
        Next
        If lbViewport.Items.Count > 0 Then
          lbViewport.SelectedIndex = 0
        End If
        lbGridFillRegionType.Items.Clear()
        lbGridFillRegionType.Items.Insert(0, "<None>")
        For Each frt In Utils.getFillRegionTypes(Nothing, Nothing)
          lbGridFillRegionType.Items.Add(frt.Name)
        Next
        If lbGridFillRegionType.Items.Count > 0 Then
          lbGridFillRegionType.SelectedIndex = 0
        End If
        lbGridFam.Items.Clear()
        lbGridFam.Items.Insert(0, "<None>")
        ' Grid family types come from roomData.gridFam in the active document. A Nothing result
        ' leaves only <None>.
        Dim loh = Utils.getFamilySymbols(roomData.gridFam, MYactiveDoc.doc, False, Nothing)
        If loh IsNot Nothing Then
          For Each gf In loh
            lbGridFam.Items.Add(gf.Name)
          Next
          If lbGridFam.Items.Count > 0 Then
            lbGridFam.SelectedIndex = 0
          End If
        End If

        lbSheetTemplate.Items.Clear()
        lbSheetTemplate.Items.Add("<None>")
        For Each dbSheet As ViewSheet In Utils.getAllViewsOfType(GetType(ViewSheet), ViewType.DrawingSheet, "template", Nothing, False, True, False, Nothing, True)
          lbSheetTemplate.Items.Add(dbSheet.Name)
        Next
        If lbSheetTemplate.Items.Count > 0 Then
          lbSheetTemplate.SelectedIndex = 0
        End If

        ' Each line style combo is refilled and reset to its first entry before its stored style
        ' is applied below.
        comboKeyLineStyle.Items.Clear()
        lineStylestoCombobox(comboKeyLineStyle)
        If comboKeyLineStyle.Items.Count > 0 Then
          comboKeyLineStyle.SelectedIndex = 0
        End If
        comboPlanLineStyle.Items.Clear()
        lineStylestoCombobox(comboPlanLineStyle)
        If comboPlanLineStyle.Items.Count > 0 Then
          comboPlanLineStyle.SelectedIndex = 0
        End If
        comboElevLineStyle.Items.Clear()
        lineStylestoCombobox(comboElevLineStyle)
        If comboElevLineStyle.Items.Count > 0 Then
          comboElevLineStyle.SelectedIndex = 0
        End If
        combo3DLineStyle.Items.Clear()
        lineStylestoCombobox(combo3DLineStyle)
        If combo3DLineStyle.Items.Count > 0 Then
          combo3DLineStyle.SelectedIndex = 0
        End If

      End If

      ' Each of these calls passes the list control as its last argument. They must stay after the
      ' rebuild above so that they work against the refreshed items.
      getSetStrVar(cat, lbSheetTemplate.Text, "ShtTemplate", mode, "", False, lbSheetTemplate)
      getSetStrVar(cat, lbElevTemplate.Text, "lbelev", mode, "", False, lbElevTemplate)
      getSetStrVar(cat, lbKeyTemplate.Text, "lbKey", mode, "", False, lbKeyTemplate)
      getSetStrVar(cat, lbPlanTemplate.Text, "lbPlan", mode, "", False, lbPlanTemplate)
      getSetStrVar(cat, lbRCPTemplate.Text, "lbrcp", mode, "", False, lbRCPTemplate)
      getSetStrVar(cat, lb3DTemplate.Text, "lb3d", mode, "", False, lb3DTemplate)
      getSetStrVar(cat, lb3DTemplate2.Text, "lb3d2", mode, "", False, lb3DTemplate2)
      getSetStrVar(cat, lbSchedTemplate.Text, "lbSched", mode, "", False, lbSchedTemplate)
      getSetStrVar(cat, clbSchedTemplate.Text, "clbSched", mode, "", False, clbSchedTemplate)
      ' Checked schedule names are joined with { and the trailing separator is removed. Example:
      ' ticking A and B gives A{B, and ticking nothing gives an empty string.
      Dim sitems As String = ""
      For Each itm As Object In clbSchedTemplate.CheckedItems
        sitems += itm.ToString & "{"
      Next
      sitems = sitems.trimEnd("{")
      getSetStrVar(cat, sitems, "clbSchedSelItems", mode, "", False, Nothing)
      ' After the key is handled, the string is split again and every item's tick is set from it,
      ' so items missing from the string are unticked. An empty string splits into one empty
      ' entry, which unticks every named item.
      Dim lst As List(Of String) = sitems.Split("{"c).ToList
      For i = 0 To clbSchedTemplate.Items.Count - 1
        If lst.Contains(clbSchedTemplate.Items.Item(i).ToString) Then
          clbSchedTemplate.SetItemChecked(i, True)
        Else
          clbSchedTemplate.SetItemChecked(i, False)
        End If
      Next

      getSetStrVar(cat, lbTblock.Text, "lbTBlock", mode, "", False, lbTblock)
      getSetStrVar(cat, lbViewport.Text, "lbViewport", mode, "", False, lbViewport)
      getSetStrVar(cat, lbGridFam.Text, "lbGridFam", mode, "", False, lbGridFam)
      getSetStrVar(cat, lbGridFillRegionType.Text, "lbGridFillPat", mode, "", False, lbGridFillRegionType)
      getSetStrVar(cat, comboKeyLineStyle.Text, "kLstyle", mode, "<None>", False, comboKeyLineStyle)
      getSetStrVar(cat, comboPlanLineStyle.Text, "pLstyle", mode, "<None>", False, comboPlanLineStyle)
      getSetStrVar(cat, comboElevLineStyle.Text, "eLstyle", mode, "<None>", False, comboElevLineStyle)
      getSetStrVar(cat, combo3DLineStyle.Text, "threeDLstyle", mode, "<None>", False, combo3DLineStyle)

      ' Form-wide size and layout pass, run only inside this branch.
      formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormAndControls, True, False, False, "", False, Nothing)
    End If
    Debug.Print(lbTagCatsElevString.Items.Count)
    Debug.Print(tbTagCatsElevString.Text)
    ' Runs on every call. A ticked auto-tag box stays ticked and turns green only when its
    ' category list box has items; otherwise it turns red and is unticked.
    If cbAutoTagElev.Checked AndAlso lbTagCatsElevString.Items.Count > 0 Then
      cbAutoTagElev.BackColor = System.Drawing.Color.Green
    Else
      cbAutoTagElev.BackColor = System.Drawing.Color.Red
      cbAutoTagElev.Checked = False
    End If
    If cbAutoTagPlan.Checked AndAlso lbTagCatsPlanString.Items.Count > 0 Then
      cbAutoTagPlan.BackColor = System.Drawing.Color.Green
    Else
      cbAutoTagPlan.BackColor = System.Drawing.Color.Red
      cbAutoTagPlan.Checked = False
    End If

    ' A blank minimum length is filled with 3 native units shown in project units. updatePub is
    ' also set so that a later call repeats the bulk pass.
    If String.IsNullOrWhiteSpace(cbMinLength.Text) Then
      cbMinLength.Text = unitsNativetoProj("3", Nothing, True, True, Nothing)
      updatePub = True
    End If

    Me.settoolTips()
    ' Closes the block opened by transStart at the top of the method.
    transStop(True, False, False)
    ' Combo widths are adjusted only with mode False, after all lists have been refilled.
    If Not mode Then
      formControls.setAllComboWidths(Me.Controls)
    End If
  End Sub

End Class
