<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ARScheduleForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ARScheduleForm))
        Me.tbX = New System.Windows.Forms.TextBox()
        Me.tbXGap = New System.Windows.Forms.TextBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.comboLegType = New System.Windows.Forms.ComboBox()
        Me.comboViewTemplate = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tbControlFile = New System.Windows.Forms.TextBox()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.comboLegTemplateName = New System.Windows.Forms.ComboBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdNewTemplate = New System.Windows.Forms.Button()
        Me.cmdOpen = New System.Windows.Forms.Button()
        Me.cbDim = New System.Windows.Forms.CheckBox()
        Me.tbDimOffset = New System.Windows.Forms.TextBox()
        Me.tbRowsCols = New System.Windows.Forms.TextBox()
        Me.CMSTransVals = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToPageWidthHeightToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.comboLStyle = New System.Windows.Forms.ComboBox()
        Me.comboDStyle = New System.Windows.Forms.ComboBox()
        Me.tbYGap = New System.Windows.Forms.TextBox()
        Me.comboSortPar = New System.Windows.Forms.ComboBox()
        Me.tbPars = New System.Windows.Forms.TextBox()
        Me.cmdParSet = New System.Windows.Forms.Button()
        Me.tbY = New System.Windows.Forms.TextBox()
        Me.comboSS = New System.Windows.Forms.ComboBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cbSwapXY = New System.Windows.Forms.CheckBox()
        Me.cmdSaveAs = New System.Windows.Forms.Button()
        Me.cbOnGrid = New System.Windows.Forms.CheckBox()
        Me.tbPageWidth = New System.Windows.Forms.TextBox()
        Me.tbPageHeight = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cmdUpd = New System.Windows.Forms.Button()
        Me.tbUnits = New System.Windows.Forms.TextBox()
        Me.cmdFilterSet = New System.Windows.Forms.Button()
        Me.cbWrapText = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.tbFilter = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.CMSTransVals.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbX
        '
        Me.tbX.Location = New System.Drawing.Point(9, 163)
        Me.tbX.Name = "tbX"
        Me.tbX.Size = New System.Drawing.Size(71, 20)
        Me.tbX.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.tbX, "Horizontal grid spacing for legend items." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Ideally choose a value that is grea" &
        "ter than" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "at least 80% or your items." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "The figure is the real world" &
        " units " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e.g., if doing doors you may use 3000 mm")
        '
        'tbXGap
        '
        Me.tbXGap.Location = New System.Drawing.Point(9, 92)
        Me.tbXGap.Name = "tbXGap"
        Me.tbXGap.Size = New System.Drawing.Size(71, 20)
        Me.tbXGap.TabIndex = 9
        Me.ToolTip1.SetToolTip(Me.tbXGap, "The minimum gap between legend items" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This figure is the clear space bet" &
        "ween items" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "multiplied by the legend scale, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e.g. 10 mm * 50 = 500")
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(337, 491)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 16
        Me.cmdOK.Text = "Create"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Populate the legend views")
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'comboLegType
        '
        Me.comboLegType.AllowDrop = True
        Me.comboLegType.FormattingEnabled = True
        Me.comboLegType.Items.AddRange(New Object() {"Casework", "Doors", "Plumbing", "Windows"})
        Me.comboLegType.Location = New System.Drawing.Point(145, 48)
        Me.comboLegType.Name = "comboLegType"
        Me.comboLegType.Size = New System.Drawing.Size(121, 21)
        Me.comboLegType.Sorted = True
        Me.comboLegType.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.comboLegType, "Category of items to be used for the legend")
        '
        'comboViewTemplate
        '
        Me.comboViewTemplate.AllowDrop = True
        Me.comboViewTemplate.FormattingEnabled = True
        Me.comboViewTemplate.Location = New System.Drawing.Point(9, 48)
        Me.comboViewTemplate.Name = "comboViewTemplate"
        Me.comboViewTemplate.Size = New System.Drawing.Size(121, 21)
        Me.comboViewTemplate.Sorted = True
        Me.comboViewTemplate.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.comboViewTemplate, "View to be used for legend creation. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Only ""Legend"" view" &
        "s that have template as part" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "of their name appear in the list.")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(145, 29)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 13)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "Legend Category"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 146)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(62, 13)
        Me.Label3.TabIndex = 29
        Me.Label3.Text = "Spacing - X"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(4, 27)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(35, 13)
        Me.Label5.TabIndex = 31
        Me.Label5.Text = "Name"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'tbControlFile
        '
        Me.tbControlFile.Location = New System.Drawing.Point(62, 19)
        Me.tbControlFile.Name = "tbControlFile"
        Me.tbControlFile.Size = New System.Drawing.Size(205, 20)
        Me.tbControlFile.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.tbControlFile, "Control file containing predefined Legend template settings")
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Location = New System.Drawing.Point(270, 15)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(30, 23)
        Me.cmdBrowse.TabIndex = 33
        Me.cmdBrowse.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmdBrowse, "Browse for an existing ARLegend Control File")
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'comboLegTemplateName
        '
        Me.comboLegTemplateName.FormattingEnabled = True
        Me.comboLegTemplateName.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.comboLegTemplateName.Location = New System.Drawing.Point(62, 46)
        Me.comboLegTemplateName.Name = "comboLegTemplateName"
        Me.comboLegTemplateName.Size = New System.Drawing.Size(205, 21)
        Me.comboLegTemplateName.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.comboLegTemplateName, "Select the Legend template settings to use")
        '
        'cmdNewTemplate
        '
        Me.cmdNewTemplate.Location = New System.Drawing.Point(299, 44)
        Me.cmdNewTemplate.Name = "cmdNewTemplate"
        Me.cmdNewTemplate.Size = New System.Drawing.Size(41, 23)
        Me.cmdNewTemplate.TabIndex = 36
        Me.cmdNewTemplate.Text = "New"
        Me.ToolTip1.SetToolTip(Me.cmdNewTemplate, "Create a new Legend Template")
        Me.cmdNewTemplate.UseVisualStyleBackColor = True
        '
        'cmdOpen
        '
        Me.cmdOpen.Location = New System.Drawing.Point(299, 15)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Size = New System.Drawing.Size(43, 23)
        Me.cmdOpen.TabIndex = 35
        Me.cmdOpen.Text = "Edit"
        Me.ToolTip1.SetToolTip(Me.cmdOpen, "Edit the Control File in Excel")
        Me.cmdOpen.UseVisualStyleBackColor = True
        '
        'cbDim
        '
        Me.cbDim.AutoSize = True
        Me.cbDim.Location = New System.Drawing.Point(283, 56)
        Me.cbDim.Name = "cbDim"
        Me.cbDim.Size = New System.Drawing.Size(98, 17)
        Me.cbDim.TabIndex = 12
        Me.cbDim.Text = "Dimension Item"
        Me.ToolTip1.SetToolTip(Me.cbDim, "Dimension the legend items")
        Me.cbDim.UseVisualStyleBackColor = True
        '
        'tbDimOffset
        '
        Me.tbDimOffset.Location = New System.Drawing.Point(281, 107)
        Me.tbDimOffset.Name = "tbDimOffset"
        Me.tbDimOffset.Size = New System.Drawing.Size(115, 20)
        Me.tbDimOffset.TabIndex = 13
        Me.ToolTip1.SetToolTip(Me.tbDimOffset, "Dimension offset from legend item" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This is in real" &
        " world units. A good value " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "for doors may be 200 mm (or 8"").")
        '
        'tbRowsCols
        '
        Me.tbRowsCols.ContextMenuStrip = Me.CMSTransVals
        Me.tbRowsCols.Location = New System.Drawing.Point(105, 203)
        Me.tbRowsCols.Name = "tbRowsCols"
        Me.tbRowsCols.ReadOnly = True
        Me.tbRowsCols.Size = New System.Drawing.Size(113, 20)
        Me.tbRowsCols.TabIndex = 50
        Me.ToolTip1.SetToolTip(Me.tbRowsCols, "Estimated page Width and Height for scale" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "used in Legend Template.")
        '
        'CMSTransVals
        '
        Me.CMSTransVals.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToPageWidthHeightToolStripMenuItem})
        Me.CMSTransVals.Name = "CMSTransVals"
        Me.CMSTransVals.Size = New System.Drawing.Size(220, 26)
        '
        'CopyToPageWidthHeightToolStripMenuItem
        '
        Me.CopyToPageWidthHeightToolStripMenuItem.Name = "CopyToPageWidthHeightToolStripMenuItem"
        Me.CopyToPageWidthHeightToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me.CopyToPageWidthHeightToolStripMenuItem.Text = "Copy to Page Width Height"
        '
        'comboLStyle
        '
        Me.comboLStyle.AllowDrop = True
        Me.comboLStyle.FormattingEnabled = True
        Me.comboLStyle.Location = New System.Drawing.Point(281, 202)
        Me.comboLStyle.Name = "comboLStyle"
        Me.comboLStyle.Size = New System.Drawing.Size(116, 21)
        Me.comboLStyle.Sorted = True
        Me.comboLStyle.TabIndex = 15
        Me.ToolTip1.SetToolTip(Me.comboLStyle, "Line style for base line for sill height items")
        '
        'comboDStyle
        '
        Me.comboDStyle.AllowDrop = True
        Me.comboDStyle.FormattingEnabled = True
        Me.comboDStyle.Location = New System.Drawing.Point(281, 154)
        Me.comboDStyle.Name = "comboDStyle"
        Me.comboDStyle.Size = New System.Drawing.Size(115, 21)
        Me.comboDStyle.Sorted = True
        Me.comboDStyle.TabIndex = 14
        Me.ToolTip1.SetToolTip(Me.comboDStyle, "Dimension style for dimensions")
        '
        'tbYGap
        '
        Me.tbYGap.Location = New System.Drawing.Point(105, 92)
        Me.tbYGap.Name = "tbYGap"
        Me.tbYGap.Size = New System.Drawing.Size(71, 20)
        Me.tbYGap.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.tbYGap, "The clear space between rows of items. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "The tallest items will be used as the" &
        " critical" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "item." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This fi" &
        "gure is the clear space between rows" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "multiplied by the legend scale, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e.g. 10 mm * 50 = 500")
        '
        'comboSortPar
        '
        Me.comboSortPar.FormattingEnabled = True
        Me.comboSortPar.Location = New System.Drawing.Point(284, 48)
        Me.comboSortPar.Name = "comboSortPar"
        Me.comboSortPar.Size = New System.Drawing.Size(121, 21)
        Me.comboSortPar.Sorted = True
        Me.comboSortPar.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.comboSortPar, "Sort legend items by this parameter value")
        '
        'tbPars
        '
        Me.tbPars.Location = New System.Drawing.Point(50, 103)
        Me.tbPars.Multiline = True
        Me.tbPars.Name = "tbPars"
        Me.tbPars.ReadOnly = True
        Me.tbPars.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbPars.Size = New System.Drawing.Size(126, 20)
        Me.tbPars.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.tbPars, "Parameters to be reported on for items")
        '
        'cmdParSet
        '
        Me.cmdParSet.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdParSet.Location = New System.Drawing.Point(12, 100)
        Me.cmdParSet.Name = "cmdParSet"
        Me.cmdParSet.Size = New System.Drawing.Size(32, 23)
        Me.cmdParSet.TabIndex = 37
        Me.cmdParSet.Text = "...."
        Me.ToolTip1.SetToolTip(Me.cmdParSet, "Select parameters to be reported on")
        Me.cmdParSet.UseVisualStyleBackColor = True
        '
        'tbY
        '
        Me.tbY.Location = New System.Drawing.Point(105, 163)
        Me.tbY.Name = "tbY"
        Me.tbY.Size = New System.Drawing.Size(71, 20)
        Me.tbY.TabIndex = 8
        Me.ToolTip1.SetToolTip(Me.tbY, "Vertical grid spacing for legend items" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Ideally cho" &
        "ose a value that is greater than" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "at least 80% or your items." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "The figure is" &
        " the real world units " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e.g., if doing doors you may use 3000 mm")
        '
        'comboSS
        '
        Me.comboSS.AllowDrop = True
        Me.comboSS.DropDownWidth = 200
        Me.comboSS.FormattingEnabled = True
        Me.comboSS.Items.AddRange(New Object() {"A0", "B1", "A1", "A2", "A3", "A4", "ANSI F", "ANSI E", "ANSI D", "ANSI C", "ARCH F", "ARCH E", "ARCH D", "ARCH C", "ARCH B", "ARCH A"})
        Me.comboSS.Location = New System.Drawing.Point(9, 203)
        Me.comboSS.Name = "comboSS"
        Me.comboSS.Size = New System.Drawing.Size(71, 21)
        Me.comboSS.TabIndex = 11
        Me.ToolTip1.SetToolTip(Me.comboSS, "Proposed sheet size for legend.")
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(170, 491)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 56
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Populate the legend views")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cbSwapXY
        '
        Me.cbSwapXY.AutoSize = True
        Me.cbSwapXY.Location = New System.Drawing.Point(105, 123)
        Me.cbSwapXY.Name = "cbSwapXY"
        Me.cbSwapXY.Size = New System.Drawing.Size(113, 17)
        Me.cbSwapXY.TabIndex = 55
        Me.cbSwapXY.Text = "Down then Across"
        Me.ToolTip1.SetToolTip(Me.cbSwapXY, "Place items going down then across." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "The default is across then down.")
        Me.cbSwapXY.UseVisualStyleBackColor = True
        '
        'cmdSaveAs
        '
        Me.cmdSaveAs.Location = New System.Drawing.Point(352, 15)
        Me.cmdSaveAs.Name = "cmdSaveAs"
        Me.cmdSaveAs.Size = New System.Drawing.Size(57, 23)
        Me.cmdSaveAs.TabIndex = 37
        Me.cmdSaveAs.Text = "SaveAs"
        Me.ToolTip1.SetToolTip(Me.cmdSaveAs, "Save existing values to a new file")
        Me.cmdSaveAs.UseVisualStyleBackColor = True
        '
        'cbOnGrid
        '
        Me.cbOnGrid.AutoSize = True
        Me.cbOnGrid.Location = New System.Drawing.Point(9, 123)
        Me.cbOnGrid.Name = "cbOnGrid"
        Me.cbOnGrid.Size = New System.Drawing.Size(59, 17)
        Me.cbOnGrid.TabIndex = 56
        Me.cbOnGrid.Text = "OnGrid"
        Me.ToolTip1.SetToolTip(Me.cbOnGrid, resources.GetString("cbOnGrid.ToolTip"))
        Me.cbOnGrid.UseVisualStyleBackColor = True
        '
        'tbPageWidth
        '
        Me.tbPageWidth.Location = New System.Drawing.Point(9, 41)
        Me.tbPageWidth.Name = "tbPageWidth"
        Me.tbPageWidth.Size = New System.Drawing.Size(71, 20)
        Me.tbPageWidth.TabIndex = 57
        Me.ToolTip1.SetToolTip(Me.tbPageWidth, "Usaeable clear page width for legend creation" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This f" &
        "igure is the width of the clear space " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "multiplied by the legend scale, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e.g. 800 m" &
        "m * 50 = 40000" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        '
        'tbPageHeight
        '
        Me.tbPageHeight.Location = New System.Drawing.Point(105, 41)
        Me.tbPageHeight.Name = "tbPageHeight"
        Me.tbPageHeight.Size = New System.Drawing.Size(71, 20)
        Me.tbPageHeight.TabIndex = 58
        Me.ToolTip1.SetToolTip(Me.tbPageHeight, "Useable clear page height for legend creation." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This figur" &
        "e is the height of the clear space " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "multiplied by the legend scale, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e.g. 600 " &
        "mm * 50 = 30000")
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(102, 75)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(66, 13)
        Me.Label11.TabIndex = 48
        Me.Label11.Text = "Item Gap - Y"
        Me.ToolTip1.SetToolTip(Me.Label11, "The minimum gap between legend item rows")
        '
        'cmdUpd
        '
        Me.cmdUpd.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdUpd.Location = New System.Drawing.Point(262, 491)
        Me.cmdUpd.Name = "cmdUpd"
        Me.cmdUpd.Size = New System.Drawing.Size(75, 23)
        Me.cmdUpd.TabIndex = 57
        Me.cmdUpd.Text = "Update"
        Me.ToolTip1.SetToolTip(Me.cmdUpd, "Update notes on existing schedules")
        Me.cmdUpd.UseVisualStyleBackColor = True
        '
        'tbUnits
        '
        Me.tbUnits.Location = New System.Drawing.Point(154, 15)
        Me.tbUnits.Name = "tbUnits"
        Me.tbUnits.ReadOnly = True
        Me.tbUnits.Size = New System.Drawing.Size(113, 20)
        Me.tbUnits.TabIndex = 61
        Me.ToolTip1.SetToolTip(Me.tbUnits, "Estimated page Width and Height for scale" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "used in Legend Template.")
        Me.tbUnits.Visible = False
        '
        'cmdFilterSet
        '
        Me.cmdFilterSet.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdFilterSet.Location = New System.Drawing.Point(245, 100)
        Me.cmdFilterSet.Name = "cmdFilterSet"
        Me.cmdFilterSet.Size = New System.Drawing.Size(32, 23)
        Me.cmdFilterSet.TabIndex = 48
        Me.cmdFilterSet.Text = "...."
        Me.ToolTip1.SetToolTip(Me.cmdFilterSet, "Select parameters to be reported on")
        Me.cmdFilterSet.UseVisualStyleBackColor = True
        '
        'cbWrapText
        '
        Me.cbWrapText.AutoSize = True
        Me.cbWrapText.Checked = True
        Me.cbWrapText.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbWrapText.Location = New System.Drawing.Point(283, 22)
        Me.cbWrapText.Name = "cbWrapText"
        Me.cbWrapText.Size = New System.Drawing.Size(76, 17)
        Me.cbWrapText.TabIndex = 62
        Me.cbWrapText.Text = "Wrap Text"
        Me.ToolTip1.SetToolTip(Me.cbWrapText, resources.GetString("cbWrapText.ToolTip"))
        Me.cbWrapText.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdSaveAs)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.cmdNewTemplate)
        Me.GroupBox1.Controls.Add(Me.cmdOpen)
        Me.GroupBox1.Controls.Add(Me.tbControlFile)
        Me.GroupBox1.Controls.Add(Me.comboLegTemplateName)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.cmdBrowse)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(422, 80)
        Me.GroupBox1.TabIndex = 35
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Control File"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 54)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(51, 13)
        Me.Label6.TabIndex = 36
        Me.Label6.Text = "Template"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.tbFilter)
        Me.GroupBox2.Controls.Add(Me.cmdFilterSet)
        Me.GroupBox2.Controls.Add(Me.Label18)
        Me.GroupBox2.Controls.Add(Me.Label15)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.comboSortPar)
        Me.GroupBox2.Controls.Add(Me.tbPars)
        Me.GroupBox2.Controls.Add(Me.cmdParSet)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.comboLegType)
        Me.GroupBox2.Controls.Add(Me.comboViewTemplate)
        Me.HelpProvider1.SetHelpNavigator(Me.GroupBox2, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 91)
        Me.GroupBox2.Name = "GroupBox2"
        Me.HelpProvider1.SetShowHelp(Me.GroupBox2, True)
        Me.GroupBox2.Size = New System.Drawing.Size(422, 138)
        Me.GroupBox2.TabIndex = 37
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Legend Contents"
        '
        'tbFilter
        '
        Me.tbFilter.BackColor = System.Drawing.SystemColors.Control
        Me.tbFilter.Enabled = False
        Me.tbFilter.Location = New System.Drawing.Point(283, 103)
        Me.tbFilter.Name = "tbFilter"
        Me.tbFilter.Size = New System.Drawing.Size(122, 20)
        Me.tbFilter.TabIndex = 49
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(246, 80)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(29, 13)
        Me.Label18.TabIndex = 47
        Me.Label18.Text = "Filter"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(12, 80)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(60, 13)
        Me.Label15.TabIndex = 46
        Me.Label15.Text = "Parameters"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(284, 29)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(41, 13)
        Me.Label10.TabIndex = 46
        Me.Label10.Text = "Sort By"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(9, 29)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(77, 13)
        Me.Label7.TabIndex = 31
        Me.Label7.Text = "Template View"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(282, 185)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(50, 13)
        Me.Label14.TabIndex = 54
        Me.Label14.Text = "LineStyle"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(280, 137)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(82, 13)
        Me.Label13.TabIndex = 52
        Me.Label13.Text = "Dimension Style"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(102, 186)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(77, 13)
        Me.Label12.TabIndex = 51
        Me.Label12.Text = "Width / Height"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 185)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 49
        Me.Label1.Text = "SheetSize"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(282, 90)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(87, 13)
        Me.Label4.TabIndex = 44
        Me.Label4.Text = "Dimension Offset"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 75)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(66, 13)
        Me.Label9.TabIndex = 34
        Me.Label9.Text = "Item Gap - X"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(102, 146)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(62, 13)
        Me.Label8.TabIndex = 33
        Me.Label8.Text = "Spacing - Y"
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cbWrapText)
        Me.GroupBox3.Controls.Add(Me.tbUnits)
        Me.GroupBox3.Controls.Add(Me.tbPageWidth)
        Me.GroupBox3.Controls.Add(Me.tbPageHeight)
        Me.GroupBox3.Controls.Add(Me.Label16)
        Me.GroupBox3.Controls.Add(Me.Label17)
        Me.GroupBox3.Controls.Add(Me.cbOnGrid)
        Me.GroupBox3.Controls.Add(Me.cbSwapXY)
        Me.GroupBox3.Controls.Add(Me.tbX)
        Me.GroupBox3.Controls.Add(Me.Label14)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.comboLStyle)
        Me.GroupBox3.Controls.Add(Me.comboSS)
        Me.GroupBox3.Controls.Add(Me.tbY)
        Me.GroupBox3.Controls.Add(Me.Label13)
        Me.GroupBox3.Controls.Add(Me.tbYGap)
        Me.GroupBox3.Controls.Add(Me.comboDStyle)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me.tbXGap)
        Me.GroupBox3.Controls.Add(Me.cbDim)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.tbDimOffset)
        Me.GroupBox3.Controls.Add(Me.tbRowsCols)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.HelpProvider1.SetHelpKeyword(Me.GroupBox3, "Legend Layout")
        Me.HelpProvider1.SetHelpNavigator(Me.GroupBox3, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 232)
        Me.GroupBox3.Name = "GroupBox3"
        Me.HelpProvider1.SetShowHelp(Me.GroupBox3, True)
        Me.GroupBox3.Size = New System.Drawing.Size(422, 240)
        Me.GroupBox3.TabIndex = 55
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Legend Layout"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(102, 24)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(82, 13)
        Me.Label16.TabIndex = 60
        Me.Label16.Text = "Page Height - Y"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(6, 24)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(79, 13)
        Me.Label17.TabIndex = 59
        Me.Label17.Text = "Page Width - X"
        '
        'ARScheduleForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(447, 526)
        Me.Controls.Add(Me.cmdUpd)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "AR LEGEND")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ARScheduleForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "AR Legend Creator"
        Me.CMSTransVals.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tbX As System.Windows.Forms.TextBox
    Friend WithEvents tbXGap As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents comboLegType As System.Windows.Forms.ComboBox
    Friend WithEvents comboViewTemplate As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tbControlFile As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents comboLegTemplateName As System.Windows.Forms.ComboBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdNewTemplate As System.Windows.Forms.Button
    Friend WithEvents cmdOpen As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents tbY As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cmdParSet As System.Windows.Forms.Button
    Friend WithEvents tbPars As System.Windows.Forms.TextBox
    Friend WithEvents tbDimOffset As System.Windows.Forms.TextBox
    Friend WithEvents cbDim As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents comboSortPar As System.Windows.Forms.ComboBox
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents tbYGap As System.Windows.Forms.TextBox
    Friend WithEvents tbRowsCols As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents comboSS As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents comboDStyle As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents comboLStyle As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cbSwapXY As System.Windows.Forms.CheckBox
    Friend WithEvents cmdSaveAs As System.Windows.Forms.Button
    Friend WithEvents cbOnGrid As System.Windows.Forms.CheckBox
    Friend WithEvents tbPageWidth As System.Windows.Forms.TextBox
    Friend WithEvents tbPageHeight As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents cmdUpd As System.Windows.Forms.Button
    Friend WithEvents tbUnits As System.Windows.Forms.TextBox
    Friend WithEvents cmdFilterSet As System.Windows.Forms.Button
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents tbFilter As System.Windows.Forms.TextBox
    Friend WithEvents CMSTransVals As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToPageWidthHeightToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbWrapText As System.Windows.Forms.CheckBox
End Class
