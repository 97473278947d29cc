<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class copyLegendForm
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
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(copyLegendForm))
        Me.dgSheets = New System.Windows.Forms.DataGridView()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colScale = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTblock = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmdSelectLeg = New System.Windows.Forms.Button()
        Me.cmdCopyLeg = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbCorrectPos = New System.Windows.Forms.CheckBox()
        Me.cbPlaceNew = New System.Windows.Forms.CheckBox()
        Me.cmdAlignTblocks = New System.Windows.Forms.Button()
        Me.cmdAlignViews = New System.Windows.Forms.Button()
        Me.cmdViewsOnSheets = New System.Windows.Forms.Button()
        Me.cmdCreateEmpty = New System.Windows.Forms.Button()
        Me.cbCopyPars = New System.Windows.Forms.CheckBox()
        Me.cbZero = New System.Windows.Forms.CheckBox()
        Me.cmdDuplicate = New System.Windows.Forms.Button()
        Me.cmdMultiDuplicate = New System.Windows.Forms.Button()
        Me.cmdDupProjSheets = New System.Windows.Forms.Button()
        Me.cmdRevCom = New System.Windows.Forms.Button()
        Me.comboRevTag = New System.Windows.Forms.ComboBox()
        Me.cmdRevLoc = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.gbCopyLeg = New System.Windows.Forms.GroupBox()
        Me.gbSync = New System.Windows.Forms.GroupBox()
        Me.gbSheet = New System.Windows.Forms.GroupBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cbReverseComm = New System.Windows.Forms.CheckBox()
        Me.cmdLabels = New System.Windows.Forms.Button()
        CType(Me.dgSheets, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCopyLeg.SuspendLayout()
        Me.gbSync.SuspendLayout()
        Me.gbSheet.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgSheets
        '
        Me.dgSheets.AllowUserToAddRows = False
        Me.dgSheets.AllowUserToDeleteRows = False
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgSheets.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle2
        Me.dgSheets.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgSheets.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgSheets.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colName, Me.colNo, Me.colScale, Me.colID, Me.colTblock})
        Me.dgSheets.Location = New System.Drawing.Point(29, 269)
        Me.dgSheets.Name = "dgSheets"
        Me.dgSheets.ReadOnly = True
        Me.dgSheets.RowHeadersWidth = 20
        Me.dgSheets.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgSheets.ShowCellErrors = False
        Me.dgSheets.ShowCellToolTips = False
        Me.dgSheets.ShowEditingIcon = False
        Me.dgSheets.ShowRowErrors = False
        Me.dgSheets.Size = New System.Drawing.Size(577, 204)
        Me.dgSheets.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.dgSheets, "Sheet synchronisation selection window" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Sheets displayed use the s" & _
        "ame title block " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "as the current sheet. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Selec" & _
        "t sheets to have title blocks aligned" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "or to have legend items copied to them.")
        '
        'colName
        '
        Me.colName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colName.DefaultCellStyle = DataGridViewCellStyle3
        Me.colName.HeaderText = "Sheet Name"
        Me.colName.MinimumWidth = 180
        Me.colName.Name = "colName"
        Me.colName.ReadOnly = True
        '
        'colNo
        '
        Me.colNo.HeaderText = "Sheet Number"
        Me.colNo.Name = "colNo"
        Me.colNo.ReadOnly = True
        Me.colNo.Width = 50
        '
        'colScale
        '
        Me.colScale.HeaderText = "Scale"
        Me.colScale.Name = "colScale"
        Me.colScale.ReadOnly = True
        Me.colScale.Width = 50
        '
        'colID
        '
        Me.colID.HeaderText = "ID"
        Me.colID.Name = "colID"
        Me.colID.ReadOnly = True
        Me.colID.Visible = False
        '
        'colTblock
        '
        Me.colTblock.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colTblock.HeaderText = "Title Block"
        Me.colTblock.Name = "colTblock"
        Me.colTblock.ReadOnly = True
        '
        'cmdSelectLeg
        '
        Me.cmdSelectLeg.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdSelectLeg.Location = New System.Drawing.Point(6, 19)
        Me.cmdSelectLeg.Name = "cmdSelectLeg"
        Me.cmdSelectLeg.Size = New System.Drawing.Size(121, 23)
        Me.cmdSelectLeg.TabIndex = 1
        Me.cmdSelectLeg.Text = "Select Legend Item"
        Me.ToolTip1.SetToolTip(Me.cmdSelectLeg, "Select the legend item to be copied or to be" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "used to re-position existing leg" & _
        "ends.")
        Me.cmdSelectLeg.UseVisualStyleBackColor = True
        '
        'cmdCopyLeg
        '
        Me.cmdCopyLeg.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdCopyLeg.Location = New System.Drawing.Point(145, 19)
        Me.cmdCopyLeg.Name = "cmdCopyLeg"
        Me.cmdCopyLeg.Size = New System.Drawing.Size(107, 23)
        Me.cmdCopyLeg.TabIndex = 2
        Me.cmdCopyLeg.Text = "Copy / Align"
        Me.ToolTip1.SetToolTip(Me.cmdCopyLeg, resources.GetString("cmdCopyLeg.ToolTip"))
        Me.cmdCopyLeg.UseVisualStyleBackColor = True
        '
        'cbCorrectPos
        '
        Me.cbCorrectPos.AutoSize = True
        Me.cbCorrectPos.Location = New System.Drawing.Point(144, 75)
        Me.cbCorrectPos.Name = "cbCorrectPos"
        Me.cbCorrectPos.Size = New System.Drawing.Size(100, 17)
        Me.cbCorrectPos.TabIndex = 4
        Me.cbCorrectPos.Text = "Correct Position"
        Me.ToolTip1.SetToolTip(Me.cbCorrectPos, "Correct the position of existing legend items")
        Me.cbCorrectPos.UseVisualStyleBackColor = True
        '
        'cbPlaceNew
        '
        Me.cbPlaceNew.AutoSize = True
        Me.cbPlaceNew.Location = New System.Drawing.Point(145, 52)
        Me.cbPlaceNew.Name = "cbPlaceNew"
        Me.cbPlaceNew.Size = New System.Drawing.Size(103, 17)
        Me.cbPlaceNew.TabIndex = 5
        Me.cbPlaceNew.Text = "Place new items"
        Me.ToolTip1.SetToolTip(Me.cbPlaceNew, "Place a new item on sheets that do not currently " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "have an existing legend item.")
        Me.cbPlaceNew.UseVisualStyleBackColor = True
        '
        'cmdAlignTblocks
        '
        Me.cmdAlignTblocks.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdAlignTblocks.Location = New System.Drawing.Point(17, 19)
        Me.cmdAlignTblocks.Name = "cmdAlignTblocks"
        Me.cmdAlignTblocks.Size = New System.Drawing.Size(136, 23)
        Me.cmdAlignTblocks.TabIndex = 6
        Me.cmdAlignTblocks.Text = "Align Title Blocks"
        Me.ToolTip1.SetToolTip(Me.cmdAlignTblocks, resources.GetString("cmdAlignTblocks.ToolTip"))
        Me.cmdAlignTblocks.UseVisualStyleBackColor = True
        '
        'cmdAlignViews
        '
        Me.cmdAlignViews.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdAlignViews.Location = New System.Drawing.Point(17, 69)
        Me.cmdAlignViews.Name = "cmdAlignViews"
        Me.cmdAlignViews.Size = New System.Drawing.Size(136, 23)
        Me.cmdAlignViews.TabIndex = 7
        Me.cmdAlignViews.Text = "Align Views"
        Me.ToolTip1.SetToolTip(Me.cmdAlignViews, resources.GetString("cmdAlignViews.ToolTip"))
        Me.cmdAlignViews.UseVisualStyleBackColor = True
        '
        'cmdViewsOnSheets
        '
        Me.cmdViewsOnSheets.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdViewsOnSheets.Location = New System.Drawing.Point(17, 19)
        Me.cmdViewsOnSheets.Name = "cmdViewsOnSheets"
        Me.cmdViewsOnSheets.Size = New System.Drawing.Size(136, 23)
        Me.cmdViewsOnSheets.TabIndex = 9
        Me.cmdViewsOnSheets.Text = "Create Sheets with Views"
        Me.ToolTip1.SetToolTip(Me.cmdViewsOnSheets, resources.GetString("cmdViewsOnSheets.ToolTip"))
        Me.cmdViewsOnSheets.UseVisualStyleBackColor = True
        '
        'cmdCreateEmpty
        '
        Me.cmdCreateEmpty.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdCreateEmpty.Location = New System.Drawing.Point(177, 19)
        Me.cmdCreateEmpty.Name = "cmdCreateEmpty"
        Me.cmdCreateEmpty.Size = New System.Drawing.Size(121, 23)
        Me.cmdCreateEmpty.TabIndex = 10
        Me.cmdCreateEmpty.Text = "Create New Sheets"
        Me.ToolTip1.SetToolTip(Me.cmdCreateEmpty, "Use the current sheet to create new sheets" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ready to have views placed on t" & _
        "hem." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.cmdCreateEmpty.UseVisualStyleBackColor = True
        '
        'cbCopyPars
        '
        Me.cbCopyPars.AutoSize = True
        Me.cbCopyPars.Location = New System.Drawing.Point(328, 19)
        Me.cbCopyPars.Name = "cbCopyPars"
        Me.cbCopyPars.Size = New System.Drawing.Size(106, 17)
        Me.cbCopyPars.TabIndex = 6
        Me.cbCopyPars.Text = "Copy Parameters"
        Me.ToolTip1.SetToolTip(Me.cbCopyPars, resources.GetString("cbCopyPars.ToolTip"))
        Me.cbCopyPars.UseVisualStyleBackColor = True
        '
        'cbZero
        '
        Me.cbZero.AutoSize = True
        Me.cbZero.Location = New System.Drawing.Point(47, 48)
        Me.cbZero.Name = "cbZero"
        Me.cbZero.Size = New System.Drawing.Size(63, 17)
        Me.cbZero.TabIndex = 11
        Me.cbZero.Text = "At 0,0,0"
        Me.ToolTip1.SetToolTip(Me.cbZero, "Move TitleBlock families to 0,0, the default" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Revit location for TitleBloc" & _
        "ks")
        Me.cbZero.UseVisualStyleBackColor = True
        '
        'cmdDuplicate
        '
        Me.cmdDuplicate.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdDuplicate.Location = New System.Drawing.Point(17, 48)
        Me.cmdDuplicate.Name = "cmdDuplicate"
        Me.cmdDuplicate.Size = New System.Drawing.Size(136, 23)
        Me.cmdDuplicate.TabIndex = 11
        Me.cmdDuplicate.Text = "Duplicate Sheet"
        Me.ToolTip1.SetToolTip(Me.cmdDuplicate, "Duplicate the current sheet and all it's views." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Thi" & _
        "s can be useful when documenting different" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "design options.")
        Me.cmdDuplicate.UseVisualStyleBackColor = True
        '
        'cmdMultiDuplicate
        '
        Me.cmdMultiDuplicate.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdMultiDuplicate.Location = New System.Drawing.Point(177, 48)
        Me.cmdMultiDuplicate.Name = "cmdMultiDuplicate"
        Me.cmdMultiDuplicate.Size = New System.Drawing.Size(121, 23)
        Me.cmdMultiDuplicate.TabIndex = 12
        Me.cmdMultiDuplicate.Text = "Duplicate Sheets"
        Me.ToolTip1.SetToolTip(Me.cmdMultiDuplicate, "Select and duplicate multiple sheets and the" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "associated views. This could be " & _
        "used for " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "creating sheets of design options.")
        Me.cmdMultiDuplicate.UseVisualStyleBackColor = True
        '
        'cmdDupProjSheets
        '
        Me.cmdDupProjSheets.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdDupProjSheets.Location = New System.Drawing.Point(328, 48)
        Me.cmdDupProjSheets.Name = "cmdDupProjSheets"
        Me.cmdDupProjSheets.Size = New System.Drawing.Size(121, 23)
        Me.cmdDupProjSheets.TabIndex = 13
        Me.cmdDupProjSheets.Text = "Project Sheet Clone"
        Me.ToolTip1.SetToolTip(Me.cmdDupProjSheets, resources.GetString("cmdDupProjSheets.ToolTip"))
        Me.cmdDupProjSheets.UseVisualStyleBackColor = True
        '
        'cmdRevCom
        '
        Me.cmdRevCom.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdRevCom.Location = New System.Drawing.Point(16, 16)
        Me.cmdRevCom.Name = "cmdRevCom"
        Me.cmdRevCom.Size = New System.Drawing.Size(107, 23)
        Me.cmdRevCom.TabIndex = 6
        Me.cmdRevCom.Text = "Rev Comment"
        Me.ToolTip1.SetToolTip(Me.cmdRevCom, "Use a tag family to list Revison Cloud " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "comments in the Title Block area." & _
        "")
        Me.cmdRevCom.UseVisualStyleBackColor = True
        '
        'comboRevTag
        '
        Me.comboRevTag.DropDownWidth = 200
        Me.comboRevTag.FormattingEnabled = True
        Me.comboRevTag.Location = New System.Drawing.Point(16, 43)
        Me.comboRevTag.Name = "comboRevTag"
        Me.comboRevTag.Size = New System.Drawing.Size(107, 21)
        Me.comboRevTag.TabIndex = 11
        Me.ToolTip1.SetToolTip(Me.comboRevTag, "The Revision Tag family to be used " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "for revision cloud comments. ")
        '
        'cmdRevLoc
        '
        Me.cmdRevLoc.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdRevLoc.Location = New System.Drawing.Point(84, 68)
        Me.cmdRevLoc.Name = "cmdRevLoc"
        Me.cmdRevLoc.Size = New System.Drawing.Size(39, 23)
        Me.cmdRevLoc.TabIndex = 12
        Me.cmdRevLoc.Text = "Loc"
        Me.ToolTip1.SetToolTip(Me.cmdRevLoc, "Placement point for Revision Comment " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Tags. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "If not specified location is offset from" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "top right corner.")
        Me.cmdRevLoc.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(499, 20)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(107, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'gbCopyLeg
        '
        Me.gbCopyLeg.Controls.Add(Me.cmdSelectLeg)
        Me.gbCopyLeg.Controls.Add(Me.cbCorrectPos)
        Me.gbCopyLeg.Controls.Add(Me.cbPlaceNew)
        Me.gbCopyLeg.Controls.Add(Me.cmdCopyLeg)
        Me.gbCopyLeg.Location = New System.Drawing.Point(190, 25)
        Me.gbCopyLeg.Name = "gbCopyLeg"
        Me.gbCopyLeg.Size = New System.Drawing.Size(258, 100)
        Me.gbCopyLeg.TabIndex = 8
        Me.gbCopyLeg.TabStop = False
        Me.gbCopyLeg.Text = "Legend Copy Options"
        '
        'gbSync
        '
        Me.gbSync.Controls.Add(Me.cbZero)
        Me.gbSync.Controls.Add(Me.cmdAlignViews)
        Me.gbSync.Controls.Add(Me.cmdAlignTblocks)
        Me.gbSync.Location = New System.Drawing.Point(12, 25)
        Me.gbSync.Name = "gbSync"
        Me.gbSync.Size = New System.Drawing.Size(168, 100)
        Me.gbSync.TabIndex = 10
        Me.gbSync.TabStop = False
        Me.gbSync.Text = "Alignment"
        '
        'gbSheet
        '
        Me.gbSheet.Controls.Add(Me.cmdDupProjSheets)
        Me.gbSheet.Controls.Add(Me.cmdMultiDuplicate)
        Me.gbSheet.Controls.Add(Me.cmdDuplicate)
        Me.gbSheet.Controls.Add(Me.cbCopyPars)
        Me.gbSheet.Controls.Add(Me.cmdCreateEmpty)
        Me.gbSheet.Controls.Add(Me.cmdViewsOnSheets)
        Me.gbSheet.Location = New System.Drawing.Point(12, 12)
        Me.gbSheet.Name = "gbSheet"
        Me.gbSheet.Size = New System.Drawing.Size(467, 85)
        Me.gbSheet.TabIndex = 11
        Me.gbSheet.TabStop = False
        Me.gbSheet.Text = "Sheet Creation"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.GroupBox1)
        Me.GroupBox4.Controls.Add(Me.gbSync)
        Me.GroupBox4.Controls.Add(Me.gbCopyLeg)
        Me.GroupBox4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox4.Location = New System.Drawing.Point(0, 103)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(606, 129)
        Me.GroupBox4.TabIndex = 12
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Sheet Synchronisation"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbReverseComm)
        Me.GroupBox1.Controls.Add(Me.cmdRevCom)
        Me.GroupBox1.Controls.Add(Me.cmdRevLoc)
        Me.GroupBox1.Controls.Add(Me.comboRevTag)
        Me.GroupBox1.Location = New System.Drawing.Point(454, 28)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(140, 97)
        Me.GroupBox1.TabIndex = 11
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Revision Comments"
        '
        'cbReverseComm
        '
        Me.cbReverseComm.AutoSize = True
        Me.cbReverseComm.Location = New System.Drawing.Point(16, 71)
        Me.cbReverseComm.Name = "cbReverseComm"
        Me.cbReverseComm.Size = New System.Drawing.Size(66, 17)
        Me.cbReverseComm.TabIndex = 13
        Me.cbReverseComm.Text = "Reverse"
        Me.cbReverseComm.UseVisualStyleBackColor = True
        '
        'cmdLabels
        '
        Me.cmdLabels.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdLabels.Location = New System.Drawing.Point(499, 60)
        Me.cmdLabels.Name = "cmdLabels"
        Me.cmdLabels.Size = New System.Drawing.Size(107, 23)
        Me.cmdLabels.TabIndex = 13
        Me.cmdLabels.Text = "Viewport Labels"
        Me.ToolTip1.SetToolTip(Me.cmdLabels, "Adjust the location and size of viewport labels")
        Me.cmdLabels.UseVisualStyleBackColor = True
        '
        'copyLegendForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(621, 485)
        Me.Controls.Add(Me.cmdLabels)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.dgSheets)
        Me.Controls.Add(Me.gbSheet)
        Me.Controls.Add(Me.cmdCancel)
        Me.HelpProvider1.SetHelpKeyword(Me, "SHEET MANAGER")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "copyLegendForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Sheet Manager"
        CType(Me.dgSheets, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCopyLeg.ResumeLayout(False)
        Me.gbCopyLeg.PerformLayout()
        Me.gbSync.ResumeLayout(False)
        Me.gbSync.PerformLayout()
        Me.gbSheet.ResumeLayout(False)
        Me.gbSheet.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgSheets As System.Windows.Forms.DataGridView
    Friend WithEvents cmdSelectLeg As System.Windows.Forms.Button
    Friend WithEvents cmdCopyLeg As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cbCorrectPos As System.Windows.Forms.CheckBox
    Friend WithEvents cbPlaceNew As System.Windows.Forms.CheckBox
    Friend WithEvents cmdAlignTblocks As System.Windows.Forms.Button
    Friend WithEvents cmdAlignViews As System.Windows.Forms.Button
    Friend WithEvents gbCopyLeg As System.Windows.Forms.GroupBox
    Friend WithEvents colName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colNo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colScale As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTblock As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cmdViewsOnSheets As System.Windows.Forms.Button
    Friend WithEvents gbSync As System.Windows.Forms.GroupBox
    Friend WithEvents gbSheet As System.Windows.Forms.GroupBox
    Friend WithEvents cbCopyPars As System.Windows.Forms.CheckBox
    Friend WithEvents cmdCreateEmpty As System.Windows.Forms.Button
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents cbZero As System.Windows.Forms.CheckBox
    Friend WithEvents cmdDuplicate As System.Windows.Forms.Button
    Friend WithEvents cmdMultiDuplicate As System.Windows.Forms.Button
    Friend WithEvents cmdDupProjSheets As System.Windows.Forms.Button
    Friend WithEvents cmdRevLoc As System.Windows.Forms.Button
    Friend WithEvents comboRevTag As System.Windows.Forms.ComboBox
    Friend WithEvents cmdRevCom As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cbReverseComm As System.Windows.Forms.CheckBox
    Friend WithEvents cmdLabels As System.Windows.Forms.Button
End Class
