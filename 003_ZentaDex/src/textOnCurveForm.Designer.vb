<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class textOnCurveForm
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
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.label1 = New System.Windows.Forms.Label()
        Me.tbText = New System.Windows.Forms.TextBox()
        Me.tbOffset = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.comboTextStyle = New System.Windows.Forms.ComboBox()
        Me.rbEqual = New System.Windows.Forms.RadioButton()
        Me.rbNorm = New System.Windows.Forms.RadioButton()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tbSetSpace = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.rbSetSpace = New System.Windows.Forms.RadioButton()
        Me.cmdRedo = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.tbFactor = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cbModelText = New System.Windows.Forms.CheckBox()
        Me.cmdTagRoom = New System.Windows.Forms.Button()
        Me.cmdTagRooms = New System.Windows.Forms.Button()
        Me.nsAng = New System.Windows.Forms.NumericUpDown()
        Me.cmdUpdNames = New System.Windows.Forms.Button()
        Me.cmdupdateStyle = New System.Windows.Forms.Button()
        Me.cmdTagArea = New System.Windows.Forms.Button()
        Me.cmdTagAreas = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.tbModelTextHeight = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.tbModelTextDepth = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.tbElev = New System.Windows.Forms.TextBox()
        Me.comboLetterType = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.cbIncLinks = New System.Windows.Forms.CheckBox()
        CType(Me.nsAng, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(9, 8)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(28, 13)
        Me.label1.TabIndex = 0
        Me.label1.Text = "Text"
        '
        'tbText
        '
        Me.tbText.Location = New System.Drawing.Point(26, 33)
        Me.tbText.Name = "tbText"
        Me.tbText.Size = New System.Drawing.Size(121, 20)
        Me.tbText.TabIndex = 1
        Me.tbText.Text = "Sample Text"
        '
        'tbOffset
        '
        Me.tbOffset.Location = New System.Drawing.Point(27, 78)
        Me.tbOffset.Name = "tbOffset"
        Me.tbOffset.Size = New System.Drawing.Size(120, 20)
        Me.tbOffset.TabIndex = 3
        Me.tbOffset.Text = "0"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 62)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Offset"
        Me.ToolTip1.SetToolTip(Me.Label2, "Offset from curve in project units")
        '
        'comboTextStyle
        '
        Me.comboTextStyle.FormattingEnabled = True
        Me.comboTextStyle.Location = New System.Drawing.Point(16, 24)
        Me.comboTextStyle.Name = "comboTextStyle"
        Me.comboTextStyle.Size = New System.Drawing.Size(121, 21)
        Me.comboTextStyle.TabIndex = 4
        '
        'rbEqual
        '
        Me.rbEqual.AutoSize = True
        Me.rbEqual.Checked = True
        Me.rbEqual.Location = New System.Drawing.Point(8, 20)
        Me.rbEqual.Name = "rbEqual"
        Me.rbEqual.Size = New System.Drawing.Size(52, 17)
        Me.rbEqual.TabIndex = 6
        Me.rbEqual.TabStop = True
        Me.rbEqual.Text = "Equal"
        Me.ToolTip1.SetToolTip(Me.rbEqual, "Space text equally along line")
        Me.rbEqual.UseVisualStyleBackColor = True
        '
        'rbNorm
        '
        Me.rbNorm.AutoSize = True
        Me.rbNorm.Location = New System.Drawing.Point(8, 44)
        Me.rbNorm.Name = "rbNorm"
        Me.rbNorm.Size = New System.Drawing.Size(58, 17)
        Me.rbNorm.TabIndex = 7
        Me.rbNorm.Text = "Normal"
        Me.ToolTip1.SetToolTip(Me.rbNorm, "Space text along line normally")
        Me.rbNorm.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(22, 128)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(74, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Fixed Spacing"
        '
        'tbSetSpace
        '
        Me.tbSetSpace.Location = New System.Drawing.Point(26, 143)
        Me.tbSetSpace.Name = "tbSetSpace"
        Me.tbSetSpace.Size = New System.Drawing.Size(74, 20)
        Me.tbSetSpace.TabIndex = 9
        Me.ToolTip1.SetToolTip(Me.tbSetSpace, "Space characters along curve by this project unit")
        '
        'rbSetSpace
        '
        Me.rbSetSpace.AutoSize = True
        Me.rbSetSpace.Location = New System.Drawing.Point(8, 107)
        Me.rbSetSpace.Name = "rbSetSpace"
        Me.rbSetSpace.Size = New System.Drawing.Size(92, 17)
        Me.rbSetSpace.TabIndex = 10
        Me.rbSetSpace.Text = "Fixed Spacing"
        Me.ToolTip1.SetToolTip(Me.rbSetSpace, "Space text along line normally")
        Me.rbSetSpace.UseVisualStyleBackColor = True
        '
        'cmdRedo
        '
        Me.cmdRedo.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdRedo.Location = New System.Drawing.Point(138, 311)
        Me.cmdRedo.Name = "cmdRedo"
        Me.cmdRedo.Size = New System.Drawing.Size(90, 23)
        Me.cmdRedo.TabIndex = 11
        Me.cmdRedo.Text = "Redo"
        Me.ToolTip1.SetToolTip(Me.cmdRedo, "Redo text with changed spacing values")
        Me.cmdRedo.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(234, 311)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(90, 23)
        Me.cmdOK.TabIndex = 13
        Me.cmdOK.Text = "Place"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Select curve to place text along")
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'tbFactor
        '
        Me.tbFactor.Location = New System.Drawing.Point(26, 82)
        Me.tbFactor.Name = "tbFactor"
        Me.tbFactor.Size = New System.Drawing.Size(74, 20)
        Me.tbFactor.TabIndex = 16
        Me.ToolTip1.SetToolTip(Me.tbFactor, "Adjust the spacing of cahracters by this factor")
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(23, 64)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(37, 13)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "Factor"
        Me.ToolTip1.SetToolTip(Me.Label5, "A factor to increase / decrease spacing factor." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "A factor of 1 is the" &
        " default. Alter this by very small" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "amounts. ")
        '
        'cbModelText
        '
        Me.cbModelText.AutoSize = True
        Me.cbModelText.Location = New System.Drawing.Point(12, 25)
        Me.cbModelText.Margin = New System.Windows.Forms.Padding(2)
        Me.cbModelText.Name = "cbModelText"
        Me.cbModelText.Size = New System.Drawing.Size(101, 17)
        Me.cbModelText.TabIndex = 17
        Me.cbModelText.Text = "Use Model Text"
        Me.ToolTip1.SetToolTip(Me.cbModelText, "Text should be done as model text" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This only works in plan v" &
        "iews. Letters placed " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "vertically. ")
        Me.cbModelText.UseVisualStyleBackColor = True
        '
        'cmdTagRoom
        '
        Me.cmdTagRoom.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdTagRoom.Location = New System.Drawing.Point(13, 25)
        Me.cmdTagRoom.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdTagRoom.Name = "cmdTagRoom"
        Me.cmdTagRoom.Size = New System.Drawing.Size(87, 23)
        Me.cmdTagRoom.TabIndex = 26
        Me.cmdTagRoom.Text = "Tag Room"
        Me.ToolTip1.SetToolTip(Me.cmdTagRoom, "Tag rooms with Model Text by picking")
        Me.cmdTagRoom.UseVisualStyleBackColor = True
        '
        'cmdTagRooms
        '
        Me.cmdTagRooms.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdTagRooms.Location = New System.Drawing.Point(13, 50)
        Me.cmdTagRooms.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdTagRooms.Name = "cmdTagRooms"
        Me.cmdTagRooms.Size = New System.Drawing.Size(87, 23)
        Me.cmdTagRooms.TabIndex = 27
        Me.cmdTagRooms.Text = "Tag Rooms"
        Me.ToolTip1.SetToolTip(Me.cmdTagRooms, "Tag all rooms with Model Text")
        Me.cmdTagRooms.UseVisualStyleBackColor = True
        '
        'nsAng
        '
        Me.nsAng.Location = New System.Drawing.Point(51, 188)
        Me.nsAng.Margin = New System.Windows.Forms.Padding(2)
        Me.nsAng.Maximum = New Decimal(New Integer() {90, 0, 0, 0})
        Me.nsAng.Name = "nsAng"
        Me.nsAng.Size = New System.Drawing.Size(49, 20)
        Me.nsAng.TabIndex = 28
        Me.ToolTip1.SetToolTip(Me.nsAng, "Angle of text for room tagging")
        '
        'cmdUpdNames
        '
        Me.cmdUpdNames.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdUpdNames.Location = New System.Drawing.Point(13, 228)
        Me.cmdUpdNames.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdUpdNames.Name = "cmdUpdNames"
        Me.cmdUpdNames.Size = New System.Drawing.Size(87, 23)
        Me.cmdUpdNames.TabIndex = 30
        Me.cmdUpdNames.Text = "Update Names"
        Me.ToolTip1.SetToolTip(Me.cmdUpdNames, "Update text in existing tag items")
        Me.cmdUpdNames.UseVisualStyleBackColor = True
        '
        'cmdupdateStyle
        '
        Me.cmdupdateStyle.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdupdateStyle.Location = New System.Drawing.Point(13, 252)
        Me.cmdupdateStyle.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdupdateStyle.Name = "cmdupdateStyle"
        Me.cmdupdateStyle.Size = New System.Drawing.Size(87, 23)
        Me.cmdupdateStyle.TabIndex = 31
        Me.cmdupdateStyle.Text = "Update Style"
        Me.ToolTip1.SetToolTip(Me.cmdupdateStyle, "Update text and style of existing tag items" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "eg. Update " &
        "height, depth, and offset values of all " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "existing tags")
        Me.cmdupdateStyle.UseVisualStyleBackColor = True
        '
        'cmdTagArea
        '
        Me.cmdTagArea.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdTagArea.Location = New System.Drawing.Point(13, 89)
        Me.cmdTagArea.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdTagArea.Name = "cmdTagArea"
        Me.cmdTagArea.Size = New System.Drawing.Size(87, 23)
        Me.cmdTagArea.TabIndex = 32
        Me.cmdTagArea.Text = "Tag Area"
        Me.ToolTip1.SetToolTip(Me.cmdTagArea, "Tag Areas with Model Text by picking")
        Me.cmdTagArea.UseVisualStyleBackColor = True
        '
        'cmdTagAreas
        '
        Me.cmdTagAreas.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdTagAreas.Location = New System.Drawing.Point(13, 114)
        Me.cmdTagAreas.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdTagAreas.Name = "cmdTagAreas"
        Me.cmdTagAreas.Size = New System.Drawing.Size(87, 23)
        Me.cmdTagAreas.TabIndex = 33
        Me.cmdTagAreas.Text = "Tag Areas"
        Me.ToolTip1.SetToolTip(Me.cmdTagAreas, "Tag all areas with Model Text")
        Me.cmdTagAreas.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(372, 311)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(90, 23)
        Me.cmdCancel.TabIndex = 14
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'tbModelTextHeight
        '
        Me.tbModelTextHeight.Location = New System.Drawing.Point(27, 109)
        Me.tbModelTextHeight.Margin = New System.Windows.Forms.Padding(2)
        Me.tbModelTextHeight.Name = "tbModelTextHeight"
        Me.tbModelTextHeight.Size = New System.Drawing.Size(75, 20)
        Me.tbModelTextHeight.TabIndex = 18
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 93)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(94, 13)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "Model Text Height"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(10, 131)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(92, 13)
        Me.Label7.TabIndex = 21
        Me.Label7.Text = "Model Text Depth"
        '
        'tbModelTextDepth
        '
        Me.tbModelTextDepth.Location = New System.Drawing.Point(27, 147)
        Me.tbModelTextDepth.Margin = New System.Windows.Forms.Padding(2)
        Me.tbModelTextDepth.Name = "tbModelTextDepth"
        Me.tbModelTextDepth.Size = New System.Drawing.Size(75, 20)
        Me.tbModelTextDepth.TabIndex = 20
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(10, 175)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(87, 13)
        Me.Label8.TabIndex = 23
        Me.Label8.Text = "Offset from Level"
        '
        'tbElev
        '
        Me.tbElev.Location = New System.Drawing.Point(27, 191)
        Me.tbElev.Margin = New System.Windows.Forms.Padding(2)
        Me.tbElev.Name = "tbElev"
        Me.tbElev.Size = New System.Drawing.Size(75, 20)
        Me.tbElev.TabIndex = 22
        '
        'comboLetterType
        '
        Me.comboLetterType.FormattingEnabled = True
        Me.comboLetterType.Location = New System.Drawing.Point(27, 70)
        Me.comboLetterType.Name = "comboLetterType"
        Me.comboLetterType.Size = New System.Drawing.Size(121, 21)
        Me.comboLetterType.TabIndex = 24
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(10, 53)
        Me.Label9.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(103, 13)
        Me.Label9.TabIndex = 25
        Me.Label9.Text = """Letter"" Family Type"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(10, 171)
        Me.Label10.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(56, 13)
        Me.Label10.TabIndex = 29
        Me.Label10.Text = "Tag Angle"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbEqual)
        Me.GroupBox1.Controls.Add(Me.rbNorm)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.tbSetSpace)
        Me.GroupBox1.Controls.Add(Me.rbSetSpace)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.tbFactor)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 120)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Size = New System.Drawing.Size(135, 176)
        Me.GroupBox1.TabIndex = 30
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Spacing"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cbModelText)
        Me.GroupBox2.Controls.Add(Me.tbModelTextHeight)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.tbModelTextDepth)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.tbElev)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.comboLetterType)
        Me.GroupBox2.Location = New System.Drawing.Point(164, 72)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox2.Size = New System.Drawing.Size(159, 224)
        Me.GroupBox2.TabIndex = 31
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Model Text"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cbIncLinks)
        Me.GroupBox3.Controls.Add(Me.cmdTagArea)
        Me.GroupBox3.Controls.Add(Me.cmdTagAreas)
        Me.GroupBox3.Controls.Add(Me.cmdupdateStyle)
        Me.GroupBox3.Controls.Add(Me.cmdUpdNames)
        Me.GroupBox3.Controls.Add(Me.cmdTagRoom)
        Me.GroupBox3.Controls.Add(Me.cmdTagRooms)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.nsAng)
        Me.GroupBox3.Location = New System.Drawing.Point(345, 11)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox3.Size = New System.Drawing.Size(117, 285)
        Me.GroupBox3.TabIndex = 26
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Tag Spaces"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.comboTextStyle)
        Me.GroupBox4.Location = New System.Drawing.Point(164, 8)
        Me.GroupBox4.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox4.Size = New System.Drawing.Size(159, 60)
        Me.GroupBox4.TabIndex = 32
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Annotative Text Style"
        '
        'cbIncLinks
        '
        Me.cbIncLinks.AutoSize = True
        Me.cbIncLinks.Location = New System.Drawing.Point(13, 146)
        Me.cbIncLinks.Name = "cbIncLinks"
        Me.cbIncLinks.Size = New System.Drawing.Size(89, 17)
        Me.cbIncLinks.TabIndex = 34
        Me.cbIncLinks.Text = "Include Links"
        Me.ToolTip1.SetToolTip(Me.cbIncLinks, "Include spaces in linked files")
        Me.cbIncLinks.UseVisualStyleBackColor = True
        '
        'textOnCurveForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(472, 342)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdRedo)
        Me.Controls.Add(Me.tbOffset)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.tbText)
        Me.Controls.Add(Me.label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpProvider1.SetHelpKeyword(Me, "Text On Curve")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "textOnCurveForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Text Along Curve"
        CType(Me.nsAng, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents tbText As System.Windows.Forms.TextBox
    Friend WithEvents tbOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents comboTextStyle As System.Windows.Forms.ComboBox
    Friend WithEvents rbEqual As System.Windows.Forms.RadioButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents rbNorm As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbSetSpace As TextBox
    Friend WithEvents rbSetSpace As RadioButton
    Friend WithEvents cmdRedo As Button
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button
    Friend WithEvents tbFactor As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents cbModelText As CheckBox
    Friend WithEvents tbModelTextHeight As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents tbModelTextDepth As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents tbElev As TextBox
    Friend WithEvents comboLetterType As ComboBox
    Friend WithEvents Label9 As Label
    Friend WithEvents cmdTagRoom As Button
    Friend WithEvents cmdTagRooms As Button
    Friend WithEvents nsAng As NumericUpDown
    Friend WithEvents Label10 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents cmdupdateStyle As Button
    Friend WithEvents cmdUpdNames As Button
    Friend WithEvents cmdTagArea As Button
    Friend WithEvents cmdTagAreas As Button
    Friend WithEvents cbIncLinks As CheckBox
End Class
