<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TextForm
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
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbMM = New System.Windows.Forms.CheckBox()
        Me.cbReplace = New System.Windows.Forms.CheckBox()
        Me.tbTo = New System.Windows.Forms.TextBox()
        Me.tbFrom = New System.Windows.Forms.TextBox()
        Me.cbStartUpper = New System.Windows.Forms.CheckBox()
        Me.cbAddMatCode = New System.Windows.Forms.CheckBox()
        Me.cbPrefix = New System.Windows.Forms.CheckBox()
        Me.tbPrefix = New System.Windows.Forms.TextBox()
        Me.cbMaterials = New System.Windows.Forms.CheckBox()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.OK = New System.Windows.Forms.Button()
        Me.cbFamilyNames = New System.Windows.Forms.CheckBox()
        Me.cbViews = New System.Windows.Forms.CheckBox()
        Me.cbNotes = New System.Windows.Forms.CheckBox()
        Me.rbCaseProper = New System.Windows.Forms.RadioButton()
        Me.rbCaseLower = New System.Windows.Forms.RadioButton()
        Me.rbCaseUpper = New System.Windows.Forms.RadioButton()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.cbSelectViews = New System.Windows.Forms.CheckBox()
        Me.cbRooms = New System.Windows.Forms.CheckBox()
        Me.cbPars = New System.Windows.Forms.CheckBox()
        Me.cbMatName = New System.Windows.Forms.CheckBox()
        Me.rbCaseNone = New System.Windows.Forms.RadioButton()
        Me.tbSepCnt = New System.Windows.Forms.TextBox()
        Me.tbSepChars = New System.Windows.Forms.TextBox()
        Me.cbScale = New System.Windows.Forms.CheckBox()
        Me.cbViewType = New System.Windows.Forms.CheckBox()
        Me.cmdCurView = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'cbMM
        '
        Me.cbMM.AutoSize = True
        Me.cbMM.Checked = True
        Me.cbMM.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbMM.Location = New System.Drawing.Point(17, 256)
        Me.cbMM.Name = "cbMM"
        Me.cbMM.Size = New System.Drawing.Size(89, 17)
        Me.cbMM.TabIndex = 35
        Me.cbMM.Text = "mm as LCase"
        Me.ToolTip1.SetToolTip(Me.cbMM, "Keep millimetres as lower case")
        Me.cbMM.UseVisualStyleBackColor = True
        '
        'cbReplace
        '
        Me.cbReplace.AutoSize = True
        Me.cbReplace.Location = New System.Drawing.Point(17, 21)
        Me.cbReplace.Name = "cbReplace"
        Me.cbReplace.Size = New System.Drawing.Size(90, 17)
        Me.cbReplace.TabIndex = 15
        Me.cbReplace.Text = "Replace Text"
        Me.ToolTip1.SetToolTip(Me.cbReplace, "Replace text string as defined above")
        Me.cbReplace.UseVisualStyleBackColor = True
        '
        'tbTo
        '
        Me.tbTo.Location = New System.Drawing.Point(67, 79)
        Me.tbTo.Name = "tbTo"
        Me.tbTo.Size = New System.Drawing.Size(111, 20)
        Me.tbTo.TabIndex = 17
        Me.ToolTip1.SetToolTip(Me.tbTo, "Change to this string")
        '
        'tbFrom
        '
        Me.tbFrom.Location = New System.Drawing.Point(67, 48)
        Me.tbFrom.Name = "tbFrom"
        Me.tbFrom.Size = New System.Drawing.Size(111, 20)
        Me.tbFrom.TabIndex = 15
        Me.ToolTip1.SetToolTip(Me.tbFrom, "Replace this string")
        '
        'cbStartUpper
        '
        Me.cbStartUpper.AutoSize = True
        Me.cbStartUpper.Location = New System.Drawing.Point(18, 118)
        Me.cbStartUpper.Name = "cbStartUpper"
        Me.cbStartUpper.Size = New System.Drawing.Size(119, 17)
        Me.cbStartUpper.TabIndex = 32
        Me.cbStartUpper.Text = "Start to Upper Case"
        Me.ToolTip1.SetToolTip(Me.cbStartUpper, "Change case of letters up to first underscore (<6 characters) to uppercase")
        Me.cbStartUpper.UseVisualStyleBackColor = True
        '
        'cbAddMatCode
        '
        Me.cbAddMatCode.AutoSize = True
        Me.cbAddMatCode.Location = New System.Drawing.Point(35, 23)
        Me.cbAddMatCode.Name = "cbAddMatCode"
        Me.cbAddMatCode.Size = New System.Drawing.Size(111, 17)
        Me.cbAddMatCode.TabIndex = 31
        Me.cbAddMatCode.Text = "Add material code"
        Me.ToolTip1.SetToolTip(Me.cbAddMatCode, "Add the material code to the start of material names")
        Me.cbAddMatCode.UseVisualStyleBackColor = True
        '
        'cbPrefix
        '
        Me.cbPrefix.AutoSize = True
        Me.cbPrefix.Location = New System.Drawing.Point(17, 202)
        Me.cbPrefix.Name = "cbPrefix"
        Me.cbPrefix.Size = New System.Drawing.Size(73, 17)
        Me.cbPrefix.TabIndex = 30
        Me.cbPrefix.Text = "Add prefix"
        Me.ToolTip1.SetToolTip(Me.cbPrefix, "Add defined prefix to items. Not notes, or material properties")
        Me.cbPrefix.UseVisualStyleBackColor = True
        '
        'tbPrefix
        '
        Me.tbPrefix.Location = New System.Drawing.Point(66, 226)
        Me.tbPrefix.Name = "tbPrefix"
        Me.tbPrefix.Size = New System.Drawing.Size(111, 20)
        Me.tbPrefix.TabIndex = 29
        Me.tbPrefix.Text = "ARM_"
        Me.ToolTip1.SetToolTip(Me.tbPrefix, "Add this prefix to items")
        '
        'cbMaterials
        '
        Me.cbMaterials.AutoSize = True
        Me.cbMaterials.Checked = True
        Me.cbMaterials.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbMaterials.Location = New System.Drawing.Point(21, 160)
        Me.cbMaterials.Name = "cbMaterials"
        Me.cbMaterials.Size = New System.Drawing.Size(115, 17)
        Me.cbMaterials.TabIndex = 28
        Me.cbMaterials.Text = "Material Definitions"
        Me.ToolTip1.SetToolTip(Me.cbMaterials, "Change case of Material name, description, manufacturer, model, etc")
        Me.cbMaterials.UseVisualStyleBackColor = True
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(221, 423)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 27
        Me.Cancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.Cancel, "Cancel the command")
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'OK
        '
        Me.OK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK.Location = New System.Drawing.Point(311, 423)
        Me.OK.Name = "OK"
        Me.OK.Size = New System.Drawing.Size(75, 23)
        Me.OK.TabIndex = 26
        Me.OK.Text = "OK"
        Me.ToolTip1.SetToolTip(Me.OK, "Run the command")
        Me.OK.UseVisualStyleBackColor = True
        '
        'cbFamilyNames
        '
        Me.cbFamilyNames.AutoSize = True
        Me.cbFamilyNames.Location = New System.Drawing.Point(21, 101)
        Me.cbFamilyNames.Name = "cbFamilyNames"
        Me.cbFamilyNames.Size = New System.Drawing.Size(63, 17)
        Me.cbFamilyNames.TabIndex = 24
        Me.cbFamilyNames.Text = "Families"
        Me.ToolTip1.SetToolTip(Me.cbFamilyNames, "Change case of Family names and Types")
        Me.cbFamilyNames.UseVisualStyleBackColor = True
        '
        'cbViews
        '
        Me.cbViews.AutoSize = True
        Me.cbViews.Location = New System.Drawing.Point(21, 72)
        Me.cbViews.Name = "cbViews"
        Me.cbViews.Size = New System.Drawing.Size(85, 17)
        Me.cbViews.TabIndex = 23
        Me.cbViews.Text = "View Names"
        Me.ToolTip1.SetToolTip(Me.cbViews, "Change case of view names in Browser and on sheets")
        Me.cbViews.UseVisualStyleBackColor = True
        '
        'cbNotes
        '
        Me.cbNotes.AutoSize = True
        Me.cbNotes.Location = New System.Drawing.Point(23, 26)
        Me.cbNotes.Name = "cbNotes"
        Me.cbNotes.Size = New System.Drawing.Size(54, 17)
        Me.cbNotes.TabIndex = 22
        Me.cbNotes.Text = "Notes"
        Me.ToolTip1.SetToolTip(Me.cbNotes, "Change case of drawing notes case")
        Me.cbNotes.UseVisualStyleBackColor = True
        '
        'rbCaseProper
        '
        Me.rbCaseProper.AutoSize = True
        Me.rbCaseProper.Location = New System.Drawing.Point(27, 110)
        Me.rbCaseProper.Name = "rbCaseProper"
        Me.rbCaseProper.Size = New System.Drawing.Size(83, 17)
        Me.rbCaseProper.TabIndex = 2
        Me.rbCaseProper.Text = "Proper Case"
        Me.ToolTip1.SetToolTip(Me.rbCaseProper, "Change text to Proper case")
        Me.rbCaseProper.UseVisualStyleBackColor = True
        '
        'rbCaseLower
        '
        Me.rbCaseLower.AutoSize = True
        Me.rbCaseLower.Location = New System.Drawing.Point(27, 69)
        Me.rbCaseLower.Name = "rbCaseLower"
        Me.rbCaseLower.Size = New System.Drawing.Size(81, 17)
        Me.rbCaseLower.TabIndex = 1
        Me.rbCaseLower.Text = "Lower Case"
        Me.ToolTip1.SetToolTip(Me.rbCaseLower, "Change text to lowercase")
        Me.rbCaseLower.UseVisualStyleBackColor = True
        '
        'rbCaseUpper
        '
        Me.rbCaseUpper.AutoSize = True
        Me.rbCaseUpper.Location = New System.Drawing.Point(27, 31)
        Me.rbCaseUpper.Name = "rbCaseUpper"
        Me.rbCaseUpper.Size = New System.Drawing.Size(81, 17)
        Me.rbCaseUpper.TabIndex = 0
        Me.rbCaseUpper.Text = "Upper Case"
        Me.ToolTip1.SetToolTip(Me.rbCaseUpper, "Change Text to UPPERCASE")
        Me.rbCaseUpper.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cbSelectViews)
        Me.GroupBox3.Controls.Add(Me.cbRooms)
        Me.GroupBox3.Controls.Add(Me.cbPars)
        Me.GroupBox3.Controls.Add(Me.cbViews)
        Me.GroupBox3.Controls.Add(Me.cbNotes)
        Me.GroupBox3.Controls.Add(Me.cbFamilyNames)
        Me.GroupBox3.Controls.Add(Me.cbMaterials)
        Me.GroupBox3.Location = New System.Drawing.Point(27, 195)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(153, 222)
        Me.GroupBox3.TabIndex = 22
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Category"
        Me.ToolTip1.SetToolTip(Me.GroupBox3, "Text category to modify")
        '
        'cbSelectViews
        '
        Me.cbSelectViews.AutoSize = True
        Me.cbSelectViews.Location = New System.Drawing.Point(41, 49)
        Me.cbSelectViews.Name = "cbSelectViews"
        Me.cbSelectViews.Size = New System.Drawing.Size(87, 17)
        Me.cbSelectViews.TabIndex = 36
        Me.cbSelectViews.Text = "Select Views"
        Me.ToolTip1.SetToolTip(Me.cbSelectViews, "Select views for Note processing." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) &
        "By default all Views in the project will" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "have Notes processed.")
        Me.cbSelectViews.UseVisualStyleBackColor = True
        '
        'cbRooms
        '
        Me.cbRooms.AutoSize = True
        Me.cbRooms.Location = New System.Drawing.Point(21, 131)
        Me.cbRooms.Name = "cbRooms"
        Me.cbRooms.Size = New System.Drawing.Size(59, 17)
        Me.cbRooms.TabIndex = 35
        Me.cbRooms.Text = "Rooms"
        Me.ToolTip1.SetToolTip(Me.cbRooms, "Change case of Room Names")
        Me.cbRooms.UseVisualStyleBackColor = True
        '
        'cbPars
        '
        Me.cbPars.AutoSize = True
        Me.cbPars.Location = New System.Drawing.Point(21, 189)
        Me.cbPars.Name = "cbPars"
        Me.cbPars.Size = New System.Drawing.Size(126, 17)
        Me.cbPars.TabIndex = 34
        Me.cbPars.Text = "Do Parameter Values"
        Me.ToolTip1.SetToolTip(Me.cbPars, "Change associated parameter values.")
        Me.cbPars.UseVisualStyleBackColor = True
        '
        'cbMatName
        '
        Me.cbMatName.AutoSize = True
        Me.cbMatName.Checked = True
        Me.cbMatName.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbMatName.Location = New System.Drawing.Point(35, 50)
        Me.cbMatName.Name = "cbMatName"
        Me.cbMatName.Size = New System.Drawing.Size(146, 17)
        Me.cbMatName.TabIndex = 34
        Me.cbMatName.Text = "Mat Name to Code+Desc"
        Me.ToolTip1.SetToolTip(Me.cbMatName, "Change Material name to Code + description")
        Me.cbMatName.UseVisualStyleBackColor = True
        '
        'rbCaseNone
        '
        Me.rbCaseNone.AutoSize = True
        Me.rbCaseNone.Checked = True
        Me.rbCaseNone.Location = New System.Drawing.Point(27, 147)
        Me.rbCaseNone.Name = "rbCaseNone"
        Me.rbCaseNone.Size = New System.Drawing.Size(78, 17)
        Me.rbCaseNone.TabIndex = 3
        Me.rbCaseNone.TabStop = True
        Me.rbCaseNone.Text = "No change"
        Me.ToolTip1.SetToolTip(Me.rbCaseNone, "Change text to Proper case")
        Me.rbCaseNone.UseVisualStyleBackColor = True
        '
        'tbSepCnt
        '
        Me.tbSepCnt.Location = New System.Drawing.Point(136, 147)
        Me.tbSepCnt.Name = "tbSepCnt"
        Me.tbSepCnt.Size = New System.Drawing.Size(41, 20)
        Me.tbSepCnt.TabIndex = 36
        Me.tbSepCnt.Text = "1"
        Me.ToolTip1.SetToolTip(Me.tbSepCnt, "Change to this string")
        '
        'tbSepChars
        '
        Me.tbSepChars.Location = New System.Drawing.Point(136, 173)
        Me.tbSepChars.Name = "tbSepChars"
        Me.tbSepChars.Size = New System.Drawing.Size(41, 20)
        Me.tbSepChars.TabIndex = 38
        Me.tbSepChars.Text = "-_"
        Me.ToolTip1.SetToolTip(Me.tbSepChars, "Change to this string")
        '
        'cbScale
        '
        Me.cbScale.AutoSize = True
        Me.cbScale.Location = New System.Drawing.Point(35, 73)
        Me.cbScale.Name = "cbScale"
        Me.cbScale.Size = New System.Drawing.Size(101, 17)
        Me.cbScale.TabIndex = 40
        Me.cbScale.Text = "Add View Scale"
        Me.ToolTip1.SetToolTip(Me.cbScale, "Prefix views with the View Scale")
        Me.cbScale.UseVisualStyleBackColor = True
        '
        'cbViewType
        '
        Me.cbViewType.AutoSize = True
        Me.cbViewType.Location = New System.Drawing.Point(35, 99)
        Me.cbViewType.Name = "cbViewType"
        Me.cbViewType.Size = New System.Drawing.Size(98, 17)
        Me.cbViewType.TabIndex = 41
        Me.cbViewType.Text = "Add View Type"
        Me.ToolTip1.SetToolTip(Me.cbViewType, "Prefix views with the view type")
        Me.cbViewType.UseVisualStyleBackColor = True
        '
        'cmdCurView
        '
        Me.cmdCurView.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdCurView.Location = New System.Drawing.Point(48, 423)
        Me.cmdCurView.Name = "cmdCurView"
        Me.cmdCurView.Size = New System.Drawing.Size(100, 23)
        Me.cmdCurView.TabIndex = 43
        Me.cmdCurView.Text = "Notes in View"
        Me.ToolTip1.SetToolTip(Me.cmdCurView, "Process the notes in the current view only")
        Me.cmdCurView.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.tbSepChars)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.tbSepCnt)
        Me.GroupBox2.Controls.Add(Me.cbMM)
        Me.GroupBox2.Controls.Add(Me.cbReplace)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.tbTo)
        Me.GroupBox2.Controls.Add(Me.cbStartUpper)
        Me.GroupBox2.Controls.Add(Me.cbPrefix)
        Me.GroupBox2.Controls.Add(Me.tbPrefix)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.tbFrom)
        Me.GroupBox2.Location = New System.Drawing.Point(186, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(200, 277)
        Me.GroupBox2.TabIndex = 34
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "String Functions"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(32, 175)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(107, 13)
        Me.Label4.TabIndex = 39
        Me.Label4.Text = "Separator Characters"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(32, 149)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(87, 13)
        Me.Label3.TabIndex = 37
        Me.Label3.Text = "No of Separators"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(20, 81)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(20, 13)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "To"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(20, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(30, 13)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "From"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbCaseNone)
        Me.GroupBox1.Controls.Add(Me.rbCaseProper)
        Me.GroupBox1.Controls.Add(Me.rbCaseLower)
        Me.GroupBox1.Controls.Add(Me.rbCaseUpper)
        Me.GroupBox1.Location = New System.Drawing.Point(27, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(153, 181)
        Me.GroupBox1.TabIndex = 21
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Text Case"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.cbViewType)
        Me.GroupBox4.Controls.Add(Me.cbMatName)
        Me.GroupBox4.Controls.Add(Me.cbAddMatCode)
        Me.GroupBox4.Controls.Add(Me.cbScale)
        Me.GroupBox4.Location = New System.Drawing.Point(186, 296)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(200, 121)
        Me.GroupBox4.TabIndex = 42
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Renaming"
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'TextForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(406, 457)
        Me.Controls.Add(Me.cmdCurView)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.OK)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "TEXT CASE")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TextForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "ZentaDex - Change Text Case"
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cbMM As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cbReplace As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbTo As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbFrom As System.Windows.Forms.TextBox
    Friend WithEvents cbStartUpper As System.Windows.Forms.CheckBox
    Friend WithEvents cbAddMatCode As System.Windows.Forms.CheckBox
    Friend WithEvents cbPrefix As System.Windows.Forms.CheckBox
    Friend WithEvents tbPrefix As System.Windows.Forms.TextBox
    Friend WithEvents cbMaterials As System.Windows.Forms.CheckBox
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents OK As System.Windows.Forms.Button
    Friend WithEvents cbFamilyNames As System.Windows.Forms.CheckBox
    Friend WithEvents cbViews As System.Windows.Forms.CheckBox
    Friend WithEvents cbNotes As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbCaseProper As System.Windows.Forms.RadioButton
    Friend WithEvents rbCaseLower As System.Windows.Forms.RadioButton
    Friend WithEvents rbCaseUpper As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents cbMatName As System.Windows.Forms.CheckBox
    Friend WithEvents rbCaseNone As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbSepChars As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tbSepCnt As System.Windows.Forms.TextBox
    Friend WithEvents cbScale As System.Windows.Forms.CheckBox
    Friend WithEvents cbViewType As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cbPars As System.Windows.Forms.CheckBox
    Friend WithEvents cmdCurView As System.Windows.Forms.Button
    Friend WithEvents cbRooms As System.Windows.Forms.CheckBox
    Friend WithEvents cbSelectViews As System.Windows.Forms.CheckBox
End Class
