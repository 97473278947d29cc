<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class desOptsForm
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(desOptsForm))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.dgOverrides = New System.Windows.Forms.DataGridView()
        Me.DesOptCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColorCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.WeightCol = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.PatternCol = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.cms = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdRegen = New System.Windows.Forms.Button()
        Me.cbIgnorePrimary = New System.Windows.Forms.CheckBox()
        Me.cbHideMain = New System.Windows.Forms.CheckBox()
        Me.dgViews = New System.Windows.Forms.DataGridView()
        Me.cmsViews = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsViewOverride = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsViewDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsViewRemoveOverride = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsViewExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdListall = New System.Windows.Forms.Button()
        Me.cmdOverCurrent = New System.Windows.Forms.Button()
        Me.cmdOverSelected = New System.Windows.Forms.Button()
        Me.cmdDelCurrent = New System.Windows.Forms.Button()
        Me.cmdDelSelected = New System.Windows.Forms.Button()
        Me.cmdCurrRemOverride = New System.Windows.Forms.Button()
        Me.cmdSelRemOverride = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        CType(Me.dgOverrides, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cms.SuspendLayout()
        CType(Me.dgViews, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsViews.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgOverrides
        '
        Me.dgOverrides.AllowUserToAddRows = False
        Me.dgOverrides.AllowUserToDeleteRows = False
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgOverrides.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dgOverrides.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgOverrides.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DesOptCol, Me.ColorCol, Me.WeightCol, Me.PatternCol})
        Me.dgOverrides.ContextMenuStrip = Me.cms
        Me.dgOverrides.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.dgOverrides.Location = New System.Drawing.Point(12, 51)
        Me.dgOverrides.Name = "dgOverrides"
        Me.dgOverrides.RowHeadersVisible = False
        Me.dgOverrides.ShowCellErrors = False
        Me.dgOverrides.ShowEditingIcon = False
        Me.dgOverrides.ShowRowErrors = False
        Me.dgOverrides.Size = New System.Drawing.Size(650, 188)
        Me.dgOverrides.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.dgOverrides, "Override design options with these settings")
        '
        'DesOptCol
        '
        Me.DesOptCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DesOptCol.HeaderText = "Design Option"
        Me.DesOptCol.Name = "DesOptCol"
        Me.DesOptCol.ReadOnly = True
        '
        'ColorCol
        '
        Me.ColorCol.HeaderText = "Color"
        Me.ColorCol.MinimumWidth = 75
        Me.ColorCol.Name = "ColorCol"
        Me.ColorCol.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ColorCol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ColorCol.Width = 75
        '
        'WeightCol
        '
        Me.WeightCol.HeaderText = "Weight"
        Me.WeightCol.Items.AddRange(New Object() {"<By Object Style>", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16"})
        Me.WeightCol.MinimumWidth = 75
        Me.WeightCol.Name = "WeightCol"
        Me.WeightCol.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.WeightCol.Width = 75
        '
        'PatternCol
        '
        Me.PatternCol.HeaderText = "Pattern"
        Me.PatternCol.MinimumWidth = 150
        Me.PatternCol.Name = "PatternCol"
        Me.PatternCol.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PatternCol.Width = 150
        '
        'cms
        '
        Me.cms.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsExport, Me.cmsImport})
        Me.cms.Name = "cms"
        Me.cms.Size = New System.Drawing.Size(169, 48)
        '
        'cmsExport
        '
        Me.cmsExport.Name = "cmsExport"
        Me.cmsExport.Size = New System.Drawing.Size(168, 22)
        Me.cmsExport.Text = "Export to Excel"
        '
        'cmsImport
        '
        Me.cmsImport.Name = "cmsImport"
        Me.cmsImport.Size = New System.Drawing.Size(168, 22)
        Me.cmsImport.Text = "Import from Excel"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(509, 149)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(198, 23)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel the Command")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdRegen
        '
        Me.cmdRegen.Location = New System.Drawing.Point(487, 15)
        Me.cmdRegen.Name = "cmdRegen"
        Me.cmdRegen.Size = New System.Drawing.Size(175, 23)
        Me.cmdRegen.TabIndex = 8
        Me.cmdRegen.Text = "Regenerate Overrides"
        Me.ToolTip1.SetToolTip(Me.cmdRegen, "Regenerate the Design Option overrides to default settings for this project")
        Me.cmdRegen.UseVisualStyleBackColor = True
        '
        'cbIgnorePrimary
        '
        Me.cbIgnorePrimary.AutoSize = True
        Me.cbIgnorePrimary.Location = New System.Drawing.Point(19, 69)
        Me.cbIgnorePrimary.Name = "cbIgnorePrimary"
        Me.cbIgnorePrimary.Size = New System.Drawing.Size(176, 17)
        Me.cbIgnorePrimary.TabIndex = 9
        Me.cbIgnorePrimary.Text = "Exclude Primary Design Options"
        Me.ToolTip1.SetToolTip(Me.cbIgnorePrimary, "Exclude primary Design Options from processing" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Since these are the most used Design Options," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "it " &
        "is clearer to exclude these from the view listing" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "process.")
        Me.cbIgnorePrimary.UseVisualStyleBackColor = True
        '
        'cbHideMain
        '
        Me.cbHideMain.AutoSize = True
        Me.cbHideMain.Location = New System.Drawing.Point(16, 15)
        Me.cbHideMain.Name = "cbHideMain"
        Me.cbHideMain.Size = New System.Drawing.Size(152, 17)
        Me.cbHideMain.TabIndex = 11
        Me.cbHideMain.Text = "Hide Main Model Elements"
        Me.ToolTip1.SetToolTip(Me.cbHideMain, "Hide all the Main Model Elements in processed views")
        Me.cbHideMain.UseVisualStyleBackColor = True
        '
        'dgViews
        '
        Me.dgViews.AllowUserToAddRows = False
        Me.dgViews.AllowUserToDeleteRows = False
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgViews.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle2
        Me.dgViews.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgViews.ContextMenuStrip = Me.cmsViews
        Me.dgViews.Location = New System.Drawing.Point(15, 49)
        Me.dgViews.Name = "dgViews"
        Me.dgViews.ReadOnly = True
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgViews.RowsDefaultCellStyle = DataGridViewCellStyle3
        Me.dgViews.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgViews.ShowEditingIcon = False
        Me.dgViews.Size = New System.Drawing.Size(650, 191)
        Me.dgViews.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.dgViews, "Double click an item to activate the view and select" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "the design option items.")
        '
        'cmsViews
        '
        Me.cmsViews.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsViewOverride, Me.cmsViewDelete, Me.cmsViewRemoveOverride, Me.cmsViewExport})
        Me.cmsViews.Name = "cms"
        Me.cmsViews.Size = New System.Drawing.Size(213, 92)
        '
        'cmsViewOverride
        '
        Me.cmsViewOverride.Name = "cmsViewOverride"
        Me.cmsViewOverride.Size = New System.Drawing.Size(212, 22)
        Me.cmsViewOverride.Text = "Override graphics in views"
        Me.cmsViewOverride.ToolTipText = "Override the graphics for the selected views"
        '
        'cmsViewDelete
        '
        Me.cmsViewDelete.Name = "cmsViewDelete"
        Me.cmsViewDelete.Size = New System.Drawing.Size(212, 22)
        Me.cmsViewDelete.Text = "Delete Views"
        Me.cmsViewDelete.ToolTipText = "Delete the selected views"
        '
        'cmsViewRemoveOverride
        '
        Me.cmsViewRemoveOverride.Name = "cmsViewRemoveOverride"
        Me.cmsViewRemoveOverride.Size = New System.Drawing.Size(212, 22)
        Me.cmsViewRemoveOverride.Text = "Clear Overrides for Views"
        Me.cmsViewRemoveOverride.ToolTipText = "Remove overrides for selected views"
        '
        'cmsViewExport
        '
        Me.cmsViewExport.Name = "cmsViewExport"
        Me.cmsViewExport.Size = New System.Drawing.Size(212, 22)
        Me.cmsViewExport.Text = "Export to Excel"
        Me.cmsViewExport.ToolTipText = "Export all information to Excel"
        '
        'cmdListall
        '
        Me.cmdListall.Location = New System.Drawing.Point(19, 34)
        Me.cmdListall.Name = "cmdListall"
        Me.cmdListall.Size = New System.Drawing.Size(112, 23)
        Me.cmdListall.TabIndex = 14
        Me.cmdListall.Text = "List Views"
        Me.ToolTip1.SetToolTip(Me.cmdListall, "List views affected by design options" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "If a view uses a desing option b" &
        "ut does not display " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "anyof the design option items, the view will not be" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "included in this list.")
        Me.cmdListall.UseVisualStyleBackColor = True
        '
        'cmdOverCurrent
        '
        Me.cmdOverCurrent.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdOverCurrent.Location = New System.Drawing.Point(509, 15)
        Me.cmdOverCurrent.Name = "cmdOverCurrent"
        Me.cmdOverCurrent.Size = New System.Drawing.Size(198, 23)
        Me.cmdOverCurrent.TabIndex = 15
        Me.cmdOverCurrent.Text = "Override Current View"
        Me.ToolTip1.SetToolTip(Me.cmdOverCurrent, "List the design options used in all views")
        Me.cmdOverCurrent.UseVisualStyleBackColor = False
        '
        'cmdOverSelected
        '
        Me.cmdOverSelected.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdOverSelected.Location = New System.Drawing.Point(509, 79)
        Me.cmdOverSelected.Name = "cmdOverSelected"
        Me.cmdOverSelected.Size = New System.Drawing.Size(198, 23)
        Me.cmdOverSelected.TabIndex = 16
        Me.cmdOverSelected.Text = "Override Selected Views"
        Me.ToolTip1.SetToolTip(Me.cmdOverSelected, "Override the design option graphics used in" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "the selected views")
        Me.cmdOverSelected.UseVisualStyleBackColor = False
        '
        'cmdDelCurrent
        '
        Me.cmdDelCurrent.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdDelCurrent.Location = New System.Drawing.Point(337, 15)
        Me.cmdDelCurrent.Name = "cmdDelCurrent"
        Me.cmdDelCurrent.Size = New System.Drawing.Size(142, 23)
        Me.cmdDelCurrent.TabIndex = 17
        Me.cmdDelCurrent.Text = "Delete Current View"
        Me.ToolTip1.SetToolTip(Me.cmdDelCurrent, "Delete the current view")
        Me.cmdDelCurrent.UseVisualStyleBackColor = False
        '
        'cmdDelSelected
        '
        Me.cmdDelSelected.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdDelSelected.Location = New System.Drawing.Point(337, 79)
        Me.cmdDelSelected.Name = "cmdDelSelected"
        Me.cmdDelSelected.Size = New System.Drawing.Size(142, 23)
        Me.cmdDelSelected.TabIndex = 18
        Me.cmdDelSelected.Text = "Delete Selected Views"
        Me.ToolTip1.SetToolTip(Me.cmdDelSelected, "Delete the selected views")
        Me.cmdDelSelected.UseVisualStyleBackColor = False
        '
        'cmdCurrRemOverride
        '
        Me.cmdCurrRemOverride.BackColor = System.Drawing.Color.White
        Me.cmdCurrRemOverride.Location = New System.Drawing.Point(509, 44)
        Me.cmdCurrRemOverride.Name = "cmdCurrRemOverride"
        Me.cmdCurrRemOverride.Size = New System.Drawing.Size(198, 23)
        Me.cmdCurrRemOverride.TabIndex = 19
        Me.cmdCurrRemOverride.Text = "Clear Overrides for Current View"
        Me.ToolTip1.SetToolTip(Me.cmdCurrRemOverride, "Remove Overrides for Current View" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Note: This may not" &
        " restore the view as it was originally." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Previoulsy hidden items may be revealed!")
        Me.cmdCurrRemOverride.UseVisualStyleBackColor = False
        '
        'cmdSelRemOverride
        '
        Me.cmdSelRemOverride.BackColor = System.Drawing.Color.White
        Me.cmdSelRemOverride.Location = New System.Drawing.Point(509, 108)
        Me.cmdSelRemOverride.Name = "cmdSelRemOverride"
        Me.cmdSelRemOverride.Size = New System.Drawing.Size(198, 23)
        Me.cmdSelRemOverride.TabIndex = 20
        Me.cmdSelRemOverride.Text = "Clear Overrides for Selected Views"
        Me.ToolTip1.SetToolTip(Me.cmdSelRemOverride, "Remove Overrides for Selected Views" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Note: This may" &
        " not restore the view as it was originally." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Previoulsy hidden items may be revealed!")
        Me.cmdSelRemOverride.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbIgnorePrimary)
        Me.GroupBox1.Controls.Add(Me.cmdListall)
        Me.GroupBox1.Location = New System.Drawing.Point(18, 10)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(220, 107)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Generate Design Option Usage List"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(18, 164)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(689, 282)
        Me.TabControl1.TabIndex = 13
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.dgViews)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(681, 256)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Views"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.dgOverrides)
        Me.TabPage2.Controls.Add(Me.cbHideMain)
        Me.TabPage2.Controls.Add(Me.cmdRegen)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(681, 256)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Override Graphics Setting"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'desOptsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(719, 458)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSelRemOverride)
        Me.Controls.Add(Me.cmdCurrRemOverride)
        Me.Controls.Add(Me.cmdDelSelected)
        Me.Controls.Add(Me.cmdDelCurrent)
        Me.Controls.Add(Me.cmdOverSelected)
        Me.Controls.Add(Me.cmdOverCurrent)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.GroupBox1)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "DESIGN OPTIONS")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "desOptsForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "ZentaDex Design Options"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        CType(Me.dgOverrides, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cms.ResumeLayout(False)
        CType(Me.dgViews, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsViews.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents dgOverrides As System.Windows.Forms.DataGridView
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdRegen As System.Windows.Forms.Button
    Friend WithEvents cbIgnorePrimary As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents DesOptCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColorCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents WeightCol As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents PatternCol As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents cms As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbHideMain As System.Windows.Forms.CheckBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents dgViews As System.Windows.Forms.DataGridView
    Friend WithEvents cmsViews As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsViewExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsViewOverride As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsViewDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdListall As System.Windows.Forms.Button
    Friend WithEvents cmdOverCurrent As System.Windows.Forms.Button
    Friend WithEvents cmdOverSelected As System.Windows.Forms.Button
    Friend WithEvents cmdDelCurrent As System.Windows.Forms.Button
    Friend WithEvents cmdDelSelected As System.Windows.Forms.Button
    Friend WithEvents cmdCurrRemOverride As System.Windows.Forms.Button
    Friend WithEvents cmdSelRemOverride As System.Windows.Forms.Button
    Friend WithEvents cmsViewRemoveOverride As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
End Class
