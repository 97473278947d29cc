<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class setupPointsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(setupPointsForm))
        Me.cbFirstIsMajor = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbSuffix = New System.Windows.Forms.CheckBox()
        Me.cmdMarkAll = New System.Windows.Forms.Button()
        Me.cmdRenumber = New System.Windows.Forms.Button()
        Me.tbPrefix = New System.Windows.Forms.TextBox()
        Me.cmdLoadDefault = New System.Windows.Forms.Button()
        Me.cmdSelect = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdLoadTag = New System.Windows.Forms.Button()
        Me.cbCenter = New System.Windows.Forms.CheckBox()
        Me.cbCurves = New System.Windows.Forms.CheckBox()
        Me.rbCoarse = New System.Windows.Forms.RadioButton()
        Me.rbMedium = New System.Windows.Forms.RadioButton()
        Me.rbFine = New System.Windows.Forms.RadioButton()
        Me.cmdLoadNested = New System.Windows.Forms.Button()
        Me.ComboFam = New System.Windows.Forms.ComboBox()
        Me.cbNested = New System.Windows.Forms.CheckBox()
        Me.comboType = New System.Windows.Forms.ComboBox()
        Me.cbConcreteWalls = New System.Windows.Forms.CheckBox()
        Me.cmdImport = New System.Windows.Forms.Button()
        Me.cmdBrowseMap = New System.Windows.Forms.Button()
        Me.tbMapFile = New System.Windows.Forms.TextBox()
        Me.rbProj = New System.Windows.Forms.RadioButton()
        Me.rbSurvey = New System.Windows.Forms.RadioButton()
        Me.cmdImpEdit = New System.Windows.Forms.Button()
        Me.cmdMapEdit = New System.Windows.Forms.Button()
        Me.cmdFamFolder = New System.Windows.Forms.Button()
        Me.tbFamFolder = New System.Windows.Forms.TextBox()
        Me.cmdInitPars = New System.Windows.Forms.Button()
        Me.tbStartNo = New System.Windows.Forms.TextBox()
        Me.cmdUpdXYZ = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.cbFirstAsOrigin = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.tbImportFile = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cbFirstIsMajor
        '
        Me.cbFirstIsMajor.AutoSize = True
        Me.cbFirstIsMajor.Location = New System.Drawing.Point(16, 53)
        Me.cbFirstIsMajor.Name = "cbFirstIsMajor"
        Me.cbFirstIsMajor.Size = New System.Drawing.Size(171, 17)
        Me.cbFirstIsMajor.TabIndex = 0
        Me.cbFirstIsMajor.Text = "First point is Major Setout Point"
        Me.ToolTip1.SetToolTip(Me.cbFirstIsMajor, "Automatically place the major setout point family" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "at t" &
        "he first point of each object")
        Me.cbFirstIsMajor.UseVisualStyleBackColor = True
        '
        'cbSuffix
        '
        Me.cbSuffix.AutoSize = True
        Me.cbSuffix.Location = New System.Drawing.Point(16, 129)
        Me.cbSuffix.Name = "cbSuffix"
        Me.cbSuffix.Size = New System.Drawing.Size(93, 17)
        Me.cbSuffix.TabIndex = 6
        Me.cbSuffix.Text = "Apply as suffix"
        Me.ToolTip1.SetToolTip(Me.cbSuffix, "Apply the major point indicator text as a suffix")
        Me.cbSuffix.UseVisualStyleBackColor = True
        '
        'cmdMarkAll
        '
        Me.cmdMarkAll.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdMarkAll.Location = New System.Drawing.Point(249, 396)
        Me.cmdMarkAll.Name = "cmdMarkAll"
        Me.cmdMarkAll.Size = New System.Drawing.Size(179, 23)
        Me.cmdMarkAll.TabIndex = 2
        Me.cmdMarkAll.Text = "Mark All Items"
        Me.ToolTip1.SetToolTip(Me.cmdMarkAll, "Place setout point family at all specified points. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This can inc" &
        "lude concrete corners, centre points, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "curve points, and shared nested family locations.")
        Me.cmdMarkAll.UseVisualStyleBackColor = True
        '
        'cmdRenumber
        '
        Me.cmdRenumber.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdRenumber.Location = New System.Drawing.Point(249, 338)
        Me.cmdRenumber.Name = "cmdRenumber"
        Me.cmdRenumber.Size = New System.Drawing.Size(179, 23)
        Me.cmdRenumber.TabIndex = 3
        Me.cmdRenumber.Text = "Renumber / Update setout Points. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Markers will be renumbered" &
        ", XYZ coordinates " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "will also be updated."
        Me.ToolTip1.SetToolTip(Me.cmdRenumber, "Renumber and update setout points after major /minor " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "setout points have been redefined." &
        " " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Update coordinates if project location has altered.")
        Me.cmdRenumber.UseVisualStyleBackColor = True
        '
        'tbPrefix
        '
        Me.tbPrefix.Location = New System.Drawing.Point(16, 103)
        Me.tbPrefix.Name = "tbPrefix"
        Me.tbPrefix.Size = New System.Drawing.Size(66, 20)
        Me.tbPrefix.TabIndex = 4
        Me.tbPrefix.Text = "SOP"
        Me.ToolTip1.SetToolTip(Me.tbPrefix, "Text prefix value for Major points")
        '
        'cmdLoadDefault
        '
        Me.cmdLoadDefault.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdLoadDefault.Location = New System.Drawing.Point(15, 22)
        Me.cmdLoadDefault.Name = "cmdLoadDefault"
        Me.cmdLoadDefault.Size = New System.Drawing.Size(174, 23)
        Me.cmdLoadDefault.TabIndex = 13
        Me.cmdLoadDefault.Text = "Load Default Family"
        Me.ToolTip1.SetToolTip(Me.cmdLoadDefault, "Load the default Generic ""SetoutPoint"" family used for" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "marking concrete" &
        " corners.")
        Me.cmdLoadDefault.UseVisualStyleBackColor = True
        '
        'cmdSelect
        '
        Me.cmdSelect.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdSelect.Location = New System.Drawing.Point(249, 367)
        Me.cmdSelect.Name = "cmdSelect"
        Me.cmdSelect.Size = New System.Drawing.Size(179, 23)
        Me.cmdSelect.TabIndex = 14
        Me.cmdSelect.Text = "Mark Item"
        Me.ToolTip1.SetToolTip(Me.cmdSelect, "Select an item for marking")
        Me.cmdSelect.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(360, 481)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(84, 23)
        Me.cmdCancel.TabIndex = 15
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdLoadTag
        '
        Me.cmdLoadTag.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdLoadTag.Location = New System.Drawing.Point(15, 51)
        Me.cmdLoadTag.Name = "cmdLoadTag"
        Me.cmdLoadTag.Size = New System.Drawing.Size(174, 23)
        Me.cmdLoadTag.TabIndex = 16
        Me.cmdLoadTag.Text = "Load Default Tag"
        Me.ToolTip1.SetToolTip(Me.cmdLoadTag, "Load the default tag family for SetoutPoints")
        Me.cmdLoadTag.UseVisualStyleBackColor = True
        '
        'cbCenter
        '
        Me.cbCenter.AutoSize = True
        Me.cbCenter.Location = New System.Drawing.Point(16, 167)
        Me.cbCenter.Name = "cbCenter"
        Me.cbCenter.Size = New System.Drawing.Size(89, 17)
        Me.cbCenter.TabIndex = 18
        Me.cbCenter.Text = "Mark Centers"
        Me.ToolTip1.SetToolTip(Me.cbCenter, "Mark Center points of curves")
        Me.cbCenter.UseVisualStyleBackColor = True
        '
        'cbCurves
        '
        Me.cbCurves.AutoSize = True
        Me.cbCurves.Location = New System.Drawing.Point(37, 190)
        Me.cbCurves.Name = "cbCurves"
        Me.cbCurves.Size = New System.Drawing.Size(86, 17)
        Me.cbCurves.TabIndex = 19
        Me.cbCurves.Text = "Mark Curves"
        Me.ToolTip1.SetToolTip(Me.cbCurves, "Mark points on curves")
        Me.cbCurves.UseVisualStyleBackColor = True
        '
        'rbCoarse
        '
        Me.rbCoarse.AutoSize = True
        Me.rbCoarse.Location = New System.Drawing.Point(37, 214)
        Me.rbCoarse.Name = "rbCoarse"
        Me.rbCoarse.Size = New System.Drawing.Size(58, 17)
        Me.rbCoarse.TabIndex = 20
        Me.rbCoarse.TabStop = True
        Me.rbCoarse.Text = "Coarse"
        Me.ToolTip1.SetToolTip(Me.rbCoarse, "Do coarse setout of points on curve")
        Me.rbCoarse.UseVisualStyleBackColor = True
        '
        'rbMedium
        '
        Me.rbMedium.AutoSize = True
        Me.rbMedium.Location = New System.Drawing.Point(37, 233)
        Me.rbMedium.Name = "rbMedium"
        Me.rbMedium.Size = New System.Drawing.Size(62, 17)
        Me.rbMedium.TabIndex = 21
        Me.rbMedium.TabStop = True
        Me.rbMedium.Text = "Medium"
        Me.ToolTip1.SetToolTip(Me.rbMedium, "Do medium setout of points on curve")
        Me.rbMedium.UseVisualStyleBackColor = True
        '
        'rbFine
        '
        Me.rbFine.AutoSize = True
        Me.rbFine.Location = New System.Drawing.Point(37, 254)
        Me.rbFine.Name = "rbFine"
        Me.rbFine.Size = New System.Drawing.Size(45, 17)
        Me.rbFine.TabIndex = 22
        Me.rbFine.TabStop = True
        Me.rbFine.Text = "Fine"
        Me.ToolTip1.SetToolTip(Me.rbFine, "Do fine setout of points on curve")
        Me.rbFine.UseVisualStyleBackColor = True
        '
        'cmdLoadNested
        '
        Me.cmdLoadNested.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdLoadNested.Location = New System.Drawing.Point(15, 80)
        Me.cmdLoadNested.Name = "cmdLoadNested"
        Me.cmdLoadNested.Size = New System.Drawing.Size(174, 23)
        Me.cmdLoadNested.TabIndex = 28
        Me.cmdLoadNested.Text = "Load Default Nested Family"
        Me.ToolTip1.SetToolTip(Me.cmdLoadNested, "Load the default shared nested point family" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "No" &
        "rmally you should only load this into a family.")
        Me.cmdLoadNested.UseVisualStyleBackColor = True
        '
        'ComboFam
        '
        Me.ComboFam.FormattingEnabled = True
        Me.ComboFam.Location = New System.Drawing.Point(18, 58)
        Me.ComboFam.Name = "ComboFam"
        Me.ComboFam.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboFam.Size = New System.Drawing.Size(171, 21)
        Me.ComboFam.Sorted = True
        Me.ComboFam.TabIndex = 29
        Me.ToolTip1.SetToolTip(Me.ComboFam, "Pick the shared nested point family")
        '
        'cbNested
        '
        Me.cbNested.AutoSize = True
        Me.cbNested.Location = New System.Drawing.Point(18, 21)
        Me.cbNested.Name = "cbNested"
        Me.cbNested.Size = New System.Drawing.Size(141, 17)
        Me.cbNested.TabIndex = 30
        Me.cbNested.Text = "Process Nested Families"
        Me.ToolTip1.SetToolTip(Me.cbNested, "Process shared nested families")
        Me.cbNested.UseVisualStyleBackColor = True
        '
        'comboType
        '
        Me.comboType.FormattingEnabled = True
        Me.comboType.Location = New System.Drawing.Point(18, 97)
        Me.comboType.Name = "comboType"
        Me.comboType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.comboType.Size = New System.Drawing.Size(171, 21)
        Me.comboType.Sorted = True
        Me.comboType.TabIndex = 32
        Me.ToolTip1.SetToolTip(Me.comboType, "Pick the shared nested point family")
        '
        'cbConcreteWalls
        '
        Me.cbConcreteWalls.AutoSize = True
        Me.cbConcreteWalls.BackColor = System.Drawing.Color.Orange
        Me.cbConcreteWalls.Location = New System.Drawing.Point(16, 22)
        Me.cbConcreteWalls.Name = "cbConcreteWalls"
        Me.cbConcreteWalls.Size = New System.Drawing.Size(156, 17)
        Me.cbConcreteWalls.TabIndex = 33
        Me.cbConcreteWalls.Text = "Include any Concrete Walls"
        Me.ToolTip1.SetToolTip(Me.cbConcreteWalls, "Apart from processing all STRUCTURAL concrete" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "items in the project al" &
        "so process any walls with " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "concrete layers. ")
        Me.cbConcreteWalls.UseVisualStyleBackColor = False
        '
        'cmdImport
        '
        Me.cmdImport.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdImport.Location = New System.Drawing.Point(261, 349)
        Me.cmdImport.Name = "cmdImport"
        Me.cmdImport.Size = New System.Drawing.Size(179, 23)
        Me.cmdImport.TabIndex = 37
        Me.cmdImport.Text = "Import points"
        Me.ToolTip1.SetToolTip(Me.cmdImport, "Use an Excel file with X,Y,Z coordinates and place" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "markers at these l" &
        "ocations.")
        Me.cmdImport.UseVisualStyleBackColor = True
        '
        'cmdBrowseMap
        '
        Me.cmdBrowseMap.Location = New System.Drawing.Point(368, 124)
        Me.cmdBrowseMap.Name = "cmdBrowseMap"
        Me.cmdBrowseMap.Size = New System.Drawing.Size(27, 23)
        Me.cmdBrowseMap.TabIndex = 43
        Me.cmdBrowseMap.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmdBrowseMap, "Select Code Mapping File")
        Me.cmdBrowseMap.UseVisualStyleBackColor = True
        '
        'tbMapFile
        '
        Me.tbMapFile.Location = New System.Drawing.Point(28, 124)
        Me.tbMapFile.Name = "tbMapFile"
        Me.tbMapFile.Size = New System.Drawing.Size(333, 20)
        Me.tbMapFile.TabIndex = 42
        Me.ToolTip1.SetToolTip(Me.tbMapFile, "This file maps Total Station codes to specific family " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "symbols. ")
        '
        'rbProj
        '
        Me.rbProj.AutoSize = True
        Me.rbProj.Location = New System.Drawing.Point(28, 217)
        Me.rbProj.Name = "rbProj"
        Me.rbProj.Size = New System.Drawing.Size(117, 17)
        Me.rbProj.TabIndex = 44
        Me.rbProj.TabStop = True
        Me.rbProj.Text = "Project Coordinates"
        Me.ToolTip1.SetToolTip(Me.rbProj, "Points in the file are based on the project 0,0,0")
        Me.rbProj.UseVisualStyleBackColor = True
        '
        'rbSurvey
        '
        Me.rbSurvey.AutoSize = True
        Me.rbSurvey.Location = New System.Drawing.Point(28, 250)
        Me.rbSurvey.Name = "rbSurvey"
        Me.rbSurvey.Size = New System.Drawing.Size(144, 17)
        Me.rbSurvey.TabIndex = 45
        Me.rbSurvey.TabStop = True
        Me.rbSurvey.Text = "Survey Point Coordinates"
        Me.ToolTip1.SetToolTip(Me.rbSurvey, "Points in the file are based on the Site Survey 0,0,0")
        Me.rbSurvey.UseVisualStyleBackColor = True
        '
        'cmdImpEdit
        '
        Me.cmdImpEdit.Location = New System.Drawing.Point(401, 36)
        Me.cmdImpEdit.Name = "cmdImpEdit"
        Me.cmdImpEdit.Size = New System.Drawing.Size(39, 23)
        Me.cmdImpEdit.TabIndex = 46
        Me.cmdImpEdit.Text = "Edit"
        Me.ToolTip1.SetToolTip(Me.cmdImpEdit, "Open file for editting")
        Me.cmdImpEdit.UseVisualStyleBackColor = True
        '
        'cmdMapEdit
        '
        Me.cmdMapEdit.Location = New System.Drawing.Point(401, 124)
        Me.cmdMapEdit.Name = "cmdMapEdit"
        Me.cmdMapEdit.Size = New System.Drawing.Size(39, 23)
        Me.cmdMapEdit.TabIndex = 47
        Me.cmdMapEdit.Text = "Edit"
        Me.ToolTip1.SetToolTip(Me.cmdMapEdit, "Open file for editting")
        Me.cmdMapEdit.UseVisualStyleBackColor = True
        '
        'cmdFamFolder
        '
        Me.cmdFamFolder.Location = New System.Drawing.Point(368, 177)
        Me.cmdFamFolder.Name = "cmdFamFolder"
        Me.cmdFamFolder.Size = New System.Drawing.Size(27, 23)
        Me.cmdFamFolder.TabIndex = 50
        Me.cmdFamFolder.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmdFamFolder, "Select Code Mapping File")
        Me.cmdFamFolder.UseVisualStyleBackColor = True
        '
        'tbFamFolder
        '
        Me.tbFamFolder.Location = New System.Drawing.Point(28, 177)
        Me.tbFamFolder.Name = "tbFamFolder"
        Me.tbFamFolder.Size = New System.Drawing.Size(333, 20)
        Me.tbFamFolder.TabIndex = 49
        Me.ToolTip1.SetToolTip(Me.tbFamFolder, "Folder containing families referred to in the code mapping file." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "" &
        "This is only important if the families are not already loaded in the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "current project.")
        '
        'cmdInitPars
        '
        Me.cmdInitPars.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdInitPars.Location = New System.Drawing.Point(15, 112)
        Me.cmdInitPars.Name = "cmdInitPars"
        Me.cmdInitPars.Size = New System.Drawing.Size(174, 23)
        Me.cmdInitPars.TabIndex = 53
        Me.cmdInitPars.Text = "Load Parameters"
        Me.ToolTip1.SetToolTip(Me.cmdInitPars, resources.GetString("cmdInitPars.ToolTip"))
        Me.cmdInitPars.UseVisualStyleBackColor = True
        '
        'tbStartNo
        '
        Me.tbStartNo.Location = New System.Drawing.Point(111, 103)
        Me.tbStartNo.Name = "tbStartNo"
        Me.tbStartNo.Size = New System.Drawing.Size(66, 20)
        Me.tbStartNo.TabIndex = 34
        Me.tbStartNo.Text = "1"
        Me.ToolTip1.SetToolTip(Me.tbStartNo, "Starting Number for Major points")
        '
        'cmdUpdXYZ
        '
        Me.cmdUpdXYZ.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdUpdXYZ.Location = New System.Drawing.Point(249, 309)
        Me.cmdUpdXYZ.Name = "cmdUpdXYZ"
        Me.cmdUpdXYZ.Size = New System.Drawing.Size(179, 23)
        Me.cmdUpdXYZ.TabIndex = 36
        Me.cmdUpdXYZ.Text = "Update marker coordinates"
        Me.ToolTip1.SetToolTip(Me.cmdUpdXYZ, "Update XYZ coordinates of markers. Marker identifiers" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "wi" &
        "ll remain unchanged.")
        Me.cmdUpdXYZ.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 83)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(139, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Major Point Prefix / Start No"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(18, 43)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(76, 13)
        Me.Label5.TabIndex = 25
        Me.Label5.Text = " - Family Name"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(18, 82)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(71, 13)
        Me.Label6.TabIndex = 31
        Me.Label6.Text = " - Type Name"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.tbStartNo)
        Me.GroupBox1.Controls.Add(Me.cbConcreteWalls)
        Me.GroupBox1.Controls.Add(Me.cbFirstIsMajor)
        Me.GroupBox1.Controls.Add(Me.tbPrefix)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.cbSuffix)
        Me.GroupBox1.Controls.Add(Me.cbCenter)
        Me.GroupBox1.Controls.Add(Me.cbCurves)
        Me.GroupBox1.Controls.Add(Me.rbCoarse)
        Me.GroupBox1.Controls.Add(Me.rbFine)
        Me.GroupBox1.Controls.Add(Me.rbMedium)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 9)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(202, 290)
        Me.GroupBox1.TabIndex = 33
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Concrete Processing Options"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.comboType)
        Me.GroupBox2.Controls.Add(Me.ComboFam)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.cbNested)
        Me.GroupBox2.Location = New System.Drawing.Point(234, 10)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(206, 131)
        Me.GroupBox2.TabIndex = 34
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Shared Nested Family Processing"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cmdInitPars)
        Me.GroupBox3.Controls.Add(Me.cmdLoadNested)
        Me.GroupBox3.Controls.Add(Me.cmdLoadDefault)
        Me.GroupBox3.Controls.Add(Me.cmdLoadTag)
        Me.GroupBox3.Location = New System.Drawing.Point(234, 148)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(206, 151)
        Me.GroupBox3.TabIndex = 35
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Default SetoutPoint Families"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(463, 463)
        Me.TabControl1.TabIndex = 38
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.cmdUpdXYZ)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Controls.Add(Me.cmdSelect)
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Controls.Add(Me.cmdRenumber)
        Me.TabPage1.Controls.Add(Me.cmdMarkAll)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(455, 437)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Mark Points"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.cbFirstAsOrigin)
        Me.TabPage2.Controls.Add(Me.cmdFamFolder)
        Me.TabPage2.Controls.Add(Me.tbFamFolder)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Controls.Add(Me.cmdMapEdit)
        Me.TabPage2.Controls.Add(Me.cmdImpEdit)
        Me.TabPage2.Controls.Add(Me.rbSurvey)
        Me.TabPage2.Controls.Add(Me.rbProj)
        Me.TabPage2.Controls.Add(Me.cmdBrowseMap)
        Me.TabPage2.Controls.Add(Me.tbMapFile)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.cmdBrowse)
        Me.TabPage2.Controls.Add(Me.tbImportFile)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Controls.Add(Me.cmdImport)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(455, 437)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Import Points"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'cbFirstAsOrigin
        '
        Me.cbFirstAsOrigin.AutoSize = True
        Me.cbFirstAsOrigin.Location = New System.Drawing.Point(41, 62)
        Me.cbFirstAsOrigin.Name = "cbFirstAsOrigin"
        Me.cbFirstAsOrigin.Size = New System.Drawing.Size(116, 17)
        Me.cbFirstAsOrigin.TabIndex = 51
        Me.cbFirstAsOrigin.Text = "First Point as Origin"
        Me.cbFirstAsOrigin.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(25, 160)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(132, 13)
        Me.Label4.TabIndex = 48
        Me.Label4.Text = "Code Mapped family folder"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(25, 107)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(95, 13)
        Me.Label3.TabIndex = 41
        Me.Label3.Text = "Code Mapping File"
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Location = New System.Drawing.Point(368, 36)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(27, 23)
        Me.cmdBrowse.TabIndex = 40
        Me.cmdBrowse.Text = "..."
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'tbImportFile
        '
        Me.tbImportFile.Location = New System.Drawing.Point(28, 36)
        Me.tbImportFile.Name = "tbImportFile"
        Me.tbImportFile.Size = New System.Drawing.Size(333, 20)
        Me.tbImportFile.TabIndex = 39
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(25, 19)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 13)
        Me.Label2.TabIndex = 38
        Me.Label2.Text = "Import file"
        '
        'setupPointsForm
        '
        Me.AcceptButton = Me.cmdMarkAll
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(487, 516)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "MARK SETOUT POINTS")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "setupPointsForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Mark Setout Points"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents cbFirstIsMajor As CheckBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents cmdMarkAll As Button
    Friend WithEvents cmdRenumber As Button
    Friend WithEvents tbPrefix As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents cbSuffix As CheckBox
    Friend WithEvents cmdLoadDefault As Button
    Friend WithEvents cmdSelect As Button
    Friend WithEvents cmdCancel As Button
    Friend WithEvents cmdLoadTag As Button
    Friend WithEvents cbCenter As CheckBox
    Friend WithEvents cbCurves As CheckBox
    Friend WithEvents rbCoarse As RadioButton
    Friend WithEvents rbMedium As RadioButton
    Friend WithEvents rbFine As RadioButton
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents Label5 As Label
    Friend WithEvents cmdLoadNested As Button
    Friend WithEvents ComboFam As ComboBox
    Friend WithEvents cbNested As CheckBox
    Friend WithEvents comboType As ComboBox
    Friend WithEvents Label6 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents cbConcreteWalls As CheckBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents cmdImport As Button
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents cmdBrowseMap As Button
    Friend WithEvents tbMapFile As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents cmdBrowse As Button
    Friend WithEvents tbImportFile As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents rbSurvey As RadioButton
    Friend WithEvents rbProj As RadioButton
    Friend WithEvents cmdMapEdit As Button
    Friend WithEvents cmdImpEdit As Button
    Friend WithEvents cmdFamFolder As Button
    Friend WithEvents tbFamFolder As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents cbFirstAsOrigin As CheckBox
    Friend WithEvents cmdInitPars As Button
    Friend WithEvents tbStartNo As TextBox
    Friend WithEvents cmdUpdXYZ As Button
End Class
