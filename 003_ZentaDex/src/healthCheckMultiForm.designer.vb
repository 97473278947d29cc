<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class healthCheckMultiForm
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
        Me.cbSelectFiles = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cbSubdirectories = New System.Windows.Forms.CheckBox()
        Me.tbDir = New System.Windows.Forms.TextBox()
        Me.cmdDir = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbAudit = New System.Windows.Forms.CheckBox()
        Me.cbIncWarnings = New System.Windows.Forms.CheckBox()
        Me.cmdOpenRep = New System.Windows.Forms.Button()
        Me.rbExportOnce = New System.Windows.Forms.RadioButton()
        Me.rbExportAll = New System.Windows.Forms.RadioButton()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.rbNoFams = New System.Windows.Forms.RadioButton()
        Me.cbPurge = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'cbSelectFiles
        '
        Me.cbSelectFiles.AutoSize = True
        Me.cbSelectFiles.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbSelectFiles.Checked = True
        Me.cbSelectFiles.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSelectFiles.Location = New System.Drawing.Point(86, 80)
        Me.cbSelectFiles.Name = "cbSelectFiles"
        Me.cbSelectFiles.Size = New System.Drawing.Size(80, 17)
        Me.cbSelectFiles.TabIndex = 96
        Me.cbSelectFiles.Text = "Select Files"
        Me.cbSelectFiles.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.cbSelectFiles, "Manually select files for processing")
        Me.cbSelectFiles.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(21, 26)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 13)
        Me.Label3.TabIndex = 95
        Me.Label3.Text = "Project Folder"
        '
        'cbSubdirectories
        '
        Me.cbSubdirectories.AutoSize = True
        Me.cbSubdirectories.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbSubdirectories.Checked = True
        Me.cbSubdirectories.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSubdirectories.Location = New System.Drawing.Point(189, 80)
        Me.cbSubdirectories.Name = "cbSubdirectories"
        Me.cbSubdirectories.Size = New System.Drawing.Size(93, 17)
        Me.cbSubdirectories.TabIndex = 94
        Me.cbSubdirectories.Text = "Subdirectories"
        Me.cbSubdirectories.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.cbSubdirectories, "Process sub directories as well")
        Me.cbSubdirectories.UseVisualStyleBackColor = True
        '
        'tbDir
        '
        Me.tbDir.Location = New System.Drawing.Point(24, 45)
        Me.tbDir.Name = "tbDir"
        Me.tbDir.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.tbDir.Size = New System.Drawing.Size(224, 20)
        Me.tbDir.TabIndex = 93
        Me.tbDir.Text = "c:\temp\test"
        Me.ToolTip1.SetToolTip(Me.tbDir, "Root folder for scanning ")
        '
        'cmdDir
        '
        Me.cmdDir.Location = New System.Drawing.Point(254, 45)
        Me.cmdDir.Name = "cmdDir"
        Me.cmdDir.Size = New System.Drawing.Size(28, 23)
        Me.cmdDir.TabIndex = 92
        Me.cmdDir.Text = "...."
        Me.cmdDir.UseVisualStyleBackColor = True
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(75, 228)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(101, 23)
        Me.Cancel.TabIndex = 98
        Me.Cancel.Text = "Cancel"
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'cmdAll
        '
        Me.cmdAll.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdAll.Location = New System.Drawing.Point(182, 228)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(101, 23)
        Me.cmdAll.TabIndex = 97
        Me.cmdAll.Text = "Check "
        Me.ToolTip1.SetToolTip(Me.cmdAll, "Check the files as per options set")
        Me.cmdAll.UseVisualStyleBackColor = True
        '
        'cbAudit
        '
        Me.cbAudit.AutoSize = True
        Me.cbAudit.Checked = True
        Me.cbAudit.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbAudit.Location = New System.Drawing.Point(24, 143)
        Me.cbAudit.Name = "cbAudit"
        Me.cbAudit.Size = New System.Drawing.Size(50, 17)
        Me.cbAudit.TabIndex = 99
        Me.cbAudit.Text = "Audit"
        Me.cbAudit.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.cbAudit, "Audit and Save the files")
        Me.cbAudit.UseVisualStyleBackColor = True
        '
        'cbIncWarnings
        '
        Me.cbIncWarnings.AutoSize = True
        Me.cbIncWarnings.Checked = True
        Me.cbIncWarnings.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbIncWarnings.Location = New System.Drawing.Point(24, 119)
        Me.cbIncWarnings.Name = "cbIncWarnings"
        Me.cbIncWarnings.Size = New System.Drawing.Size(71, 17)
        Me.cbIncWarnings.TabIndex = 100
        Me.cbIncWarnings.Text = "Warnings"
        Me.ToolTip1.SetToolTip(Me.cbIncWarnings, "Include warning messages")
        Me.cbIncWarnings.UseVisualStyleBackColor = True
        '
        'cmdOpenRep
        '
        Me.cmdOpenRep.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOpenRep.Location = New System.Drawing.Point(182, 199)
        Me.cmdOpenRep.Name = "cmdOpenRep"
        Me.cmdOpenRep.Size = New System.Drawing.Size(101, 23)
        Me.cmdOpenRep.TabIndex = 101
        Me.cmdOpenRep.Text = "Open Report"
        Me.ToolTip1.SetToolTip(Me.cmdOpenRep, "Open a previously created report file")
        Me.cmdOpenRep.UseVisualStyleBackColor = True
        '
        'rbExportOnce
        '
        Me.rbExportOnce.AutoSize = True
        Me.rbExportOnce.Location = New System.Drawing.Point(181, 142)
        Me.rbExportOnce.Name = "rbExportOnce"
        Me.rbExportOnce.Size = New System.Drawing.Size(84, 17)
        Me.rbExportOnce.TabIndex = 104
        Me.rbExportOnce.TabStop = True
        Me.rbExportOnce.Text = "Export Once"
        Me.ToolTip1.SetToolTip(Me.rbExportOnce, "Export families to a single Export folder." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Only the first occurence of a family will be exported." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.rbExportOnce.UseVisualStyleBackColor = True
        '
        'rbExportAll
        '
        Me.rbExportAll.AutoSize = True
        Me.rbExportAll.Location = New System.Drawing.Point(181, 165)
        Me.rbExportAll.Name = "rbExportAll"
        Me.rbExportAll.Size = New System.Drawing.Size(69, 17)
        Me.rbExportAll.TabIndex = 105
        Me.rbExportAll.TabStop = True
        Me.rbExportAll.Text = "Export All"
        Me.ToolTip1.SetToolTip(Me.rbExportAll, "Export families to a unique folder for each" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "project file. Export folder will be named " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ProjectName-Exports." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.rbExportAll.UseVisualStyleBackColor = True
        '
        'rbNoFams
        '
        Me.rbNoFams.AutoSize = True
        Me.rbNoFams.Location = New System.Drawing.Point(181, 119)
        Me.rbNoFams.Name = "rbNoFams"
        Me.rbNoFams.Size = New System.Drawing.Size(100, 17)
        Me.rbNoFams.TabIndex = 103
        Me.rbNoFams.TabStop = True
        Me.rbNoFams.Text = "No family export"
        Me.rbNoFams.UseVisualStyleBackColor = True
        '
        'cbPurge
        '
        Me.cbPurge.AutoSize = True
        Me.cbPurge.Checked = True
        Me.cbPurge.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbPurge.Location = New System.Drawing.Point(24, 166)
        Me.cbPurge.Name = "cbPurge"
        Me.cbPurge.Size = New System.Drawing.Size(54, 17)
        Me.cbPurge.TabIndex = 106
        Me.cbPurge.Text = "Purge"
        Me.cbPurge.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.cbPurge, "Purge Files before saving")
        Me.cbPurge.UseVisualStyleBackColor = True
        '
        'healthCheckMultiForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(293, 262)
        Me.Controls.Add(Me.cbPurge)
        Me.Controls.Add(Me.rbExportAll)
        Me.Controls.Add(Me.rbExportOnce)
        Me.Controls.Add(Me.rbNoFams)
        Me.Controls.Add(Me.cmdOpenRep)
        Me.Controls.Add(Me.cbIncWarnings)
        Me.Controls.Add(Me.cbAudit)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.cmdAll)
        Me.Controls.Add(Me.cbSelectFiles)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cbSubdirectories)
        Me.Controls.Add(Me.tbDir)
        Me.Controls.Add(Me.cmdDir)
        Me.HelpProvider1.SetHelpKeyword(Me, "MULTI HEALTH CHECK")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "healthCheckMultiForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Multi Project Heath Check"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cbSelectFiles As CheckBox
    Friend WithEvents Label3 As Label
    Friend WithEvents cbSubdirectories As CheckBox
    Friend WithEvents tbDir As TextBox
    Friend WithEvents cmdDir As Button
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents Cancel As Button
    Friend WithEvents cmdAll As Button
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents cbAudit As CheckBox
    Friend WithEvents cbIncWarnings As CheckBox
    Friend WithEvents cmdOpenRep As Button
    Friend WithEvents rbNoFams As RadioButton
    Friend WithEvents rbExportOnce As RadioButton
    Friend WithEvents rbExportAll As RadioButton
    Friend WithEvents cbPurge As CheckBox
End Class
