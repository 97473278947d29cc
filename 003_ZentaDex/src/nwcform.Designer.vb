<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class nwcform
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
        Me.dgNWC = New System.Windows.Forms.DataGridView()
        Me.CMS = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mFind = New System.Windows.Forms.ToolStripMenuItem()
        Me.mFit = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdFind = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.tbFile = New System.Windows.Forms.TextBox()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.cmdGrow = New System.Windows.Forms.Button()
        Me.cmdShrink = New System.Windows.Forms.Button()
        Me.cmdViews = New System.Windows.Forms.Button()
        Me.comboSheets = New System.Windows.Forms.ComboBox()
        Me.cb3D = New System.Windows.Forms.CheckBox()
        Me.cbPlan = New System.Windows.Forms.CheckBox()
        Me.cbNotes = New System.Windows.Forms.CheckBox()
        Me.tbScale = New System.Windows.Forms.TextBox()
        Me.cbIsolate = New System.Windows.Forms.CheckBox()
        Me.cbOverride = New System.Windows.Forms.CheckBox()
        Me.comboTextStyle = New System.Windows.Forms.ComboBox()
        Me.cbIso = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        CType(Me.dgNWC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CMS.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgNWC
        '
        Me.dgNWC.AllowUserToAddRows = False
        Me.dgNWC.AllowUserToDeleteRows = False
        Me.dgNWC.AllowUserToOrderColumns = True
        Me.dgNWC.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgNWC.ContextMenuStrip = Me.CMS
        Me.dgNWC.Location = New System.Drawing.Point(12, 257)
        Me.dgNWC.Name = "dgNWC"
        Me.dgNWC.RowHeadersVisible = False
        Me.dgNWC.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgNWC.ShowEditingIcon = False
        Me.dgNWC.Size = New System.Drawing.Size(903, 206)
        Me.dgNWC.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.dgNWC, "Select the row containing the items you wish to find")
        '
        'CMS
        '
        Me.CMS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mFind, Me.mFit})
        Me.CMS.Name = "CMS"
        Me.CMS.Size = New System.Drawing.Size(172, 48)
        '
        'mFind
        '
        Me.mFind.Name = "mFind"
        Me.mFind.Size = New System.Drawing.Size(171, 22)
        Me.mFind.Text = "Find Selected Item"
        '
        'mFit
        '
        Me.mFit.Name = "mFit"
        Me.mFit.Size = New System.Drawing.Size(171, 22)
        Me.mFit.Text = "Fit All"
        '
        'cmdFind
        '
        Me.cmdFind.Location = New System.Drawing.Point(168, 87)
        Me.cmdFind.Name = "cmdFind"
        Me.cmdFind.Size = New System.Drawing.Size(75, 23)
        Me.cmdFind.TabIndex = 1
        Me.cmdFind.Text = "Find"
        Me.ToolTip1.SetToolTip(Me.cmdFind, "Find the items in the selected row")
        Me.cmdFind.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(840, 14)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Exit this routine")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'tbFile
        '
        Me.tbFile.Location = New System.Drawing.Point(163, 14)
        Me.tbFile.Name = "tbFile"
        Me.tbFile.Size = New System.Drawing.Size(449, 20)
        Me.tbFile.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.tbFile, "Navis Works html report file")
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Location = New System.Drawing.Point(619, 14)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(29, 23)
        Me.cmdBrowse.TabIndex = 5
        Me.cmdBrowse.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmdBrowse, "Browse for NavisWorks html report file")
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'cmdGrow
        '
        Me.cmdGrow.Location = New System.Drawing.Point(6, 25)
        Me.cmdGrow.Name = "cmdGrow"
        Me.cmdGrow.Size = New System.Drawing.Size(133, 23)
        Me.cmdGrow.TabIndex = 6
        Me.cmdGrow.Text = "Grow Section Box"
        Me.ToolTip1.SetToolTip(Me.cmdGrow, "Grow Section Box")
        Me.cmdGrow.UseVisualStyleBackColor = True
        '
        'cmdShrink
        '
        Me.cmdShrink.Location = New System.Drawing.Point(6, 59)
        Me.cmdShrink.Name = "cmdShrink"
        Me.cmdShrink.Size = New System.Drawing.Size(133, 23)
        Me.cmdShrink.TabIndex = 7
        Me.cmdShrink.Text = "Shrink Section Box"
        Me.ToolTip1.SetToolTip(Me.cmdShrink, "Shrink Section Box")
        Me.cmdShrink.UseVisualStyleBackColor = True
        '
        'cmdViews
        '
        Me.cmdViews.Location = New System.Drawing.Point(372, 87)
        Me.cmdViews.Name = "cmdViews"
        Me.cmdViews.Size = New System.Drawing.Size(75, 23)
        Me.cmdViews.TabIndex = 8
        Me.cmdViews.Text = "Views"
        Me.ToolTip1.SetToolTip(Me.cmdViews, "Generate views for the selected items")
        Me.cmdViews.UseVisualStyleBackColor = True
        '
        'comboSheets
        '
        Me.comboSheets.FormattingEnabled = True
        Me.comboSheets.Location = New System.Drawing.Point(6, 40)
        Me.comboSheets.Name = "comboSheets"
        Me.comboSheets.Size = New System.Drawing.Size(215, 21)
        Me.comboSheets.TabIndex = 9
        Me.ToolTip1.SetToolTip(Me.comboSheets, "Select title block for placement of views")
        '
        'cb3D
        '
        Me.cb3D.AutoSize = True
        Me.cb3D.Location = New System.Drawing.Point(262, 77)
        Me.cb3D.Name = "cb3D"
        Me.cb3D.Size = New System.Drawing.Size(66, 17)
        Me.cb3D.TabIndex = 16
        Me.cb3D.Text = "3D View"
        Me.ToolTip1.SetToolTip(Me.cb3D, "Generate a 3D view of clashing elements")
        Me.cb3D.UseVisualStyleBackColor = True
        '
        'cbPlan
        '
        Me.cbPlan.AutoSize = True
        Me.cbPlan.Location = New System.Drawing.Point(262, 51)
        Me.cbPlan.Name = "cbPlan"
        Me.cbPlan.Size = New System.Drawing.Size(73, 17)
        Me.cbPlan.TabIndex = 17
        Me.cbPlan.Text = "Plan View"
        Me.ToolTip1.SetToolTip(Me.cbPlan, "Generate a plan view of clashing elements")
        Me.cbPlan.UseVisualStyleBackColor = True
        '
        'cbNotes
        '
        Me.cbNotes.AutoSize = True
        Me.cbNotes.Location = New System.Drawing.Point(262, 25)
        Me.cbNotes.Name = "cbNotes"
        Me.cbNotes.Size = New System.Drawing.Size(71, 17)
        Me.cbNotes.TabIndex = 18
        Me.cbNotes.Text = "Add Note"
        Me.ToolTip1.SetToolTip(Me.cbNotes, "Add a note to views using NWC report info")
        Me.cbNotes.UseVisualStyleBackColor = True
        '
        'tbScale
        '
        Me.tbScale.Location = New System.Drawing.Point(6, 85)
        Me.tbScale.Name = "tbScale"
        Me.tbScale.Size = New System.Drawing.Size(100, 20)
        Me.tbScale.TabIndex = 19
        Me.ToolTip1.SetToolTip(Me.tbScale, "Scale for generated views")
        '
        'cbIsolate
        '
        Me.cbIsolate.AutoSize = True
        Me.cbIsolate.Location = New System.Drawing.Point(372, 25)
        Me.cbIsolate.Name = "cbIsolate"
        Me.cbIsolate.Size = New System.Drawing.Size(85, 17)
        Me.cbIsolate.TabIndex = 21
        Me.cbIsolate.Text = "Isolate in 3D"
        Me.ToolTip1.SetToolTip(Me.cbIsolate, "Apply a temporary isolate to the elements in the 3d view")
        Me.cbIsolate.UseVisualStyleBackColor = True
        '
        'cbOverride
        '
        Me.cbOverride.AutoSize = True
        Me.cbOverride.Location = New System.Drawing.Point(372, 51)
        Me.cbOverride.Name = "cbOverride"
        Me.cbOverride.Size = New System.Drawing.Size(66, 17)
        Me.cbOverride.TabIndex = 22
        Me.cbOverride.Text = "Override"
        Me.ToolTip1.SetToolTip(Me.cbOverride, "Apply a preset color, pattern, and width override to the elements in the view")
        Me.cbOverride.UseVisualStyleBackColor = True
        '
        'comboTextStyle
        '
        Me.comboTextStyle.FormattingEnabled = True
        Me.comboTextStyle.Location = New System.Drawing.Point(6, 126)
        Me.comboTextStyle.Name = "comboTextStyle"
        Me.comboTextStyle.Size = New System.Drawing.Size(215, 21)
        Me.comboTextStyle.TabIndex = 23
        Me.ToolTip1.SetToolTip(Me.comboTextStyle, "Annotation Style for added Notes")
        '
        'cbIso
        '
        Me.cbIso.AutoSize = True
        Me.cbIso.Location = New System.Drawing.Point(158, 29)
        Me.cbIso.Name = "cbIso"
        Me.cbIso.Size = New System.Drawing.Size(103, 17)
        Me.cbIso.TabIndex = 25
        Me.cbIso.Text = "Isolate Elements"
        Me.ToolTip1.SetToolTip(Me.cbIso, "Apply a temporary isolate to the elements in the 3d view")
        Me.cbIso.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(133, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "NavisWorks HTML Report"
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(57, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Title Block"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.comboTextStyle)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.cbOverride)
        Me.GroupBox1.Controls.Add(Me.cbIsolate)
        Me.GroupBox1.Controls.Add(Me.tbScale)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.cbNotes)
        Me.GroupBox1.Controls.Add(Me.comboSheets)
        Me.GroupBox1.Controls.Add(Me.cmdViews)
        Me.GroupBox1.Controls.Add(Me.cbPlan)
        Me.GroupBox1.Controls.Add(Me.cb3D)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Location = New System.Drawing.Point(446, 53)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(469, 161)
        Me.GroupBox1.TabIndex = 18
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Generate Views"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 111)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(84, 13)
        Me.Label3.TabIndex = 24
        Me.Label3.Text = "Annotation Style"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 69)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(60, 13)
        Me.Label5.TabIndex = 20
        Me.Label5.Text = "View Scale"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cbIso)
        Me.GroupBox2.Controls.Add(Me.cmdFind)
        Me.GroupBox2.Controls.Add(Me.cmdGrow)
        Me.GroupBox2.Controls.Add(Me.cmdShrink)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 53)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(267, 124)
        Me.GroupBox2.TabIndex = 19
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Locate Items"
        '
        'nwcform
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(928, 475)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.tbFile)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.dgNWC)
        Me.Controls.Add(Me.cmdCancel)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "NAVISWORKS REVIEW")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "nwcform"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "ZentaDex - Navisworks Review"
        CType(Me.dgNWC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CMS.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgNWC As DataGridView
    Friend WithEvents CMS As ContextMenuStrip
    Friend WithEvents mFind As ToolStripMenuItem
    Friend WithEvents mFit As ToolStripMenuItem
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents cmdFind As Button
    Friend WithEvents cmdCancel As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents tbFile As TextBox
    Friend WithEvents cmdBrowse As Button
    Friend WithEvents cmdGrow As Button
    Friend WithEvents cmdShrink As Button
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents cmdViews As Button
    Friend WithEvents comboSheets As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents cb3D As CheckBox
    Friend WithEvents cbPlan As CheckBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents cbNotes As CheckBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents tbScale As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents cbOverride As CheckBox
    Friend WithEvents cbIsolate As CheckBox
    Friend WithEvents comboTextStyle As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents cbIso As CheckBox
End Class
