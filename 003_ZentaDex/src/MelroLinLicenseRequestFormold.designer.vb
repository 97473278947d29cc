<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MelroLinLicenseRequestFormold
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
        Me.cmdRequest = New System.Windows.Forms.Button
        Me.tbSWVersion = New System.Windows.Forms.TextBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.nsUser = New System.Windows.Forms.NumericUpDown
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.rbNetwork = New System.Windows.Forms.RadioButton
        Me.tbNetFolder = New System.Windows.Forms.TextBox
        Me.cmdSelFolder = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.nsDays = New System.Windows.Forms.NumericUpDown
        Me.Label2 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.cmdLegTrial = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.cmdCancel = New System.Windows.Forms.Button
        CType(Me.nsUser, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.nsDays, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdRequest
        '
        Me.cmdRequest.Location = New System.Drawing.Point(201, 258)
        Me.cmdRequest.Name = "cmdRequest"
        Me.cmdRequest.Size = New System.Drawing.Size(144, 23)
        Me.cmdRequest.TabIndex = 0
        Me.cmdRequest.Text = "Request License File"
        Me.ToolTip1.SetToolTip(Me.cmdRequest, "Request a license file for a purchased product")
        Me.cmdRequest.UseVisualStyleBackColor = True
        '
        'tbSWVersion
        '
        Me.tbSWVersion.Location = New System.Drawing.Point(21, 96)
        Me.tbSWVersion.Name = "tbSWVersion"
        Me.tbSWVersion.Size = New System.Drawing.Size(100, 20)
        Me.tbSWVersion.TabIndex = 1
        Me.tbSWVersion.Text = "2012"
        Me.tbSWVersion.Visible = False
        '
        'nsUser
        '
        Me.nsUser.Location = New System.Drawing.Point(84, 29)
        Me.nsUser.Name = "nsUser"
        Me.nsUser.Size = New System.Drawing.Size(66, 20)
        Me.nsUser.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.nsUser, "No of ZentaDex user licenses purchased")
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(21, 293)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(231, 13)
        Me.LinkLabel1.TabIndex = 14
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "http://www.vendor.example/#!store"
        Me.ToolTip1.SetToolTip(Me.LinkLabel1, "Compare and buy ZentaDex versions")
        '
        'rbNetwork
        '
        Me.rbNetwork.AutoSize = True
        Me.rbNetwork.Checked = True
        Me.rbNetwork.Location = New System.Drawing.Point(16, 28)
        Me.rbNetwork.Name = "rbNetwork"
        Me.rbNetwork.Size = New System.Drawing.Size(65, 17)
        Me.rbNetwork.TabIndex = 13
        Me.rbNetwork.TabStop = True
        Me.rbNetwork.Text = "Network"
        Me.ToolTip1.SetToolTip(Me.rbNetwork, "Network license ")
        Me.rbNetwork.UseVisualStyleBackColor = True
        '
        'tbNetFolder
        '
        Me.tbNetFolder.Location = New System.Drawing.Point(31, 230)
        Me.tbNetFolder.Name = "tbNetFolder"
        Me.tbNetFolder.Size = New System.Drawing.Size(280, 20)
        Me.tbNetFolder.TabIndex = 16
        Me.ToolTip1.SetToolTip(Me.tbNetFolder, "Location for network license control file. Must be Writeable for all users.")
        '
        'cmdSelFolder
        '
        Me.cmdSelFolder.Location = New System.Drawing.Point(317, 229)
        Me.cmdSelFolder.Name = "cmdSelFolder"
        Me.cmdSelFolder.Size = New System.Drawing.Size(23, 23)
        Me.cmdSelFolder.TabIndex = 17
        Me.cmdSelFolder.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmdSelFolder, "Browse for network license folder. Must be writeable by all users.")
        Me.cmdSelFolder.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(21, 77)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(84, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "ZentaDex Release"
        Me.Label1.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.nsUser)
        Me.GroupBox1.Location = New System.Drawing.Point(21, 153)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(156, 63)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Licenses"
        '
        'nsDays
        '
        Me.nsDays.Location = New System.Drawing.Point(143, 97)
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
        Me.Label2.Location = New System.Drawing.Point(143, 76)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Days to Expiry"
        Me.Label2.Visible = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rbNetwork)
        Me.GroupBox2.Location = New System.Drawing.Point(201, 153)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(141, 63)
        Me.GroupBox2.TabIndex = 6
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "License Type"
        Me.GroupBox2.Visible = False
        '
        'cmdLegTrial
        '
        Me.cmdLegTrial.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdLegTrial.Location = New System.Drawing.Point(400, 312)
        Me.cmdLegTrial.Name = "cmdLegTrial"
        Me.cmdLegTrial.Size = New System.Drawing.Size(148, 23)
        Me.cmdLegTrial.TabIndex = 10
        Me.cmdLegTrial.Text = "Request TaldaLia Trial"
        Me.cmdLegTrial.UseVisualStyleBackColor = True
        Me.cmdLegTrial.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(28, 130)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(125, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Request Activation Code"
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
        'MelroLinLicenseRequestForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(374, 317)
        Me.Controls.Add(Me.cmdSelFolder)
        Me.Controls.Add(Me.tbNetFolder)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.cmdLegTrial)
        Me.Controls.Add(Me.Label3)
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
        Me.Name = "MelroLinLicenseRequestForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "ZentaDex-MelrolinVP License Generator"
        CType(Me.nsUser, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.nsDays, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdRequest As System.Windows.Forms.Button
    Friend WithEvents tbSWVersion As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents nsUser As System.Windows.Forms.NumericUpDown
    Friend WithEvents nsDays As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cmdLegTrial As System.Windows.Forms.Button
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents rbNetwork As System.Windows.Forms.RadioButton
    Friend WithEvents tbNetFolder As System.Windows.Forms.TextBox
    Friend WithEvents cmdSelFolder As System.Windows.Forms.Button
End Class
