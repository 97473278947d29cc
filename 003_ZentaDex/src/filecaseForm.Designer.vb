<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class filecaseForm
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
        Me.tbdir = New System.Windows.Forms.TextBox()
        Me.cbSub = New System.Windows.Forms.CheckBox()
        Me.cbMM = New System.Windows.Forms.CheckBox()
        Me.cbReplace = New System.Windows.Forms.CheckBox()
        Me.tbTo = New System.Windows.Forms.TextBox()
        Me.tbFrom = New System.Windows.Forms.TextBox()
        Me.cbStartUpper = New System.Windows.Forms.CheckBox()
        Me.cbPrefix = New System.Windows.Forms.CheckBox()
        Me.tbPrefix = New System.Windows.Forms.TextBox()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.rbCaseProper = New System.Windows.Forms.RadioButton()
        Me.rbCaseLower = New System.Windows.Forms.RadioButton()
        Me.rbCaseUpper = New System.Windows.Forms.RadioButton()
        Me.rbCaseNoChange = New System.Windows.Forms.RadioButton()
        Me.tbSeps = New System.Windows.Forms.TextBox()
        Me.tbSepChar = New System.Windows.Forms.TextBox()
        Me.cmdPreview = New System.Windows.Forms.Button()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbdir
        '
        Me.tbdir.Location = New System.Drawing.Point(43, 21)
        Me.tbdir.Name = "tbdir"
        Me.tbdir.Size = New System.Drawing.Size(232, 20)
        Me.tbdir.TabIndex = 30
        Me.ToolTip1.SetToolTip(Me.tbdir, "Folder to change case of file names")
        '
        'cbSub
        '
        Me.cbSub.AutoSize = True
        Me.cbSub.Checked = True
        Me.cbSub.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSub.Location = New System.Drawing.Point(311, 21)
        Me.cbSub.Name = "cbSub"
        Me.cbSub.Size = New System.Drawing.Size(79, 17)
        Me.cbSub.TabIndex = 29
        Me.cbSub.Text = "SubFolders"
        Me.ToolTip1.SetToolTip(Me.cbSub, "Change case of file names")
        Me.cbSub.UseVisualStyleBackColor = True
        '
        'cbMM
        '
        Me.cbMM.AutoSize = True
        Me.cbMM.Checked = True
        Me.cbMM.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbMM.Location = New System.Drawing.Point(186, 54)
        Me.cbMM.Name = "cbMM"
        Me.cbMM.Size = New System.Drawing.Size(89, 17)
        Me.cbMM.TabIndex = 28
        Me.cbMM.Text = "mm as LCase"
        Me.ToolTip1.SetToolTip(Me.cbMM, "Keep millimetres as lower case")
        Me.cbMM.UseVisualStyleBackColor = True
        '
        'cbReplace
        '
        Me.cbReplace.AutoSize = True
        Me.cbReplace.Location = New System.Drawing.Point(22, 107)
        Me.cbReplace.Name = "cbReplace"
        Me.cbReplace.Size = New System.Drawing.Size(90, 17)
        Me.cbReplace.TabIndex = 15
        Me.cbReplace.Text = "Replace Text"
        Me.ToolTip1.SetToolTip(Me.cbReplace, "Replace text string as defined above")
        Me.cbReplace.UseVisualStyleBackColor = True
        '
        'tbTo
        '
        Me.tbTo.Location = New System.Drawing.Point(66, 72)
        Me.tbTo.Name = "tbTo"
        Me.tbTo.Size = New System.Drawing.Size(111, 20)
        Me.tbTo.TabIndex = 17
        Me.ToolTip1.SetToolTip(Me.tbTo, "Change to this string")
        '
        'tbFrom
        '
        Me.tbFrom.Location = New System.Drawing.Point(66, 36)
        Me.tbFrom.Name = "tbFrom"
        Me.tbFrom.Size = New System.Drawing.Size(111, 20)
        Me.tbFrom.TabIndex = 15
        Me.ToolTip1.SetToolTip(Me.tbFrom, "Replace this string")
        '
        'cbStartUpper
        '
        Me.cbStartUpper.AutoSize = True
        Me.cbStartUpper.Location = New System.Drawing.Point(25, 19)
        Me.cbStartUpper.Name = "cbStartUpper"
        Me.cbStartUpper.Size = New System.Drawing.Size(119, 17)
        Me.cbStartUpper.TabIndex = 26
        Me.cbStartUpper.Text = "Start to Upper Case"
        Me.ToolTip1.SetToolTip(Me.cbStartUpper, "Change case of ""Start"" to uppercase")
        Me.cbStartUpper.UseVisualStyleBackColor = True
        '
        'cbPrefix
        '
        Me.cbPrefix.AutoSize = True
        Me.cbPrefix.Location = New System.Drawing.Point(49, 248)
        Me.cbPrefix.Name = "cbPrefix"
        Me.cbPrefix.Size = New System.Drawing.Size(73, 17)
        Me.cbPrefix.TabIndex = 25
        Me.cbPrefix.Text = "Add prefix"
        Me.ToolTip1.SetToolTip(Me.cbPrefix, "Add defined prefix to items. Not notes, or material properties")
        Me.cbPrefix.UseVisualStyleBackColor = True
        '
        'tbPrefix
        '
        Me.tbPrefix.Location = New System.Drawing.Point(49, 280)
        Me.tbPrefix.Name = "tbPrefix"
        Me.tbPrefix.Size = New System.Drawing.Size(111, 20)
        Me.tbPrefix.TabIndex = 24
        Me.tbPrefix.Text = "ARM_"
        Me.ToolTip1.SetToolTip(Me.tbPrefix, "Add this prefix to items")
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(221, 423)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 23
        Me.Cancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.Cancel, "Cancel the command")
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'rbCaseProper
        '
        Me.rbCaseProper.AutoSize = True
        Me.rbCaseProper.Location = New System.Drawing.Point(27, 106)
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
        Me.rbCaseLower.Location = New System.Drawing.Point(27, 68)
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
        Me.rbCaseUpper.Location = New System.Drawing.Point(27, 30)
        Me.rbCaseUpper.Name = "rbCaseUpper"
        Me.rbCaseUpper.Size = New System.Drawing.Size(81, 17)
        Me.rbCaseUpper.TabIndex = 0
        Me.rbCaseUpper.Text = "Upper Case"
        Me.ToolTip1.SetToolTip(Me.rbCaseUpper, "chnage Text to UPPERCASE")
        Me.rbCaseUpper.UseVisualStyleBackColor = True
        '
        'rbCaseNoChange
        '
        Me.rbCaseNoChange.AutoSize = True
        Me.rbCaseNoChange.Checked = True
        Me.rbCaseNoChange.Location = New System.Drawing.Point(27, 144)
        Me.rbCaseNoChange.Name = "rbCaseNoChange"
        Me.rbCaseNoChange.Size = New System.Drawing.Size(79, 17)
        Me.rbCaseNoChange.TabIndex = 3
        Me.rbCaseNoChange.TabStop = True
        Me.rbCaseNoChange.Text = "No Change"
        Me.ToolTip1.SetToolTip(Me.rbCaseNoChange, "Leave text case as is")
        Me.rbCaseNoChange.UseVisualStyleBackColor = True
        '
        'tbSeps
        '
        Me.tbSeps.Location = New System.Drawing.Point(25, 71)
        Me.tbSeps.Name = "tbSeps"
        Me.tbSeps.Size = New System.Drawing.Size(69, 20)
        Me.tbSeps.TabIndex = 32
        Me.tbSeps.Text = "1"
        Me.ToolTip1.SetToolTip(Me.tbSeps, "Numer of separators to be considered as being the  ""Start"" to set to uppercase")
        '
        'tbSepChar
        '
        Me.tbSepChar.Location = New System.Drawing.Point(25, 126)
        Me.tbSepChar.Name = "tbSepChar"
        Me.tbSepChar.Size = New System.Drawing.Size(66, 20)
        Me.tbSepChar.TabIndex = 34
        Me.tbSepChar.Text = "-_"
        Me.ToolTip1.SetToolTip(Me.tbSepChar, "Separator characters eg - _")
        '
        'cmdPreview
        '
        Me.cmdPreview.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdPreview.Location = New System.Drawing.Point(311, 423)
        Me.cmdPreview.Name = "cmdPreview"
        Me.cmdPreview.Size = New System.Drawing.Size(75, 23)
        Me.cmdPreview.TabIndex = 37
        Me.cmdPreview.Text = "Preview"
        Me.ToolTip1.SetToolTip(Me.cmdPreview, "Preview the changes and apply if OK")
        Me.cmdPreview.UseVisualStyleBackColor = True
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Location = New System.Drawing.Point(279, 21)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(26, 23)
        Me.cmdBrowse.TabIndex = 31
        Me.cmdBrowse.Text = "..."
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cbReplace)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.tbTo)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.tbFrom)
        Me.GroupBox2.Location = New System.Drawing.Point(186, 84)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(200, 140)
        Me.GroupBox2.TabIndex = 27
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Replace String"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(19, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(20, 13)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "To"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(19, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(30, 13)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "From"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbCaseNoChange)
        Me.GroupBox1.Controls.Add(Me.rbCaseProper)
        Me.GroupBox1.Controls.Add(Me.rbCaseLower)
        Me.GroupBox1.Controls.Add(Me.rbCaseUpper)
        Me.GroupBox1.Location = New System.Drawing.Point(25, 54)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(130, 181)
        Me.GroupBox1.TabIndex = 21
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Text Case"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(25, 47)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(85, 13)
        Me.Label3.TabIndex = 33
        Me.Label3.Text = "No of separators"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(25, 102)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(107, 13)
        Me.Label4.TabIndex = 35
        Me.Label4.Text = "Separator Characters"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cbStartUpper)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.tbSeps)
        Me.GroupBox3.Controls.Add(Me.tbSepChar)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Location = New System.Drawing.Point(186, 236)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(200, 170)
        Me.GroupBox3.TabIndex = 36
        Me.GroupBox3.TabStop = False
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'filecaseForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(405, 459)
        Me.Controls.Add(Me.cmdPreview)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.tbdir)
        Me.Controls.Add(Me.cbSub)
        Me.Controls.Add(Me.cbMM)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.cbPrefix)
        Me.Controls.Add(Me.tbPrefix)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "FILE NAMES CHANGE CASE")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "filecaseForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "ZentaDex - Change File Name Case"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents tbdir As System.Windows.Forms.TextBox
    Friend WithEvents cbSub As System.Windows.Forms.CheckBox
    Friend WithEvents cbMM As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cbReplace As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbTo As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbFrom As System.Windows.Forms.TextBox
    Friend WithEvents cbStartUpper As System.Windows.Forms.CheckBox
    Friend WithEvents cbPrefix As System.Windows.Forms.CheckBox
    Friend WithEvents tbPrefix As System.Windows.Forms.TextBox
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbCaseProper As System.Windows.Forms.RadioButton
    Friend WithEvents rbCaseLower As System.Windows.Forms.RadioButton
    Friend WithEvents rbCaseUpper As System.Windows.Forms.RadioButton
    Friend WithEvents rbCaseNoChange As System.Windows.Forms.RadioButton
    Friend WithEvents tbSeps As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbSepChar As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cmdPreview As System.Windows.Forms.Button
End Class
