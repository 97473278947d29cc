<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class zoneViewsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(zoneViewsForm))
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbIgnoreDatalessRooms = New System.Windows.Forms.CheckBox()
        Me.cmdUpd = New System.Windows.Forms.Button()
        Me.cmdViewCreate = New System.Windows.Forms.Button()
        Me.cmdViewPickScopeBox = New System.Windows.Forms.Button()
        Me.cbRecreateViews = New System.Windows.Forms.CheckBox()
        Me.cbLeaveOpen = New System.Windows.Forms.CheckBox()
        Me.tb3DSkew = New System.Windows.Forms.TextBox()
        Me.lbSheetTemplate = New System.Windows.Forms.ComboBox()
        Me.cbUseNos = New System.Windows.Forms.CheckBox()
        Me.lbViewport = New System.Windows.Forms.ComboBox()
        Me.lbTblock = New System.Windows.Forms.ComboBox()
        Me.cbAllLevels = New System.Windows.Forms.CheckBox()
        Me.CMSDup = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToEndToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyBeforeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyAfterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CMS = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SelectAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectNone = New System.Windows.Forms.ToolStripMenuItem()
        Me.dgViews = New System.Windows.Forms.DataGridView()
        Me.colEnable = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colScopeSet = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colDescription = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colViewType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colViewTemplate = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colLevel = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colViewScale = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colViewCount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colViewName = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.colViewSheetName = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.colSheetCreate = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colSheetName = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.colSheetNumber = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.colTblock = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colTag = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colTagType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTagCats = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTagClash = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colTagRot = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTagOrigin = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTagWithLeader = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colTagSubFams = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.lbDefaultLevel = New System.Windows.Forms.ComboBox()
        Me.lbViewportMin = New System.Windows.Forms.ComboBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.tb3DName = New System.Windows.Forms.TextBox()
        Me.tbSchedName = New System.Windows.Forms.TextBox()
        Me.cmdSheetNameA = New System.Windows.Forms.Button()
        Me.tbSheetName = New System.Windows.Forms.TextBox()
        Me.dgScopeBoxes = New ZentaDex.SortedDataGridView()
        Me.colID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colScope = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.sbScopeSet = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.EnableAllMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisableAllMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CMSDup.SuspendLayout()
        Me.CMS.SuspendLayout()
        CType(Me.dgViews, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        CType(Me.dgScopeBoxes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(12, 332)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(225, 23)
        Me.cmdCancel.TabIndex = 35
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel")
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cbIgnoreDatalessRooms
        '
        Me.cbIgnoreDatalessRooms.AutoSize = True
        Me.cbIgnoreDatalessRooms.Location = New System.Drawing.Point(540, -28)
        Me.cbIgnoreDatalessRooms.Name = "cbIgnoreDatalessRooms"
        Me.cbIgnoreDatalessRooms.Size = New System.Drawing.Size(125, 17)
        Me.cbIgnoreDatalessRooms.TabIndex = 57
        Me.cbIgnoreDatalessRooms.Text = "Skip familyless rooms"
        Me.ToolTip1.SetToolTip(Me.cbIgnoreDatalessRooms, "Do not create sheets for rooms that" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "have no table data.")
        Me.cbIgnoreDatalessRooms.UseVisualStyleBackColor = True
        '
        'cmdUpd
        '
        Me.cmdUpd.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.cmdUpd.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdUpd.Location = New System.Drawing.Point(247, 16)
        Me.cmdUpd.Name = "cmdUpd"
        Me.cmdUpd.Size = New System.Drawing.Size(201, 23)
        Me.cmdUpd.TabIndex = 61
        Me.cmdUpd.Text = "Rescan Project"
        Me.ToolTip1.SetToolTip(Me.cmdUpd, "Rescan project for changes in Scope Boxes")
        Me.cmdUpd.UseVisualStyleBackColor = False
        '
        'cmdViewCreate
        '
        Me.cmdViewCreate.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.cmdViewCreate.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdViewCreate.Location = New System.Drawing.Point(8, 19)
        Me.cmdViewCreate.Name = "cmdViewCreate"
        Me.cmdViewCreate.Size = New System.Drawing.Size(209, 23)
        Me.cmdViewCreate.TabIndex = 64
        Me.cmdViewCreate.Text = "Create Views"
        Me.ToolTip1.SetToolTip(Me.cmdViewCreate, "Create defined views for selected Scope Boxes")
        Me.cmdViewCreate.UseVisualStyleBackColor = False
        '
        'cmdViewPickScopeBox
        '
        Me.cmdViewPickScopeBox.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdViewPickScopeBox.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdViewPickScopeBox.Location = New System.Drawing.Point(158, 166)
        Me.cmdViewPickScopeBox.Name = "cmdViewPickScopeBox"
        Me.cmdViewPickScopeBox.Size = New System.Drawing.Size(209, 23)
        Me.cmdViewPickScopeBox.TabIndex = 73
        Me.cmdViewPickScopeBox.Text = "Views for Scope Box"
        Me.ToolTip1.SetToolTip(Me.cmdViewPickScopeBox, "Create Views for Selected Scope Box")
        Me.cmdViewPickScopeBox.UseVisualStyleBackColor = False
        Me.cmdViewPickScopeBox.Visible = False
        '
        'cbRecreateViews
        '
        Me.cbRecreateViews.AutoSize = True
        Me.cbRecreateViews.Location = New System.Drawing.Point(11, 52)
        Me.cbRecreateViews.Name = "cbRecreateViews"
        Me.cbRecreateViews.Size = New System.Drawing.Size(92, 17)
        Me.cbRecreateViews.TabIndex = 78
        Me.cbRecreateViews.Text = "Update Views"
        Me.ToolTip1.SetToolTip(Me.cbRecreateViews, resources.GetString("cbRecreateViews.ToolTip"))
        Me.cbRecreateViews.UseVisualStyleBackColor = True
        '
        'cbLeaveOpen
        '
        Me.cbLeaveOpen.AutoSize = True
        Me.cbLeaveOpen.Location = New System.Drawing.Point(120, 52)
        Me.cbLeaveOpen.Name = "cbLeaveOpen"
        Me.cbLeaveOpen.Size = New System.Drawing.Size(83, 17)
        Me.cbLeaveOpen.TabIndex = 79
        Me.cbLeaveOpen.Text = "Open Views"
        Me.ToolTip1.SetToolTip(Me.cbLeaveOpen, resources.GetString("cbLeaveOpen.ToolTip"))
        Me.cbLeaveOpen.UseVisualStyleBackColor = True
        '
        'tb3DSkew
        '
        Me.tb3DSkew.Location = New System.Drawing.Point(29, 130)
        Me.tb3DSkew.Name = "tb3DSkew"
        Me.tb3DSkew.Size = New System.Drawing.Size(100, 20)
        Me.tb3DSkew.TabIndex = 103
        Me.tb3DSkew.Text = "50"
        Me.ToolTip1.SetToolTip(Me.tb3DSkew, "Distance to extend the 3D level views scope box by. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This value will extend the scope box do" & _
        "wn below" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "the Level plane.")
        '
        'lbSheetTemplate
        '
        Me.lbSheetTemplate.FormattingEnabled = True
        Me.lbSheetTemplate.Location = New System.Drawing.Point(138, 170)
        Me.lbSheetTemplate.Name = "lbSheetTemplate"
        Me.lbSheetTemplate.Size = New System.Drawing.Size(206, 21)
        Me.lbSheetTemplate.TabIndex = 110
        Me.ToolTip1.SetToolTip(Me.lbSheetTemplate, "Sheet to be used as a template for creating" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "new sheets. This should have views for a sin" & _
        "gle" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Scope Box placed exactly as you want them to be" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "for all your oth" & _
        "er Scope Boxes.")
        Me.lbSheetTemplate.Visible = False
        '
        'cbUseNos
        '
        Me.cbUseNos.AutoSize = True
        Me.cbUseNos.Location = New System.Drawing.Point(11, 83)
        Me.cbUseNos.Name = "cbUseNos"
        Me.cbUseNos.Size = New System.Drawing.Size(167, 17)
        Me.cbUseNos.TabIndex = 102
        Me.cbUseNos.Text = "Number Elevations / Sections"
        Me.ToolTip1.SetToolTip(Me.cbUseNos, resources.GetString("cbUseNos.ToolTip"))
        Me.cbUseNos.UseVisualStyleBackColor = True
        '
        'lbViewport
        '
        Me.lbViewport.FormattingEnabled = True
        Me.lbViewport.Location = New System.Drawing.Point(90, 213)
        Me.lbViewport.Name = "lbViewport"
        Me.lbViewport.Size = New System.Drawing.Size(129, 21)
        Me.lbViewport.TabIndex = 108
        Me.ToolTip1.SetToolTip(Me.lbViewport, "The Viewport Label to be used when " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "individual / major views." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "Typically a No Label view type would be" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "selected.")
        '
        'lbTblock
        '
        Me.lbTblock.FormattingEnabled = True
        Me.lbTblock.Location = New System.Drawing.Point(90, 281)
        Me.lbTblock.Name = "lbTblock"
        Me.lbTblock.Size = New System.Drawing.Size(129, 21)
        Me.lbTblock.TabIndex = 105
        Me.ToolTip1.SetToolTip(Me.lbTblock, "The Title Block to be used for Sheet Creation when" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "the <Default> title block is to be used.")
        '
        'cbAllLevels
        '
        Me.cbAllLevels.AutoSize = True
        Me.cbAllLevels.Location = New System.Drawing.Point(146, 133)
        Me.cbAllLevels.Name = "cbAllLevels"
        Me.cbAllLevels.Size = New System.Drawing.Size(71, 17)
        Me.cbAllLevels.TabIndex = 111
        Me.cbAllLevels.Text = "All Levels"
        Me.ToolTip1.SetToolTip(Me.cbAllLevels, resources.GetString("cbAllLevels.ToolTip"))
        Me.cbAllLevels.UseVisualStyleBackColor = True
        '
        'CMSDup
        '
        Me.CMSDup.AccessibleName = "Duplicate"
        Me.CMSDup.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToEndToolStripMenuItem, Me.CopyBeforeToolStripMenuItem, Me.CopyAfterToolStripMenuItem, Me.EnableAllMenuItem, Me.DisableAllMenuItem})
        Me.CMSDup.Name = "CMSDup"
        Me.CMSDup.Size = New System.Drawing.Size(140, 114)
        Me.ToolTip1.SetToolTip(Me.CMSDup, "Duplicate the currently selected entry")
        '
        'CopyToEndToolStripMenuItem
        '
        Me.CopyToEndToolStripMenuItem.Name = "CopyToEndToolStripMenuItem"
        Me.CopyToEndToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.CopyToEndToolStripMenuItem.Text = "Copy to End"
        '
        'CopyBeforeToolStripMenuItem
        '
        Me.CopyBeforeToolStripMenuItem.Name = "CopyBeforeToolStripMenuItem"
        Me.CopyBeforeToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.CopyBeforeToolStripMenuItem.Text = "Copy Before"
        '
        'CopyAfterToolStripMenuItem
        '
        Me.CopyAfterToolStripMenuItem.Name = "CopyAfterToolStripMenuItem"
        Me.CopyAfterToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.CopyAfterToolStripMenuItem.Text = "Copy After"
        '
        'CMS
        '
        Me.CMS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectAll, Me.SelectNone})
        Me.CMS.Name = "CMS"
        Me.CMS.Size = New System.Drawing.Size(138, 48)
        '
        'SelectAll
        '
        Me.SelectAll.Name = "SelectAll"
        Me.SelectAll.Size = New System.Drawing.Size(137, 22)
        Me.SelectAll.Text = "Select All"
        '
        'SelectNone
        '
        Me.SelectNone.Name = "SelectNone"
        Me.SelectNone.Size = New System.Drawing.Size(137, 22)
        Me.SelectNone.Text = "Select None"
        Me.SelectNone.ToolTipText = "Select all rooms"
        '
        'dgViews
        '
        Me.dgViews.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgViews.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colEnable, Me.colScopeSet, Me.colDescription, Me.colViewType, Me.colViewTemplate, Me.colLevel, Me.colViewScale, Me.colViewCount, Me.colViewName, Me.colViewSheetName, Me.colSheetCreate, Me.colSheetName, Me.colSheetNumber, Me.colTblock, Me.colTag, Me.colTagType, Me.colTagCats, Me.colTagClash, Me.colTagRot, Me.colTagOrigin, Me.colTagWithLeader, Me.colTagSubFams})
        Me.dgViews.ContextMenuStrip = Me.CMSDup
        Me.dgViews.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.HelpProvider1.SetHelpKeyword(Me.dgViews, "SCOPE BOX VIEWS")
        Me.HelpProvider1.SetHelpNavigator(Me.dgViews, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.dgViews.Location = New System.Drawing.Point(464, 16)
        Me.dgViews.Name = "dgViews"
        Me.HelpProvider1.SetShowHelp(Me.dgViews, True)
        Me.dgViews.Size = New System.Drawing.Size(539, 339)
        Me.dgViews.TabIndex = 101
        Me.ToolTip1.SetToolTip(Me.dgViews, "View creation definitions")
        '
        'colEnable
        '
        Me.colEnable.HeaderText = "Enable"
        Me.colEnable.Name = "colEnable"
        Me.colEnable.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colEnable.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colEnable.ToolTipText = "Enable this Definition"
        Me.colEnable.Width = 50
        '
        'colScopeSet
        '
        Me.colScopeSet.HeaderText = "Scope Sets"
        Me.colScopeSet.Items.AddRange(New Object() {"Major", "Minor", "Alt 1", "Alt 2"})
        Me.colScopeSet.Name = "colScopeSet"
        Me.colScopeSet.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colScopeSet.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colScopeSet.ToolTipText = "The scope set that this template applies to"
        '
        'colDescription
        '
        Me.colDescription.HeaderText = "Description"
        Me.colDescription.Name = "colDescription"
        Me.colDescription.ToolTipText = "A user friendly description for this template"
        Me.colDescription.Width = 200
        '
        'colViewType
        '
        Me.colViewType.HeaderText = "View Type"
        Me.colViewType.Items.AddRange(New Object() {"Plan", "RCP", "3DLevel", "Area", "Structural", "Elevation", "Section", "3D"})
        Me.colViewType.Name = "colViewType"
        Me.colViewType.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colViewType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colViewType.ToolTipText = "The ZentaDex type of view"
        '
        'colViewTemplate
        '
        Me.colViewTemplate.HeaderText = "View Template"
        Me.colViewTemplate.Name = "colViewTemplate"
        Me.colViewTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colViewTemplate.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colViewTemplate.ToolTipText = "The Revit View Type "
        '
        'colLevel
        '
        Me.colLevel.HeaderText = "Level"
        Me.colLevel.Name = "colLevel"
        Me.colLevel.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colLevel.ToolTipText = "Select the level to use. Only applies to 3D Level and Plan Level view types"
        '
        'colViewScale
        '
        Me.colViewScale.HeaderText = "Scale"
        Me.colViewScale.Name = "colViewScale"
        Me.colViewScale.ToolTipText = "The scale of the resultant view(s)"
        Me.colViewScale.Width = 50
        '
        'colViewCount
        '
        Me.colViewCount.HeaderText = "View Count"
        Me.colViewCount.Name = "colViewCount"
        Me.colViewCount.ToolTipText = "Only applies to sections and 3Ds"
        Me.colViewCount.Width = 40
        '
        'colViewName
        '
        Me.colViewName.HeaderText = "View Name"
        Me.colViewName.Name = "colViewName"
        Me.colViewName.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colViewName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colViewName.ToolTipText = "The template to be used for naming the view"
        '
        'colViewSheetName
        '
        Me.colViewSheetName.HeaderText = "View Sheet Name"
        Me.colViewSheetName.Name = "colViewSheetName"
        Me.colViewSheetName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colViewSheetName.ToolTipText = "The template to be used for generating the sheet title"
        '
        'colSheetCreate
        '
        Me.colSheetCreate.HeaderText = "Create Sheet"
        Me.colSheetCreate.Name = "colSheetCreate"
        Me.colSheetCreate.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colSheetCreate.ToolTipText = "Create a sheet when creating the view"
        Me.colSheetCreate.Width = 50
        '
        'colSheetName
        '
        Me.colSheetName.HeaderText = "Sheet Name"
        Me.colSheetName.Name = "colSheetName"
        Me.colSheetName.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colSheetName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colSheetName.ToolTipText = "The naming template for sheets"
        '
        'colSheetNumber
        '
        Me.colSheetNumber.HeaderText = "Sheet Number"
        Me.colSheetNumber.Name = "colSheetNumber"
        Me.colSheetNumber.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colSheetNumber.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colSheetNumber.ToolTipText = "The sheet number template"
        '
        'colTblock
        '
        Me.colTblock.HeaderText = "TitleBlock"
        Me.colTblock.Name = "colTblock"
        Me.colTblock.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colTblock.ToolTipText = "Title Block to be used for sheet creation"
        '
        'colTag
        '
        Me.colTag.HeaderText = "Tag"
        Me.colTag.Name = "colTag"
        Me.colTag.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colTag.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colTag.ToolTipText = "Tag the views"
        Me.colTag.Width = 50
        '
        'colTagType
        '
        Me.colTagType.HeaderText = "MultiTagFamily"
        Me.colTagType.Name = "colTagType"
        Me.colTagType.ToolTipText = "The multi tag family"
        Me.colTagType.Visible = False
        Me.colTagType.Width = 50
        '
        'colTagCats
        '
        Me.colTagCats.HeaderText = "Tag Cats"
        Me.colTagCats.Name = "colTagCats"
        Me.colTagCats.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colTagCats.ToolTipText = "Categories to be tagged"
        Me.colTagCats.Visible = False
        Me.colTagCats.Width = 30
        '
        'colTagClash
        '
        Me.colTagClash.HeaderText = "Tag Clash"
        Me.colTagClash.Name = "colTagClash"
        Me.colTagClash.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colTagClash.ToolTipText = "Enable tag clash detection"
        Me.colTagClash.Visible = False
        Me.colTagClash.Width = 50
        '
        'colTagRot
        '
        Me.colTagRot.HeaderText = "Tag Rotation"
        Me.colTagRot.Name = "colTagRot"
        Me.colTagRot.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colTagRot.ToolTipText = "Tag rotation to be used"
        Me.colTagRot.Visible = False
        Me.colTagRot.Width = 75
        '
        'colTagOrigin
        '
        Me.colTagOrigin.HeaderText = "Tag Origin"
        Me.colTagOrigin.Name = "colTagOrigin"
        Me.colTagOrigin.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colTagOrigin.ToolTipText = "Tagging origin"
        Me.colTagOrigin.Visible = False
        Me.colTagOrigin.Width = 75
        '
        'colTagWithLeader
        '
        Me.colTagWithLeader.HeaderText = "Leaders"
        Me.colTagWithLeader.Name = "colTagWithLeader"
        Me.colTagWithLeader.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colTagWithLeader.ToolTipText = "Add leaders. Only applies to elevations."
        Me.colTagWithLeader.Visible = False
        Me.colTagWithLeader.Width = 50
        '
        'colTagSubFams
        '
        Me.colTagSubFams.HeaderText = "Tag Sub Families"
        Me.colTagSubFams.Name = "colTagSubFams"
        Me.colTagSubFams.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colTagSubFams.Visible = False
        Me.colTagSubFams.Width = 50
        '
        'lbDefaultLevel
        '
        Me.lbDefaultLevel.FormattingEnabled = True
        Me.lbDefaultLevel.Location = New System.Drawing.Point(90, 179)
        Me.lbDefaultLevel.Name = "lbDefaultLevel"
        Me.lbDefaultLevel.Size = New System.Drawing.Size(129, 21)
        Me.lbDefaultLevel.TabIndex = 113
        Me.ToolTip1.SetToolTip(Me.lbDefaultLevel, resources.GetString("lbDefaultLevel.ToolTip"))
        '
        'lbViewportMin
        '
        Me.lbViewportMin.FormattingEnabled = True
        Me.lbViewportMin.Location = New System.Drawing.Point(90, 247)
        Me.lbViewportMin.Name = "lbViewportMin"
        Me.lbViewportMin.Size = New System.Drawing.Size(129, 21)
        Me.lbViewportMin.TabIndex = 115
        Me.ToolTip1.SetToolTip(Me.lbViewportMin, "The Viewport Label to be used when placing " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "minor views, i.e., mulitple views wi" & _
        "ll be" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "on the one sheet.")
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.GroupBox2.Controls.Add(Me.lbViewportMin)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.lbDefaultLevel)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.cbAllLevels)
        Me.GroupBox2.Controls.Add(Me.tb3DSkew)
        Me.GroupBox2.Controls.Add(Me.cbLeaveOpen)
        Me.GroupBox2.Controls.Add(Me.lbSheetTemplate)
        Me.GroupBox2.Controls.Add(Me.cbRecreateViews)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.cmdViewCreate)
        Me.GroupBox2.Controls.Add(Me.cbUseNos)
        Me.GroupBox2.Controls.Add(Me.Label19)
        Me.GroupBox2.Controls.Add(Me.lbViewport)
        Me.GroupBox2.Controls.Add(Me.lbTblock)
        Me.GroupBox2.Controls.Add(Me.Label15)
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.HelpProvider1.SetHelpKeyword(Me.GroupBox2, "SCOPE BOX VIEWS")
        Me.HelpProvider1.SetHelpNavigator(Me.GroupBox2, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 16)
        Me.GroupBox2.Name = "GroupBox2"
        Me.HelpProvider1.SetShowHelp(Me.GroupBox2, True)
        Me.GroupBox2.Size = New System.Drawing.Size(225, 310)
        Me.GroupBox2.TabIndex = 77
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "View Creation"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 242)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(77, 26)
        Me.Label2.TabIndex = 114
        Me.Label2.Text = "Minor View" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Viewport Label"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 182)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(70, 13)
        Me.Label1.TabIndex = 112
        Me.Label1.Text = "Default Level"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(8, 109)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(128, 13)
        Me.Label10.TabIndex = 104
        Me.Label10.Text = "Level 3D Floor Thickness"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(135, 150)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(82, 13)
        Me.Label19.TabIndex = 109
        Me.Label19.Text = "Sheet Template"
        Me.Label19.Visible = False
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(8, 215)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(77, 13)
        Me.Label15.TabIndex = 107
        Me.Label15.Text = "Viewport Label"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(8, 281)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(57, 13)
        Me.Label14.TabIndex = 106
        Me.Label14.Text = "Title Block"
        '
        'tb3DName
        '
        Me.tb3DName.Location = New System.Drawing.Point(669, 496)
        Me.tb3DName.Name = "tb3DName"
        Me.tb3DName.Size = New System.Drawing.Size(100, 20)
        Me.tb3DName.TabIndex = 82
        Me.tb3DName.Text = "<Number>-<Name>-3D"
        Me.tb3DName.Visible = False
        '
        'tbSchedName
        '
        Me.tbSchedName.Location = New System.Drawing.Point(669, 522)
        Me.tbSchedName.Name = "tbSchedName"
        Me.tbSchedName.Size = New System.Drawing.Size(100, 20)
        Me.tbSchedName.TabIndex = 83
        Me.tbSchedName.Text = "<Number>-<Name>-Schedule"
        Me.tbSchedName.Visible = False
        '
        'cmdSheetNameA
        '
        Me.cmdSheetNameA.Location = New System.Drawing.Point(12, 49)
        Me.cmdSheetNameA.Name = "cmdSheetNameA"
        Me.cmdSheetNameA.Size = New System.Drawing.Size(110, 23)
        Me.cmdSheetNameA.TabIndex = 1
        Me.cmdSheetNameA.Text = "Sheet Naming"
        Me.cmdSheetNameA.UseVisualStyleBackColor = True
        '
        'tbSheetName
        '
        Me.tbSheetName.Location = New System.Drawing.Point(669, 548)
        Me.tbSheetName.Name = "tbSheetName"
        Me.tbSheetName.Size = New System.Drawing.Size(100, 20)
        Me.tbSheetName.TabIndex = 87
        Me.tbSheetName.Text = "<Number>-<Name>"
        Me.tbSheetName.Visible = False
        '
        'dgScopeBoxes
        '
        Me.dgScopeBoxes.AllowUserToAddRows = False
        Me.dgScopeBoxes.AllowUserToDeleteRows = False
        Me.dgScopeBoxes.AllowUserToOrderColumns = True
        Me.dgScopeBoxes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgScopeBoxes.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colID, Me.colScope, Me.sbScopeSet})
        Me.dgScopeBoxes.ContextMenuStrip = Me.CMS
        Me.dgScopeBoxes.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.HelpProvider1.SetHelpKeyword(Me.dgScopeBoxes, "SCOPE BOX VIEWS")
        Me.HelpProvider1.SetHelpNavigator(Me.dgScopeBoxes, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.dgScopeBoxes.isSortable = True
        Me.dgScopeBoxes.Location = New System.Drawing.Point(247, 51)
        Me.dgScopeBoxes.MaxSortColumns = 2
        Me.dgScopeBoxes.Name = "dgScopeBoxes"
        Me.dgScopeBoxes.RowHeadersVisible = False
        Me.dgScopeBoxes.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgScopeBoxes.ShowEditingIcon = False
        Me.HelpProvider1.SetShowHelp(Me.dgScopeBoxes, True)
        Me.dgScopeBoxes.Size = New System.Drawing.Size(201, 304)
        Me.dgScopeBoxes.SortedColumnDoubleClick = True
        Me.dgScopeBoxes.SortedColumns = CType(resources.GetObject("dgScopeBoxes.SortedColumns"), System.Collections.Generic.List(Of DataGridComparer.SortColDefn))
        Me.dgScopeBoxes.SuspendRepaint = False
        Me.dgScopeBoxes.TabIndex = 63
        Me.ToolTip1.SetToolTip(Me.dgScopeBoxes, "Select Scope Boxes for Scope Box view creation")
        '
        'colID
        '
        Me.colID.HeaderText = "UniqueID"
        Me.colID.Name = "colID"
        Me.colID.Visible = False
        '
        'colScope
        '
        Me.colScope.HeaderText = "ScopeBox"
        Me.colScope.Name = "colScope"
        Me.colScope.ToolTipText = "Select the scope box(es) to create view for"
        '
        'sbScopeSet
        '
        Me.sbScopeSet.HeaderText = "Set Type"
        Me.sbScopeSet.Items.AddRange(New Object() {"Major", "Minor", "Alt 1", "Alt 2"})
        Me.sbScopeSet.Name = "sbScopeSet"
        Me.sbScopeSet.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.sbScopeSet.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.sbScopeSet.ToolTipText = "The 'Scope Set' definition that this scope box belongs to"
        '
        'EnableAllMenuItem
        '
        Me.EnableAllMenuItem.Name = "EnableAllMenuItem"
        Me.EnableAllMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.EnableAllMenuItem.Text = "Enable All"
        '
        'DisableAllMenuItem
        '
        Me.DisableAllMenuItem.Name = "DisableAllMenuItem"
        Me.DisableAllMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.DisableAllMenuItem.Text = "Disable All"
        '
        'zoneViewsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(1018, 365)
        Me.Controls.Add(Me.dgViews)
        Me.Controls.Add(Me.tbSheetName)
        Me.Controls.Add(Me.tbSchedName)
        Me.Controls.Add(Me.tb3DName)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.dgScopeBoxes)
        Me.Controls.Add(Me.cmdUpd)
        Me.Controls.Add(Me.cmdViewPickScopeBox)
        Me.Controls.Add(Me.cbIgnoreDatalessRooms)
        Me.Controls.Add(Me.cmdCancel)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "SCOPE BOX VIEWS")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "zoneViewsForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "ScopeBox Views"
        Me.CMSDup.ResumeLayout(False)
        Me.CMS.ResumeLayout(False)
        CType(Me.dgViews, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.dgScopeBoxes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents CMS As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SelectAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbIgnoreDatalessRooms As System.Windows.Forms.CheckBox
    Friend WithEvents SelectNone As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdUpd As System.Windows.Forms.Button
    Friend WithEvents dgScopeBoxes As SortedDataGridView
    Friend WithEvents cmdViewCreate As System.Windows.Forms.Button
    Friend WithEvents cmdViewPickScopeBox As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cbRecreateViews As System.Windows.Forms.CheckBox
    Friend WithEvents tb3DName As System.Windows.Forms.TextBox
    Friend WithEvents tbSchedName As System.Windows.Forms.TextBox
    Friend WithEvents cbLeaveOpen As System.Windows.Forms.CheckBox
    Friend WithEvents cmdSheetNameA As System.Windows.Forms.Button
    Friend WithEvents tbSheetName As System.Windows.Forms.TextBox
    Friend WithEvents dgViews As System.Windows.Forms.DataGridView
    Friend WithEvents tb3DSkew As System.Windows.Forms.TextBox
    Friend WithEvents lbSheetTemplate As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cbUseNos As System.Windows.Forms.CheckBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents lbViewport As System.Windows.Forms.ComboBox
    Friend WithEvents lbTblock As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents cbAllLevels As System.Windows.Forms.CheckBox
    Friend WithEvents CMSDup As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToEndToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyBeforeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyAfterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents colID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colScope As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents sbScopeSet As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colEnable As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colScopeSet As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colDescription As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colViewType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colViewTemplate As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colLevel As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colViewScale As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colViewCount As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colViewName As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents colViewSheetName As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents colSheetCreate As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colSheetName As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents colSheetNumber As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents colTblock As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colTag As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colTagType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTagCats As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTagClash As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colTagRot As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTagOrigin As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTagWithLeader As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colTagSubFams As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents lbDefaultLevel As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lbViewportMin As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents EnableAllMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DisableAllMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
