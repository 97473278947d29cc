<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Serializable()>
Partial Class dataViewGridForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dataViewGridForm))
        Me.ExportToExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.selNone = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdPickPars = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.DataGridView = New ZentaDex.SortedDataGridView()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.DataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ExportToExcelToolStripMenuItem
        '
        Me.ExportToExcelToolStripMenuItem.Name = "ExportToExcelToolStripMenuItem"
        Me.ExportToExcelToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ExportToExcelToolStripMenuItem.Text = "Export to Excel"
        '
        'SelAll
        '
        Me.SelAll.Name = "SelAll"
        Me.SelAll.Size = New System.Drawing.Size(32, 19)
        '
        'selNone
        '
        Me.selNone.Name = "selNone"
        Me.selNone.Size = New System.Drawing.Size(32, 19)
        '
        'cmdPickPars
        '
        Me.cmdPickPars.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdPickPars.Location = New System.Drawing.Point(14, 361)
        Me.cmdPickPars.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cmdPickPars.Name = "cmdPickPars"
        Me.cmdPickPars.Size = New System.Drawing.Size(125, 27)
        Me.cmdPickPars.TabIndex = 3
        Me.cmdPickPars.Text = "Pick Columns"
        Me.cmdPickPars.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(262, 361)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(99, 27)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(369, 361)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(98, 27)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'DataGridView
        '
        Me.DataGridView.AllowDrop = True
        Me.DataGridView.AllowUserToAddRows = False
        Me.DataGridView.AllowUserToDeleteRows = False
        Me.DataGridView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.DataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView.ContextMenuStrip = Me.ContextMenuStrip1
        Me.DataGridView.isSortable = True
        Me.DataGridView.Location = New System.Drawing.Point(14, 54)
        Me.DataGridView.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.DataGridView.MaxSortColumns = 3
        Me.DataGridView.Name = "DataGridView"
        Me.DataGridView.ReadOnly = True
        Me.DataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView.ShowCellErrors = False
        Me.DataGridView.ShowEditingIcon = False
        Me.DataGridView.ShowRowErrors = False
        Me.DataGridView.Size = New System.Drawing.Size(456, 298)
        Me.DataGridView.SortedColumnDoubleClick = True
        Me.DataGridView.SortedColumns = CType(resources.GetObject("DataGridView.SortedColumns"), System.Collections.Generic.List(Of ZentaDex.DataGridComparer.SortColDefn))
        Me.DataGridView.SuspendRepaint = False
        Me.DataGridView.TabIndex = 0
        '
        'dataViewGridForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(488, 402)
        Me.Controls.Add(Me.cmdPickPars)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.DataGridView)
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "dataViewGridForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "dataGridFormNew"
        CType(Me.DataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents cmdPickPars As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents DataGridView As ZentaDex.SortedDataGridView
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ExportToExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents selNone As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
