<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddWorksetsForm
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
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.cmdWorksetExport = New System.Windows.Forms.Button()
        Me.cmdWorksetImport = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.CMSProjectFolder.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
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
        Me.cmdCancel.Location = New System.Drawing.Point(293, 155)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 35
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel")
        Me.cmdCancel.UseVisualStyleBackColor = True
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
        'cmdWorksetExport
        '
        Me.cmdWorksetExport.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdWorksetExport.Location = New System.Drawing.Point(29, 32)
        Me.cmdWorksetExport.Name = "cmdWorksetExport"
        Me.cmdWorksetExport.Size = New System.Drawing.Size(75, 23)
        Me.cmdWorksetExport.TabIndex = 45
        Me.cmdWorksetExport.Text = "Export"
        Me.ToolTip1.SetToolTip(Me.cmdWorksetExport, "Export worksets")
        Me.cmdWorksetExport.UseVisualStyleBackColor = True
        '
        'cmdWorksetImport
        '
        Me.cmdWorksetImport.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdWorksetImport.Location = New System.Drawing.Point(268, 32)
        Me.cmdWorksetImport.Name = "cmdWorksetImport"
        Me.cmdWorksetImport.Size = New System.Drawing.Size(75, 23)
        Me.cmdWorksetImport.TabIndex = 46
        Me.cmdWorksetImport.Text = "Import"
        Me.ToolTip1.SetToolTip(Me.cmdWorksetImport, "Import worksets ")
        Me.cmdWorksetImport.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cmdWorksetExport)
        Me.GroupBox3.Controls.Add(Me.cmdWorksetImport)
        Me.GroupBox3.Location = New System.Drawing.Point(25, 74)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(360, 75)
        Me.GroupBox3.TabIndex = 47
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Worksets"
        '
        'AddWorksetsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(392, 193)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbFile)
        Me.Controls.Add(Me.cmdDir)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "IMPORT / EXPORT WORKSETS")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddWorksetsForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "ZentaDex - Import /Export - Worksets"
        Me.CMSProjectFolder.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbFile As System.Windows.Forms.TextBox
    Friend WithEvents cmdDir As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cmdWorksetExport As System.Windows.Forms.Button
    Friend WithEvents cmdWorksetImport As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents CMSProjectFolder As ContextMenuStrip
    Friend WithEvents UseProjectFolderToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UseCentralPathToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UseProjectFolderExportsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UseCentralPathExportsToolStripMenuItem As ToolStripMenuItem
End Class
