<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class scheduleSplitForm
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
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SplitCnt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.cmdChangeSplit = New System.Windows.Forms.Button()
        Me.cmdUnsplit = New System.Windows.Forms.Button()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        Me.dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ID, Me.colName, Me.SplitCnt})
        Me.dgv.Location = New System.Drawing.Point(26, 75)
        Me.dgv.Name = "dgv"
        Me.dgv.RowHeadersVisible = False
        Me.dgv.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv.ShowCellErrors = False
        Me.dgv.ShowEditingIcon = False
        Me.dgv.ShowRowErrors = False
        Me.dgv.Size = New System.Drawing.Size(338, 373)
        Me.dgv.TabIndex = 0
        '
        'ID
        '
        Me.ID.HeaderText = "ID"
        Me.ID.Name = "ID"
        Me.ID.Visible = False
        '
        'colName
        '
        Me.colName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colName.HeaderText = "Name"
        Me.colName.Name = "colName"
        '
        'SplitCnt
        '
        Me.SplitCnt.HeaderText = "Split Count"
        Me.SplitCnt.Name = "SplitCnt"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(261, 12)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(103, 23)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdChangeSplit
        '
        Me.cmdChangeSplit.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdChangeSplit.Location = New System.Drawing.Point(26, 12)
        Me.cmdChangeSplit.Name = "cmdChangeSplit"
        Me.cmdChangeSplit.Size = New System.Drawing.Size(106, 23)
        Me.cmdChangeSplit.TabIndex = 10
        Me.cmdChangeSplit.Text = "+/- Splits"
        Me.ToolTip1.SetToolTip(Me.cmdChangeSplit, "Change number of splits")
        Me.cmdChangeSplit.UseVisualStyleBackColor = True
        '
        'cmdUnsplit
        '
        Me.cmdUnsplit.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdUnsplit.Location = New System.Drawing.Point(138, 12)
        Me.cmdUnsplit.Name = "cmdUnsplit"
        Me.cmdUnsplit.Size = New System.Drawing.Size(106, 23)
        Me.cmdUnsplit.TabIndex = 11
        Me.cmdUnsplit.Text = "UnSplit Selected"
        Me.ToolTip1.SetToolTip(Me.cmdUnsplit, "Delete all splits")
        Me.cmdUnsplit.UseVisualStyleBackColor = True
        '
        'scheduleSplitForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(390, 474)
        Me.Controls.Add(Me.cmdUnsplit)
        Me.Controls.Add(Me.cmdChangeSplit)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.dgv)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "SPLIT SCHEDULES")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "scheduleSplitForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Schedule Splitter"
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgv As System.Windows.Forms.DataGridView
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SplitCnt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cmdChangeSplit As System.Windows.Forms.Button
    Friend WithEvents cmdUnsplit As System.Windows.Forms.Button
End Class
