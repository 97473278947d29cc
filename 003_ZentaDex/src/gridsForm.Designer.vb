<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class gridsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(gridsForm))
        Me.rbNoChange = New System.Windows.Forms.RadioButton()
        Me.rb3dExtent = New System.Windows.Forms.RadioButton()
        Me.rb2DExtent = New System.Windows.Forms.RadioButton()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdTrim = New System.Windows.Forms.Button()
        Me.cmdTrim2D = New System.Windows.Forms.Button()
        Me.cbGrids = New System.Windows.Forms.CheckBox()
        Me.cbLevels = New System.Windows.Forms.CheckBox()
        Me.rbNone = New System.Windows.Forms.RadioButton()
        Me.rbBoth = New System.Windows.Forms.RadioButton()
        Me.rbRight = New System.Windows.Forms.RadioButton()
        Me.rbBubNoChange = New System.Windows.Forms.RadioButton()
        Me.rbLeft = New System.Windows.Forms.RadioButton()
        Me.cbProp = New System.Windows.Forms.CheckBox()
        Me.cbMax = New System.Windows.Forms.CheckBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'rbNoChange
        '
        Me.rbNoChange.AutoSize = True
        Me.rbNoChange.Location = New System.Drawing.Point(22, 18)
        Me.rbNoChange.Name = "rbNoChange"
        Me.rbNoChange.Size = New System.Drawing.Size(79, 17)
        Me.rbNoChange.TabIndex = 0
        Me.rbNoChange.TabStop = True
        Me.rbNoChange.Text = "No Change"
        Me.ToolTip1.SetToolTip(Me.rbNoChange, "Do not alter the extent type of" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "grids / levels (as checked).")
        Me.rbNoChange.UseVisualStyleBackColor = True
        '
        'rb3dExtent
        '
        Me.rb3dExtent.AutoSize = True
        Me.rb3dExtent.Location = New System.Drawing.Point(22, 41)
        Me.rb3dExtent.Name = "rb3dExtent"
        Me.rb3dExtent.Size = New System.Drawing.Size(76, 17)
        Me.rb3dExtent.TabIndex = 1
        Me.rb3dExtent.TabStop = True
        Me.rb3dExtent.Text = "3D extents"
        Me.ToolTip1.SetToolTip(Me.rb3dExtent, "Change all grids / levels (as checked) to" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "3D E" &
        "xtents.")
        Me.rb3dExtent.UseVisualStyleBackColor = True
        '
        'rb2DExtent
        '
        Me.rb2DExtent.AutoSize = True
        Me.rb2DExtent.Location = New System.Drawing.Point(22, 64)
        Me.rb2DExtent.Name = "rb2DExtent"
        Me.rb2DExtent.Size = New System.Drawing.Size(77, 17)
        Me.rb2DExtent.TabIndex = 2
        Me.rb2DExtent.TabStop = True
        Me.rb2DExtent.Text = "2D Extents"
        Me.ToolTip1.SetToolTip(Me.rb2DExtent, "Change all grids / levels to 2D extents." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This means the grids/level extent will be" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "specific to this view.")
        Me.rb2DExtent.UseVisualStyleBackColor = True
        '
        'cmdTrim
        '
        Me.cmdTrim.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdTrim.Location = New System.Drawing.Point(19, 299)
        Me.cmdTrim.Name = "cmdTrim"
        Me.cmdTrim.Size = New System.Drawing.Size(101, 23)
        Me.cmdTrim.TabIndex = 11
        Me.cmdTrim.Text = "Trim / Extend"
        Me.ToolTip1.SetToolTip(Me.cmdTrim, "Trim or Extend a Grid or Level to a line / arc." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "No change will be made to the 3D / 2D nature" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "of the grid/level ends, therefore if a 3D item" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "is changed it will change t" &
        "hroughout your" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "project.")
        Me.cmdTrim.UseVisualStyleBackColor = True
        '
        'cmdTrim2D
        '
        Me.cmdTrim2D.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdTrim2D.Location = New System.Drawing.Point(162, 299)
        Me.cmdTrim2D.Name = "cmdTrim2D"
        Me.cmdTrim2D.Size = New System.Drawing.Size(101, 23)
        Me.cmdTrim2D.TabIndex = 12
        Me.cmdTrim2D.Text = "Trim / Extend 2D"
        Me.ToolTip1.SetToolTip(Me.cmdTrim2D, "Trim or Extend a Grid or Level to a curve" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "making the change only in " &
        "the current view" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "i.e., it will be a 2D grid/level.")
        Me.cmdTrim2D.UseVisualStyleBackColor = True
        '
        'cbGrids
        '
        Me.cbGrids.AutoSize = True
        Me.cbGrids.Location = New System.Drawing.Point(34, 24)
        Me.cbGrids.Name = "cbGrids"
        Me.cbGrids.Size = New System.Drawing.Size(91, 17)
        Me.cbGrids.TabIndex = 5
        Me.cbGrids.Text = "Process Grids"
        Me.ToolTip1.SetToolTip(Me.cbGrids, "Process all grids in this view")
        Me.cbGrids.UseVisualStyleBackColor = True
        '
        'cbLevels
        '
        Me.cbLevels.AutoSize = True
        Me.cbLevels.Location = New System.Drawing.Point(162, 24)
        Me.cbLevels.Name = "cbLevels"
        Me.cbLevels.Size = New System.Drawing.Size(98, 17)
        Me.cbLevels.TabIndex = 6
        Me.cbLevels.Text = "Process Levels"
        Me.ToolTip1.SetToolTip(Me.cbLevels, "Process all levels in this view")
        Me.cbLevels.UseVisualStyleBackColor = True
        '
        'rbNone
        '
        Me.rbNone.AutoSize = True
        Me.rbNone.Location = New System.Drawing.Point(22, 41)
        Me.rbNone.Name = "rbNone"
        Me.rbNone.Size = New System.Drawing.Size(80, 17)
        Me.rbNone.TabIndex = 4
        Me.rbNone.TabStop = True
        Me.rbNone.Text = "No Bubbles"
        Me.ToolTip1.SetToolTip(Me.rbNone, "Remove bubbles")
        Me.rbNone.UseVisualStyleBackColor = True
        '
        'rbBoth
        '
        Me.rbBoth.AutoSize = True
        Me.rbBoth.Location = New System.Drawing.Point(22, 110)
        Me.rbBoth.Name = "rbBoth"
        Me.rbBoth.Size = New System.Drawing.Size(88, 17)
        Me.rbBoth.TabIndex = 3
        Me.rbBoth.TabStop = True
        Me.rbBoth.Text = "Both Bubbles"
        Me.ToolTip1.SetToolTip(Me.rbBoth, "Show both left and right bubbles")
        Me.rbBoth.UseVisualStyleBackColor = True
        '
        'rbRight
        '
        Me.rbRight.AutoSize = True
        Me.rbRight.Location = New System.Drawing.Point(22, 87)
        Me.rbRight.Name = "rbRight"
        Me.rbRight.Size = New System.Drawing.Size(86, 17)
        Me.rbRight.TabIndex = 2
        Me.rbRight.TabStop = True
        Me.rbRight.Text = "Right Bubble"
        Me.ToolTip1.SetToolTip(Me.rbRight, "Show only the right bubble")
        Me.rbRight.UseVisualStyleBackColor = True
        '
        'rbBubNoChange
        '
        Me.rbBubNoChange.AutoSize = True
        Me.rbBubNoChange.Location = New System.Drawing.Point(22, 18)
        Me.rbBubNoChange.Name = "rbBubNoChange"
        Me.rbBubNoChange.Size = New System.Drawing.Size(79, 17)
        Me.rbBubNoChange.TabIndex = 0
        Me.rbBubNoChange.TabStop = True
        Me.rbBubNoChange.Text = "No Change"
        Me.ToolTip1.SetToolTip(Me.rbBubNoChange, "No change to grid bubbles / level ends")
        Me.rbBubNoChange.UseVisualStyleBackColor = True
        '
        'rbLeft
        '
        Me.rbLeft.AutoSize = True
        Me.rbLeft.Location = New System.Drawing.Point(22, 64)
        Me.rbLeft.Name = "rbLeft"
        Me.rbLeft.Size = New System.Drawing.Size(79, 17)
        Me.rbLeft.TabIndex = 1
        Me.rbLeft.TabStop = True
        Me.rbLeft.Text = "Left Bubble"
        Me.ToolTip1.SetToolTip(Me.rbLeft, "Show only the left bubble")
        Me.rbLeft.UseVisualStyleBackColor = True
        '
        'cbProp
        '
        Me.cbProp.AutoSize = True
        Me.cbProp.Location = New System.Drawing.Point(19, 223)
        Me.cbProp.Name = "cbProp"
        Me.cbProp.Size = New System.Drawing.Size(168, 17)
        Me.cbProp.TabIndex = 9
        Me.cbProp.Text = "Propogate Extents to all views"
        Me.ToolTip1.SetToolTip(Me.cbProp, resources.GetString("cbProp.ToolTip"))
        Me.cbProp.UseVisualStyleBackColor = True
        '
        'cbMax
        '
        Me.cbMax.AutoSize = True
        Me.cbMax.Location = New System.Drawing.Point(19, 253)
        Me.cbMax.Name = "cbMax"
        Me.cbMax.Size = New System.Drawing.Size(124, 17)
        Me.cbMax.TabIndex = 10
        Me.cbMax.Text = "Maximise 3D Extents"
        Me.ToolTip1.SetToolTip(Me.cbMax, "Maximise the 3D extents of all grids / " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "levels (as checked) in this v" &
        "iew." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "All items will be changed to 3D.")
        Me.cbMax.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(188, 338)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(19, 338)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rb2DExtent)
        Me.GroupBox1.Controls.Add(Me.rbNoChange)
        Me.GroupBox1.Controls.Add(Me.rb3dExtent)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 68)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(127, 90)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Extents"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rbNone)
        Me.GroupBox2.Controls.Add(Me.rbBoth)
        Me.GroupBox2.Controls.Add(Me.rbRight)
        Me.GroupBox2.Controls.Add(Me.rbBubNoChange)
        Me.GroupBox2.Controls.Add(Me.rbLeft)
        Me.GroupBox2.Location = New System.Drawing.Point(153, 68)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(124, 140)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Bubbles"
        '
        'gridsForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(290, 385)
        Me.Controls.Add(Me.cmdTrim2D)
        Me.Controls.Add(Me.cmdTrim)
        Me.Controls.Add(Me.cbMax)
        Me.Controls.Add(Me.cbProp)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cbLevels)
        Me.Controls.Add(Me.cbGrids)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.HelpProvider1.SetHelpKeyword(Me, "GRID / LEVEL MANAGER")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "gridsForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Grid / Level Manager"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents rbNoChange As RadioButton
    Friend WithEvents rb3dExtent As RadioButton
    Friend WithEvents rb2DExtent As RadioButton
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button
    Friend WithEvents cbGrids As CheckBox
    Friend WithEvents cbLevels As CheckBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents rbBoth As RadioButton
    Friend WithEvents rbRight As RadioButton
    Friend WithEvents rbBubNoChange As RadioButton
    Friend WithEvents rbLeft As RadioButton
    Friend WithEvents rbNone As RadioButton
    Friend WithEvents cbProp As CheckBox
    Friend WithEvents cbMax As CheckBox
    Friend WithEvents cmdTrim As Button
    Friend WithEvents cmdTrim2D As Button
End Class
