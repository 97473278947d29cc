<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImpExpMatWallLineForm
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
        Me.cmdDir = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdAddUpd = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.cmdExport = New System.Windows.Forms.Button()
        Me.cbAdd = New System.Windows.Forms.CheckBox()
        Me.cbDelete = New System.Windows.Forms.CheckBox()
        Me.cbUpd = New System.Windows.Forms.CheckBox()
        Me.cbBasic = New System.Windows.Forms.CheckBox()
        Me.cbCwall = New System.Windows.Forms.CheckBox()
        Me.cbStack = New System.Windows.Forms.CheckBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.grpWalls = New System.Windows.Forms.GroupBox()
        Me.CMSProjectFolder = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.UseProjectFolderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UseCentralPathToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UseProjectFolderExportsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UseCentralPathExportsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.grpWalls.SuspendLayout()
        Me.CMSProjectFolder.SuspendLayout()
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
        Me.tbFile.Size = New System.Drawing.Size(257, 20)
        Me.tbFile.TabIndex = 33
        Me.tbFile.Text = "c:\program files\zentadex\temp\importmaterials.xlsx"
        Me.ToolTip1.SetToolTip(Me.tbFile, "File that contains import data")
        '
        'cmdDir
        '
        Me.cmdDir.ContextMenuStrip = Me.CMSProjectFolder
        Me.cmdDir.Location = New System.Drawing.Point(288, 45)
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
        Me.cmdCancel.Location = New System.Drawing.Point(288, 104)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 35
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdAddUpd
        '
        Me.cmdAddUpd.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdAddUpd.Location = New System.Drawing.Point(288, 133)
        Me.cmdAddUpd.Name = "cmdAddUpd"
        Me.cmdAddUpd.Size = New System.Drawing.Size(75, 23)
        Me.cmdAddUpd.TabIndex = 36
        Me.cmdAddUpd.Text = "Process"
        Me.ToolTip1.SetToolTip(Me.cmdAddUpd, "Import Materials from an Excel file")
        Me.cmdAddUpd.UseVisualStyleBackColor = True
        '
        'cmdEdit
        '
        Me.cmdEdit.Location = New System.Drawing.Point(311, 44)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(54, 23)
        Me.cmdEdit.TabIndex = 37
        Me.cmdEdit.Text = "Edit"
        Me.ToolTip1.SetToolTip(Me.cmdEdit, "Edit import file in excel")
        Me.cmdEdit.UseVisualStyleBackColor = True
        '
        'cmdExport
        '
        Me.cmdExport.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdExport.Location = New System.Drawing.Point(290, 15)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.Size = New System.Drawing.Size(75, 23)
        Me.cmdExport.TabIndex = 39
        Me.cmdExport.Text = "Export"
        Me.ToolTip1.SetToolTip(Me.cmdExport, "Export materials to an excel file")
        Me.cmdExport.UseVisualStyleBackColor = True
        '
        'cbAdd
        '
        Me.cbAdd.AutoSize = True
        Me.cbAdd.Location = New System.Drawing.Point(25, 91)
        Me.cbAdd.Name = "cbAdd"
        Me.cbAdd.Size = New System.Drawing.Size(96, 17)
        Me.cbAdd.TabIndex = 40
        Me.cbAdd.Text = "Add new Items"
        Me.ToolTip1.SetToolTip(Me.cbAdd, "Add new materials")
        Me.cbAdd.UseVisualStyleBackColor = True
        '
        'cbDelete
        '
        Me.cbDelete.AutoSize = True
        Me.cbDelete.Location = New System.Drawing.Point(25, 125)
        Me.cbDelete.Name = "cbDelete"
        Me.cbDelete.Size = New System.Drawing.Size(120, 17)
        Me.cbDelete.TabIndex = 41
        Me.cbDelete.Text = "Delete tagged items"
        Me.ToolTip1.SetToolTip(Me.cbDelete, "Delete materials prefixed with ""Delete""")
        Me.cbDelete.UseVisualStyleBackColor = True
        '
        'cbUpd
        '
        Me.cbUpd.AutoSize = True
        Me.cbUpd.Location = New System.Drawing.Point(25, 159)
        Me.cbUpd.Name = "cbUpd"
        Me.cbUpd.Size = New System.Drawing.Size(126, 17)
        Me.cbUpd.TabIndex = 42
        Me.cbUpd.Text = "Update existing items"
        Me.ToolTip1.SetToolTip(Me.cbUpd, "Update values of existing materials")
        Me.cbUpd.UseVisualStyleBackColor = True
        '
        'cbBasic
        '
        Me.cbBasic.AutoSize = True
        Me.cbBasic.Location = New System.Drawing.Point(16, 17)
        Me.cbBasic.Name = "cbBasic"
        Me.cbBasic.Size = New System.Drawing.Size(52, 17)
        Me.cbBasic.TabIndex = 0
        Me.cbBasic.Text = "Basic"
        Me.ToolTip1.SetToolTip(Me.cbBasic, "Include basic walls in export")
        Me.cbBasic.UseVisualStyleBackColor = True
        '
        'cbCwall
        '
        Me.cbCwall.AutoSize = True
        Me.cbCwall.Location = New System.Drawing.Point(16, 51)
        Me.cbCwall.Name = "cbCwall"
        Me.cbCwall.Size = New System.Drawing.Size(88, 17)
        Me.cbCwall.TabIndex = 1
        Me.cbCwall.Text = "Curtain Walls"
        Me.ToolTip1.SetToolTip(Me.cbCwall, "Include Curtain walls in export")
        Me.cbCwall.UseVisualStyleBackColor = True
        '
        'cbStack
        '
        Me.cbStack.AutoSize = True
        Me.cbStack.Location = New System.Drawing.Point(16, 85)
        Me.cbStack.Name = "cbStack"
        Me.cbStack.Size = New System.Drawing.Size(95, 17)
        Me.cbStack.TabIndex = 2
        Me.cbStack.Text = "Stacked Walls"
        Me.ToolTip1.SetToolTip(Me.cbStack, "Include stacked walls in export")
        Me.cbStack.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'grpWalls
        '
        Me.grpWalls.Controls.Add(Me.cbStack)
        Me.grpWalls.Controls.Add(Me.cbCwall)
        Me.grpWalls.Controls.Add(Me.cbBasic)
        Me.grpWalls.Location = New System.Drawing.Point(157, 74)
        Me.grpWalls.Name = "grpWalls"
        Me.grpWalls.Size = New System.Drawing.Size(125, 111)
        Me.grpWalls.TabIndex = 43
        Me.grpWalls.TabStop = False
        Me.grpWalls.Text = "Wall Type Export"
        Me.grpWalls.Visible = False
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
        'ImpExpMatWallLineForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(392, 197)
        Me.Controls.Add(Me.grpWalls)
        Me.Controls.Add(Me.cbUpd)
        Me.Controls.Add(Me.cbDelete)
        Me.Controls.Add(Me.cbAdd)
        Me.Controls.Add(Me.cmdExport)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.cmdAddUpd)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbFile)
        Me.Controls.Add(Me.cmdDir)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "Materials Import / Export")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ImpExpMatWallLineForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Add / Update / Export Materials"
        Me.grpWalls.ResumeLayout(False)
        Me.grpWalls.PerformLayout()
        Me.CMSProjectFolder.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbFile As System.Windows.Forms.TextBox
    Friend WithEvents cmdDir As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdAddUpd As System.Windows.Forms.Button
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents cmdExport As System.Windows.Forms.Button
    Friend WithEvents cbAdd As CheckBox
    Friend WithEvents cbDelete As CheckBox
    Friend WithEvents cbUpd As CheckBox
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents grpWalls As GroupBox
    Friend WithEvents cbStack As CheckBox
    Friend WithEvents cbCwall As CheckBox
    Friend WithEvents cbBasic As CheckBox
    Friend WithEvents CMSProjectFolder As ContextMenuStrip
    Friend WithEvents UseProjectFolderToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UseCentralPathToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UseProjectFolderExportsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UseCentralPathExportsToolStripMenuItem As ToolStripMenuItem
End Class
