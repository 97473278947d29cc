<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dupviewspecForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dupviewspecForm))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.dgv = New ZentaDex.SortedDataGridView()
        Me.ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ViewName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ViewScale = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ViewType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cbDims = New System.Windows.Forms.CheckBox()
        Me.cbTags = New System.Windows.Forms.CheckBox()
        Me.cbFills = New System.Windows.Forms.CheckBox()
        Me.cbDet = New System.Windows.Forms.CheckBox()
        Me.cbAnn = New System.Windows.Forms.CheckBox()
        Me.cbOver = New System.Windows.Forms.CheckBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cbGroups = New System.Windows.Forms.CheckBox()
        Me.cbDel = New System.Windows.Forms.CheckBox()
        Me.cbOpen = New System.Windows.Forms.CheckBox()
        Me.cbPlan = New System.Windows.Forms.CheckBox()
        Me.cbCheckDiff = New System.Windows.Forms.CheckBox()
        Me.cmdMulti = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        Me.dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ID, Me.ViewName, Me.ViewScale, Me.ViewType})
        Me.dgv.Location = New System.Drawing.Point(12, 191)
        Me.dgv.MaxSortColumns = 3
        Me.dgv.Name = "dgv"
        Me.dgv.RowHeadersVisible = False
        Me.dgv.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv.ShowCellErrors = False
        Me.dgv.ShowEditingIcon = False
        Me.dgv.ShowRowErrors = False
        Me.dgv.Size = New System.Drawing.Size(395, 249)
        Me.dgv.SortedColumnDoubleClick = True
        Me.dgv.SortedColumns = CType(resources.GetObject("dgv.SortedColumns"), System.Collections.Generic.List(Of DataGridComparer.SortColDefn))
        Me.dgv.SuspendRepaint = False
        Me.dgv.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.dgv, "Select views to apply details and overrides to.")
        '
        'ID
        '
        Me.ID.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ID.HeaderText = "ID"
        Me.ID.Name = "ID"
        Me.ID.Visible = False
        '
        'ViewName
        '
        Me.ViewName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ViewName.HeaderText = "View Name"
        Me.ViewName.Name = "ViewName"
        Me.ViewName.Width = 225
        '
        'ViewScale
        '
        Me.ViewScale.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ViewScale.HeaderText = "View Scale"
        Me.ViewScale.Name = "ViewScale"
        Me.ViewScale.Width = 85
        '
        'ViewType
        '
        Me.ViewType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ViewType.HeaderText = "View Type"
        Me.ViewType.Name = "ViewType"
        '
        'cbDims
        '
        Me.cbDims.AutoSize = True
        Me.cbDims.Location = New System.Drawing.Point(17, 20)
        Me.cbDims.Name = "cbDims"
        Me.cbDims.Size = New System.Drawing.Size(80, 17)
        Me.cbDims.TabIndex = 1
        Me.cbDims.Text = "Dimensions"
        Me.ToolTip1.SetToolTip(Me.cbDims, "Copy Dimensions")
        Me.cbDims.UseVisualStyleBackColor = True
        '
        'cbTags
        '
        Me.cbTags.AutoSize = True
        Me.cbTags.Location = New System.Drawing.Point(17, 70)
        Me.cbTags.Name = "cbTags"
        Me.cbTags.Size = New System.Drawing.Size(50, 17)
        Me.cbTags.TabIndex = 2
        Me.cbTags.Text = "Tags"
        Me.ToolTip1.SetToolTip(Me.cbTags, "Copy Tags")
        Me.cbTags.UseVisualStyleBackColor = True
        '
        'cbFills
        '
        Me.cbFills.AutoSize = True
        Me.cbFills.Location = New System.Drawing.Point(106, 19)
        Me.cbFills.Name = "cbFills"
        Me.cbFills.Size = New System.Drawing.Size(43, 17)
        Me.cbFills.TabIndex = 3
        Me.cbFills.Text = "Fills"
        Me.ToolTip1.SetToolTip(Me.cbFills, "Copy Fills")
        Me.cbFills.UseVisualStyleBackColor = True
        '
        'cbDet
        '
        Me.cbDet.AutoSize = True
        Me.cbDet.Location = New System.Drawing.Point(17, 95)
        Me.cbDet.Name = "cbDet"
        Me.cbDet.Size = New System.Drawing.Size(77, 17)
        Me.cbDet.TabIndex = 4
        Me.cbDet.Text = "Detail lines"
        Me.ToolTip1.SetToolTip(Me.cbDet, "Copy detail lines")
        Me.cbDet.UseVisualStyleBackColor = True
        '
        'cbAnn
        '
        Me.cbAnn.AutoSize = True
        Me.cbAnn.Location = New System.Drawing.Point(17, 45)
        Me.cbAnn.Name = "cbAnn"
        Me.cbAnn.Size = New System.Drawing.Size(77, 17)
        Me.cbAnn.TabIndex = 5
        Me.cbAnn.Text = "Annotation"
        Me.ToolTip1.SetToolTip(Me.cbAnn, "Copy detail lines")
        Me.cbAnn.UseVisualStyleBackColor = True
        '
        'cbOver
        '
        Me.cbOver.AutoSize = True
        Me.cbOver.Location = New System.Drawing.Point(106, 97)
        Me.cbOver.Name = "cbOver"
        Me.cbOver.Size = New System.Drawing.Size(71, 17)
        Me.cbOver.TabIndex = 6
        Me.cbOver.Text = "Overrides"
        Me.ToolTip1.SetToolTip(Me.cbOver, "Copy overrides")
        Me.cbOver.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(332, 103)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 8
        Me.cmdOK.Text = "Copy"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Copy items and settings")
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cbGroups
        '
        Me.cbGroups.AutoSize = True
        Me.cbGroups.Location = New System.Drawing.Point(106, 70)
        Me.cbGroups.Name = "cbGroups"
        Me.cbGroups.Size = New System.Drawing.Size(60, 17)
        Me.cbGroups.TabIndex = 10
        Me.cbGroups.Text = "Groups"
        Me.ToolTip1.SetToolTip(Me.cbGroups, "Copy detail groups")
        Me.cbGroups.UseVisualStyleBackColor = True
        '
        'cbDel
        '
        Me.cbDel.AutoSize = True
        Me.cbDel.Location = New System.Drawing.Point(225, 31)
        Me.cbDel.Name = "cbDel"
        Me.cbDel.Size = New System.Drawing.Size(96, 17)
        Me.cbDel.TabIndex = 11
        Me.cbDel.Text = "Delete Existing"
        Me.ToolTip1.SetToolTip(Me.cbDel, "Delete items of the specified types in the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "destination view.")
        Me.cbDel.UseVisualStyleBackColor = True
        '
        'cbOpen
        '
        Me.cbOpen.AutoSize = True
        Me.cbOpen.Location = New System.Drawing.Point(225, 109)
        Me.cbOpen.Name = "cbOpen"
        Me.cbOpen.Size = New System.Drawing.Size(83, 17)
        Me.cbOpen.TabIndex = 12
        Me.cbOpen.Text = "Open Views"
        Me.ToolTip1.SetToolTip(Me.cbOpen, "Open destination views after changes" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "have been applied.")
        Me.cbOpen.UseVisualStyleBackColor = True
        '
        'cbPlan
        '
        Me.cbPlan.AutoSize = True
        Me.cbPlan.Location = New System.Drawing.Point(106, 45)
        Me.cbPlan.Name = "cbPlan"
        Me.cbPlan.Size = New System.Drawing.Size(89, 17)
        Me.cbPlan.TabIndex = 11
        Me.cbPlan.Text = "Plan Regions"
        Me.ToolTip1.SetToolTip(Me.cbPlan, "Copy plan regions")
        Me.cbPlan.UseVisualStyleBackColor = True
        '
        'cbCheckDiff
        '
        Me.cbCheckDiff.AutoSize = True
        Me.cbCheckDiff.Location = New System.Drawing.Point(225, 70)
        Me.cbCheckDiff.Name = "cbCheckDiff"
        Me.cbCheckDiff.Size = New System.Drawing.Size(100, 17)
        Me.cbCheckDiff.TabIndex = 14
        Me.cbCheckDiff.Text = "Detailed Report"
        Me.ToolTip1.SetToolTip(Me.cbCheckDiff, "Create a detailed report on items that" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "have been changed / copied." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This coul" &
                "d add to the time taken to" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "apply the changes.")
        Me.cbCheckDiff.UseVisualStyleBackColor = True
        '
        'cmdMulti
        '
        Me.cmdMulti.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdMulti.Location = New System.Drawing.Point(332, 25)
        Me.cmdMulti.Name = "cmdMulti"
        Me.cmdMulti.Size = New System.Drawing.Size(75, 23)
        Me.cmdMulti.TabIndex = 15
        Me.cmdMulti.Text = "MultiDup"
        Me.ToolTip1.SetToolTip(Me.cmdMulti, "Duplicate views multiple times")
        Me.cmdMulti.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 135)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(91, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Destination Views"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(332, 74)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbPlan)
        Me.GroupBox1.Controls.Add(Me.cbTags)
        Me.GroupBox1.Controls.Add(Me.cbDims)
        Me.GroupBox1.Controls.Add(Me.cbFills)
        Me.GroupBox1.Controls.Add(Me.cbGroups)
        Me.GroupBox1.Controls.Add(Me.cbDet)
        Me.GroupBox1.Controls.Add(Me.cbAnn)
        Me.GroupBox1.Controls.Add(Me.cbOver)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(200, 120)
        Me.GroupBox1.TabIndex = 13
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Copy Items"
        '
        'dupviewspecForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(419, 452)
        Me.Controls.Add(Me.cmdMulti)
        Me.Controls.Add(Me.cbCheckDiff)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cbOpen)
        Me.Controls.Add(Me.cbDel)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.dgv)
        Me.HelpProvider1.SetHelpKeyword(Me, "DUPLICATE VIEW DETAILS")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "dupviewspecForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Copy View Details / Overrides"
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents dgv As ZentaDex.SortedDataGridView
    Friend WithEvents cbDims As System.Windows.Forms.CheckBox
    Friend WithEvents cbTags As System.Windows.Forms.CheckBox
    Friend WithEvents cbFills As System.Windows.Forms.CheckBox
    Friend WithEvents cbDet As System.Windows.Forms.CheckBox
    Friend WithEvents cbAnn As System.Windows.Forms.CheckBox
    Friend WithEvents cbOver As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cbGroups As System.Windows.Forms.CheckBox
    Friend WithEvents cbDel As System.Windows.Forms.CheckBox
    Friend WithEvents cbOpen As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cbPlan As System.Windows.Forms.CheckBox
    Friend WithEvents cbCheckDiff As System.Windows.Forms.CheckBox
    Friend WithEvents ID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ViewName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ViewScale As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ViewType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cmdMulti As System.Windows.Forms.Button
End Class
