<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LicenseRequestForm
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
        Me.components = New System.ComponentModel.Container()
        Me.cmdRequest = New System.Windows.Forms.Button()
        Me.tbSWVersion = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.nsHOTF = New System.Windows.Forms.NumericUpDown()
        Me.nsLead = New System.Windows.Forms.NumericUpDown()
        Me.nsWork = New System.Windows.Forms.NumericUpDown()
        Me.nsUser = New System.Windows.Forms.NumericUpDown()
        Me.rbSite = New System.Windows.Forms.RadioButton()
        Me.rbSingle = New System.Windows.Forms.RadioButton()
        Me.nsTimeTrack = New System.Windows.Forms.NumericUpDown()
        Me.cbTimeTrack = New System.Windows.Forms.CheckBox()
        Me.cmdTrial = New System.Windows.Forms.Button()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.rbUser = New System.Windows.Forms.RadioButton()
        Me.rbEnterprise = New System.Windows.Forms.RadioButton()
        Me.rbNetwork = New System.Windows.Forms.RadioButton()
        Me.tbNetFolder = New System.Windows.Forms.TextBox()
        Me.cmdSelFolder = New System.Windows.Forms.Button()
        Me.nsMelroLin = New System.Windows.Forms.NumericUpDown()
        Me.cbMelroLin = New System.Windows.Forms.CheckBox()
        Me.cmdShowAll = New System.Windows.Forms.Button()
        Me.VPExpiry = New System.Windows.Forms.DateTimePicker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cbHOTF = New System.Windows.Forms.CheckBox()
        Me.cbLead = New System.Windows.Forms.CheckBox()
        Me.cbWork = New System.Windows.Forms.CheckBox()
        Me.cbUser = New System.Windows.Forms.CheckBox()
        Me.nsDays = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cmdLegTrial = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.VPLabel = New System.Windows.Forms.Label()
        CType(Me.nsHOTF, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nsLead, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nsWork, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nsUser, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nsTimeTrack, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nsMelroLin, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.nsDays, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdRequest
        '
        Me.cmdRequest.Location = New System.Drawing.Point(205, 429)
        Me.cmdRequest.Name = "cmdRequest"
        Me.cmdRequest.Size = New System.Drawing.Size(144, 23)
        Me.cmdRequest.TabIndex = 0
        Me.cmdRequest.Text = "Request License File"
        Me.ToolTip1.SetToolTip(Me.cmdRequest, "Request a license file for a purchased product")
        Me.cmdRequest.UseVisualStyleBackColor = True
        '
        'tbSWVersion
        '
        Me.tbSWVersion.Location = New System.Drawing.Point(397, 165)
        Me.tbSWVersion.Name = "tbSWVersion"
        Me.tbSWVersion.Size = New System.Drawing.Size(100, 20)
        Me.tbSWVersion.TabIndex = 1
        Me.tbSWVersion.Text = "2012"
        Me.tbSWVersion.Visible = False
        '
        'nsHOTF
        '
        Me.nsHOTF.Location = New System.Drawing.Point(106, 119)
        Me.nsHOTF.Name = "nsHOTF"
        Me.nsHOTF.Size = New System.Drawing.Size(44, 20)
        Me.nsHOTF.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.nsHOTF, "No of Head of the Family licenses purchased")
        '
        'nsLead
        '
        Me.nsLead.Location = New System.Drawing.Point(106, 89)
        Me.nsLead.Name = "nsLead"
        Me.nsLead.Size = New System.Drawing.Size(44, 20)
        Me.nsLead.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.nsLead, "No of ZentaDex Leade licenses purchased")
        '
        'nsWork
        '
        Me.nsWork.Location = New System.Drawing.Point(106, 59)
        Me.nsWork.Name = "nsWork"
        Me.nsWork.Size = New System.Drawing.Size(44, 20)
        Me.nsWork.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.nsWork, "No of ZentaDex Workshared licenses purchased")
        '
        'nsUser
        '
        Me.nsUser.Location = New System.Drawing.Point(106, 29)
        Me.nsUser.Name = "nsUser"
        Me.nsUser.Size = New System.Drawing.Size(44, 20)
        Me.nsUser.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.nsUser, "No of ZentaDex user licenses purchased")
        '
        'rbSite
        '
        Me.rbSite.AutoSize = True
        Me.rbSite.Location = New System.Drawing.Point(400, 236)
        Me.rbSite.Name = "rbSite"
        Me.rbSite.Size = New System.Drawing.Size(43, 17)
        Me.rbSite.TabIndex = 1
        Me.rbSite.Text = "Site"
        Me.ToolTip1.SetToolTip(Me.rbSite, "Site licensed file for multiple computers")
        Me.rbSite.UseVisualStyleBackColor = True
        Me.rbSite.Visible = False
        '
        'rbSingle
        '
        Me.rbSingle.AutoSize = True
        Me.rbSingle.Checked = True
        Me.rbSingle.Location = New System.Drawing.Point(27, 28)
        Me.rbSingle.Name = "rbSingle"
        Me.rbSingle.Size = New System.Drawing.Size(54, 17)
        Me.rbSingle.TabIndex = 0
        Me.rbSingle.TabStop = True
        Me.rbSingle.Text = "Single"
        Me.ToolTip1.SetToolTip(Me.rbSingle, "License is locked to a single computer")
        Me.rbSingle.UseVisualStyleBackColor = True
        '
        'nsTimeTrack
        '
        Me.nsTimeTrack.Location = New System.Drawing.Point(106, 149)
        Me.nsTimeTrack.Name = "nsTimeTrack"
        Me.nsTimeTrack.Size = New System.Drawing.Size(44, 20)
        Me.nsTimeTrack.TabIndex = 9
        Me.ToolTip1.SetToolTip(Me.nsTimeTrack, "No of TimeTrack licenses purchased")
        '
        'cbTimeTrack
        '
        Me.cbTimeTrack.AutoSize = True
        Me.cbTimeTrack.Location = New System.Drawing.Point(7, 153)
        Me.cbTimeTrack.Name = "cbTimeTrack"
        Me.cbTimeTrack.Size = New System.Drawing.Size(89, 17)
        Me.cbTimeTrack.TabIndex = 8
        Me.cbTimeTrack.Text = "Time Tracker"
        Me.ToolTip1.SetToolTip(Me.cbTimeTrack, "License for Time Tracker software")
        Me.cbTimeTrack.UseVisualStyleBackColor = True
        '
        'cmdTrial
        '
        Me.cmdTrial.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdTrial.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdTrial.Location = New System.Drawing.Point(28, 93)
        Me.cmdTrial.Name = "cmdTrial"
        Me.cmdTrial.Size = New System.Drawing.Size(236, 23)
        Me.cmdTrial.TabIndex = 8
        Me.cmdTrial.Text = "Request ZentaDex Trial"
        Me.ToolTip1.SetToolTip(Me.cmdTrial, "Request an ZentaDex trial code")
        Me.cmdTrial.UseVisualStyleBackColor = False
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(21, 465)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(221, 13)
        Me.LinkLabel1.TabIndex = 14
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "http://www.vendor.example/shop"
        Me.ToolTip1.SetToolTip(Me.LinkLabel1, "Compare and buy ZentaDex versions")
        '
        'rbUser
        '
        Me.rbUser.AutoSize = True
        Me.rbUser.Location = New System.Drawing.Point(400, 205)
        Me.rbUser.Name = "rbUser"
        Me.rbUser.Size = New System.Drawing.Size(92, 17)
        Me.rbUser.TabIndex = 11
        Me.rbUser.Text = "Roaming User"
        Me.ToolTip1.SetToolTip(Me.rbUser, "User name based license")
        Me.rbUser.UseVisualStyleBackColor = True
        Me.rbUser.Visible = False
        '
        'rbEnterprise
        '
        Me.rbEnterprise.AutoSize = True
        Me.rbEnterprise.Location = New System.Drawing.Point(400, 267)
        Me.rbEnterprise.Name = "rbEnterprise"
        Me.rbEnterprise.Size = New System.Drawing.Size(72, 17)
        Me.rbEnterprise.TabIndex = 12
        Me.rbEnterprise.Text = "Enterprise"
        Me.ToolTip1.SetToolTip(Me.rbEnterprise, "Domain Based Enterprise license")
        Me.rbEnterprise.UseVisualStyleBackColor = True
        Me.rbEnterprise.Visible = False
        '
        'rbNetwork
        '
        Me.rbNetwork.AutoSize = True
        Me.rbNetwork.Location = New System.Drawing.Point(27, 59)
        Me.rbNetwork.Name = "rbNetwork"
        Me.rbNetwork.Size = New System.Drawing.Size(65, 17)
        Me.rbNetwork.TabIndex = 13
        Me.rbNetwork.Text = "Network"
        Me.ToolTip1.SetToolTip(Me.rbNetwork, "Network license ")
        Me.rbNetwork.UseVisualStyleBackColor = True
        '
        'tbNetFolder
        '
        Me.tbNetFolder.Location = New System.Drawing.Point(35, 401)
        Me.tbNetFolder.Name = "tbNetFolder"
        Me.tbNetFolder.Size = New System.Drawing.Size(280, 20)
        Me.tbNetFolder.TabIndex = 16
        Me.ToolTip1.SetToolTip(Me.tbNetFolder, "Location for network license control file. Must be Writeable for all users.")
        Me.tbNetFolder.Visible = False
        '
        'cmdSelFolder
        '
        Me.cmdSelFolder.Location = New System.Drawing.Point(321, 400)
        Me.cmdSelFolder.Name = "cmdSelFolder"
        Me.cmdSelFolder.Size = New System.Drawing.Size(23, 23)
        Me.cmdSelFolder.TabIndex = 17
        Me.cmdSelFolder.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmdSelFolder, "Browse for network license folder. Must be writeable by all users.")
        Me.cmdSelFolder.UseVisualStyleBackColor = True
        Me.cmdSelFolder.Visible = False
        '
        'nsMelroLin
        '
        Me.nsMelroLin.Location = New System.Drawing.Point(106, 180)
        Me.nsMelroLin.Name = "nsMelroLin"
        Me.nsMelroLin.Size = New System.Drawing.Size(44, 20)
        Me.nsMelroLin.TabIndex = 11
        Me.ToolTip1.SetToolTip(Me.nsMelroLin, "No of ViewlistVP licenses purchased")
        '
        'cbMelroLin
        '
        Me.cbMelroLin.AutoSize = True
        Me.cbMelroLin.Location = New System.Drawing.Point(6, 181)
        Me.cbMelroLin.Name = "cbMelroLin"
        Me.cbMelroLin.Size = New System.Drawing.Size(83, 17)
        Me.cbMelroLin.TabIndex = 10
        Me.cbMelroLin.Text = "MelrolinVP"
        Me.ToolTip1.SetToolTip(Me.cbMelroLin, "License for MelrolinVP software")
        Me.cbMelroLin.UseVisualStyleBackColor = True
        '
        'cmdShowAll
        '
        Me.cmdShowAll.Location = New System.Drawing.Point(184, 163)
        Me.cmdShowAll.Name = "cmdShowAll"
        Me.cmdShowAll.Size = New System.Drawing.Size(29, 19)
        Me.cmdShowAll.TabIndex = 19
        Me.cmdShowAll.Text = ">"
        Me.ToolTip1.SetToolTip(Me.cmdShowAll, "Show All License Types")
        Me.cmdShowAll.UseVisualStyleBackColor = True
        '
        'VPExpiry
        '
        Me.VPExpiry.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.VPExpiry.Location = New System.Drawing.Point(205, 368)
        Me.VPExpiry.Name = "VPExpiry"
        Me.VPExpiry.Size = New System.Drawing.Size(136, 20)
        Me.VPExpiry.TabIndex = 18
        Me.ToolTip1.SetToolTip(Me.VPExpiry, "The expiry date for your MelrolinVP subscription.")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(397, 146)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(84, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "ZentaDex Release"
        Me.Label1.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.nsMelroLin)
        Me.GroupBox1.Controls.Add(Me.cbMelroLin)
        Me.GroupBox1.Controls.Add(Me.nsTimeTrack)
        Me.GroupBox1.Controls.Add(Me.cbTimeTrack)
        Me.GroupBox1.Controls.Add(Me.nsHOTF)
        Me.GroupBox1.Controls.Add(Me.nsLead)
        Me.GroupBox1.Controls.Add(Me.nsWork)
        Me.GroupBox1.Controls.Add(Me.nsUser)
        Me.GroupBox1.Controls.Add(Me.cbHOTF)
        Me.GroupBox1.Controls.Add(Me.cbLead)
        Me.GroupBox1.Controls.Add(Me.cbWork)
        Me.GroupBox1.Controls.Add(Me.cbUser)
        Me.GroupBox1.Location = New System.Drawing.Point(28, 188)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(156, 207)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Licenses"
        '
        'cbHOTF
        '
        Me.cbHOTF.AutoSize = True
        Me.cbHOTF.Location = New System.Drawing.Point(7, 122)
        Me.cbHOTF.Name = "cbHOTF"
        Me.cbHOTF.Size = New System.Drawing.Size(55, 17)
        Me.cbHOTF.TabIndex = 3
        Me.cbHOTF.Text = "HOTF"
        Me.cbHOTF.UseVisualStyleBackColor = True
        '
        'cbLead
        '
        Me.cbLead.AutoSize = True
        Me.cbLead.Location = New System.Drawing.Point(7, 91)
        Me.cbLead.Name = "cbLead"
        Me.cbLead.Size = New System.Drawing.Size(59, 17)
        Me.cbLead.TabIndex = 2
        Me.cbLead.Text = "Leader"
        Me.cbLead.UseVisualStyleBackColor = True
        '
        'cbWork
        '
        Me.cbWork.AutoSize = True
        Me.cbWork.Location = New System.Drawing.Point(7, 60)
        Me.cbWork.Name = "cbWork"
        Me.cbWork.Size = New System.Drawing.Size(84, 17)
        Me.cbWork.TabIndex = 1
        Me.cbWork.Text = "Workshared"
        Me.cbWork.UseVisualStyleBackColor = True
        '
        'cbUser
        '
        Me.cbUser.AutoSize = True
        Me.cbUser.Location = New System.Drawing.Point(7, 29)
        Me.cbUser.Name = "cbUser"
        Me.cbUser.Size = New System.Drawing.Size(48, 17)
        Me.cbUser.TabIndex = 0
        Me.cbUser.Text = "User"
        Me.cbUser.UseVisualStyleBackColor = True
        '
        'nsDays
        '
        Me.nsDays.Location = New System.Drawing.Point(398, 114)
        Me.nsDays.Maximum = New Decimal(New Integer() {365, 0, 0, 0})
        Me.nsDays.Name = "nsDays"
        Me.nsDays.Size = New System.Drawing.Size(83, 20)
        Me.nsDays.TabIndex = 4
        Me.nsDays.Value = New Decimal(New Integer() {365, 0, 0, 0})
        Me.nsDays.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(398, 93)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Days to Expiry"
        Me.Label2.Visible = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rbNetwork)
        Me.GroupBox2.Controls.Add(Me.rbSingle)
        Me.GroupBox2.Location = New System.Drawing.Point(208, 188)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(141, 90)
        Me.GroupBox2.TabIndex = 6
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "License Type"
        '
        'cmdLegTrial
        '
        Me.cmdLegTrial.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdLegTrial.Location = New System.Drawing.Point(400, 312)
        Me.cmdLegTrial.Name = "cmdLegTrial"
        Me.cmdLegTrial.Size = New System.Drawing.Size(148, 23)
        Me.cmdLegTrial.TabIndex = 10
        Me.cmdLegTrial.Text = "Request ARLegend Trial"
        Me.cmdLegTrial.UseVisualStyleBackColor = True
        Me.cmdLegTrial.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(32, 163)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(146, 16)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Purchased Software"
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.SYROFEN2_Logo_Square_small
        Me.PictureBox2.Location = New System.Drawing.Point(288, 22)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(57, 52)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 13
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.SYROFEN_Logo_Full_small
        Me.PictureBox1.Location = New System.Drawing.Point(24, 22)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(241, 52)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 12
        Me.PictureBox1.TabStop = False
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(270, 93)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 15
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'VPLabel
        '
        Me.VPLabel.AutoSize = True
        Me.VPLabel.Location = New System.Drawing.Point(205, 346)
        Me.VPLabel.Name = "VPLabel"
        Me.VPLabel.Size = New System.Drawing.Size(95, 13)
        Me.VPLabel.TabIndex = 20
        Me.VPLabel.Text = "MelrolinVP Expiry"
        '
        'LicenseRequestForm
        '
        Me.AcceptButton = Me.cmdTrial
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(365, 494)
        Me.Controls.Add(Me.VPLabel)
        Me.Controls.Add(Me.cmdShowAll)
        Me.Controls.Add(Me.VPExpiry)
        Me.Controls.Add(Me.cmdSelFolder)
        Me.Controls.Add(Me.rbEnterprise)
        Me.Controls.Add(Me.rbUser)
        Me.Controls.Add(Me.tbNetFolder)
        Me.Controls.Add(Me.rbSite)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.cmdLegTrial)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmdTrial)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.nsDays)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbSWVersion)
        Me.Controls.Add(Me.cmdRequest)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "LICENSING")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LicenseRequestForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "ZentaDex License Generator"
        CType(Me.nsHOTF, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nsLead, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nsWork, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nsUser, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nsTimeTrack, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nsMelroLin, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.nsDays, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmdRequest As Button
    Friend WithEvents tbSWVersion As TextBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents Label1 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents nsHOTF As NumericUpDown
    Friend WithEvents nsLead As NumericUpDown
    Friend WithEvents nsWork As NumericUpDown
    Friend WithEvents nsUser As NumericUpDown
    Friend WithEvents cbHOTF As CheckBox
    Friend WithEvents cbLead As CheckBox
    Friend WithEvents cbWork As CheckBox
    Friend WithEvents cbUser As CheckBox
    Friend WithEvents nsDays As NumericUpDown
    Friend WithEvents Label2 As Label
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents rbSite As RadioButton
    Friend WithEvents rbSingle As RadioButton
    Friend WithEvents cmdTrial As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents nsTimeTrack As NumericUpDown
    Friend WithEvents cbTimeTrack As CheckBox
    Friend WithEvents cmdLegTrial As Button
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents LinkLabel1 As LinkLabel
    Friend WithEvents rbEnterprise As RadioButton
    Friend WithEvents rbUser As RadioButton
    Friend WithEvents cmdCancel As Button
    Friend WithEvents rbNetwork As RadioButton
    Friend WithEvents tbNetFolder As TextBox
    Friend WithEvents cmdSelFolder As Button
    Friend WithEvents nsMelroLin As NumericUpDown
    Friend WithEvents cbMelroLin As CheckBox
    Friend WithEvents VPExpiry As DateTimePicker
    Friend WithEvents cmdShowAll As Button
    Friend WithEvents VPLabel As Label
End Class
