<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ExportWithViewsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.tbExportFolder = New System.Windows.Forms.TextBox()
        Me.labelSaveAs = New System.Windows.Forms.Label()
        Me.buttonSave = New System.Windows.Forms.Button()
        Me.buttonCancel = New System.Windows.Forms.Button()
        Me.buttonOptions = New System.Windows.Forms.Button()
        Me.buttonBrowser = New System.Windows.Forms.Button()
        Me.groupBoxRange = New System.Windows.Forms.GroupBox()
        Me.lblSet = New System.Windows.Forms.Label()
        Me.buttonSelectViews = New System.Windows.Forms.Button()
        Me.radioButtonSelectView = New System.Windows.Forms.RadioButton()
        Me.radioButtonCurrentView = New System.Windows.Forms.RadioButton()
        Me.cmdName = New System.Windows.Forms.Button()
        Me.lblTemplate = New System.Windows.Forms.Label()
        Me.groupBoxRange.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbExportFolder
        '
        Me.tbExportFolder.Location = New System.Drawing.Point(67, 19)
        Me.tbExportFolder.Name = "tbExportFolder"
        Me.tbExportFolder.Size = New System.Drawing.Size(308, 20)
        Me.tbExportFolder.TabIndex = 1
        '
        'labelSaveAs
        '
        Me.labelSaveAs.AutoSize = True
        Me.labelSaveAs.Location = New System.Drawing.Point(14, 23)
        Me.labelSaveAs.Name = "labelSaveAs"
        Me.labelSaveAs.Size = New System.Drawing.Size(50, 13)
        Me.labelSaveAs.TabIndex = 1
        Me.labelSaveAs.Text = "Save As:"
        '
        'buttonSave
        '
        Me.buttonSave.Location = New System.Drawing.Point(234, 205)
        Me.buttonSave.Name = "buttonSave"
        Me.buttonSave.Size = New System.Drawing.Size(75, 21)
        Me.buttonSave.TabIndex = 0
        Me.buttonSave.Text = "&Save"
        Me.buttonSave.UseVisualStyleBackColor = True
        '
        'buttonCancel
        '
        Me.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancel.Location = New System.Drawing.Point(319, 205)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(75, 21)
        Me.buttonCancel.TabIndex = 6
        Me.buttonCancel.Text = "&Cancel"
        Me.buttonCancel.UseVisualStyleBackColor = True
        '
        'buttonOptions
        '
        Me.buttonOptions.Location = New System.Drawing.Point(149, 205)
        Me.buttonOptions.Name = "buttonOptions"
        Me.buttonOptions.Size = New System.Drawing.Size(75, 21)
        Me.buttonOptions.TabIndex = 5
        Me.buttonOptions.Text = "&Options..."
        Me.buttonOptions.UseVisualStyleBackColor = True
        '
        'buttonBrowser
        '
        Me.buttonBrowser.Location = New System.Drawing.Point(375, 19)
        Me.buttonBrowser.Name = "buttonBrowser"
        Me.buttonBrowser.Size = New System.Drawing.Size(24, 20)
        Me.buttonBrowser.TabIndex = 2
        Me.buttonBrowser.Text = "..."
        Me.buttonBrowser.UseVisualStyleBackColor = True
        '
        'groupBoxRange
        '
        Me.groupBoxRange.Controls.Add(Me.lblSet)
        Me.groupBoxRange.Controls.Add(Me.buttonSelectViews)
        Me.groupBoxRange.Controls.Add(Me.radioButtonSelectView)
        Me.groupBoxRange.Controls.Add(Me.radioButtonCurrentView)
        Me.groupBoxRange.Location = New System.Drawing.Point(16, 110)
        Me.groupBoxRange.Name = "groupBoxRange"
        Me.groupBoxRange.Size = New System.Drawing.Size(378, 73)
        Me.groupBoxRange.TabIndex = 4
        Me.groupBoxRange.TabStop = False
        Me.groupBoxRange.Text = "Range"
        '
        'lblSet
        '
        Me.lblSet.AutoSize = True
        Me.lblSet.Location = New System.Drawing.Point(189, 46)
        Me.lblSet.Name = "lblSet"
        Me.lblSet.Size = New System.Drawing.Size(39, 13)
        Me.lblSet.TabIndex = 10
        Me.lblSet.Text = "Label1"
        '
        'buttonSelectViews
        '
        Me.buttonSelectViews.Enabled = False
        Me.buttonSelectViews.Location = New System.Drawing.Point(145, 42)
        Me.buttonSelectViews.Name = "buttonSelectViews"
        Me.buttonSelectViews.Size = New System.Drawing.Size(27, 21)
        Me.buttonSelectViews.TabIndex = 2
        Me.buttonSelectViews.Text = "..."
        Me.buttonSelectViews.UseVisualStyleBackColor = True
        '
        'radioButtonSelectView
        '
        Me.radioButtonSelectView.AutoSize = True
        Me.radioButtonSelectView.Location = New System.Drawing.Point(9, 44)
        Me.radioButtonSelectView.Name = "radioButtonSelectView"
        Me.radioButtonSelectView.Size = New System.Drawing.Size(133, 17)
        Me.radioButtonSelectView.TabIndex = 1
        Me.radioButtonSelectView.Text = "Selected views/sheets"
        Me.radioButtonSelectView.UseVisualStyleBackColor = True
        '
        'radioButtonCurrentView
        '
        Me.radioButtonCurrentView.AutoSize = True
        Me.radioButtonCurrentView.Checked = True
        Me.radioButtonCurrentView.Location = New System.Drawing.Point(9, 20)
        Me.radioButtonCurrentView.Name = "radioButtonCurrentView"
        Me.radioButtonCurrentView.Size = New System.Drawing.Size(84, 17)
        Me.radioButtonCurrentView.TabIndex = 0
        Me.radioButtonCurrentView.TabStop = True
        Me.radioButtonCurrentView.Text = "Current view"
        Me.radioButtonCurrentView.UseVisualStyleBackColor = True
        '
        'cmdName
        '
        Me.cmdName.Location = New System.Drawing.Point(12, 51)
        Me.cmdName.Name = "cmdName"
        Me.cmdName.Size = New System.Drawing.Size(97, 23)
        Me.cmdName.TabIndex = 3
        Me.cmdName.Text = "Name Template"
        Me.cmdName.UseVisualStyleBackColor = True
        '
        'lblTemplate
        '
        Me.lblTemplate.AutoSize = True
        Me.lblTemplate.Location = New System.Drawing.Point(27, 85)
        Me.lblTemplate.Name = "lblTemplate"
        Me.lblTemplate.Size = New System.Drawing.Size(82, 13)
        Me.lblTemplate.TabIndex = 7
        Me.lblTemplate.Text = "Name Template"
        '
        'ExportWithViewsForm
        '
        Me.AcceptButton = Me.buttonSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.buttonCancel
        Me.ClientSize = New System.Drawing.Size(411, 238)
        Me.Controls.Add(Me.cmdName)
        Me.Controls.Add(Me.lblTemplate)
        Me.Controls.Add(Me.groupBoxRange)
        Me.Controls.Add(Me.buttonOptions)
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.buttonBrowser)
        Me.Controls.Add(Me.buttonSave)
        Me.Controls.Add(Me.labelSaveAs)
        Me.Controls.Add(Me.tbExportFolder)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ExportWithViewsForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Export"
        Me.groupBoxRange.ResumeLayout(False)
        Me.groupBoxRange.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbExportFolder As TextBox
    Friend WithEvents labelSaveAs As Label
    Friend WithEvents buttonSave As Button
    Friend WithEvents buttonCancel As Button
    Friend WithEvents buttonOptions As Button
    Friend WithEvents buttonBrowser As Button
    Friend WithEvents groupBoxRange As GroupBox
    Friend WithEvents buttonSelectViews As Button
    Friend WithEvents radioButtonSelectView As RadioButton
    Friend WithEvents radioButtonCurrentView As RadioButton
    Friend WithEvents cmdName As Button
    Friend WithEvents lblTemplate As Label
    Friend WithEvents lblSet As Label
End Class
