<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FindForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FindForm))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.tbFind = New System.Windows.Forms.TextBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.CMS1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.miFavourites = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.miProcess = New System.Windows.Forms.ToolStripMenuItem()
        Me.miFitCol = New System.Windows.Forms.ToolStripMenuItem()
        Me.cbViews = New System.Windows.Forms.CheckBox()
        Me.cbFamilies = New System.Windows.Forms.CheckBox()
        Me.cbWalls = New System.Windows.Forms.CheckBox()
        Me.cbFamInstances = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbwallDet = New System.Windows.Forms.CheckBox()
        Me.cbAnnotations = New System.Windows.Forms.CheckBox()
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.cmdNone = New System.Windows.Forms.Button()
        Me.cbRooms = New System.Windows.Forms.CheckBox()
        Me.cbNoteText = New System.Windows.Forms.CheckBox()
        Me.cbIgnoreCase = New System.Windows.Forms.CheckBox()
        Me.cbWallInstances = New System.Windows.Forms.CheckBox()
        Me.cbIncPars = New System.Windows.Forms.CheckBox()
        Me.tbSpecificPar = New System.Windows.Forms.TextBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.gbFilt = New System.Windows.Forms.GroupBox()
        Me.gbSearch = New System.Windows.Forms.GroupBox()
        Me.dgFind = New ZentaDex.SortedDataGridView()
        Me.colNameA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTypeA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIDA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIcon = New System.Windows.Forms.DataGridViewImageColumn()
        Me.CMS1.SuspendLayout()
        Me.gbFilt.SuspendLayout()
        Me.gbSearch.SuspendLayout()
        CType(Me.dgFind, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tbFind
        '
        Me.tbFind.Location = New System.Drawing.Point(7, 22)
        Me.tbFind.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.tbFind.Name = "tbFind"
        Me.tbFind.Size = New System.Drawing.Size(285, 23)
        Me.tbFind.TabIndex = 0
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(217, 60)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 27)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(217, 93)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 27)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "Search"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Search for items")
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'CMS1
        '
        Me.CMS1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miFavourites, Me.miDelete, Me.miProcess, Me.miFitCol})
        Me.CMS1.Name = "CMS1"
        Me.CMS1.Size = New System.Drawing.Size(168, 92)
        '
        'miFavourites
        '
        Me.miFavourites.Name = "miFavourites"
        Me.miFavourites.Size = New System.Drawing.Size(167, 22)
        Me.miFavourites.Text = "Add to Favourites"
        '
        'miDelete
        '
        Me.miDelete.Name = "miDelete"
        Me.miDelete.Size = New System.Drawing.Size(167, 22)
        Me.miDelete.Text = "Delete Item"
        '
        'miProcess
        '
        Me.miProcess.Name = "miProcess"
        Me.miProcess.Size = New System.Drawing.Size(167, 22)
        Me.miProcess.Text = "Process"
        '
        'miFitCol
        '
        Me.miFitCol.Name = "miFitCol"
        Me.miFitCol.Size = New System.Drawing.Size(167, 22)
        Me.miFitCol.Text = "Fit Columns"
        '
        'cbViews
        '
        Me.cbViews.AutoSize = True
        Me.cbViews.Location = New System.Drawing.Point(22, 22)
        Me.cbViews.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cbViews.Name = "cbViews"
        Me.cbViews.Size = New System.Drawing.Size(116, 19)
        Me.cbViews.TabIndex = 5
        Me.cbViews.Text = "Sheets and Views"
        Me.ToolTip1.SetToolTip(Me.cbViews, "Search Sheet Names and View Names")
        Me.cbViews.UseVisualStyleBackColor = True
        '
        'cbFamilies
        '
        Me.cbFamilies.AutoSize = True
        Me.cbFamilies.Location = New System.Drawing.Point(22, 50)
        Me.cbFamilies.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cbFamilies.Name = "cbFamilies"
        Me.cbFamilies.Size = New System.Drawing.Size(69, 19)
        Me.cbFamilies.TabIndex = 6
        Me.cbFamilies.Text = "Families"
        Me.ToolTip1.SetToolTip(Me.cbFamilies, "Search family names and types")
        Me.cbFamilies.UseVisualStyleBackColor = True
        '
        'cbWalls
        '
        Me.cbWalls.AutoSize = True
        Me.cbWalls.Location = New System.Drawing.Point(22, 105)
        Me.cbWalls.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cbWalls.Name = "cbWalls"
        Me.cbWalls.Size = New System.Drawing.Size(182, 19)
        Me.cbWalls.TabIndex = 7
        Me.cbWalls.Text = "Host Objects - Walls/Ceil/etc."
        Me.ToolTip1.SetToolTip(Me.cbWalls, "Search Wall parameters")
        Me.cbWalls.UseVisualStyleBackColor = True
        '
        'cbFamInstances
        '
        Me.cbFamInstances.AutoSize = True
        Me.cbFamInstances.Location = New System.Drawing.Point(22, 77)
        Me.cbFamInstances.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cbFamInstances.Name = "cbFamInstances"
        Me.cbFamInstances.Size = New System.Drawing.Size(113, 19)
        Me.cbFamInstances.TabIndex = 8
        Me.cbFamInstances.Text = "Family Instances"
        Me.cbFamInstances.UseVisualStyleBackColor = True
        '
        'cbwallDet
        '
        Me.cbwallDet.AutoSize = True
        Me.cbwallDet.Location = New System.Drawing.Point(69, 133)
        Me.cbwallDet.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cbwallDet.Name = "cbwallDet"
        Me.cbwallDet.Size = New System.Drawing.Size(140, 19)
        Me.cbwallDet.TabIndex = 9
        Me.cbwallDet.Text = "Host Object Materials"
        Me.ToolTip1.SetToolTip(Me.cbwallDet, "Search materials of host objects")
        Me.cbwallDet.UseVisualStyleBackColor = True
        '
        'cbAnnotations
        '
        Me.cbAnnotations.AutoSize = True
        Me.cbAnnotations.Location = New System.Drawing.Point(22, 188)
        Me.cbAnnotations.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cbAnnotations.Name = "cbAnnotations"
        Me.cbAnnotations.Size = New System.Drawing.Size(159, 19)
        Me.cbAnnotations.TabIndex = 10
        Me.cbAnnotations.Text = "Annotation / Detail Items"
        Me.ToolTip1.SetToolTip(Me.cbAnnotations, "Search annotative items - text style, filled regions, etc")
        Me.cbAnnotations.UseVisualStyleBackColor = True
        '
        'cmdAll
        '
        Me.cmdAll.Location = New System.Drawing.Point(246, 22)
        Me.cmdAll.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(48, 27)
        Me.cmdAll.TabIndex = 11
        Me.cmdAll.Text = "All"
        Me.ToolTip1.SetToolTip(Me.cmdAll, "Check all items")
        Me.cmdAll.UseVisualStyleBackColor = True
        '
        'cmdNone
        '
        Me.cmdNone.Location = New System.Drawing.Point(246, 55)
        Me.cmdNone.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(48, 27)
        Me.cmdNone.TabIndex = 12
        Me.cmdNone.Text = "None"
        Me.ToolTip1.SetToolTip(Me.cmdNone, "UnCheck all items")
        Me.cmdNone.UseVisualStyleBackColor = True
        '
        'cbRooms
        '
        Me.cbRooms.AutoSize = True
        Me.cbRooms.Location = New System.Drawing.Point(22, 216)
        Me.cbRooms.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cbRooms.Name = "cbRooms"
        Me.cbRooms.Size = New System.Drawing.Size(98, 19)
        Me.cbRooms.TabIndex = 13
        Me.cbRooms.Text = "Room Names"
        Me.ToolTip1.SetToolTip(Me.cbRooms, "Search for room names or numbers")
        Me.cbRooms.UseVisualStyleBackColor = True
        '
        'cbNoteText
        '
        Me.cbNoteText.AutoSize = True
        Me.cbNoteText.Location = New System.Drawing.Point(22, 243)
        Me.cbNoteText.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cbNoteText.Name = "cbNoteText"
        Me.cbNoteText.Size = New System.Drawing.Size(57, 19)
        Me.cbNoteText.TabIndex = 14
        Me.cbNoteText.Text = "Notes"
        Me.ToolTip1.SetToolTip(Me.cbNoteText, "Search for text containing a string")
        Me.cbNoteText.UseVisualStyleBackColor = True
        '
        'cbIgnoreCase
        '
        Me.cbIgnoreCase.AutoSize = True
        Me.cbIgnoreCase.Location = New System.Drawing.Point(7, 63)
        Me.cbIgnoreCase.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cbIgnoreCase.Name = "cbIgnoreCase"
        Me.cbIgnoreCase.Size = New System.Drawing.Size(88, 19)
        Me.cbIgnoreCase.TabIndex = 15
        Me.cbIgnoreCase.Text = "Ignore Case"
        Me.ToolTip1.SetToolTip(Me.cbIgnoreCase, "Ignore text case when searching")
        Me.cbIgnoreCase.UseVisualStyleBackColor = True
        '
        'cbWallInstances
        '
        Me.cbWallInstances.AutoSize = True
        Me.cbWallInstances.Location = New System.Drawing.Point(22, 160)
        Me.cbWallInstances.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cbWallInstances.Name = "cbWallInstances"
        Me.cbWallInstances.Size = New System.Drawing.Size(191, 19)
        Me.cbWallInstances.TabIndex = 15
        Me.cbWallInstances.Text = "Host Instances - Walls/Ceil/etc."
        Me.ToolTip1.SetToolTip(Me.cbWallInstances, "Search Wall / Floor / etc instance parameters")
        Me.cbWallInstances.UseVisualStyleBackColor = True
        '
        'cbIncPars
        '
        Me.cbIncPars.AutoSize = True
        Me.cbIncPars.Location = New System.Drawing.Point(7, 91)
        Me.cbIncPars.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cbIncPars.Name = "cbIncPars"
        Me.cbIncPars.Size = New System.Drawing.Size(86, 19)
        Me.cbIncPars.TabIndex = 16
        Me.cbIncPars.Text = "Search Pars"
        Me.ToolTip1.SetToolTip(Me.cbIncPars, "Search parameters as well as name." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This can greatly increase search times")
        Me.cbIncPars.UseVisualStyleBackColor = True
        '
        'tbSpecificPar
        '
        Me.tbSpecificPar.Location = New System.Drawing.Point(131, 96)
        Me.tbSpecificPar.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.tbSpecificPar.Name = "tbSpecificPar"
        Me.tbSpecificPar.Size = New System.Drawing.Size(79, 23)
        Me.tbSpecificPar.TabIndex = 17
        Me.ToolTip1.SetToolTip(Me.tbSpecificPar, "Search this parameter value only. Blank for all.")
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'gbFilt
        '
        Me.gbFilt.Controls.Add(Me.cbWallInstances)
        Me.gbFilt.Controls.Add(Me.cbNoteText)
        Me.gbFilt.Controls.Add(Me.cbRooms)
        Me.gbFilt.Controls.Add(Me.cbViews)
        Me.gbFilt.Controls.Add(Me.cbFamilies)
        Me.gbFilt.Controls.Add(Me.cbwallDet)
        Me.gbFilt.Controls.Add(Me.cmdNone)
        Me.gbFilt.Controls.Add(Me.cbWalls)
        Me.gbFilt.Controls.Add(Me.cbFamInstances)
        Me.gbFilt.Controls.Add(Me.cmdAll)
        Me.gbFilt.Controls.Add(Me.cbAnnotations)
        Me.gbFilt.Location = New System.Drawing.Point(23, 151)
        Me.gbFilt.Margin = New System.Windows.Forms.Padding(0)
        Me.gbFilt.Name = "gbFilt"
        Me.gbFilt.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.gbFilt.Size = New System.Drawing.Size(310, 278)
        Me.gbFilt.TabIndex = 14
        Me.gbFilt.TabStop = False
        Me.gbFilt.Text = "Filters"
        '
        'gbSearch
        '
        Me.gbSearch.Controls.Add(Me.tbSpecificPar)
        Me.gbSearch.Controls.Add(Me.cbIncPars)
        Me.gbSearch.Controls.Add(Me.cmdCancel)
        Me.gbSearch.Controls.Add(Me.cbIgnoreCase)
        Me.gbSearch.Controls.Add(Me.cmdOK)
        Me.gbSearch.Controls.Add(Me.tbFind)
        Me.gbSearch.Location = New System.Drawing.Point(23, 14)
        Me.gbSearch.Margin = New System.Windows.Forms.Padding(0)
        Me.gbSearch.MaximumSize = New System.Drawing.Size(310, 131)
        Me.gbSearch.MinimumSize = New System.Drawing.Size(310, 131)
        Me.gbSearch.Name = "gbSearch"
        Me.gbSearch.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.gbSearch.Size = New System.Drawing.Size(310, 131)
        Me.gbSearch.TabIndex = 16
        Me.gbSearch.TabStop = False
        Me.gbSearch.Text = "Search"
        '
        'dgFind
        '
        Me.dgFind.AllowUserToAddRows = False
        Me.dgFind.AllowUserToDeleteRows = False
        Me.dgFind.AllowUserToOrderColumns = True
        Me.dgFind.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.dgFind.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgFind.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colNameA, Me.colTypeA, Me.colIDA, Me.colIcon})
        Me.dgFind.ContextMenuStrip = Me.CMS1
        Me.dgFind.isSortable = True
        Me.dgFind.Location = New System.Drawing.Point(357, 25)
        Me.dgFind.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.dgFind.MaxSortColumns = 3
        Me.dgFind.Name = "dgFind"
        Me.dgFind.ReadOnly = True
        Me.dgFind.RowHeadersVisible = False
        Me.dgFind.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgFind.ShowEditingIcon = False
        Me.dgFind.Size = New System.Drawing.Size(583, 404)
        Me.dgFind.SortedColumnDoubleClick = True
        Me.dgFind.SortedColumns = CType(resources.GetObject("dgFind.SortedColumns"), System.Collections.Generic.List(Of DataGridComparer.SortColDefn))
        Me.dgFind.SuspendRepaint = False
        Me.dgFind.TabIndex = 13
        '
        'colNameA
        '
        Me.colNameA.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colNameA.DefaultCellStyle = DataGridViewCellStyle1
        Me.colNameA.HeaderText = "Name"
        Me.colNameA.Name = "colNameA"
        Me.colNameA.ReadOnly = True
        '
        'colTypeA
        '
        Me.colTypeA.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colTypeA.DefaultCellStyle = DataGridViewCellStyle2
        Me.colTypeA.HeaderText = "Type"
        Me.colTypeA.Name = "colTypeA"
        Me.colTypeA.ReadOnly = True
        '
        'colIDA
        '
        Me.colIDA.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colIDA.DefaultCellStyle = DataGridViewCellStyle3
        Me.colIDA.HeaderText = "ID"
        Me.colIDA.Name = "colIDA"
        Me.colIDA.ReadOnly = True
        Me.colIDA.Visible = False
        Me.colIDA.Width = 5
        '
        'colIcon
        '
        Me.colIcon.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle4.NullValue = Nothing
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colIcon.DefaultCellStyle = DataGridViewCellStyle4
        Me.colIcon.HeaderText = "Icon"
        Me.colIcon.Name = "colIcon"
        Me.colIcon.ReadOnly = True
        '
        'FindForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(959, 452)
        Me.Controls.Add(Me.gbSearch)
        Me.Controls.Add(Me.gbFilt)
        Me.Controls.Add(Me.dgFind)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "ARFind")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "FindForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "ZentaDex - Find"
        Me.CMS1.ResumeLayout(False)
        Me.gbFilt.ResumeLayout(False)
        Me.gbFilt.PerformLayout()
        Me.gbSearch.ResumeLayout(False)
        Me.gbSearch.PerformLayout()
        CType(Me.dgFind, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tbFind As TextBox
    Friend WithEvents cmdCancel As Button
    Friend WithEvents cmdOK As Button
    Friend WithEvents cbViews As CheckBox
    Friend WithEvents cbFamilies As CheckBox
    Friend WithEvents cbWalls As CheckBox
    Friend WithEvents cbFamInstances As CheckBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents CMS1 As ContextMenuStrip
    Friend WithEvents miFavourites As ToolStripMenuItem
    Friend WithEvents cbwallDet As CheckBox
    Friend WithEvents cbAnnotations As CheckBox
    Friend WithEvents cmdAll As Button
    Friend WithEvents cmdNone As Button
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents dgFind As SortedDataGridView
    Friend WithEvents gbFilt As GroupBox
    Friend WithEvents cbNoteText As CheckBox
    Friend WithEvents cbRooms As CheckBox
    Friend WithEvents colNameA As DataGridViewTextBoxColumn
    Friend WithEvents colTypeA As DataGridViewTextBoxColumn
    Friend WithEvents colIDA As DataGridViewTextBoxColumn
    Friend WithEvents colIcon As DataGridViewImageColumn
    Friend WithEvents cbIgnoreCase As CheckBox
    Friend WithEvents miDelete As ToolStripMenuItem
    Friend WithEvents miProcess As ToolStripMenuItem
    Friend WithEvents gbSearch As GroupBox
    Friend WithEvents cbWallInstances As CheckBox
    Friend WithEvents cbIncPars As CheckBox
    Friend WithEvents tbSpecificPar As TextBox
    Friend WithEvents miFitCol As ToolStripMenuItem
End Class
