<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImportExportFormattedForm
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
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.cmdExportToExcel = New System.Windows.Forms.Button()
        Me.cmdImport = New System.Windows.Forms.Button()
        Me.cbWriteOnly = New System.Windows.Forms.CheckBox()
        Me.rbIns = New System.Windows.Forms.RadioButton()
        Me.cbNull = New System.Windows.Forms.CheckBox()
        Me.cmdInit = New System.Windows.Forms.Button()
        Me.rbType = New System.Windows.Forms.RadioButton()
        Me.cmdCreateTemplate = New System.Windows.Forms.Button()
        Me.comboCat = New System.Windows.Forms.CheckedListBox()
        Me.CMS = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.cbRoom = New System.Windows.Forms.CheckBox()
        Me.cbHostType = New System.Windows.Forms.CheckBox()
        Me.cbHost = New System.Windows.Forms.CheckBox()
        Me.cbType = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cbPickPar = New System.Windows.Forms.CheckBox()
        Me.cbPick = New System.Windows.Forms.CheckBox()
        Me.cbCommonPars = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.CMSProjectFolder = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.UseProjectFolderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UseCentralPathToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UseProjectFolderExportsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UseCentralPathExportsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CMS.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.CMSProjectFolder.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(102, 13)
        Me.Label1.TabIndex = 34
        Me.Label1.Text = "Formatted Excel File"
        Me.ToolTip1.SetToolTip(Me.Label1, "The specially formatted excel file")
        '
        'tbFile
        '
        Me.tbFile.ContextMenuStrip = Me.CMSProjectFolder
        Me.tbFile.Location = New System.Drawing.Point(11, 36)
        Me.tbFile.Name = "tbFile"
        Me.tbFile.Size = New System.Drawing.Size(371, 20)
        Me.tbFile.TabIndex = 33
        Me.ToolTip1.SetToolTip(Me.tbFile, "File that contains import /export data")
        '
        'cmdDir
        '
        Me.cmdDir.ContextMenuStrip = Me.CMSProjectFolder
        Me.cmdDir.Location = New System.Drawing.Point(388, 36)
        Me.cmdDir.Name = "cmdDir"
        Me.cmdDir.Size = New System.Drawing.Size(25, 23)
        Me.cmdDir.TabIndex = 32
        Me.cmdDir.Text = "...."
        Me.ToolTip1.SetToolTip(Me.cmdDir, "Browse for a formatted excel file")
        Me.cmdDir.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(418, 87)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(54, 22)
        Me.cmdCancel.TabIndex = 35
        Me.cmdCancel.Text = "Close"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdEdit
        '
        Me.cmdEdit.Location = New System.Drawing.Point(418, 36)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(54, 23)
        Me.cmdEdit.TabIndex = 37
        Me.cmdEdit.Text = "Edit"
        Me.ToolTip1.SetToolTip(Me.cmdEdit, "Open the formatted excel file")
        Me.cmdEdit.UseVisualStyleBackColor = True
        '
        'cmdExportToExcel
        '
        Me.cmdExportToExcel.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdExportToExcel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExportToExcel.Location = New System.Drawing.Point(150, 73)
        Me.cmdExportToExcel.Name = "cmdExportToExcel"
        Me.cmdExportToExcel.Size = New System.Drawing.Size(109, 34)
        Me.cmdExportToExcel.TabIndex = 41
        Me.cmdExportToExcel.Text = "Revit to Excel >>"
        Me.ToolTip1.SetToolTip(Me.cmdExportToExcel, "Update values in the formatted excel file")
        Me.cmdExportToExcel.UseVisualStyleBackColor = True
        '
        'cmdImport
        '
        Me.cmdImport.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdImport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdImport.Location = New System.Drawing.Point(12, 73)
        Me.cmdImport.Name = "cmdImport"
        Me.cmdImport.Size = New System.Drawing.Size(101, 34)
        Me.cmdImport.TabIndex = 42
        Me.cmdImport.Text = "Excel to Revit <<"
        Me.ToolTip1.SetToolTip(Me.cmdImport, "Update Revit model with values in Excel file")
        Me.cmdImport.UseVisualStyleBackColor = True
        '
        'cbWriteOnly
        '
        Me.cbWriteOnly.AutoSize = True
        Me.cbWriteOnly.Location = New System.Drawing.Point(280, 240)
        Me.cbWriteOnly.Name = "cbWriteOnly"
        Me.cbWriteOnly.Size = New System.Drawing.Size(145, 17)
        Me.cbWriteOnly.TabIndex = 43
        Me.cbWriteOnly.Text = "Writable Parameters Only"
        Me.ToolTip1.SetToolTip(Me.cbWriteOnly, "Export only values that can be reimported")
        Me.cbWriteOnly.UseVisualStyleBackColor = True
        '
        'rbIns
        '
        Me.rbIns.AutoSize = True
        Me.rbIns.Checked = True
        Me.rbIns.Location = New System.Drawing.Point(280, 42)
        Me.rbIns.Name = "rbIns"
        Me.rbIns.Size = New System.Drawing.Size(71, 17)
        Me.rbIns.TabIndex = 46
        Me.rbIns.TabStop = True
        Me.rbIns.Text = "Instances"
        Me.ToolTip1.SetToolTip(Me.rbIns, "Export Instance Item parameters to Excel")
        Me.rbIns.UseVisualStyleBackColor = True
        '
        'cbNull
        '
        Me.cbNull.AutoSize = True
        Me.cbNull.Checked = True
        Me.cbNull.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbNull.Location = New System.Drawing.Point(11, 113)
        Me.cbNull.Name = "cbNull"
        Me.cbNull.Size = New System.Drawing.Size(79, 17)
        Me.cbNull.TabIndex = 54
        Me.cbNull.Text = "Null Values"
        Me.ToolTip1.SetToolTip(Me.cbNull, "Apply null values to items")
        Me.cbNull.UseVisualStyleBackColor = True
        Me.cbNull.Visible = False
        '
        'cmdInit
        '
        Me.cmdInit.Location = New System.Drawing.Point(418, 12)
        Me.cmdInit.Name = "cmdInit"
        Me.cmdInit.Size = New System.Drawing.Size(54, 23)
        Me.cmdInit.TabIndex = 56
        Me.cmdInit.Text = "Init"
        Me.ToolTip1.SetToolTip(Me.cmdInit, "Delete the current excel file ready for new information")
        Me.cmdInit.UseVisualStyleBackColor = True
        '
        'rbType
        '
        Me.rbType.AutoSize = True
        Me.rbType.Location = New System.Drawing.Point(280, 66)
        Me.rbType.Name = "rbType"
        Me.rbType.Size = New System.Drawing.Size(54, 17)
        Me.rbType.TabIndex = 47
        Me.rbType.Text = "Types"
        Me.ToolTip1.SetToolTip(Me.rbType, "Export Type Item parameters to excel")
        Me.rbType.UseVisualStyleBackColor = True
        '
        'cmdCreateTemplate
        '
        Me.cmdCreateTemplate.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdCreateTemplate.Location = New System.Drawing.Point(280, 279)
        Me.cmdCreateTemplate.Name = "cmdCreateTemplate"
        Me.cmdCreateTemplate.Size = New System.Drawing.Size(164, 23)
        Me.cmdCreateTemplate.TabIndex = 51
        Me.cmdCreateTemplate.Text = "Create File"
        Me.ToolTip1.SetToolTip(Me.cmdCreateTemplate, "Create a template file based on selected categories.")
        Me.cmdCreateTemplate.UseVisualStyleBackColor = True
        '
        'comboCat
        '
        Me.comboCat.CheckOnClick = True
        Me.comboCat.ContextMenuStrip = Me.CMS
        Me.comboCat.FormattingEnabled = True
        Me.comboCat.Location = New System.Drawing.Point(18, 43)
        Me.comboCat.Name = "comboCat"
        Me.comboCat.Size = New System.Drawing.Size(230, 259)
        Me.comboCat.Sorted = True
        Me.comboCat.TabIndex = 52
        Me.ToolTip1.SetToolTip(Me.comboCat, "Select category to export")
        '
        'CMS
        '
        Me.CMS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddAll, Me.RemoveAll})
        Me.CMS.Name = "CMS"
        Me.CMS.Size = New System.Drawing.Size(135, 48)
        '
        'AddAll
        '
        Me.AddAll.Name = "AddAll"
        Me.AddAll.Size = New System.Drawing.Size(134, 22)
        Me.AddAll.Text = "Add All"
        '
        'RemoveAll
        '
        Me.RemoveAll.Name = "RemoveAll"
        Me.RemoveAll.Size = New System.Drawing.Size(134, 22)
        Me.RemoveAll.Text = "Remove All"
        '
        'cbRoom
        '
        Me.cbRoom.AutoSize = True
        Me.cbRoom.Location = New System.Drawing.Point(280, 163)
        Me.cbRoom.Name = "cbRoom"
        Me.cbRoom.Size = New System.Drawing.Size(75, 17)
        Me.cbRoom.TabIndex = 60
        Me.cbRoom.Text = "Room Info"
        Me.ToolTip1.SetToolTip(Me.cbRoom, "Export associated room information for items")
        Me.cbRoom.UseVisualStyleBackColor = True
        '
        'cbHostType
        '
        Me.cbHostType.AutoSize = True
        Me.cbHostType.Location = New System.Drawing.Point(280, 140)
        Me.cbHostType.Name = "cbHostType"
        Me.cbHostType.Size = New System.Drawing.Size(96, 17)
        Me.cbHostType.TabIndex = 59
        Me.cbHostType.Text = "Host Type Info"
        Me.ToolTip1.SetToolTip(Me.cbHostType, "Export associated host type information for hosted instance items")
        Me.cbHostType.UseVisualStyleBackColor = True
        '
        'cbHost
        '
        Me.cbHost.AutoSize = True
        Me.cbHost.Location = New System.Drawing.Point(280, 117)
        Me.cbHost.Name = "cbHost"
        Me.cbHost.Size = New System.Drawing.Size(69, 17)
        Me.cbHost.TabIndex = 58
        Me.cbHost.Text = "Host Info"
        Me.ToolTip1.SetToolTip(Me.cbHost, "Export associated host information for hosted Instance Items")
        Me.cbHost.UseVisualStyleBackColor = True
        '
        'cbType
        '
        Me.cbType.AutoSize = True
        Me.cbType.Location = New System.Drawing.Point(280, 94)
        Me.cbType.Name = "cbType"
        Me.cbType.Size = New System.Drawing.Size(71, 17)
        Me.cbType.TabIndex = 57
        Me.cbType.Text = "Type Info"
        Me.ToolTip1.SetToolTip(Me.cbType, "Export associated Type information for instance item")
        Me.cbType.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbPickPar)
        Me.GroupBox1.Controls.Add(Me.cbPick)
        Me.GroupBox1.Controls.Add(Me.cbCommonPars)
        Me.GroupBox1.Controls.Add(Me.cbRoom)
        Me.GroupBox1.Controls.Add(Me.cbHostType)
        Me.GroupBox1.Controls.Add(Me.cbHost)
        Me.GroupBox1.Controls.Add(Me.cbType)
        Me.GroupBox1.Controls.Add(Me.comboCat)
        Me.GroupBox1.Controls.Add(Me.cmdCreateTemplate)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.cbWriteOnly)
        Me.GroupBox1.Controls.Add(Me.rbType)
        Me.GroupBox1.Controls.Add(Me.rbIns)
        Me.GroupBox1.Location = New System.Drawing.Point(11, 148)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(461, 320)
        Me.GroupBox1.TabIndex = 43
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Create Formatted Excel File"
        Me.ToolTip1.SetToolTip(Me.GroupBox1, "Use this to create your formatted excel file")
        '
        'cbPickPar
        '
        Me.cbPickPar.AutoSize = True
        Me.cbPickPar.Location = New System.Drawing.Point(280, 219)
        Me.cbPickPar.Name = "cbPickPar"
        Me.cbPickPar.Size = New System.Drawing.Size(103, 17)
        Me.cbPickPar.TabIndex = 64
        Me.cbPickPar.Text = "Pick Parameters"
        Me.ToolTip1.SetToolTip(Me.cbPickPar, "Pick parameters to be exported")
        Me.cbPickPar.UseVisualStyleBackColor = True
        '
        'cbPick
        '
        Me.cbPick.AutoSize = True
        Me.cbPick.Location = New System.Drawing.Point(369, 42)
        Me.cbPick.Name = "cbPick"
        Me.cbPick.Size = New System.Drawing.Size(75, 17)
        Me.cbPick.TabIndex = 63
        Me.cbPick.Text = "Pick Items"
        Me.ToolTip1.SetToolTip(Me.cbPick, "Pick item types to export when a single" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "category is being exported." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e.g., You" &
                " could export just 900mm Doors rather" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "than all doors.")
        Me.cbPick.UseVisualStyleBackColor = True
        '
        'cbCommonPars
        '
        Me.cbCommonPars.AutoSize = True
        Me.cbCommonPars.Location = New System.Drawing.Point(280, 198)
        Me.cbCommonPars.Name = "cbCommonPars"
        Me.cbCommonPars.Size = New System.Drawing.Size(147, 17)
        Me.cbCommonPars.TabIndex = 62
        Me.cbCommonPars.Text = "Common Parameters Only"
        Me.ToolTip1.SetToolTip(Me.cbCommonPars, "Export parameters common to all category items")
        Me.cbCommonPars.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(18, 19)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 13)
        Me.Label2.TabIndex = 49
        Me.Label2.Text = "Category(s)"
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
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
        'ImportExportFormattedForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(484, 479)
        Me.Controls.Add(Me.cbNull)
        Me.Controls.Add(Me.cmdImport)
        Me.Controls.Add(Me.cmdInit)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.cmdExportToExcel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbFile)
        Me.Controls.Add(Me.cmdDir)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "IMPORT EXPORT FORMATTED")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ImportExportFormattedForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "ZentaDex - Formatted Import /Export"
        Me.ToolTip1.SetToolTip(Me, "Import and Export from/to a formatted excel file")
        Me.CMS.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.CMSProjectFolder.ResumeLayout(False)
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
    Friend WithEvents cmdExportToExcel As System.Windows.Forms.Button
    Friend WithEvents cmdImport As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cbWriteOnly As System.Windows.Forms.CheckBox
    Friend WithEvents rbIns As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cbNull As System.Windows.Forms.CheckBox
    Friend WithEvents cmdInit As System.Windows.Forms.Button
    Friend WithEvents rbType As System.Windows.Forms.RadioButton
    Friend WithEvents cmdCreateTemplate As System.Windows.Forms.Button
    Friend WithEvents comboCat As System.Windows.Forms.CheckedListBox
    Friend WithEvents cbRoom As System.Windows.Forms.CheckBox
    Friend WithEvents cbHostType As System.Windows.Forms.CheckBox
    Friend WithEvents cbHost As System.Windows.Forms.CheckBox
    Friend WithEvents cbType As System.Windows.Forms.CheckBox
    Friend WithEvents cbCommonPars As System.Windows.Forms.CheckBox
    Friend WithEvents CMS As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbPick As System.Windows.Forms.CheckBox
    Friend WithEvents cbPickPar As System.Windows.Forms.CheckBox
    Friend WithEvents CMSProjectFolder As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents UseProjectFolderToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UseCentralPathToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UseProjectFolderExportsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UseCentralPathExportsToolStripMenuItem As ToolStripMenuItem
End Class
