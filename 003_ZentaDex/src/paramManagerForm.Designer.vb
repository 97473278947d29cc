<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class paramManagerForm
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.dgview = New System.Windows.Forms.DataGridView()
        Me.colFoundIn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colGUID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIsType = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colVisible = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colUserModifiable = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colDataType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colGroup = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDescription = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFamCat = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDimDriven = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colFormulaDriven = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colFormula = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReporting = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.cbProjPar = New System.Windows.Forms.CheckBox()
        Me.cbFamPar = New System.Windows.Forms.CheckBox()
        Me.cbIgnore2d = New System.Windows.Forms.CheckBox()
        Me.cbUpdVals = New System.Windows.Forms.CheckBox()
        Me.cbUpdPars = New System.Windows.Forms.CheckBox()
        Me.cmdFind = New System.Windows.Forms.Button()
        Me.cmdScanFamily = New System.Windows.Forms.Button()
        Me.cmdScanCat = New System.Windows.Forms.Button()
        Me.cmdCopyParameter = New System.Windows.Forms.Button()
        Me.cmdRename = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdDeleteAll = New System.Windows.Forms.Button()
        Me.cmdMergeSelect = New System.Windows.Forms.Button()
        Me.cmdMerge = New System.Windows.Forms.Button()
        Me.cmdMergeAny = New System.Windows.Forms.Button()
        Me.cmdOpenFamily = New System.Windows.Forms.Button()
        Me.cmdOpenView = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        CType(Me.dgview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgview
        '
        Me.dgview.AllowUserToAddRows = False
        Me.dgview.AllowUserToDeleteRows = False
        Me.dgview.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgview.Location = New System.Drawing.Point(12, 41)
        Me.dgview.Name = "dgview"
        Me.dgview.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgview.Size = New System.Drawing.Size(760, 440)
        Me.dgview.TabIndex = 0
        Me.dgview.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colFoundIn, Me.colName, Me.colGUID, Me.colIsType, Me.colVisible, Me.colUserModifiable, Me.colDataType, Me.colGroup, Me.colDescription, Me.colFamCat, Me.colValue, Me.colDimDriven, Me.colFormulaDriven, Me.colFormula, Me.colCount, Me.colReporting})
        Me.colFoundIn.HeaderText = "Found In"
        Me.colFoundIn.Name = "colFoundIn"
        Me.colFoundIn.ReadOnly = True
        Me.colName.HeaderText = "Name"
        Me.colName.Name = "colName"
        Me.colName.ReadOnly = True
        Me.colGUID.HeaderText = "GUID"
        Me.colGUID.Name = "colGUID"
        Me.colGUID.ReadOnly = True
        Me.colIsType.HeaderText = "Is Type"
        Me.colIsType.Name = "colIsType"
        Me.colIsType.ReadOnly = True
        Me.colVisible.HeaderText = "Visible"
        Me.colVisible.Name = "colVisible"
        Me.colVisible.ReadOnly = True
        Me.colUserModifiable.HeaderText = "User Modifiable"
        Me.colUserModifiable.Name = "colUserModifiable"
        Me.colUserModifiable.ReadOnly = True
        Me.colDataType.HeaderText = "Data Type"
        Me.colDataType.Name = "colDataType"
        Me.colDataType.ReadOnly = True
        Me.colGroup.HeaderText = "Group / Varies"
        Me.colGroup.Name = "colGroup"
        Me.colGroup.ReadOnly = True
        Me.colDescription.HeaderText = "Description"
        Me.colDescription.Name = "colDescription"
        Me.colDescription.ReadOnly = True
        Me.colFamCat.HeaderText = "Family / Category"
        Me.colFamCat.Name = "colFamCat"
        Me.colFamCat.ReadOnly = True
        Me.colValue.HeaderText = "Value"
        Me.colValue.Name = "colValue"
        Me.colDimDriven.HeaderText = "Dimension Driven"
        Me.colDimDriven.Name = "colDimDriven"
        Me.colDimDriven.ReadOnly = True
        Me.colDimDriven.Visible = False
        Me.colFormulaDriven.HeaderText = "Formula Driven"
        Me.colFormulaDriven.Name = "colFormulaDriven"
        Me.colFormulaDriven.ReadOnly = True
        Me.colFormulaDriven.Visible = False
        Me.colFormula.HeaderText = "Formula"
        Me.colFormula.Name = "colFormula"
        Me.colFormula.ReadOnly = True
        Me.colFormula.Visible = False
        Me.colCount.HeaderText = "Count"
        Me.colCount.Name = "colCount"
        Me.colCount.ReadOnly = True
        Me.colCount.Visible = False
        Me.colReporting.HeaderText = "Reporting"
        Me.colReporting.Name = "colReporting"
        Me.colReporting.ReadOnly = True
        Me.colReporting.Visible = False
        '
        'cbProjPar
        '
        Me.cbProjPar.AutoSize = True
        Me.cbProjPar.Checked = True
        Me.cbProjPar.Location = New System.Drawing.Point(12, 12)
        Me.cbProjPar.Name = "cbProjPar"
        Me.cbProjPar.Text = "Project Parameters"
        '
        'cbFamPar
        '
        Me.cbFamPar.AutoSize = True
        Me.cbFamPar.Location = New System.Drawing.Point(142, 12)
        Me.cbFamPar.Name = "cbFamPar"
        Me.cbFamPar.Text = "Family Parameters"
        '
        'cbIgnore2d
        '
        Me.cbIgnore2d.AutoSize = True
        Me.cbIgnore2d.Checked = True
        Me.cbIgnore2d.Location = New System.Drawing.Point(272, 12)
        Me.cbIgnore2d.Name = "cbIgnore2d"
        Me.cbIgnore2d.Text = "Ignore 2D Families"
        '
        'cbUpdVals
        '
        Me.cbUpdVals.AutoSize = True
        Me.cbUpdVals.Location = New System.Drawing.Point(402, 12)
        Me.cbUpdVals.Name = "cbUpdVals"
        Me.cbUpdVals.Text = "Update Values"
        '
        'cbUpdPars
        '
        Me.cbUpdPars.AutoSize = True
        Me.cbUpdPars.Location = New System.Drawing.Point(532, 12)
        Me.cbUpdPars.Name = "cbUpdPars"
        Me.cbUpdPars.Text = "Update Parameters"
        '
        'cmdFind
        '
        Me.cmdFind.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFind.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdFind.Location = New System.Drawing.Point(780, 41)
        Me.cmdFind.Name = "cmdFind"
        Me.cmdFind.Size = New System.Drawing.Size(110, 23)
        Me.cmdFind.Text = "Find"
        Me.cmdFind.UseVisualStyleBackColor = True
        '
        'cmdScanFamily
        '
        Me.cmdScanFamily.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdScanFamily.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdScanFamily.Location = New System.Drawing.Point(780, 70)
        Me.cmdScanFamily.Name = "cmdScanFamily"
        Me.cmdScanFamily.Size = New System.Drawing.Size(110, 23)
        Me.cmdScanFamily.Text = "Scan Family"
        Me.cmdScanFamily.UseVisualStyleBackColor = True
        '
        'cmdScanCat
        '
        Me.cmdScanCat.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdScanCat.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdScanCat.Location = New System.Drawing.Point(780, 99)
        Me.cmdScanCat.Name = "cmdScanCat"
        Me.cmdScanCat.Size = New System.Drawing.Size(110, 23)
        Me.cmdScanCat.Text = "Scan Categories"
        Me.cmdScanCat.UseVisualStyleBackColor = True
        '
        'cmdCopyParameter
        '
        Me.cmdCopyParameter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCopyParameter.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdCopyParameter.Location = New System.Drawing.Point(780, 138)
        Me.cmdCopyParameter.Name = "cmdCopyParameter"
        Me.cmdCopyParameter.Size = New System.Drawing.Size(110, 23)
        Me.cmdCopyParameter.Text = "Copy Parameter"
        Me.cmdCopyParameter.UseVisualStyleBackColor = True
        '
        'cmdRename
        '
        Me.cmdRename.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRename.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdRename.Location = New System.Drawing.Point(780, 167)
        Me.cmdRename.Name = "cmdRename"
        Me.cmdRename.Size = New System.Drawing.Size(110, 23)
        Me.cmdRename.Text = "Rename"
        Me.cmdRename.UseVisualStyleBackColor = True
        '
        'cmdDelete
        '
        Me.cmdDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDelete.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdDelete.Location = New System.Drawing.Point(780, 196)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(110, 23)
        Me.cmdDelete.Text = "Delete"
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'cmdDeleteAll
        '
        Me.cmdDeleteAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDeleteAll.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdDeleteAll.Location = New System.Drawing.Point(780, 225)
        Me.cmdDeleteAll.Name = "cmdDeleteAll"
        Me.cmdDeleteAll.Size = New System.Drawing.Size(110, 23)
        Me.cmdDeleteAll.Text = "Delete in All"
        Me.cmdDeleteAll.UseVisualStyleBackColor = True
        '
        'cmdMergeSelect
        '
        Me.cmdMergeSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMergeSelect.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdMergeSelect.Location = New System.Drawing.Point(780, 254)
        Me.cmdMergeSelect.Name = "cmdMergeSelect"
        Me.cmdMergeSelect.Size = New System.Drawing.Size(110, 23)
        Me.cmdMergeSelect.Text = "Merge Into..."
        Me.cmdMergeSelect.UseVisualStyleBackColor = True
        '
        'cmdMerge
        '
        Me.cmdMerge.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMerge.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdMerge.Location = New System.Drawing.Point(780, 283)
        Me.cmdMerge.Name = "cmdMerge"
        Me.cmdMerge.Size = New System.Drawing.Size(110, 23)
        Me.cmdMerge.Text = "Merge"
        Me.cmdMerge.UseVisualStyleBackColor = True
        '
        'cmdMergeAny
        '
        Me.cmdMergeAny.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMergeAny.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdMergeAny.Location = New System.Drawing.Point(780, 312)
        Me.cmdMergeAny.Name = "cmdMergeAny"
        Me.cmdMergeAny.Size = New System.Drawing.Size(110, 23)
        Me.cmdMergeAny.Text = "Merge Any"
        Me.cmdMergeAny.UseVisualStyleBackColor = True
        '
        'cmdOpenFamily
        '
        Me.cmdOpenFamily.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOpenFamily.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOpenFamily.Location = New System.Drawing.Point(780, 341)
        Me.cmdOpenFamily.Name = "cmdOpenFamily"
        Me.cmdOpenFamily.Size = New System.Drawing.Size(110, 23)
        Me.cmdOpenFamily.Text = "Open Family"
        Me.cmdOpenFamily.UseVisualStyleBackColor = True
        '
        'cmdOpenView
        '
        Me.cmdOpenView.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOpenView.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOpenView.Location = New System.Drawing.Point(780, 370)
        Me.cmdOpenView.Name = "cmdOpenView"
        Me.cmdOpenView.Size = New System.Drawing.Size(110, 23)
        Me.cmdOpenView.Text = "Open View"
        Me.cmdOpenView.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(780, 458)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(110, 23)
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'paramManagerForm
        '
        Me.CancelButton = Me.cmdClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(902, 493)
        Me.Controls.Add(Me.cbProjPar)
        Me.Controls.Add(Me.cbFamPar)
        Me.Controls.Add(Me.cbIgnore2d)
        Me.Controls.Add(Me.cbUpdVals)
        Me.Controls.Add(Me.cbUpdPars)
        Me.Controls.Add(Me.cmdFind)
        Me.Controls.Add(Me.cmdScanFamily)
        Me.Controls.Add(Me.cmdScanCat)
        Me.Controls.Add(Me.cmdCopyParameter)
        Me.Controls.Add(Me.cmdRename)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdDeleteAll)
        Me.Controls.Add(Me.cmdMergeSelect)
        Me.Controls.Add(Me.cmdMerge)
        Me.Controls.Add(Me.cmdMergeAny)
        Me.Controls.Add(Me.cmdOpenFamily)
        Me.Controls.Add(Me.cmdOpenView)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.dgview)
        Me.Name = "paramManagerForm"
        Me.Text = "Parameter Manager"
        CType(Me.dgview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgview As System.Windows.Forms.DataGridView
    Friend WithEvents colFoundIn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colGUID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colIsType As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colVisible As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colUserModifiable As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colDataType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colGroup As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDescription As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFamCat As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDimDriven As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colFormulaDriven As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colFormula As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCount As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colReporting As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents cbProjPar As System.Windows.Forms.CheckBox
    Friend WithEvents cbFamPar As System.Windows.Forms.CheckBox
    Friend WithEvents cbIgnore2d As System.Windows.Forms.CheckBox
    Friend WithEvents cbUpdVals As System.Windows.Forms.CheckBox
    Friend WithEvents cbUpdPars As System.Windows.Forms.CheckBox
    Friend WithEvents cmdFind As System.Windows.Forms.Button
    Friend WithEvents cmdScanFamily As System.Windows.Forms.Button
    Friend WithEvents cmdScanCat As System.Windows.Forms.Button
    Friend WithEvents cmdCopyParameter As System.Windows.Forms.Button
    Friend WithEvents cmdRename As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdDeleteAll As System.Windows.Forms.Button
    Friend WithEvents cmdMergeSelect As System.Windows.Forms.Button
    Friend WithEvents cmdMerge As System.Windows.Forms.Button
    Friend WithEvents cmdMergeAny As System.Windows.Forms.Button
    Friend WithEvents cmdOpenFamily As System.Windows.Forms.Button
    Friend WithEvents cmdOpenView As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
End Class
