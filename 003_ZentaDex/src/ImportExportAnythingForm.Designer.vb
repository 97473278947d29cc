<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ImportExportAnythingForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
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
        Me.cmdExport = New System.Windows.Forms.Button()
        Me.cmdImport = New System.Windows.Forms.Button()
        Me.cbWriteOnly = New System.Windows.Forms.CheckBox()
        Me.rbIns = New System.Windows.Forms.RadioButton()
        Me.rbType = New System.Windows.Forms.RadioButton()
        Me.cbNames = New System.Windows.Forms.CheckBox()
        Me.comboTypes = New System.Windows.Forms.ComboBox()
        Me.cmdExportType = New System.Windows.Forms.Button()
        Me.cbNull = New System.Windows.Forms.CheckBox()
        Me.cmdInit = New System.Windows.Forms.Button()
        Me.cbType = New System.Windows.Forms.CheckBox()
        Me.cbHost = New System.Windows.Forms.CheckBox()
        Me.cbHostType = New System.Windows.Forms.CheckBox()
        Me.cbRoom = New System.Windows.Forms.CheckBox()
        Me.comboCat = New System.Windows.Forms.CheckedListBox()
        Me.CMS = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.cbCommon = New System.Windows.Forms.CheckBox()
        Me.cbHeaders = New System.Windows.Forms.CheckBox()
        Me.cbPickElements = New System.Windows.Forms.CheckBox()
        Me.cbPickPar = New System.Windows.Forms.CheckBox()
        Me.comboSavedExports = New System.Windows.Forms.ComboBox()
        Me.CMSExports = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RenameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cbOverWrite = New System.Windows.Forms.CheckBox()
        Me.cbSaveExport = New System.Windows.Forms.CheckBox()
        Me.cmdEditExport = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CMSProjectFolder.SuspendLayout()
        Me.CMS.SuspendLayout()
        Me.CMSExports.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(17, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(52, 13)
        Me.Label1.TabIndex = 34
        Me.Label1.Text = "Excel File"
        '
        'tbFile
        '
        Me.tbFile.ContextMenuStrip = Me.CMSProjectFolder
        Me.tbFile.Location = New System.Drawing.Point(20, 36)
        Me.tbFile.Name = "tbFile"
        Me.tbFile.Size = New System.Drawing.Size(308, 20)
        Me.tbFile.TabIndex = 33
        Me.ToolTip1.SetToolTip(Me.tbFile, "File that contains import /export data. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Right click for quick options.")
        '
        'CMSProjectFolder
        '
        Me.CMSProjectFolder.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UseProjectFolderToolStripMenuItem, Me.UseCentralPathToolStripMenuItem, Me.UseProjectFolderExportsToolStripMenuItem, Me.UseCentralPathExportsToolStripMenuItem})
        Me.CMSProjectFolder.Name = "CMSProjectFolder"
        Me.CMSProjectFolder.Size = New System.Drawing.Size(214, 92)
        '
        'UseProjectFolderToolStripMenuItem
        '
        Me.UseProjectFolderToolStripMenuItem.Name = "UseProjectFolderToolStripMenuItem"
        Me.UseProjectFolderToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.UseProjectFolderToolStripMenuItem.Text = "Use Project folder"
        Me.UseProjectFolderToolStripMenuItem.ToolTipText = "The project or local file folder"
        '
        'UseCentralPathToolStripMenuItem
        '
        Me.UseCentralPathToolStripMenuItem.Name = "UseCentralPathToolStripMenuItem"
        Me.UseCentralPathToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.UseCentralPathToolStripMenuItem.Text = "Use Central Path"
        Me.UseCentralPathToolStripMenuItem.ToolTipText = "Use the central file folder"
        '
        'UseProjectFolderExportsToolStripMenuItem
        '
        Me.UseProjectFolderExportsToolStripMenuItem.Name = "UseProjectFolderExportsToolStripMenuItem"
        Me.UseProjectFolderExportsToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.UseProjectFolderExportsToolStripMenuItem.Text = "Use Project Folder\Exports"
        '
        'UseCentralPathExportsToolStripMenuItem
        '
        Me.UseCentralPathExportsToolStripMenuItem.Name = "UseCentralPathExportsToolStripMenuItem"
        Me.UseCentralPathExportsToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.UseCentralPathExportsToolStripMenuItem.Text = "Use Central Path\Exports"
        '
        'cmdDir
        '
        Me.cmdDir.ContextMenuStrip = Me.CMSProjectFolder
        Me.cmdDir.Location = New System.Drawing.Point(334, 34)
        Me.cmdDir.Name = "cmdDir"
        Me.cmdDir.Size = New System.Drawing.Size(25, 23)
        Me.cmdDir.TabIndex = 32
        Me.cmdDir.Text = "...."
        Me.ToolTip1.SetToolTip(Me.cmdDir, "Browse for import file" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Right click for quick options.")
        Me.cmdDir.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(307, 572)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(102, 23)
        Me.cmdCancel.TabIndex = 35
        Me.cmdCancel.Text = "Close"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdEdit
        '
        Me.cmdEdit.Location = New System.Drawing.Point(364, 34)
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
        Me.cmdExport.Location = New System.Drawing.Point(285, 279)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.Size = New System.Drawing.Size(102, 23)
        Me.cmdExport.TabIndex = 41
        Me.cmdExport.Text = "Export"
        Me.ToolTip1.SetToolTip(Me.cmdExport, "Export items")
        Me.cmdExport.UseVisualStyleBackColor = True
        '
        'cmdImport
        '
        Me.cmdImport.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdImport.Location = New System.Drawing.Point(285, 25)
        Me.cmdImport.Name = "cmdImport"
        Me.cmdImport.Size = New System.Drawing.Size(102, 23)
        Me.cmdImport.TabIndex = 42
        Me.cmdImport.Text = "Import"
        Me.ToolTip1.SetToolTip(Me.cmdImport, "Import new values for items")
        Me.cmdImport.UseVisualStyleBackColor = True
        '
        'cbWriteOnly
        '
        Me.cbWriteOnly.AutoSize = True
        Me.cbWriteOnly.Location = New System.Drawing.Point(207, 234)
        Me.cbWriteOnly.Name = "cbWriteOnly"
        Me.cbWriteOnly.Size = New System.Drawing.Size(124, 17)
        Me.cbWriteOnly.TabIndex = 43
        Me.cbWriteOnly.Text = "Writable Values Only"
        Me.ToolTip1.SetToolTip(Me.cbWriteOnly, "Export only values that can be reimported")
        Me.cbWriteOnly.UseVisualStyleBackColor = True
        '
        'rbIns
        '
        Me.rbIns.AutoSize = True
        Me.rbIns.Checked = True
        Me.rbIns.Location = New System.Drawing.Point(207, 60)
        Me.rbIns.Name = "rbIns"
        Me.rbIns.Size = New System.Drawing.Size(71, 17)
        Me.rbIns.TabIndex = 46
        Me.rbIns.TabStop = True
        Me.rbIns.Text = "Instances"
        Me.ToolTip1.SetToolTip(Me.rbIns, "Export Instance Items")
        Me.rbIns.UseVisualStyleBackColor = True
        '
        'rbType
        '
        Me.rbType.AutoSize = True
        Me.rbType.Location = New System.Drawing.Point(207, 36)
        Me.rbType.Name = "rbType"
        Me.rbType.Size = New System.Drawing.Size(54, 17)
        Me.rbType.TabIndex = 47
        Me.rbType.Text = "Types"
        Me.ToolTip1.SetToolTip(Me.rbType, "Export Type Items")
        Me.rbType.UseVisualStyleBackColor = True
        '
        'cbNames
        '
        Me.cbNames.AutoSize = True
        Me.cbNames.Location = New System.Drawing.Point(298, 36)
        Me.cbNames.Name = "cbNames"
        Me.cbNames.Size = New System.Drawing.Size(81, 17)
        Me.cbNames.TabIndex = 50
        Me.cbNames.Text = "Use Names"
        Me.ToolTip1.SetToolTip(Me.cbNames, "Export using names rather than ID values. Allows multi project usage. Only availa" &
        "ble for Types.")
        Me.cbNames.UseVisualStyleBackColor = True
        '
        'comboTypes
        '
        Me.comboTypes.FormattingEnabled = True
        Me.comboTypes.Location = New System.Drawing.Point(21, 30)
        Me.comboTypes.Name = "comboTypes"
        Me.comboTypes.Size = New System.Drawing.Size(116, 21)
        Me.comboTypes.Sorted = True
        Me.comboTypes.TabIndex = 52
        Me.ToolTip1.SetToolTip(Me.comboTypes, "Type category for export")
        '
        'cmdExportType
        '
        Me.cmdExportType.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdExportType.Location = New System.Drawing.Point(285, 28)
        Me.cmdExportType.Name = "cmdExportType"
        Me.cmdExportType.Size = New System.Drawing.Size(102, 23)
        Me.cmdExportType.TabIndex = 53
        Me.cmdExportType.Text = "Export"
        Me.ToolTip1.SetToolTip(Me.cmdExportType, "Export things such as Dimension and Text types")
        Me.cmdExportType.UseVisualStyleBackColor = True
        '
        'cbNull
        '
        Me.cbNull.AutoSize = True
        Me.cbNull.Location = New System.Drawing.Point(18, 31)
        Me.cbNull.Name = "cbNull"
        Me.cbNull.Size = New System.Drawing.Size(79, 17)
        Me.cbNull.TabIndex = 54
        Me.cbNull.Text = "Null Values"
        Me.ToolTip1.SetToolTip(Me.cbNull, "Apply null values to items")
        Me.cbNull.UseVisualStyleBackColor = True
        '
        'cmdInit
        '
        Me.cmdInit.Location = New System.Drawing.Point(364, 10)
        Me.cmdInit.Name = "cmdInit"
        Me.cmdInit.Size = New System.Drawing.Size(54, 23)
        Me.cmdInit.TabIndex = 56
        Me.cmdInit.Text = "Init"
        Me.ToolTip1.SetToolTip(Me.cmdInit, "Delete the current excel file ready for new information")
        Me.cmdInit.UseVisualStyleBackColor = True
        '
        'cbType
        '
        Me.cbType.AutoSize = True
        Me.cbType.Location = New System.Drawing.Point(207, 91)
        Me.cbType.Name = "cbType"
        Me.cbType.Size = New System.Drawing.Size(71, 17)
        Me.cbType.TabIndex = 53
        Me.cbType.Text = "Type Info"
        Me.ToolTip1.SetToolTip(Me.cbType, "Export associated Type information for instance item")
        Me.cbType.UseVisualStyleBackColor = True
        '
        'cbHost
        '
        Me.cbHost.AutoSize = True
        Me.cbHost.Location = New System.Drawing.Point(207, 114)
        Me.cbHost.Name = "cbHost"
        Me.cbHost.Size = New System.Drawing.Size(69, 17)
        Me.cbHost.TabIndex = 54
        Me.cbHost.Text = "Host Info"
        Me.ToolTip1.SetToolTip(Me.cbHost, "Export associated host information for hosted Instance Items")
        Me.cbHost.UseVisualStyleBackColor = True
        '
        'cbHostType
        '
        Me.cbHostType.AutoSize = True
        Me.cbHostType.Location = New System.Drawing.Point(207, 137)
        Me.cbHostType.Name = "cbHostType"
        Me.cbHostType.Size = New System.Drawing.Size(96, 17)
        Me.cbHostType.TabIndex = 55
        Me.cbHostType.Text = "Host Type Info"
        Me.ToolTip1.SetToolTip(Me.cbHostType, "Export associated host type information for hosted instance items")
        Me.cbHostType.UseVisualStyleBackColor = True
        '
        'cbRoom
        '
        Me.cbRoom.AutoSize = True
        Me.cbRoom.Location = New System.Drawing.Point(207, 160)
        Me.cbRoom.Name = "cbRoom"
        Me.cbRoom.Size = New System.Drawing.Size(75, 17)
        Me.cbRoom.TabIndex = 56
        Me.cbRoom.Text = "Room Info"
        Me.ToolTip1.SetToolTip(Me.cbRoom, "Export associated room information for items")
        Me.cbRoom.UseVisualStyleBackColor = True
        '
        'comboCat
        '
        Me.comboCat.CheckOnClick = True
        Me.comboCat.ContextMenuStrip = Me.CMS
        Me.comboCat.FormattingEnabled = True
        Me.comboCat.Location = New System.Drawing.Point(18, 41)
        Me.comboCat.Name = "comboCat"
        Me.comboCat.Size = New System.Drawing.Size(180, 229)
        Me.comboCat.Sorted = True
        Me.comboCat.TabIndex = 57
        Me.ToolTip1.SetToolTip(Me.comboCat, "Select the items to export")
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
        'cbCommon
        '
        Me.cbCommon.AutoSize = True
        Me.cbCommon.Location = New System.Drawing.Point(207, 194)
        Me.cbCommon.Name = "cbCommon"
        Me.cbCommon.Size = New System.Drawing.Size(147, 17)
        Me.cbCommon.TabIndex = 58
        Me.cbCommon.Text = "Common Parameters Only"
        Me.ToolTip1.SetToolTip(Me.cbCommon, "Export only parameters common to all selected categories")
        Me.cbCommon.UseVisualStyleBackColor = True
        '
        'cbHeaders
        '
        Me.cbHeaders.AutoSize = True
        Me.cbHeaders.Location = New System.Drawing.Point(207, 254)
        Me.cbHeaders.Name = "cbHeaders"
        Me.cbHeaders.Size = New System.Drawing.Size(157, 17)
        Me.cbHeaders.TabIndex = 59
        Me.cbHeaders.Text = "Seperate Category Headers"
        Me.ToolTip1.SetToolTip(Me.cbHeaders, "Give each category it's own parameter header group")
        Me.cbHeaders.UseVisualStyleBackColor = True
        '
        'cbPickElements
        '
        Me.cbPickElements.AutoSize = True
        Me.cbPickElements.Location = New System.Drawing.Point(298, 61)
        Me.cbPickElements.Name = "cbPickElements"
        Me.cbPickElements.Size = New System.Drawing.Size(75, 17)
        Me.cbPickElements.TabIndex = 60
        Me.cbPickElements.Text = "Pick Items"
        Me.ToolTip1.SetToolTip(Me.cbPickElements, "Pick item types to export when a single" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "category is being exported." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e.g., You coul" &
        "d export just 900mm Doors rather" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "than all doors.")
        Me.cbPickElements.UseVisualStyleBackColor = True
        '
        'cbPickPar
        '
        Me.cbPickPar.AutoSize = True
        Me.cbPickPar.Location = New System.Drawing.Point(207, 214)
        Me.cbPickPar.Name = "cbPickPar"
        Me.cbPickPar.Size = New System.Drawing.Size(103, 17)
        Me.cbPickPar.TabIndex = 61
        Me.cbPickPar.Text = "Pick Parameters"
        Me.ToolTip1.SetToolTip(Me.cbPickPar, "Pick parameters to be exported")
        Me.cbPickPar.UseVisualStyleBackColor = True
        '
        'comboSavedExports
        '
        Me.comboSavedExports.ContextMenuStrip = Me.CMSExports
        Me.comboSavedExports.FormattingEnabled = True
        Me.comboSavedExports.Location = New System.Drawing.Point(20, 82)
        Me.comboSavedExports.Name = "comboSavedExports"
        Me.comboSavedExports.Size = New System.Drawing.Size(198, 21)
        Me.comboSavedExports.Sorted = True
        Me.comboSavedExports.TabIndex = 58
        Me.ToolTip1.SetToolTip(Me.comboSavedExports, "Select a predefined export. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "These are stored in the ""data" &
        "\definedexports.xlsx""" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "file. ")
        '
        'CMSExports
        '
        Me.CMSExports.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeleteToolStripMenuItem, Me.RenameToolStripMenuItem})
        Me.CMSExports.Name = "CMSExports"
        Me.CMSExports.Size = New System.Drawing.Size(118, 48)
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(117, 22)
        Me.DeleteToolStripMenuItem.Text = "Delete"
        '
        'RenameToolStripMenuItem
        '
        Me.RenameToolStripMenuItem.Name = "RenameToolStripMenuItem"
        Me.RenameToolStripMenuItem.Size = New System.Drawing.Size(117, 22)
        Me.RenameToolStripMenuItem.Text = "Rename"
        '
        'cbOverWrite
        '
        Me.cbOverWrite.AutoSize = True
        Me.cbOverWrite.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbOverWrite.Location = New System.Drawing.Point(255, 14)
        Me.cbOverWrite.Name = "cbOverWrite"
        Me.cbOverWrite.Size = New System.Drawing.Size(96, 17)
        Me.cbOverWrite.TabIndex = 62
        Me.cbOverWrite.Text = "Auto Overwrite"
        Me.ToolTip1.SetToolTip(Me.cbOverWrite, "Automatically overwrite the export file. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This is the same" &
        " as using ""Init"" each time.")
        Me.cbOverWrite.UseVisualStyleBackColor = True
        '
        'cbSaveExport
        '
        Me.cbSaveExport.AutoSize = True
        Me.cbSaveExport.Location = New System.Drawing.Point(207, 283)
        Me.cbSaveExport.Name = "cbSaveExport"
        Me.cbSaveExport.Size = New System.Drawing.Size(51, 17)
        Me.cbSaveExport.TabIndex = 63
        Me.cbSaveExport.Text = "Save"
        Me.ToolTip1.SetToolTip(Me.cbSaveExport, "Save the export definition. This is only done at" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "the end of an export operation.")
        Me.cbSaveExport.UseVisualStyleBackColor = True
        '
        'cmdEditExport
        '
        Me.cmdEditExport.Location = New System.Drawing.Point(244, 82)
        Me.cmdEditExport.Name = "cmdEditExport"
        Me.cmdEditExport.Size = New System.Drawing.Size(84, 23)
        Me.cmdEditExport.TabIndex = 64
        Me.cmdEditExport.Text = "Edit Exports"
        Me.ToolTip1.SetToolTip(Me.cmdEditExport, "Edit the export definitions")
        Me.cmdEditExport.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbPickPar)
        Me.GroupBox1.Controls.Add(Me.cbPickElements)
        Me.GroupBox1.Controls.Add(Me.cbHeaders)
        Me.GroupBox1.Controls.Add(Me.cbCommon)
        Me.GroupBox1.Controls.Add(Me.cbSaveExport)
        Me.GroupBox1.Controls.Add(Me.comboCat)
        Me.GroupBox1.Controls.Add(Me.cbRoom)
        Me.GroupBox1.Controls.Add(Me.cbHostType)
        Me.GroupBox1.Controls.Add(Me.cbHost)
        Me.GroupBox1.Controls.Add(Me.cbType)
        Me.GroupBox1.Controls.Add(Me.cbNames)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.cbWriteOnly)
        Me.GroupBox1.Controls.Add(Me.rbType)
        Me.GroupBox1.Controls.Add(Me.rbIns)
        Me.GroupBox1.Controls.Add(Me.cmdExport)
        Me.GroupBox1.Location = New System.Drawing.Point(20, 111)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(398, 311)
        Me.GroupBox1.TabIndex = 43
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Export Items"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(18, 19)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(57, 13)
        Me.Label2.TabIndex = 49
        Me.Label2.Text = "Categories"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cbNull)
        Me.GroupBox2.Controls.Add(Me.cmdImport)
        Me.GroupBox2.Location = New System.Drawing.Point(20, 495)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(398, 68)
        Me.GroupBox2.TabIndex = 55
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Import Items"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.comboTypes)
        Me.GroupBox3.Controls.Add(Me.cmdExportType)
        Me.GroupBox3.Location = New System.Drawing.Point(20, 428)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(398, 68)
        Me.GroupBox3.TabIndex = 57
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Export System Types"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(17, 63)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(77, 13)
        Me.Label3.TabIndex = 62
        Me.Label3.Text = "Defined Export"
        '
        'ImportExportAnythingForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(429, 603)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmdEditExport)
        Me.Controls.Add(Me.cbOverWrite)
        Me.Controls.Add(Me.comboSavedExports)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.cmdInit)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbFile)
        Me.Controls.Add(Me.cmdDir)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "IMPORT EXPORT ANYTHING")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ImportExportAnythingForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "ZentaDex - Import /Export - Anything"
        Me.CMSProjectFolder.ResumeLayout(False)
        Me.CMS.ResumeLayout(False)
        Me.CMSExports.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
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
    Friend WithEvents cmdExport As System.Windows.Forms.Button
    Friend WithEvents cmdImport As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cbWriteOnly As System.Windows.Forms.CheckBox
    Friend WithEvents rbIns As System.Windows.Forms.RadioButton
    Friend WithEvents rbType As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cbNames As System.Windows.Forms.CheckBox
    Friend WithEvents comboTypes As ComboBox
    Friend WithEvents cmdExportType As Button
    Friend WithEvents cbNull As CheckBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents cmdInit As Button
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents cbHostType As CheckBox
    Friend WithEvents cbHost As CheckBox
    Friend WithEvents cbType As CheckBox
    Friend WithEvents cbRoom As CheckBox
    Friend WithEvents comboCat As CheckedListBox
    Friend WithEvents CMS As ContextMenuStrip
    Friend WithEvents AddAll As ToolStripMenuItem
    Friend WithEvents RemoveAll As ToolStripMenuItem
    Friend WithEvents cbCommon As CheckBox
    Friend WithEvents cbHeaders As CheckBox
    Friend WithEvents cbPickElements As CheckBox
    Friend WithEvents cbPickPar As CheckBox
    Friend WithEvents comboSavedExports As ComboBox
    Friend WithEvents cbOverWrite As CheckBox
    Friend WithEvents cbSaveExport As CheckBox
    Friend WithEvents cmdEditExport As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents CMSExports As ContextMenuStrip
    Friend WithEvents DeleteToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RenameToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CMSProjectFolder As ContextMenuStrip
    Friend WithEvents UseProjectFolderToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UseCentralPathToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UseProjectFolderExportsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UseCentralPathExportsToolStripMenuItem As ToolStripMenuItem
End Class
