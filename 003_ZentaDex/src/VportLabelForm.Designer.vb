<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class vportLabelForm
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
        Me.rbAnn = New System.Windows.Forms.RadioButton()
        Me.rbView = New System.Windows.Forms.RadioButton()
        Me.tbXshift = New System.Windows.Forms.TextBox()
        Me.tbYShift = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdSheet = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.rbDefault = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmdPick = New System.Windows.Forms.Button()
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.rbToCrop = New System.Windows.Forms.RadioButton()
        Me.rbFixed = New System.Windows.Forms.RadioButton()
        Me.tbLblLength = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.rbNoChange = New System.Windows.Forms.RadioButton()
        Me.rbLblText = New System.Windows.Forms.RadioButton()
        Me.rbToTextMin = New System.Windows.Forms.RadioButton()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'rbAnn
        '
        Me.rbAnn.AutoSize = True
        Me.rbAnn.Location = New System.Drawing.Point(15, 75)
        Me.rbAnn.Name = "rbAnn"
        Me.rbAnn.Size = New System.Drawing.Size(124, 17)
        Me.rbAnn.TabIndex = 0
        Me.rbAnn.TabStop = True
        Me.rbAnn.Text = "Annotation Boundary"
        Me.ToolTip1.SetToolTip(Me.rbAnn, "Use Annotation crop boundary")
        Me.rbAnn.UseVisualStyleBackColor = True
        '
        'rbView
        '
        Me.rbView.AutoSize = True
        Me.rbView.Location = New System.Drawing.Point(15, 51)
        Me.rbView.Name = "rbView"
        Me.rbView.Size = New System.Drawing.Size(96, 17)
        Me.rbView.TabIndex = 1
        Me.rbView.TabStop = True
        Me.rbView.Text = "View Boundary"
        Me.ToolTip1.SetToolTip(Me.rbView, "Use view crop boundary")
        Me.rbView.UseVisualStyleBackColor = True
        '
        'tbXshift
        '
        Me.tbXshift.Location = New System.Drawing.Point(177, 27)
        Me.tbXshift.Name = "tbXshift"
        Me.tbXshift.Size = New System.Drawing.Size(87, 20)
        Me.tbXshift.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.tbXshift, "Left shift of label along title" & _
        " line")
        '
        'tbYShift
        '
        Me.tbYShift.Location = New System.Drawing.Point(177, 75)
        Me.tbYShift.Name = "tbYShift"
        Me.tbYShift.Size = New System.Drawing.Size(87, 20)
        Me.tbYShift.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.tbYShift, "Shift perpendicular away from tit" & _
        "le line")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(161, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(45, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "X Offset"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(161, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(45, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Y Offset"
        '
        'cmdSheet
        '
        Me.cmdSheet.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdSheet.Location = New System.Drawing.Point(222, 163)
        Me.cmdSheet.Name = "cmdSheet"
        Me.cmdSheet.Size = New System.Drawing.Size(75, 23)
        Me.cmdSheet.TabIndex = 6
        Me.cmdSheet.Text = "All on Sheet"
        Me.ToolTip1.SetToolTip(Me.cmdSheet, "Process all viewports on sheet")
        Me.cmdSheet.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(222, 242)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'rbDefault
        '
        Me.rbDefault.AutoSize = True
        Me.rbDefault.Checked = True
        Me.rbDefault.Location = New System.Drawing.Point(15, 27)
        Me.rbDefault.Name = "rbDefault"
        Me.rbDefault.Size = New System.Drawing.Size(131, 17)
        Me.rbDefault.TabIndex = 8
        Me.rbDefault.TabStop = True
        Me.rbDefault.Text = "Default Revit Location"
        Me.ToolTip1.SetToolTip(Me.rbDefault, "Use Viewport boundary")
        Me.rbDefault.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbAnn)
        Me.GroupBox1.Controls.Add(Me.rbDefault)
        Me.GroupBox1.Controls.Add(Me.rbView)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.tbYShift)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.tbXshift)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(285, 104)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Label Location"
        '
        'cmdPick
        '
        Me.cmdPick.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdPick.Location = New System.Drawing.Point(222, 134)
        Me.cmdPick.Name = "cmdPick"
        Me.cmdPick.Size = New System.Drawing.Size(75, 23)
        Me.cmdPick.TabIndex = 12
        Me.cmdPick.Text = "Pick"
        Me.ToolTip1.SetToolTip(Me.cmdPick, "Pick viewports to update")
        Me.cmdPick.UseVisualStyleBackColor = True
        '
        'cmdAll
        '
        Me.cmdAll.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdAll.Location = New System.Drawing.Point(222, 192)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(75, 23)
        Me.cmdAll.TabIndex = 13
        Me.cmdAll.Text = "Project"
        Me.ToolTip1.SetToolTip(Me.cmdAll, "Process all viewports in project")
        Me.cmdAll.UseVisualStyleBackColor = True
        '
        'rbToCrop
        '
        Me.rbToCrop.AutoSize = True
        Me.rbToCrop.Location = New System.Drawing.Point(15, 48)
        Me.rbToCrop.Name = "rbToCrop"
        Me.rbToCrop.Size = New System.Drawing.Size(63, 17)
        Me.rbToCrop.TabIndex = 0
        Me.rbToCrop.TabStop = True
        Me.rbToCrop.Text = "To Crop"
        Me.ToolTip1.SetToolTip(Me.rbToCrop, "Set title line length to crop wid" & _
                "th + X Offset")
        Me.rbToCrop.UseVisualStyleBackColor = True
        '
        'rbFixed
        '
        Me.rbFixed.AutoSize = True
        Me.rbFixed.Location = New System.Drawing.Point(15, 117)
        Me.rbFixed.Name = "rbFixed"
        Me.rbFixed.Size = New System.Drawing.Size(50, 17)
        Me.rbFixed.TabIndex = 2
        Me.rbFixed.TabStop = True
        Me.rbFixed.Text = "Fixed"
        Me.ToolTip1.SetToolTip(Me.rbFixed, "Set title line length to fixed va" & _
                "lue")
        Me.rbFixed.UseVisualStyleBackColor = True
        '
        'tbLblLength
        '
        Me.tbLblLength.Location = New System.Drawing.Point(84, 117)
        Me.tbLblLength.Name = "tbLblLength"
        Me.tbLblLength.Size = New System.Drawing.Size(100, 20)
        Me.tbLblLength.TabIndex = 3
        Me.tbLblLength.Text = "0"
        Me.ToolTip1.SetToolTip(Me.tbLblLength, "Fixed length label line")
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rbToTextMin)
        Me.GroupBox2.Controls.Add(Me.rbLblText)
        Me.GroupBox2.Controls.Add(Me.tbLblLength)
        Me.GroupBox2.Controls.Add(Me.rbFixed)
        Me.GroupBox2.Controls.Add(Me.rbNoChange)
        Me.GroupBox2.Controls.Add(Me.rbToCrop)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 127)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(193, 146)
        Me.GroupBox2.TabIndex = 11
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Label Line Length"
        '
        'rbNoChange
        '
        Me.rbNoChange.AutoSize = True
        Me.rbNoChange.Checked = True
        Me.rbNoChange.Location = New System.Drawing.Point(15, 25)
        Me.rbNoChange.Name = "rbNoChange"
        Me.rbNoChange.Size = New System.Drawing.Size(79, 17)
        Me.rbNoChange.TabIndex = 1
        Me.rbNoChange.TabStop = True
        Me.rbNoChange.Text = "No Change"
        Me.ToolTip1.SetToolTip(Me.rbNoChange, "Leave lable line length as is")
        Me.rbNoChange.UseVisualStyleBackColor = True
        '
        'rbLblText
        '
        Me.rbLblText.AutoSize = True
        Me.rbLblText.Location = New System.Drawing.Point(15, 71)
        Me.rbLblText.Name = "rbLblText"
        Me.rbLblText.Size = New System.Drawing.Size(62, 17)
        Me.rbLblText.TabIndex = 4
        Me.rbLblText.Text = "To Text"
        Me.ToolTip1.SetToolTip(Me.rbLblText, "Set title line length based on lab" & _
                "el text")
        Me.rbLblText.UseVisualStyleBackColor = True
        '
        'rbToTextMin
        '
        Me.rbToTextMin.AutoSize = True
        Me.rbToTextMin.Location = New System.Drawing.Point(15, 94)
        Me.rbToTextMin.Name = "rbToTextMin"
        Me.rbToTextMin.Size = New System.Drawing.Size(156, 17)
        Me.rbToTextMin.TabIndex = 5
        Me.rbToTextMin.Text = "To Text with Fixed Minimum"
        Me.ToolTip1.SetToolTip(Me.rbToTextMin, "Set title line length based on lab" & _
                "el text")
        Me.rbToTextMin.UseVisualStyleBackColor = True
        '
        'vportLabelForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(307, 285)
        Me.Controls.Add(Me.cmdAll)
        Me.Controls.Add(Me.cmdPick)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSheet)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpProvider1.SetHelpKeyword(Me, "Viewport Labels")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "vportLabelForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Update Viewport Labels"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rbAnn As System.Windows.Forms.RadioButton
    Friend WithEvents rbView As System.Windows.Forms.RadioButton
    Friend WithEvents tbXshift As System.Windows.Forms.TextBox
    Friend WithEvents tbYShift As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdSheet As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents rbDefault As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdPick As System.Windows.Forms.Button
    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents rbToCrop As System.Windows.Forms.RadioButton
    Friend WithEvents rbFixed As System.Windows.Forms.RadioButton
    Friend WithEvents tbLblLength As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents rbNoChange As System.Windows.Forms.RadioButton
    Friend WithEvents rbLblText As System.Windows.Forms.RadioButton
    Friend WithEvents rbToTextMin As System.Windows.Forms.RadioButton

End Class
