<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class checkPerformanceForm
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
        Me.cb0 = New System.Windows.Forms.CheckBox()
        Me.cb2 = New System.Windows.Forms.CheckBox()
        Me.cb3 = New System.Windows.Forms.CheckBox()
        Me.cb4 = New System.Windows.Forms.CheckBox()
        Me.cb5 = New System.Windows.Forms.CheckBox()
        Me.cb6 = New System.Windows.Forms.CheckBox()
        Me.cb7 = New System.Windows.Forms.CheckBox()
        Me.cb8 = New System.Windows.Forms.CheckBox()
        Me.cb9 = New System.Windows.Forms.CheckBox()
        Me.cb10 = New System.Windows.Forms.CheckBox()
        Me.cb11 = New System.Windows.Forms.CheckBox()
        Me.cb12 = New System.Windows.Forms.CheckBox()
        Me.cb13 = New System.Windows.Forms.CheckBox()
        Me.cb14 = New System.Windows.Forms.CheckBox()
        Me.cb15 = New System.Windows.Forms.CheckBox()
        Me.cb16 = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cb1 = New System.Windows.Forms.CheckBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.cmdChkAll = New System.Windows.Forms.Button()
        Me.cmdChkNone = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.SuspendLayout()
        '
        'cb0
        '
        Me.cb0.AutoSize = True
        Me.cb0.Location = New System.Drawing.Point(31, 25)
        Me.cb0.Name = "cb0"
        Me.cb0.Size = New System.Drawing.Size(140, 17)
        Me.cb0.TabIndex = 0
        Me.cb0.Text = "View clipping is disabled"
        Me.ToolTip1.SetToolTip(Me.cb0, "View clipping is disabled. View may generate graphics for extraneous element, tak" & _
        "ing extra time.")
        Me.cb0.UseVisualStyleBackColor = True
        '
        'cb2
        '
        Me.cb2.AutoSize = True
        Me.cb2.Location = New System.Drawing.Point(31, 73)
        Me.cb2.Name = "cb2"
        Me.cb2.Size = New System.Drawing.Size(153, 17)
        Me.cb2.TabIndex = 1
        Me.cb2.Text = "View detail level is too high"
        Me.ToolTip1.SetToolTip(Me.cb2, "Large view has view detail level set to ""medium"" or ""fine"". Revit will spend extr" & _
        "a time generating extraneous details.")
        Me.cb2.UseVisualStyleBackColor = True
        '
        'cb3
        '
        Me.cb3.AutoSize = True
        Me.cb3.Location = New System.Drawing.Point(31, 97)
        Me.cb3.Name = "cb3"
        Me.cb3.Size = New System.Drawing.Size(169, 17)
        Me.cb3.TabIndex = 2
        Me.cb3.Text = "Multiple non-overlapping loops"
        Me.ToolTip1.SetToolTip(Me.cb3, "Sketch that contains multiple non-overlapping loops produce complex elements with" & _
        " multiple disjoint solids , that can usually be replaced with few smaller and si" & _
        "mpler elements.")
        Me.cb3.UseVisualStyleBackColor = True
        '
        'cb4
        '
        Me.cb4.AutoSize = True
        Me.cb4.Location = New System.Drawing.Point(31, 121)
        Me.cb4.Name = "cb4"
        Me.cb4.Size = New System.Drawing.Size(130, 17)
        Me.cb4.TabIndex = 3
        Me.cb4.Text = "Sketch is too complex"
        Me.ToolTip1.SetToolTip(Me.cb4, "Sketch with more than 500 elements in it may take signifiacant amount of time to " & _
        "solve")
        Me.cb4.UseVisualStyleBackColor = True
        '
        'cb5
        '
        Me.cb5.AutoSize = True
        Me.cb5.Location = New System.Drawing.Point(31, 145)
        Me.cb5.Name = "cb5"
        Me.cb5.Size = New System.Drawing.Size(128, 17)
        Me.cb5.TabIndex = 4
        Me.cb5.Text = "Sketch area too large"
        Me.ToolTip1.SetToolTip(Me.cb5, "Sketch with area greater than 200 000 square feet may slow down selection, drawin" & _
        "g and geometric computations.")
        Me.cb5.UseVisualStyleBackColor = True
        '
        'cb6
        '
        Me.cb6.AutoSize = True
        Me.cb6.Location = New System.Drawing.Point(31, 169)
        Me.cb6.Name = "cb6"
        Me.cb6.Size = New System.Drawing.Size(170, 17)
        Me.cb6.TabIndex = 5
        Me.cb6.Text = "Host contains too many inserts"
        Me.ToolTip1.SetToolTip(Me.cb6, "Host objects containing too many cutting inserts may take a long time to update. " & _
        "Consider splitting such host objects into smaller pieces or using stacked walls.")
        Me.cb6.UseVisualStyleBackColor = True
        '
        'cb7
        '
        Me.cb7.AutoSize = True
        Me.cb7.Location = New System.Drawing.Point(31, 193)
        Me.cb7.Name = "cb7"
        Me.cb7.Size = New System.Drawing.Size(109, 17)
        Me.cb7.TabIndex = 6
        Me.cb7.Text = "Overlapping walls"
        Me.ToolTip1.SetToolTip(Me.cb7, "Overlapping walls may slow down autojoin and geometric updates. Use embedding of " & _
        "walls or other editting tools (elevation profile, wall extent) to avoid overlapp" & _
        "ing.")
        Me.cb7.UseVisualStyleBackColor = True
        '
        'cb8
        '
        Me.cb8.AutoSize = True
        Me.cb8.Location = New System.Drawing.Point(31, 217)
        Me.cb8.Name = "cb8"
        Me.cb8.Size = New System.Drawing.Size(126, 17)
        Me.cb8.TabIndex = 7
        Me.cb8.Text = "Too Large Family File"
        Me.ToolTip1.SetToolTip(Me.cb8, "Family file is large in size, increasing overall Revit memory consumption.")
        Me.cb8.UseVisualStyleBackColor = True
        '
        'cb9
        '
        Me.cb9.AutoSize = True
        Me.cb9.Location = New System.Drawing.Point(31, 241)
        Me.cb9.Name = "cb9"
        Me.cb9.Size = New System.Drawing.Size(169, 17)
        Me.cb9.TabIndex = 8
        Me.cb9.Text = "Many Unused Nested Families"
        Me.ToolTip1.SetToolTip(Me.cb9, "Families that are nested inside other families and not instantiated are wasting m" & _
        "emory")
        Me.cb9.UseVisualStyleBackColor = True
        '
        'cb10
        '
        Me.cb10.AutoSize = True
        Me.cb10.Location = New System.Drawing.Point(31, 265)
        Me.cb10.Name = "cb10"
        Me.cb10.Size = New System.Drawing.Size(162, 17)
        Me.cb10.TabIndex = 9
        Me.cb10.Text = "Too Many elements in Family"
        Me.ToolTip1.SetToolTip(Me.cb10, "Family contains too many elements. Regeneration of such families is slow.")
        Me.cb10.UseVisualStyleBackColor = True
        '
        'cb11
        '
        Me.cb11.AutoSize = True
        Me.cb11.Location = New System.Drawing.Point(31, 289)
        Me.cb11.Name = "cb11"
        Me.cb11.Size = New System.Drawing.Size(167, 17)
        Me.cb11.TabIndex = 10
        Me.cb11.Text = "View specific imports in Family"
        Me.ToolTip1.SetToolTip(Me.cb11, "View specific imports in families are inaccessible in the project, but they still" & _
        " occupy memory.")
        Me.cb11.UseVisualStyleBackColor = True
        '
        'cb12
        '
        Me.cb12.AutoSize = True
        Me.cb12.Location = New System.Drawing.Point(31, 313)
        Me.cb12.Name = "cb12"
        Me.cb12.Size = New System.Drawing.Size(119, 17)
        Me.cb12.TabIndex = 11
        Me.cb12.Text = "Duplicate instances"
        Me.ToolTip1.SetToolTip(Me.cb12, "Duplicate instances in the same place occupy memory, slow down selection and mode" & _
        "l update and cause schedules to be incorrect.")
        Me.cb12.UseVisualStyleBackColor = True
        '
        'cb13
        '
        Me.cb13.AutoSize = True
        Me.cb13.Location = New System.Drawing.Point(31, 337)
        Me.cb13.Name = "cb13"
        Me.cb13.Size = New System.Drawing.Size(209, 17)
        Me.cb13.TabIndex = 12
        Me.cb13.Text = "In-place family contains disjoined solids"
        Me.ToolTip1.SetToolTip(Me.cb13, "In-place family with disjoined solids slows down selection and model update.")
        Me.cb13.UseVisualStyleBackColor = True
        '
        'cb14
        '
        Me.cb14.AutoSize = True
        Me.cb14.Location = New System.Drawing.Point(31, 361)
        Me.cb14.Name = "cb14"
        Me.cb14.Size = New System.Drawing.Size(226, 17)
        Me.cb14.TabIndex = 13
        Me.cb14.Text = "Project contains unused families and types"
        Me.ToolTip1.SetToolTip(Me.cb14, "Unused families and types in the project are wasting memory.")
        Me.cb14.UseVisualStyleBackColor = True
        '
        'cb15
        '
        Me.cb15.AutoSize = True
        Me.cb15.Location = New System.Drawing.Point(31, 385)
        Me.cb15.Name = "cb15"
        Me.cb15.Size = New System.Drawing.Size(184, 17)
        Me.cb15.TabIndex = 14
        Me.cb15.Text = "Room separation line is not joined"
        Me.ToolTip1.SetToolTip(Me.cb15, "Unjoined room separation lines causes additional computations for room boundary c" & _
        "omputations.")
        Me.cb15.UseVisualStyleBackColor = True
        '
        'cb16
        '
        Me.cb16.AutoSize = True
        Me.cb16.Location = New System.Drawing.Point(31, 409)
        Me.cb16.Name = "cb16"
        Me.cb16.Size = New System.Drawing.Size(168, 17)
        Me.cb16.TabIndex = 15
        Me.cb16.Text = "Too many area boundary lines"
        Me.ToolTip1.SetToolTip(Me.cb16, "Thousands of area boundary lines will increase model open, saving, SWC, and model" & _
        " updating times.")
        Me.cb16.UseVisualStyleBackColor = True
        '
        'cb1
        '
        Me.cb1.AutoSize = True
        Me.cb1.Location = New System.Drawing.Point(31, 49)
        Me.cb1.Name = "cb1"
        Me.cb1.Size = New System.Drawing.Size(222, 17)
        Me.cb1.TabIndex = 16
        Me.cb1.Text = "Interior categories are enabled in 3D view"
        Me.ToolTip1.SetToolTip(Me.cb1, "Large 3D view has interior categories enabled. It may cause Revit to spend extra " & _
        "time generating graphics for many obscured objects.")
        Me.cb1.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(307, 409)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(94, 23)
        Me.cmdOK.TabIndex = 17
        Me.cmdOK.Text = "Check"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(307, 379)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(94, 23)
        Me.Cancel.TabIndex = 18
        Me.Cancel.Text = "Cancel"
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'cmdChkAll
        '
        Me.cmdChkAll.Location = New System.Drawing.Point(307, 217)
        Me.cmdChkAll.Name = "cmdChkAll"
        Me.cmdChkAll.Size = New System.Drawing.Size(94, 23)
        Me.cmdChkAll.TabIndex = 19
        Me.cmdChkAll.Text = "Check All"
        Me.cmdChkAll.UseVisualStyleBackColor = True
        '
        'cmdChkNone
        '
        Me.cmdChkNone.Location = New System.Drawing.Point(307, 246)
        Me.cmdChkNone.Name = "cmdChkNone"
        Me.cmdChkNone.Size = New System.Drawing.Size(94, 23)
        Me.cmdChkNone.TabIndex = 20
        Me.cmdChkNone.Text = "Check None"
        Me.cmdChkNone.UseVisualStyleBackColor = True
        '
        'checkPerformanceForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(416, 445)
        Me.Controls.Add(Me.cmdChkNone)
        Me.Controls.Add(Me.cmdChkAll)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cb1)
        Me.Controls.Add(Me.cb16)
        Me.Controls.Add(Me.cb15)
        Me.Controls.Add(Me.cb14)
        Me.Controls.Add(Me.cb13)
        Me.Controls.Add(Me.cb12)
        Me.Controls.Add(Me.cb11)
        Me.Controls.Add(Me.cb10)
        Me.Controls.Add(Me.cb9)
        Me.Controls.Add(Me.cb8)
        Me.Controls.Add(Me.cb7)
        Me.Controls.Add(Me.cb6)
        Me.Controls.Add(Me.cb5)
        Me.Controls.Add(Me.cb4)
        Me.Controls.Add(Me.cb3)
        Me.Controls.Add(Me.cb2)
        Me.Controls.Add(Me.cb0)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "CHECK PERFORMANCE")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "checkPerformanceForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Performance Check Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cb0 As System.Windows.Forms.CheckBox
    Friend WithEvents cb2 As System.Windows.Forms.CheckBox
    Friend WithEvents cb3 As System.Windows.Forms.CheckBox
    Friend WithEvents cb4 As System.Windows.Forms.CheckBox
    Friend WithEvents cb5 As System.Windows.Forms.CheckBox
    Friend WithEvents cb6 As System.Windows.Forms.CheckBox
    Friend WithEvents cb7 As System.Windows.Forms.CheckBox
    Friend WithEvents cb8 As System.Windows.Forms.CheckBox
    Friend WithEvents cb9 As System.Windows.Forms.CheckBox
    Friend WithEvents cb10 As System.Windows.Forms.CheckBox
    Friend WithEvents cb11 As System.Windows.Forms.CheckBox
    Friend WithEvents cb12 As System.Windows.Forms.CheckBox
    Friend WithEvents cb13 As System.Windows.Forms.CheckBox
    Friend WithEvents cb14 As System.Windows.Forms.CheckBox
    Friend WithEvents cb15 As System.Windows.Forms.CheckBox
    Friend WithEvents cb16 As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cb1 As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents cmdChkAll As System.Windows.Forms.Button
    Friend WithEvents cmdChkNone As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
End Class
