<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class tagViewForm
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
        Me.cblDisc = New System.Windows.Forms.CheckedListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbModel = New System.Windows.Forms.CheckBox()
        Me.cbTag = New System.Windows.Forms.CheckBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cblCats = New System.Windows.Forms.CheckedListBox()
        Me.cms1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.csmAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsNone = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsInverse = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.cbTL = New System.Windows.Forms.CheckBox()
        Me.cbTC = New System.Windows.Forms.CheckBox()
        Me.cbTR = New System.Windows.Forms.CheckBox()
        Me.cbML = New System.Windows.Forms.CheckBox()
        Me.cbMC = New System.Windows.Forms.CheckBox()
        Me.cbMR = New System.Windows.Forms.CheckBox()
        Me.cbBL = New System.Windows.Forms.CheckBox()
        Me.cbBC = New System.Windows.Forms.CheckBox()
        Me.cbBR = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdDeleteExi = New System.Windows.Forms.Button()
        Me.cmdDelAllTags = New System.Windows.Forms.Button()
        Me.cbDelExi = New System.Windows.Forms.CheckBox()
        Me.cbSideTag = New System.Windows.Forms.CheckBox()
        Me.rbHorizTag = New System.Windows.Forms.RadioButton()
        Me.rbVertTag = New System.Windows.Forms.RadioButton()
        Me.rbFreeTags = New System.Windows.Forms.RadioButton()
        Me.cbClashDetect = New System.Windows.Forms.CheckBox()
        Me.cbSubFamilies = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lbMultiCat = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbIncLinks = New System.Windows.Forms.CheckBox()
        Me.cms1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cblDisc
        '
        Me.cblDisc.CheckOnClick = True
        Me.cblDisc.FormattingEnabled = True
        Me.cblDisc.Items.AddRange(New Object() {"Architecture", "Structural", "Mechanical", "Electrical", "Piping"})
        Me.cblDisc.Location = New System.Drawing.Point(19, 37)
        Me.cblDisc.Name = "cblDisc"
        Me.cblDisc.Size = New System.Drawing.Size(186, 79)
        Me.cblDisc.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(19, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(29, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Filter"
        '
        'cbModel
        '
        Me.cbModel.AutoSize = True
        Me.cbModel.Checked = True
        Me.cbModel.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbModel.Location = New System.Drawing.Point(110, 9)
        Me.cbModel.Name = "cbModel"
        Me.cbModel.Size = New System.Drawing.Size(95, 17)
        Me.cbModel.TabIndex = 2
        Me.cbModel.Text = "Model Families"
        Me.cbModel.UseVisualStyleBackColor = True
        Me.cbModel.Visible = False
        '
        'cbTag
        '
        Me.cbTag.AutoSize = True
        Me.cbTag.Location = New System.Drawing.Point(78, 9)
        Me.cbTag.Name = "cbTag"
        Me.cbTag.Size = New System.Drawing.Size(85, 17)
        Me.cbTag.TabIndex = 3
        Me.cbTag.Text = "Tag Families"
        Me.cbTag.UseVisualStyleBackColor = True
        Me.cbTag.Visible = False
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(216, 401)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(125, 23)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Close"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(216, 430)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(125, 23)
        Me.cmdOK.TabIndex = 6
        Me.cmdOK.Text = "Tag Untagged"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cblCats
        '
        Me.cblCats.CheckOnClick = True
        Me.cblCats.ContextMenuStrip = Me.cms1
        Me.cblCats.Location = New System.Drawing.Point(19, 134)
        Me.cblCats.Name = "cblCats"
        Me.cblCats.Size = New System.Drawing.Size(186, 319)
        Me.cblCats.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.cblCats, "Family Categories to be tagged")
        '
        'cms1
        '
        Me.cms1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.csmAll, Me.cmsNone, Me.cmsInverse})
        Me.cms1.Name = "cms1"
        Me.cms1.Size = New System.Drawing.Size(138, 70)
        '
        'csmAll
        '
        Me.csmAll.Name = "csmAll"
        Me.csmAll.Size = New System.Drawing.Size(137, 22)
        Me.csmAll.Text = "Select All"
        '
        'cmsNone
        '
        Me.cmsNone.Name = "cmsNone"
        Me.cmsNone.Size = New System.Drawing.Size(137, 22)
        Me.cmsNone.Text = "Select None"
        '
        'cmsInverse
        '
        Me.cmsInverse.Name = "cmsInverse"
        Me.cmsInverse.Size = New System.Drawing.Size(137, 22)
        Me.cmsInverse.Text = "Inverse"
        '
        'cbTL
        '
        Me.cbTL.Appearance = System.Windows.Forms.Appearance.Button
        Me.cbTL.AutoSize = True
        Me.cbTL.Location = New System.Drawing.Point(13, 23)
        Me.cbTL.Name = "cbTL"
        Me.cbTL.Size = New System.Drawing.Size(30, 23)
        Me.cbTL.TabIndex = 9
        Me.cbTL.Text = "TL"
        Me.cbTL.UseVisualStyleBackColor = True
        '
        'cbTC
        '
        Me.cbTC.Appearance = System.Windows.Forms.Appearance.Button
        Me.cbTC.AutoSize = True
        Me.cbTC.Location = New System.Drawing.Point(49, 23)
        Me.cbTC.Name = "cbTC"
        Me.cbTC.Size = New System.Drawing.Size(31, 23)
        Me.cbTC.TabIndex = 10
        Me.cbTC.Text = "TC"
        Me.cbTC.UseVisualStyleBackColor = True
        '
        'cbTR
        '
        Me.cbTR.Appearance = System.Windows.Forms.Appearance.Button
        Me.cbTR.AutoSize = True
        Me.cbTR.Checked = True
        Me.cbTR.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbTR.Location = New System.Drawing.Point(85, 23)
        Me.cbTR.Name = "cbTR"
        Me.cbTR.Size = New System.Drawing.Size(32, 23)
        Me.cbTR.TabIndex = 11
        Me.cbTR.Text = "TR"
        Me.cbTR.UseVisualStyleBackColor = True
        '
        'cbML
        '
        Me.cbML.Appearance = System.Windows.Forms.Appearance.Button
        Me.cbML.AutoSize = True
        Me.cbML.Location = New System.Drawing.Point(13, 52)
        Me.cbML.Name = "cbML"
        Me.cbML.Size = New System.Drawing.Size(32, 23)
        Me.cbML.TabIndex = 13
        Me.cbML.Text = "ML"
        Me.cbML.UseVisualStyleBackColor = True
        '
        'cbMC
        '
        Me.cbMC.Appearance = System.Windows.Forms.Appearance.Button
        Me.cbMC.AutoSize = True
        Me.cbMC.Location = New System.Drawing.Point(49, 52)
        Me.cbMC.Name = "cbMC"
        Me.cbMC.Size = New System.Drawing.Size(33, 23)
        Me.cbMC.TabIndex = 14
        Me.cbMC.Text = "MC"
        Me.cbMC.UseVisualStyleBackColor = True
        '
        'cbMR
        '
        Me.cbMR.Appearance = System.Windows.Forms.Appearance.Button
        Me.cbMR.AutoSize = True
        Me.cbMR.Location = New System.Drawing.Point(85, 52)
        Me.cbMR.Name = "cbMR"
        Me.cbMR.Size = New System.Drawing.Size(34, 23)
        Me.cbMR.TabIndex = 15
        Me.cbMR.Text = "MR"
        Me.cbMR.UseVisualStyleBackColor = True
        '
        'cbBL
        '
        Me.cbBL.Appearance = System.Windows.Forms.Appearance.Button
        Me.cbBL.AutoSize = True
        Me.cbBL.Location = New System.Drawing.Point(13, 81)
        Me.cbBL.Name = "cbBL"
        Me.cbBL.Size = New System.Drawing.Size(30, 23)
        Me.cbBL.TabIndex = 16
        Me.cbBL.Text = "BL"
        Me.cbBL.UseVisualStyleBackColor = True
        '
        'cbBC
        '
        Me.cbBC.Appearance = System.Windows.Forms.Appearance.Button
        Me.cbBC.AutoSize = True
        Me.cbBC.Location = New System.Drawing.Point(49, 81)
        Me.cbBC.Name = "cbBC"
        Me.cbBC.Size = New System.Drawing.Size(31, 23)
        Me.cbBC.TabIndex = 17
        Me.cbBC.Text = "BC"
        Me.cbBC.UseVisualStyleBackColor = True
        '
        'cbBR
        '
        Me.cbBR.Appearance = System.Windows.Forms.Appearance.Button
        Me.cbBR.AutoSize = True
        Me.cbBR.Location = New System.Drawing.Point(85, 81)
        Me.cbBR.Name = "cbBR"
        Me.cbBR.Size = New System.Drawing.Size(32, 23)
        Me.cbBR.TabIndex = 18
        Me.cbBR.Text = "BR"
        Me.cbBR.UseVisualStyleBackColor = True
        '
        'cmdDeleteExi
        '
        Me.cmdDeleteExi.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdDeleteExi.Location = New System.Drawing.Point(216, 183)
        Me.cmdDeleteExi.Name = "cmdDeleteExi"
        Me.cmdDeleteExi.Size = New System.Drawing.Size(125, 23)
        Me.cmdDeleteExi.TabIndex = 21
        Me.cmdDeleteExi.Text = "Delete Category Tags"
        Me.ToolTip1.SetToolTip(Me.cmdDeleteExi, "Delete existing tags for the selected categories")
        Me.cmdDeleteExi.UseVisualStyleBackColor = True
        '
        'cmdDelAllTags
        '
        Me.cmdDelAllTags.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdDelAllTags.Location = New System.Drawing.Point(216, 212)
        Me.cmdDelAllTags.Name = "cmdDelAllTags"
        Me.cmdDelAllTags.Size = New System.Drawing.Size(125, 23)
        Me.cmdDelAllTags.TabIndex = 22
        Me.cmdDelAllTags.Text = "Delete All Tags"
        Me.ToolTip1.SetToolTip(Me.cmdDelAllTags, "Delete existing tags for the selected categories")
        Me.cmdDelAllTags.UseVisualStyleBackColor = True
        '
        'cbDelExi
        '
        Me.cbDelExi.AutoSize = True
        Me.cbDelExi.Checked = True
        Me.cbDelExi.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbDelExi.Location = New System.Drawing.Point(222, 341)
        Me.cbDelExi.Name = "cbDelExi"
        Me.cbDelExi.Size = New System.Drawing.Size(79, 17)
        Me.cbDelExi.TabIndex = 23
        Me.cbDelExi.Text = "Redo Tags"
        Me.ToolTip1.SetToolTip(Me.cbDelExi, "This will delete existing tags for the selected" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "categories and create a new tag." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "If this is unchecke" &
        "d items that are already " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "tagged will not have a new tag placed.")
        Me.cbDelExi.UseVisualStyleBackColor = True
        '
        'cbSideTag
        '
        Me.cbSideTag.AutoSize = True
        Me.cbSideTag.Checked = True
        Me.cbSideTag.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSideTag.Location = New System.Drawing.Point(222, 321)
        Me.cbSideTag.Name = "cbSideTag"
        Me.cbSideTag.Size = New System.Drawing.Size(86, 17)
        Me.cbSideTag.TabIndex = 24
        Me.cbSideTag.Text = "Tag at Sides"
        Me.ToolTip1.SetToolTip(Me.cbSideTag, "Tags will be offset to the left and " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "right edge of views.")
        Me.cbSideTag.UseVisualStyleBackColor = True
        '
        'rbHorizTag
        '
        Me.rbHorizTag.AutoSize = True
        Me.rbHorizTag.Location = New System.Drawing.Point(222, 241)
        Me.rbHorizTag.Name = "rbHorizTag"
        Me.rbHorizTag.Size = New System.Drawing.Size(99, 17)
        Me.rbHorizTag.TabIndex = 28
        Me.rbHorizTag.TabStop = True
        Me.rbHorizTag.Text = "Horizontal Tags"
        Me.ToolTip1.SetToolTip(Me.rbHorizTag, "Force tags to horizontal")
        Me.rbHorizTag.UseVisualStyleBackColor = True
        '
        'rbVertTag
        '
        Me.rbVertTag.AutoSize = True
        Me.rbVertTag.Location = New System.Drawing.Point(222, 261)
        Me.rbVertTag.Name = "rbVertTag"
        Me.rbVertTag.Size = New System.Drawing.Size(87, 17)
        Me.rbVertTag.TabIndex = 29
        Me.rbVertTag.TabStop = True
        Me.rbVertTag.Text = "Vertical Tags"
        Me.ToolTip1.SetToolTip(Me.rbVertTag, "Force tags to Vertical")
        Me.rbVertTag.UseVisualStyleBackColor = True
        '
        'rbFreeTags
        '
        Me.rbFreeTags.AutoSize = True
        Me.rbFreeTags.Location = New System.Drawing.Point(222, 281)
        Me.rbFreeTags.Name = "rbFreeTags"
        Me.rbFreeTags.Size = New System.Drawing.Size(73, 17)
        Me.rbFreeTags.TabIndex = 30
        Me.rbFreeTags.TabStop = True
        Me.rbFreeTags.Text = "Free Tags"
        Me.ToolTip1.SetToolTip(Me.rbFreeTags, "Pick best tag rotation")
        Me.rbFreeTags.UseVisualStyleBackColor = True
        '
        'cbClashDetect
        '
        Me.cbClashDetect.AutoSize = True
        Me.cbClashDetect.Checked = True
        Me.cbClashDetect.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbClashDetect.Location = New System.Drawing.Point(222, 361)
        Me.cbClashDetect.Name = "cbClashDetect"
        Me.cbClashDetect.Size = New System.Drawing.Size(87, 17)
        Me.cbClashDetect.TabIndex = 31
        Me.cbClashDetect.Text = "Clash Detect"
        Me.ToolTip1.SetToolTip(Me.cbClashDetect, "Enabling this will cause tags to be clash detected" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "with other tags and families. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Enabling this ca" &
        "n significantly increase processing" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "times.")
        Me.cbClashDetect.UseVisualStyleBackColor = True
        '
        'cbSubFamilies
        '
        Me.cbSubFamilies.AutoSize = True
        Me.cbSubFamilies.Checked = True
        Me.cbSubFamilies.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSubFamilies.Location = New System.Drawing.Point(221, 381)
        Me.cbSubFamilies.Name = "cbSubFamilies"
        Me.cbSubFamilies.Size = New System.Drawing.Size(100, 17)
        Me.cbSubFamilies.TabIndex = 32
        Me.cbSubFamilies.Text = "Nested Families"
        Me.ToolTip1.SetToolTip(Me.cbSubFamilies, "Enabling this will cause tags to be applied to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "nested families. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "By default fa" &
        "milies consisting of shared families" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "will only have the top family tagged.")
        Me.cbSubFamilies.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbTL)
        Me.GroupBox1.Controls.Add(Me.cbBR)
        Me.GroupBox1.Controls.Add(Me.cbTC)
        Me.GroupBox1.Controls.Add(Me.cbBC)
        Me.GroupBox1.Controls.Add(Me.cbTR)
        Me.GroupBox1.Controls.Add(Me.cbBL)
        Me.GroupBox1.Controls.Add(Me.cbML)
        Me.GroupBox1.Controls.Add(Me.cbMR)
        Me.GroupBox1.Controls.Add(Me.cbMC)
        Me.GroupBox1.Location = New System.Drawing.Point(216, 13)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(125, 114)
        Me.GroupBox1.TabIndex = 20
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Tag Placement Origin"
        '
        'lbMultiCat
        '
        Me.lbMultiCat.FormattingEnabled = True
        Me.lbMultiCat.Location = New System.Drawing.Point(216, 154)
        Me.lbMultiCat.Name = "lbMultiCat"
        Me.lbMultiCat.Size = New System.Drawing.Size(121, 21)
        Me.lbMultiCat.TabIndex = 26
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(219, 134)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(96, 13)
        Me.Label2.TabIndex = 27
        Me.Label2.Text = "Multi Category Tag"
        '
        'cbIncLinks
        '
        Me.cbIncLinks.AutoSize = True
        Me.cbIncLinks.Location = New System.Drawing.Point(222, 301)
        Me.cbIncLinks.Name = "cbIncLinks"
        Me.cbIncLinks.Size = New System.Drawing.Size(89, 17)
        Me.cbIncLinks.TabIndex = 33
        Me.cbIncLinks.Text = "Include Links"
        Me.ToolTip1.SetToolTip(Me.cbIncLinks, "Process items in linked documents")
        Me.cbIncLinks.UseVisualStyleBackColor = True
        '
        'tagViewForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(361, 462)
        Me.Controls.Add(Me.cbIncLinks)
        Me.Controls.Add(Me.cbSubFamilies)
        Me.Controls.Add(Me.cbClashDetect)
        Me.Controls.Add(Me.rbFreeTags)
        Me.Controls.Add(Me.rbVertTag)
        Me.Controls.Add(Me.rbHorizTag)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lbMultiCat)
        Me.Controls.Add(Me.cbSideTag)
        Me.Controls.Add(Me.cbDelExi)
        Me.Controls.Add(Me.cmdDelAllTags)
        Me.Controls.Add(Me.cmdDeleteExi)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cblCats)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cbTag)
        Me.Controls.Add(Me.cbModel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cblDisc)
        Me.HelpProvider1.SetHelpKeyword(Me, "TAG VIEW")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "tagViewForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Tag Categories and Origins"
        Me.cms1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cblDisc As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbModel As System.Windows.Forms.CheckBox
    Friend WithEvents cbTag As System.Windows.Forms.CheckBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cblCats As System.Windows.Forms.CheckedListBox
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cbTL As System.Windows.Forms.CheckBox
    Friend WithEvents cbTC As System.Windows.Forms.CheckBox
    Friend WithEvents cbTR As System.Windows.Forms.CheckBox
    Friend WithEvents cbML As System.Windows.Forms.CheckBox
    Friend WithEvents cbMC As System.Windows.Forms.CheckBox
    Friend WithEvents cbMR As System.Windows.Forms.CheckBox
    Friend WithEvents cbBL As System.Windows.Forms.CheckBox
    Friend WithEvents cbBC As System.Windows.Forms.CheckBox
    Friend WithEvents cbBR As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdDeleteExi As System.Windows.Forms.Button
    Friend WithEvents cmdDelAllTags As System.Windows.Forms.Button
    Friend WithEvents cbDelExi As System.Windows.Forms.CheckBox
    Friend WithEvents cbSideTag As System.Windows.Forms.CheckBox
    Friend WithEvents lbMultiCat As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents rbHorizTag As System.Windows.Forms.RadioButton
    Friend WithEvents rbVertTag As System.Windows.Forms.RadioButton
    Friend WithEvents rbFreeTags As System.Windows.Forms.RadioButton
    Friend WithEvents cbClashDetect As System.Windows.Forms.CheckBox
    Friend WithEvents cms1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents csmAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsNone As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsInverse As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbSubFamilies As System.Windows.Forms.CheckBox
    Friend WithEvents cbIncLinks As System.Windows.Forms.CheckBox
End Class
