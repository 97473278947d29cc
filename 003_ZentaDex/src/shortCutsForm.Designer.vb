<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class shortCutsForm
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.colCommand = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colShortcuts = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPaths = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmdSortCommand = New System.Windows.Forms.Button()
        Me.cmdSortShortcut = New System.Windows.Forms.Button()
        Me.cmdImport = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        Me.dgv.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colCommand, Me.colShortcuts, Me.colPaths, Me.colId})
        Me.dgv.Location = New System.Drawing.Point(12, 12)
        Me.dgv.Name = "dgv"
        Me.dgv.Size = New System.Drawing.Size(620, 420)
        Me.dgv.TabIndex = 0
        '
        'colCommand
        '
        Me.colCommand.HeaderText = "Command"
        Me.colCommand.Name = "colCommand"
        Me.colCommand.ReadOnly = True
        Me.colCommand.Width = 220
        '
        'colShortcuts
        '
        Me.colShortcuts.HeaderText = "Shortcuts"
        Me.colShortcuts.Name = "colShortcuts"
        '
        'colPaths
        '
        Me.colPaths.HeaderText = "Paths"
        Me.colPaths.Name = "colPaths"
        Me.colPaths.ReadOnly = True
        Me.colPaths.Width = 200
        '
        'colId
        '
        Me.colId.HeaderText = "Command Id"
        Me.colId.Name = "colId"
        Me.colId.ReadOnly = True
        Me.colId.Visible = False
        '
        'cmdSortCommand
        '
        Me.cmdSortCommand.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSortCommand.Location = New System.Drawing.Point(640, 12)
        Me.cmdSortCommand.Name = "cmdSortCommand"
        Me.cmdSortCommand.Size = New System.Drawing.Size(110, 23)
        Me.cmdSortCommand.Text = "Sort by Command"
        Me.cmdSortCommand.UseVisualStyleBackColor = True
        '
        'cmdSortShortcut
        '
        Me.cmdSortShortcut.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSortShortcut.Location = New System.Drawing.Point(640, 41)
        Me.cmdSortShortcut.Name = "cmdSortShortcut"
        Me.cmdSortShortcut.Size = New System.Drawing.Size(110, 23)
        Me.cmdSortShortcut.Text = "Sort by Shortcut"
        Me.cmdSortShortcut.UseVisualStyleBackColor = True
        '
        'cmdImport
        '
        Me.cmdImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdImport.Location = New System.Drawing.Point(640, 80)
        Me.cmdImport.Name = "cmdImport"
        Me.cmdImport.Size = New System.Drawing.Size(110, 23)
        Me.cmdImport.Text = "Import..."
        Me.cmdImport.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.Location = New System.Drawing.Point(640, 109)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(110, 23)
        Me.cmdSave.Text = "Save"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(640, 409)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(110, 23)
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'shortCutsForm
        '
        Me.CancelButton = Me.cmdClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(762, 444)
        Me.Controls.Add(Me.dgv)
        Me.Controls.Add(Me.cmdSortCommand)
        Me.Controls.Add(Me.cmdSortShortcut)
        Me.Controls.Add(Me.cmdImport)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdClose)
        Me.Name = "shortCutsForm"
        Me.Text = "Keyboard Shortcuts"
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgv As System.Windows.Forms.DataGridView
    Friend WithEvents colCommand As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colShortcuts As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPaths As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colId As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cmdSortCommand As System.Windows.Forms.Button
    Friend WithEvents cmdSortShortcut As System.Windows.Forms.Button
    Friend WithEvents cmdImport As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
End Class
