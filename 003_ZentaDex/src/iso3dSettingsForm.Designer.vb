<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class iso3dSettingsForm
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
        Me.components = New System.ComponentModel.Container
        Me.rbDistance = New System.Windows.Forms.RadioButton
        Me.rbPercent = New System.Windows.Forms.RadioButton
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.tbPercent = New System.Windows.Forms.TextBox
        Me.tbDistance = New System.Windows.Forms.TextBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.rbReverse = New System.Windows.Forms.RadioButton
        Me.rbIsolate = New System.Windows.Forms.RadioButton
        Me.rbSelect = New System.Windows.Forms.RadioButton
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.rbTemp = New System.Windows.Forms.RadioButton
        Me.rbTempAuto = New System.Windows.Forms.RadioButton
        Me.cbPrompt = New System.Windows.Forms.CheckBox
        Me.cbView3dAuto = New System.Windows.Forms.CheckBox
        Me.cbIgnoreRevit = New System.Windows.Forms.CheckBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.cmdEnable = New System.Windows.Forms.Button
        Me.grpNamOptions = New System.Windows.Forms.GroupBox
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.grpNamOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'rbDistance
        '
        Me.rbDistance.AutoSize = True
        Me.rbDistance.Location = New System.Drawing.Point(22, 30)
        Me.rbDistance.Name = "rbDistance"
        Me.rbDistance.Size = New System.Drawing.Size(67, 17)
        Me.rbDistance.TabIndex = 0
        Me.rbDistance.TabStop = True
        Me.rbDistance.Text = "Distance"
        Me.ToolTip1.SetToolTip(Me.rbDistance, "Use a specified distance to enlarge the view bounding box")
        Me.rbDistance.UseVisualStyleBackColor = True
        '
        'rbPercent
        '
        Me.rbPercent.AutoSize = True
        Me.rbPercent.Location = New System.Drawing.Point(22, 80)
        Me.rbPercent.Name = "rbPercent"
        Me.rbPercent.Size = New System.Drawing.Size(80, 17)
        Me.rbPercent.TabIndex = 1
        Me.rbPercent.TabStop = True
        Me.rbPercent.Text = "Percentage"
        Me.ToolTip1.SetToolTip(Me.rbPercent, "Use a percentage to increase the bounding box")
        Me.rbPercent.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.tbPercent)
        Me.GroupBox1.Controls.Add(Me.tbDistance)
        Me.GroupBox1.Controls.Add(Me.rbDistance)
        Me.GroupBox1.Controls.Add(Me.rbPercent)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(136, 143)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Section Box Border"
        '
        'tbPercent
        '
        Me.tbPercent.Location = New System.Drawing.Point(52, 103)
        Me.tbPercent.Name = "tbPercent"
        Me.tbPercent.Size = New System.Drawing.Size(59, 20)
        Me.tbPercent.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.tbPercent, "Precentage increase value")
        '
        'tbDistance
        '
        Me.tbDistance.Location = New System.Drawing.Point(52, 54)
        Me.tbDistance.Name = "tbDistance"
        Me.tbDistance.Size = New System.Drawing.Size(59, 20)
        Me.tbDistance.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.tbDistance, "Bounding box increase distance")
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rbReverse)
        Me.GroupBox2.Controls.Add(Me.rbIsolate)
        Me.GroupBox2.Controls.Add(Me.rbSelect)
        Me.GroupBox2.Location = New System.Drawing.Point(163, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(174, 143)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Item Display"
        '
        'rbReverse
        '
        Me.rbReverse.AutoSize = True
        Me.rbReverse.Location = New System.Drawing.Point(22, 101)
        Me.rbReverse.Name = "rbReverse"
        Me.rbReverse.Size = New System.Drawing.Size(112, 17)
        Me.rbReverse.TabIndex = 2
        Me.rbReverse.TabStop = True
        Me.rbReverse.Text = "Reverse Selection"
        Me.rbReverse.UseVisualStyleBackColor = True
        '
        'rbIsolate
        '
        Me.rbIsolate.AutoSize = True
        Me.rbIsolate.Location = New System.Drawing.Point(22, 63)
        Me.rbIsolate.Name = "rbIsolate"
        Me.rbIsolate.Size = New System.Drawing.Size(135, 17)
        Me.rbIsolate.TabIndex = 1
        Me.rbIsolate.TabStop = True
        Me.rbIsolate.Text = "Isolate items in 3d View"
        Me.ToolTip1.SetToolTip(Me.rbIsolate, "Isolate items in the 3d view")
        Me.rbIsolate.UseVisualStyleBackColor = True
        '
        'rbSelect
        '
        Me.rbSelect.AutoSize = True
        Me.rbSelect.Location = New System.Drawing.Point(22, 27)
        Me.rbSelect.Name = "rbSelect"
        Me.rbSelect.Size = New System.Drawing.Size(83, 17)
        Me.rbSelect.TabIndex = 0
        Me.rbSelect.TabStop = True
        Me.rbSelect.Text = "Select Items"
        Me.ToolTip1.SetToolTip(Me.rbSelect, "Select items in the isolated 3d view")
        Me.rbSelect.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(356, 95)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(356, 132)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'rbTemp
        '
        Me.rbTemp.AutoSize = True
        Me.rbTemp.Location = New System.Drawing.Point(13, 37)
        Me.rbTemp.Name = "rbTemp"
        Me.rbTemp.Size = New System.Drawing.Size(99, 17)
        Me.rbTemp.TabIndex = 0
        Me.rbTemp.TabStop = True
        Me.rbTemp.Text = "Use temp name"
        Me.ToolTip1.SetToolTip(Me.rbTemp, "Use the default temporary view name")
        Me.rbTemp.UseVisualStyleBackColor = True
        '
        'rbTempAuto
        '
        Me.rbTempAuto.AutoSize = True
        Me.rbTempAuto.Location = New System.Drawing.Point(13, 60)
        Me.rbTempAuto.Name = "rbTempAuto"
        Me.rbTempAuto.Size = New System.Drawing.Size(123, 17)
        Me.rbTempAuto.TabIndex = 1
        Me.rbTempAuto.TabStop = True
        Me.rbTempAuto.Text = "Auto Increment temp"
        Me.ToolTip1.SetToolTip(Me.rbTempAuto, "When creating views if the new name" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "already exists then increment the name" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "to the next available number.")
        Me.rbTempAuto.UseVisualStyleBackColor = True
        '
        'cbPrompt
        '
        Me.cbPrompt.AutoSize = True
        Me.cbPrompt.Location = New System.Drawing.Point(13, 83)
        Me.cbPrompt.Name = "cbPrompt"
        Me.cbPrompt.Size = New System.Drawing.Size(59, 17)
        Me.cbPrompt.TabIndex = 2
        Me.cbPrompt.Text = "Prompt"
        Me.ToolTip1.SetToolTip(Me.cbPrompt, "Prompt for view names when new views" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "are created by Revit or ARUti" & _
                "ls.")
        Me.cbPrompt.UseVisualStyleBackColor = True
        '
        'cbView3dAuto
        '
        Me.cbView3dAuto.AutoSize = True
        Me.cbView3dAuto.Location = New System.Drawing.Point(13, 106)
        Me.cbView3dAuto.Name = "cbView3dAuto"
        Me.cbView3dAuto.Size = New System.Drawing.Size(132, 17)
        Me.cbView3dAuto.TabIndex = 3
        Me.cbView3dAuto.Text = "View to 3d Auto Name"
        Me.ToolTip1.SetToolTip(Me.cbView3dAuto, "When using ""View to 3D"" name the 3d view " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "using the current view na" & _
                "me as a starting point." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.cbView3dAuto.UseVisualStyleBackColor = True
        '
        'cbIgnoreRevit
        '
        Me.cbIgnoreRevit.AutoSize = True
        Me.cbIgnoreRevit.Location = New System.Drawing.Point(13, 14)
        Me.cbIgnoreRevit.Name = "cbIgnoreRevit"
        Me.cbIgnoreRevit.Size = New System.Drawing.Size(115, 17)
        Me.cbIgnoreRevit.TabIndex = 4
        Me.cbIgnoreRevit.Text = "Ignore Revit Views"
        Me.ToolTip1.SetToolTip(Me.cbIgnoreRevit, "Ignore any views created via native commands" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e.g., Duplicate V" & _
                "iew")
        Me.cbIgnoreRevit.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.grpNamOptions)
        Me.GroupBox3.Controls.Add(Me.cmdEnable)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 161)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(325, 156)
        Me.GroupBox3.TabIndex = 6
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "View Naming"
        '
        'cmdEnable
        '
        Me.cmdEnable.Location = New System.Drawing.Point(7, 27)
        Me.cmdEnable.Name = "cmdEnable"
        Me.cmdEnable.Size = New System.Drawing.Size(129, 23)
        Me.cmdEnable.TabIndex = 5
        Me.cmdEnable.Text = "Enable"
        Me.ToolTip1.SetToolTip(Me.cmdEnable, "Enable / Disable Dynamic View Renaming")
        Me.cmdEnable.UseVisualStyleBackColor = True
        '
        'grpNamOptions
        '
        Me.grpNamOptions.Controls.Add(Me.cbView3dAuto)
        Me.grpNamOptions.Controls.Add(Me.cbIgnoreRevit)
        Me.grpNamOptions.Controls.Add(Me.rbTemp)
        Me.grpNamOptions.Controls.Add(Me.rbTempAuto)
        Me.grpNamOptions.Controls.Add(Me.cbPrompt)
        Me.grpNamOptions.Location = New System.Drawing.Point(162, 19)
        Me.grpNamOptions.Name = "grpNamOptions"
        Me.grpNamOptions.Size = New System.Drawing.Size(157, 129)
        Me.grpNamOptions.TabIndex = 6
        Me.grpNamOptions.TabStop = False
        '
        'iso3dSettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(448, 329)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "ISOLATE 3D SETTINGS")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "iso3dSettingsForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Isolate 3D / View Naming Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.grpNamOptions.ResumeLayout(False)
        Me.grpNamOptions.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rbDistance As System.Windows.Forms.RadioButton
    Friend WithEvents rbPercent As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents tbPercent As System.Windows.Forms.TextBox
    Friend WithEvents tbDistance As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents rbReverse As System.Windows.Forms.RadioButton
    Friend WithEvents rbIsolate As System.Windows.Forms.RadioButton
    Friend WithEvents rbSelect As System.Windows.Forms.RadioButton
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents cbPrompt As System.Windows.Forms.CheckBox
    Friend WithEvents rbTempAuto As System.Windows.Forms.RadioButton
    Friend WithEvents rbTemp As System.Windows.Forms.RadioButton
    Friend WithEvents cbView3dAuto As System.Windows.Forms.CheckBox
    Friend WithEvents cbIgnoreRevit As System.Windows.Forms.CheckBox
    Friend WithEvents cmdEnable As System.Windows.Forms.Button
    Friend WithEvents grpNamOptions As System.Windows.Forms.GroupBox
End Class
