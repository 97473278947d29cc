<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dimSettingsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dimSettingsForm))
        Me.cbGrids = New System.Windows.Forms.CheckBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbOpenings = New System.Windows.Forms.CheckBox()
        Me.cbOverall = New System.Windows.Forms.CheckBox()
        Me.tbSpacing = New System.Windows.Forms.TextBox()
        Me.lbDimStyle = New System.Windows.Forms.ComboBox()
        Me.cbAllWallLayers = New System.Windows.Forms.CheckBox()
        Me.cbOffsetDims = New System.Windows.Forms.CheckBox()
        Me.cbShiftUp = New System.Windows.Forms.CheckBox()
        Me.cbLeaders = New System.Windows.Forms.CheckBox()
        Me.cbCore = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cbGrids
        '
        Me.cbGrids.AutoSize = True
        Me.cbGrids.Location = New System.Drawing.Point(18, 16)
        Me.cbGrids.Name = "cbGrids"
        Me.cbGrids.Size = New System.Drawing.Size(88, 17)
        Me.cbGrids.TabIndex = 0
        Me.cbGrids.Text = "Include Grids"
        Me.ToolTip1.SetToolTip(Me.cbGrids, "Include grid lines when generating dimensions")
        Me.cbGrids.UseVisualStyleBackColor = True
        '
        'cbOpenings
        '
        Me.cbOpenings.AutoSize = True
        Me.cbOpenings.Location = New System.Drawing.Point(18, 44)
        Me.cbOpenings.Name = "cbOpenings"
        Me.cbOpenings.Size = New System.Drawing.Size(123, 17)
        Me.cbOpenings.TabIndex = 1
        Me.cbOpenings.Text = "Dimension Openings"
        Me.ToolTip1.SetToolTip(Me.cbOpenings, "Include a line of dimensions for solid walls" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "and opening" &
        "s when dimensioning Along Walls.")
        Me.cbOpenings.UseVisualStyleBackColor = True
        '
        'cbOverall
        '
        Me.cbOverall.AutoSize = True
        Me.cbOverall.Location = New System.Drawing.Point(18, 72)
        Me.cbOverall.Name = "cbOverall"
        Me.cbOverall.Size = New System.Drawing.Size(109, 17)
        Me.cbOverall.TabIndex = 2
        Me.cbOverall.Text = "Overall dimension"
        Me.ToolTip1.SetToolTip(Me.cbOverall, "Add an overall dimension for dimensions" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "along walls." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) &
        "Does not apply do ""Dimension Across Walls""")
        Me.cbOverall.UseVisualStyleBackColor = True
        '
        'tbSpacing
        '
        Me.tbSpacing.Location = New System.Drawing.Point(16, 240)
        Me.tbSpacing.Name = "tbSpacing"
        Me.tbSpacing.Size = New System.Drawing.Size(152, 20)
        Me.tbSpacing.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.tbSpacing, "Space dimension rows by this amount")
        '
        'lbDimStyle
        '
        Me.lbDimStyle.FormattingEnabled = True
        Me.lbDimStyle.Location = New System.Drawing.Point(18, 287)
        Me.lbDimStyle.Name = "lbDimStyle"
        Me.lbDimStyle.Size = New System.Drawing.Size(150, 21)
        Me.lbDimStyle.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.lbDimStyle, "Dimension style to be used")
        '
        'cbAllWallLayers
        '
        Me.cbAllWallLayers.AutoSize = True
        Me.cbAllWallLayers.Location = New System.Drawing.Point(184, 129)
        Me.cbAllWallLayers.Name = "cbAllWallLayers"
        Me.cbAllWallLayers.Size = New System.Drawing.Size(81, 17)
        Me.cbAllWallLayers.TabIndex = 7
        Me.cbAllWallLayers.Text = "Wall Layers"
        Me.ToolTip1.SetToolTip(Me.cbAllWallLayers, "Dimension all wall layers")
        Me.cbAllWallLayers.UseVisualStyleBackColor = True
        Me.cbAllWallLayers.Visible = False
        '
        'cbOffsetDims
        '
        Me.cbOffsetDims.AutoSize = True
        Me.cbOffsetDims.Location = New System.Drawing.Point(18, 137)
        Me.cbOffsetDims.Name = "cbOffsetDims"
        Me.cbOffsetDims.Size = New System.Drawing.Size(139, 17)
        Me.cbOffsetDims.TabIndex = 8
        Me.cbOffsetDims.Text = "Offset Small Dimensions"
        Me.ToolTip1.SetToolTip(Me.cbOffsetDims, "Offset dimensions that do not readily fit" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "between witness lines." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Di" &
        "mensions will be moved left / right and up" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "to try and avoid text clashes.")
        Me.cbOffsetDims.UseVisualStyleBackColor = True
        '
        'cbShiftUp
        '
        Me.cbShiftUp.AutoSize = True
        Me.cbShiftUp.Location = New System.Drawing.Point(40, 163)
        Me.cbShiftUp.Name = "cbShiftUp"
        Me.cbShiftUp.Size = New System.Drawing.Size(96, 17)
        Me.cbShiftUp.TabIndex = 9
        Me.cbShiftUp.Text = "Zero Offset Up"
        Me.ToolTip1.SetToolTip(Me.cbShiftUp, resources.GetString("cbShiftUp.ToolTip"))
        Me.cbShiftUp.UseVisualStyleBackColor = True
        '
        'cbLeaders
        '
        Me.cbLeaders.AutoSize = True
        Me.cbLeaders.Location = New System.Drawing.Point(40, 186)
        Me.cbLeaders.Name = "cbLeaders"
        Me.cbLeaders.Size = New System.Drawing.Size(64, 17)
        Me.cbLeaders.TabIndex = 12
        Me.cbLeaders.Text = "Leaders"
        Me.ToolTip1.SetToolTip(Me.cbLeaders, "Show leaders for moved dimensions")
        Me.cbLeaders.UseVisualStyleBackColor = True
        '
        'cbCore
        '
        Me.cbCore.AutoSize = True
        Me.cbCore.Location = New System.Drawing.Point(18, 100)
        Me.cbCore.Name = "cbCore"
        Me.cbCore.Size = New System.Drawing.Size(80, 17)
        Me.cbCore.TabIndex = 13
        Me.cbCore.Text = "Core Faces"
        Me.ToolTip1.SetToolTip(Me.cbCore, "Dimension to core faces ignoring any" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "finish faces.")
        Me.cbCore.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 221)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(108, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Dimension separation"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(19, 270)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(82, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Dimension Style"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(18, 325)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(58, 23)
        Me.cmdCancel.TabIndex = 10
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(110, 325)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(58, 23)
        Me.cmdOK.TabIndex = 11
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'dimSettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(185, 359)
        Me.Controls.Add(Me.cbCore)
        Me.Controls.Add(Me.cbLeaders)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cbShiftUp)
        Me.Controls.Add(Me.cbOffsetDims)
        Me.Controls.Add(Me.cbAllWallLayers)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lbDimStyle)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbSpacing)
        Me.Controls.Add(Me.cbOverall)
        Me.Controls.Add(Me.cbOpenings)
        Me.Controls.Add(Me.cbGrids)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Name = "dimSettingsForm"
        Me.Text = "Dim Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cbGrids As CheckBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents cbOpenings As CheckBox
    Friend WithEvents cbOverall As CheckBox
    Friend WithEvents tbSpacing As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents lbDimStyle As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents cbAllWallLayers As CheckBox
    Friend WithEvents cbOffsetDims As CheckBox
    Friend WithEvents cbShiftUp As CheckBox
    Friend WithEvents cmdCancel As Button
    Friend WithEvents cmdOK As Button
    Friend WithEvents cbLeaders As CheckBox
    Friend WithEvents cbCore As System.Windows.Forms.CheckBox
End Class
