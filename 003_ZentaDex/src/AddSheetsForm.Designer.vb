<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddSheetsForm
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbFile = New System.Windows.Forms.TextBox()
        Me.CMSProjectFolder = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.UseProjectFolderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UseCentralPathToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UseProjectFolderExportsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UseCentralPathExportsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdDir = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdCreate = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.cmdTemplate = New System.Windows.Forms.Button()
        Me.cmdExport = New System.Windows.Forms.Button()
        Me.cmdImport = New System.Windows.Forms.Button()
        Me.cbWriteOnly = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cmdExportCreate = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cbRevComm = New System.Windows.Forms.CheckBox()
        Me.CMSProjectFolder.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(22, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(52, 13)
        Me.Label1.TabIndex = 34
        Me.Label1.Text = "Excel File"
        '
        'tbFile
        '
        Me.tbFile.ContextMenuStrip = Me.CMSProjectFolder
        Me.tbFile.Location = New System.Drawing.Point(25, 47)
        Me.tbFile.Name = "tbFile"
        Me.tbFile.Size = New System.Drawing.Size(248, 20)
        Me.tbFile.TabIndex = 33
        Me.ToolTip1.SetToolTip(Me.tbFile, "File that contains import /export data")
        '
        'CMSProjectFolder
        '
        Me.CMSProjectFolder.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UseProjectFolderToolStripMenuItem, Me.UseCentralPathToolStripMenuItem, Me.UseProjectFolderExportsToolStripMenuItem, Me.UseCentralPathExportsToolStripMenuItem})
        Me.CMSProjectFolder.Name = "CMSProjectFolder"
        Me.CMSProjectFolder.Size = New System.Drawing.Size(213, 92)
        '
        'UseProjectFolderToolStripMenuItem
        '
        Me.UseProjectFolderToolStripMenuItem.Name = "UseProjectFolderToolStripMenuItem"
        Me.UseProjectFolderToolStripMenuItem.Size = New System.Drawing.Size(212, 22)
        Me.UseProjectFolderToolStripMenuItem.Text = "Use Project folder"
        Me.UseProjectFolderToolStripMenuItem.ToolTipText = "The project or local file folder"
        '
        'UseCentralPathToolStripMenuItem
        '
        Me.UseCentralPathToolStripMenuItem.Name = "UseCentralPathToolStripMenuItem"
        Me.UseCentralPathToolStripMenuItem.Size = New System.Drawing.Size(212, 22)
        Me.UseCentralPathToolStripMenuItem.Text = "Use Central Path"
        Me.UseCentralPathToolStripMenuItem.ToolTipText = "Use the central file folder"
        '
        'UseProjectFolderExportsToolStripMenuItem
        '
        Me.UseProjectFolderExportsToolStripMenuItem.Name = "UseProjectFolderExportsToolStripMenuItem"
        Me.UseProjectFolderExportsToolStripMenuItem.Size = New System.Drawing.Size(212, 22)
        Me.UseProjectFolderExportsToolStripMenuItem.Text = "Use Project Folder\Exports"
        '
        'UseCentralPathExportsToolStripMenuItem
        '
        Me.UseCentralPathExportsToolStripMenuItem.Name = "UseCentralPathExportsToolStripMenuItem"
        Me.UseCentralPathExportsToolStripMenuItem.Size = New System.Drawing.Size(212, 22)
        Me.UseCentralPathExportsToolStripMenuItem.Text = "Use Central Path\Exports"
        '
        'cmdDir
        '
        Me.cmdDir.ContextMenuStrip = Me.CMSProjectFolder
        Me.cmdDir.Location = New System.Drawing.Point(279, 45)
        Me.cmdDir.Name = "cmdDir"
        Me.cmdDir.Size = New System.Drawing.Size(25, 23)
        Me.cmdDir.TabIndex = 32
        Me.cmdDir.Text = "...."
        Me.ToolTip1.SetToolTip(Me.cmdDir, "Browse for import file")
        Me.cmdDir.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(288, 252)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 35
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdCreate
        '
        Me.cmdCreate.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdCreate.Location = New System.Drawing.Point(268, 29)
        Me.cmdCreate.Name = "cmdCreate"
        Me.cmdCreate.Size = New System.Drawing.Size(75, 23)
        Me.cmdCreate.TabIndex = 36
        Me.cmdCreate.Text = "Create"
        Me.ToolTip1.SetToolTip(Me.cmdCreate, "Create new sheets from special sheets creation Excel file")
        Me.cmdCreate.UseVisualStyleBackColor = True
        '
        'cmdEdit
        '
        Me.cmdEdit.Location = New System.Drawing.Point(309, 45)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(54, 23)
        Me.cmdEdit.TabIndex = 37
        Me.cmdEdit.Text = "Edit"
        Me.ToolTip1.SetToolTip(Me.cmdEdit, "Edit import file in excel")
        Me.cmdEdit.UseVisualStyleBackColor = True
        '
        'cmdTemplate
        '
        Me.cmdTemplate.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdTemplate.Location = New System.Drawing.Point(178, 29)
        Me.cmdTemplate.Name = "cmdTemplate"
        Me.cmdTemplate.Size = New System.Drawing.Size(75, 23)
        Me.cmdTemplate.TabIndex = 40
        Me.cmdTemplate.Text = "Template"
        Me.ToolTip1.SetToolTip(Me.cmdTemplate, "Create an empty template file for creating new sheets by import")
        Me.cmdTemplate.UseVisualStyleBackColor = True
        Me.cmdTemplate.Visible = False
        '
        'cmdExport
        '
        Me.cmdExport.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdExport.Location = New System.Drawing.Point(29, 31)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.Size = New System.Drawing.Size(75, 23)
        Me.cmdExport.TabIndex = 41
        Me.cmdExport.Text = "Export"
        Me.ToolTip1.SetToolTip(Me.cmdExport, "Export sheets for value updating in this project")
        Me.cmdExport.UseVisualStyleBackColor = True
        '
        'cmdImport
        '
        Me.cmdImport.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdImport.Location = New System.Drawing.Point(268, 31)
        Me.cmdImport.Name = "cmdImport"
        Me.cmdImport.Size = New System.Drawing.Size(75, 23)
        Me.cmdImport.TabIndex = 42
        Me.cmdImport.Text = "Import"
        Me.ToolTip1.SetToolTip(Me.cmdImport, "Update sheet parameter values for previously exported sheet parameters")
        Me.cmdImport.UseVisualStyleBackColor = True
        '
        'cbWriteOnly
        '
        Me.cbWriteOnly.AutoSize = True
        Me.cbWriteOnly.Location = New System.Drawing.Point(12, 70)
        Me.cbWriteOnly.Name = "cbWriteOnly"
        Me.cbWriteOnly.Size = New System.Drawing.Size(124, 17)
        Me.cbWriteOnly.TabIndex = 43
        Me.cbWriteOnly.Text = "Writable Values Only"
        Me.ToolTip1.SetToolTip(Me.cbWriteOnly, "Only export values that can be reimported")
        Me.cbWriteOnly.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cmdExportCreate)
        Me.GroupBox2.Controls.Add(Me.cmdTemplate)
        Me.GroupBox2.Controls.Add(Me.cmdCreate)
        Me.GroupBox2.Location = New System.Drawing.Point(20, 74)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(360, 71)
        Me.GroupBox2.TabIndex = 44
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Create / Transfer Sheets to another Project"
        Me.ToolTip1.SetToolTip(Me.GroupBox2, "Create rooms and sheets from scratch")
        '
        'cmdExportCreate
        '
        Me.cmdExportCreate.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdExportCreate.Location = New System.Drawing.Point(29, 29)
        Me.cmdExportCreate.Name = "cmdExportCreate"
        Me.cmdExportCreate.Size = New System.Drawing.Size(131, 23)
        Me.cmdExportCreate.TabIndex = 44
        Me.cmdExportCreate.Text = "Export for Creation"
        Me.ToolTip1.SetToolTip(Me.cmdExportCreate, "Export current sheets for creation in another project")
        Me.cmdExportCreate.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbRevComm)
        Me.GroupBox1.Controls.Add(Me.cbWriteOnly)
        Me.GroupBox1.Controls.Add(Me.cmdExport)
        Me.GroupBox1.Controls.Add(Me.cmdImport)
        Me.GroupBox1.Location = New System.Drawing.Point(20, 148)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(360, 98)
        Me.GroupBox1.TabIndex = 43
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Export / Import Sheets within Project"
        '
        'cbRevComm
        '
        Me.cbRevComm.AutoSize = True
        Me.cbRevComm.Location = New System.Drawing.Point(129, 35)
        Me.cbRevComm.Name = "cbRevComm"
        Me.cbRevComm.Size = New System.Drawing.Size(119, 17)
        Me.cbRevComm.TabIndex = 44
        Me.cbRevComm.Text = "Revision Comments"
        Me.ToolTip1.SetToolTip(Me.cbRevComm, "Include Revision comments" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Only for Export")
        Me.cbRevComm.UseVisualStyleBackColor = True
        '
        'AddSheetsForm
        '
        Me.AcceptButton = Me.cmdCreate
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(392, 290)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbFile)
        Me.Controls.Add(Me.cmdDir)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "IMPORT EXPORT SHEETS")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddSheetsForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "ZentaDex - Import /Export - Sheets"
        Me.CMSProjectFolder.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbFile As System.Windows.Forms.TextBox
    Friend WithEvents cmdDir As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdCreate As System.Windows.Forms.Button
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents cmdTemplate As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cmdExport As System.Windows.Forms.Button
    Friend WithEvents cmdImport As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cbWriteOnly As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdExportCreate As System.Windows.Forms.Button
    Friend WithEvents CMSProjectFolder As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents UseProjectFolderToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UseCentralPathToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UseProjectFolderExportsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UseCentralPathExportsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbRevComm As System.Windows.Forms.CheckBox
End Class
