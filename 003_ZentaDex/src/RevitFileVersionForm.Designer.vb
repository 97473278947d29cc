<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RevitFileVersionForm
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
        Me.lblFilename = New System.Windows.Forms.Label()
        Me.tbDir = New System.Windows.Forms.TextBox()
        Me.cbSub = New System.Windows.Forms.CheckBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.dgFams = New System.Windows.Forms.DataGridView()
        Me.colFileName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colVersion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPath = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIcon = New System.Windows.Forms.DataGridViewImageColumn()
        Me.CMS1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsMove = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsExplore = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsOpenAndSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdDir = New System.Windows.Forms.Button()
        Me.cbPreview = New System.Windows.Forms.CheckBox()
        Me.cbExt = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdMove = New System.Windows.Forms.Button()
        Me.cmdExplore = New System.Windows.Forms.Button()
        Me.cmdUpdate = New System.Windows.Forms.Button()
        Me.cmdExport = New System.Windows.Forms.Button()
        Me.cbProjects = New System.Windows.Forms.CheckBox()
        Me.cbFamilies = New System.Windows.Forms.CheckBox()
        Me.cmdUpdprojects = New System.Windows.Forms.Button()
        Me.cbNoScan = New System.Windows.Forms.CheckBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        CType(Me.dgFams, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CMS1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblFilename
        '
        Me.lblFilename.AutoSize = True
        Me.lblFilename.Location = New System.Drawing.Point(12, 18)
        Me.lblFilename.Name = "lblFilename"
        Me.lblFilename.Size = New System.Drawing.Size(74, 13)
        Me.lblFilename.TabIndex = 0
        Me.lblFilename.Text = "Folder to scan"
        '
        'tbDir
        '
        Me.tbDir.Location = New System.Drawing.Point(15, 38)
        Me.tbDir.Name = "tbDir"
        Me.tbDir.Size = New System.Drawing.Size(329, 20)
        Me.tbDir.TabIndex = 4
        Me.tbDir.Text = "c:\dev-lib"
        Me.ToolTip1.SetToolTip(Me.tbDir, "Folder for file scanning")
        '
        'cbSub
        '
        Me.cbSub.AutoSize = True
        Me.cbSub.Location = New System.Drawing.Point(408, 41)
        Me.cbSub.Name = "cbSub"
        Me.cbSub.Size = New System.Drawing.Size(93, 17)
        Me.cbSub.TabIndex = 5
        Me.cbSub.Text = "Subdirectories"
        Me.ToolTip1.SetToolTip(Me.cbSub, "Scan subdirectories of scan folder")
        Me.cbSub.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(866, 42)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 6
        Me.cmdOK.Text = "Scan"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Gather file information on files in the scan folder")
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'dgFams
        '
        Me.dgFams.AllowUserToAddRows = False
        Me.dgFams.AllowUserToDeleteRows = False
        Me.dgFams.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgFams.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgFams.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colFileName, Me.colVersion, Me.colPath, Me.colIcon})
        Me.dgFams.ContextMenuStrip = Me.CMS1
        Me.dgFams.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgFams.Location = New System.Drawing.Point(12, 157)
        Me.dgFams.Name = "dgFams"
        Me.dgFams.RowHeadersVisible = False
        Me.dgFams.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgFams.Size = New System.Drawing.Size(1010, 281)
        Me.dgFams.TabIndex = 7
        '
        'colFileName
        '
        Me.colFileName.HeaderText = "File Name"
        Me.colFileName.Name = "colFileName"
        Me.colFileName.Width = 252
        '
        'colVersion
        '
        Me.colVersion.HeaderText = "Revit Version"
        Me.colVersion.Name = "colVersion"
        Me.colVersion.Width = 252
        '
        'colPath
        '
        Me.colPath.HeaderText = "Path"
        Me.colPath.Name = "colPath"
        Me.colPath.Width = 251
        '
        'colIcon
        '
        Me.colIcon.HeaderText = "Preview"
        Me.colIcon.Name = "colIcon"
        Me.colIcon.Width = 252
        '
        'CMS1
        '
        Me.CMS1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsDelete, Me.cmsMove, Me.cmsExplore, Me.cmsOpenAndSave, Me.cmsExport})
        Me.CMS1.Name = "CMS1"
        Me.CMS1.Size = New System.Drawing.Size(154, 114)
        '
        'cmsDelete
        '
        Me.cmsDelete.Name = "cmsDelete"
        Me.cmsDelete.Size = New System.Drawing.Size(153, 22)
        Me.cmsDelete.Text = "Delete"
        '
        'cmsMove
        '
        Me.cmsMove.Name = "cmsMove"
        Me.cmsMove.Size = New System.Drawing.Size(153, 22)
        Me.cmsMove.Text = "Move"
        '
        'cmsExplore
        '
        Me.cmsExplore.Name = "cmsExplore"
        Me.cmsExplore.Size = New System.Drawing.Size(153, 22)
        Me.cmsExplore.Text = "Explore to"
        '
        'cmsOpenAndSave
        '
        Me.cmsOpenAndSave.Name = "cmsOpenAndSave"
        Me.cmsOpenAndSave.Size = New System.Drawing.Size(153, 22)
        Me.cmsOpenAndSave.Text = "Open and Save"
        '
        'cmsExport
        '
        Me.cmsExport.Name = "cmsExport"
        Me.cmsExport.Size = New System.Drawing.Size(153, 22)
        Me.cmsExport.Text = "Export"
        '
        'cmdDir
        '
        Me.cmdDir.Location = New System.Drawing.Point(342, 38)
        Me.cmdDir.Name = "cmdDir"
        Me.cmdDir.Size = New System.Drawing.Size(31, 23)
        Me.cmdDir.TabIndex = 9
        Me.cmdDir.Text = "..."
        Me.cmdDir.UseVisualStyleBackColor = True
        '
        'cbPreview
        '
        Me.cbPreview.AutoSize = True
        Me.cbPreview.Location = New System.Drawing.Point(524, 41)
        Me.cbPreview.Name = "cbPreview"
        Me.cbPreview.Size = New System.Drawing.Size(88, 17)
        Me.cbPreview.TabIndex = 10
        Me.cbPreview.Text = "Preview Icon"
        Me.ToolTip1.SetToolTip(Me.cbPreview, "Include a preview icon of files")
        Me.cbPreview.UseVisualStyleBackColor = True
        '
        'cbExt
        '
        Me.cbExt.AutoSize = True
        Me.cbExt.Location = New System.Drawing.Point(632, 41)
        Me.cbExt.Name = "cbExt"
        Me.cbExt.Size = New System.Drawing.Size(126, 17)
        Me.cbExt.TabIndex = 11
        Me.cbExt.Text = "Extended Information"
        Me.ToolTip1.SetToolTip(Me.cbExt, "Report extended information for files")
        Me.cbExt.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(866, 13)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 12
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel the command")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdDelete
        '
        Me.cmdDelete.Location = New System.Drawing.Point(12, 88)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(93, 23)
        Me.cmdDelete.TabIndex = 13
        Me.cmdDelete.Text = "Delete"
        Me.ToolTip1.SetToolTip(Me.cmdDelete, "Delete the selected files from disk")
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'cmdMove
        '
        Me.cmdMove.Location = New System.Drawing.Point(126, 88)
        Me.cmdMove.Name = "cmdMove"
        Me.cmdMove.Size = New System.Drawing.Size(93, 23)
        Me.cmdMove.TabIndex = 14
        Me.cmdMove.Text = "Move"
        Me.ToolTip1.SetToolTip(Me.cmdMove, "Move the selected files to another folder")
        Me.cmdMove.UseVisualStyleBackColor = True
        '
        'cmdExplore
        '
        Me.cmdExplore.Location = New System.Drawing.Point(240, 88)
        Me.cmdExplore.Name = "cmdExplore"
        Me.cmdExplore.Size = New System.Drawing.Size(93, 23)
        Me.cmdExplore.TabIndex = 15
        Me.cmdExplore.Text = "Explore"
        Me.ToolTip1.SetToolTip(Me.cmdExplore, "Explorer to the selected file")
        Me.cmdExplore.UseVisualStyleBackColor = True
        '
        'cmdUpdate
        '
        Me.cmdUpdate.Location = New System.Drawing.Point(464, 88)
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.Size = New System.Drawing.Size(93, 23)
        Me.cmdUpdate.TabIndex = 16
        Me.cmdUpdate.Text = "Update"
        Me.ToolTip1.SetToolTip(Me.cmdUpdate, "Update the selected files to the current Revit version")
        Me.cmdUpdate.UseVisualStyleBackColor = True
        '
        'cmdExport
        '
        Me.cmdExport.Location = New System.Drawing.Point(352, 88)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.Size = New System.Drawing.Size(93, 23)
        Me.cmdExport.TabIndex = 17
        Me.cmdExport.Text = "Export"
        Me.ToolTip1.SetToolTip(Me.cmdExport, "Export to Excel")
        Me.cmdExport.UseVisualStyleBackColor = True
        '
        'cbProjects
        '
        Me.cbProjects.AutoSize = True
        Me.cbProjects.Location = New System.Drawing.Point(524, 12)
        Me.cbProjects.Name = "cbProjects"
        Me.cbProjects.Size = New System.Drawing.Size(64, 17)
        Me.cbProjects.TabIndex = 23
        Me.cbProjects.Text = "Projects"
        Me.ToolTip1.SetToolTip(Me.cbProjects, "Include project files in version checking")
        Me.cbProjects.UseVisualStyleBackColor = True
        '
        'cbFamilies
        '
        Me.cbFamilies.AutoSize = True
        Me.cbFamilies.Location = New System.Drawing.Point(408, 12)
        Me.cbFamilies.Name = "cbFamilies"
        Me.cbFamilies.Size = New System.Drawing.Size(63, 17)
        Me.cbFamilies.TabIndex = 22
        Me.cbFamilies.Text = "Families"
        Me.ToolTip1.SetToolTip(Me.cbFamilies, "Include families in version checking")
        Me.cbFamilies.UseVisualStyleBackColor = True
        '
        'cmdUpdprojects
        '
        Me.cmdUpdprojects.Location = New System.Drawing.Point(573, 88)
        Me.cmdUpdprojects.Name = "cmdUpdprojects"
        Me.cmdUpdprojects.Size = New System.Drawing.Size(93, 23)
        Me.cmdUpdprojects.TabIndex = 24
        Me.cmdUpdprojects.Text = "Update Projects"
        Me.ToolTip1.SetToolTip(Me.cmdUpdprojects, "Update the selected project files to the current" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Revit version. Various options will be ava" & _
            "ilable.")
        Me.cmdUpdprojects.UseVisualStyleBackColor = True
        '
        'cbNoScan
        '
        Me.cbNoScan.AutoSize = True
        Me.cbNoScan.Location = New System.Drawing.Point(632, 12)
        Me.cbNoScan.Name = "cbNoScan"
        Me.cbNoScan.Size = New System.Drawing.Size(97, 17)
        Me.cbNoScan.TabIndex = 25
        Me.cbNoScan.Text = "No version info"
        Me.ToolTip1.SetToolTip(Me.cbNoScan, "Omit Revit version information." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "A u" & _
            "seful option when bulk updating.")
        Me.cbNoScan.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'RevitFileVersionForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(1034, 450)
        Me.Controls.Add(Me.cbNoScan)
        Me.Controls.Add(Me.cmdUpdprojects)
        Me.Controls.Add(Me.cbProjects)
        Me.Controls.Add(Me.cbFamilies)
        Me.Controls.Add(Me.cmdExport)
        Me.Controls.Add(Me.cmdUpdate)
        Me.Controls.Add(Me.cmdExplore)
        Me.Controls.Add(Me.cmdMove)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cbExt)
        Me.Controls.Add(Me.dgFams)
        Me.Controls.Add(Me.cbPreview)
        Me.Controls.Add(Me.cmdDir)
        Me.Controls.Add(Me.tbDir)
        Me.Controls.Add(Me.cbSub)
        Me.Controls.Add(Me.lblFilename)
        Me.Controls.Add(Me.cmdOK)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "REVIT FILE SCANNER")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RevitFileVersionForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Revit File Scanner"
        CType(Me.dgFams, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CMS1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblFilename As System.Windows.Forms.Label
    Friend WithEvents tbDir As System.Windows.Forms.TextBox
    Friend WithEvents cbSub As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents dgFams As System.Windows.Forms.DataGridView
    Friend WithEvents CMS1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsMove As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdDir As System.Windows.Forms.Button
    Friend WithEvents cmsExplore As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbPreview As System.Windows.Forms.CheckBox
    Friend WithEvents cbExt As System.Windows.Forms.CheckBox
    Friend WithEvents cmsOpenAndSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdMove As System.Windows.Forms.Button
    Friend WithEvents cmdExplore As System.Windows.Forms.Button
    Friend WithEvents cmdUpdate As System.Windows.Forms.Button
    Friend WithEvents cmsExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdExport As System.Windows.Forms.Button
    Friend WithEvents cbProjects As System.Windows.Forms.CheckBox
    Friend WithEvents cbFamilies As System.Windows.Forms.CheckBox
    Friend WithEvents cmdUpdprojects As System.Windows.Forms.Button
    Friend WithEvents cbNoScan As System.Windows.Forms.CheckBox
    Friend WithEvents colFileName As DataGridViewTextBoxColumn
    Friend WithEvents colVersion As DataGridViewTextBoxColumn
    Friend WithEvents colPath As DataGridViewTextBoxColumn
    Friend WithEvents colIcon As DataGridViewImageColumn
End Class
