<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FamilyReloaderForm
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
        Me.cmdEnable = New System.Windows.Forms.Button()
        Me.cbOverwrite = New System.Windows.Forms.CheckBox()
        Me.cmdReload = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbDir = New System.Windows.Forms.TextBox()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.cmdFindFam = New System.Windows.Forms.Button()
        Me.cmdReloadAll = New System.Windows.Forms.Button()
        Me.cmdReloadSelect = New System.Windows.Forms.Button()
        Me.cbTypes = New System.Windows.Forms.CheckBox()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdBrowseSave = New System.Windows.Forms.Button()
        Me.tbDirSave = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.cbOverwriteFiles = New System.Windows.Forms.CheckBox()
        Me.cbCatFolders = New System.Windows.Forms.CheckBox()
        Me.cbNewerOnly = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdEnable
        '
        Me.cmdEnable.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdEnable.Location = New System.Drawing.Point(6, 81)
        Me.cmdEnable.Name = "cmdEnable"
        Me.cmdEnable.Size = New System.Drawing.Size(95, 23)
        Me.cmdEnable.TabIndex = 0
        Me.cmdEnable.Text = "Enable"
        Me.ToolTip1.SetToolTip(Me.cmdEnable, "Establish parameters to monitor families")
        Me.cmdEnable.UseVisualStyleBackColor = True
        '
        'cbOverwrite
        '
        Me.cbOverwrite.AutoSize = True
        Me.cbOverwrite.Location = New System.Drawing.Point(10, 30)
        Me.cbOverwrite.Name = "cbOverwrite"
        Me.cbOverwrite.Size = New System.Drawing.Size(127, 17)
        Me.cbOverwrite.TabIndex = 1
        Me.cbOverwrite.Text = "Overwrite Parameters"
        Me.ToolTip1.SetToolTip(Me.cbOverwrite, "Overwrite parameters when reloading families")
        Me.cbOverwrite.UseVisualStyleBackColor = True
        '
        'cmdReload
        '
        Me.cmdReload.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdReload.Location = New System.Drawing.Point(142, 24)
        Me.cmdReload.Name = "cmdReload"
        Me.cmdReload.Size = New System.Drawing.Size(88, 23)
        Me.cmdReload.TabIndex = 3
        Me.cmdReload.Text = "Reload"
        Me.ToolTip1.SetToolTip(Me.cmdReload, "Reload initiliased families that are newer on disk")
        Me.cmdReload.UseVisualStyleBackColor = True
        '
        'tbDir
        '
        Me.tbDir.Location = New System.Drawing.Point(6, 44)
        Me.tbDir.Name = "tbDir"
        Me.tbDir.Size = New System.Drawing.Size(179, 20)
        Me.tbDir.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.tbDir, "Directory to search for families")
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Location = New System.Drawing.Point(198, 44)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(32, 23)
        Me.cmdBrowse.TabIndex = 5
        Me.cmdBrowse.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmdBrowse, "Browse for family library folder")
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'cmdFindFam
        '
        Me.cmdFindFam.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdFindFam.Location = New System.Drawing.Point(142, 81)
        Me.cmdFindFam.Name = "cmdFindFam"
        Me.cmdFindFam.Size = New System.Drawing.Size(88, 23)
        Me.cmdFindFam.TabIndex = 7
        Me.cmdFindFam.Text = "Scan"
        Me.ToolTip1.SetToolTip(Me.cmdFindFam, "Scan project for families and locate on disk")
        Me.cmdFindFam.UseVisualStyleBackColor = True
        '
        'cmdReloadAll
        '
        Me.cmdReloadAll.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdReloadAll.Location = New System.Drawing.Point(142, 53)
        Me.cmdReloadAll.Name = "cmdReloadAll"
        Me.cmdReloadAll.Size = New System.Drawing.Size(88, 23)
        Me.cmdReloadAll.TabIndex = 8
        Me.cmdReloadAll.Text = "Reload All"
        Me.ToolTip1.SetToolTip(Me.cmdReloadAll, "Reload all initiliased families regardless of disk date")
        Me.cmdReloadAll.UseVisualStyleBackColor = True
        '
        'cmdReloadSelect
        '
        Me.cmdReloadSelect.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdReloadSelect.Location = New System.Drawing.Point(142, 82)
        Me.cmdReloadSelect.Name = "cmdReloadSelect"
        Me.cmdReloadSelect.Size = New System.Drawing.Size(88, 23)
        Me.cmdReloadSelect.TabIndex = 9
        Me.cmdReloadSelect.Text = "Reload Select"
        Me.ToolTip1.SetToolTip(Me.cmdReloadSelect, "Reload initialised families by selected from a list of possibles")
        Me.cmdReloadSelect.UseVisualStyleBackColor = True
        '
        'cbTypes
        '
        Me.cbTypes.AutoSize = True
        Me.cbTypes.Location = New System.Drawing.Point(9, 82)
        Me.cbTypes.Name = "cbTypes"
        Me.cbTypes.Size = New System.Drawing.Size(96, 17)
        Me.cbTypes.TabIndex = 10
        Me.cbTypes.Text = "Specific Types"
        Me.ToolTip1.SetToolTip(Me.cbTypes, "Reload specific types ie. not all types for a family")
        Me.cbTypes.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdSave.Location = New System.Drawing.Point(142, 80)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(88, 23)
        Me.cmdSave.TabIndex = 12
        Me.cmdSave.Text = "Save to Disk"
        Me.ToolTip1.SetToolTip(Me.cmdSave, "Save selected project families to disk")
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdBrowseSave
        '
        Me.cmdBrowseSave.Location = New System.Drawing.Point(198, 22)
        Me.cmdBrowseSave.Name = "cmdBrowseSave"
        Me.cmdBrowseSave.Size = New System.Drawing.Size(32, 23)
        Me.cmdBrowseSave.TabIndex = 8
        Me.cmdBrowseSave.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmdBrowseSave, "Browse for family library folder")
        Me.cmdBrowseSave.UseVisualStyleBackColor = True
        '
        'tbDirSave
        '
        Me.tbDirSave.Location = New System.Drawing.Point(6, 24)
        Me.tbDirSave.Name = "tbDirSave"
        Me.tbDirSave.Size = New System.Drawing.Size(179, 20)
        Me.tbDirSave.TabIndex = 8
        Me.ToolTip1.SetToolTip(Me.tbDirSave, "Folder to save families to")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(95, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Family Library Path"
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbTypes)
        Me.GroupBox1.Controls.Add(Me.cmdReloadSelect)
        Me.GroupBox1.Controls.Add(Me.cbOverwrite)
        Me.GroupBox1.Controls.Add(Me.cmdReloadAll)
        Me.GroupBox1.Controls.Add(Me.cmdReload)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 138)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(240, 125)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Reload"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.cmdEnable)
        Me.GroupBox2.Controls.Add(Me.cmdFindFam)
        Me.GroupBox2.Controls.Add(Me.tbDir)
        Me.GroupBox2.Controls.Add(Me.cmdBrowse)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(240, 120)
        Me.GroupBox2.TabIndex = 10
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Initialise"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(154, 416)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(88, 23)
        Me.cmdCancel.TabIndex = 11
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cbNewerOnly)
        Me.GroupBox3.Controls.Add(Me.cbCatFolders)
        Me.GroupBox3.Controls.Add(Me.cbOverwriteFiles)
        Me.GroupBox3.Controls.Add(Me.tbDirSave)
        Me.GroupBox3.Controls.Add(Me.cmdBrowseSave)
        Me.GroupBox3.Controls.Add(Me.cmdSave)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 270)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(240, 140)
        Me.GroupBox3.TabIndex = 13
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Save Project Families to Disk"
        '
        'cbOverwriteFiles
        '
        Me.cbOverwriteFiles.AutoSize = True
        Me.cbOverwriteFiles.Location = New System.Drawing.Point(6, 56)
        Me.cbOverwriteFiles.Name = "cbOverwriteFiles"
        Me.cbOverwriteFiles.Size = New System.Drawing.Size(95, 17)
        Me.cbOverwriteFiles.TabIndex = 13
        Me.cbOverwriteFiles.Text = "Overwrite Files"
        Me.ToolTip1.SetToolTip(Me.cbOverwriteFiles, "Overwrite Existing Files" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "WARNING: Files are deleted using this process.")
        Me.cbOverwriteFiles.UseVisualStyleBackColor = True
        '
        'cbCatFolders
        '
        Me.cbCatFolders.AutoSize = True
        Me.cbCatFolders.Location = New System.Drawing.Point(6, 84)
        Me.cbCatFolders.Name = "cbCatFolders"
        Me.cbCatFolders.Size = New System.Drawing.Size(105, 17)
        Me.cbCatFolders.TabIndex = 14
        Me.cbCatFolders.Text = "Category Folders"
        Me.ToolTip1.SetToolTip(Me.cbCatFolders, "Sort families into category specific folders")
        Me.cbCatFolders.UseVisualStyleBackColor = True
        '
        'cbNewerOnly
        '
        Me.cbNewerOnly.AutoSize = True
        Me.cbNewerOnly.Location = New System.Drawing.Point(6, 113)
        Me.cbNewerOnly.Name = "cbNewerOnly"
        Me.cbNewerOnly.Size = New System.Drawing.Size(81, 17)
        Me.cbNewerOnly.TabIndex = 15
        Me.cbNewerOnly.Text = "Newer Only"
        Me.ToolTip1.SetToolTip(Me.cbNewerOnly, "Only write out families that are time stamped" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "in the project and are newer than the version" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "on disk. ")
        Me.cbNewerOnly.UseVisualStyleBackColor = True
        '
        'FamilyReloaderForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(264, 441)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "RELOAD/SAVE FAMILIES")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FamilyReloaderForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "FamilyReloaderForm"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents cmdEnable As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cbOverwrite As System.Windows.Forms.CheckBox
    Friend WithEvents cmdReload As System.Windows.Forms.Button
    Friend WithEvents tbDir As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdFindFam As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents cmdReloadAll As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdReloadSelect As System.Windows.Forms.Button
    Friend WithEvents cbTypes As System.Windows.Forms.CheckBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents tbDirSave As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowseSave As System.Windows.Forms.Button
    Friend WithEvents cbOverwriteFiles As CheckBox
    Friend WithEvents cbCatFolders As CheckBox
    Friend WithEvents cbNewerOnly As CheckBox
End Class
