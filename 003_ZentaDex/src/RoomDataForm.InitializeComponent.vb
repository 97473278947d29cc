' RoomDataForm's layout: the first commit declares its controls but holds no InitializeComponent
' and no Dispose. This is that layout written plain: every declared control, named as declared,
' in rows and columns, nested where the code looks for it (tab pages and group boxes only, the
' containers that formControls.getControlValues and getControl walk).
Partial Class RoomDataForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' components stays Nothing if InitializeComponent never ran, and it is released only
            ' when disposing is True, not from a finalizer.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in Finally so the base form is disposed even if releasing components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' Names a control, sets its place, width and text, and adds it to its parent; labels and
    ''' check boxes size to their text.
    ''' </summary>
    Private Shared Sub Place(parent As Control, c As Control, name As String, x As Integer, y As Integer, w As Integer, Optional text As String = Nothing)
        c.Name = name
        c.Location = New Point(x, y)
        ' Labels and check boxes ignore w because AutoSize sizes them, which is why callers pass
        ' 0.
        If TypeOf c Is Label OrElse TypeOf c Is CheckBox Then c.AutoSize = True Else c.Width = w
        If text IsNot Nothing Then c.Text = text
        ' The count is read before Add, so tab order follows call order within each parent: 0 for
        ' the first control, 1 for the next.
        c.TabIndex = parent.Controls.Count
        parent.Controls.Add(c)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New ComponentModel.Container
        ToolTip1 = New ToolTip(components)
        HelpProvider1 = New HelpProvider
        CMS = New ContextMenuStrip(components)
        SelectAll = New ToolStripMenuItem : SelectNone = New ToolStripMenuItem
        OpenSheet = New ToolStripMenuItem : OpenViews = New ToolStripMenuItem : OpenViewsWild = New ToolStripMenuItem
        ZoomToRoom = New ToolStripMenuItem : DumpViews = New ToolStripMenuItem : DumpViewsWild = New ToolStripMenuItem
        DeleteViews = New ToolStripMenuItem : DeleteRoomsWild = New ToolStripMenuItem : RoomMass = New ToolStripMenuItem
        dgv = New SortedDataGridView
        GroupBox2 = New GroupBox
        TabControl1 = New TabControl : TabControl2 = New TabControl
        TabPage1 = New TabPage : TabPage2 = New TabPage : TabPage3 = New TabPage : TabPage4 = New TabPage
        TabPage5 = New TabPage : TabPage6 = New TabPage : TabPage7 = New TabPage
        Label1 = New Label : Label2 = New Label : Label3 = New Label : Label4 = New Label : Label5 = New Label
        Label6 = New Label : Label7 = New Label : Label8 = New Label : Label9 = New Label : Label10 = New Label
        Label11 = New Label : Label12 = New Label : Label13 = New Label : Label14 = New Label : Label15 = New Label
        Label16 = New Label : Label17 = New Label : Label18 = New Label : Label19 = New Label : Label20 = New Label
        Label21 = New Label : Label22 = New Label : Label23 = New Label : Label24 = New Label : Label25 = New Label
        cmdUpd = New Button : cmdPars = New Button : cmdCancel = New Button
        cmdDir = New Button : cmdEdit = New Button : cmdOutDir = New Button : cmdRDSName = New Button
        cmdRDSCreate = New Button : cmdRDSPickRm = New Button : cmdViewCreate = New Button : cmdViewPickRm = New Button
        cmdPlanName = New Button : cmdPlanShtName = New Button : cmdRCPName = New Button : cmdRCPShtName = New Button
        cmdElevName = New Button : cmdElevOnSht = New Button : cmd3DName = New Button : cmdSchedName = New Button
        cmdSheetName = New Button : cmdSheetNameA = New Button
        cbIncLinks = New CheckBox : cbIgnoreZeroAreaRooms = New CheckBox : cbIgnoreDatalessRooms = New CheckBox
        cbMultiPage = New CheckBox : cbPlans = New CheckBox : cbRCPs = New CheckBox : cbKeyPlan = New CheckBox
        cbAutoTagPlan = New CheckBox : cbElev = New CheckBox : cbShapeCrop = New CheckBox : cbUseNos = New CheckBox
        cbMultiElev = New CheckBox : cbLOH = New CheckBox : cbProjOrigin = New CheckBox : cbAutoTagElev = New CheckBox
        cb3D = New CheckBox : cb3DWallsVis = New CheckBox : cbMulti3D = New CheckBox : cbMulti3DSame = New CheckBox
        cbSchedule = New CheckBox : cbRecreateViews = New CheckBox : cbLeaveOpen = New CheckBox : cbDependent = New CheckBox
        cbSheet = New CheckBox : cbCSheet = New CheckBox : cbPlansFirst = New CheckBox : cbSingleSheet = New CheckBox
        cbShtNameInc = New CheckBox
        lbPlanTemplate = New ComboBox : lbRCPTemplate = New ComboBox : lbKeyTemplate = New ComboBox
        lbElevTemplate = New ComboBox : lb3DTemplate = New ComboBox : lb3DTemplate2 = New ComboBox
        lbSchedTemplate = New ComboBox : lbSheetTemplate = New ComboBox : lbTblock = New ComboBox
        lbViewport = New ComboBox : lbGridFam = New ComboBox : lbGridFillRegionType = New ComboBox
        comboPlanLineStyle = New ComboBox : comboKeyLineStyle = New ComboBox
        comboElevLineStyle = New ComboBox : combo3DLineStyle = New ComboBox
        clbSchedTemplate = New CheckedListBox
        lbTagCatsPlanString = New ListBox : lbTagCatsElevString = New ListBox
        tbFile = New TextBox : tbOutFolder = New TextBox : tbRDSName = New TextBox : tbViewScale = New TextBox
        tbPlanName = New TextBox : tbPlanShtName = New TextBox : tbPlanOffset = New TextBox
        tbRCPName = New TextBox : tbRCPShtName = New TextBox
        tbElevName = New TextBox : tbElevShtName = New TextBox : tbElevOffset = New TextBox
        tbElevExtend = New TextBox : cbMinLength = New TextBox
        tb3DName = New TextBox : tb3DSkew = New TextBox : tb3DFloorSkew = New TextBox : tbSchedName = New TextBox
        tbSheetNum = New TextBox : tbSheetName = New TextBox : tbViewSpace = New TextBox
        tbRDSNameDD = New TextBox : tbPlanNameDD = New TextBox : tbPlanShtNameDD = New TextBox
        tbRCPNameDD = New TextBox : tbRCPShtNameDD = New TextBox : tbElevNameDD = New TextBox
        tbElevShtNameDD = New TextBox : tb3DNameDD = New TextBox : tbSchedNameDD = New TextBox
        tbSheetNameDD = New TextBox : tbRoomPars = New TextBox
        tbTagCatsPlanString = New TextBox : tbTagCatsElevString = New TextBox
        tbTagOriginPlan = New TextBox : tbTagRotationPlan = New TextBox : tbwithLeaderPlan = New TextBox
        tbTagClashDetectPlan = New TextBox : tbTagMultiCatFamPlan = New TextBox : tbTagSubFamsPlan = New TextBox
        tbTagOriginElev = New TextBox : tbTagRotationElev = New TextBox : tbWithLeaderElev = New TextBox
        tbTagClashDetectElev = New TextBox : tbTagMultiCatFamElev = New TextBox : tbTagSubFamsElev = New TextBox
        Me.SuspendLayout()
        '
        'CMS, the grid's menu
        '
        CMS.Name = "CMS"
        CMS.Items.AddRange(New ToolStripItem() {SelectAll, SelectNone, OpenSheet, OpenViews, OpenViewsWild, ZoomToRoom,
                                                DumpViews, DumpViewsWild, DeleteViews, DeleteRoomsWild, RoomMass})
        SelectAll.Name = "SelectAll" : SelectAll.Text = "Select All"
        SelectNone.Name = "SelectNone" : SelectNone.Text = "Select None"
        OpenSheet.Name = "OpenSheet" : OpenSheet.Text = "Open Sheet"
        OpenViews.Name = "OpenViews" : OpenViews.Text = "Open Views"
        OpenViewsWild.Name = "OpenViewsWild" : OpenViewsWild.Text = "Open Views by Room Number"
        ZoomToRoom.Name = "ZoomToRoom" : ZoomToRoom.Text = "Zoom to Room"
        DumpViews.Name = "DumpViews" : DumpViews.Text = "Place Unplaced Views on Active Sheet"
        DumpViewsWild.Name = "DumpViewsWild" : DumpViewsWild.Text = "Place Unplaced Views by Room Number"
        DeleteViews.Name = "DeleteViews" : DeleteViews.Text = "Delete Views"
        DeleteRoomsWild.Name = "DeleteRoomsWild" : DeleteRoomsWild.Text = "Delete Views by Room Number"
        RoomMass.Name = "RoomMass" : RoomMass.Text = "Create Room Mass"
        '
        'Grid row: rescan, parameters and the room grid
        '
        Place(Me, cmdUpd, "cmdUpd", 12, 10, 90, "Rescan")
        Place(Me, cmdPars, "cmdPars", 108, 10, 90, "Parameters")
        Place(Me, cbIncLinks, "cbIncLinks", 210, 14, 0, "Include links")
        Place(Me, cbIgnoreZeroAreaRooms, "cbIgnoreZeroAreaRooms", 320, 14, 0, "Ignore zero area rooms")
        cmdUpd.DialogResult = DialogResult.OK
        cmdPars.DialogResult = DialogResult.OK
        Place(Me, dgv, "dgv", 12, 45, 680)
        dgv.Height = 620
        dgv.AllowUserToAddRows = False
        dgv.AllowUserToDeleteRows = False
        dgv.AllowUserToOrderColumns = True
        dgv.ReadOnly = True
        dgv.RowHeadersVisible = False
        dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgv.ContextMenuStrip = CMS
        '
        'GroupBox2: the sheet, view and document settings, right of the grid
        '
        Place(Me, GroupBox2, "GroupBox2", 710, 6, 460, "Room Data Sheets and Views")
        GroupBox2.Height = 700
        GroupBox2.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Place(GroupBox2, TabControl2, "TabControl2", 6, 19, 448)
        TabControl2.Height = 640
        Place(GroupBox2, cmdCancel, "cmdCancel", 379, 667, 75, "Cancel")
        cmdCancel.DialogResult = DialogResult.Cancel
        TabPage5.Name = "TabPage5" : TabPage5.Text = "Room Data Sheets"
        TabPage6.Name = "TabPage6" : TabPage6.Text = "Views"
        TabPage7.Name = "TabPage7" : TabPage7.Text = "Sheets"
        TabControl2.TabPages.AddRange(New TabPage() {TabPage5, TabPage6, TabPage7})
        '
        'TabPage5: room data sheets (Word documents)
        '
        Place(TabPage5, Label1, "Label1", 6, 13, 0, "Template file")
        Place(TabPage5, tbFile, "tbFile", 130, 10, 200)
        Place(TabPage5, cmdDir, "cmdDir", 336, 8, 30, "...")
        Place(TabPage5, cmdEdit, "cmdEdit", 372, 8, 55, "Edit")
        Place(TabPage5, Label7, "Label7", 6, 41, 0, "Output folder")
        Place(TabPage5, tbOutFolder, "tbOutFolder", 130, 38, 200)
        Place(TabPage5, cmdOutDir, "cmdOutDir", 336, 36, 30, "...")
        Place(TabPage5, cmdRDSName, "cmdRDSName", 6, 64, 118, "RDS Name")
        Place(TabPage5, tbRDSName, "tbRDSName", 130, 66, 297)
        Place(TabPage5, cbMultiPage, "cbMultiPage", 6, 96, 0, "Multi page document")
        Place(TabPage5, cbIgnoreDatalessRooms, "cbIgnoreDatalessRooms", 200, 96, 0, "Ignore rooms without data")
        Place(TabPage5, cmdRDSCreate, "cmdRDSCreate", 6, 124, 118, "Create RDS")
        Place(TabPage5, cmdRDSPickRm, "cmdRDSPickRm", 130, 124, 118, "Pick Rooms")
        cmdRDSCreate.DialogResult = DialogResult.OK
        cmdRDSPickRm.DialogResult = DialogResult.OK
        '
        'TabPage6: views, one tab of TabControl1 per kind, then the shared options
        '
        Place(TabPage6, TabControl1, "TabControl1", 3, 3, 432)
        TabControl1.Height = 430
        TabPage1.Name = "TabPage1" : TabPage1.Text = "Plans"
        TabPage2.Name = "TabPage2" : TabPage2.Text = "Elevations"
        TabPage3.Name = "TabPage3" : TabPage3.Text = "3D"
        TabPage4.Name = "TabPage4" : TabPage4.Text = "Schedules"
        TabControl1.TabPages.AddRange(New TabPage() {TabPage1, TabPage2, TabPage3, TabPage4})
        Place(TabPage6, Label4, "Label4", 6, 446, 0, "Scale")
        Place(TabPage6, tbViewScale, "tbViewScale", 130, 443, 60)
        Place(TabPage6, cbRecreateViews, "cbRecreateViews", 220, 445, 0, "Recreate views")
        Place(TabPage6, cbLeaveOpen, "cbLeaveOpen", 6, 473, 0, "Leave views open")
        Place(TabPage6, cbDependent, "cbDependent", 220, 473, 0, "Dependent views")
        Place(TabPage6, cmdViewCreate, "cmdViewCreate", 6, 501, 118, "Create Views")
        Place(TabPage6, cmdViewPickRm, "cmdViewPickRm", 130, 501, 118, "Pick Rooms")
        cmdViewCreate.DialogResult = DialogResult.OK
        cmdViewPickRm.DialogResult = DialogResult.OK
        '
        'TabPage1: plans, reflected ceiling plans and key plans
        '
        Place(TabPage1, cbPlans, "cbPlans", 6, 8, 0, "Create plans")
        Place(TabPage1, Label6, "Label6", 6, 39, 0, "Plan type")
        Place(TabPage1, lbPlanTemplate, "lbPlanTemplate", 130, 36, 285)
        Place(TabPage1, cmdPlanName, "cmdPlanName", 6, 62, 118, "Plan Name")
        Place(TabPage1, tbPlanName, "tbPlanName", 130, 64, 285)
        Place(TabPage1, cmdPlanShtName, "cmdPlanShtName", 6, 90, 118, "Plan on Sheet Name")
        Place(TabPage1, tbPlanShtName, "tbPlanShtName", 130, 92, 285)
        Place(TabPage1, Label3, "Label3", 6, 123, 0, "Plan offset")
        Place(TabPage1, tbPlanOffset, "tbPlanOffset", 130, 120, 80)
        Place(TabPage1, Label11, "Label11", 6, 151, 0, "Plan line style")
        Place(TabPage1, comboPlanLineStyle, "comboPlanLineStyle", 130, 148, 285)
        Place(TabPage1, cbRCPs, "cbRCPs", 6, 176, 0, "Create RCPs")
        Place(TabPage1, Label20, "Label20", 6, 207, 0, "RCP type")
        Place(TabPage1, lbRCPTemplate, "lbRCPTemplate", 130, 204, 285)
        Place(TabPage1, cmdRCPName, "cmdRCPName", 6, 230, 118, "RCP Name")
        Place(TabPage1, tbRCPName, "tbRCPName", 130, 232, 285)
        Place(TabPage1, cmdRCPShtName, "cmdRCPShtName", 6, 258, 118, "RCP on Sheet Name")
        Place(TabPage1, tbRCPShtName, "tbRCPShtName", 130, 260, 285)
        Place(TabPage1, cbKeyPlan, "cbKeyPlan", 6, 290, 0, "Key plan")
        Place(TabPage1, lbKeyTemplate, "lbKeyTemplate", 130, 288, 140)
        Place(TabPage1, comboKeyLineStyle, "comboKeyLineStyle", 275, 288, 140)
        Place(TabPage1, cbAutoTagPlan, "cbAutoTagPlan", 6, 318, 0, "Auto tag")
        Place(TabPage1, lbTagCatsPlanString, "lbTagCatsPlanString", 130, 316, 285)
        lbTagCatsPlanString.Height = 69
        '
        'TabPage2: elevations, their callout grids and tags
        '
        Place(TabPage2, cbElev, "cbElev", 6, 8, 0, "Create elevations")
        Place(TabPage2, Label5, "Label5", 6, 39, 0, "Elevation type")
        Place(TabPage2, lbElevTemplate, "lbElevTemplate", 130, 36, 285)
        Place(TabPage2, cmdElevName, "cmdElevName", 6, 62, 118, "Elevation Name")
        Place(TabPage2, tbElevName, "tbElevName", 130, 64, 285)
        Place(TabPage2, cmdElevOnSht, "cmdElevOnSht", 6, 90, 118, "Elev. on Sheet Name")
        Place(TabPage2, tbElevShtName, "tbElevShtName", 130, 92, 285)
        Place(TabPage2, Label2, "Label2", 6, 123, 0, "Elevation offset")
        Place(TabPage2, tbElevOffset, "tbElevOffset", 130, 120, 80)
        Place(TabPage2, Label18, "Label18", 220, 123, 0, "Extend")
        Place(TabPage2, tbElevExtend, "tbElevExtend", 300, 120, 80)
        Place(TabPage2, Label12, "Label12", 6, 151, 0, "Elevation line style")
        Place(TabPage2, comboElevLineStyle, "comboElevLineStyle", 130, 148, 285)
        Place(TabPage2, cbShapeCrop, "cbShapeCrop", 6, 176, 0, "Shape crop")
        Place(TabPage2, cbUseNos, "cbUseNos", 130, 176, 0, "Number elevations")
        Place(TabPage2, cbMultiElev, "cbMultiElev", 6, 204, 0, "Multi elevations")
        Place(TabPage2, Label25, "Label25", 130, 206, 0, "Min. length")
        Place(TabPage2, cbMinLength, "cbMinLength", 220, 203, 80)
        Place(TabPage2, cbLOH, "cbLOH", 6, 232, 0, "LOH family")
        Place(TabPage2, cbProjOrigin, "cbProjOrigin", 130, 232, 0, "Grids at project origin")
        Place(TabPage2, Label17, "Label17", 6, 263, 0, "Grid family")
        Place(TabPage2, lbGridFam, "lbGridFam", 130, 260, 285)
        Place(TabPage2, Label16, "Label16", 6, 291, 0, "Fill region type")
        Place(TabPage2, lbGridFillRegionType, "lbGridFillRegionType", 130, 288, 285)
        Place(TabPage2, cbAutoTagElev, "cbAutoTagElev", 6, 318, 0, "Auto tag")
        Place(TabPage2, Label21, "Label21", 6, 342, 0, "Tag categories")
        Place(TabPage2, lbTagCatsElevString, "lbTagCatsElevString", 130, 316, 285)
        lbTagCatsElevString.Height = 69
        '
        'TabPage3: 3D views
        '
        Place(TabPage3, cb3D, "cb3D", 6, 8, 0, "Create 3D views")
        Place(TabPage3, Label8, "Label8", 6, 39, 0, "3D type")
        Place(TabPage3, lb3DTemplate, "lb3DTemplate", 130, 36, 285)
        Place(TabPage3, cmd3DName, "cmd3DName", 6, 62, 118, "3D Name")
        Place(TabPage3, tb3DName, "tb3DName", 130, 64, 285)
        Place(TabPage3, Label10, "Label10", 6, 95, 0, "3D offset")
        Place(TabPage3, tb3DSkew, "tb3DSkew", 130, 92, 80)
        Place(TabPage3, Label23, "Label23", 6, 123, 0, "3D floor offset")
        Place(TabPage3, tb3DFloorSkew, "tb3DFloorSkew", 130, 120, 80)
        Place(TabPage3, Label24, "Label24", 6, 151, 0, "3D line style")
        Place(TabPage3, combo3DLineStyle, "combo3DLineStyle", 130, 148, 285)
        Place(TabPage3, cb3DWallsVis, "cb3DWallsVis", 6, 176, 0, "Walls visible")
        Place(TabPage3, cbMulti3D, "cbMulti3D", 6, 204, 0, "Two 3D views")
        Place(TabPage3, cbMulti3DSame, "cbMulti3DSame", 6, 234, 0, "Second 3D type")
        Place(TabPage3, lb3DTemplate2, "lb3DTemplate2", 130, 232, 285)
        '
        'TabPage4: schedules
        '
        Place(TabPage4, cbSchedule, "cbSchedule", 6, 8, 0, "Create schedules")
        Place(TabPage4, Label9, "Label9", 6, 39, 0, "Schedule template")
        Place(TabPage4, lbSchedTemplate, "lbSchedTemplate", 130, 36, 285)
        Place(TabPage4, cmdSchedName, "cmdSchedName", 6, 62, 118, "Schedule Name")
        Place(TabPage4, tbSchedName, "tbSchedName", 130, 64, 285)
        Place(TabPage4, clbSchedTemplate, "clbSchedTemplate", 6, 92, 409)
        clbSchedTemplate.Height = 300
        '
        'TabPage7: sheets
        '
        Place(TabPage7, cbSheet, "cbSheet", 6, 8, 0, "Create sheets")
        Place(TabPage7, cbCSheet, "cbCSheet", 130, 8, 0, "C sheet")
        Place(TabPage7, Label13, "Label13", 6, 39, 0, "Sheet number")
        Place(TabPage7, tbSheetNum, "tbSheetNum", 130, 36, 120)
        Place(TabPage7, cmdSheetName, "cmdSheetName", 6, 62, 118, "Sheet Name")
        Place(TabPage7, tbSheetName, "tbSheetName", 130, 64, 285)
        Place(TabPage7, cmdSheetNameA, "cmdSheetNameA", 6, 62, 118, "Sheet Name")
        cmdSheetNameA.Visible = False
        Place(TabPage7, Label19, "Label19", 6, 95, 0, "Sheet template")
        Place(TabPage7, lbSheetTemplate, "lbSheetTemplate", 130, 92, 285)
        Place(TabPage7, Label14, "Label14", 6, 123, 0, "Title block")
        Place(TabPage7, lbTblock, "lbTblock", 130, 120, 285)
        Place(TabPage7, Label15, "Label15", 6, 151, 0, "Viewport type")
        Place(TabPage7, lbViewport, "lbViewport", 130, 148, 285)
        Place(TabPage7, Label22, "Label22", 6, 179, 0, "View spacing")
        Place(TabPage7, tbViewSpace, "tbViewSpace", 130, 176, 80)
        Place(TabPage7, cbPlansFirst, "cbPlansFirst", 6, 204, 0, "Plans first")
        Place(TabPage7, cbSingleSheet, "cbSingleSheet", 130, 204, 0, "Single sheet")
        Place(TabPage7, cbShtNameInc, "cbShtNameInc", 6, 232, 0, "Inc. sheet names")
        '
        'The settings kept in text boxes of their own: the only text boxes on the form itself, and hidden
        '
        Place(Me, tbRDSNameDD, "tbRDSNameDD", 0, 0, 100)
        Place(Me, tbPlanNameDD, "tbPlanNameDD", 0, 0, 100)
        Place(Me, tbPlanShtNameDD, "tbPlanShtNameDD", 0, 0, 100)
        Place(Me, tbRCPNameDD, "tbRCPNameDD", 0, 0, 100)
        Place(Me, tbRCPShtNameDD, "tbRCPShtNameDD", 0, 0, 100)
        Place(Me, tbElevNameDD, "tbElevNameDD", 0, 0, 100)
        Place(Me, tbElevShtNameDD, "tbElevShtNameDD", 0, 0, 100)
        Place(Me, tb3DNameDD, "tb3DNameDD", 0, 0, 100)
        Place(Me, tbSchedNameDD, "tbSchedNameDD", 0, 0, 100)
        Place(Me, tbSheetNameDD, "tbSheetNameDD", 0, 0, 100)
        Place(Me, tbRoomPars, "tbRoomPars", 0, 0, 100)
        Place(Me, tbTagCatsPlanString, "tbTagCatsPlanString", 0, 0, 100)
        Place(Me, tbTagCatsElevString, "tbTagCatsElevString", 0, 0, 100)
        Place(Me, tbTagOriginPlan, "tbTagOriginPlan", 0, 0, 100)
        Place(Me, tbTagRotationPlan, "tbTagRotationPlan", 0, 0, 100)
        Place(Me, tbwithLeaderPlan, "tbwithLeaderPlan", 0, 0, 100)
        Place(Me, tbTagClashDetectPlan, "tbTagClashDetectPlan", 0, 0, 100)
        Place(Me, tbTagMultiCatFamPlan, "tbTagMultiCatFamPlan", 0, 0, 100)
        Place(Me, tbTagSubFamsPlan, "tbTagSubFamsPlan", 0, 0, 100)
        Place(Me, tbTagOriginElev, "tbTagOriginElev", 0, 0, 100)
        Place(Me, tbTagRotationElev, "tbTagRotationElev", 0, 0, 100)
        Place(Me, tbWithLeaderElev, "tbWithLeaderElev", 0, 0, 100)
        Place(Me, tbTagClashDetectElev, "tbTagClashDetectElev", 0, 0, 100)
        Place(Me, tbTagMultiCatFamElev, "tbTagMultiCatFamElev", 0, 0, 100)
        Place(Me, tbTagSubFamsElev, "tbTagSubFamsElev", 0, 0, 100)
        For Each c As Control In Controls
            If TypeOf c Is TextBox Then c.Visible = False
        Next
        '
        'RoomDataForm
        '
        AutoScaleDimensions = New SizeF(6.0!, 13.0!)
        AutoScaleMode = AutoScaleMode.Font
        CancelButton = cmdCancel
        ClientSize = New Size(1180, 720)
        HelpProvider1.SetShowHelp(Me, True)
        Name = "RoomDataForm"
        Text = "ZentaDex - Room Data and Views"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
