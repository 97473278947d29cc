<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddRoomsForm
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
        components = New ComponentModel.Container
        Label1 = New Label
        tbFile = New TextBox
        cmdDir = New Button
        cmdCancel = New Button
        cmdCreate = New Button
        ToolTip1 = New ToolTip(components)
        cmdEdit = New Button
        cmdTemplate = New Button
        cmdExport = New Button
        cmdImport = New Button
        cbWriteOnly = New CheckBox
        GroupBox2 = New GroupBox
        HelpProvider1 = New HelpProvider
        GroupBox1 = New GroupBox
        CMSProjectFolder = New ContextMenuStrip(components)
        UseProjectFolderToolStripMenuItem = New ToolStripMenuItem
        UseCentralPathToolStripMenuItem = New ToolStripMenuItem
        UseProjectFolderExportsToolStripMenuItem = New ToolStripMenuItem
        UseCentralPathExportsToolStripMenuItem = New ToolStripMenuItem
        GroupBox2.SuspendLayout()
        GroupBox1.SuspendLayout()
        CMSProjectFolder.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Label1.AutoSize = True
        Label1.Location = New Point(22, 21)
        Label1.Name = "Label1"
        Label1.Size = New Size(52, 13)
        Label1.TabIndex = 34
        Label1.Text = "Excel File"
        '
        'tbFile
        '
        tbFile.ContextMenuStrip = CMSProjectFolder
        tbFile.Location = New Point(25, 47)
        tbFile.Name = "tbFile"
        tbFile.Size = New Size(248, 20)
        tbFile.TabIndex = 33
        ToolTip1.SetToolTip(tbFile, "File that contains import /export data")
        '
        'cmdDir
        '
        cmdDir.ContextMenuStrip = CMSProjectFolder
        cmdDir.Location = New Point(279, 45)
        cmdDir.Name = "cmdDir"
        cmdDir.Size = New Size(25, 23)
        cmdDir.TabIndex = 32
        cmdDir.Text = "...."
        ToolTip1.SetToolTip(cmdDir, "Browse for import file")
        cmdDir.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        cmdCancel.DialogResult = DialogResult.Cancel
        cmdCancel.Location = New Point(288, 274)
        cmdCancel.Name = "cmdCancel"
        cmdCancel.Size = New Size(75, 23)
        cmdCancel.TabIndex = 35
        cmdCancel.Text = "Cancel"
        ToolTip1.SetToolTip(cmdCancel, "Cancel")
        cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdCreate
        '
        cmdCreate.DialogResult = DialogResult.OK
        cmdCreate.Location = New Point(268, 29)
        cmdCreate.Name = "cmdCreate"
        cmdCreate.Size = New Size(75, 23)
        cmdCreate.TabIndex = 36
        cmdCreate.Text = "Create"
        ToolTip1.SetToolTip(cmdCreate, "Create new rooms from Excel file")
        cmdCreate.UseVisualStyleBackColor = True
        '
        'cmdEdit
        '
        cmdEdit.Location = New Point(309, 45)
        cmdEdit.Name = "cmdEdit"
        cmdEdit.Size = New Size(54, 23)
        cmdEdit.TabIndex = 37
        cmdEdit.Text = "Edit"
        ToolTip1.SetToolTip(cmdEdit, "Edit import file in excel")
        cmdEdit.UseVisualStyleBackColor = True
        '
        'cmdTemplate
        '
        cmdTemplate.DialogResult = DialogResult.OK
        cmdTemplate.Location = New Point(29, 29)
        cmdTemplate.Name = "cmdTemplate"
        cmdTemplate.Size = New Size(137, 23)
        cmdTemplate.TabIndex = 40
        cmdTemplate.Text = "Export for Creation"
        ToolTip1.SetToolTip(cmdTemplate, "Export all the rooms in this file for creation in another project rooms in this " &
        "project")
        cmdTemplate.UseVisualStyleBackColor = True
        '
        'cmdExport
        '
        cmdExport.DialogResult = DialogResult.OK
        cmdExport.Location = New Point(29, 31)
        cmdExport.Name = "cmdExport"
        cmdExport.Size = New Size(75, 23)
        cmdExport.TabIndex = 41
        cmdExport.Text = "Export"
        ToolTip1.SetToolTip(cmdExport, "Export existing rooms")
        cmdExport.UseVisualStyleBackColor = True
        '
        'cmdImport
        '
        cmdImport.DialogResult = DialogResult.OK
        cmdImport.Location = New Point(268, 31)
        cmdImport.Name = "cmdImport"
        cmdImport.Size = New Size(75, 23)
        cmdImport.TabIndex = 42
        cmdImport.Text = "Import"
        ToolTip1.SetToolTip(cmdImport, "Import new values for Rooms")
        cmdImport.UseVisualStyleBackColor = True
        '
        'cbWriteOnly
        '
        cbWriteOnly.AutoSize = True
        cbWriteOnly.Location = New Point(12, 70)
        cbWriteOnly.Name = "cbWriteOnly"
        cbWriteOnly.Size = New Size(124, 17)
        cbWriteOnly.TabIndex = 43
        cbWriteOnly.Text = "Writable Values Only"
        ToolTip1.SetToolTip(cbWriteOnly, "Only export values that can be reimported")
        cbWriteOnly.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        GroupBox2.Controls.Add(cmdTemplate)
        GroupBox2.Controls.Add(cmdCreate)
        GroupBox2.Location = New Point(20, 85)
        GroupBox2.Name = "GroupBox2"
        GroupBox2.Size = New Size(360, 71)
        GroupBox2.TabIndex = 44
        GroupBox2.TabStop = False
        GroupBox2.Text = "Create Rooms"
        ToolTip1.SetToolTip(GroupBox2, "Create rooms from scratch")
        '
        'HelpProvider1
        '
        HelpProvider1.HelpNamespace = ""
        '
        'GroupBox1
        '
        GroupBox1.Controls.Add(cbWriteOnly)
        GroupBox1.Controls.Add(cmdExport)
        GroupBox1.Controls.Add(cmdImport)
        GroupBox1.Location = New Point(20, 159)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Size(360, 98)
        GroupBox1.TabIndex = 43
        GroupBox1.TabStop = False
        GroupBox1.Text = "Export / Import Existing Rooms"
        '
        'CMSProjectFolder
        '
        CMSProjectFolder.Items.AddRange(New ToolStripItem() {UseProjectFolderToolStripMenuItem, UseCentralPathToolStripMenuItem, UseProjectFolderExportsToolStripMenuItem, UseCentralPathExportsToolStripMenuItem})
        CMSProjectFolder.Name = "CMSProjectFolder"
        CMSProjectFolder.Size = New Size(213, 92)
        '
        'UseProjectFolderToolStripMenuItem
        '
        UseProjectFolderToolStripMenuItem.Name = "UseProjectFolderToolStripMenuItem"
        UseProjectFolderToolStripMenuItem.Size = New Size(212, 22)
        UseProjectFolderToolStripMenuItem.Text = "Use Project folder"
        UseProjectFolderToolStripMenuItem.ToolTipText = "The project or local file folder"
        '
        'UseCentralPathToolStripMenuItem
        '
        UseCentralPathToolStripMenuItem.Name = "UseCentralPathToolStripMenuItem"
        UseCentralPathToolStripMenuItem.Size = New Size(212, 22)
        UseCentralPathToolStripMenuItem.Text = "Use Central Path"
        UseCentralPathToolStripMenuItem.ToolTipText = "Use the central file folder"
        '
        'UseProjectFolderExportsToolStripMenuItem
        '
        UseProjectFolderExportsToolStripMenuItem.Name = "UseProjectFolderExportsToolStripMenuItem"
        UseProjectFolderExportsToolStripMenuItem.Size = New Size(212, 22)
        UseProjectFolderExportsToolStripMenuItem.Text = "Use Project Folder\Exports"
        '
        'UseCentralPathExportsToolStripMenuItem
        '
        UseCentralPathExportsToolStripMenuItem.Name = "UseCentralPathExportsToolStripMenuItem"
        UseCentralPathExportsToolStripMenuItem.Size = New Size(212, 22)
        UseCentralPathExportsToolStripMenuItem.Text = "Use Central Path\Exports"
        '
        'AddRoomsForm
        '
        AcceptButton = cmdCreate
        AutoScaleDimensions = New SizeF(6.0!, 13.0!)
        AutoScaleMode = AutoScaleMode.Font
        CancelButton = cmdCancel
        ClientSize = New Size(392, 311)
        Controls.Add(cmdCancel)
        Controls.Add(GroupBox2)
        Controls.Add(GroupBox1)
        Controls.Add(cmdEdit)
        Controls.Add(Label1)
        Controls.Add(tbFile)
        Controls.Add(cmdDir)
        FormBorderStyle = FormBorderStyle.FixedDialog
        HelpButton = True
        HelpProvider1.SetHelpKeyword(Me, "IMPORT EXPORT ROOMS")
        HelpProvider1.SetHelpNavigator(Me, HelpNavigator.KeywordIndex)
        MaximizeBox = False
        MinimizeBox = False
        Name = "AddRoomsForm"
        HelpProvider1.SetShowHelp(Me, True)
        Text = "ZentaDex - Import /Export - Rooms"
        GroupBox2.ResumeLayout(False)
        GroupBox1.ResumeLayout(False)
        GroupBox1.PerformLayout()
        CMSProjectFolder.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As Windows.Forms.Label
    Friend WithEvents tbFile As Windows.Forms.TextBox
    Friend WithEvents cmdDir As Windows.Forms.Button
    Friend WithEvents ToolTip1 As Windows.Forms.ToolTip
    Friend WithEvents cmdCancel As Windows.Forms.Button
    Friend WithEvents cmdCreate As Windows.Forms.Button
    Friend WithEvents cmdEdit As Windows.Forms.Button
    Friend WithEvents cmdTemplate As Windows.Forms.Button
    Friend WithEvents HelpProvider1 As Windows.Forms.HelpProvider
    Friend WithEvents cmdExport As Windows.Forms.Button
    Friend WithEvents cmdImport As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents cbWriteOnly As CheckBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents CMSProjectFolder As ContextMenuStrip
    Friend WithEvents UseProjectFolderToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UseCentralPathToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UseProjectFolderExportsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UseCentralPathExportsToolStripMenuItem As ToolStripMenuItem
End Class
