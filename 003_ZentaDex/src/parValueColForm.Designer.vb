<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class parValueColForm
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
        Me.cbCreateLeg = New System.Windows.Forms.CheckBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.comboTextStyle = New System.Windows.Forms.ComboBox()
        Me.rbSimplePatName = New System.Windows.Forms.RadioButton()
        Me.rbComplexPatName = New System.Windows.Forms.RadioButton()
        Me.rbValue = New System.Windows.Forms.RadioButton()
        Me.rbParAndVal = New System.Windows.Forms.RadioButton()
        Me.rbFull = New System.Windows.Forms.RadioButton()
        Me.cbLinked = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tbSwatchWidth = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdLegOnly = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cbCreateLeg
        '
        Me.cbCreateLeg.AutoSize = True
        Me.cbCreateLeg.Location = New System.Drawing.Point(44, 52)
        Me.cbCreateLeg.Name = "cbCreateLeg"
        Me.cbCreateLeg.Size = New System.Drawing.Size(142, 17)
        Me.cbCreateLeg.TabIndex = 0
        Me.cbCreateLeg.Text = "Create / Update Legend"
        Me.ToolTip1.SetToolTip(Me.cbCreateLeg, "Create or Update a legend. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Note: There must be at least one legend view" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "already defined in the project.")
        Me.cbCreateLeg.UseVisualStyleBackColor = True
        '
        'comboTextStyle
        '
        Me.comboTextStyle.FormattingEnabled = True
        Me.comboTextStyle.Location = New System.Drawing.Point(12, 147)
        Me.comboTextStyle.Name = "comboTextStyle"
        Me.comboTextStyle.Size = New System.Drawing.Size(175, 21)
        Me.comboTextStyle.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.comboTextStyle, "Text Style used in Legends")
        '
        'rbSimplePatName
        '
        Me.rbSimplePatName.AutoSize = True
        Me.rbSimplePatName.Location = New System.Drawing.Point(17, 19)
        Me.rbSimplePatName.Name = "rbSimplePatName"
        Me.rbSimplePatName.Size = New System.Drawing.Size(56, 17)
        Me.rbSimplePatName.TabIndex = 6
        Me.rbSimplePatName.TabStop = True
        Me.rbSimplePatName.Text = "Simple"
        Me.ToolTip1.SetToolTip(Me.rbSimplePatName, "Names of fill pattern types simply use" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Pattern-Colour (r,g,b)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e.g. Solid-255-0-0")
        Me.rbSimplePatName.UseVisualStyleBackColor = True
        '
        'rbComplexPatName
        '
        Me.rbComplexPatName.AutoSize = True
        Me.rbComplexPatName.Location = New System.Drawing.Point(100, 19)
        Me.rbComplexPatName.Name = "rbComplexPatName"
        Me.rbComplexPatName.Size = New System.Drawing.Size(65, 17)
        Me.rbComplexPatName.TabIndex = 7
        Me.rbComplexPatName.TabStop = True
        Me.rbComplexPatName.Text = "Complex"
        Me.ToolTip1.SetToolTip(Me.rbComplexPatName, "Names of fill pattern types include information" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "about the categories, parameter and the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "value of the parameter. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e.g. Doors-Width = 900")
        Me.rbComplexPatName.UseVisualStyleBackColor = True
        '
        'rbValue
        '
        Me.rbValue.AutoSize = True
        Me.rbValue.Location = New System.Drawing.Point(17, 23)
        Me.rbValue.Name = "rbValue"
        Me.rbValue.Size = New System.Drawing.Size(76, 17)
        Me.rbValue.TabIndex = 0
        Me.rbValue.TabStop = True
        Me.rbValue.Text = "Value Only"
        Me.ToolTip1.SetToolTip(Me.rbValue, "Set legend item text to just the value. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e.g., 900")
        Me.rbValue.UseVisualStyleBackColor = True
        '
        'rbParAndVal
        '
        Me.rbParAndVal.AutoSize = True
        Me.rbParAndVal.Location = New System.Drawing.Point(17, 48)
        Me.rbParAndVal.Name = "rbParAndVal"
        Me.rbParAndVal.Size = New System.Drawing.Size(124, 17)
        Me.rbParAndVal.TabIndex = 1
        Me.rbParAndVal.TabStop = True
        Me.rbParAndVal.Text = "Value and Parameter"
        Me.ToolTip1.SetToolTip(Me.rbParAndVal, "Include both the parameter and its value" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "in legend text entries. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e.g., Width = 900")
        Me.rbParAndVal.UseVisualStyleBackColor = True
        '
        'rbFull
        '
        Me.rbFull.AutoSize = True
        Me.rbFull.Location = New System.Drawing.Point(17, 75)
        Me.rbFull.Name = "rbFull"
        Me.rbFull.Size = New System.Drawing.Size(41, 17)
        Me.rbFull.TabIndex = 2
        Me.rbFull.TabStop = True
        Me.rbFull.Text = "Full"
        Me.ToolTip1.SetToolTip(Me.rbFull, "Legend text items will include the Categories," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Parameter and Value." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e.g., Doors-Width = 900")
        Me.rbFull.UseVisualStyleBackColor = True
        '
        'cbLinked
        '
        Me.cbLinked.AutoSize = True
        Me.cbLinked.Location = New System.Drawing.Point(44, 12)
        Me.cbLinked.Name = "cbLinked"
        Me.cbLinked.Size = New System.Drawing.Size(82, 17)
        Me.cbLinked.TabIndex = 12
        Me.cbLinked.Text = "Linked Files"
        Me.ToolTip1.SetToolTip(Me.cbLinked, "Process linked documents to determine" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "required override filters. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e.g., Check linked documents for used" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Door Widths.")
        Me.cbLinked.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 128)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(109, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Text Style in Legends"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 177)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(117, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Size of Legend Swatch"
        '
        'tbSwatchWidth
        '
        Me.tbSwatchWidth.Location = New System.Drawing.Point(12, 198)
        Me.tbSwatchWidth.Name = "tbSwatchWidth"
        Me.tbSwatchWidth.Size = New System.Drawing.Size(175, 20)
        Me.tbSwatchWidth.TabIndex = 4
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.comboTextStyle)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.tbSwatchWidth)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 75)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(203, 286)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Legend"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.rbFull)
        Me.GroupBox3.Controls.Add(Me.rbParAndVal)
        Me.GroupBox3.Controls.Add(Me.rbValue)
        Me.GroupBox3.Location = New System.Drawing.Point(15, 19)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(172, 105)
        Me.GroupBox3.TabIndex = 11
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Legend Text"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rbSimplePatName)
        Me.GroupBox2.Controls.Add(Me.rbComplexPatName)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 226)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(175, 47)
        Me.GroupBox2.TabIndex = 11
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Fill Pattern Names"
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(12, 421)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(203, 23)
        Me.cmdOK.TabIndex = 9
        Me.cmdOK.Text = "Create Filters and Legend"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(120, 365)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(96, 23)
        Me.cmdCancel.TabIndex = 10
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdLegOnly
        '
        Me.cmdLegOnly.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdLegOnly.Location = New System.Drawing.Point(12, 393)
        Me.cmdLegOnly.Name = "cmdLegOnly"
        Me.cmdLegOnly.Size = New System.Drawing.Size(203, 23)
        Me.cmdLegOnly.TabIndex = 13
        Me.cmdLegOnly.Text = "Create Legend Only"
        Me.ToolTip1.SetToolTip(Me.cmdLegOnly, "Create Legend using existing filters" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "applied to this view")
        Me.cmdLegOnly.UseVisualStyleBackColor = True
        '
        'parValueColForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(228, 450)
        Me.Controls.Add(Me.cmdLegOnly)
        Me.Controls.Add(Me.cbLinked)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cbCreateLeg)
        Me.HelpProvider1.SetHelpKeyword(Me, "PARAMETER VALUE COLOURISER")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "parValueColForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Parameter Colouriser"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cbCreateLeg As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents comboTextStyle As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbSwatchWidth As System.Windows.Forms.TextBox
    Friend WithEvents rbSimplePatName As System.Windows.Forms.RadioButton
    Friend WithEvents rbComplexPatName As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents rbFull As System.Windows.Forms.RadioButton
    Friend WithEvents rbParAndVal As System.Windows.Forms.RadioButton
    Friend WithEvents rbValue As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cbLinked As System.Windows.Forms.CheckBox
    Friend WithEvents cmdLegOnly As System.Windows.Forms.Button
End Class
