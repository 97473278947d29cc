<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class viewFilterManagerForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(viewFilterManagerForm))
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.dgv = New ZentaDex.SortedDataGridView()
        Me.colID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colScale = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdOpenViews = New System.Windows.Forms.Button()
        Me.cmdOpenTemplateViews = New System.Windows.Forms.Button()
        Me.cmdOpenAllViews = New System.Windows.Forms.Button()
        Me.cmdListTemplates = New System.Windows.Forms.Button()
        Me.cmdCompareSettings = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        Me.dgv.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colID, Me.colName, Me.colType, Me.colScale, Me.Column1, Me.Column2})
        Me.dgv.Location = New System.Drawing.Point(12, 117)
        Me.dgv.MaxSortColumns = 3
        Me.dgv.Name = "dgv"
        Me.dgv.RowHeadersVisible = False
        Me.dgv.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv.ShowEditingIcon = False
        Me.dgv.Size = New System.Drawing.Size(684, 351)
        Me.dgv.SortedColumns = CType(resources.GetObject("dgv.SortedColumns"), System.Collections.Generic.List(Of ZentaDex.DataGridComparer.SortColDefn))
        Me.dgv.SuspendRepaint = False
        Me.dgv.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.dgv, "Select views to be placed on sheets." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "View will be placed according t" & _
        "o the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "order they were selected.")
        '
        'colID
        '
        Me.colID.HeaderText = "ID"
        Me.colID.Name = "colID"
        Me.colID.Visible = False
        '
        'colName
        '
        Me.colName.FillWeight = 253.8071!
        Me.colName.HeaderText = "Filter Name"
        Me.colName.Name = "colName"
        '
        'colType
        '
        Me.colType.FillWeight = 61.54816!
        Me.colType.HeaderText = "In Templates"
        Me.colType.Name = "colType"
        Me.colType.ToolTipText = "The number of view templates that use this filter"
        '
        'colScale
        '
        Me.colScale.FillWeight = 61.54816!
        Me.colScale.HeaderText = "In Templated Views"
        Me.colScale.Name = "colScale"
        Me.colScale.ToolTipText = "The number of views where this is filter is applied by a template"
        '
        'Column1
        '
        Me.Column1.FillWeight = 61.54816!
        Me.Column1.HeaderText = "In Non Templated Views"
        Me.Column1.Name = "Column1"
        Me.Column1.ToolTipText = "The number of views where the filter is applied not using a template"
        '
        'Column2
        '
        Me.Column2.FillWeight = 61.54816!
        Me.Column2.HeaderText = "Affected Views"
        Me.Column2.Name = "Column2"
        Me.Column2.ToolTipText = "The number of views where this filter is applied"
        '
        'cmdDelete
        '
        Me.cmdDelete.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdDelete.Location = New System.Drawing.Point(568, 54)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(128, 23)
        Me.cmdDelete.TabIndex = 12
        Me.cmdDelete.Text = "Delete Filters"
        Me.ToolTip1.SetToolTip(Me.cmdDelete, "Delete the selected filters")
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'cmdOpenViews
        '
        Me.cmdOpenViews.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOpenViews.Location = New System.Drawing.Point(12, 15)
        Me.cmdOpenViews.Name = "cmdOpenViews"
        Me.cmdOpenViews.Size = New System.Drawing.Size(147, 23)
        Me.cmdOpenViews.TabIndex = 13
        Me.cmdOpenViews.Text = "Open Views"
        Me.ToolTip1.SetToolTip(Me.cmdOpenViews, "Open the views where the filter is directly applied")
        Me.cmdOpenViews.UseVisualStyleBackColor = True
        '
        'cmdOpenTemplateViews
        '
        Me.cmdOpenTemplateViews.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOpenTemplateViews.Location = New System.Drawing.Point(168, 15)
        Me.cmdOpenTemplateViews.Name = "cmdOpenTemplateViews"
        Me.cmdOpenTemplateViews.Size = New System.Drawing.Size(147, 23)
        Me.cmdOpenTemplateViews.TabIndex = 14
        Me.cmdOpenTemplateViews.Text = "Open Templated Views"
        Me.ToolTip1.SetToolTip(Me.cmdOpenTemplateViews, "Open the views where the filter is applied via a template view")
        Me.cmdOpenTemplateViews.UseVisualStyleBackColor = True
        '
        'cmdOpenAllViews
        '
        Me.cmdOpenAllViews.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOpenAllViews.Location = New System.Drawing.Point(324, 15)
        Me.cmdOpenAllViews.Name = "cmdOpenAllViews"
        Me.cmdOpenAllViews.Size = New System.Drawing.Size(147, 23)
        Me.cmdOpenAllViews.TabIndex = 15
        Me.cmdOpenAllViews.Text = "Open All Views"
        Me.ToolTip1.SetToolTip(Me.cmdOpenAllViews, "Open all the views where the filter is applied")
        Me.cmdOpenAllViews.UseVisualStyleBackColor = True
        '
        'cmdListTemplates
        '
        Me.cmdListTemplates.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdListTemplates.Location = New System.Drawing.Point(168, 54)
        Me.cmdListTemplates.Name = "cmdListTemplates"
        Me.cmdListTemplates.Size = New System.Drawing.Size(147, 23)
        Me.cmdListTemplates.TabIndex = 16
        Me.cmdListTemplates.Text = "List Template Views"
        Me.ToolTip1.SetToolTip(Me.cmdListTemplates, "List the Template Views using this filter")
        Me.cmdListTemplates.UseVisualStyleBackColor = True
        '
        'cmdCompareSettings
        '
        Me.cmdCompareSettings.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdCompareSettings.Location = New System.Drawing.Point(12, 54)
        Me.cmdCompareSettings.Name = "cmdCompareSettings"
        Me.cmdCompareSettings.Size = New System.Drawing.Size(147, 23)
        Me.cmdCompareSettings.TabIndex = 17
        Me.cmdCompareSettings.Text = "Compare Settings"
        Me.ToolTip1.SetToolTip(Me.cmdCompareSettings, "Display the Override settings applied directly" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "to views and also any View " & _
        "Templates. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Views reliant on" & _
        " a view template will not be" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "displayed, as these are controlled via" & _
        " the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "template(s).")
        Me.cmdCompareSettings.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(568, 15)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(128, 23)
        Me.cmdCancel.TabIndex = 11
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'viewFilterManagerForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(708, 479)
        Me.Controls.Add(Me.cmdCompareSettings)
        Me.Controls.Add(Me.cmdListTemplates)
        Me.Controls.Add(Me.cmdOpenAllViews)
        Me.Controls.Add(Me.cmdOpenTemplateViews)
        Me.Controls.Add(Me.cmdOpenViews)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.dgv)
        Me.HelpProvider1.SetHelpKeyword(Me, "VIEW FILTER MANAGER")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "viewFilterManagerForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "View Filter Manager"
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents dgv As ZentaDex.SortedDataGridView
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents colID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colScale As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cmdOpenViews As System.Windows.Forms.Button
    Friend WithEvents cmdOpenTemplateViews As System.Windows.Forms.Button
    Friend WithEvents cmdOpenAllViews As System.Windows.Forms.Button
    Friend WithEvents cmdListTemplates As System.Windows.Forms.Button
    Friend WithEvents cmdCompareSettings As System.Windows.Forms.Button
End Class
