<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RenumDoorsForm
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
		Me.dgDoor = New System.Windows.Forms.DataGridView()
		Me.colPre = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colRmNo = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colSplit = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colDrNo = New System.Windows.Forms.DataGridViewComboBoxColumn()
		Me.colSuf = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.cmdRenum = New System.Windows.Forms.Button()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.lblSample = New System.Windows.Forms.Label()
		Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
		Me.cmdAllDoors = New System.Windows.Forms.Button()
		Me.tbFilter = New System.Windows.Forms.TextBox()
		Me.cmdFilterSet = New System.Windows.Forms.Button()
		Me.Label18 = New System.Windows.Forms.Label()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		CType(Me.dgDoor, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'dgDoor
		'
		Me.dgDoor.AllowUserToAddRows = False
		Me.dgDoor.AllowUserToDeleteRows = False
		Me.dgDoor.AllowUserToOrderColumns = True
		Me.dgDoor.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
		Me.dgDoor.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.dgDoor.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colPre, Me.colRmNo, Me.colSplit, Me.colDrNo, Me.colSuf})
		Me.dgDoor.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
		Me.dgDoor.Location = New System.Drawing.Point(12, 24)
		Me.dgDoor.Name = "dgDoor"
		Me.dgDoor.RowHeadersVisible = False
		Me.dgDoor.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
		Me.dgDoor.Size = New System.Drawing.Size(453, 60)
		Me.dgDoor.TabIndex = 7
		'
		'colPre
		'
		Me.colPre.HeaderText = "Prefix"
		Me.colPre.Name = "colPre"
		'
		'colRmNo
		'
		Me.colRmNo.HeaderText = "Room No"
		Me.colRmNo.Name = "colRmNo"
		'
		'colSplit
		'
		Me.colSplit.HeaderText = "Split"
		Me.colSplit.Name = "colSplit"
		'
		'colDrNo
		'
		Me.colDrNo.HeaderText = "Door No"
		Me.colDrNo.Items.AddRange(New Object() {"None", "Numeric", "AlphaUpper", "AlphaLower"})
		Me.colDrNo.Name = "colDrNo"
		'
		'colSuf
		'
		Me.colSuf.HeaderText = "Suffix"
		Me.colSuf.Name = "colSuf"
		'
		'cmdRenum
		'
		Me.cmdRenum.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.cmdRenum.Location = New System.Drawing.Point(329, 122)
		Me.cmdRenum.Name = "cmdRenum"
		Me.cmdRenum.Size = New System.Drawing.Size(135, 23)
		Me.cmdRenum.TabIndex = 8
		Me.cmdRenum.Text = "Renumber Doors"
		Me.ToolTip1.SetToolTip(Me.cmdRenum, "Renumber items based on picking a room followed" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "by picking items.")
		Me.cmdRenum.UseVisualStyleBackColor = True
		'
		'cmdCancel
		'
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Location = New System.Drawing.Point(329, 95)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(135, 23)
		Me.cmdCancel.TabIndex = 9
		Me.cmdCancel.Text = "Cancel"
		Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel command")
		Me.cmdCancel.UseVisualStyleBackColor = True
		'
		'lblSample
		'
		Me.lblSample.AutoSize = True
		Me.lblSample.Location = New System.Drawing.Point(12, 100)
		Me.lblSample.Name = "lblSample"
		Me.lblSample.Size = New System.Drawing.Size(45, 13)
		Me.lblSample.TabIndex = 10
		Me.lblSample.Text = "Sample:"
		Me.ToolTip1.SetToolTip(Me.lblSample, "Sample of resultant Number")
		'
		'cmdAllDoors
		'
		Me.cmdAllDoors.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.cmdAllDoors.Location = New System.Drawing.Point(329, 149)
		Me.cmdAllDoors.Name = "cmdAllDoors"
		Me.cmdAllDoors.Size = New System.Drawing.Size(135, 23)
		Me.cmdAllDoors.TabIndex = 11
		Me.cmdAllDoors.Text = "Renumber All Doors"
		Me.ToolTip1.SetToolTip(Me.cmdAllDoors, "Renumber all doors in project. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Rooms are automatically determined, filt" & _
        "ered" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "if necessary, and door numbers assigned.")
		Me.cmdAllDoors.UseVisualStyleBackColor = True
		'
		'tbFilter
		'
		Me.tbFilter.BackColor = System.Drawing.SystemColors.Control
		Me.tbFilter.Enabled = False
		Me.tbFilter.Location = New System.Drawing.Point(53, 152)
		Me.tbFilter.Name = "tbFilter"
		Me.tbFilter.Size = New System.Drawing.Size(256, 20)
		Me.tbFilter.TabIndex = 52
		Me.ToolTip1.SetToolTip(Me.tbFilter, "Current filter")
		'
		'cmdFilterSet
		'
		Me.cmdFilterSet.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.cmdFilterSet.Location = New System.Drawing.Point(15, 149)
		Me.cmdFilterSet.Name = "cmdFilterSet"
		Me.cmdFilterSet.Size = New System.Drawing.Size(32, 23)
		Me.cmdFilterSet.TabIndex = 51
		Me.cmdFilterSet.Text = "...."
		Me.ToolTip1.SetToolTip(Me.cmdFilterSet, "Set filter rule")
		Me.cmdFilterSet.UseVisualStyleBackColor = True
		'
		'Label18
		'
		Me.Label18.AutoSize = True
		Me.Label18.Location = New System.Drawing.Point(16, 129)
		Me.Label18.Name = "Label18"
		Me.Label18.Size = New System.Drawing.Size(141, 13)
		Me.Label18.TabIndex = 50
		Me.Label18.Text = "Filter for Renumber All Doors"
		'
		'RenumDoorsForm
		'
		Me.AcceptButton = Me.cmdRenum
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(477, 184)
		Me.Controls.Add(Me.tbFilter)
		Me.Controls.Add(Me.cmdFilterSet)
		Me.Controls.Add(Me.Label18)
		Me.Controls.Add(Me.cmdAllDoors)
		Me.Controls.Add(Me.lblSample)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdRenum)
		Me.Controls.Add(Me.dgDoor)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "RenumDoorsForm"
		Me.HelpProvider1.SetShowHelp(Me, True)
		Me.Text = "RenumDoorsForm"
		CType(Me.dgDoor, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents dgDoor As System.Windows.Forms.DataGridView
    Friend WithEvents cmdRenum As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblSample As System.Windows.Forms.Label
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents colPre As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRmNo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSplit As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDrNo As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colSuf As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents cmdAllDoors As System.Windows.Forms.Button
	Friend WithEvents tbFilter As System.Windows.Forms.TextBox
	Friend WithEvents cmdFilterSet As System.Windows.Forms.Button
	Friend WithEvents Label18 As System.Windows.Forms.Label
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
