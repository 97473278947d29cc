<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class parsFormatForm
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(parsFormatForm))
		Me.GroupBox1 = New System.Windows.Forms.GroupBox()
		Me.cmdSetSource = New System.Windows.Forms.Button()
		Me.lbPars = New System.Windows.Forms.ListBox()
		Me.cmdAdd = New System.Windows.Forms.Button()
		Me.cmdRemove = New System.Windows.Forms.Button()
		Me.GroupBox2 = New System.Windows.Forms.GroupBox()
		Me.cmdDN = New System.Windows.Forms.Button()
		Me.cmdUp = New System.Windows.Forms.Button()
		Me.dgvPars = New System.Windows.Forms.DataGridView()
		Me.par = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Spaces = New System.Windows.Forms.DataGridViewComboBoxColumn()
		Me.Prefix = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.SampleVal = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Suffix = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Tab = New System.Windows.Forms.DataGridViewCheckBoxColumn()
		Me.Break = New System.Windows.Forms.DataGridViewCheckBoxColumn()
		Me.DecPlaces = New System.Windows.Forms.DataGridViewComboBoxColumn()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.cbPrefix = New System.Windows.Forms.CheckBox()
		Me.tbPreview = New System.Windows.Forms.TextBox()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.GroupBox1.SuspendLayout()
		Me.GroupBox2.SuspendLayout()
		CType(Me.dgvPars, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'GroupBox1
		'
		Me.GroupBox1.Controls.Add(Me.cmdSetSource)
		Me.GroupBox1.Controls.Add(Me.lbPars)
		Me.GroupBox1.Location = New System.Drawing.Point(12, 21)
		Me.GroupBox1.Name = "GroupBox1"
		Me.GroupBox1.Size = New System.Drawing.Size(241, 312)
		Me.GroupBox1.TabIndex = 0
		Me.GroupBox1.TabStop = False
		Me.GroupBox1.Text = "Category Parameters"
		'
		'cmdSetSource
		'
		Me.cmdSetSource.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.cmdSetSource.Location = New System.Drawing.Point(7, 275)
		Me.cmdSetSource.Name = "cmdSetSource"
		Me.cmdSetSource.Size = New System.Drawing.Size(216, 23)
		Me.cmdSetSource.TabIndex = 1
		Me.cmdSetSource.Text = "Select Source Item"
		Me.ToolTip1.SetToolTip(Me.cmdSetSource, resources.GetString("cmdSetSource.ToolTip"))
		Me.cmdSetSource.UseVisualStyleBackColor = True
		'
		'lbPars
		'
		Me.lbPars.FormattingEnabled = True
		Me.lbPars.HorizontalScrollbar = True
		Me.lbPars.Items.AddRange(New Object() {"Par1", "Par2", "Par3", "Par4"})
		Me.lbPars.Location = New System.Drawing.Point(8, 32)
		Me.lbPars.Name = "lbPars"
		Me.lbPars.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
		Me.lbPars.Size = New System.Drawing.Size(215, 238)
		Me.lbPars.Sorted = True
		Me.lbPars.TabIndex = 0
		'
		'cmdAdd
		'
		Me.cmdAdd.Location = New System.Drawing.Point(259, 68)
		Me.cmdAdd.Name = "cmdAdd"
		Me.cmdAdd.Size = New System.Drawing.Size(34, 23)
		Me.cmdAdd.TabIndex = 1
		Me.cmdAdd.Text = ">>"
		Me.cmdAdd.UseVisualStyleBackColor = True
		'
		'cmdRemove
		'
		Me.cmdRemove.Location = New System.Drawing.Point(259, 138)
		Me.cmdRemove.Name = "cmdRemove"
		Me.cmdRemove.Size = New System.Drawing.Size(34, 23)
		Me.cmdRemove.TabIndex = 3
		Me.cmdRemove.Text = "<<"
		Me.cmdRemove.UseVisualStyleBackColor = True
		'
		'GroupBox2
		'
		Me.GroupBox2.Controls.Add(Me.cmdDN)
		Me.GroupBox2.Controls.Add(Me.cmdUp)
		Me.GroupBox2.Controls.Add(Me.dgvPars)
		Me.GroupBox2.Location = New System.Drawing.Point(310, 21)
		Me.GroupBox2.Name = "GroupBox2"
		Me.GroupBox2.Size = New System.Drawing.Size(585, 312)
		Me.GroupBox2.TabIndex = 3
		Me.GroupBox2.TabStop = False
		Me.GroupBox2.Text = "Label Parameters"
		'
		'cmdDN
		'
		Me.cmdDN.Location = New System.Drawing.Point(73, 275)
		Me.cmdDN.Name = "cmdDN"
		Me.cmdDN.Size = New System.Drawing.Size(36, 23)
		Me.cmdDN.TabIndex = 5
		Me.cmdDN.Text = "DN"
		Me.cmdDN.UseVisualStyleBackColor = True
		'
		'cmdUp
		'
		Me.cmdUp.Location = New System.Drawing.Point(21, 276)
		Me.cmdUp.Name = "cmdUp"
		Me.cmdUp.Size = New System.Drawing.Size(36, 23)
		Me.cmdUp.TabIndex = 4
		Me.cmdUp.Text = "UP"
		Me.cmdUp.UseVisualStyleBackColor = True
		'
		'dgvPars
		'
		Me.dgvPars.AllowUserToAddRows = False
		Me.dgvPars.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.par, Me.Spaces, Me.Prefix, Me.SampleVal, Me.Suffix, Me.Tab, Me.Break, Me.DecPlaces})
		Me.dgvPars.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
		Me.dgvPars.Location = New System.Drawing.Point(6, 31)
		Me.dgvPars.Name = "dgvPars"
		Me.dgvPars.RowHeadersWidth = 20
		Me.dgvPars.Size = New System.Drawing.Size(573, 238)
		Me.dgvPars.TabIndex = 0
		'
		'par
		'
		Me.par.HeaderText = "Parameter Name"
		Me.par.Name = "par"
		Me.par.ReadOnly = True
		'
		'Spaces
		'
		Me.Spaces.HeaderText = "Spaces"
		Me.Spaces.Items.AddRange(New Object() {"0", "1", "2", "3", "4"})
		Me.Spaces.Name = "Spaces"
		Me.Spaces.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
		Me.Spaces.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
		Me.Spaces.Width = 50
		'
		'Prefix
		'
		Me.Prefix.HeaderText = "Prefix"
		Me.Prefix.Name = "Prefix"
		Me.Prefix.Width = 70
		'
		'SampleVal
		'
		Me.SampleVal.HeaderText = "Sample Value"
		Me.SampleVal.Name = "SampleVal"
		'
		'Suffix
		'
		Me.Suffix.HeaderText = "Suffix"
		Me.Suffix.Name = "Suffix"
		Me.Suffix.Width = 70
		'
		'Tab
		'
		Me.Tab.HeaderText = "Tab"
		Me.Tab.Name = "Tab"
		Me.Tab.Width = 50
		'
		'Break
		'
		Me.Break.HeaderText = "CrLf"
		Me.Break.Name = "Break"
		Me.Break.ToolTipText = "Start a new line"
		Me.Break.Width = 50
		'
		'DecPlaces
		'
		Me.DecPlaces.HeaderText = "Places"
		Me.DecPlaces.Items.AddRange(New Object() {"-1", "0", "1", "2", "3", "4", "5"})
		Me.DecPlaces.Name = "DecPlaces"
		Me.DecPlaces.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
		Me.DecPlaces.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
		Me.DecPlaces.ToolTipText = "Decimal Places for Numbers"
		Me.DecPlaces.Width = 50
		'
		'cmdCancel
		'
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Location = New System.Drawing.Point(901, 310)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(66, 23)
		Me.cmdCancel.TabIndex = 6
		Me.cmdCancel.Text = "Cancel"
		Me.cmdCancel.UseVisualStyleBackColor = True
		'
		'cmdOK
		'
		Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.cmdOK.Location = New System.Drawing.Point(973, 310)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Size = New System.Drawing.Size(59, 23)
		Me.cmdOK.TabIndex = 7
		Me.cmdOK.Text = "OK"
		Me.cmdOK.UseVisualStyleBackColor = True
		'
		'HelpProvider1
		'
		Me.HelpProvider1.HelpNamespace = ""
		'
		'cbPrefix
		'
		Me.cbPrefix.AutoSize = True
		Me.cbPrefix.Checked = True
		Me.cbPrefix.CheckState = System.Windows.Forms.CheckState.Checked
		Me.cbPrefix.Location = New System.Drawing.Point(259, 106)
		Me.cbPrefix.Name = "cbPrefix"
		Me.cbPrefix.Size = New System.Drawing.Size(52, 17)
		Me.cbPrefix.TabIndex = 2
		Me.cbPrefix.Text = "Prefix"
		Me.ToolTip1.SetToolTip(Me.cbPrefix, "Set prefix to parameter name with a colon.")
		Me.cbPrefix.UseVisualStyleBackColor = True
		'
		'tbPreview
		'
		Me.tbPreview.Location = New System.Drawing.Point(901, 52)
		Me.tbPreview.Multiline = True
		Me.tbPreview.Name = "tbPreview"
		Me.tbPreview.ReadOnly = True
		Me.tbPreview.ScrollBars = System.Windows.Forms.ScrollBars.Both
		Me.tbPreview.Size = New System.Drawing.Size(131, 238)
		Me.tbPreview.TabIndex = 7
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Location = New System.Drawing.Point(898, 21)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(45, 13)
		Me.Label1.TabIndex = 8
		Me.Label1.Text = "Preview"
		'
		'parsFormatForm
		'
		Me.AcceptButton = Me.cmdOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(1045, 343)
		Me.Controls.Add(Me.cbPrefix)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.tbPreview)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.GroupBox2)
		Me.Controls.Add(Me.cmdRemove)
		Me.Controls.Add(Me.cmdAdd)
		Me.Controls.Add(Me.GroupBox1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.HelpButton = True
		Me.HelpProvider1.SetHelpKeyword(Me, "PICK PARAMETERS")
		Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "parsFormatForm"
		Me.HelpProvider1.SetShowHelp(Me, True)
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
		Me.Text = "Parameter Picker"
		Me.ToolTip1.SetToolTip(Me, "Pick report parameters")
		Me.GroupBox1.ResumeLayout(False)
		Me.GroupBox2.ResumeLayout(False)
		CType(Me.dgvPars, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents lbPars As System.Windows.Forms.ListBox
	Friend WithEvents cmdAdd As System.Windows.Forms.Button
	Friend WithEvents cmdRemove As System.Windows.Forms.Button
	Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
	Friend WithEvents dgvPars As System.Windows.Forms.DataGridView
	Friend WithEvents cmdDN As System.Windows.Forms.Button
	Friend WithEvents cmdUp As System.Windows.Forms.Button
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents cmdOK As System.Windows.Forms.Button
	Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents tbPreview As System.Windows.Forms.TextBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents cbPrefix As System.Windows.Forms.CheckBox
	Friend WithEvents par As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents Spaces As System.Windows.Forms.DataGridViewComboBoxColumn
	Friend WithEvents Prefix As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents SampleVal As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents Suffix As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents Tab As System.Windows.Forms.DataGridViewCheckBoxColumn
	Friend WithEvents Break As System.Windows.Forms.DataGridViewCheckBoxColumn
	Friend WithEvents DecPlaces As System.Windows.Forms.DataGridViewComboBoxColumn
	Friend WithEvents cmdSetSource As System.Windows.Forms.Button
End Class
