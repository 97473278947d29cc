Partial Class ProcessFilesForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProcessFilesForm))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdUsedCat = New System.Windows.Forms.Button
        Me.cmdOpenMat = New System.Windows.Forms.Button
        Me.cbUpdMat = New System.Windows.Forms.CheckBox
        Me.cmdUsedMat = New System.Windows.Forms.Button
        Me.cbDet3 = New System.Windows.Forms.CheckBox
        Me.cbMatDel = New System.Windows.Forms.CheckBox
        Me.cbUpdCat = New System.Windows.Forms.CheckBox
        Me.cmdOpenCat = New System.Windows.Forms.Button
        Me.cmdInitReport = New System.Windows.Forms.Button
        Me.cbDetNull = New System.Windows.Forms.CheckBox
        Me.cmdEditCsv = New System.Windows.Forms.Button
        Me.cbSubdirectories = New System.Windows.Forms.CheckBox
        Me.cbDet2 = New System.Windows.Forms.CheckBox
        Me.cbDet1 = New System.Windows.Forms.CheckBox
        Me.cb3D = New System.Windows.Forms.CheckBox
        Me.tbDir = New System.Windows.Forms.TextBox
        Me.cmdDir = New System.Windows.Forms.Button
        Me.cmdAll = New System.Windows.Forms.Button
        Me.cmdCurrent = New System.Windows.Forms.Button
        Me.cmdOpenImports = New System.Windows.Forms.Button
        Me.gbAdvanced = New System.Windows.Forms.GroupBox
        Me.cbRepText = New System.Windows.Forms.CheckBox
        Me.cmdOpenReplaceText = New System.Windows.Forms.Button
        Me.cbResolveNames = New System.Windows.Forms.CheckBox
        Me.cbSortByList = New System.Windows.Forms.CheckBox
        Me.cbSortAscending = New System.Windows.Forms.CheckBox
        Me.cmdMaterialSeed = New System.Windows.Forms.Button
        Me.cbBuildTextName = New System.Windows.Forms.CheckBox
        Me.cmdTransNest = New System.Windows.Forms.Button
        Me.cbUpdNest = New System.Windows.Forms.CheckBox
        Me.cmdOpenNest = New System.Windows.Forms.Button
        Me.cmdUsedNest = New System.Windows.Forms.Button
        Me.cmdANZRScats = New System.Windows.Forms.Button
        Me.cmdTransText = New System.Windows.Forms.Button
        Me.cmdOpensharedParFile = New System.Windows.Forms.Button
        Me.cmdTransPar = New System.Windows.Forms.Button
        Me.cbUpdText = New System.Windows.Forms.CheckBox
        Me.cmdOpenText = New System.Windows.Forms.Button
        Me.cmdTransMat = New System.Windows.Forms.Button
        Me.cmdTransCat = New System.Windows.Forms.Button
        Me.cmdUsedText = New System.Windows.Forms.Button
        Me.cbCommonCats = New System.Windows.Forms.CheckBox
        Me.tbsharedParFile = New System.Windows.Forms.TextBox
        Me.cmdBrowsesharedParFile = New System.Windows.Forms.Button
        Me.cmdOpenPar = New System.Windows.Forms.Button
        Me.cmdUsedPar = New System.Windows.Forms.Button
        Me.cbUpdPar = New System.Windows.Forms.CheckBox
        Me.cmdANZRS = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.cbUpdFamPars = New System.Windows.Forms.CheckBox
        Me.cmdTransFamPars = New System.Windows.Forms.Button
        Me.cmdOpenFamPars = New System.Windows.Forms.Button
        Me.cmdUsedFamPars = New System.Windows.Forms.Button
        Me.cmdTransFilePars = New System.Windows.Forms.Button
        Me.cmdOpenFilePars = New System.Windows.Forms.Button
        Me.cmdUsedFilePars = New System.Windows.Forms.Button
        Me.cbUpdFilePars = New System.Windows.Forms.CheckBox
        Me.cbSaveNested = New System.Windows.Forms.CheckBox
        Me.tbDirControl = New System.Windows.Forms.TextBox
        Me.cmdDirControl = New System.Windows.Forms.Button
        Me.cmdOpenRename = New System.Windows.Forms.Button
        Me.tb3dView = New System.Windows.Forms.TextBox
        Me.cbRename = New System.Windows.Forms.CheckBox
        Me.cmdCleanup = New System.Windows.Forms.Button
        Me.cbDet4 = New System.Windows.Forms.CheckBox
        Me.cbDisable = New System.Windows.Forms.CheckBox
        Me.cmdWarn = New System.Windows.Forms.Button
        Me.cmdManual = New System.Windows.Forms.Button
        Me.cbExpert = New System.Windows.Forms.CheckBox
        Me.cbRetainFileInfo = New System.Windows.Forms.CheckBox
        Me.cbSavedSort = New System.Windows.Forms.CheckBox
        Me.tbSavefolder = New System.Windows.Forms.TextBox
        Me.cmdSortedSavefolder = New System.Windows.Forms.Button
        Me.cmdViewSeed = New System.Windows.Forms.Button
        Me.cmdHarvestPars = New System.Windows.Forms.Button
        Me.cbSelectFiles = New System.Windows.Forms.CheckBox
        Me.cmdSearch = New System.Windows.Forms.Button
        Me.cbMetric = New System.Windows.Forms.CheckBox
        Me.cbImperial = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Cancel = New System.Windows.Forms.Button
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.Label3 = New System.Windows.Forms.Label
        Me.gbSimple = New System.Windows.Forms.GroupBox
        Me.gbFile = New System.Windows.Forms.GroupBox
        Me.gbAdvanced.SuspendLayout()
        Me.gbSimple.SuspendLayout()
        Me.gbFile.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdUsedCat
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdUsedCat, "HOTF Update Categories")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdUsedCat, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdUsedCat.Location = New System.Drawing.Point(265, 20)
        Me.cmdUsedCat.Name = "cmdUsedCat"
        Me.HelpProvider1.SetShowHelp(Me.cmdUsedCat, True)
        Me.cmdUsedCat.Size = New System.Drawing.Size(46, 23)
        Me.cmdUsedCat.TabIndex = 50
        Me.cmdUsedCat.Text = "Used"
        Me.ToolTip1.SetToolTip(Me.cmdUsedCat, "Generate a list of used categories")
        Me.cmdUsedCat.UseVisualStyleBackColor = True
        '
        'cmdOpenMat
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdOpenMat, "HOTF Update Materials")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdOpenMat, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdOpenMat.Location = New System.Drawing.Point(199, 47)
        Me.cmdOpenMat.Name = "cmdOpenMat"
        Me.HelpProvider1.SetShowHelp(Me.cmdOpenMat, True)
        Me.cmdOpenMat.Size = New System.Drawing.Size(46, 23)
        Me.cmdOpenMat.TabIndex = 49
        Me.cmdOpenMat.Text = "Open"
        Me.ToolTip1.SetToolTip(Me.cmdOpenMat, "Open Materials updating control file")
        Me.cmdOpenMat.UseVisualStyleBackColor = True
        '
        'cbUpdMat
        '
        Me.cbUpdMat.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbUpdMat, "HOTF Update Materials")
        Me.HelpProvider1.SetHelpNavigator(Me.cbUpdMat, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbUpdMat.Location = New System.Drawing.Point(31, 53)
        Me.cbUpdMat.Name = "cbUpdMat"
        Me.HelpProvider1.SetShowHelp(Me.cbUpdMat, True)
        Me.cbUpdMat.Size = New System.Drawing.Size(106, 17)
        Me.cbUpdMat.TabIndex = 48
        Me.cbUpdMat.Text = "Update Materials"
        Me.ToolTip1.SetToolTip(Me.cbUpdMat, "Update / Rename / Delete materials" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Note: If you have a file open with ""materialseed"" as" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "part of its name, materials will be updated to the" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "values of those in the seed file.")
        Me.cbUpdMat.UseVisualStyleBackColor = True
        '
        'cmdUsedMat
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdUsedMat, "HOTF Update Materials")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdUsedMat, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdUsedMat.Location = New System.Drawing.Point(266, 47)
        Me.cmdUsedMat.Name = "cmdUsedMat"
        Me.HelpProvider1.SetShowHelp(Me.cmdUsedMat, True)
        Me.cmdUsedMat.Size = New System.Drawing.Size(46, 23)
        Me.cmdUsedMat.TabIndex = 47
        Me.cmdUsedMat.Text = "Used"
        Me.ToolTip1.SetToolTip(Me.cmdUsedMat, "Generate a list of used Materials")
        Me.cmdUsedMat.UseVisualStyleBackColor = True
        '
        'cbDet3
        '
        Me.cbDet3.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbDet3, "HOTF Nested Families")
        Me.HelpProvider1.SetHelpNavigator(Me.cbDet3, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbDet3.Location = New System.Drawing.Point(74, 138)
        Me.cbDet3.Name = "cbDet3"
        Me.HelpProvider1.SetShowHelp(Me.cbDet3, True)
        Me.cbDet3.Size = New System.Drawing.Size(100, 17)
        Me.cbDet3.TabIndex = 46
        Me.cbDet3.Text = "Nested Families"
        Me.ToolTip1.SetToolTip(Me.cbDet3, "List nested families ")
        Me.cbDet3.UseVisualStyleBackColor = True
        '
        'cbMatDel
        '
        Me.cbMatDel.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbMatDel, "HOTF Material Deletion")
        Me.HelpProvider1.SetHelpNavigator(Me.cbMatDel, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbMatDel.Location = New System.Drawing.Point(30, 95)
        Me.cbMatDel.Name = "cbMatDel"
        Me.HelpProvider1.SetShowHelp(Me.cbMatDel, True)
        Me.cbMatDel.Size = New System.Drawing.Size(54, 17)
        Me.cbMatDel.TabIndex = 43
        Me.cbMatDel.Text = "Purge"
        Me.ToolTip1.SetToolTip(Me.cbMatDel, "Purge unused elements and materials")
        Me.cbMatDel.UseVisualStyleBackColor = True
        '
        'cbUpdCat
        '
        Me.cbUpdCat.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbUpdCat, "HOTF Update Categories")
        Me.HelpProvider1.SetHelpNavigator(Me.cbUpdCat, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbUpdCat.Location = New System.Drawing.Point(31, 26)
        Me.cbUpdCat.Name = "cbUpdCat"
        Me.HelpProvider1.SetShowHelp(Me.cbUpdCat, True)
        Me.cbUpdCat.Size = New System.Drawing.Size(114, 17)
        Me.cbUpdCat.TabIndex = 42
        Me.cbUpdCat.Text = "Update Categories"
        Me.ToolTip1.SetToolTip(Me.cbUpdCat, "Update Categories properties defined in control file")
        Me.cbUpdCat.UseVisualStyleBackColor = True
        '
        'cmdOpenCat
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdOpenCat, "HOTF Update Categories")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdOpenCat, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdOpenCat.Location = New System.Drawing.Point(198, 20)
        Me.cmdOpenCat.Name = "cmdOpenCat"
        Me.HelpProvider1.SetShowHelp(Me.cmdOpenCat, True)
        Me.cmdOpenCat.Size = New System.Drawing.Size(46, 23)
        Me.cmdOpenCat.TabIndex = 41
        Me.cmdOpenCat.Text = "Open"
        Me.ToolTip1.SetToolTip(Me.cmdOpenCat, "Open Categories control file")
        Me.cmdOpenCat.UseVisualStyleBackColor = True
        '
        'cmdInitReport
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdInitReport, "HOTF Initialise")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdInitReport, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdInitReport.Location = New System.Drawing.Point(342, 16)
        Me.cmdInitReport.Name = "cmdInitReport"
        Me.HelpProvider1.SetShowHelp(Me.cmdInitReport, True)
        Me.cmdInitReport.Size = New System.Drawing.Size(115, 23)
        Me.cmdInitReport.TabIndex = 39
        Me.cmdInitReport.Text = "Initialise"
        Me.ToolTip1.SetToolTip(Me.cmdInitReport, "Discard previous scan results")
        Me.cmdInitReport.UseVisualStyleBackColor = True
        '
        'cbDetNull
        '
        Me.cbDetNull.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbDetNull, "HOTF Report Null Values")
        Me.HelpProvider1.SetHelpNavigator(Me.cbDetNull, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbDetNull.Location = New System.Drawing.Point(220, 138)
        Me.cbDetNull.Name = "cbDetNull"
        Me.HelpProvider1.SetShowHelp(Me.cbDetNull, True)
        Me.cbDetNull.Size = New System.Drawing.Size(113, 17)
        Me.cbDetNull.TabIndex = 37
        Me.cbDetNull.Text = "Report Null values"
        Me.ToolTip1.SetToolTip(Me.cbDetNull, "Report family paramaters even if they are null")
        Me.cbDetNull.UseVisualStyleBackColor = True
        '
        'cmdEditCsv
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdEditCsv, "HOTF Open")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdEditCsv, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdEditCsv.Location = New System.Drawing.Point(342, 39)
        Me.cmdEditCsv.Name = "cmdEditCsv"
        Me.HelpProvider1.SetShowHelp(Me.cmdEditCsv, True)
        Me.cmdEditCsv.Size = New System.Drawing.Size(46, 23)
        Me.cmdEditCsv.TabIndex = 36
        Me.cmdEditCsv.Text = "Open"
        Me.ToolTip1.SetToolTip(Me.cmdEditCsv, "Open report file in Excel")
        Me.cmdEditCsv.UseVisualStyleBackColor = True
        '
        'cbSubdirectories
        '
        Me.cbSubdirectories.AutoSize = True
        Me.cbSubdirectories.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbSubdirectories.Checked = True
        Me.cbSubdirectories.CheckState = System.Windows.Forms.CheckState.Checked
        Me.HelpProvider1.SetHelpKeyword(Me.cbSubdirectories, "HOTF Subdirectories")
        Me.HelpProvider1.SetHelpNavigator(Me.cbSubdirectories, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbSubdirectories.Location = New System.Drawing.Point(219, 68)
        Me.cbSubdirectories.Name = "cbSubdirectories"
        Me.HelpProvider1.SetShowHelp(Me.cbSubdirectories, True)
        Me.cbSubdirectories.Size = New System.Drawing.Size(93, 17)
        Me.cbSubdirectories.TabIndex = 35
        Me.cbSubdirectories.Text = "Subdirectories"
        Me.cbSubdirectories.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.cbSubdirectories, "Search subfolders")
        Me.cbSubdirectories.UseVisualStyleBackColor = True
        '
        'cbDet2
        '
        Me.cbDet2.AutoSize = True
        Me.cbDet2.Checked = True
        Me.cbDet2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.HelpProvider1.SetHelpKeyword(Me.cbDet2, "HOTF Family Type Parameters")
        Me.HelpProvider1.SetHelpNavigator(Me.cbDet2, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbDet2.Location = New System.Drawing.Point(74, 115)
        Me.cbDet2.Name = "cbDet2"
        Me.HelpProvider1.SetShowHelp(Me.cbDet2, True)
        Me.cbDet2.Size = New System.Drawing.Size(172, 17)
        Me.cbDet2.TabIndex = 34
        Me.cbDet2.Text = "Type Parameters,  Check Dims"
        Me.ToolTip1.SetToolTip(Me.cbDet2, "List family type parameters and values. Check dimensions.")
        Me.cbDet2.UseVisualStyleBackColor = True
        '
        'cbDet1
        '
        Me.cbDet1.AutoSize = True
        Me.cbDet1.Checked = True
        Me.cbDet1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.HelpProvider1.SetHelpKeyword(Me.cbDet1, "HOTF List Family Details")
        Me.HelpProvider1.SetHelpNavigator(Me.cbDet1, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbDet1.Location = New System.Drawing.Point(52, 92)
        Me.cbDet1.Name = "cbDet1"
        Me.HelpProvider1.SetShowHelp(Me.cbDet1, True)
        Me.cbDet1.Size = New System.Drawing.Size(104, 17)
        Me.cbDet1.TabIndex = 33
        Me.cbDet1.Text = "List family details"
        Me.ToolTip1.SetToolTip(Me.cbDet1, "List subcateogries and types for a family")
        Me.cbDet1.UseVisualStyleBackColor = True
        '
        'cb3D
        '
        Me.cb3D.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cb3D, "HOTF Generate 3d/2d Icon")
        Me.HelpProvider1.SetHelpNavigator(Me.cb3D, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cb3D.Location = New System.Drawing.Point(30, 72)
        Me.cb3D.Name = "cb3D"
        Me.HelpProvider1.SetShowHelp(Me.cb3D, True)
        Me.cb3D.Size = New System.Drawing.Size(142, 17)
        Me.cb3D.TabIndex = 32
        Me.cb3D.Text = "Generate 3d/2d preview"
        Me.ToolTip1.SetToolTip(Me.cb3D, "Generate default 3d/2d preview view")
        Me.cb3D.UseVisualStyleBackColor = True
        '
        'tbDir
        '
        Me.HelpProvider1.SetHelpKeyword(Me.tbDir, "HOTF Family Folder")
        Me.HelpProvider1.SetHelpNavigator(Me.tbDir, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.tbDir.Location = New System.Drawing.Point(21, 42)
        Me.tbDir.Name = "tbDir"
        Me.tbDir.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HelpProvider1.SetShowHelp(Me.tbDir, True)
        Me.tbDir.Size = New System.Drawing.Size(257, 20)
        Me.tbDir.TabIndex = 30
        Me.tbDir.Text = "c:\temp\test"
        Me.ToolTip1.SetToolTip(Me.tbDir, "Folder containing family items")
        '
        'cmdDir
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdDir, "HOTF Family Folder")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdDir, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdDir.Location = New System.Drawing.Point(284, 40)
        Me.cmdDir.Name = "cmdDir"
        Me.HelpProvider1.SetShowHelp(Me.cmdDir, True)
        Me.cmdDir.Size = New System.Drawing.Size(28, 23)
        Me.cmdDir.TabIndex = 29
        Me.cmdDir.Text = "...."
        Me.ToolTip1.SetToolTip(Me.cmdDir, "Browse to family folder")
        Me.cmdDir.UseVisualStyleBackColor = True
        '
        'cmdAll
        '
        Me.cmdAll.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.HelpProvider1.SetHelpKeyword(Me.cmdAll, "HOTF Process All")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdAll, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdAll.Location = New System.Drawing.Point(360, 742)
        Me.cmdAll.Name = "cmdAll"
        Me.HelpProvider1.SetShowHelp(Me.cmdAll, True)
        Me.cmdAll.Size = New System.Drawing.Size(94, 23)
        Me.cmdAll.TabIndex = 27
        Me.cmdAll.Text = "Process All"
        Me.ToolTip1.SetToolTip(Me.cmdAll, "Process files ")
        Me.cmdAll.UseVisualStyleBackColor = True
        '
        'cmdCurrent
        '
        Me.cmdCurrent.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.HelpProvider1.SetHelpKeyword(Me.cmdCurrent, "HOTF Process Current")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdCurrent, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdCurrent.Location = New System.Drawing.Point(263, 742)
        Me.cmdCurrent.Name = "cmdCurrent"
        Me.HelpProvider1.SetShowHelp(Me.cmdCurrent, True)
        Me.cmdCurrent.Size = New System.Drawing.Size(94, 23)
        Me.cmdCurrent.TabIndex = 54
        Me.cmdCurrent.Text = "Process Current"
        Me.ToolTip1.SetToolTip(Me.cmdCurrent, "Process only the current file")
        Me.cmdCurrent.UseVisualStyleBackColor = True
        '
        'cmdOpenImports
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdOpenImports, "HOTF Imports")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdOpenImports, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdOpenImports.Location = New System.Drawing.Point(342, 140)
        Me.cmdOpenImports.Name = "cmdOpenImports"
        Me.HelpProvider1.SetShowHelp(Me.cmdOpenImports, True)
        Me.cmdOpenImports.Size = New System.Drawing.Size(114, 23)
        Me.cmdOpenImports.TabIndex = 55
        Me.cmdOpenImports.Text = "Imports"
        Me.ToolTip1.SetToolTip(Me.cmdOpenImports, "Open command file that will move all files with imports - Expert use")
        Me.cmdOpenImports.UseVisualStyleBackColor = True
        '
        'gbAdvanced
        '
        Me.gbAdvanced.Controls.Add(Me.cbRepText)
        Me.gbAdvanced.Controls.Add(Me.cmdOpenReplaceText)
        Me.gbAdvanced.Controls.Add(Me.cbResolveNames)
        Me.gbAdvanced.Controls.Add(Me.cbSortByList)
        Me.gbAdvanced.Controls.Add(Me.cbSortAscending)
        Me.gbAdvanced.Controls.Add(Me.cmdMaterialSeed)
        Me.gbAdvanced.Controls.Add(Me.cbBuildTextName)
        Me.gbAdvanced.Controls.Add(Me.cmdTransNest)
        Me.gbAdvanced.Controls.Add(Me.cbUpdNest)
        Me.gbAdvanced.Controls.Add(Me.cmdOpenNest)
        Me.gbAdvanced.Controls.Add(Me.cmdUsedNest)
        Me.gbAdvanced.Controls.Add(Me.cmdANZRScats)
        Me.gbAdvanced.Controls.Add(Me.cmdTransText)
        Me.gbAdvanced.Controls.Add(Me.cmdOpensharedParFile)
        Me.gbAdvanced.Controls.Add(Me.cmdTransPar)
        Me.gbAdvanced.Controls.Add(Me.cbUpdText)
        Me.gbAdvanced.Controls.Add(Me.cmdOpenText)
        Me.gbAdvanced.Controls.Add(Me.cmdTransMat)
        Me.gbAdvanced.Controls.Add(Me.cmdTransCat)
        Me.gbAdvanced.Controls.Add(Me.cmdUsedText)
        Me.gbAdvanced.Controls.Add(Me.cbCommonCats)
        Me.gbAdvanced.Controls.Add(Me.tbsharedParFile)
        Me.gbAdvanced.Controls.Add(Me.cmdBrowsesharedParFile)
        Me.gbAdvanced.Controls.Add(Me.cmdOpenPar)
        Me.gbAdvanced.Controls.Add(Me.cmdUsedPar)
        Me.gbAdvanced.Controls.Add(Me.cbUpdPar)
        Me.gbAdvanced.Controls.Add(Me.cmdANZRS)
        Me.gbAdvanced.Controls.Add(Me.cbUpdCat)
        Me.gbAdvanced.Controls.Add(Me.cmdOpenCat)
        Me.gbAdvanced.Controls.Add(Me.Label1)
        Me.gbAdvanced.Controls.Add(Me.cmdUsedCat)
        Me.gbAdvanced.Controls.Add(Me.cmdOpenMat)
        Me.gbAdvanced.Controls.Add(Me.cmdUsedMat)
        Me.gbAdvanced.Controls.Add(Me.cbUpdMat)
        Me.HelpProvider1.SetHelpKeyword(Me.gbAdvanced, "HEAD OF THE FAMILY, Advanced Updating")
        Me.HelpProvider1.SetHelpNavigator(Me.gbAdvanced, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.gbAdvanced.Location = New System.Drawing.Point(21, 395)
        Me.gbAdvanced.Name = "gbAdvanced"
        Me.HelpProvider1.SetShowHelp(Me.gbAdvanced, True)
        Me.gbAdvanced.Size = New System.Drawing.Size(450, 254)
        Me.gbAdvanced.TabIndex = 56
        Me.gbAdvanced.TabStop = False
        Me.gbAdvanced.Text = "Advanced Update Options"
        Me.ToolTip1.SetToolTip(Me.gbAdvanced, "Use these options only after a first scan")
        '
        'cbRepText
        '
        Me.cbRepText.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbRepText, "HOTF Replace Text")
        Me.HelpProvider1.SetHelpNavigator(Me.cbRepText, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbRepText.Location = New System.Drawing.Point(31, 134)
        Me.cbRepText.Name = "cbRepText"
        Me.HelpProvider1.SetShowHelp(Me.cbRepText, True)
        Me.cbRepText.Size = New System.Drawing.Size(90, 17)
        Me.cbRepText.TabIndex = 96
        Me.cbRepText.Text = "Replace Text"
        Me.ToolTip1.SetToolTip(Me.cbRepText, "Rename nested families")
        Me.cbRepText.UseVisualStyleBackColor = True
        '
        'cmdOpenReplaceText
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdOpenReplaceText, "HOTF Replace Text")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdOpenReplaceText, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdOpenReplaceText.Location = New System.Drawing.Point(198, 128)
        Me.cmdOpenReplaceText.Name = "cmdOpenReplaceText"
        Me.HelpProvider1.SetShowHelp(Me.cmdOpenReplaceText, True)
        Me.cmdOpenReplaceText.Size = New System.Drawing.Size(46, 23)
        Me.cmdOpenReplaceText.TabIndex = 95
        Me.cmdOpenReplaceText.Text = "Open"
        Me.ToolTip1.SetToolTip(Me.cmdOpenReplaceText, "Replace all occurrences of one string" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "with another.")
        Me.cmdOpenReplaceText.UseVisualStyleBackColor = True
        '
        'cbResolveNames
        '
        Me.cbResolveNames.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbResolveNames, "HOTF Shared Parameters")
        Me.HelpProvider1.SetHelpNavigator(Me.cbResolveNames, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbResolveNames.Location = New System.Drawing.Point(322, 230)
        Me.cbResolveNames.Name = "cbResolveNames"
        Me.HelpProvider1.SetShowHelp(Me.cbResolveNames, True)
        Me.cbResolveNames.Size = New System.Drawing.Size(101, 17)
        Me.cbResolveNames.TabIndex = 94
        Me.cbResolveNames.Text = "Resolve Names"
        Me.cbResolveNames.ThreeState = True
        Me.ToolTip1.SetToolTip(Me.cbResolveNames, resources.GetString("cbResolveNames.ToolTip"))
        Me.cbResolveNames.UseVisualStyleBackColor = True
        '
        'cbSortByList
        '
        Me.cbSortByList.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbSortByList, "HOTF Shared Parameters")
        Me.HelpProvider1.SetHelpNavigator(Me.cbSortByList, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbSortByList.Location = New System.Drawing.Point(369, 207)
        Me.cbSortByList.Name = "cbSortByList"
        Me.HelpProvider1.SetShowHelp(Me.cbSortByList, True)
        Me.cbSortByList.Size = New System.Drawing.Size(64, 17)
        Me.cbSortByList.TabIndex = 93
        Me.cbSortByList.Text = "List Sort"
        Me.ToolTip1.SetToolTip(Me.cbSortByList, resources.GetString("cbSortByList.ToolTip"))
        Me.cbSortByList.UseVisualStyleBackColor = True
        '
        'cbSortAscending
        '
        Me.cbSortAscending.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbSortAscending, "HOTF Shared Parameters")
        Me.HelpProvider1.SetHelpNavigator(Me.cbSortAscending, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbSortAscending.Location = New System.Drawing.Point(322, 207)
        Me.cbSortAscending.Name = "cbSortAscending"
        Me.HelpProvider1.SetShowHelp(Me.cbSortAscending, True)
        Me.cbSortAscending.Size = New System.Drawing.Size(45, 17)
        Me.cbSortAscending.TabIndex = 92
        Me.cbSortAscending.Text = "Sort"
        Me.ToolTip1.SetToolTip(Me.cbSortAscending, "Sort Parameters Alphabetically")
        Me.cbSortAscending.UseVisualStyleBackColor = True
        '
        'cmdMaterialSeed
        '
        Me.cmdMaterialSeed.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdMaterialSeed.Enabled = False
        Me.HelpProvider1.SetHelpKeyword(Me.cmdMaterialSeed, "HOTF Update Materials")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdMaterialSeed, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdMaterialSeed.Location = New System.Drawing.Point(9, 51)
        Me.cmdMaterialSeed.Name = "cmdMaterialSeed"
        Me.HelpProvider1.SetShowHelp(Me.cmdMaterialSeed, True)
        Me.cmdMaterialSeed.Size = New System.Drawing.Size(19, 19)
        Me.cmdMaterialSeed.TabIndex = 90
        Me.ToolTip1.SetToolTip(Me.cmdMaterialSeed, "Indicates if a materialSeed file is active")
        Me.cmdMaterialSeed.UseVisualStyleBackColor = False
        '
        'cbBuildTextName
        '
        Me.cbBuildTextName.AutoSize = True
        Me.cbBuildTextName.Checked = True
        Me.cbBuildTextName.CheckState = System.Windows.Forms.CheckState.Checked
        Me.HelpProvider1.SetHelpKeyword(Me.cbBuildTextName, "HOTF Build Text Names")
        Me.HelpProvider1.SetHelpNavigator(Me.cbBuildTextName, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbBuildTextName.Location = New System.Drawing.Point(322, 80)
        Me.cbBuildTextName.Name = "cbBuildTextName"
        Me.HelpProvider1.SetShowHelp(Me.cbBuildTextName, True)
        Me.cbBuildTextName.Size = New System.Drawing.Size(109, 17)
        Me.cbBuildTextName.TabIndex = 84
        Me.cbBuildTextName.Text = "Build Text Names"
        Me.ToolTip1.SetToolTip(Me.cbBuildTextName, "Build text style names based on " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "size, font, bolding and italicising." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "eg. 2.00 mm Arial Bold Italic")
        Me.cbBuildTextName.UseVisualStyleBackColor = True
        '
        'cmdTransNest
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdTransNest, "HOTF Rename Nested Families")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdTransNest, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdTransNest.Location = New System.Drawing.Point(243, 101)
        Me.cmdTransNest.Name = "cmdTransNest"
        Me.HelpProvider1.SetShowHelp(Me.cmdTransNest, True)
        Me.cmdTransNest.Size = New System.Drawing.Size(23, 23)
        Me.cmdTransNest.TabIndex = 75
        Me.cmdTransNest.Text = "<"
        Me.ToolTip1.SetToolTip(Me.cmdTransNest, "Copy used nested family list to control")
        Me.cmdTransNest.UseVisualStyleBackColor = True
        '
        'cbUpdNest
        '
        Me.cbUpdNest.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbUpdNest, "HOTF Rename Nested Families")
        Me.HelpProvider1.SetHelpNavigator(Me.cbUpdNest, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbUpdNest.Location = New System.Drawing.Point(31, 107)
        Me.cbUpdNest.Name = "cbUpdNest"
        Me.HelpProvider1.SetShowHelp(Me.cbUpdNest, True)
        Me.cbUpdNest.Size = New System.Drawing.Size(143, 17)
        Me.cbUpdNest.TabIndex = 73
        Me.cbUpdNest.Text = "Rename Nested Families"
        Me.ToolTip1.SetToolTip(Me.cbUpdNest, "Rename nested families")
        Me.cbUpdNest.UseVisualStyleBackColor = True
        '
        'cmdOpenNest
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdOpenNest, "HOTF Rename Nested Families")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdOpenNest, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdOpenNest.Location = New System.Drawing.Point(198, 101)
        Me.cmdOpenNest.Name = "cmdOpenNest"
        Me.HelpProvider1.SetShowHelp(Me.cmdOpenNest, True)
        Me.cmdOpenNest.Size = New System.Drawing.Size(46, 23)
        Me.cmdOpenNest.TabIndex = 72
        Me.cmdOpenNest.Text = "Open"
        Me.ToolTip1.SetToolTip(Me.cmdOpenNest, "Open Nested renaming file")
        Me.cmdOpenNest.UseVisualStyleBackColor = True
        '
        'cmdUsedNest
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdUsedNest, "HOTF Rename Nested Families")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdUsedNest, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdUsedNest.Location = New System.Drawing.Point(265, 101)
        Me.cmdUsedNest.Name = "cmdUsedNest"
        Me.HelpProvider1.SetShowHelp(Me.cmdUsedNest, True)
        Me.cmdUsedNest.Size = New System.Drawing.Size(46, 23)
        Me.cmdUsedNest.TabIndex = 74
        Me.cmdUsedNest.Text = "Used"
        Me.ToolTip1.SetToolTip(Me.cmdUsedNest, "Generate a list of used nested families")
        Me.cmdUsedNest.UseVisualStyleBackColor = True
        '
        'cmdANZRScats
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdANZRScats, "HOTF Update Categories")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdANZRScats, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdANZRScats.Location = New System.Drawing.Point(321, 13)
        Me.cmdANZRScats.Name = "cmdANZRScats"
        Me.HelpProvider1.SetShowHelp(Me.cmdANZRScats, True)
        Me.cmdANZRScats.Size = New System.Drawing.Size(114, 23)
        Me.cmdANZRScats.TabIndex = 71
        Me.cmdANZRScats.Text = "ANZRS Categories"
        Me.ToolTip1.SetToolTip(Me.cmdANZRScats, "Open ANZRS category definition file")
        Me.cmdANZRScats.UseVisualStyleBackColor = True
        '
        'cmdTransText
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdTransText, "HOTF Update Text Style")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdTransText, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdTransText.Location = New System.Drawing.Point(243, 74)
        Me.cmdTransText.Name = "cmdTransText"
        Me.HelpProvider1.SetShowHelp(Me.cmdTransText, True)
        Me.cmdTransText.Size = New System.Drawing.Size(23, 23)
        Me.cmdTransText.TabIndex = 69
        Me.cmdTransText.Text = "<"
        Me.ToolTip1.SetToolTip(Me.cmdTransText, "Copy used text styles to control file")
        Me.cmdTransText.UseVisualStyleBackColor = True
        '
        'cmdOpensharedParFile
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdOpensharedParFile, "HOTF Shared Parameters")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdOpensharedParFile, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdOpensharedParFile.Location = New System.Drawing.Point(390, 175)
        Me.cmdOpensharedParFile.Name = "cmdOpensharedParFile"
        Me.HelpProvider1.SetShowHelp(Me.cmdOpensharedParFile, True)
        Me.cmdOpensharedParFile.Size = New System.Drawing.Size(42, 23)
        Me.cmdOpensharedParFile.TabIndex = 65
        Me.cmdOpensharedParFile.Text = "Open"
        Me.ToolTip1.SetToolTip(Me.cmdOpensharedParFile, "Open shared parameters definition file")
        Me.cmdOpensharedParFile.UseVisualStyleBackColor = True
        '
        'cmdTransPar
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdTransPar, "HOTF Shared Parameters")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdTransPar, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdTransPar.Location = New System.Drawing.Point(244, 215)
        Me.cmdTransPar.Name = "cmdTransPar"
        Me.HelpProvider1.SetShowHelp(Me.cmdTransPar, True)
        Me.cmdTransPar.Size = New System.Drawing.Size(23, 23)
        Me.cmdTransPar.TabIndex = 64
        Me.cmdTransPar.Text = "<"
        Me.ToolTip1.SetToolTip(Me.cmdTransPar, "Copy used parameters to control file")
        Me.cmdTransPar.UseVisualStyleBackColor = True
        '
        'cbUpdText
        '
        Me.cbUpdText.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbUpdText, "HOTF Update Text Style")
        Me.HelpProvider1.SetHelpNavigator(Me.cbUpdText, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbUpdText.Location = New System.Drawing.Point(31, 80)
        Me.cbUpdText.Name = "cbUpdText"
        Me.HelpProvider1.SetShowHelp(Me.cbUpdText, True)
        Me.cbUpdText.Size = New System.Drawing.Size(111, 17)
        Me.cbUpdText.TabIndex = 67
        Me.cbUpdText.Text = "Update Text Style"
        Me.ToolTip1.SetToolTip(Me.cbUpdText, "Update text styles used in family files")
        Me.cbUpdText.UseVisualStyleBackColor = True
        '
        'cmdOpenText
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdOpenText, "HOTF Update Text Style")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdOpenText, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdOpenText.Location = New System.Drawing.Point(198, 74)
        Me.cmdOpenText.Name = "cmdOpenText"
        Me.HelpProvider1.SetShowHelp(Me.cmdOpenText, True)
        Me.cmdOpenText.Size = New System.Drawing.Size(46, 23)
        Me.cmdOpenText.TabIndex = 66
        Me.cmdOpenText.Text = "Open"
        Me.ToolTip1.SetToolTip(Me.cmdOpenText, "Open Text Style control file")
        Me.cmdOpenText.UseVisualStyleBackColor = True
        '
        'cmdTransMat
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdTransMat, "HOTF Update Materials")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdTransMat, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdTransMat.Location = New System.Drawing.Point(244, 47)
        Me.cmdTransMat.Name = "cmdTransMat"
        Me.HelpProvider1.SetShowHelp(Me.cmdTransMat, True)
        Me.cmdTransMat.Size = New System.Drawing.Size(23, 23)
        Me.cmdTransMat.TabIndex = 63
        Me.cmdTransMat.Text = "<"
        Me.ToolTip1.SetToolTip(Me.cmdTransMat, "Copy used materials to control file")
        Me.cmdTransMat.UseVisualStyleBackColor = True
        '
        'cmdTransCat
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdTransCat, "HOTF Update Categories")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdTransCat, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdTransCat.Location = New System.Drawing.Point(243, 20)
        Me.cmdTransCat.Name = "cmdTransCat"
        Me.HelpProvider1.SetShowHelp(Me.cmdTransCat, True)
        Me.cmdTransCat.Size = New System.Drawing.Size(23, 23)
        Me.cmdTransCat.TabIndex = 60
        Me.cmdTransCat.Text = "<"
        Me.ToolTip1.SetToolTip(Me.cmdTransCat, "Copy used categories to control file")
        Me.cmdTransCat.UseVisualStyleBackColor = True
        '
        'cmdUsedText
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdUsedText, "HOTF Update Text Style")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdUsedText, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdUsedText.Location = New System.Drawing.Point(265, 74)
        Me.cmdUsedText.Name = "cmdUsedText"
        Me.HelpProvider1.SetShowHelp(Me.cmdUsedText, True)
        Me.cmdUsedText.Size = New System.Drawing.Size(46, 23)
        Me.cmdUsedText.TabIndex = 68
        Me.cmdUsedText.Text = "Used"
        Me.ToolTip1.SetToolTip(Me.cmdUsedText, "Generate a list of used text styles")
        Me.cmdUsedText.UseVisualStyleBackColor = True
        '
        'cbCommonCats
        '
        Me.cbCommonCats.AutoSize = True
        Me.cbCommonCats.Checked = True
        Me.cbCommonCats.CheckState = System.Windows.Forms.CheckState.Checked
        Me.HelpProvider1.SetHelpKeyword(Me.cbCommonCats, "HOTF Update Categories")
        Me.HelpProvider1.SetHelpNavigator(Me.cbCommonCats, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbCommonCats.Location = New System.Drawing.Point(322, 40)
        Me.cbCommonCats.Name = "cbCommonCats"
        Me.HelpProvider1.SetShowHelp(Me.cbCommonCats, True)
        Me.cbCommonCats.Size = New System.Drawing.Size(114, 17)
        Me.cbCommonCats.TabIndex = 62
        Me.cbCommonCats.Text = "Most used settings"
        Me.ToolTip1.SetToolTip(Me.cbCommonCats, "Only list the most commonly used category or material settings")
        Me.cbCommonCats.UseVisualStyleBackColor = True
        '
        'tbsharedParFile
        '
        Me.HelpProvider1.SetHelpKeyword(Me.tbsharedParFile, "HOTF Shared Parameters")
        Me.HelpProvider1.SetHelpNavigator(Me.tbsharedParFile, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.tbsharedParFile.Location = New System.Drawing.Point(32, 177)
        Me.tbsharedParFile.Name = "tbsharedParFile"
        Me.tbsharedParFile.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.HelpProvider1.SetShowHelp(Me.tbsharedParFile, True)
        Me.tbsharedParFile.Size = New System.Drawing.Size(280, 20)
        Me.tbsharedParFile.TabIndex = 61
        Me.tbsharedParFile.Text = "Shared Par file"
        Me.ToolTip1.SetToolTip(Me.tbsharedParFile, "Shared Parameter Definition File")
        '
        'cmdBrowsesharedParFile
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdBrowsesharedParFile, "HOTF Shared Parameters")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdBrowsesharedParFile, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdBrowsesharedParFile.Location = New System.Drawing.Point(311, 175)
        Me.cmdBrowsesharedParFile.Name = "cmdBrowsesharedParFile"
        Me.HelpProvider1.SetShowHelp(Me.cmdBrowsesharedParFile, True)
        Me.cmdBrowsesharedParFile.Size = New System.Drawing.Size(26, 23)
        Me.cmdBrowsesharedParFile.TabIndex = 60
        Me.cmdBrowsesharedParFile.Text = "...."
        Me.ToolTip1.SetToolTip(Me.cmdBrowsesharedParFile, "Browse to shared parameter file used for add/replace operations")
        Me.cmdBrowsesharedParFile.UseVisualStyleBackColor = True
        '
        'cmdOpenPar
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdOpenPar, "HOTF Shared Parameters")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdOpenPar, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdOpenPar.Location = New System.Drawing.Point(199, 215)
        Me.cmdOpenPar.Name = "cmdOpenPar"
        Me.HelpProvider1.SetShowHelp(Me.cmdOpenPar, True)
        Me.cmdOpenPar.Size = New System.Drawing.Size(46, 23)
        Me.cmdOpenPar.TabIndex = 60
        Me.cmdOpenPar.Text = "Open"
        Me.ToolTip1.SetToolTip(Me.cmdOpenPar, "Open parameter control file")
        Me.cmdOpenPar.UseVisualStyleBackColor = True
        '
        'cmdUsedPar
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdUsedPar, "HOTF Shared Parameters")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdUsedPar, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdUsedPar.Location = New System.Drawing.Point(266, 215)
        Me.cmdUsedPar.Name = "cmdUsedPar"
        Me.HelpProvider1.SetShowHelp(Me.cmdUsedPar, True)
        Me.cmdUsedPar.Size = New System.Drawing.Size(46, 23)
        Me.cmdUsedPar.TabIndex = 59
        Me.cmdUsedPar.Text = "Used"
        Me.ToolTip1.SetToolTip(Me.cmdUsedPar, "Generate a list of used Parameters")
        Me.cmdUsedPar.UseVisualStyleBackColor = True
        '
        'cbUpdPar
        '
        Me.cbUpdPar.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbUpdPar, "HOTF Shared Parameters")
        Me.HelpProvider1.SetHelpNavigator(Me.cbUpdPar, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbUpdPar.Location = New System.Drawing.Point(31, 215)
        Me.cbUpdPar.Name = "cbUpdPar"
        Me.HelpProvider1.SetShowHelp(Me.cbUpdPar, True)
        Me.cbUpdPar.Size = New System.Drawing.Size(159, 17)
        Me.cbUpdPar.TabIndex = 58
        Me.cbUpdPar.Text = "Add/Rename/Replace Pars"
        Me.ToolTip1.SetToolTip(Me.cbUpdPar, "Carry out parameter operations")
        Me.cbUpdPar.UseVisualStyleBackColor = True
        '
        'cmdANZRS
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdANZRS, "HOTF Shared Parameters")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdANZRS, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdANZRS.Location = New System.Drawing.Point(336, 175)
        Me.cmdANZRS.Name = "cmdANZRS"
        Me.HelpProvider1.SetShowHelp(Me.cmdANZRS, True)
        Me.cmdANZRS.Size = New System.Drawing.Size(55, 23)
        Me.cmdANZRS.TabIndex = 56
        Me.cmdANZRS.Text = "ANZRS"
        Me.ToolTip1.SetToolTip(Me.cmdANZRS, "Set shared parameter file to ANZRS Architectural shared parameter file")
        Me.cmdANZRS.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.Label1, "HEAD OF THE FAMILY,")
        Me.HelpProvider1.SetHelpNavigator(Me.Label1, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Label1.Location = New System.Drawing.Point(6, 158)
        Me.Label1.Name = "Label1"
        Me.HelpProvider1.SetShowHelp(Me.Label1, True)
        Me.Label1.Size = New System.Drawing.Size(111, 13)
        Me.Label1.TabIndex = 31
        Me.Label1.Text = "Shared Parameter File"
        '
        'cbUpdFamPars
        '
        Me.cbUpdFamPars.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbUpdFamPars, "HOTF Family Specific Par Values")
        Me.HelpProvider1.SetHelpNavigator(Me.cbUpdFamPars, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbUpdFamPars.Location = New System.Drawing.Point(29, 53)
        Me.cbUpdFamPars.Name = "cbUpdFamPars"
        Me.HelpProvider1.SetShowHelp(Me.cbUpdFamPars, True)
        Me.cbUpdFamPars.Size = New System.Drawing.Size(150, 17)
        Me.cbUpdFamPars.TabIndex = 88
        Me.cbUpdFamPars.Text = "Family Specific Par Values"
        Me.ToolTip1.SetToolTip(Me.cbUpdFamPars, resources.GetString("cbUpdFamPars.ToolTip"))
        Me.cbUpdFamPars.UseVisualStyleBackColor = True
        '
        'cmdTransFamPars
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdTransFamPars, "HOTF Family Specific Par Values")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdTransFamPars, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdTransFamPars.Location = New System.Drawing.Point(242, 49)
        Me.cmdTransFamPars.Name = "cmdTransFamPars"
        Me.HelpProvider1.SetShowHelp(Me.cmdTransFamPars, True)
        Me.cmdTransFamPars.Size = New System.Drawing.Size(23, 23)
        Me.cmdTransFamPars.TabIndex = 87
        Me.cmdTransFamPars.Text = "<"
        Me.ToolTip1.SetToolTip(Me.cmdTransFamPars, "Copy used parameters to control file")
        Me.cmdTransFamPars.UseVisualStyleBackColor = True
        '
        'cmdOpenFamPars
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdOpenFamPars, "HOTF Family Specific Par Values")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdOpenFamPars, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdOpenFamPars.Location = New System.Drawing.Point(197, 49)
        Me.cmdOpenFamPars.Name = "cmdOpenFamPars"
        Me.HelpProvider1.SetShowHelp(Me.cmdOpenFamPars, True)
        Me.cmdOpenFamPars.Size = New System.Drawing.Size(46, 23)
        Me.cmdOpenFamPars.TabIndex = 86
        Me.cmdOpenFamPars.Text = "Open"
        Me.ToolTip1.SetToolTip(Me.cmdOpenFamPars, "Open family file specific parameter value control file")
        Me.cmdOpenFamPars.UseVisualStyleBackColor = True
        '
        'cmdUsedFamPars
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdUsedFamPars, "HOTF Family Specific Par Values")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdUsedFamPars, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdUsedFamPars.Location = New System.Drawing.Point(264, 49)
        Me.cmdUsedFamPars.Name = "cmdUsedFamPars"
        Me.HelpProvider1.SetShowHelp(Me.cmdUsedFamPars, True)
        Me.cmdUsedFamPars.Size = New System.Drawing.Size(46, 23)
        Me.cmdUsedFamPars.TabIndex = 85
        Me.cmdUsedFamPars.Text = "Used"
        Me.ToolTip1.SetToolTip(Me.cmdUsedFamPars, "Generate a list of files to have parameter values updated")
        Me.cmdUsedFamPars.UseVisualStyleBackColor = True
        '
        'cmdTransFilePars
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdTransFilePars, "HOTF File Specific Parameter Values")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdTransFilePars, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdTransFilePars.Location = New System.Drawing.Point(243, 19)
        Me.cmdTransFilePars.Name = "cmdTransFilePars"
        Me.HelpProvider1.SetShowHelp(Me.cmdTransFilePars, True)
        Me.cmdTransFilePars.Size = New System.Drawing.Size(23, 23)
        Me.cmdTransFilePars.TabIndex = 83
        Me.cmdTransFilePars.Text = "<"
        Me.ToolTip1.SetToolTip(Me.cmdTransFilePars, "Copy used parameters to control file")
        Me.cmdTransFilePars.UseVisualStyleBackColor = True
        '
        'cmdOpenFilePars
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdOpenFilePars, "HOTF File Specific Parameter Values")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdOpenFilePars, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdOpenFilePars.Location = New System.Drawing.Point(198, 19)
        Me.cmdOpenFilePars.Name = "cmdOpenFilePars"
        Me.HelpProvider1.SetShowHelp(Me.cmdOpenFilePars, True)
        Me.cmdOpenFilePars.Size = New System.Drawing.Size(46, 23)
        Me.cmdOpenFilePars.TabIndex = 82
        Me.cmdOpenFilePars.Text = "Open"
        Me.ToolTip1.SetToolTip(Me.cmdOpenFilePars, "Open file specific parameter value control file")
        Me.cmdOpenFilePars.UseVisualStyleBackColor = True
        '
        'cmdUsedFilePars
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdUsedFilePars, "HOTF File Specific Parameter Values")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdUsedFilePars, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdUsedFilePars.Location = New System.Drawing.Point(265, 19)
        Me.cmdUsedFilePars.Name = "cmdUsedFilePars"
        Me.HelpProvider1.SetShowHelp(Me.cmdUsedFilePars, True)
        Me.cmdUsedFilePars.Size = New System.Drawing.Size(46, 23)
        Me.cmdUsedFilePars.TabIndex = 81
        Me.cmdUsedFilePars.Text = "Used"
        Me.ToolTip1.SetToolTip(Me.cmdUsedFilePars, "Generate a list of files to have parameter values updated")
        Me.cmdUsedFilePars.UseVisualStyleBackColor = True
        '
        'cbUpdFilePars
        '
        Me.cbUpdFilePars.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbUpdFilePars, "HOTF File Specific Parameter Values")
        Me.HelpProvider1.SetHelpNavigator(Me.cbUpdFilePars, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbUpdFilePars.Location = New System.Drawing.Point(30, 19)
        Me.cbUpdFilePars.Name = "cbUpdFilePars"
        Me.HelpProvider1.SetShowHelp(Me.cbUpdFilePars, True)
        Me.cbUpdFilePars.Size = New System.Drawing.Size(137, 17)
        Me.cbUpdFilePars.TabIndex = 80
        Me.cbUpdFilePars.Text = "File Specific Par Values"
        Me.ToolTip1.SetToolTip(Me.cbUpdFilePars, resources.GetString("cbUpdFilePars.ToolTip"))
        Me.cbUpdFilePars.UseVisualStyleBackColor = True
        '
        'cbSaveNested
        '
        Me.cbSaveNested.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbSaveNested, "HOTF Save Nested Families")
        Me.HelpProvider1.SetHelpNavigator(Me.cbSaveNested, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbSaveNested.Location = New System.Drawing.Point(30, 119)
        Me.cbSaveNested.Name = "cbSaveNested"
        Me.HelpProvider1.SetShowHelp(Me.cbSaveNested, True)
        Me.cbSaveNested.Size = New System.Drawing.Size(128, 17)
        Me.cbSaveNested.TabIndex = 84
        Me.cbSaveNested.Text = "Save Nested Families"
        Me.ToolTip1.SetToolTip(Me.cbSaveNested, "Save all nested families to a ""Nested Families"" folder" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "in the ""Family Folder"".")
        Me.cbSaveNested.UseVisualStyleBackColor = True
        '
        'tbDirControl
        '
        Me.HelpProvider1.SetHelpKeyword(Me.tbDirControl, "HOTF Control Files Folder")
        Me.HelpProvider1.SetHelpNavigator(Me.tbDirControl, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.tbDirControl.Location = New System.Drawing.Point(137, 24)
        Me.tbDirControl.Name = "tbDirControl"
        Me.tbDirControl.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HelpProvider1.SetShowHelp(Me.tbDirControl, True)
        Me.tbDirControl.Size = New System.Drawing.Size(257, 20)
        Me.tbDirControl.TabIndex = 78
        Me.tbDirControl.Text = "c:\temp\test"
        Me.ToolTip1.SetToolTip(Me.tbDirControl, "The folder to use to store the control files")
        '
        'cmdDirControl
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdDirControl, "HOTF Control Files Folder")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdDirControl, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdDirControl.Location = New System.Drawing.Point(400, 22)
        Me.cmdDirControl.Name = "cmdDirControl"
        Me.HelpProvider1.SetShowHelp(Me.cmdDirControl, True)
        Me.cmdDirControl.Size = New System.Drawing.Size(28, 23)
        Me.cmdDirControl.TabIndex = 77
        Me.cmdDirControl.Text = "...."
        Me.ToolTip1.SetToolTip(Me.cmdDirControl, "Browse to family folder")
        Me.cmdDirControl.UseVisualStyleBackColor = True
        '
        'cmdOpenRename
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdOpenRename, "HOTF Prefix File Names")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdOpenRename, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdOpenRename.Location = New System.Drawing.Point(198, 137)
        Me.cmdOpenRename.Name = "cmdOpenRename"
        Me.HelpProvider1.SetShowHelp(Me.cmdOpenRename, True)
        Me.cmdOpenRename.Size = New System.Drawing.Size(46, 23)
        Me.cmdOpenRename.TabIndex = 70
        Me.cmdOpenRename.Text = "Open"
        Me.ToolTip1.SetToolTip(Me.cmdOpenRename, "Open renaming definition file")
        Me.cmdOpenRename.UseVisualStyleBackColor = True
        '
        'tb3dView
        '
        Me.HelpProvider1.SetHelpKeyword(Me.tb3dView, "HOTF Generate 3d/2d Icon")
        Me.HelpProvider1.SetHelpNavigator(Me.tb3dView, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.HelpProvider1.SetHelpString(Me.tb3dView, "")
        Me.tb3dView.Location = New System.Drawing.Point(199, 72)
        Me.tb3dView.Name = "tb3dView"
        Me.HelpProvider1.SetShowHelp(Me.tb3dView, True)
        Me.tb3dView.Size = New System.Drawing.Size(112, 20)
        Me.tb3dView.TabIndex = 53
        Me.tb3dView.Text = "PreviewIcon"
        Me.ToolTip1.SetToolTip(Me.tb3dView, "Name of preview view")
        '
        'cbRename
        '
        Me.cbRename.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbRename, "HOTF Prefix File Names")
        Me.HelpProvider1.SetHelpNavigator(Me.cbRename, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbRename.Location = New System.Drawing.Point(30, 143)
        Me.cbRename.Name = "cbRename"
        Me.HelpProvider1.SetShowHelp(Me.cbRename, True)
        Me.cbRename.Size = New System.Drawing.Size(102, 17)
        Me.cbRename.TabIndex = 57
        Me.cbRename.Text = "Prefix file names"
        Me.ToolTip1.SetToolTip(Me.cbRename, "Prefix file name with ANZRS functional type")
        Me.cbRename.UseVisualStyleBackColor = True
        '
        'cmdCleanup
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdCleanup, "HOTF Cleanup")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdCleanup, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdCleanup.Location = New System.Drawing.Point(342, 62)
        Me.cmdCleanup.Name = "cmdCleanup"
        Me.HelpProvider1.SetShowHelp(Me.cmdCleanup, True)
        Me.cmdCleanup.Size = New System.Drawing.Size(115, 23)
        Me.cmdCleanup.TabIndex = 58
        Me.cmdCleanup.Text = "Cleanup *.00??.rfa"
        Me.ToolTip1.SetToolTip(Me.cmdCleanup, "Delete all *.00??.rfa files in Family Folder")
        Me.cmdCleanup.UseVisualStyleBackColor = True
        '
        'cbDet4
        '
        Me.cbDet4.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbDet4, "HOTF Nested Family Parameters")
        Me.HelpProvider1.SetHelpNavigator(Me.cbDet4, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbDet4.Location = New System.Drawing.Point(74, 161)
        Me.cbDet4.Name = "cbDet4"
        Me.HelpProvider1.SetShowHelp(Me.cbDet4, True)
        Me.cbDet4.Size = New System.Drawing.Size(157, 18)
        Me.cbDet4.TabIndex = 59
        Me.cbDet4.Text = "Nested Family Parameters"
        Me.ToolTip1.SetToolTip(Me.cbDet4, "List nested family parameters and values")
        Me.cbDet4.UseCompatibleTextRendering = True
        Me.cbDet4.UseVisualStyleBackColor = True
        '
        'cbDisable
        '
        Me.cbDisable.AutoSize = True
        Me.cbDisable.Checked = True
        Me.cbDisable.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbDisable.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbDisable.ForeColor = System.Drawing.Color.Red
        Me.HelpProvider1.SetHelpKeyword(Me.cbDisable, "HOTF Disable Updates")
        Me.HelpProvider1.SetHelpNavigator(Me.cbDisable, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbDisable.Location = New System.Drawing.Point(30, 195)
        Me.cbDisable.Name = "cbDisable"
        Me.HelpProvider1.SetShowHelp(Me.cbDisable, True)
        Me.cbDisable.Size = New System.Drawing.Size(123, 17)
        Me.cbDisable.TabIndex = 71
        Me.cbDisable.Text = "Disable Updating"
        Me.ToolTip1.SetToolTip(Me.cbDisable, "Disable all updates. Report only.")
        Me.cbDisable.UseVisualStyleBackColor = True
        '
        'cmdWarn
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdWarn, "HOTF Warnings")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdWarn, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdWarn.Location = New System.Drawing.Point(342, 92)
        Me.cmdWarn.Name = "cmdWarn"
        Me.HelpProvider1.SetShowHelp(Me.cmdWarn, True)
        Me.cmdWarn.Size = New System.Drawing.Size(115, 23)
        Me.cmdWarn.TabIndex = 76
        Me.cmdWarn.Text = "Warnings"
        Me.ToolTip1.SetToolTip(Me.cmdWarn, "Extract warnings from report file")
        Me.cmdWarn.UseVisualStyleBackColor = True
        '
        'cmdManual
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdManual, "HOTF Manual Edit")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdManual, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdManual.Location = New System.Drawing.Point(342, 116)
        Me.cmdManual.Name = "cmdManual"
        Me.HelpProvider1.SetShowHelp(Me.cmdManual, True)
        Me.cmdManual.Size = New System.Drawing.Size(115, 23)
        Me.cmdManual.TabIndex = 77
        Me.cmdManual.Text = "Manual Edit"
        Me.ToolTip1.SetToolTip(Me.cmdManual, "Get a list of files that require manual editing")
        Me.cmdManual.UseVisualStyleBackColor = True
        '
        'cbExpert
        '
        Me.cbExpert.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbExpert, "HOTF Expert Mode")
        Me.HelpProvider1.SetHelpNavigator(Me.cbExpert, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbExpert.Location = New System.Drawing.Point(343, 195)
        Me.cbExpert.Name = "cbExpert"
        Me.HelpProvider1.SetShowHelp(Me.cbExpert, True)
        Me.cbExpert.Size = New System.Drawing.Size(86, 17)
        Me.cbExpert.TabIndex = 78
        Me.cbExpert.Text = "Expert Mode"
        Me.ToolTip1.SetToolTip(Me.cbExpert, "Enable expert mode." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "In expert mode no disabling or colour coding of " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "buttons or check" & _
                " boxes takes place based on " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "files in the control folder. This will make the dialogue " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "quicker to respond.")
        Me.cbExpert.UseVisualStyleBackColor = True
        '
        'cbRetainFileInfo
        '
        Me.cbRetainFileInfo.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbRetainFileInfo, "HOTF Retain File Properties")
        Me.HelpProvider1.SetHelpNavigator(Me.cbRetainFileInfo, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbRetainFileInfo.Location = New System.Drawing.Point(310, 141)
        Me.cbRetainFileInfo.Margin = New System.Windows.Forms.Padding(2)
        Me.cbRetainFileInfo.Name = "cbRetainFileInfo"
        Me.HelpProvider1.SetShowHelp(Me.cbRetainFileInfo, True)
        Me.cbRetainFileInfo.Size = New System.Drawing.Size(126, 17)
        Me.cbRetainFileInfo.TabIndex = 85
        Me.cbRetainFileInfo.Text = "Retain File Properties"
        Me.ToolTip1.SetToolTip(Me.cbRetainFileInfo, "Keep the current file properties, ie creation time," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "owner, permissions.")
        Me.cbRetainFileInfo.UseVisualStyleBackColor = True
        '
        'cbSavedSort
        '
        Me.cbSavedSort.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbSavedSort, "HOTF Save to Category Folders")
        Me.HelpProvider1.SetHelpNavigator(Me.cbSavedSort, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbSavedSort.Location = New System.Drawing.Point(311, 95)
        Me.cbSavedSort.Margin = New System.Windows.Forms.Padding(2)
        Me.cbSavedSort.Name = "cbSavedSort"
        Me.HelpProvider1.SetShowHelp(Me.cbSavedSort, True)
        Me.cbSavedSort.Size = New System.Drawing.Size(142, 17)
        Me.cbSavedSort.TabIndex = 86
        Me.cbSavedSort.Text = "Save to Category folders"
        Me.ToolTip1.SetToolTip(Me.cbSavedSort, "Save families to category folders eg. doors would save" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "to a doors folder.")
        Me.cbSavedSort.UseVisualStyleBackColor = True
        '
        'tbSavefolder
        '
        Me.HelpProvider1.SetHelpKeyword(Me.tbSavefolder, "HOTF Save to Category Folders")
        Me.HelpProvider1.SetHelpNavigator(Me.tbSavefolder, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.tbSavefolder.Location = New System.Drawing.Point(310, 119)
        Me.tbSavefolder.Name = "tbSavefolder"
        Me.tbSavefolder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HelpProvider1.SetShowHelp(Me.tbSavefolder, True)
        Me.tbSavefolder.Size = New System.Drawing.Size(106, 20)
        Me.tbSavefolder.TabIndex = 87
        Me.tbSavefolder.Text = "c:\temp\test"
        Me.ToolTip1.SetToolTip(Me.tbSavefolder, "The root folder to use for saving to category folders")
        '
        'cmdSortedSavefolder
        '
        Me.cmdSortedSavefolder.Location = New System.Drawing.Point(416, 116)
        Me.cmdSortedSavefolder.Name = "cmdSortedSavefolder"
        Me.cmdSortedSavefolder.Size = New System.Drawing.Size(28, 23)
        Me.cmdSortedSavefolder.TabIndex = 88
        Me.cmdSortedSavefolder.Text = "...."
        Me.ToolTip1.SetToolTip(Me.cmdSortedSavefolder, "Browse to root sorted Save folder")
        Me.cmdSortedSavefolder.UseVisualStyleBackColor = True
        '
        'cmdViewSeed
        '
        Me.cmdViewSeed.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdViewSeed.Enabled = False
        Me.HelpProvider1.SetHelpKeyword(Me.cmdViewSeed, "HOTF Generate 3d/2d Icon")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdViewSeed, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdViewSeed.Location = New System.Drawing.Point(9, 70)
        Me.cmdViewSeed.Name = "cmdViewSeed"
        Me.HelpProvider1.SetShowHelp(Me.cmdViewSeed, True)
        Me.cmdViewSeed.Size = New System.Drawing.Size(19, 19)
        Me.cmdViewSeed.TabIndex = 89
        Me.ToolTip1.SetToolTip(Me.cmdViewSeed, "Indicates if a viewSeed file is active")
        Me.cmdViewSeed.UseVisualStyleBackColor = False
        '
        'cmdHarvestPars
        '
        Me.HelpProvider1.SetHelpKeyword(Me.cmdHarvestPars, "HOTF Shared Parameters")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdHarvestPars, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdHarvestPars.Location = New System.Drawing.Point(342, 164)
        Me.cmdHarvestPars.Name = "cmdHarvestPars"
        Me.HelpProvider1.SetShowHelp(Me.cmdHarvestPars, True)
        Me.cmdHarvestPars.Size = New System.Drawing.Size(115, 23)
        Me.cmdHarvestPars.TabIndex = 90
        Me.cmdHarvestPars.Text = "Shared Parameters"
        Me.ToolTip1.SetToolTip(Me.cmdHarvestPars, "Open all the shared parameter definitions" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This can be copy an" & _
                "d pasted into your shared" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "parameter file.")
        Me.cmdHarvestPars.UseVisualStyleBackColor = True
        '
        'cbSelectFiles
        '
        Me.cbSelectFiles.AutoSize = True
        Me.cbSelectFiles.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbSelectFiles.Checked = True
        Me.cbSelectFiles.CheckState = System.Windows.Forms.CheckState.Checked
        Me.HelpProvider1.SetHelpKeyword(Me.cbSelectFiles, "HOTF Select Files")
        Me.HelpProvider1.SetHelpNavigator(Me.cbSelectFiles, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbSelectFiles.Location = New System.Drawing.Point(131, 69)
        Me.cbSelectFiles.Name = "cbSelectFiles"
        Me.HelpProvider1.SetShowHelp(Me.cbSelectFiles, True)
        Me.cbSelectFiles.Size = New System.Drawing.Size(80, 17)
        Me.cbSelectFiles.TabIndex = 91
        Me.cbSelectFiles.Text = "Select Files"
        Me.cbSelectFiles.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.cbSelectFiles, "Prompt user to select files")
        Me.cbSelectFiles.UseVisualStyleBackColor = True
        '
        'cmdSearch
        '
        Me.cmdSearch.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.HelpProvider1.SetHelpKeyword(Me.cmdSearch, "HOTF Search")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdSearch, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdSearch.Location = New System.Drawing.Point(390, 39)
        Me.cmdSearch.Name = "cmdSearch"
        Me.HelpProvider1.SetShowHelp(Me.cmdSearch, True)
        Me.cmdSearch.Size = New System.Drawing.Size(67, 23)
        Me.cmdSearch.TabIndex = 92
        Me.cmdSearch.Text = "Search"
        Me.ToolTip1.SetToolTip(Me.cmdSearch, "Search report file for a specific string")
        Me.cmdSearch.UseVisualStyleBackColor = True
        '
        'cbMetric
        '
        Me.cbMetric.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbMetric, "HOTF Metric Units / Imperial Units")
        Me.HelpProvider1.SetHelpNavigator(Me.cbMetric, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbMetric.Location = New System.Drawing.Point(198, 95)
        Me.cbMetric.Name = "cbMetric"
        Me.HelpProvider1.SetShowHelp(Me.cbMetric, True)
        Me.cbMetric.Size = New System.Drawing.Size(82, 17)
        Me.cbMetric.TabIndex = 90
        Me.cbMetric.Text = "Metric Units"
        Me.ToolTip1.SetToolTip(Me.cbMetric, "Change family units to default metric units")
        Me.cbMetric.UseVisualStyleBackColor = True
        '
        'cbImperial
        '
        Me.cbImperial.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.cbImperial, "HOTF Metric Units / Imperial Units")
        Me.HelpProvider1.SetHelpNavigator(Me.cbImperial, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cbImperial.Location = New System.Drawing.Point(197, 116)
        Me.cbImperial.Name = "cbImperial"
        Me.HelpProvider1.SetShowHelp(Me.cbImperial, True)
        Me.cbImperial.Size = New System.Drawing.Size(89, 17)
        Me.cbImperial.TabIndex = 91
        Me.cbImperial.Text = "Imperial Units"
        Me.ToolTip1.SetToolTip(Me.cbImperial, "Change family units to default imperial units")
        Me.cbImperial.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(29, 27)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(93, 13)
        Me.Label4.TabIndex = 79
        Me.Label4.Text = "Control FilesFolder"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(198, 54)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(102, 13)
        Me.Label2.TabIndex = 52
        Me.Label2.Text = "Preview View Name"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(140, 742)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(92, 23)
        Me.Cancel.TabIndex = 28
        Me.Cancel.Text = "Cancel"
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.Label3, "HOTF DIALOGUE")
        Me.HelpProvider1.SetHelpNavigator(Me.Label3, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Label3.Location = New System.Drawing.Point(18, 16)
        Me.Label3.Name = "Label3"
        Me.HelpProvider1.SetShowHelp(Me.Label3, True)
        Me.Label3.Size = New System.Drawing.Size(68, 13)
        Me.Label3.TabIndex = 70
        Me.Label3.Text = "Family Folder"
        '
        'gbSimple
        '
        Me.gbSimple.Controls.Add(Me.cbImperial)
        Me.gbSimple.Controls.Add(Me.cbMetric)
        Me.gbSimple.Controls.Add(Me.cmdViewSeed)
        Me.gbSimple.Controls.Add(Me.cmdSortedSavefolder)
        Me.gbSimple.Controls.Add(Me.tbSavefolder)
        Me.gbSimple.Controls.Add(Me.cbSavedSort)
        Me.gbSimple.Controls.Add(Me.cbRetainFileInfo)
        Me.gbSimple.Controls.Add(Me.cb3D)
        Me.gbSimple.Controls.Add(Me.cbSaveNested)
        Me.gbSimple.Controls.Add(Me.cbRename)
        Me.gbSimple.Controls.Add(Me.cbMatDel)
        Me.gbSimple.Controls.Add(Me.Label2)
        Me.gbSimple.Controls.Add(Me.tb3dView)
        Me.gbSimple.Controls.Add(Me.Label4)
        Me.gbSimple.Controls.Add(Me.cmdOpenRename)
        Me.gbSimple.Controls.Add(Me.cmdDirControl)
        Me.gbSimple.Controls.Add(Me.tbDirControl)
        Me.gbSimple.Location = New System.Drawing.Point(21, 218)
        Me.gbSimple.Name = "gbSimple"
        Me.gbSimple.Size = New System.Drawing.Size(450, 171)
        Me.gbSimple.TabIndex = 85
        Me.gbSimple.TabStop = False
        Me.gbSimple.Text = "Simple Update Options"
        '
        'gbFile
        '
        Me.gbFile.Controls.Add(Me.cbUpdFilePars)
        Me.gbFile.Controls.Add(Me.cbUpdFamPars)
        Me.gbFile.Controls.Add(Me.cmdUsedFilePars)
        Me.gbFile.Controls.Add(Me.cmdOpenFilePars)
        Me.gbFile.Controls.Add(Me.cmdTransFamPars)
        Me.gbFile.Controls.Add(Me.cmdTransFilePars)
        Me.gbFile.Controls.Add(Me.cmdUsedFamPars)
        Me.gbFile.Controls.Add(Me.cmdOpenFamPars)
        Me.gbFile.Location = New System.Drawing.Point(21, 655)
        Me.gbFile.Name = "gbFile"
        Me.gbFile.Size = New System.Drawing.Size(450, 81)
        Me.gbFile.TabIndex = 89
        Me.gbFile.TabStop = False
        Me.gbFile.Text = "File Based Parameters"
        '
        'ProcessFilesForm
        '
        Me.AcceptButton = Me.cmdAll
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(489, 777)
        Me.Controls.Add(Me.cmdSearch)
        Me.Controls.Add(Me.cbSelectFiles)
        Me.Controls.Add(Me.cmdHarvestPars)
        Me.Controls.Add(Me.gbFile)
        Me.Controls.Add(Me.gbSimple)
        Me.Controls.Add(Me.cbExpert)
        Me.Controls.Add(Me.cmdManual)
        Me.Controls.Add(Me.cmdWarn)
        Me.Controls.Add(Me.cbDisable)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cbDet4)
        Me.Controls.Add(Me.cmdCleanup)
        Me.Controls.Add(Me.gbAdvanced)
        Me.Controls.Add(Me.cmdCurrent)
        Me.Controls.Add(Me.cbDet3)
        Me.Controls.Add(Me.cmdInitReport)
        Me.Controls.Add(Me.cbDetNull)
        Me.Controls.Add(Me.cmdEditCsv)
        Me.Controls.Add(Me.cbSubdirectories)
        Me.Controls.Add(Me.cbDet2)
        Me.Controls.Add(Me.cbDet1)
        Me.Controls.Add(Me.tbDir)
        Me.Controls.Add(Me.cmdDir)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.cmdAll)
        Me.Controls.Add(Me.cmdOpenImports)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "HOTF PROCESS FAMILIES")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ProcessFilesForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "ZentaDex - Head of the Family"
        Me.gbAdvanced.ResumeLayout(False)
        Me.gbAdvanced.PerformLayout()
        Me.gbSimple.ResumeLayout(False)
        Me.gbSimple.PerformLayout()
        Me.gbFile.ResumeLayout(False)
        Me.gbFile.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
