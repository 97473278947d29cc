<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImportsForm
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
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdSearch = New System.Windows.Forms.Button()
        Me.tbCopyDir = New System.Windows.Forms.TextBox()
        Me.cmdCopy = New System.Windows.Forms.Button()
        Me.cmdOpenExcel = New System.Windows.Forms.Button()
        Me.tbSelItem = New System.Windows.Forms.TextBox()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.cmdOpenView = New System.Windows.Forms.Button()
        Me.cmdOpenImport = New System.Windows.Forms.Button()
        Me.cmdDelImport = New System.Windows.Forms.Button()
        Me.cmdExplore = New System.Windows.Forms.Button()
        Me.cbSectBox = New System.Windows.Forms.CheckBox()
        Me.cms1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.miOpenView = New System.Windows.Forms.ToolStripMenuItem()
        Me.miOpenImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.miExplore = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tbList = New System.Windows.Forms.TextBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.dgImports = New System.Windows.Forms.DataGridView()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colImpID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLinked = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colLoaded = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Hidden = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colWorkset = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colViewid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colView = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLocation = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSize = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIcon = New System.Windows.Forms.DataGridViewImageColumn()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.grp1 = New System.Windows.Forms.GroupBox()
        Me.cms1.SuspendLayout()
        CType(Me.dgImports, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grp1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdSearch
        '
        Me.cmdSearch.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdSearch.Location = New System.Drawing.Point(28, 12)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.Size = New System.Drawing.Size(109, 23)
        Me.cmdSearch.TabIndex = 2
        Me.cmdSearch.Text = "List Imports"
        Me.ToolTip1.SetToolTip(Me.cmdSearch, "Generate list of all imports in a file")
        Me.cmdSearch.UseVisualStyleBackColor = True
        '
        'tbCopyDir
        '
        Me.tbCopyDir.Location = New System.Drawing.Point(15, 110)
        Me.tbCopyDir.Name = "tbCopyDir"
        Me.tbCopyDir.Size = New System.Drawing.Size(200, 20)
        Me.tbCopyDir.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.tbCopyDir, "Copy found import files to this folder. Set before list imports.")
        '
        'cmdCopy
        '
        Me.cmdCopy.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdCopy.Location = New System.Drawing.Point(255, 108)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(102, 23)
        Me.cmdCopy.TabIndex = 7
        Me.cmdCopy.Text = "Copy Files"
        Me.ToolTip1.SetToolTip(Me.cmdCopy, "Copy linked files to the Export folder")
        Me.cmdCopy.UseVisualStyleBackColor = True
        '
        'cmdOpenExcel
        '
        Me.cmdOpenExcel.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOpenExcel.Location = New System.Drawing.Point(375, 108)
        Me.cmdOpenExcel.Name = "cmdOpenExcel"
        Me.cmdOpenExcel.Size = New System.Drawing.Size(102, 23)
        Me.cmdOpenExcel.TabIndex = 8
        Me.cmdOpenExcel.Text = "Open in Excel"
        Me.ToolTip1.SetToolTip(Me.cmdOpenExcel, "Open the import information in Excel")
        Me.cmdOpenExcel.UseVisualStyleBackColor = True
        '
        'tbSelItem
        '
        Me.tbSelItem.Location = New System.Drawing.Point(522, 401)
        Me.tbSelItem.Name = "tbSelItem"
        Me.tbSelItem.Size = New System.Drawing.Size(100, 20)
        Me.tbSelItem.TabIndex = 12
        Me.ToolTip1.SetToolTip(Me.tbSelItem, "Stores the selected item index")
        Me.tbSelItem.Visible = False
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Location = New System.Drawing.Point(213, 108)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(24, 23)
        Me.cmdBrowse.TabIndex = 6
        Me.cmdBrowse.Text = "...."
        Me.ToolTip1.SetToolTip(Me.cmdBrowse, "Browse for export folder")
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'cmdOpenView
        '
        Me.cmdOpenView.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOpenView.Location = New System.Drawing.Point(15, 16)
        Me.cmdOpenView.Name = "cmdOpenView"
        Me.cmdOpenView.Size = New System.Drawing.Size(102, 23)
        Me.cmdOpenView.TabIndex = 15
        Me.cmdOpenView.Text = "Open View"
        Me.ToolTip1.SetToolTip(Me.cmdOpenView, "Open the related view and highlight the import")
        Me.cmdOpenView.UseVisualStyleBackColor = True
        '
        'cmdOpenImport
        '
        Me.cmdOpenImport.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOpenImport.Location = New System.Drawing.Point(135, 16)
        Me.cmdOpenImport.Name = "cmdOpenImport"
        Me.cmdOpenImport.Size = New System.Drawing.Size(102, 23)
        Me.cmdOpenImport.TabIndex = 16
        Me.cmdOpenImport.Text = "Open Import"
        Me.ToolTip1.SetToolTip(Me.cmdOpenImport, "Open the import file in its native application")
        Me.cmdOpenImport.UseVisualStyleBackColor = True
        '
        'cmdDelImport
        '
        Me.cmdDelImport.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdDelImport.Location = New System.Drawing.Point(255, 16)
        Me.cmdDelImport.Name = "cmdDelImport"
        Me.cmdDelImport.Size = New System.Drawing.Size(102, 23)
        Me.cmdDelImport.TabIndex = 17
        Me.cmdDelImport.Text = "Delete Import"
        Me.ToolTip1.SetToolTip(Me.cmdDelImport, "Delete the import within the project")
        Me.cmdDelImport.UseVisualStyleBackColor = True
        '
        'cmdExplore
        '
        Me.cmdExplore.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdExplore.Location = New System.Drawing.Point(375, 16)
        Me.cmdExplore.Name = "cmdExplore"
        Me.cmdExplore.Size = New System.Drawing.Size(102, 23)
        Me.cmdExplore.TabIndex = 18
        Me.cmdExplore.Text = "Explore"
        Me.ToolTip1.SetToolTip(Me.cmdExplore, "Browse to the file in Windows Explorer")
        Me.cmdExplore.UseVisualStyleBackColor = True
        '
        'cbSectBox
        '
        Me.cbSectBox.AutoSize = True
        Me.cbSectBox.Location = New System.Drawing.Point(15, 51)
        Me.cbSectBox.Name = "cbSectBox"
        Me.cbSectBox.Size = New System.Drawing.Size(83, 17)
        Me.cbSectBox.TabIndex = 20
        Me.cbSectBox.Text = "Section Box"
        Me.ToolTip1.SetToolTip(Me.cbSectBox, "Show the item in a section boxed view." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) &
        "Turn section box on/off in current view.")
        Me.cbSectBox.UseVisualStyleBackColor = True
        '
        'cms1
        '
        Me.cms1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miOpenView, Me.miOpenImport, Me.miDelete, Me.miExplore})
        Me.cms1.Name = "cms1"
        Me.cms1.Size = New System.Drawing.Size(153, 92)
        '
        'miOpenView
        '
        Me.miOpenView.Name = "miOpenView"
        Me.miOpenView.Size = New System.Drawing.Size(152, 22)
        Me.miOpenView.Text = "Open View"
        '
        'miOpenImport
        '
        Me.miOpenImport.Name = "miOpenImport"
        Me.miOpenImport.Size = New System.Drawing.Size(152, 22)
        Me.miOpenImport.Text = "Open import"
        '
        'miDelete
        '
        Me.miDelete.Name = "miDelete"
        Me.miDelete.Size = New System.Drawing.Size(152, 22)
        Me.miDelete.Text = "Delete Import"
        '
        'miExplore
        '
        Me.miExplore.Name = "miExplore"
        Me.miExplore.Size = New System.Drawing.Size(152, 22)
        Me.miExplore.Text = "Open Location"
        Me.miExplore.ToolTipText = "Open the folder location for the reference"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 92)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(66, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Export folder"
        '
        'tbList
        '
        Me.tbList.Location = New System.Drawing.Point(522, 369)
        Me.tbList.Name = "tbList"
        Me.tbList.Size = New System.Drawing.Size(100, 20)
        Me.tbList.TabIndex = 10
        Me.tbList.Visible = False
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'dgImports
        '
        Me.dgImports.AllowUserToAddRows = False
        Me.dgImports.AllowUserToDeleteRows = False
        Me.dgImports.AllowUserToOrderColumns = True
        Me.dgImports.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.dgImports.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgImports.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colName, Me.colImpID, Me.colLinked, Me.colLoaded, Me.Hidden, Me.colWorkset, Me.colViewid, Me.colView, Me.colLocation, Me.colSize, Me.colDate, Me.colIcon})
        Me.dgImports.ContextMenuStrip = Me.cms1
        Me.dgImports.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgImports.Location = New System.Drawing.Point(28, 76)
        Me.dgImports.Name = "dgImports"
        Me.dgImports.RowHeadersVisible = False
        Me.dgImports.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgImports.Size = New System.Drawing.Size(875, 271)
        Me.dgImports.TabIndex = 13
        '
        'colName
        '
        Me.colName.HeaderText = "Import Name"
        Me.colName.Name = "colName"
        '
        'colImpID
        '
        Me.colImpID.HeaderText = "ID"
        Me.colImpID.Name = "colImpID"
        Me.colImpID.ReadOnly = True
        Me.colImpID.Visible = False
        Me.colImpID.Width = 43
        '
        'colLinked
        '
        Me.colLinked.HeaderText = "Linked"
        Me.colLinked.Name = "colLinked"
        Me.colLinked.ReadOnly = True
        Me.colLinked.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colLinked.Width = 50
        '
        'colLoaded
        '
        Me.colLoaded.HeaderText = "Loaded"
        Me.colLoaded.Name = "colLoaded"
        Me.colLoaded.ReadOnly = True
        Me.colLoaded.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colLoaded.Width = 50
        '
        'Hidden
        '
        Me.Hidden.HeaderText = "Hidden"
        Me.Hidden.Name = "Hidden"
        Me.Hidden.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Hidden.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.Hidden.Width = 50
        '
        'colWorkset
        '
        Me.colWorkset.HeaderText = "Workset"
        Me.colWorkset.Name = "colWorkset"
        Me.colWorkset.ReadOnly = True
        '
        'colViewid
        '
        Me.colViewid.HeaderText = "Viewid"
        Me.colViewid.Name = "colViewid"
        Me.colViewid.Visible = False
        Me.colViewid.Width = 63
        '
        'colView
        '
        Me.colView.HeaderText = "View Name"
        Me.colView.Name = "colView"
        Me.colView.ReadOnly = True
        Me.colView.Width = 150
        '
        'colLocation
        '
        Me.colLocation.HeaderText = "Location"
        Me.colLocation.Name = "colLocation"
        Me.colLocation.ReadOnly = True
        Me.colLocation.Width = 200
        '
        'colSize
        '
        Me.colSize.HeaderText = "Size MB"
        Me.colSize.Name = "colSize"
        Me.colSize.ReadOnly = True
        Me.colSize.Width = 50
        '
        'colDate
        '
        Me.colDate.HeaderText = "Date"
        Me.colDate.Name = "colDate"
        Me.colDate.ReadOnly = True
        Me.colDate.Width = 70
        '
        'colIcon
        '
        Me.colIcon.HeaderText = "Icon"
        Me.colIcon.Name = "colIcon"
        Me.colIcon.ReadOnly = True
        Me.colIcon.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colIcon.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colIcon.Width = 70
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(794, 463)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(109, 23)
        Me.cmdCancel.TabIndex = 14
        Me.cmdCancel.Text = "Done"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'grp1
        '
        Me.grp1.Controls.Add(Me.cbSectBox)
        Me.grp1.Controls.Add(Me.cmdOpenView)
        Me.grp1.Controls.Add(Me.cmdOpenImport)
        Me.grp1.Controls.Add(Me.cmdDelImport)
        Me.grp1.Controls.Add(Me.cmdExplore)
        Me.grp1.Controls.Add(Me.Label2)
        Me.grp1.Controls.Add(Me.cmdBrowse)
        Me.grp1.Controls.Add(Me.cmdOpenExcel)
        Me.grp1.Controls.Add(Me.tbCopyDir)
        Me.grp1.Controls.Add(Me.cmdCopy)
        Me.grp1.Location = New System.Drawing.Point(13, 353)
        Me.grp1.Name = "grp1"
        Me.grp1.Size = New System.Drawing.Size(492, 136)
        Me.grp1.TabIndex = 19
        Me.grp1.TabStop = False
        '
        'ImportsForm
        '
        Me.AcceptButton = Me.cmdSearch
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(915, 501)
        Me.Controls.Add(Me.grp1)
        Me.Controls.Add(Me.tbSelItem)
        Me.Controls.Add(Me.tbList)
        Me.Controls.Add(Me.dgImports)
        Me.Controls.Add(Me.cmdSearch)
        Me.Controls.Add(Me.cmdCancel)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "IMPORTS")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ImportsForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "ZentaDex - Manage Import Files"
        Me.cms1.ResumeLayout(False)
        CType(Me.dgImports, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grp1.ResumeLayout(False)
        Me.grp1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdSearch As System.Windows.Forms.Button
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbCopyDir As System.Windows.Forms.TextBox
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents cmdOpenExcel As System.Windows.Forms.Button
    Friend WithEvents tbList As System.Windows.Forms.TextBox
    Friend WithEvents cms1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents miOpenView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miOpenImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbSelItem As System.Windows.Forms.TextBox
    Friend WithEvents miExplore As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents dgImports As System.Windows.Forms.DataGridView
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOpenView As System.Windows.Forms.Button
    Friend WithEvents cmdOpenImport As System.Windows.Forms.Button
    Friend WithEvents cmdDelImport As System.Windows.Forms.Button
    Friend WithEvents cmdExplore As System.Windows.Forms.Button
    Friend WithEvents grp1 As System.Windows.Forms.GroupBox
    Friend WithEvents cbSectBox As System.Windows.Forms.CheckBox
    Friend WithEvents colName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colImpID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colLinked As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colLoaded As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Hidden As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colWorkset As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colViewid As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colView As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colLocation As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSize As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colIcon As System.Windows.Forms.DataGridViewImageColumn
End Class
