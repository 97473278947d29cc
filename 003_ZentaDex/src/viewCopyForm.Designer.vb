<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class viewCopyForm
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
        Me.tbPrefix = New System.Windows.Forms.TextBox()
        Me.tbRepTo = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbRepFrm = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tbSuffix = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tbPreview = New System.Windows.Forms.TextBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbWithDetail = New System.Windows.Forms.CheckBox()
        Me.tbScale = New System.Windows.Forms.TextBox()
        Me.lbTblock = New System.Windows.Forms.ComboBox()
        Me.lbViewPort = New System.Windows.Forms.ComboBox()
        Me.cbOverwrite = New System.Windows.Forms.CheckBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cmdRecreate = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbPrefix
        '
        Me.tbPrefix.Location = New System.Drawing.Point(14, 30)
        Me.tbPrefix.Name = "tbPrefix"
        Me.tbPrefix.Size = New System.Drawing.Size(100, 20)
        Me.tbPrefix.TabIndex = 1
        '
        'tbRepTo
        '
        Me.tbRepTo.Location = New System.Drawing.Point(125, 79)
        Me.tbRepTo.Name = "tbRepTo"
        Me.tbRepTo.Size = New System.Drawing.Size(100, 20)
        Me.tbRepTo.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(33, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Prefix"
        '
        'tbRepFrm
        '
        Me.tbRepFrm.Location = New System.Drawing.Point(14, 79)
        Me.tbRepFrm.Name = "tbRepFrm"
        Me.tbRepFrm.Size = New System.Drawing.Size(100, 20)
        Me.tbRepFrm.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(122, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(33, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Suffix"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(122, 62)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(29, 13)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "With"
        '
        'tbSuffix
        '
        Me.tbSuffix.Location = New System.Drawing.Point(125, 30)
        Me.tbSuffix.Name = "tbSuffix"
        Me.tbSuffix.Size = New System.Drawing.Size(100, 20)
        Me.tbSuffix.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(14, 62)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(47, 13)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Replace"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(14, 112)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(45, 13)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "Preview"
        '
        'tbPreview
        '
        Me.tbPreview.Location = New System.Drawing.Point(14, 135)
        Me.tbPreview.Name = "tbPreview"
        Me.tbPreview.ReadOnly = True
        Me.tbPreview.Size = New System.Drawing.Size(211, 20)
        Me.tbPreview.TabIndex = 17
        '
        'cbWithDetail
        '
        Me.cbWithDetail.AutoSize = True
        Me.cbWithDetail.Location = New System.Drawing.Point(17, 168)
        Me.cbWithDetail.Name = "cbWithDetail"
        Me.cbWithDetail.Size = New System.Drawing.Size(137, 17)
        Me.cbWithDetail.TabIndex = 5
        Me.cbWithDetail.Text = "Duplicate with Detailing"
        Me.ToolTip1.SetToolTip(Me.cbWithDetail, "Duplicate detailing")
        Me.cbWithDetail.UseVisualStyleBackColor = True
        '
        'tbScale
        '
        Me.tbScale.Location = New System.Drawing.Point(91, 18)
        Me.tbScale.Name = "tbScale"
        Me.tbScale.Size = New System.Drawing.Size(116, 20)
        Me.tbScale.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.tbScale, "Apply a scale factor to duplicated views. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e.g., Use a factor of 2" &
        " to go from 1:100 to 1:50" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "or a factor of 0.5 to go from 1:50 to 1:100.")
        '
        'lbTblock
        '
        Me.lbTblock.FormattingEnabled = True
        Me.lbTblock.Location = New System.Drawing.Point(91, 50)
        Me.lbTblock.Name = "lbTblock"
        Me.lbTblock.Size = New System.Drawing.Size(116, 21)
        Me.lbTblock.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.lbTblock, "Alternate title block to be used")
        '
        'lbViewPort
        '
        Me.lbViewPort.FormattingEnabled = True
        Me.lbViewPort.Location = New System.Drawing.Point(91, 83)
        Me.lbViewPort.Name = "lbViewPort"
        Me.lbViewPort.Size = New System.Drawing.Size(116, 21)
        Me.lbViewPort.TabIndex = 24
        Me.ToolTip1.SetToolTip(Me.lbViewPort, "Alternate Viewport Lable to be used")
        '
        'cbOverwrite
        '
        Me.cbOverwrite.AutoSize = True
        Me.cbOverwrite.Location = New System.Drawing.Point(17, 191)
        Me.cbOverwrite.Name = "cbOverwrite"
        Me.cbOverwrite.Size = New System.Drawing.Size(102, 17)
        Me.cbOverwrite.TabIndex = 24
        Me.cbOverwrite.Text = "Overwrite Views"
        Me.ToolTip1.SetToolTip(Me.cbOverwrite, "Overwrite existing views")
        Me.cbOverwrite.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(97, 384)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(128, 23)
        Me.cmdOK.TabIndex = 9
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(14, 384)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 23)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 25)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(67, 13)
        Me.Label6.TabIndex = 21
        Me.Label6.Text = "Scale Factor"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lbViewPort)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.lbTblock)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.tbScale)
        Me.GroupBox1.Location = New System.Drawing.Point(14, 225)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(213, 117)
        Me.GroupBox1.TabIndex = 23
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Options"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 91)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(62, 13)
        Me.Label8.TabIndex = 25
        Me.Label8.Text = "VPort Label"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 58)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(57, 13)
        Me.Label7.TabIndex = 23
        Me.Label7.Text = "Title Block"
        '
        'cmdRecreate
        '
        Me.cmdRecreate.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdRecreate.Location = New System.Drawing.Point(97, 355)
        Me.cmdRecreate.Name = "cmdRecreate"
        Me.cmdRecreate.Size = New System.Drawing.Size(128, 23)
        Me.cmdRecreate.TabIndex = 25
        Me.cmdRecreate.Text = "Recreate Elevations"
        Me.ToolTip1.SetToolTip(Me.cmdRecreate, "Recreate elevation views to fix plotting issues")
        Me.cmdRecreate.UseVisualStyleBackColor = True
        '
        'viewCopyForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(241, 420)
        Me.Controls.Add(Me.cmdRecreate)
        Me.Controls.Add(Me.cbOverwrite)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cbWithDetail)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.tbPreview)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.tbPrefix)
        Me.Controls.Add(Me.tbRepTo)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbRepFrm)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.tbSuffix)
        Me.Controls.Add(Me.Label4)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpProvider1.SetHelpKeyword(Me, "SHEET MANAGER")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "viewCopyForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Sheet Duplicator"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbPrefix As System.Windows.Forms.TextBox
    Friend WithEvents tbRepTo As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbRepFrm As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tbSuffix As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tbPreview As System.Windows.Forms.TextBox
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cbWithDetail As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents tbScale As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lbTblock As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lbViewPort As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cbOverwrite As System.Windows.Forms.CheckBox
    Friend WithEvents cmdRecreate As Button
End Class
