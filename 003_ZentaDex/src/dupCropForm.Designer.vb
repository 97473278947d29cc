<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dupCropForm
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.cbCrop = New System.Windows.Forms.CheckBox()
        Me.cbAnnCopy = New System.Windows.Forms.CheckBox()
        Me.cbOpen = New System.Windows.Forms.CheckBox()
        Me.gbCropVis = New System.Windows.Forms.GroupBox()
        Me.rbNoChange = New System.Windows.Forms.RadioButton()
        Me.rbVisible = New System.Windows.Forms.RadioButton()
        Me.rbHidden = New System.Windows.Forms.RadioButton()
        Me.gbAnn = New System.Windows.Forms.GroupBox()
        Me.rbAnnUseView = New System.Windows.Forms.RadioButton()
        Me.rbAnnUseValues = New System.Windows.Forms.RadioButton()
        Me.lblLeft = New System.Windows.Forms.Label()
        Me.lblRight = New System.Windows.Forms.Label()
        Me.lblTop = New System.Windows.Forms.Label()
        Me.lblBot = New System.Windows.Forms.Label()
        Me.tbLeft = New System.Windows.Forms.TextBox()
        Me.tbRight = New System.Windows.Forms.TextBox()
        Me.tbTop = New System.Windows.Forms.TextBox()
        Me.tbBot = New System.Windows.Forms.TextBox()
        Me.cmdAnnSetFromView = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCropVis.SuspendLayout()
        Me.gbAnn.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        Me.dgv.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgv.Location = New System.Drawing.Point(12, 12)
        Me.dgv.Name = "dgv"
        Me.dgv.ReadOnly = True
        Me.dgv.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv.Size = New System.Drawing.Size(440, 300)
        Me.dgv.TabIndex = 0
        '
        'cbCrop
        '
        Me.cbCrop.AutoSize = True
        Me.cbCrop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbCrop.Location = New System.Drawing.Point(465, 12)
        Me.cbCrop.Name = "cbCrop"
        Me.cbCrop.Text = "Copy crop region"
        '
        'cbAnnCopy
        '
        Me.cbAnnCopy.AutoSize = True
        Me.cbAnnCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbAnnCopy.Location = New System.Drawing.Point(465, 35)
        Me.cbAnnCopy.Name = "cbAnnCopy"
        Me.cbAnnCopy.Text = "Copy annotation crop"
        '
        'cbOpen
        '
        Me.cbOpen.AutoSize = True
        Me.cbOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbOpen.Location = New System.Drawing.Point(465, 58)
        Me.cbOpen.Name = "cbOpen"
        Me.cbOpen.Text = "Open views"
        '
        'gbCropVis
        '
        Me.gbCropVis.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbCropVis.Controls.Add(Me.rbNoChange)
        Me.gbCropVis.Controls.Add(Me.rbVisible)
        Me.gbCropVis.Controls.Add(Me.rbHidden)
        Me.gbCropVis.Location = New System.Drawing.Point(465, 84)
        Me.gbCropVis.Name = "gbCropVis"
        Me.gbCropVis.Size = New System.Drawing.Size(180, 90)
        Me.gbCropVis.Text = "Crop region visibility"
        '
        'rbNoChange
        '
        Me.rbNoChange.AutoSize = True
        Me.rbNoChange.Checked = True
        Me.rbNoChange.Location = New System.Drawing.Point(10, 20)
        Me.rbNoChange.Name = "rbNoChange"
        Me.rbNoChange.Text = "No change"
        '
        'rbVisible
        '
        Me.rbVisible.AutoSize = True
        Me.rbVisible.Location = New System.Drawing.Point(10, 42)
        Me.rbVisible.Name = "rbVisible"
        Me.rbVisible.Text = "Visible"
        '
        'rbHidden
        '
        Me.rbHidden.AutoSize = True
        Me.rbHidden.Location = New System.Drawing.Point(10, 64)
        Me.rbHidden.Name = "rbHidden"
        Me.rbHidden.Text = "Hidden"
        '
        'gbAnn
        '
        Me.gbAnn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbAnn.Controls.Add(Me.rbAnnUseView)
        Me.gbAnn.Controls.Add(Me.rbAnnUseValues)
        Me.gbAnn.Controls.Add(Me.lblLeft)
        Me.gbAnn.Controls.Add(Me.tbLeft)
        Me.gbAnn.Controls.Add(Me.lblRight)
        Me.gbAnn.Controls.Add(Me.tbRight)
        Me.gbAnn.Controls.Add(Me.lblTop)
        Me.gbAnn.Controls.Add(Me.tbTop)
        Me.gbAnn.Controls.Add(Me.lblBot)
        Me.gbAnn.Controls.Add(Me.tbBot)
        Me.gbAnn.Controls.Add(Me.cmdAnnSetFromView)
        Me.gbAnn.Location = New System.Drawing.Point(465, 180)
        Me.gbAnn.Name = "gbAnn"
        Me.gbAnn.Size = New System.Drawing.Size(180, 200)
        Me.gbAnn.Text = "Annotation crop offsets"
        '
        'rbAnnUseView
        '
        Me.rbAnnUseView.AutoSize = True
        Me.rbAnnUseView.Checked = True
        Me.rbAnnUseView.Location = New System.Drawing.Point(10, 20)
        Me.rbAnnUseView.Name = "rbAnnUseView"
        Me.rbAnnUseView.Text = "As the active view"
        '
        'rbAnnUseValues
        '
        Me.rbAnnUseValues.AutoSize = True
        Me.rbAnnUseValues.Location = New System.Drawing.Point(10, 42)
        Me.rbAnnUseValues.Name = "rbAnnUseValues"
        Me.rbAnnUseValues.Text = "These offsets"
        '
        'lblLeft
        '
        Me.lblLeft.AutoSize = True
        Me.lblLeft.Location = New System.Drawing.Point(10, 70)
        Me.lblLeft.Name = "lblLeft"
        Me.lblLeft.Text = "Left"
        '
        'tbLeft
        '
        Me.tbLeft.Location = New System.Drawing.Point(70, 67)
        Me.tbLeft.Name = "tbLeft"
        Me.tbLeft.Size = New System.Drawing.Size(95, 20)
        Me.tbLeft.Text = "0"
        '
        'lblRight
        '
        Me.lblRight.AutoSize = True
        Me.lblRight.Location = New System.Drawing.Point(10, 96)
        Me.lblRight.Name = "lblRight"
        Me.lblRight.Text = "Right"
        '
        'tbRight
        '
        Me.tbRight.Location = New System.Drawing.Point(70, 93)
        Me.tbRight.Name = "tbRight"
        Me.tbRight.Size = New System.Drawing.Size(95, 20)
        Me.tbRight.Text = "0"
        '
        'lblTop
        '
        Me.lblTop.AutoSize = True
        Me.lblTop.Location = New System.Drawing.Point(10, 122)
        Me.lblTop.Name = "lblTop"
        Me.lblTop.Text = "Top"
        '
        'tbTop
        '
        Me.tbTop.Location = New System.Drawing.Point(70, 119)
        Me.tbTop.Name = "tbTop"
        Me.tbTop.Size = New System.Drawing.Size(95, 20)
        Me.tbTop.Text = "0"
        '
        'lblBot
        '
        Me.lblBot.AutoSize = True
        Me.lblBot.Location = New System.Drawing.Point(10, 148)
        Me.lblBot.Name = "lblBot"
        Me.lblBot.Text = "Bottom"
        '
        'tbBot
        '
        Me.tbBot.Location = New System.Drawing.Point(70, 145)
        Me.tbBot.Name = "tbBot"
        Me.tbBot.Size = New System.Drawing.Size(95, 20)
        Me.tbBot.Text = "0"
        '
        'cmdAnnSetFromView
        '
        Me.cmdAnnSetFromView.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdAnnSetFromView.Location = New System.Drawing.Point(10, 170)
        Me.cmdAnnSetFromView.Name = "cmdAnnSetFromView"
        Me.cmdAnnSetFromView.Size = New System.Drawing.Size(155, 23)
        Me.cmdAnnSetFromView.Text = "Set from active view"
        Me.cmdAnnSetFromView.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(489, 389)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(570, 389)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'dupCropForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(657, 424)
        Me.Controls.Add(Me.dgv)
        Me.Controls.Add(Me.cbCrop)
        Me.Controls.Add(Me.cbAnnCopy)
        Me.Controls.Add(Me.cbOpen)
        Me.Controls.Add(Me.gbCropVis)
        Me.Controls.Add(Me.gbAnn)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Name = "dupCropForm"
        Me.Text = "Duplicate Cropping"
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCropVis.ResumeLayout(False)
        Me.gbCropVis.PerformLayout()
        Me.gbAnn.ResumeLayout(False)
        Me.gbAnn.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgv As System.Windows.Forms.DataGridView
    Friend WithEvents cbCrop As System.Windows.Forms.CheckBox
    Friend WithEvents cbAnnCopy As System.Windows.Forms.CheckBox
    Friend WithEvents cbOpen As System.Windows.Forms.CheckBox
    Friend WithEvents gbCropVis As System.Windows.Forms.GroupBox
    Friend WithEvents rbNoChange As System.Windows.Forms.RadioButton
    Friend WithEvents rbVisible As System.Windows.Forms.RadioButton
    Friend WithEvents rbHidden As System.Windows.Forms.RadioButton
    Friend WithEvents gbAnn As System.Windows.Forms.GroupBox
    Friend WithEvents rbAnnUseView As System.Windows.Forms.RadioButton
    Friend WithEvents rbAnnUseValues As System.Windows.Forms.RadioButton
    Friend WithEvents lblLeft As System.Windows.Forms.Label
    Friend WithEvents lblRight As System.Windows.Forms.Label
    Friend WithEvents lblTop As System.Windows.Forms.Label
    Friend WithEvents lblBot As System.Windows.Forms.Label
    Friend WithEvents tbLeft As System.Windows.Forms.TextBox
    Friend WithEvents tbRight As System.Windows.Forms.TextBox
    Friend WithEvents tbTop As System.Windows.Forms.TextBox
    Friend WithEvents tbBot As System.Windows.Forms.TextBox
    Friend WithEvents cmdAnnSetFromView As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
