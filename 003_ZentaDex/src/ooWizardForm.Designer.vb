<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ooWizardForm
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
        Me.tbExportFolder = New System.Windows.Forms.TextBox()
        Me.lblExportFolder = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lbProcess = New System.Windows.Forms.ComboBox()
        Me.grpExport = New System.Windows.Forms.GroupBox()
        Me.tbNameTemplate = New System.Windows.Forms.TextBox()
        Me.lblPrintSetup = New System.Windows.Forms.Label()
        Me.lbPrintSetup = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lbSheetSet = New System.Windows.Forms.ComboBox()
        Me.lbExportConfig = New System.Windows.Forms.ComboBox()
        Me.lbExportType = New System.Windows.Forms.ComboBox()
        Me.cmdExportDir = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbDirDated = New System.Windows.Forms.CheckBox()
        Me.cmdCreate = New System.Windows.Forms.Button()
        Me.cbAddVersion = New System.Windows.Forms.CheckBox()
        Me.cbAudit = New System.Windows.Forms.CheckBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lbDelViews = New System.Windows.Forms.ComboBox()
        Me.cbDeleteTblocks = New System.Windows.Forms.CheckBox()
        Me.cbPurge = New System.Windows.Forms.CheckBox()
        Me.lblDelViews = New System.Windows.Forms.Label()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.grpExport.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(31, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(23, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "File"
        '
        'tbFile
        '
        Me.tbFile.Location = New System.Drawing.Point(106, 23)
        Me.tbFile.Name = "tbFile"
        Me.tbFile.ReadOnly = True
        Me.tbFile.Size = New System.Drawing.Size(236, 20)
        Me.tbFile.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.tbFile, "The wizard works on the currently open file")
        '
        'tbExportFolder
        '
        Me.tbExportFolder.Location = New System.Drawing.Point(106, 87)
        Me.tbExportFolder.Name = "tbExportFolder"
        Me.tbExportFolder.Size = New System.Drawing.Size(236, 20)
        Me.tbExportFolder.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.tbExportFolder, "The output folder")
        '
        'lblExportFolder
        '
        Me.lblExportFolder.AutoSize = True
        Me.lblExportFolder.Location = New System.Drawing.Point(31, 90)
        Me.lblExportFolder.Name = "lblExportFolder"
        Me.lblExportFolder.Size = New System.Drawing.Size(69, 13)
        Me.lblExportFolder.TabIndex = 2
        Me.lblExportFolder.Text = "Export Folder"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(34, 55)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(45, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Process"
        '
        'lbProcess
        '
        Me.lbProcess.FormattingEnabled = True
        Me.lbProcess.Items.AddRange(New Object() {"Backup", "Compact", "Export", "Update"})
        Me.lbProcess.Location = New System.Drawing.Point(106, 51)
        Me.lbProcess.Name = "lbProcess"
        Me.lbProcess.Size = New System.Drawing.Size(236, 21)
        Me.lbProcess.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.lbProcess, "Out of Hours process")
        '
        'grpExport
        '
        Me.grpExport.Controls.Add(Me.tbNameTemplate)
        Me.grpExport.Controls.Add(Me.lblPrintSetup)
        Me.grpExport.Controls.Add(Me.lbPrintSetup)
        Me.grpExport.Controls.Add(Me.Label7)
        Me.grpExport.Controls.Add(Me.Label6)
        Me.grpExport.Controls.Add(Me.Label5)
        Me.grpExport.Controls.Add(Me.Label4)
        Me.grpExport.Controls.Add(Me.lbSheetSet)
        Me.grpExport.Controls.Add(Me.lbExportConfig)
        Me.grpExport.Controls.Add(Me.lbExportType)
        Me.grpExport.Location = New System.Drawing.Point(23, 161)
        Me.grpExport.Name = "grpExport"
        Me.grpExport.Size = New System.Drawing.Size(330, 192)
        Me.grpExport.TabIndex = 6
        Me.grpExport.TabStop = False
        Me.grpExport.Text = "Export"
        '
        'tbNameTemplate
        '
        Me.tbNameTemplate.Location = New System.Drawing.Point(123, 158)
        Me.tbNameTemplate.Name = "tbNameTemplate"
        Me.tbNameTemplate.Size = New System.Drawing.Size(190, 20)
        Me.tbNameTemplate.TabIndex = 16
        Me.tbNameTemplate.Text = "<Name>"
        Me.ToolTip1.SetToolTip(Me.tbNameTemplate, "Name template to be used. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Double click to start parameter picker.")
        '
        'lblPrintSetup
        '
        Me.lblPrintSetup.AutoSize = True
        Me.lblPrintSetup.Location = New System.Drawing.Point(11, 77)
        Me.lblPrintSetup.Name = "lblPrintSetup"
        Me.lblPrintSetup.Size = New System.Drawing.Size(59, 13)
        Me.lblPrintSetup.TabIndex = 15
        Me.lblPrintSetup.Text = "Print Setup"
        '
        'lbPrintSetup
        '
        Me.lbPrintSetup.FormattingEnabled = True
        Me.lbPrintSetup.Location = New System.Drawing.Point(123, 74)
        Me.lbPrintSetup.Name = "lbPrintSetup"
        Me.lbPrintSetup.Size = New System.Drawing.Size(190, 21)
        Me.lbPrintSetup.TabIndex = 14
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(11, 158)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(82, 13)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "Name Template"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(11, 121)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(54, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Sheet Set"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(11, 49)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(69, 13)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Configuration"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(11, 22)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(31, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Type"
        '
        'lbSheetSet
        '
        Me.lbSheetSet.FormattingEnabled = True
        Me.lbSheetSet.Items.AddRange(New Object() {"DWG", "DWF", "DXF", "PDF", "NWC", "IFC", "FBX", "SAT", "GBXML"})
        Me.lbSheetSet.Location = New System.Drawing.Point(123, 121)
        Me.lbSheetSet.Name = "lbSheetSet"
        Me.lbSheetSet.Size = New System.Drawing.Size(190, 21)
        Me.lbSheetSet.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.lbSheetSet, "The sheet set to be exported")
        '
        'lbExportConfig
        '
        Me.lbExportConfig.FormattingEnabled = True
        Me.lbExportConfig.Location = New System.Drawing.Point(123, 46)
        Me.lbExportConfig.Name = "lbExportConfig"
        Me.lbExportConfig.Size = New System.Drawing.Size(190, 21)
        Me.lbExportConfig.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.lbExportConfig, "The Export configuration")
        '
        'lbExportType
        '
        Me.lbExportType.FormattingEnabled = True
        Me.lbExportType.Items.AddRange(New Object() {"DWG", "DWF", "DXF", "PDF", "NWC", "IFC", "FBX", "SAT", "GBXML", "IMG"})
        Me.lbExportType.Location = New System.Drawing.Point(123, 19)
        Me.lbExportType.Name = "lbExportType"
        Me.lbExportType.Size = New System.Drawing.Size(190, 21)
        Me.lbExportType.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.lbExportType, "The export type")
        '
        'cmdExportDir
        '
        Me.cmdExportDir.Location = New System.Drawing.Point(349, 87)
        Me.cmdExportDir.Name = "cmdExportDir"
        Me.cmdExportDir.Size = New System.Drawing.Size(31, 23)
        Me.cmdExportDir.TabIndex = 7
        Me.cmdExportDir.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmdExportDir, "Select output folder")
        Me.cmdExportDir.UseVisualStyleBackColor = True
        '
        'cbDirDated
        '
        Me.cbDirDated.AutoSize = True
        Me.cbDirDated.Location = New System.Drawing.Point(394, 81)
        Me.cbDirDated.Name = "cbDirDated"
        Me.cbDirDated.Size = New System.Drawing.Size(81, 17)
        Me.cbDirDated.TabIndex = 8
        Me.cbDirDated.Text = "Date Folder"
        Me.ToolTip1.SetToolTip(Me.cbDirDated, "Add the date to the export folder name")
        Me.cbDirDated.UseVisualStyleBackColor = True
        '
        'cmdCreate
        '
        Me.cmdCreate.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdCreate.Location = New System.Drawing.Point(362, 319)
        Me.cmdCreate.Name = "cmdCreate"
        Me.cmdCreate.Size = New System.Drawing.Size(133, 23)
        Me.cmdCreate.TabIndex = 10
        Me.cmdCreate.Text = "Create Script"
        Me.ToolTip1.SetToolTip(Me.cmdCreate, "Create the script and append it to the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Out of Hours script")
        Me.cmdCreate.UseVisualStyleBackColor = True
        '
        'cbAddVersion
        '
        Me.cbAddVersion.AutoSize = True
        Me.cbAddVersion.Location = New System.Drawing.Point(394, 104)
        Me.cbAddVersion.Name = "cbAddVersion"
        Me.cbAddVersion.Size = New System.Drawing.Size(83, 17)
        Me.cbAddVersion.TabIndex = 11
        Me.cbAddVersion.Text = "Add Version"
        Me.ToolTip1.SetToolTip(Me.cbAddVersion, "Add the Revit version to the file names" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "when  backing up project files.")
        Me.cbAddVersion.UseVisualStyleBackColor = True
        '
        'cbAudit
        '
        Me.cbAudit.AutoSize = True
        Me.cbAudit.Location = New System.Drawing.Point(394, 25)
        Me.cbAudit.Name = "cbAudit"
        Me.cbAudit.Size = New System.Drawing.Size(69, 17)
        Me.cbAudit.TabIndex = 9
        Me.cbAudit.Text = "Audit File"
        Me.ToolTip1.SetToolTip(Me.cbAudit, "When opening the file use the ""Audit"" option")
        Me.cbAudit.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(362, 282)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(133, 23)
        Me.cmdCancel.TabIndex = 12
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lbDelViews
        '
        Me.lbDelViews.FormattingEnabled = True
        Me.lbDelViews.Items.AddRange(New Object() {"None", "All", "Sheets", "Unplaced"})
        Me.lbDelViews.Location = New System.Drawing.Point(106, 124)
        Me.lbDelViews.Name = "lbDelViews"
        Me.lbDelViews.Size = New System.Drawing.Size(236, 21)
        Me.lbDelViews.TabIndex = 18
        Me.ToolTip1.SetToolTip(Me.lbDelViews, "Allows you to delete project views when backing" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "up a project file. Useful when transferring files to" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "other project members.")
        '
        'cbDeleteTblocks
        '
        Me.cbDeleteTblocks.AutoSize = True
        Me.cbDeleteTblocks.Location = New System.Drawing.Point(394, 127)
        Me.cbDeleteTblocks.Name = "cbDeleteTblocks"
        Me.cbDeleteTblocks.Size = New System.Drawing.Size(99, 17)
        Me.cbDeleteTblocks.TabIndex = 19
        Me.cbDeleteTblocks.Text = "Delete TBlocks"
        Me.ToolTip1.SetToolTip(Me.cbDeleteTblocks, "Delete title block families from the project")
        Me.cbDeleteTblocks.UseVisualStyleBackColor = True
        '
        'cbPurge
        '
        Me.cbPurge.AutoSize = True
        Me.cbPurge.Location = New System.Drawing.Point(394, 48)
        Me.cbPurge.Name = "cbPurge"
        Me.cbPurge.Size = New System.Drawing.Size(73, 17)
        Me.cbPurge.TabIndex = 20
        Me.cbPurge.Text = "Purge File"
        Me.ToolTip1.SetToolTip(Me.cbPurge, "Do multiple purges once file is open")
        Me.cbPurge.UseVisualStyleBackColor = True
        '
        'lblDelViews
        '
        Me.lblDelViews.AutoSize = True
        Me.lblDelViews.Location = New System.Drawing.Point(31, 127)
        Me.lblDelViews.Name = "lblDelViews"
        Me.lblDelViews.Size = New System.Drawing.Size(69, 13)
        Me.lblDelViews.TabIndex = 17
        Me.lblDelViews.Text = "Delete Views"
        '
        'ooWizardForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(503, 365)
        Me.Controls.Add(Me.cbPurge)
        Me.Controls.Add(Me.cbDeleteTblocks)
        Me.Controls.Add(Me.lbDelViews)
        Me.Controls.Add(Me.lblDelViews)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cbAddVersion)
        Me.Controls.Add(Me.cmdCreate)
        Me.Controls.Add(Me.cbAudit)
        Me.Controls.Add(Me.cbDirDated)
        Me.Controls.Add(Me.cmdExportDir)
        Me.Controls.Add(Me.grpExport)
        Me.Controls.Add(Me.lbProcess)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.tbExportFolder)
        Me.Controls.Add(Me.lblExportFolder)
        Me.Controls.Add(Me.tbFile)
        Me.Controls.Add(Me.Label1)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "Wizard")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ooWizardForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Out of Hours Wizard"
        Me.grpExport.ResumeLayout(False)
        Me.grpExport.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents tbFile As TextBox
    Friend WithEvents tbExportFolder As TextBox
    Friend WithEvents lblExportFolder As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents lbProcess As ComboBox
    Friend WithEvents grpExport As GroupBox
    Friend WithEvents lbExportType As ComboBox
    Friend WithEvents lbExportConfig As ComboBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents lblPrintSetup As Label
    Friend WithEvents lbPrintSetup As ComboBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents lbSheetSet As ComboBox
    Friend WithEvents cmdExportDir As Button
    Friend WithEvents cbDirDated As CheckBox
    Friend WithEvents cbAudit As CheckBox
    Friend WithEvents cmdCreate As Button
    Friend WithEvents cbAddVersion As CheckBox
    Friend WithEvents tbNameTemplate As TextBox
    Friend WithEvents cmdCancel As Button
    Friend WithEvents lblDelViews As Label
    Friend WithEvents lbDelViews As ComboBox
    Friend WithEvents cbDeleteTblocks As CheckBox
    Friend WithEvents cbPurge As CheckBox
    Friend WithEvents HelpProvider1 As HelpProvider
End Class
