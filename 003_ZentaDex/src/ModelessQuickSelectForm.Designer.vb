<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class modelessQuickSelectForm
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
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbIsolate = New System.Windows.Forms.CheckBox()
        Me.cbViewSpecific = New System.Windows.Forms.CheckBox()
        Me.cbSaveSet = New System.Windows.Forms.CheckBox()
        Me.cmdRefresh = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.comboGroup = New System.Windows.Forms.ComboBox()
        Me.tbSetName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdSelect = New System.Windows.Forms.Button()
        Me.rbOR = New System.Windows.Forms.RadioButton()
        Me.rbAnd = New System.Windows.Forms.RadioButton()
        Me.tv = New BrightIdeasSoftware.TreeListView()
        Me.ColItem = New BrightIdeasSoftware.OLVColumn()
        Me.ColCount = New BrightIdeasSoftware.OLVColumn()
        Me.CMS = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CMSUncheckAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.CMSCollapseAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.CMSExpandAll = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.tv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CMS.SuspendLayout()
        Me.SuspendLayout()
        '
        'cbIsolate
        '
        Me.cbIsolate.AutoSize = True
        Me.cbIsolate.Checked = True
        Me.cbIsolate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbIsolate.Location = New System.Drawing.Point(21, 81)
        Me.cbIsolate.Name = "cbIsolate"
        Me.cbIsolate.Size = New System.Drawing.Size(49, 17)
        Me.cbIsolate.TabIndex = 20
        Me.cbIsolate.Text = "View"
        Me.ToolTip1.SetToolTip(Me.cbIsolate, "View the elements")
        Me.cbIsolate.UseVisualStyleBackColor = True
        '
        'cbViewSpecific
        '
        Me.cbViewSpecific.AutoSize = True
        Me.cbViewSpecific.Location = New System.Drawing.Point(140, 44)
        Me.cbViewSpecific.Name = "cbViewSpecific"
        Me.cbViewSpecific.Size = New System.Drawing.Size(101, 17)
        Me.cbViewSpecific.TabIndex = 19
        Me.cbViewSpecific.Text = "Find in this view"
        Me.ToolTip1.SetToolTip(Me.cbViewSpecific, "Only check for items in this view")
        Me.cbViewSpecific.UseVisualStyleBackColor = True
        '
        'cbSaveSet
        '
        Me.cbSaveSet.AutoSize = True
        Me.cbSaveSet.Checked = True
        Me.cbSaveSet.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSaveSet.Location = New System.Drawing.Point(140, 81)
        Me.cbSaveSet.Name = "cbSaveSet"
        Me.cbSaveSet.Size = New System.Drawing.Size(98, 17)
        Me.cbSaveSet.TabIndex = 17
        Me.cbSaveSet.Text = "Save Selection"
        Me.ToolTip1.SetToolTip(Me.cbSaveSet, "Save the selection set as ""TempAR""")
        Me.cbSaveSet.UseVisualStyleBackColor = True
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Location = New System.Drawing.Point(197, 109)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(75, 23)
        Me.cmdRefresh.TabIndex = 22
        Me.cmdRefresh.Text = "Refresh"
        Me.ToolTip1.SetToolTip(Me.cmdRefresh, "Rescan project")
        Me.cmdRefresh.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'comboGroup
        '
        Me.comboGroup.FormattingEnabled = True
        Me.comboGroup.Items.AddRange(New Object() {"Category", "CategoryExt", "Level", "Phase", "Workset", "Room", "Space", "Zone"})
        Me.comboGroup.Location = New System.Drawing.Point(21, 111)
        Me.comboGroup.Name = "comboGroup"
        Me.comboGroup.Size = New System.Drawing.Size(170, 21)
        Me.comboGroup.TabIndex = 21
        '
        'tbSetName
        '
        Me.tbSetName.Location = New System.Drawing.Point(23, 44)
        Me.tbSetName.Name = "tbSetName"
        Me.tbSetName.Size = New System.Drawing.Size(78, 20)
        Me.tbSetName.TabIndex = 18
        Me.tbSetName.Text = "TempAR"
        Me.tbSetName.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(20, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(81, 13)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "Selection Mode"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(105, 361)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 15
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdSelect
        '
        Me.cmdSelect.Location = New System.Drawing.Point(195, 361)
        Me.cmdSelect.Name = "cmdSelect"
        Me.cmdSelect.Size = New System.Drawing.Size(75, 23)
        Me.cmdSelect.TabIndex = 14
        Me.cmdSelect.Text = "Select"
        Me.cmdSelect.UseVisualStyleBackColor = True
        '
        'rbOR
        '
        Me.rbOR.AutoSize = True
        Me.rbOR.Location = New System.Drawing.Point(197, 16)
        Me.rbOR.Name = "rbOR"
        Me.rbOR.Size = New System.Drawing.Size(41, 17)
        Me.rbOR.TabIndex = 13
        Me.rbOR.TabStop = True
        Me.rbOR.Text = "OR"
        Me.rbOR.UseVisualStyleBackColor = True
        '
        'rbAnd
        '
        Me.rbAnd.AutoSize = True
        Me.rbAnd.Checked = True
        Me.rbAnd.Location = New System.Drawing.Point(140, 16)
        Me.rbAnd.Name = "rbAnd"
        Me.rbAnd.Size = New System.Drawing.Size(48, 17)
        Me.rbAnd.TabIndex = 12
        Me.rbAnd.TabStop = True
        Me.rbAnd.Text = "AND"
        Me.rbAnd.UseVisualStyleBackColor = True
        '
        'tv
        '
        Me.tv.AllColumns.Add(Me.ColItem)
        Me.tv.AllColumns.Add(Me.ColCount)
        Me.tv.AllowDrop = True
        Me.tv.CellEditUseWholeCell = False
        Me.tv.CheckBoxes = True
        Me.tv.CheckedAspectName = "isChecked"
        Me.tv.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColItem, Me.ColCount})
        Me.tv.ContextMenuStrip = Me.CMS
        Me.tv.Cursor = System.Windows.Forms.Cursors.Default
        Me.tv.HideSelection = False
        Me.tv.Location = New System.Drawing.Point(21, 143)
        Me.tv.Name = "tv"
        Me.tv.ShowGroups = False
        Me.tv.ShowImagesOnSubItems = True
        Me.tv.Size = New System.Drawing.Size(249, 212)
        Me.tv.TabIndex = 11
        Me.tv.TriStateCheckBoxes = True
        Me.tv.UseCompatibleStateImageBehavior = False
        Me.tv.View = System.Windows.Forms.View.Details
        Me.tv.VirtualMode = True
        '
        'ColItem
        '
        Me.ColItem.AspectName = "Item"
        Me.ColItem.FillsFreeSpace = True
        Me.ColItem.Text = "Item"
        Me.ColItem.Width = 100
        '
        'ColCount
        '
        Me.ColCount.AspectName = "Count"
        Me.ColCount.Text = "Count"
        '
        'CMS
        '
        Me.CMS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CMSUncheckAll, Me.CMSCollapseAll, Me.CMSExpandAll})
        Me.CMS.Name = "CMS"
        Me.CMS.Size = New System.Drawing.Size(181, 92)
        '
        'CMSUncheckAll
        '
        Me.CMSUncheckAll.Name = "CMSUncheckAll"
        Me.CMSUncheckAll.Size = New System.Drawing.Size(180, 22)
        Me.CMSUncheckAll.Text = "Uncheck All"
        '
        'CMSCollapseAll
        '
        Me.CMSCollapseAll.Name = "CMSCollapseAll"
        Me.CMSCollapseAll.Size = New System.Drawing.Size(180, 22)
        Me.CMSCollapseAll.Text = "Collapse All"
        '
        'CMSExpandAll
        '
        Me.CMSExpandAll.Name = "CMSExpandAll"
        Me.CMSExpandAll.Size = New System.Drawing.Size(180, 22)
        Me.CMSExpandAll.Text = "Expand All"
        '
        'modelessQuickSelectForm
        '
        Me.AcceptButton = Me.cmdSelect
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(298, 395)
        Me.Controls.Add(Me.cmdRefresh)
        Me.Controls.Add(Me.comboGroup)
        Me.Controls.Add(Me.cbIsolate)
        Me.Controls.Add(Me.cbViewSpecific)
        Me.Controls.Add(Me.tbSetName)
        Me.Controls.Add(Me.cbSaveSet)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSelect)
        Me.Controls.Add(Me.rbOR)
        Me.Controls.Add(Me.rbAnd)
        Me.Controls.Add(Me.tv)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "QUICK SELECT")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "modelessQuickSelectForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "ZentaDex - QuickSelect"
        CType(Me.tv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CMS.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents comboGroup As System.Windows.Forms.ComboBox
    Friend WithEvents cbIsolate As System.Windows.Forms.CheckBox
    Friend WithEvents cbViewSpecific As System.Windows.Forms.CheckBox
    Friend WithEvents tbSetName As System.Windows.Forms.TextBox
    Friend WithEvents cbSaveSet As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdSelect As System.Windows.Forms.Button
    Friend WithEvents rbOR As System.Windows.Forms.RadioButton
    Friend WithEvents rbAnd As System.Windows.Forms.RadioButton
    Friend WithEvents tv As BrightIdeasSoftware.TreeListView
    Friend WithEvents CMS As ContextMenuStrip
    Friend WithEvents CMSUncheckAll As ToolStripMenuItem
    Friend WithEvents CMSCollapseAll As ToolStripMenuItem
    Friend WithEvents CMSExpandAll As ToolStripMenuItem
    Friend WithEvents cmdRefresh As Button
    Friend WithEvents ColItem As BrightIdeasSoftware.OLVColumn
    Friend WithEvents ColCount As BrightIdeasSoftware.OLVColumn
End Class
