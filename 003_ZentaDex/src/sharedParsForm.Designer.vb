<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sharedParsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(sharedParsForm))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.dgPars = New ZentaDex.SortedDataGridView()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.colRenRep = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colFamType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colParName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPickShared = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.colParType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colProjShared = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colParGroup = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colIsInstance = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colNewParName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNewPickShared = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.colNewProjShared = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colNewParGroup = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colNewIsInstance = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colNewValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colChangeCase = New System.Windows.Forms.DataGridViewComboBoxColumn()
        CType(Me.dgPars, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgPars
        '
        Me.dgPars.AllowDrop = True
        Me.dgPars.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgPars.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgPars.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colRenRep, Me.colFamType, Me.colParName, Me.colPickShared, Me.colParType, Me.colProjShared, Me.colParGroup, Me.colIsInstance, Me.colNewParName, Me.colNewPickShared, Me.colNewProjShared, Me.colNewParGroup, Me.colNewIsInstance, Me.colNewValue, Me.colChangeCase})
        Me.dgPars.Location = New System.Drawing.Point(12, 50)
        Me.dgPars.MaxSortColumns = 3
        Me.dgPars.Name = "dgPars"
        Me.dgPars.RowHeadersWidth = 25
        Me.dgPars.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgPars.Size = New System.Drawing.Size(1264, 238)
        Me.dgPars.SortedColumns = CType(resources.GetObject("dgPars.SortedColumns"), System.Collections.Generic.List(Of DataGridComparer.SortColDefn))
        Me.dgPars.SuspendRepaint = False
        Me.dgPars.TabIndex = 0
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(102, 12)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(12, 12)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'colRenRep
        '
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.colRenRep.DefaultCellStyle = DataGridViewCellStyle1
        Me.colRenRep.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.colRenRep.HeaderText = "Operation"
        Me.colRenRep.Items.AddRange(New Object() {"No Change", "Update", "Rename Only", "Rename and Update", "Replace", "Add", "Rename and Add", "Replace and Add", "Delete"})
        Me.colRenRep.MinimumWidth = 60
        Me.colRenRep.Name = "colRenRep"
        Me.colRenRep.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colRenRep.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colRenRep.ToolTipText = "Select the operation to be applied to the parameter"
        '
        'colFamType
        '
        Me.colFamType.HeaderText = "Family Type"
        Me.colFamType.MinimumWidth = 60
        Me.colFamType.Name = "colFamType"
        Me.colFamType.ReadOnly = True
        Me.colFamType.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colFamType.ToolTipText = "The family type. Use All to consider all families."
        '
        'colParName
        '
        Me.colParName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colParName.HeaderText = "Parameter Name"
        Me.colParName.MinimumWidth = 100
        Me.colParName.Name = "colParName"
        Me.colParName.ToolTipText = "The existing parameter name"
        '
        'colPickShared
        '
        Me.colPickShared.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colPickShared.HeaderText = "Pick Shared Parameter"
        Me.colPickShared.MinimumWidth = 60
        Me.colPickShared.Name = "colPickShared"
        Me.colPickShared.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colPickShared.Text = "Pick"
        Me.colPickShared.ToolTipText = "Select a shared parameter."
        Me.colPickShared.UseColumnTextForButtonValue = True
        Me.colPickShared.Width = 60
        '
        'colParType
        '
        Me.colParType.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.colParType.HeaderText = "Parameter Type"
        Me.colParType.Items.AddRange(New Object() {"Angle", "Area", "Currency", "FamilyType", "Integer", "Length", "MassDensity", "Material", "Length", "Number", "Slope", "Text", "URL", "Volume", "YesNo"})
        Me.colParType.MinimumWidth = 60
        Me.colParType.Name = "colParType"
        Me.colParType.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colParType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colParType.ToolTipText = "The parameter type"
        '
        'colProjShared
        '
        Me.colProjShared.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.colProjShared.HeaderText = "Shared / Project Parameter"
        Me.colProjShared.Items.AddRange(New Object() {"Shared Parameter", "Project Parameter", "BuiltInParameter"})
        Me.colProjShared.MinimumWidth = 60
        Me.colProjShared.Name = "colProjShared"
        Me.colProjShared.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colProjShared.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colProjShared.ToolTipText = "Is the parameter a shared or a project parameter"
        '
        'colParGroup
        '
        Me.colParGroup.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.colParGroup.HeaderText = "Parameter Group"
        Me.colParGroup.MinimumWidth = 60
        Me.colParGroup.Name = "colParGroup"
        Me.colParGroup.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colParGroup.Sorted = True
        Me.colParGroup.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colParGroup.ToolTipText = "The existing group the parameter appears in"
        '
        'colIsInstance
        '
        Me.colIsInstance.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colIsInstance.FalseValue = "FALSE"
        Me.colIsInstance.HeaderText = "Is Instance"
        Me.colIsInstance.MinimumWidth = 50
        Me.colIsInstance.Name = "colIsInstance"
        Me.colIsInstance.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colIsInstance.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colIsInstance.ToolTipText = "Is this an instance or type parameter."
        Me.colIsInstance.TrueValue = "TRUE"
        Me.colIsInstance.Width = 50
        '
        'colNewParName
        '
        Me.colNewParName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.colNewParName.DefaultCellStyle = DataGridViewCellStyle2
        Me.colNewParName.HeaderText = "New Parameter Name"
        Me.colNewParName.MinimumWidth = 100
        Me.colNewParName.Name = "colNewParName"
        Me.colNewParName.ToolTipText = "Parameter name to be used in Rename, Replace, or Add operations."
        '
        'colNewPickShared
        '
        Me.colNewPickShared.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.colNewPickShared.DefaultCellStyle = DataGridViewCellStyle3
        Me.colNewPickShared.HeaderText = "Pick Shared Parameter"
        Me.colNewPickShared.MinimumWidth = 60
        Me.colNewPickShared.Name = "colNewPickShared"
        Me.colNewPickShared.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colNewPickShared.Width = 60
        '
        'colNewProjShared
        '
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.colNewProjShared.DefaultCellStyle = DataGridViewCellStyle4
        Me.colNewProjShared.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.colNewProjShared.HeaderText = "New Parameter Shared / Project"
        Me.colNewProjShared.Items.AddRange(New Object() {"", "Shared Parameter", "Project Parameter", "BuiltInParameter"})
        Me.colNewProjShared.MinimumWidth = 50
        Me.colNewProjShared.Name = "colNewProjShared"
        Me.colNewProjShared.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'colNewParGroup
        '
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.colNewParGroup.DefaultCellStyle = DataGridViewCellStyle5
        Me.colNewParGroup.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.colNewParGroup.HeaderText = "New Parameter Group"
        Me.colNewParGroup.MinimumWidth = 50
        Me.colNewParGroup.Name = "colNewParGroup"
        Me.colNewParGroup.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colNewParGroup.Sorted = True
        Me.colNewParGroup.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colNewParGroup.ToolTipText = "Select the group that this parameter will appear under"
        '
        'colNewIsInstance
        '
        Me.colNewIsInstance.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle6.NullValue = False
        Me.colNewIsInstance.DefaultCellStyle = DataGridViewCellStyle6
        Me.colNewIsInstance.HeaderText = "New Is Instance"
        Me.colNewIsInstance.MinimumWidth = 50
        Me.colNewIsInstance.Name = "colNewIsInstance"
        Me.colNewIsInstance.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colNewIsInstance.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colNewIsInstance.Width = 50
        '
        'colNewValue
        '
        Me.colNewValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle7.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.colNewValue.DefaultCellStyle = DataGridViewCellStyle7
        Me.colNewValue.HeaderText = "New Value"
        Me.colNewValue.MinimumWidth = 60
        Me.colNewValue.Name = "colNewValue"
        Me.colNewValue.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colNewValue.ToolTipText = "Value to change the parameter to."
        Me.colNewValue.Width = 60
        '
        'colChangeCase
        '
        Me.colChangeCase.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colChangeCase.HeaderText = "Change Case"
        Me.colChangeCase.Items.AddRange(New Object() {"No Change", "Upper", "Lower", "Proper", "NA"})
        Me.colChangeCase.MinimumWidth = 80
        Me.colChangeCase.Name = "colChangeCase"
        Me.colChangeCase.ToolTipText = "Change the case of Text items"
        Me.colChangeCase.Width = 80
        '
        'sharedParsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1289, 300)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.dgPars)
        Me.HelpProvider1.SetHelpKeyword(Me, "Parameters Dialogue")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "sharedParsForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Family Parameters"
        CType(Me.dgPars, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgPars As SortedDataGridView
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents colNewPar As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents colRenRep As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colFamType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colParName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPickShared As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents colParType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colProjShared As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colParGroup As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colIsInstance As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colNewParName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colNewPickShared As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents colNewProjShared As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colNewParGroup As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colNewIsInstance As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colNewValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colChangeCase As System.Windows.Forms.DataGridViewComboBoxColumn
End Class
