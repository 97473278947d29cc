<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class licensingLevelForm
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(licensingLevelForm))
    Me.rbUser = New System.Windows.Forms.RadioButton()
    Me.rbWork = New System.Windows.Forms.RadioButton()
    Me.rbLeader = New System.Windows.Forms.RadioButton()
    Me.rbHotf = New System.Windows.Forms.RadioButton()
    Me.cmdCancel = New System.Windows.Forms.Button()
    Me.cmdOK = New System.Windows.Forms.Button()
    Me.tbTot1 = New System.Windows.Forms.TextBox()
    Me.tbTot2 = New System.Windows.Forms.TextBox()
    Me.tbTot4 = New System.Windows.Forms.TextBox()
    Me.tbTot3 = New System.Windows.Forms.TextBox()
    Me.tbUsed3 = New System.Windows.Forms.TextBox()
    Me.tbUsed4 = New System.Windows.Forms.TextBox()
    Me.tbUsed2 = New System.Windows.Forms.TextBox()
    Me.tbUsed1 = New System.Windows.Forms.TextBox()
    Me.rbReturn = New System.Windows.Forms.RadioButton()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.tbCurrLicense = New System.Windows.Forms.TextBox()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.cbDefault = New System.Windows.Forms.CheckBox()
    Me.cbBorrow = New System.Windows.Forms.CheckBox()
    Me.DateTimePicker = New System.Windows.Forms.DateTimePicker()
    Me.lblBorrow = New System.Windows.Forms.Label()
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
    Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
    Me.PictureBox2 = New System.Windows.Forms.PictureBox()
    Me.PictureBox1 = New System.Windows.Forms.PictureBox()
    Me.rbTimeTrack = New System.Windows.Forms.RadioButton()
    Me.tbTot5 = New System.Windows.Forms.TextBox()
    Me.tbUsed5 = New System.Windows.Forms.TextBox()
    Me.tbused6 = New System.Windows.Forms.TextBox()
    Me.tbtot6 = New System.Windows.Forms.TextBox()
    Me.rbMelrolin = New System.Windows.Forms.RadioButton()
    CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'rbUser
    '
    Me.rbUser.AutoSize = True
    Me.rbUser.Location = New System.Drawing.Point(125, 145)
    Me.rbUser.Name = "rbUser"
    Me.rbUser.Size = New System.Drawing.Size(47, 17)
    Me.rbUser.TabIndex = 0
    Me.rbUser.TabStop = True
    Me.rbUser.Text = "User"
    Me.rbUser.UseVisualStyleBackColor = True
    '
    'rbWork
    '
    Me.rbWork.AutoSize = True
    Me.rbWork.Location = New System.Drawing.Point(125, 179)
    Me.rbWork.Name = "rbWork"
    Me.rbWork.Size = New System.Drawing.Size(108, 17)
    Me.rbWork.TabIndex = 1
    Me.rbWork.TabStop = True
    Me.rbWork.Text = "Workshared User"
    Me.rbWork.UseVisualStyleBackColor = True
    '
    'rbLeader
    '
    Me.rbLeader.AutoSize = True
    Me.rbLeader.Location = New System.Drawing.Point(125, 213)
    Me.rbLeader.Name = "rbLeader"
    Me.rbLeader.Size = New System.Drawing.Size(58, 17)
    Me.rbLeader.TabIndex = 2
    Me.rbLeader.TabStop = True
    Me.rbLeader.Text = "Leader"
    Me.rbLeader.UseVisualStyleBackColor = True
    '
    'rbHotf
    '
    Me.rbHotf.AutoSize = True
    Me.rbHotf.Location = New System.Drawing.Point(125, 247)
    Me.rbHotf.Name = "rbHotf"
    Me.rbHotf.Size = New System.Drawing.Size(113, 17)
    Me.rbHotf.TabIndex = 3
    Me.rbHotf.TabStop = True
    Me.rbHotf.Text = "Head of the Family"
    Me.rbHotf.UseVisualStyleBackColor = True
    '
    'cmdCancel
    '
    Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.cmdCancel.Location = New System.Drawing.Point(65, 466)
    Me.cmdCancel.Name = "cmdCancel"
    Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
    Me.cmdCancel.TabIndex = 4
    Me.cmdCancel.Text = "Cancel"
    Me.cmdCancel.UseVisualStyleBackColor = True
    '
    'cmdOK
    '
    Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.cmdOK.Location = New System.Drawing.Point(163, 466)
    Me.cmdOK.Name = "cmdOK"
    Me.cmdOK.Size = New System.Drawing.Size(75, 23)
    Me.cmdOK.TabIndex = 5
    Me.cmdOK.Text = "OK"
    Me.cmdOK.UseVisualStyleBackColor = True
    '
    'tbTot1
    '
    Me.tbTot1.Location = New System.Drawing.Point(12, 142)
    Me.tbTot1.Name = "tbTot1"
    Me.tbTot1.ReadOnly = True
    Me.tbTot1.Size = New System.Drawing.Size(47, 20)
    Me.tbTot1.TabIndex = 6
    Me.ToolTip1.SetToolTip(Me.tbTot1, "Total number of user licenses")
    '
    'tbTot2
    '
    Me.tbTot2.Location = New System.Drawing.Point(12, 176)
    Me.tbTot2.Name = "tbTot2"
    Me.tbTot2.ReadOnly = True
    Me.tbTot2.Size = New System.Drawing.Size(47, 20)
    Me.tbTot2.TabIndex = 7
    Me.ToolTip1.SetToolTip(Me.tbTot2, "Total number of Work Shared User licenses")
    '
    'tbTot4
    '
    Me.tbTot4.Location = New System.Drawing.Point(12, 244)
    Me.tbTot4.Name = "tbTot4"
    Me.tbTot4.ReadOnly = True
    Me.tbTot4.Size = New System.Drawing.Size(47, 20)
    Me.tbTot4.TabIndex = 8
    Me.ToolTip1.SetToolTip(Me.tbTot4, "Total number of Head of the Family licenses")
    '
    'tbTot3
    '
    Me.tbTot3.Location = New System.Drawing.Point(12, 210)
    Me.tbTot3.Name = "tbTot3"
    Me.tbTot3.ReadOnly = True
    Me.tbTot3.Size = New System.Drawing.Size(47, 20)
    Me.tbTot3.TabIndex = 9
    Me.ToolTip1.SetToolTip(Me.tbTot3, "Total number of Leader licenses")
    '
    'tbUsed3
    '
    Me.tbUsed3.Location = New System.Drawing.Point(65, 211)
    Me.tbUsed3.Name = "tbUsed3"
    Me.tbUsed3.ReadOnly = True
    Me.tbUsed3.Size = New System.Drawing.Size(47, 20)
    Me.tbUsed3.TabIndex = 13
    Me.ToolTip1.SetToolTip(Me.tbUsed3, "Number of Leader licenses in use")
    '
    'tbUsed4
    '
    Me.tbUsed4.Location = New System.Drawing.Point(65, 245)
    Me.tbUsed4.Name = "tbUsed4"
    Me.tbUsed4.ReadOnly = True
    Me.tbUsed4.Size = New System.Drawing.Size(47, 20)
    Me.tbUsed4.TabIndex = 12
    Me.ToolTip1.SetToolTip(Me.tbUsed4, "Number of Head of the Family licenses in use")
    '
    'tbUsed2
    '
    Me.tbUsed2.Location = New System.Drawing.Point(65, 177)
    Me.tbUsed2.Name = "tbUsed2"
    Me.tbUsed2.ReadOnly = True
    Me.tbUsed2.Size = New System.Drawing.Size(47, 20)
    Me.tbUsed2.TabIndex = 11
    Me.ToolTip1.SetToolTip(Me.tbUsed2, "Number of Workshared User licenses in use")
    '
    'tbUsed1
    '
    Me.tbUsed1.Location = New System.Drawing.Point(65, 143)
    Me.tbUsed1.Name = "tbUsed1"
    Me.tbUsed1.ReadOnly = True
    Me.tbUsed1.Size = New System.Drawing.Size(47, 20)
    Me.tbUsed1.TabIndex = 10
    Me.ToolTip1.SetToolTip(Me.tbUsed1, "Number of User licenses in use")
    '
    'rbReturn
    '
    Me.rbReturn.AutoSize = True
    Me.rbReturn.Location = New System.Drawing.Point(125, 348)
    Me.rbReturn.Name = "rbReturn"
    Me.rbReturn.Size = New System.Drawing.Size(51, 17)
    Me.rbReturn.TabIndex = 14
    Me.rbReturn.TabStop = True
    Me.rbReturn.Text = "None"
    Me.rbReturn.UseVisualStyleBackColor = True
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Location = New System.Drawing.Point(12, 90)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(81, 13)
    Me.Label1.TabIndex = 15
    Me.Label1.Text = "Current License"
    '
    'tbCurrLicense
    '
    Me.tbCurrLicense.Location = New System.Drawing.Point(125, 90)
    Me.tbCurrLicense.Name = "tbCurrLicense"
    Me.tbCurrLicense.ReadOnly = True
    Me.tbCurrLicense.Size = New System.Drawing.Size(100, 20)
    Me.tbCurrLicense.TabIndex = 16
    Me.ToolTip1.SetToolTip(Me.tbCurrLicense, "This was your license type. It has been returned to the license pool.")
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Location = New System.Drawing.Point(12, 124)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(31, 13)
    Me.Label2.TabIndex = 17
    Me.Label2.Text = "Total"
    '
    'Label3
    '
    Me.Label3.AutoSize = True
    Me.Label3.Location = New System.Drawing.Point(64, 124)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(38, 13)
    Me.Label3.TabIndex = 18
    Me.Label3.Text = "In Use"
    '
    'Label4
    '
    Me.Label4.AutoSize = True
    Me.Label4.Location = New System.Drawing.Point(122, 124)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(71, 13)
    Me.Label4.TabIndex = 19
    Me.Label4.Text = "License Type"
    '
    'cbDefault
    '
    Me.cbDefault.AutoSize = True
    Me.cbDefault.Location = New System.Drawing.Point(125, 387)
    Me.cbDefault.Name = "cbDefault"
    Me.cbDefault.Size = New System.Drawing.Size(128, 17)
    Me.cbDefault.TabIndex = 20
    Me.cbDefault.Text = "Remember my choice"
    Me.ToolTip1.SetToolTip(Me.cbDefault, "Remember my preferred license level. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This window will be bypassed, unless your pre" & _
        "ferred license type" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & " is unavailable.")
    Me.cbDefault.UseVisualStyleBackColor = True
    '
    'cbBorrow
    '
    Me.cbBorrow.AutoSize = True
    Me.cbBorrow.Location = New System.Drawing.Point(17, 387)
    Me.cbBorrow.Name = "cbBorrow"
    Me.cbBorrow.Size = New System.Drawing.Size(95, 17)
    Me.cbBorrow.TabIndex = 21
    Me.cbBorrow.Text = "Borrow license"
    Me.ToolTip1.SetToolTip(Me.cbBorrow, "Borrow a license for up to 3 months")
    Me.cbBorrow.UseVisualStyleBackColor = True
    '
    'DateTimePicker
    '
    Me.DateTimePicker.Location = New System.Drawing.Point(38, 435)
    Me.DateTimePicker.Name = "DateTimePicker"
    Me.DateTimePicker.Size = New System.Drawing.Size(200, 20)
    Me.DateTimePicker.TabIndex = 22
    Me.ToolTip1.SetToolTip(Me.DateTimePicker, "Set the end date for license borrowing")
    '
    'lblBorrow
    '
    Me.lblBorrow.AutoSize = True
    Me.lblBorrow.Location = New System.Drawing.Point(14, 415)
    Me.lblBorrow.Name = "lblBorrow"
    Me.lblBorrow.Size = New System.Drawing.Size(67, 13)
    Me.lblBorrow.TabIndex = 23
    Me.lblBorrow.Text = "Borrow Until:"
    '
    'Timer1
    '
    Me.Timer1.Interval = 20000
    '
    'PictureBox2
    '
    Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
    Me.PictureBox2.Location = New System.Drawing.Point(199, 12)
    Me.PictureBox2.Name = "PictureBox2"
    Me.PictureBox2.Size = New System.Drawing.Size(50, 50)
    Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
    Me.PictureBox2.TabIndex = 25
    Me.PictureBox2.TabStop = False
    '
    'PictureBox1
    '
    Me.PictureBox1.Image = My.Resources.Resources.SYROFEN_Logo_Full_small
    Me.PictureBox1.InitialImage = Nothing
    Me.PictureBox1.Location = New System.Drawing.Point(15, 12)
    Me.PictureBox1.Name = "PictureBox1"
    Me.PictureBox1.Size = New System.Drawing.Size(170, 50)
    Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
    Me.PictureBox1.TabIndex = 24
    Me.PictureBox1.TabStop = False
    '
    'rbTimeTrack
    '
    Me.rbTimeTrack.AutoSize = True
    Me.rbTimeTrack.Location = New System.Drawing.Point(125, 281)
    Me.rbTimeTrack.Name = "rbTimeTrack"
    Me.rbTimeTrack.Size = New System.Drawing.Size(79, 17)
    Me.rbTimeTrack.TabIndex = 3
    Me.rbTimeTrack.TabStop = True
    Me.rbTimeTrack.Text = "Time Track"
    Me.rbTimeTrack.UseVisualStyleBackColor = True
    '
    'tbTot5
    '
    Me.tbTot5.Location = New System.Drawing.Point(12, 278)
    Me.tbTot5.Name = "tbTot5"
    Me.tbTot5.ReadOnly = True
    Me.tbTot5.Size = New System.Drawing.Size(47, 20)
    Me.tbTot5.TabIndex = 8
    '
    'tbUsed5
    '
    Me.tbUsed5.Location = New System.Drawing.Point(65, 279)
    Me.tbUsed5.Name = "tbUsed5"
    Me.tbUsed5.ReadOnly = True
    Me.tbUsed5.Size = New System.Drawing.Size(47, 20)
    Me.tbUsed5.TabIndex = 12
    '
    'tbused6
    '
    Me.tbused6.Location = New System.Drawing.Point(65, 313)
    Me.tbused6.Name = "tbused6"
    Me.tbused6.ReadOnly = True
    Me.tbused6.Size = New System.Drawing.Size(47, 20)
    Me.tbused6.TabIndex = 28
    '
    'tbtot6
    '
    Me.tbtot6.Location = New System.Drawing.Point(12, 312)
    Me.tbtot6.Name = "tbtot6"
    Me.tbtot6.ReadOnly = True
    Me.tbtot6.Size = New System.Drawing.Size(47, 20)
    Me.tbtot6.TabIndex = 27
    '
    'rbMelrolin
    '
    Me.rbMelrolin.AutoSize = True
    Me.rbMelrolin.Location = New System.Drawing.Point(125, 315)
    Me.rbMelrolin.Name = "rbMelrolin"
    Me.rbMelrolin.Size = New System.Drawing.Size(68, 17)
    Me.rbMelrolin.TabIndex = 26
    Me.rbMelrolin.TabStop = True
    Me.rbMelrolin.Text = "MelrolinVP"
    Me.rbMelrolin.UseVisualStyleBackColor = True
    '
    'licensingLevelForm
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.SystemColors.Control
    Me.ClientSize = New System.Drawing.Size(263, 505)
    Me.Controls.Add(Me.tbused6)
    Me.Controls.Add(Me.tbtot6)
    Me.Controls.Add(Me.rbMelrolin)
    Me.Controls.Add(Me.PictureBox2)
    Me.Controls.Add(Me.PictureBox1)
    Me.Controls.Add(Me.lblBorrow)
    Me.Controls.Add(Me.DateTimePicker)
    Me.Controls.Add(Me.cbBorrow)
    Me.Controls.Add(Me.cbDefault)
    Me.Controls.Add(Me.Label4)
    Me.Controls.Add(Me.Label3)
    Me.Controls.Add(Me.Label2)
    Me.Controls.Add(Me.tbCurrLicense)
    Me.Controls.Add(Me.Label1)
    Me.Controls.Add(Me.rbReturn)
    Me.Controls.Add(Me.tbUsed3)
    Me.Controls.Add(Me.tbUsed5)
    Me.Controls.Add(Me.tbUsed4)
    Me.Controls.Add(Me.tbUsed2)
    Me.Controls.Add(Me.tbUsed1)
    Me.Controls.Add(Me.tbTot3)
    Me.Controls.Add(Me.tbTot5)
    Me.Controls.Add(Me.tbTot4)
    Me.Controls.Add(Me.tbTot2)
    Me.Controls.Add(Me.tbTot1)
    Me.Controls.Add(Me.cmdOK)
    Me.Controls.Add(Me.rbTimeTrack)
    Me.Controls.Add(Me.cmdCancel)
    Me.Controls.Add(Me.rbHotf)
    Me.Controls.Add(Me.rbLeader)
    Me.Controls.Add(Me.rbWork)
    Me.Controls.Add(Me.rbUser)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.HelpProvider1.SetHelpKeyword(Me, "NETWORK LICENSING")
    Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "licensingLevelForm"
    Me.HelpProvider1.SetShowHelp(Me, True)
    Me.Text = "ZentaDex license selection"
    CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents rbUser As System.Windows.Forms.RadioButton
  Friend WithEvents rbWork As System.Windows.Forms.RadioButton
  Friend WithEvents rbLeader As System.Windows.Forms.RadioButton
  Friend WithEvents rbHotf As System.Windows.Forms.RadioButton
  Friend WithEvents cmdCancel As System.Windows.Forms.Button
  Friend WithEvents cmdOK As System.Windows.Forms.Button
  Friend WithEvents tbTot1 As System.Windows.Forms.TextBox
  Friend WithEvents tbTot2 As System.Windows.Forms.TextBox
  Friend WithEvents tbTot4 As System.Windows.Forms.TextBox
  Friend WithEvents tbTot3 As System.Windows.Forms.TextBox
  Friend WithEvents tbUsed3 As System.Windows.Forms.TextBox
  Friend WithEvents tbUsed4 As System.Windows.Forms.TextBox
  Friend WithEvents tbUsed2 As System.Windows.Forms.TextBox
  Friend WithEvents tbUsed1 As System.Windows.Forms.TextBox
  Friend WithEvents rbReturn As System.Windows.Forms.RadioButton
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents tbCurrLicense As System.Windows.Forms.TextBox
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents Label4 As System.Windows.Forms.Label
  Friend WithEvents cbDefault As System.Windows.Forms.CheckBox
  Friend WithEvents cbBorrow As System.Windows.Forms.CheckBox
  Friend WithEvents DateTimePicker As System.Windows.Forms.DateTimePicker
  Friend WithEvents lblBorrow As System.Windows.Forms.Label
  Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
  Friend WithEvents Timer1 As System.Windows.Forms.Timer
  Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
  Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
  Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
  Friend WithEvents rbTimeTrack As System.Windows.Forms.RadioButton
  Friend WithEvents tbTot5 As System.Windows.Forms.TextBox
  Friend WithEvents tbUsed5 As System.Windows.Forms.TextBox
  Friend WithEvents tbused6 As System.Windows.Forms.TextBox
  Friend WithEvents tbtot6 As System.Windows.Forms.TextBox
  Friend WithEvents rbMelrolin As System.Windows.Forms.RadioButton
End Class
