<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ARCWScheduleForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tbXGap = New System.Windows.Forms.TextBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lbTBlock = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tbControlFile = New System.Windows.Forms.TextBox()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.comboLegTemplateName = New System.Windows.Forms.ComboBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdNewTemplate = New System.Windows.Forms.Button()
        Me.cmdOpen = New System.Windows.Forms.Button()
        Me.cbDim = New System.Windows.Forms.CheckBox()
        Me.tbDimOffset = New System.Windows.Forms.TextBox()
        Me.tbRowsCols = New System.Windows.Forms.TextBox()
        Me.CMSTransVals = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToPageWidthHeightToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.comboDStyle = New System.Windows.Forms.ComboBox()
        Me.tbYGap = New System.Windows.Forms.TextBox()
        Me.comboSortPar = New System.Windows.Forms.ComboBox()
        Me.comboSS = New System.Windows.Forms.ComboBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdSaveAs = New System.Windows.Forms.Button()
        Me.tbPageWidth = New System.Windows.Forms.TextBox()
        Me.tbPageHeight = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.tbUnits = New System.Windows.Forms.TextBox()
        Me.cmdFilterSet = New System.Windows.Forms.Button()
        Me.cbPlan = New System.Windows.Forms.CheckBox()
        Me.cbElev = New System.Windows.Forms.CheckBox()
        Me.cbPDimOverall = New System.Windows.Forms.CheckBox()
        Me.cbPDimCL = New System.Windows.Forms.CheckBox()
        Me.cbPDimFaces = New System.Windows.Forms.CheckBox()
        Me.cbEDimFaces = New System.Windows.Forms.CheckBox()
        Me.cbEdimCL = New System.Windows.Forms.CheckBox()
        Me.cbEDimOverall = New System.Windows.Forms.CheckBox()
        Me.cbEDimAcross = New System.Windows.Forms.CheckBox()
        Me.tbPlanNamingTemplate = New System.Windows.Forms.TextBox()
        Me.cmdPlanViewName = New System.Windows.Forms.Button()
        Me.tbViewScale = New System.Windows.Forms.TextBox()
        Me.cbSheet = New System.Windows.Forms.CheckBox()
        Me.cbRecreateViews = New System.Windows.Forms.CheckBox()
        Me.comboTagPlan = New System.Windows.Forms.ComboBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.lbViewport = New System.Windows.Forms.ComboBox()
        Me.lbPlanTemplate = New System.Windows.Forms.ComboBox()
        Me.lbElevTemplate = New System.Windows.Forms.ComboBox()
        Me.tbSheetNum = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.comboTagElev = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.comboTagPanel = New System.Windows.Forms.ComboBox()
        Me.cmdElevViewName = New System.Windows.Forms.Button()
        Me.tbElevNamingTemplate = New System.Windows.Forms.TextBox()
        Me.tbViewExtension = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.tbFilter = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tbSheetName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.cbIncLinks = New System.Windows.Forms.CheckBox()
        Me.CMSTransVals.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbXGap
        '
        Me.tbXGap.Location = New System.Drawing.Point(23, 100)
        Me.tbXGap.Name = "tbXGap"
        Me.tbXGap.Size = New System.Drawing.Size(90, 20)
        Me.tbXGap.TabIndex = 9
        Me.ToolTip1.SetToolTip(Me.tbXGap, "The minimum gap between legend items" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This is in printed units, e.g., 20mm would be" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "20mm on the printed page.")
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(538, 478)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 16
        Me.cmdOK.Text = "Create"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Populate the legend views")
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'lbTBlock
        '
        Me.lbTBlock.AllowDrop = True
        Me.lbTBlock.DropDownWidth = 200
        Me.lbTBlock.FormattingEnabled = True
        Me.lbTBlock.Location = New System.Drawing.Point(23, 182)
        Me.lbTBlock.Name = "lbTBlock"
        Me.lbTBlock.Size = New System.Drawing.Size(119, 21)
        Me.lbTBlock.Sorted = True
        Me.lbTBlock.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.lbTBlock, "Title Block to be used for sheets")
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(4, 27)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(35, 13)
        Me.Label5.TabIndex = 31
        Me.Label5.Text = "Name"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'tbControlFile
        '
        Me.tbControlFile.Location = New System.Drawing.Point(62, 19)
        Me.tbControlFile.Name = "tbControlFile"
        Me.tbControlFile.Size = New System.Drawing.Size(205, 20)
        Me.tbControlFile.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.tbControlFile, "Control file containing predefined Legend template settings")
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Location = New System.Drawing.Point(270, 15)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(30, 23)
        Me.cmdBrowse.TabIndex = 33
        Me.cmdBrowse.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmdBrowse, "Browse for an existing ARLegend Control File")
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'comboLegTemplateName
        '
        Me.comboLegTemplateName.FormattingEnabled = True
        Me.comboLegTemplateName.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.comboLegTemplateName.Location = New System.Drawing.Point(62, 46)
        Me.comboLegTemplateName.Name = "comboLegTemplateName"
        Me.comboLegTemplateName.Size = New System.Drawing.Size(205, 21)
        Me.comboLegTemplateName.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.comboLegTemplateName, "Select the Legend template settings to use")
        '
        'cmdNewTemplate
        '
        Me.cmdNewTemplate.Location = New System.Drawing.Point(299, 44)
        Me.cmdNewTemplate.Name = "cmdNewTemplate"
        Me.cmdNewTemplate.Size = New System.Drawing.Size(41, 23)
        Me.cmdNewTemplate.TabIndex = 36
        Me.cmdNewTemplate.Text = "New"
        Me.ToolTip1.SetToolTip(Me.cmdNewTemplate, "Create a new Legend Template")
        Me.cmdNewTemplate.UseVisualStyleBackColor = True
        '
        'cmdOpen
        '
        Me.cmdOpen.Location = New System.Drawing.Point(299, 15)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Size = New System.Drawing.Size(43, 23)
        Me.cmdOpen.TabIndex = 35
        Me.cmdOpen.Text = "Edit"
        Me.ToolTip1.SetToolTip(Me.cmdOpen, "Edit the Control File in Excel")
        Me.cmdOpen.UseVisualStyleBackColor = True
        '
        'cbDim
        '
        Me.cbDim.AutoSize = True
        Me.cbDim.Location = New System.Drawing.Point(24, 189)
        Me.cbDim.Name = "cbDim"
        Me.cbDim.Size = New System.Drawing.Size(125, 17)
        Me.cbDim.TabIndex = 12
        Me.cbDim.Text = "Enable Dimensioning"
        Me.ToolTip1.SetToolTip(Me.cbDim, "Dimension the legend items")
        Me.cbDim.UseVisualStyleBackColor = True
        '
        'tbDimOffset
        '
        Me.tbDimOffset.Location = New System.Drawing.Point(25, 226)
        Me.tbDimOffset.Name = "tbDimOffset"
        Me.tbDimOffset.Size = New System.Drawing.Size(88, 20)
        Me.tbDimOffset.TabIndex = 13
        Me.ToolTip1.SetToolTip(Me.tbDimOffset, "Dimension offset from legend item and spacing" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "of dimension rows." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This is in printed units, e.g., 10mm would be" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "10mm on the pri" & _
                "nted page.")
        '
        'tbRowsCols
        '
        Me.tbRowsCols.ContextMenuStrip = Me.CMSTransVals
        Me.tbRowsCols.Location = New System.Drawing.Point(142, 142)
        Me.tbRowsCols.Name = "tbRowsCols"
        Me.tbRowsCols.ReadOnly = True
        Me.tbRowsCols.Size = New System.Drawing.Size(90, 20)
        Me.tbRowsCols.TabIndex = 50
        Me.ToolTip1.SetToolTip(Me.tbRowsCols, "Estimated page Width and Height ")
        '
        'CMSTransVals
        '
        Me.CMSTransVals.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToPageWidthHeightToolStripMenuItem})
        Me.CMSTransVals.Name = "CMSTransVals"
        Me.CMSTransVals.Size = New System.Drawing.Size(220, 26)
        '
        'CopyToPageWidthHeightToolStripMenuItem
        '
        Me.CopyToPageWidthHeightToolStripMenuItem.Name = "CopyToPageWidthHeightToolStripMenuItem"
        Me.CopyToPageWidthHeightToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me.CopyToPageWidthHeightToolStripMenuItem.Text = "Copy to Page Width Height"
        '
        'comboDStyle
        '
        Me.comboDStyle.AllowDrop = True
        Me.comboDStyle.FormattingEnabled = True
        Me.comboDStyle.Location = New System.Drawing.Point(173, 225)
        Me.comboDStyle.Name = "comboDStyle"
        Me.comboDStyle.Size = New System.Drawing.Size(151, 21)
        Me.comboDStyle.Sorted = True
        Me.comboDStyle.TabIndex = 14
        Me.ToolTip1.SetToolTip(Me.comboDStyle, "Dimension style for dimensions")
        '
        'tbYGap
        '
        Me.tbYGap.Location = New System.Drawing.Point(142, 100)
        Me.tbYGap.Name = "tbYGap"
        Me.tbYGap.Size = New System.Drawing.Size(90, 20)
        Me.tbYGap.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.tbYGap, "The clear space between rows of items. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "The tallest items will be used as the critical" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "item." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This is in printed units, e.g., 20mm would be" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "20mm on the pr" & _
                "inted page.")
        '
        'comboSortPar
        '
        Me.comboSortPar.Enabled = False
        Me.comboSortPar.FormattingEnabled = True
        Me.comboSortPar.Location = New System.Drawing.Point(108, 16)
        Me.comboSortPar.Name = "comboSortPar"
        Me.HelpProvider1.SetShowHelp(Me.comboSortPar, False)
        Me.comboSortPar.Size = New System.Drawing.Size(120, 21)
        Me.comboSortPar.Sorted = True
        Me.comboSortPar.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.comboSortPar, "Sort Curtain Wall items by this parameter value")
        '
        'comboSS
        '
        Me.comboSS.AllowDrop = True
        Me.comboSS.DropDownWidth = 200
        Me.comboSS.FormattingEnabled = True
        Me.comboSS.Items.AddRange(New Object() {"A0", "B1", "A1", "A2", "A3", "A4", "ANSI F", "ANSI E", "ANSI D", "ANSI C", "ARCH F", "ARCH E", "ARCH D", "ARCH C", "ARCH B", "ARCH A"})
        Me.comboSS.Location = New System.Drawing.Point(23, 142)
        Me.comboSS.Name = "comboSS"
        Me.comboSS.Size = New System.Drawing.Size(90, 21)
        Me.comboSS.TabIndex = 11
        Me.ToolTip1.SetToolTip(Me.comboSS, "Proposed sheet size for legend.")
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(457, 478)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 56
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Populate the legend views")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdSaveAs
        '
        Me.cmdSaveAs.Location = New System.Drawing.Point(352, 15)
        Me.cmdSaveAs.Name = "cmdSaveAs"
        Me.cmdSaveAs.Size = New System.Drawing.Size(57, 23)
        Me.cmdSaveAs.TabIndex = 37
        Me.cmdSaveAs.Text = "SaveAs"
        Me.ToolTip1.SetToolTip(Me.cmdSaveAs, "Save existing values to a new file")
        Me.cmdSaveAs.UseVisualStyleBackColor = True
        '
        'tbPageWidth
        '
        Me.tbPageWidth.Location = New System.Drawing.Point(26, 58)
        Me.tbPageWidth.Name = "tbPageWidth"
        Me.tbPageWidth.Size = New System.Drawing.Size(90, 20)
        Me.tbPageWidth.TabIndex = 57
        Me.ToolTip1.SetToolTip(Me.tbPageWidth, "Useable clear page width for legend creation" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This is in printed units, e.g., 820mm would be" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "820mm on the printed page." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        '
        'tbPageHeight
        '
        Me.tbPageHeight.Location = New System.Drawing.Point(146, 58)
        Me.tbPageHeight.Name = "tbPageHeight"
        Me.tbPageHeight.Size = New System.Drawing.Size(90, 20)
        Me.tbPageHeight.TabIndex = 58
        Me.ToolTip1.SetToolTip(Me.tbPageHeight, "Useable clear page height for legend creation." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This is in printed units, e.g., 820mm would be" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "820mm on the printed page.")
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(140, 83)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(66, 13)
        Me.Label11.TabIndex = 48
        Me.Label11.Text = "Item Gap - Y"
        Me.ToolTip1.SetToolTip(Me.Label11, "The minimum gap between legend item rows")
        '
        'tbUnits
        '
        Me.tbUnits.Location = New System.Drawing.Point(468, 12)
        Me.tbUnits.Name = "tbUnits"
        Me.tbUnits.ReadOnly = True
        Me.tbUnits.Size = New System.Drawing.Size(113, 20)
        Me.tbUnits.TabIndex = 61
        Me.ToolTip1.SetToolTip(Me.tbUnits, "Estimated page Width and Height for scale" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "used in Legend Template.")
        Me.tbUnits.Visible = False
        '
        'cmdFilterSet
        '
        Me.cmdFilterSet.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdFilterSet.Location = New System.Drawing.Point(229, 45)
        Me.cmdFilterSet.Name = "cmdFilterSet"
        Me.cmdFilterSet.Size = New System.Drawing.Size(32, 23)
        Me.cmdFilterSet.TabIndex = 48
        Me.cmdFilterSet.Text = "...."
        Me.ToolTip1.SetToolTip(Me.cmdFilterSet, "Select parameters to be reported on")
        Me.cmdFilterSet.UseVisualStyleBackColor = True
        '
        'cbPlan
        '
        Me.cbPlan.AutoSize = True
        Me.cbPlan.Location = New System.Drawing.Point(25, 26)
        Me.cbPlan.Name = "cbPlan"
        Me.cbPlan.Size = New System.Drawing.Size(81, 17)
        Me.cbPlan.TabIndex = 63
        Me.cbPlan.Text = "Create Plan"
        Me.ToolTip1.SetToolTip(Me.cbPlan, "Create plan view of Curtain Walls")
        Me.cbPlan.UseVisualStyleBackColor = True
        '
        'cbElev
        '
        Me.cbElev.AutoSize = True
        Me.cbElev.Location = New System.Drawing.Point(25, 84)
        Me.cbElev.Name = "cbElev"
        Me.cbElev.Size = New System.Drawing.Size(104, 17)
        Me.cbElev.TabIndex = 64
        Me.cbElev.Text = "Create Elevation"
        Me.ToolTip1.SetToolTip(Me.cbElev, "Create elevation view of Curtain Walls")
        Me.cbElev.UseVisualStyleBackColor = True
        '
        'cbPDimOverall
        '
        Me.cbPDimOverall.AutoSize = True
        Me.cbPDimOverall.Location = New System.Drawing.Point(17, 24)
        Me.cbPDimOverall.Name = "cbPDimOverall"
        Me.cbPDimOverall.Size = New System.Drawing.Size(111, 17)
        Me.cbPDimOverall.TabIndex = 65
        Me.cbPDimOverall.Text = "Overall Dimension"
        Me.ToolTip1.SetToolTip(Me.cbPDimOverall, "Plan - Create overall dimension" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.cbPDimOverall.UseVisualStyleBackColor = True
        '
        'cbPDimCL
        '
        Me.cbPDimCL.AutoSize = True
        Me.cbPDimCL.Location = New System.Drawing.Point(17, 47)
        Me.cbPDimCL.Name = "cbPDimCL"
        Me.cbPDimCL.Size = New System.Drawing.Size(137, 17)
        Me.cbPDimCL.TabIndex = 66
        Me.cbPDimCL.Text = "Centre Line Dimensions"
        Me.ToolTip1.SetToolTip(Me.cbPDimCL, "Plan - Dimension mullion centre lines")
        Me.cbPDimCL.UseVisualStyleBackColor = True
        '
        'cbPDimFaces
        '
        Me.cbPDimFaces.AutoSize = True
        Me.cbPDimFaces.Location = New System.Drawing.Point(17, 70)
        Me.cbPDimFaces.Name = "cbPDimFaces"
        Me.cbPDimFaces.Size = New System.Drawing.Size(143, 17)
        Me.cbPDimFaces.TabIndex = 67
        Me.cbPDimFaces.Text = "Mullion Face Dimensions"
        Me.ToolTip1.SetToolTip(Me.cbPDimFaces, "Plan - Dimension mullion faces")
        Me.cbPDimFaces.UseVisualStyleBackColor = True
        '
        'cbEDimFaces
        '
        Me.cbEDimFaces.AutoSize = True
        Me.cbEDimFaces.Location = New System.Drawing.Point(9, 70)
        Me.cbEDimFaces.Name = "cbEDimFaces"
        Me.cbEDimFaces.Size = New System.Drawing.Size(143, 17)
        Me.cbEDimFaces.TabIndex = 70
        Me.cbEDimFaces.Text = "Mullion Face Dimensions"
        Me.ToolTip1.SetToolTip(Me.cbEDimFaces, "Elev - Dimension mullion faces")
        Me.cbEDimFaces.UseVisualStyleBackColor = True
        '
        'cbEdimCL
        '
        Me.cbEdimCL.AutoSize = True
        Me.cbEdimCL.Location = New System.Drawing.Point(9, 47)
        Me.cbEdimCL.Name = "cbEdimCL"
        Me.cbEdimCL.Size = New System.Drawing.Size(137, 17)
        Me.cbEdimCL.TabIndex = 69
        Me.cbEdimCL.Text = "Centre Line Dimensions"
        Me.ToolTip1.SetToolTip(Me.cbEdimCL, "Elev - Dimension mullion centre lines")
        Me.cbEdimCL.UseVisualStyleBackColor = True
        '
        'cbEDimOverall
        '
        Me.cbEDimOverall.AutoSize = True
        Me.cbEDimOverall.Location = New System.Drawing.Point(9, 24)
        Me.cbEDimOverall.Name = "cbEDimOverall"
        Me.cbEDimOverall.Size = New System.Drawing.Size(111, 17)
        Me.cbEDimOverall.TabIndex = 68
        Me.cbEDimOverall.Text = "Overall Dimension"
        Me.ToolTip1.SetToolTip(Me.cbEDimOverall, "Elev - Create overall dimension")
        Me.cbEDimOverall.UseVisualStyleBackColor = True
        '
        'cbEDimAcross
        '
        Me.cbEDimAcross.AutoSize = True
        Me.cbEDimAcross.Location = New System.Drawing.Point(9, 93)
        Me.cbEDimAcross.Name = "cbEDimAcross"
        Me.cbEDimAcross.Size = New System.Drawing.Size(130, 17)
        Me.cbEDimAcross.TabIndex = 71
        Me.cbEDimAcross.Text = "Horizontal Dimensions"
        Me.ToolTip1.SetToolTip(Me.cbEDimAcross, "Elev - Dimension horizontally as well as vertically")
        Me.cbEDimAcross.UseVisualStyleBackColor = True
        '
        'tbPlanNamingTemplate
        '
        Me.tbPlanNamingTemplate.BackColor = System.Drawing.SystemColors.Control
        Me.tbPlanNamingTemplate.Enabled = False
        Me.tbPlanNamingTemplate.Location = New System.Drawing.Point(129, 47)
        Me.tbPlanNamingTemplate.Name = "tbPlanNamingTemplate"
        Me.tbPlanNamingTemplate.Size = New System.Drawing.Size(160, 20)
        Me.tbPlanNamingTemplate.TabIndex = 50
        Me.tbPlanNamingTemplate.Text = "CurtainWall-<Mark>"
        Me.ToolTip1.SetToolTip(Me.tbPlanNamingTemplate, "Plan naming template")
        '
        'cmdPlanViewName
        '
        Me.cmdPlanViewName.Location = New System.Drawing.Point(295, 44)
        Me.cmdPlanViewName.Name = "cmdPlanViewName"
        Me.cmdPlanViewName.Size = New System.Drawing.Size(32, 23)
        Me.cmdPlanViewName.TabIndex = 52
        Me.cmdPlanViewName.Text = "...."
        Me.ToolTip1.SetToolTip(Me.cmdPlanViewName, "Set plan view naming template")
        Me.cmdPlanViewName.UseVisualStyleBackColor = True
        '
        'tbViewScale
        '
        Me.tbViewScale.Location = New System.Drawing.Point(270, 139)
        Me.tbViewScale.Name = "tbViewScale"
        Me.tbViewScale.Size = New System.Drawing.Size(57, 20)
        Me.tbViewScale.TabIndex = 72
        Me.ToolTip1.SetToolTip(Me.tbViewScale, "Dimension offset from legend item" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This is in real world units. A good value " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "for doors may be 200 mm (or 8"").")
        '
        'cbSheet
        '
        Me.cbSheet.AutoSize = True
        Me.cbSheet.Location = New System.Drawing.Point(26, 20)
        Me.cbSheet.Name = "cbSheet"
        Me.cbSheet.Size = New System.Drawing.Size(93, 17)
        Me.cbSheet.TabIndex = 73
        Me.cbSheet.Text = "Create Sheets"
        Me.ToolTip1.SetToolTip(Me.cbSheet, "Create sheets and place views")
        Me.cbSheet.UseVisualStyleBackColor = True
        '
        'cbRecreateViews
        '
        Me.cbRecreateViews.AutoSize = True
        Me.cbRecreateViews.Location = New System.Drawing.Point(24, 141)
        Me.cbRecreateViews.Name = "cbRecreateViews"
        Me.cbRecreateViews.Size = New System.Drawing.Size(100, 17)
        Me.cbRecreateViews.TabIndex = 73
        Me.cbRecreateViews.Text = "Recreate views"
        Me.ToolTip1.SetToolTip(Me.cbRecreateViews, "Create elevation view of Curtain Walls")
        Me.cbRecreateViews.UseVisualStyleBackColor = True
        '
        'comboTagPlan
        '
        Me.comboTagPlan.AllowDrop = True
        Me.comboTagPlan.FormattingEnabled = True
        Me.comboTagPlan.Location = New System.Drawing.Point(24, 101)
        Me.comboTagPlan.Name = "comboTagPlan"
        Me.comboTagPlan.Size = New System.Drawing.Size(62, 21)
        Me.comboTagPlan.Sorted = True
        Me.comboTagPlan.TabIndex = 55
        Me.ToolTip1.SetToolTip(Me.comboTagPlan, "Wall Tag to be placed on plan views.")
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(19, 79)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(70, 13)
        Me.Label21.TabIndex = 56
        Me.Label21.Text = "Tag for Plans"
        Me.ToolTip1.SetToolTip(Me.Label21, "Wall Tag to use on plans")
        '
        'lbViewport
        '
        Me.lbViewport.AllowDrop = True
        Me.lbViewport.DropDownWidth = 200
        Me.lbViewport.FormattingEnabled = True
        Me.lbViewport.Location = New System.Drawing.Point(23, 222)
        Me.lbViewport.Name = "lbViewport"
        Me.lbViewport.Size = New System.Drawing.Size(119, 21)
        Me.lbViewport.Sorted = True
        Me.lbViewport.TabIndex = 74
        Me.ToolTip1.SetToolTip(Me.lbViewport, "Title Block to be used for sheets")
        '
        'lbPlanTemplate
        '
        Me.lbPlanTemplate.AllowDrop = True
        Me.lbPlanTemplate.DropDownWidth = 200
        Me.lbPlanTemplate.FormattingEnabled = True
        Me.lbPlanTemplate.Location = New System.Drawing.Point(128, 22)
        Me.lbPlanTemplate.Name = "lbPlanTemplate"
        Me.lbPlanTemplate.Size = New System.Drawing.Size(199, 21)
        Me.lbPlanTemplate.Sorted = True
        Me.lbPlanTemplate.TabIndex = 76
        Me.ToolTip1.SetToolTip(Me.lbPlanTemplate, "Plan View Type")
        '
        'lbElevTemplate
        '
        Me.lbElevTemplate.AllowDrop = True
        Me.lbElevTemplate.DropDownWidth = 200
        Me.lbElevTemplate.FormattingEnabled = True
        Me.lbElevTemplate.Location = New System.Drawing.Point(128, 82)
        Me.lbElevTemplate.Name = "lbElevTemplate"
        Me.lbElevTemplate.Size = New System.Drawing.Size(199, 21)
        Me.lbElevTemplate.Sorted = True
        Me.lbElevTemplate.TabIndex = 77
        Me.ToolTip1.SetToolTip(Me.lbElevTemplate, "Elevation View Type")
        '
        'tbSheetNum
        '
        Me.tbSheetNum.Location = New System.Drawing.Point(157, 222)
        Me.tbSheetNum.Name = "tbSheetNum"
        Me.tbSheetNum.Size = New System.Drawing.Size(75, 20)
        Me.tbSheetNum.TabIndex = 77
        Me.ToolTip1.SetToolTip(Me.tbSheetNum, "Sheet Numbering Template")
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(105, 79)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(65, 13)
        Me.Label8.TabIndex = 58
        Me.Label8.Text = "Tag for Elev"
        Me.ToolTip1.SetToolTip(Me.Label8, "Wall Tag to use on Elevations")
        '
        'comboTagElev
        '
        Me.comboTagElev.AllowDrop = True
        Me.comboTagElev.FormattingEnabled = True
        Me.comboTagElev.Location = New System.Drawing.Point(108, 101)
        Me.comboTagElev.Name = "comboTagElev"
        Me.comboTagElev.Size = New System.Drawing.Size(62, 21)
        Me.comboTagElev.Sorted = True
        Me.comboTagElev.TabIndex = 57
        Me.ToolTip1.SetToolTip(Me.comboTagElev, "Wall Tag to be placed on Elevation views.")
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(194, 79)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(56, 13)
        Me.Label14.TabIndex = 60
        Me.Label14.Text = "Panel Tag"
        Me.ToolTip1.SetToolTip(Me.Label14, "Wall Tag to use on Elevations")
        '
        'comboTagPanel
        '
        Me.comboTagPanel.AllowDrop = True
        Me.comboTagPanel.FormattingEnabled = True
        Me.comboTagPanel.Location = New System.Drawing.Point(197, 101)
        Me.comboTagPanel.Name = "comboTagPanel"
        Me.comboTagPanel.Size = New System.Drawing.Size(62, 21)
        Me.comboTagPanel.Sorted = True
        Me.comboTagPanel.TabIndex = 59
        Me.ToolTip1.SetToolTip(Me.comboTagPanel, "Panel Tag to be placed on Elevation views.")
        '
        'cmdElevViewName
        '
        Me.cmdElevViewName.Location = New System.Drawing.Point(295, 104)
        Me.cmdElevViewName.Name = "cmdElevViewName"
        Me.cmdElevViewName.Size = New System.Drawing.Size(32, 23)
        Me.cmdElevViewName.TabIndex = 78
        Me.cmdElevViewName.Text = "...."
        Me.ToolTip1.SetToolTip(Me.cmdElevViewName, "Set elevation view naming template")
        Me.cmdElevViewName.UseVisualStyleBackColor = True
        '
        'tbElevNamingTemplate
        '
        Me.tbElevNamingTemplate.BackColor = System.Drawing.SystemColors.Control
        Me.tbElevNamingTemplate.Enabled = False
        Me.tbElevNamingTemplate.Location = New System.Drawing.Point(129, 107)
        Me.tbElevNamingTemplate.Name = "tbElevNamingTemplate"
        Me.tbElevNamingTemplate.Size = New System.Drawing.Size(160, 20)
        Me.tbElevNamingTemplate.TabIndex = 79
        Me.tbElevNamingTemplate.Text = "CurtainWall-<Mark>"
        Me.ToolTip1.SetToolTip(Me.tbElevNamingTemplate, "Elevation naming template")
        '
        'tbViewExtension
        '
        Me.tbViewExtension.Location = New System.Drawing.Point(270, 161)
        Me.tbViewExtension.Name = "tbViewExtension"
        Me.tbViewExtension.Size = New System.Drawing.Size(57, 20)
        Me.tbViewExtension.TabIndex = 82
        Me.ToolTip1.SetToolTip(Me.tbViewExtension, "Distance to extend views beyond wall ends")
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdSaveAs)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.cmdNewTemplate)
        Me.GroupBox1.Controls.Add(Me.cmdOpen)
        Me.GroupBox1.Controls.Add(Me.tbControlFile)
        Me.GroupBox1.Controls.Add(Me.comboLegTemplateName)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.cmdBrowse)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(440, 80)
        Me.GroupBox1.TabIndex = 35
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Control File"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 54)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(51, 13)
        Me.Label6.TabIndex = 36
        Me.Label6.Text = "Template"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Controls.Add(Me.comboTagPanel)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.comboTagElev)
        Me.GroupBox2.Controls.Add(Me.Label21)
        Me.GroupBox2.Controls.Add(Me.tbFilter)
        Me.GroupBox2.Controls.Add(Me.cmdFilterSet)
        Me.GroupBox2.Controls.Add(Me.Label18)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.comboSortPar)
        Me.GroupBox2.Controls.Add(Me.comboTagPlan)
        Me.HelpProvider1.SetHelpNavigator(Me.GroupBox2, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 91)
        Me.GroupBox2.Name = "GroupBox2"
        Me.HelpProvider1.SetShowHelp(Me.GroupBox2, True)
        Me.GroupBox2.Size = New System.Drawing.Size(267, 128)
        Me.GroupBox2.TabIndex = 37
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Legend Contents"
        '
        'tbFilter
        '
        Me.tbFilter.BackColor = System.Drawing.SystemColors.Control
        Me.tbFilter.Enabled = False
        Me.tbFilter.Location = New System.Drawing.Point(108, 46)
        Me.tbFilter.Name = "tbFilter"
        Me.tbFilter.Size = New System.Drawing.Size(120, 20)
        Me.tbFilter.TabIndex = 49
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(19, 52)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(29, 13)
        Me.Label18.TabIndex = 47
        Me.Label18.Text = "Filter"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Enabled = False
        Me.Label10.Location = New System.Drawing.Point(19, 25)
        Me.Label10.Name = "Label10"
        Me.HelpProvider1.SetShowHelp(Me.Label10, False)
        Me.Label10.Size = New System.Drawing.Size(41, 13)
        Me.Label10.TabIndex = 46
        Me.Label10.Text = "Sort By"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(22, 50)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(100, 13)
        Me.Label19.TabIndex = 51
        Me.Label19.Text = "Plan Nam Template"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(15, 166)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(57, 13)
        Me.Label7.TabIndex = 31
        Me.Label7.Text = "Title Block"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(170, 206)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(82, 13)
        Me.Label13.TabIndex = 52
        Me.Label13.Text = "Dimension Style"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(140, 125)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(77, 13)
        Me.Label12.TabIndex = 51
        Me.Label12.Text = "Width / Height"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(23, 125)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 49
        Me.Label1.Text = "SheetSize"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(23, 208)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(87, 13)
        Me.Label4.TabIndex = 44
        Me.Label4.Text = "Dimension Offset"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(23, 83)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(66, 13)
        Me.Label9.TabIndex = 34
        Me.Label9.Text = "Item Gap - X"
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.tbSheetName)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.tbSheetNum)
        Me.GroupBox3.Controls.Add(Me.Label22)
        Me.GroupBox3.Controls.Add(Me.lbViewport)
        Me.GroupBox3.Controls.Add(Me.cbSheet)
        Me.GroupBox3.Controls.Add(Me.tbPageWidth)
        Me.GroupBox3.Controls.Add(Me.tbPageHeight)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Controls.Add(Me.Label16)
        Me.GroupBox3.Controls.Add(Me.lbTBlock)
        Me.GroupBox3.Controls.Add(Me.Label17)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.comboSS)
        Me.GroupBox3.Controls.Add(Me.tbYGap)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me.tbXGap)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.tbRowsCols)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.HelpProvider1.SetHelpKeyword(Me.GroupBox3, "Legend Layout")
        Me.HelpProvider1.SetHelpNavigator(Me.GroupBox3, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.GroupBox3.Location = New System.Drawing.Point(13, 221)
        Me.GroupBox3.Name = "GroupBox3"
        Me.HelpProvider1.SetShowHelp(Me.GroupBox3, True)
        Me.GroupBox3.Size = New System.Drawing.Size(266, 251)
        Me.GroupBox3.TabIndex = 55
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Sheet Layout"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(157, 166)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(66, 13)
        Me.Label3.TabIndex = 80
        Me.Label3.Text = "Sheet Name"
        '
        'tbSheetName
        '
        Me.tbSheetName.Location = New System.Drawing.Point(157, 183)
        Me.tbSheetName.Name = "tbSheetName"
        Me.tbSheetName.Size = New System.Drawing.Size(78, 20)
        Me.tbSheetName.TabIndex = 117
        Me.tbSheetName.Text = "<Number>-<Name>"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(157, 206)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(101, 13)
        Me.Label2.TabIndex = 78
        Me.Label2.Text = "Numbering template"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(15, 206)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(75, 13)
        Me.Label22.TabIndex = 75
        Me.Label22.Text = "Viewport Type"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(143, 41)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(82, 13)
        Me.Label16.TabIndex = 60
        Me.Label16.Text = "Page Height - Y"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(23, 41)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(79, 13)
        Me.Label17.TabIndex = 59
        Me.Label17.Text = "Page Width - X"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.tbViewExtension)
        Me.GroupBox4.Controls.Add(Me.Label23)
        Me.GroupBox4.Controls.Add(Me.Label15)
        Me.GroupBox4.Controls.Add(Me.tbElevNamingTemplate)
        Me.GroupBox4.Controls.Add(Me.cmdElevViewName)
        Me.GroupBox4.Controls.Add(Me.lbElevTemplate)
        Me.GroupBox4.Controls.Add(Me.lbPlanTemplate)
        Me.GroupBox4.Controls.Add(Me.cbRecreateViews)
        Me.GroupBox4.Controls.Add(Me.GroupBox6)
        Me.GroupBox4.Controls.Add(Me.GroupBox5)
        Me.GroupBox4.Controls.Add(Me.Label20)
        Me.GroupBox4.Controls.Add(Me.tbViewScale)
        Me.GroupBox4.Controls.Add(Me.cmdPlanViewName)
        Me.GroupBox4.Controls.Add(Me.cbPlan)
        Me.GroupBox4.Controls.Add(Me.tbPlanNamingTemplate)
        Me.GroupBox4.Controls.Add(Me.Label19)
        Me.GroupBox4.Controls.Add(Me.cbElev)
        Me.GroupBox4.Controls.Add(Me.cbDim)
        Me.GroupBox4.Controls.Add(Me.tbDimOffset)
        Me.GroupBox4.Controls.Add(Me.Label4)
        Me.GroupBox4.Controls.Add(Me.comboDStyle)
        Me.GroupBox4.Controls.Add(Me.Label13)
        Me.GroupBox4.Location = New System.Drawing.Point(285, 91)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(337, 381)
        Me.GroupBox4.TabIndex = 73
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "View Creation"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(194, 164)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(53, 13)
        Me.Label23.TabIndex = 81
        Me.Label23.Text = "Extension"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(23, 111)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(100, 13)
        Me.Label15.TabIndex = 80
        Me.Label15.Text = "Elev Nam Template"
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.cbEDimAcross)
        Me.GroupBox6.Controls.Add(Me.cbEDimOverall)
        Me.GroupBox6.Controls.Add(Me.cbEdimCL)
        Me.GroupBox6.Controls.Add(Me.cbEDimFaces)
        Me.GroupBox6.Location = New System.Drawing.Point(174, 251)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(151, 121)
        Me.GroupBox6.TabIndex = 66
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Elevation Dimensions"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.cbPDimFaces)
        Me.GroupBox5.Controls.Add(Me.cbPDimCL)
        Me.GroupBox5.Controls.Add(Me.cbPDimOverall)
        Me.GroupBox5.Location = New System.Drawing.Point(7, 251)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(160, 121)
        Me.GroupBox5.TabIndex = 65
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Plan Dimensions"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(194, 144)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(60, 13)
        Me.Label20.TabIndex = 62
        Me.Label20.Text = "View Scale"
        '
        'cbIncLinks
        '
        Me.cbIncLinks.AutoSize = True
        Me.cbIncLinks.Location = New System.Drawing.Point(468, 52)
        Me.cbIncLinks.Name = "cbIncLinks"
        Me.cbIncLinks.Size = New System.Drawing.Size(89, 17)
        Me.cbIncLinks.TabIndex = 74
        Me.cbIncLinks.Text = "Include Links"
        Me.ToolTip1.SetToolTip(Me.cbIncLinks, "Include Linked File")
        Me.cbIncLinks.UseVisualStyleBackColor = True
        '
        'ARCWScheduleForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(634, 508)
        Me.Controls.Add(Me.cbIncLinks)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.tbUnits)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "AR CURTAIN WALL LEGEND")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ARCWScheduleForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "AR Curtain Wall Legend Creator"
        Me.CMSTransVals.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbXGap As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lbTBlock As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tbControlFile As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents comboLegTemplateName As System.Windows.Forms.ComboBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdNewTemplate As System.Windows.Forms.Button
    Friend WithEvents cmdOpen As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents tbDimOffset As System.Windows.Forms.TextBox
    Friend WithEvents cbDim As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents comboSortPar As System.Windows.Forms.ComboBox
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents tbYGap As System.Windows.Forms.TextBox
    Friend WithEvents tbRowsCols As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents comboSS As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents comboDStyle As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdSaveAs As System.Windows.Forms.Button
    Friend WithEvents tbPageWidth As System.Windows.Forms.TextBox
    Friend WithEvents tbPageHeight As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents tbUnits As System.Windows.Forms.TextBox
    Friend WithEvents cmdFilterSet As System.Windows.Forms.Button
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents tbFilter As System.Windows.Forms.TextBox
    Friend WithEvents CMSTransVals As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToPageWidthHeightToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbEDimAcross As System.Windows.Forms.CheckBox
    Friend WithEvents cbEDimFaces As System.Windows.Forms.CheckBox
    Friend WithEvents cbEdimCL As System.Windows.Forms.CheckBox
    Friend WithEvents cbEDimOverall As System.Windows.Forms.CheckBox
    Friend WithEvents cbPDimFaces As System.Windows.Forms.CheckBox
    Friend WithEvents cbPDimCL As System.Windows.Forms.CheckBox
    Friend WithEvents cbPDimOverall As System.Windows.Forms.CheckBox
    Friend WithEvents cbElev As System.Windows.Forms.CheckBox
    Friend WithEvents cbPlan As System.Windows.Forms.CheckBox
    Friend WithEvents cmdPlanViewName As System.Windows.Forms.Button
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents tbPlanNamingTemplate As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents tbViewScale As System.Windows.Forms.TextBox
    Friend WithEvents cbSheet As System.Windows.Forms.CheckBox
    Friend WithEvents cbRecreateViews As System.Windows.Forms.CheckBox
    Friend WithEvents comboTagPlan As System.Windows.Forms.ComboBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents lbViewport As System.Windows.Forms.ComboBox
    Friend WithEvents lbElevTemplate As System.Windows.Forms.ComboBox
    Friend WithEvents lbPlanTemplate As System.Windows.Forms.ComboBox
    Friend WithEvents tbSheetNum As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbSheetName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents comboTagElev As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents comboTagPanel As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents tbElevNamingTemplate As System.Windows.Forms.TextBox
    Friend WithEvents cmdElevViewName As System.Windows.Forms.Button
    Friend WithEvents tbViewExtension As TextBox
    Friend WithEvents Label23 As Label
    Friend WithEvents cbIncLinks As CheckBox
End Class
