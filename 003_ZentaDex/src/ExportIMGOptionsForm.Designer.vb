<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExportIMGOptionsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.thisname = New System.Windows.Forms.Label()
        Me.exportRangeGroupBox = New System.Windows.Forms.GroupBox()
        Me.selectRange = New System.Windows.Forms.Button()
        Me.radioButtonSelectView = New System.Windows.Forms.RadioButton()
        Me.visiblePortionOption = New System.Windows.Forms.RadioButton()
        Me.radioButtonCurrentView = New System.Windows.Forms.RadioButton()
        Me.imageSizeGroupBox = New System.Windows.Forms.GroupBox()
        Me.pixels = New System.Windows.Forms.Label()
        Me.pixelValue = New System.Windows.Forms.TextBox()
        Me.panel1 = New System.Windows.Forms.Panel()
        Me.verticalOption = New System.Windows.Forms.RadioButton()
        Me.horizontalOption = New System.Windows.Forms.RadioButton()
        Me.actual = New System.Windows.Forms.Label()
        Me.zoomSize = New System.Windows.Forms.NumericUpDown()
        Me.Direction = New System.Windows.Forms.Label()
        Me.zoomOption = New System.Windows.Forms.RadioButton()
        Me.fitToOption = New System.Windows.Forms.RadioButton()
        Me.formatGroupBox = New System.Windows.Forms.GroupBox()
        Me.RIQCom = New System.Windows.Forms.ComboBox()
        Me.noShadedCom = New System.Windows.Forms.ComboBox()
        Me.label1 = New System.Windows.Forms.Label()
        Me.Non = New System.Windows.Forms.Label()
        Me.shadedCom = New System.Windows.Forms.ComboBox()
        Me.shaded = New System.Windows.Forms.Label()
        Me.okButton = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdName = New System.Windows.Forms.Button()
        Me.lblTemplate = New System.Windows.Forms.Label()
        Me.textboxSaveAs = New System.Windows.Forms.TextBox()
        Me.changePath = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.exportRangeGroupBox.SuspendLayout()
        Me.imageSizeGroupBox.SuspendLayout()
        Me.panel1.SuspendLayout()
        CType(Me.zoomSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.formatGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'thisname
        '
        Me.thisname.AutoSize = True
        Me.thisname.Location = New System.Drawing.Point(13, 24)
        Me.thisname.Name = "thisname"
        Me.thisname.Size = New System.Drawing.Size(116, 13)
        Me.thisname.TabIndex = 1
        Me.thisname.Text = "ExportIMGOptionsForm"
        '
        'exportRangeGroupBox
        '
        Me.exportRangeGroupBox.Controls.Add(Me.selectRange)
        Me.exportRangeGroupBox.Controls.Add(Me.radioButtonSelectView)
        Me.exportRangeGroupBox.Controls.Add(Me.visiblePortionOption)
        Me.exportRangeGroupBox.Controls.Add(Me.radioButtonCurrentView)
        Me.exportRangeGroupBox.Location = New System.Drawing.Point(12, 117)
        Me.exportRangeGroupBox.Name = "exportRangeGroupBox"
        Me.exportRangeGroupBox.Size = New System.Drawing.Size(489, 46)
        Me.exportRangeGroupBox.TabIndex = 1
        Me.exportRangeGroupBox.TabStop = False
        Me.exportRangeGroupBox.Text = "Export Range"
        '
        'selectRange
        '
        Me.selectRange.Location = New System.Drawing.Point(443, 16)
        Me.selectRange.Name = "selectRange"
        Me.selectRange.Size = New System.Drawing.Size(27, 23)
        Me.selectRange.TabIndex = 9
        Me.selectRange.Text = "..."
        Me.selectRange.UseVisualStyleBackColor = True
        '
        'radioButtonSelectView
        '
        Me.radioButtonSelectView.AutoSize = True
        Me.radioButtonSelectView.Location = New System.Drawing.Point(307, 19)
        Me.radioButtonSelectView.Name = "radioButtonSelectView"
        Me.radioButtonSelectView.Size = New System.Drawing.Size(133, 17)
        Me.radioButtonSelectView.TabIndex = 8
        Me.radioButtonSelectView.TabStop = True
        Me.radioButtonSelectView.Text = "Selected views/sheets"
        Me.radioButtonSelectView.UseVisualStyleBackColor = True
        '
        'visiblePortionOption
        '
        Me.visiblePortionOption.AutoSize = True
        Me.visiblePortionOption.Location = New System.Drawing.Point(124, 19)
        Me.visiblePortionOption.Name = "visiblePortionOption"
        Me.visiblePortionOption.Size = New System.Drawing.Size(177, 17)
        Me.visiblePortionOption.TabIndex = 7
        Me.visiblePortionOption.TabStop = True
        Me.visiblePortionOption.Text = "Visible portion of current window"
        Me.visiblePortionOption.UseVisualStyleBackColor = True
        '
        'radioButtonCurrentView
        '
        Me.radioButtonCurrentView.AutoSize = True
        Me.radioButtonCurrentView.Location = New System.Drawing.Point(20, 19)
        Me.radioButtonCurrentView.Name = "radioButtonCurrentView"
        Me.radioButtonCurrentView.Size = New System.Drawing.Size(98, 17)
        Me.radioButtonCurrentView.TabIndex = 6
        Me.radioButtonCurrentView.TabStop = True
        Me.radioButtonCurrentView.Text = "Current window"
        Me.radioButtonCurrentView.UseVisualStyleBackColor = True
        '
        'imageSizeGroupBox
        '
        Me.imageSizeGroupBox.Controls.Add(Me.pixels)
        Me.imageSizeGroupBox.Controls.Add(Me.pixelValue)
        Me.imageSizeGroupBox.Controls.Add(Me.panel1)
        Me.imageSizeGroupBox.Controls.Add(Me.actual)
        Me.imageSizeGroupBox.Controls.Add(Me.zoomSize)
        Me.imageSizeGroupBox.Controls.Add(Me.Direction)
        Me.imageSizeGroupBox.Controls.Add(Me.zoomOption)
        Me.imageSizeGroupBox.Controls.Add(Me.fitToOption)
        Me.imageSizeGroupBox.Location = New System.Drawing.Point(12, 169)
        Me.imageSizeGroupBox.Name = "imageSizeGroupBox"
        Me.imageSizeGroupBox.Size = New System.Drawing.Size(489, 77)
        Me.imageSizeGroupBox.TabIndex = 2
        Me.imageSizeGroupBox.TabStop = False
        Me.imageSizeGroupBox.Text = "Image size"
        '
        'pixels
        '
        Me.pixels.AutoSize = True
        Me.pixels.Location = New System.Drawing.Point(169, 20)
        Me.pixels.Name = "pixels"
        Me.pixels.Size = New System.Drawing.Size(33, 13)
        Me.pixels.TabIndex = 2
        Me.pixels.Text = "pixels"
        '
        'pixelValue
        '
        Me.pixelValue.Location = New System.Drawing.Point(84, 16)
        Me.pixelValue.Name = "pixelValue"
        Me.pixelValue.Size = New System.Drawing.Size(78, 20)
        Me.pixelValue.TabIndex = 8
        '
        'panel1
        '
        Me.panel1.Controls.Add(Me.verticalOption)
        Me.panel1.Controls.Add(Me.horizontalOption)
        Me.panel1.Location = New System.Drawing.Point(306, 16)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New System.Drawing.Size(162, 21)
        Me.panel1.TabIndex = 7
        '
        'verticalOption
        '
        Me.verticalOption.AutoSize = True
        Me.verticalOption.Location = New System.Drawing.Point(3, 3)
        Me.verticalOption.Name = "verticalOption"
        Me.verticalOption.Size = New System.Drawing.Size(60, 17)
        Me.verticalOption.TabIndex = 0
        Me.verticalOption.TabStop = True
        Me.verticalOption.Text = "Vertical"
        Me.verticalOption.UseVisualStyleBackColor = True
        '
        'horizontalOption
        '
        Me.horizontalOption.AutoSize = True
        Me.horizontalOption.Location = New System.Drawing.Point(87, 3)
        Me.horizontalOption.Name = "horizontalOption"
        Me.horizontalOption.Size = New System.Drawing.Size(72, 17)
        Me.horizontalOption.TabIndex = 1
        Me.horizontalOption.TabStop = True
        Me.horizontalOption.Text = "Horizontal"
        Me.horizontalOption.UseVisualStyleBackColor = True
        '
        'actual
        '
        Me.actual.AutoSize = True
        Me.actual.Location = New System.Drawing.Point(169, 48)
        Me.actual.Name = "actual"
        Me.actual.Size = New System.Drawing.Size(80, 13)
        Me.actual.TabIndex = 6
        Me.actual.Text = "% of actual size"
        '
        'zoomSize
        '
        Me.zoomSize.Location = New System.Drawing.Point(84, 44)
        Me.zoomSize.Maximum = New Decimal(New Integer() {32767, 0, 0, 0})
        Me.zoomSize.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.zoomSize.Name = "zoomSize"
        Me.zoomSize.Size = New System.Drawing.Size(78, 20)
        Me.zoomSize.TabIndex = 5
        Me.zoomSize.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Direction
        '
        Me.Direction.AutoSize = True
        Me.Direction.Location = New System.Drawing.Point(240, 20)
        Me.Direction.Name = "Direction"
        Me.Direction.Size = New System.Drawing.Size(52, 13)
        Me.Direction.TabIndex = 2
        Me.Direction.Text = "Direction:"
        '
        'zoomOption
        '
        Me.zoomOption.AutoSize = True
        Me.zoomOption.Location = New System.Drawing.Point(20, 46)
        Me.zoomOption.Name = "zoomOption"
        Me.zoomOption.Size = New System.Drawing.Size(64, 17)
        Me.zoomOption.TabIndex = 1
        Me.zoomOption.TabStop = True
        Me.zoomOption.Text = "Zoom to"
        Me.zoomOption.UseVisualStyleBackColor = True
        '
        'fitToOption
        '
        Me.fitToOption.AutoSize = True
        Me.fitToOption.Location = New System.Drawing.Point(20, 18)
        Me.fitToOption.Name = "fitToOption"
        Me.fitToOption.Size = New System.Drawing.Size(48, 17)
        Me.fitToOption.TabIndex = 0
        Me.fitToOption.TabStop = True
        Me.fitToOption.Text = "Fit to"
        Me.fitToOption.UseVisualStyleBackColor = True
        '
        'formatGroupBox
        '
        Me.formatGroupBox.Controls.Add(Me.RIQCom)
        Me.formatGroupBox.Controls.Add(Me.noShadedCom)
        Me.formatGroupBox.Controls.Add(Me.label1)
        Me.formatGroupBox.Controls.Add(Me.Non)
        Me.formatGroupBox.Controls.Add(Me.shadedCom)
        Me.formatGroupBox.Controls.Add(Me.shaded)
        Me.formatGroupBox.Location = New System.Drawing.Point(12, 252)
        Me.formatGroupBox.Name = "formatGroupBox"
        Me.formatGroupBox.Size = New System.Drawing.Size(489, 70)
        Me.formatGroupBox.TabIndex = 4
        Me.formatGroupBox.TabStop = False
        Me.formatGroupBox.Text = "Format"
        '
        'RIQCom
        '
        Me.RIQCom.FormattingEnabled = True
        Me.RIQCom.Location = New System.Drawing.Point(347, 32)
        Me.RIQCom.Name = "RIQCom"
        Me.RIQCom.Size = New System.Drawing.Size(121, 21)
        Me.RIQCom.TabIndex = 10
        '
        'noShadedCom
        '
        Me.noShadedCom.FormattingEnabled = True
        Me.noShadedCom.Location = New System.Drawing.Point(180, 32)
        Me.noShadedCom.Name = "noShadedCom"
        Me.noShadedCom.Size = New System.Drawing.Size(121, 21)
        Me.noShadedCom.TabIndex = 9
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(347, 16)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(105, 13)
        Me.label1.TabIndex = 8
        Me.label1.Text = "Raster Image Quality"
        '
        'Non
        '
        Me.Non.AutoSize = True
        Me.Non.Location = New System.Drawing.Point(180, 16)
        Me.Non.Name = "Non"
        Me.Non.Size = New System.Drawing.Size(98, 13)
        Me.Non.TabIndex = 7
        Me.Non.Text = "Non shaded views:"
        '
        'shadedCom
        '
        Me.shadedCom.FormattingEnabled = True
        Me.shadedCom.Location = New System.Drawing.Point(13, 32)
        Me.shadedCom.Name = "shadedCom"
        Me.shadedCom.Size = New System.Drawing.Size(121, 21)
        Me.shadedCom.TabIndex = 6
        '
        'shaded
        '
        Me.shaded.AutoSize = True
        Me.shaded.Location = New System.Drawing.Point(13, 16)
        Me.shaded.Name = "shaded"
        Me.shaded.Size = New System.Drawing.Size(77, 13)
        Me.shaded.TabIndex = 5
        Me.shaded.Text = "Shaded views:"
        '
        'okButton
        '
        Me.okButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.okButton.Location = New System.Drawing.Point(336, 348)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 0
        Me.okButton.Text = "OK"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(426, 348)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdName
        '
        Me.cmdName.Location = New System.Drawing.Point(25, 77)
        Me.cmdName.Name = "cmdName"
        Me.cmdName.Size = New System.Drawing.Size(105, 23)
        Me.cmdName.TabIndex = 6
        Me.cmdName.Text = "Name Template"
        Me.cmdName.UseVisualStyleBackColor = True
        '
        'lblTemplate
        '
        Me.lblTemplate.AutoSize = True
        Me.lblTemplate.Location = New System.Drawing.Point(147, 82)
        Me.lblTemplate.Name = "lblTemplate"
        Me.lblTemplate.Size = New System.Drawing.Size(39, 13)
        Me.lblTemplate.TabIndex = 7
        Me.lblTemplate.Text = "Label2"
        '
        'textboxSaveAs
        '
        Me.textboxSaveAs.Location = New System.Drawing.Point(25, 38)
        Me.textboxSaveAs.Name = "textboxSaveAs"
        Me.textboxSaveAs.Size = New System.Drawing.Size(427, 20)
        Me.textboxSaveAs.TabIndex = 8
        '
        'changePath
        '
        Me.changePath.Location = New System.Drawing.Point(455, 38)
        Me.changePath.Name = "changePath"
        Me.changePath.Size = New System.Drawing.Size(32, 23)
        Me.changePath.TabIndex = 9
        Me.changePath.Text = "..."
        Me.changePath.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(25, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(62, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Export Path"
        '
        'ExportIMGOptionsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(518, 390)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.changePath)
        Me.Controls.Add(Me.textboxSaveAs)
        Me.Controls.Add(Me.lblTemplate)
        Me.Controls.Add(Me.cmdName)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.formatGroupBox)
        Me.Controls.Add(Me.imageSizeGroupBox)
        Me.Controls.Add(Me.exportRangeGroupBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ExportIMGOptionsForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Export Image"
        Me.exportRangeGroupBox.ResumeLayout(False)
        Me.exportRangeGroupBox.PerformLayout()
        Me.imageSizeGroupBox.ResumeLayout(False)
        Me.imageSizeGroupBox.PerformLayout()
        Me.panel1.ResumeLayout(False)
        Me.panel1.PerformLayout()
        CType(Me.zoomSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.formatGroupBox.ResumeLayout(False)
        Me.formatGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents outputGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents thisname As System.Windows.Forms.Label
    Friend WithEvents exportRangeGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents imageSizeGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents formatGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents radioButtonSelectView As System.Windows.Forms.RadioButton
    Friend WithEvents visiblePortionOption As System.Windows.Forms.RadioButton
    Friend WithEvents radioButtonCurrentView As System.Windows.Forms.RadioButton
    Friend WithEvents selectRange As System.Windows.Forms.Button
    Friend WithEvents fitToOption As System.Windows.Forms.RadioButton
    Friend WithEvents horizontalOption As System.Windows.Forms.RadioButton
    Friend WithEvents verticalOption As System.Windows.Forms.RadioButton
    Friend WithEvents Direction As System.Windows.Forms.Label
    Friend WithEvents zoomOption As System.Windows.Forms.RadioButton
    Friend WithEvents zoomSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents actual As System.Windows.Forms.Label
    Friend WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents Non As System.Windows.Forms.Label
    Friend WithEvents shadedCom As System.Windows.Forms.ComboBox
    Friend WithEvents shaded As System.Windows.Forms.Label
    Friend WithEvents noShadedCom As System.Windows.Forms.ComboBox
    Friend WithEvents RIQCom As System.Windows.Forms.ComboBox
    Friend WithEvents panel1 As System.Windows.Forms.Panel
    Friend WithEvents pixelValue As System.Windows.Forms.TextBox
    Friend WithEvents pixels As System.Windows.Forms.Label
    Friend WithEvents cmdName As System.Windows.Forms.Button
    Friend WithEvents lblTemplate As System.Windows.Forms.Label
    Friend WithEvents textboxSaveAs As System.Windows.Forms.TextBox
    Friend WithEvents changePath As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
