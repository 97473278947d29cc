<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class outOfHoursSubmitForm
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbSubFolder = New System.Windows.Forms.TextBox()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbAsap = New System.Windows.Forms.CheckBox()
        Me.tbScript = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.rbLow = New System.Windows.Forms.RadioButton()
        Me.rbHigh = New System.Windows.Forms.RadioButton()
        Me.dtPicker = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmdSubmit = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(23, 65)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(141, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Submission Folder on Server"
        '
        'tbSubFolder
        '
        Me.tbSubFolder.Location = New System.Drawing.Point(26, 87)
        Me.tbSubFolder.Name = "tbSubFolder"
        Me.tbSubFolder.Size = New System.Drawing.Size(198, 20)
        Me.tbSubFolder.TabIndex = 1
        Me.tbSubFolder.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ToolTip1.SetToolTip(Me.tbSubFolder, "Submission folder on server" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e.g. \\server\outofhours\s" & _
        "ubmitted")
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Location = New System.Drawing.Point(222, 85)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(27, 23)
        Me.cmdBrowse.TabIndex = 3
        Me.cmdBrowse.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmdBrowse, "Browse for submission folder")
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'cbAsap
        '
        Me.cbAsap.AutoSize = True
        Me.cbAsap.Location = New System.Drawing.Point(82, 186)
        Me.cbAsap.Name = "cbAsap"
        Me.cbAsap.Size = New System.Drawing.Size(54, 17)
        Me.cbAsap.TabIndex = 9
        Me.cbAsap.Text = "ASAP"
        Me.ToolTip1.SetToolTip(Me.cbAsap, "Run script as soon as possible")
        Me.cbAsap.UseVisualStyleBackColor = True
        '
        'tbScript
        '
        Me.tbScript.BackColor = System.Drawing.SystemColors.Control
        Me.tbScript.Location = New System.Drawing.Point(26, 33)
        Me.tbScript.Name = "tbScript"
        Me.tbScript.Size = New System.Drawing.Size(223, 20)
        Me.tbScript.TabIndex = 13
        Me.tbScript.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ToolTip1.SetToolTip(Me.tbScript, "Script to submit")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(23, 128)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Priority"
        '
        'rbLow
        '
        Me.rbLow.AutoSize = True
        Me.rbLow.Location = New System.Drawing.Point(82, 128)
        Me.rbLow.Name = "rbLow"
        Me.rbLow.Size = New System.Drawing.Size(45, 17)
        Me.rbLow.TabIndex = 5
        Me.rbLow.TabStop = True
        Me.rbLow.Text = "Low"
        Me.rbLow.UseVisualStyleBackColor = True
        '
        'rbHigh
        '
        Me.rbHigh.AutoSize = True
        Me.rbHigh.Location = New System.Drawing.Point(143, 128)
        Me.rbHigh.Name = "rbHigh"
        Me.rbHigh.Size = New System.Drawing.Size(47, 17)
        Me.rbHigh.TabIndex = 6
        Me.rbHigh.TabStop = True
        Me.rbHigh.Text = "High"
        Me.rbHigh.UseVisualStyleBackColor = True
        '
        'dtPicker
        '
        Me.dtPicker.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtPicker.Location = New System.Drawing.Point(143, 181)
        Me.dtPicker.Name = "dtPicker"
        Me.dtPicker.ShowUpDown = True
        Me.dtPicker.Size = New System.Drawing.Size(106, 20)
        Me.dtPicker.TabIndex = 7
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(23, 164)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Run Start"
        '
        'cmdSubmit
        '
        Me.cmdSubmit.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdSubmit.Location = New System.Drawing.Point(166, 227)
        Me.cmdSubmit.Name = "cmdSubmit"
        Me.cmdSubmit.Size = New System.Drawing.Size(83, 23)
        Me.cmdSubmit.TabIndex = 10
        Me.cmdSubmit.Text = "Submit"
        Me.cmdSubmit.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(26, 227)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(83, 23)
        Me.cmdCancel.TabIndex = 11
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(23, 11)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(79, 13)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Script to submit"
        '
        'outOfHoursSubmitForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(276, 268)
        Me.Controls.Add(Me.tbScript)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSubmit)
        Me.Controls.Add(Me.cbAsap)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.dtPicker)
        Me.Controls.Add(Me.rbHigh)
        Me.Controls.Add(Me.rbLow)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.tbSubFolder)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "OUT OF HOURS SUBMISSION")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "outOfHoursSubmitForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Submission Form"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbSubFolder As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents rbLow As System.Windows.Forms.RadioButton
    Friend WithEvents rbHigh As System.Windows.Forms.RadioButton
    Friend WithEvents dtPicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cbAsap As System.Windows.Forms.CheckBox
    Friend WithEvents cmdSubmit As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents tbScript As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
End Class
