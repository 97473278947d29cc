<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class healthCheckForm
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
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdGroups = New System.Windows.Forms.Button()
        Me.cmdImports = New System.Windows.Forms.Button()
        Me.cmdViews = New System.Windows.Forms.Button()
        Me.cmdInplace = New System.Windows.Forms.Button()
        Me.cmdRooms = New System.Windows.Forms.Button()
        Me.cmdModel = New System.Windows.Forms.Button()
        Me.cmdWarnings = New System.Windows.Forms.Button()
        Me.cmdCatOver = New System.Windows.Forms.Button()
        Me.cmdElOver = New System.Windows.Forms.Button()
        Me.cmdTypeMark = New System.Windows.Forms.Button()
        Me.cmdFamilies = New System.Windows.Forms.Button()
        Me.cmdViewsNoTemplate = New System.Windows.Forms.Button()
        Me.lblGroups = New System.Windows.Forms.Label()
        Me.pbGroups = New System.Windows.Forms.PictureBox()
        Me.pbWarnings = New System.Windows.Forms.PictureBox()
        Me.lblWarnings = New System.Windows.Forms.Label()
        Me.pbImports = New System.Windows.Forms.PictureBox()
        Me.lblImports = New System.Windows.Forms.Label()
        Me.pbViews = New System.Windows.Forms.PictureBox()
        Me.lblViews = New System.Windows.Forms.Label()
        Me.pbInplace = New System.Windows.Forms.PictureBox()
        Me.lblInplace = New System.Windows.Forms.Label()
        Me.pbRooms = New System.Windows.Forms.PictureBox()
        Me.lblRooms = New System.Windows.Forms.Label()
        Me.dgSummary = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pbModel = New System.Windows.Forms.PictureBox()
        Me.lblModel = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tabBars = New System.Windows.Forms.TabPage()
        Me.lblViewsNoTemplate = New System.Windows.Forms.Label()
        Me.pbViewsNoTemplate = New System.Windows.Forms.PictureBox()
        Me.pbFamilies = New System.Windows.Forms.PictureBox()
        Me.lblFamilies = New System.Windows.Forms.Label()
        Me.pbTypeMark = New System.Windows.Forms.PictureBox()
        Me.lblTypeMark = New System.Windows.Forms.Label()
        Me.pbElOver = New System.Windows.Forms.PictureBox()
        Me.lblElOver = New System.Windows.Forms.Label()
        Me.pbCatOver = New System.Windows.Forms.PictureBox()
        Me.lblCatOver = New System.Windows.Forms.Label()
        Me.tabData = New System.Windows.Forms.TabPage()
        CType(Me.pbGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbWarnings, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbImports, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbViews, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbInplace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbRooms, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbModel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.tabBars.SuspendLayout()
        CType(Me.pbViewsNoTemplate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbFamilies, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbTypeMark, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbElOver, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbCatOver, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabData.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdGroups
        '
        Me.cmdGroups.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.cmdGroups.Location = New System.Drawing.Point(360, 14)
        Me.cmdGroups.Name = "cmdGroups"
        Me.cmdGroups.Size = New System.Drawing.Size(75, 23)
        Me.cmdGroups.TabIndex = 4
        Me.cmdGroups.Text = "Cleanup"
        Me.ToolTip1.SetToolTip(Me.cmdGroups, "Run the Group Ungrouper command ")
        Me.cmdGroups.UseVisualStyleBackColor = True
        '
        'cmdImports
        '
        Me.cmdImports.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.cmdImports.Location = New System.Drawing.Point(360, 84)
        Me.cmdImports.Name = "cmdImports"
        Me.cmdImports.Size = New System.Drawing.Size(75, 23)
        Me.cmdImports.TabIndex = 11
        Me.cmdImports.Text = "Cleanup"
        Me.ToolTip1.SetToolTip(Me.cmdImports, "Run the Imports command to allow investigation of Imports")
        Me.cmdImports.UseVisualStyleBackColor = True
        '
        'cmdViews
        '
        Me.cmdViews.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.cmdViews.Location = New System.Drawing.Point(360, 120)
        Me.cmdViews.Name = "cmdViews"
        Me.cmdViews.Size = New System.Drawing.Size(75, 23)
        Me.cmdViews.TabIndex = 14
        Me.cmdViews.Text = "Cleanup"
        Me.ToolTip1.SetToolTip(Me.cmdViews, "Run the View Cleanup command. Use the ""Not on Sheets"" option")
        Me.cmdViews.UseVisualStyleBackColor = True
        '
        'cmdInplace
        '
        Me.cmdInplace.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.cmdInplace.Location = New System.Drawing.Point(360, 192)
        Me.cmdInplace.Name = "cmdInplace"
        Me.cmdInplace.Size = New System.Drawing.Size(75, 23)
        Me.cmdInplace.TabIndex = 17
        Me.cmdInplace.Text = "Isolate"
        Me.ToolTip1.SetToolTip(Me.cmdInplace, "Isolate in-place families in a 3D view")
        Me.cmdInplace.UseVisualStyleBackColor = True
        '
        'cmdRooms
        '
        Me.cmdRooms.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.cmdRooms.Location = New System.Drawing.Point(359, 227)
        Me.cmdRooms.Name = "cmdRooms"
        Me.cmdRooms.Size = New System.Drawing.Size(75, 23)
        Me.cmdRooms.TabIndex = 20
        Me.cmdRooms.Text = "Cleanup"
        Me.ToolTip1.SetToolTip(Me.cmdRooms, "List zero / small area rooms and allow for their deletion")
        Me.cmdRooms.UseVisualStyleBackColor = True
        '
        'cmdModel
        '
        Me.cmdModel.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.cmdModel.Location = New System.Drawing.Point(359, 263)
        Me.cmdModel.Name = "cmdModel"
        Me.cmdModel.Size = New System.Drawing.Size(75, 23)
        Me.cmdModel.TabIndex = 24
        Me.cmdModel.Text = "Isolate"
        Me.ToolTip1.SetToolTip(Me.cmdModel, "Isolate all model lines in a 3D view")
        Me.cmdModel.UseVisualStyleBackColor = True
        '
        'cmdWarnings
        '
        Me.cmdWarnings.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.cmdWarnings.Location = New System.Drawing.Point(360, 49)
        Me.cmdWarnings.Name = "cmdWarnings"
        Me.cmdWarnings.Size = New System.Drawing.Size(75, 23)
        Me.cmdWarnings.TabIndex = 27
        Me.cmdWarnings.Text = "List"
        Me.ToolTip1.SetToolTip(Me.cmdWarnings, "List warnings")
        Me.cmdWarnings.UseVisualStyleBackColor = True
        '
        'cmdCatOver
        '
        Me.cmdCatOver.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.cmdCatOver.Location = New System.Drawing.Point(360, 299)
        Me.cmdCatOver.Name = "cmdCatOver"
        Me.cmdCatOver.Size = New System.Drawing.Size(75, 23)
        Me.cmdCatOver.TabIndex = 28
        Me.cmdCatOver.Text = "Open"
        Me.ToolTip1.SetToolTip(Me.cmdCatOver, "Open Views with overrides applied to categories")
        Me.cmdCatOver.UseVisualStyleBackColor = True
        '
        'cmdElOver
        '
        Me.cmdElOver.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.cmdElOver.Location = New System.Drawing.Point(360, 334)
        Me.cmdElOver.Name = "cmdElOver"
        Me.cmdElOver.Size = New System.Drawing.Size(75, 23)
        Me.cmdElOver.TabIndex = 31
        Me.cmdElOver.Text = "Open"
        Me.ToolTip1.SetToolTip(Me.cmdElOver, "Open Views with elements that have applied overrides." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Consider using ""ZentaDex | Views |" &
        " Overridden elements""")
        Me.cmdElOver.UseVisualStyleBackColor = True
        '
        'cmdTypeMark
        '
        Me.cmdTypeMark.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.cmdTypeMark.Location = New System.Drawing.Point(360, 368)
        Me.cmdTypeMark.Name = "cmdTypeMark"
        Me.cmdTypeMark.Size = New System.Drawing.Size(75, 23)
        Me.cmdTypeMark.TabIndex = 34
        Me.cmdTypeMark.Text = "Update"
        Me.ToolTip1.SetToolTip(Me.cmdTypeMark, "Show Types without Type Mark values set")
        Me.cmdTypeMark.UseVisualStyleBackColor = True
        '
        'cmdFamilies
        '
        Me.cmdFamilies.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.cmdFamilies.Location = New System.Drawing.Point(360, 402)
        Me.cmdFamilies.Name = "cmdFamilies"
        Me.cmdFamilies.Size = New System.Drawing.Size(75, 23)
        Me.cmdFamilies.TabIndex = 37
        Me.cmdFamilies.Text = "Open"
        Me.ToolTip1.SetToolTip(Me.cmdFamilies, "Open the folder of exported families")
        Me.cmdFamilies.UseVisualStyleBackColor = True
        '
        'cmdViewsNoTemplate
        '
        Me.cmdViewsNoTemplate.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.cmdViewsNoTemplate.Location = New System.Drawing.Point(360, 156)
        Me.cmdViewsNoTemplate.Name = "cmdViewsNoTemplate"
        Me.cmdViewsNoTemplate.Size = New System.Drawing.Size(75, 23)
        Me.cmdViewsNoTemplate.TabIndex = 40
        Me.cmdViewsNoTemplate.Text = "Cleanup"
        Me.ToolTip1.SetToolTip(Me.cmdViewsNoTemplate, "Run the View Cleanup command. Use the ""Not on Sheets"" option")
        Me.cmdViewsNoTemplate.UseVisualStyleBackColor = True
        '
        'lblGroups
        '
        Me.lblGroups.AutoSize = True
        Me.lblGroups.Location = New System.Drawing.Point(6, 14)
        Me.lblGroups.Name = "lblGroups"
        Me.lblGroups.Size = New System.Drawing.Size(41, 13)
        Me.lblGroups.TabIndex = 5
        Me.lblGroups.Text = "Groups"
        '
        'pbGroups
        '
        Me.pbGroups.BackgroundImage = My.Resources.Resources.infoIcon
        Me.pbGroups.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.pbGroups.Location = New System.Drawing.Point(330, 14)
        Me.pbGroups.Name = "pbGroups"
        Me.pbGroups.Size = New System.Drawing.Size(24, 23)
        Me.pbGroups.TabIndex = 7
        Me.pbGroups.TabStop = False
        '
        'pbWarnings
        '
        Me.pbWarnings.BackgroundImage = My.Resources.Resources.infoIcon
        Me.pbWarnings.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.pbWarnings.Location = New System.Drawing.Point(330, 49)
        Me.pbWarnings.Name = "pbWarnings"
        Me.pbWarnings.Size = New System.Drawing.Size(24, 23)
        Me.pbWarnings.TabIndex = 10
        Me.pbWarnings.TabStop = False
        '
        'lblWarnings
        '
        Me.lblWarnings.AutoSize = True
        Me.lblWarnings.Location = New System.Drawing.Point(6, 49)
        Me.lblWarnings.Name = "lblWarnings"
        Me.lblWarnings.Size = New System.Drawing.Size(52, 13)
        Me.lblWarnings.TabIndex = 9
        Me.lblWarnings.Text = "Warnings"
        '
        'pbImports
        '
        Me.pbImports.BackgroundImage = My.Resources.Resources.infoIcon
        Me.pbImports.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.pbImports.Location = New System.Drawing.Point(330, 84)
        Me.pbImports.Name = "pbImports"
        Me.pbImports.Size = New System.Drawing.Size(24, 23)
        Me.pbImports.TabIndex = 13
        Me.pbImports.TabStop = False
        '
        'lblImports
        '
        Me.lblImports.AutoSize = True
        Me.lblImports.Location = New System.Drawing.Point(6, 84)
        Me.lblImports.Name = "lblImports"
        Me.lblImports.Size = New System.Drawing.Size(41, 13)
        Me.lblImports.TabIndex = 12
        Me.lblImports.Text = "Imports"
        '
        'pbViews
        '
        Me.pbViews.BackgroundImage = My.Resources.Resources.infoIcon
        Me.pbViews.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.pbViews.Location = New System.Drawing.Point(330, 120)
        Me.pbViews.Name = "pbViews"
        Me.pbViews.Size = New System.Drawing.Size(24, 23)
        Me.pbViews.TabIndex = 16
        Me.pbViews.TabStop = False
        '
        'lblViews
        '
        Me.lblViews.AutoSize = True
        Me.lblViews.Location = New System.Drawing.Point(6, 120)
        Me.lblViews.Name = "lblViews"
        Me.lblViews.Size = New System.Drawing.Size(35, 13)
        Me.lblViews.TabIndex = 15
        Me.lblViews.Text = "Views"
        '
        'pbInplace
        '
        Me.pbInplace.BackgroundImage = My.Resources.Resources.infoIcon
        Me.pbInplace.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.pbInplace.Location = New System.Drawing.Point(330, 192)
        Me.pbInplace.Name = "pbInplace"
        Me.pbInplace.Size = New System.Drawing.Size(24, 23)
        Me.pbInplace.TabIndex = 19
        Me.pbInplace.TabStop = False
        '
        'lblInplace
        '
        Me.lblInplace.AutoSize = True
        Me.lblInplace.Location = New System.Drawing.Point(6, 192)
        Me.lblInplace.Name = "lblInplace"
        Me.lblInplace.Size = New System.Drawing.Size(42, 13)
        Me.lblInplace.TabIndex = 18
        Me.lblInplace.Text = "Inplace"
        '
        'pbRooms
        '
        Me.pbRooms.BackgroundImage = My.Resources.Resources.infoIcon
        Me.pbRooms.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.pbRooms.Location = New System.Drawing.Point(329, 227)
        Me.pbRooms.Name = "pbRooms"
        Me.pbRooms.Size = New System.Drawing.Size(24, 23)
        Me.pbRooms.TabIndex = 22
        Me.pbRooms.TabStop = False
        '
        'lblRooms
        '
        Me.lblRooms.AutoSize = True
        Me.lblRooms.Location = New System.Drawing.Point(5, 227)
        Me.lblRooms.Name = "lblRooms"
        Me.lblRooms.Size = New System.Drawing.Size(40, 13)
        Me.lblRooms.TabIndex = 21
        Me.lblRooms.Text = "Rooms"
        '
        'dgSummary
        '
        Me.dgSummary.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgSummary.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column3, Me.Column4})
        Me.dgSummary.Location = New System.Drawing.Point(7, 8)
        Me.dgSummary.Name = "dgSummary"
        Me.dgSummary.RowHeadersVisible = False
        Me.dgSummary.Size = New System.Drawing.Size(437, 422)
        Me.dgSummary.TabIndex = 23
        '
        'Column1
        '
        Me.Column1.HeaderText = "Category"
        Me.Column1.Name = "Column1"
        Me.Column1.ToolTipText = "The category of items being investigated"
        Me.Column1.Width = 75
        '
        'Column2
        '
        Me.Column2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Column2.HeaderText = "Total Items"
        Me.Column2.Name = "Column2"
        Me.Column2.ToolTipText = "The total number of items being considered"
        '
        'Column3
        '
        Me.Column3.HeaderText = "Issue Items"
        Me.Column3.Name = "Column3"
        Me.Column3.ToolTipText = "The number of items that are considered an issue"
        Me.Column3.Width = 75
        '
        'Column4
        '
        Me.Column4.HeaderText = "Colour"
        Me.Column4.Name = "Column4"
        Me.Column4.Visible = False
        Me.Column4.Width = 50
        '
        'pbModel
        '
        Me.pbModel.BackgroundImage = My.Resources.Resources.infoIcon
        Me.pbModel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.pbModel.Location = New System.Drawing.Point(329, 263)
        Me.pbModel.Name = "pbModel"
        Me.pbModel.Size = New System.Drawing.Size(24, 23)
        Me.pbModel.TabIndex = 26
        Me.pbModel.TabStop = False
        '
        'lblModel
        '
        Me.lblModel.AutoSize = True
        Me.lblModel.Location = New System.Drawing.Point(5, 263)
        Me.lblModel.Name = "lblModel"
        Me.lblModel.Size = New System.Drawing.Size(64, 13)
        Me.lblModel.TabIndex = 25
        Me.lblModel.Text = "Model Lines"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tabBars)
        Me.TabControl1.Controls.Add(Me.tabData)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(458, 462)
        Me.TabControl1.TabIndex = 27
        '
        'tabBars
        '
        Me.tabBars.Controls.Add(Me.cmdViewsNoTemplate)
        Me.tabBars.Controls.Add(Me.lblViewsNoTemplate)
        Me.tabBars.Controls.Add(Me.pbViewsNoTemplate)
        Me.tabBars.Controls.Add(Me.pbFamilies)
        Me.tabBars.Controls.Add(Me.lblFamilies)
        Me.tabBars.Controls.Add(Me.cmdFamilies)
        Me.tabBars.Controls.Add(Me.pbTypeMark)
        Me.tabBars.Controls.Add(Me.lblTypeMark)
        Me.tabBars.Controls.Add(Me.cmdTypeMark)
        Me.tabBars.Controls.Add(Me.pbElOver)
        Me.tabBars.Controls.Add(Me.lblElOver)
        Me.tabBars.Controls.Add(Me.cmdElOver)
        Me.tabBars.Controls.Add(Me.pbCatOver)
        Me.tabBars.Controls.Add(Me.lblCatOver)
        Me.tabBars.Controls.Add(Me.cmdCatOver)
        Me.tabBars.Controls.Add(Me.cmdWarnings)
        Me.tabBars.Controls.Add(Me.lblGroups)
        Me.tabBars.Controls.Add(Me.pbModel)
        Me.tabBars.Controls.Add(Me.cmdGroups)
        Me.tabBars.Controls.Add(Me.lblModel)
        Me.tabBars.Controls.Add(Me.pbGroups)
        Me.tabBars.Controls.Add(Me.cmdModel)
        Me.tabBars.Controls.Add(Me.lblWarnings)
        Me.tabBars.Controls.Add(Me.pbWarnings)
        Me.tabBars.Controls.Add(Me.pbRooms)
        Me.tabBars.Controls.Add(Me.cmdImports)
        Me.tabBars.Controls.Add(Me.lblRooms)
        Me.tabBars.Controls.Add(Me.lblImports)
        Me.tabBars.Controls.Add(Me.cmdRooms)
        Me.tabBars.Controls.Add(Me.pbImports)
        Me.tabBars.Controls.Add(Me.pbInplace)
        Me.tabBars.Controls.Add(Me.cmdViews)
        Me.tabBars.Controls.Add(Me.lblInplace)
        Me.tabBars.Controls.Add(Me.lblViews)
        Me.tabBars.Controls.Add(Me.cmdInplace)
        Me.tabBars.Controls.Add(Me.pbViews)
        Me.tabBars.Location = New System.Drawing.Point(4, 22)
        Me.tabBars.Name = "tabBars"
        Me.tabBars.Padding = New System.Windows.Forms.Padding(3)
        Me.tabBars.Size = New System.Drawing.Size(450, 436)
        Me.tabBars.TabIndex = 0
        Me.tabBars.Text = "Bars"
        Me.tabBars.UseVisualStyleBackColor = True
        '
        'lblViewsNoTemplate
        '
        Me.lblViewsNoTemplate.AutoSize = True
        Me.lblViewsNoTemplate.Location = New System.Drawing.Point(6, 156)
        Me.lblViewsNoTemplate.Name = "lblViewsNoTemplate"
        Me.lblViewsNoTemplate.Size = New System.Drawing.Size(99, 13)
        Me.lblViewsNoTemplate.TabIndex = 41
        Me.lblViewsNoTemplate.Text = "Views No Template"
        '
        'pbViewsNoTemplate
        '
        Me.pbViewsNoTemplate.BackgroundImage = My.Resources.Resources.infoIcon
        Me.pbViewsNoTemplate.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.pbViewsNoTemplate.Location = New System.Drawing.Point(330, 156)
        Me.pbViewsNoTemplate.Name = "pbViewsNoTemplate"
        Me.pbViewsNoTemplate.Size = New System.Drawing.Size(24, 23)
        Me.pbViewsNoTemplate.TabIndex = 42
        Me.pbViewsNoTemplate.TabStop = False
        '
        'pbFamilies
        '
        Me.pbFamilies.BackgroundImage = My.Resources.Resources.infoIcon
        Me.pbFamilies.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.pbFamilies.Location = New System.Drawing.Point(330, 402)
        Me.pbFamilies.Name = "pbFamilies"
        Me.pbFamilies.Size = New System.Drawing.Size(24, 23)
        Me.pbFamilies.TabIndex = 39
        Me.pbFamilies.TabStop = False
        '
        'lblFamilies
        '
        Me.lblFamilies.AutoSize = True
        Me.lblFamilies.Location = New System.Drawing.Point(6, 402)
        Me.lblFamilies.Name = "lblFamilies"
        Me.lblFamilies.Size = New System.Drawing.Size(44, 13)
        Me.lblFamilies.TabIndex = 38
        Me.lblFamilies.Text = "Families"
        '
        'pbTypeMark
        '
        Me.pbTypeMark.BackgroundImage = My.Resources.Resources.infoIcon
        Me.pbTypeMark.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.pbTypeMark.Location = New System.Drawing.Point(330, 368)
        Me.pbTypeMark.Name = "pbTypeMark"
        Me.pbTypeMark.Size = New System.Drawing.Size(24, 23)
        Me.pbTypeMark.TabIndex = 36
        Me.pbTypeMark.TabStop = False
        '
        'lblTypeMark
        '
        Me.lblTypeMark.AutoSize = True
        Me.lblTypeMark.Location = New System.Drawing.Point(6, 368)
        Me.lblTypeMark.Name = "lblTypeMark"
        Me.lblTypeMark.Size = New System.Drawing.Size(63, 13)
        Me.lblTypeMark.TabIndex = 35
        Me.lblTypeMark.Text = "Type Marks"
        '
        'pbElOver
        '
        Me.pbElOver.BackgroundImage = My.Resources.Resources.infoIcon
        Me.pbElOver.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.pbElOver.Location = New System.Drawing.Point(330, 334)
        Me.pbElOver.Name = "pbElOver"
        Me.pbElOver.Size = New System.Drawing.Size(24, 23)
        Me.pbElOver.TabIndex = 33
        Me.pbElOver.TabStop = False
        '
        'lblElOver
        '
        Me.lblElOver.AutoSize = True
        Me.lblElOver.Location = New System.Drawing.Point(6, 334)
        Me.lblElOver.Name = "lblElOver"
        Me.lblElOver.Size = New System.Drawing.Size(88, 13)
        Me.lblElOver.TabIndex = 32
        Me.lblElOver.Text = "Element Override"
        '
        'pbCatOver
        '
        Me.pbCatOver.BackgroundImage = My.Resources.Resources.infoIcon
        Me.pbCatOver.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.pbCatOver.Location = New System.Drawing.Point(330, 299)
        Me.pbCatOver.Name = "pbCatOver"
        Me.pbCatOver.Size = New System.Drawing.Size(24, 23)
        Me.pbCatOver.TabIndex = 30
        Me.pbCatOver.TabStop = False
        '
        'lblCatOver
        '
        Me.lblCatOver.AutoSize = True
        Me.lblCatOver.Location = New System.Drawing.Point(6, 299)
        Me.lblCatOver.Name = "lblCatOver"
        Me.lblCatOver.Size = New System.Drawing.Size(92, 13)
        Me.lblCatOver.TabIndex = 29
        Me.lblCatOver.Text = "Category Override"
        '
        'tabData
        '
        Me.tabData.Controls.Add(Me.dgSummary)
        Me.tabData.Location = New System.Drawing.Point(4, 22)
        Me.tabData.Name = "tabData"
        Me.tabData.Padding = New System.Windows.Forms.Padding(3)
        Me.tabData.Size = New System.Drawing.Size(450, 436)
        Me.tabData.TabIndex = 1
        Me.tabData.Text = "Data"
        Me.tabData.UseVisualStyleBackColor = True
        '
        'healthCheckForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoScrollMargin = New System.Drawing.Size(10, 0)
        Me.ClientSize = New System.Drawing.Size(482, 486)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "HEALTH CHECK")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "healthCheckForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Project Health Check"
        CType(Me.pbGroups, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbWarnings, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbImports, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbViews, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbInplace, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbRooms, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbModel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.tabBars.ResumeLayout(False)
        Me.tabBars.PerformLayout()
        CType(Me.pbViewsNoTemplate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbFamilies, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbTypeMark, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbElOver, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbCatOver, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabData.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents cmdGroups As Button
    Friend WithEvents lblGroups As Label
    Friend WithEvents pbGroups As PictureBox
    Friend WithEvents pbWarnings As PictureBox
    Friend WithEvents lblWarnings As Label
    Friend WithEvents pbImports As PictureBox
    Friend WithEvents lblImports As Label
    Friend WithEvents cmdImports As Button
    Friend WithEvents pbViews As PictureBox
    Friend WithEvents lblViews As Label
    Friend WithEvents cmdViews As Button
    Friend WithEvents pbInplace As PictureBox
    Friend WithEvents lblInplace As Label
    Friend WithEvents cmdInplace As Button
    Friend WithEvents pbRooms As PictureBox
    Friend WithEvents lblRooms As Label
    Friend WithEvents cmdRooms As Button
    Friend WithEvents dgSummary As DataGridView
    Friend WithEvents pbModel As PictureBox
    Friend WithEvents lblModel As Label
    Friend WithEvents cmdModel As Button
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents tabBars As TabPage
    Friend WithEvents tabData As TabPage
    Friend WithEvents cmdWarnings As Button
    Friend WithEvents Column1 As DataGridViewTextBoxColumn
    Friend WithEvents Column2 As DataGridViewTextBoxColumn
    Friend WithEvents Column3 As DataGridViewTextBoxColumn
    Friend WithEvents Column4 As DataGridViewTextBoxColumn
    Friend WithEvents pbElOver As PictureBox
    Friend WithEvents lblElOver As Label
    Friend WithEvents cmdElOver As Button
    Friend WithEvents pbCatOver As PictureBox
    Friend WithEvents lblCatOver As Label
    Friend WithEvents cmdCatOver As Button
    Friend WithEvents pbTypeMark As PictureBox
    Friend WithEvents lblTypeMark As Label
    Friend WithEvents cmdTypeMark As Button
    Friend WithEvents pbFamilies As PictureBox
    Friend WithEvents lblFamilies As Label
    Friend WithEvents cmdFamilies As Button
    Friend WithEvents cmdViewsNoTemplate As Button
    Friend WithEvents lblViewsNoTemplate As Label
    Friend WithEvents pbViewsNoTemplate As PictureBox
End Class
