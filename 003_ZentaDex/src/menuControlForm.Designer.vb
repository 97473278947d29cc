<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
<CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1001")>
Partial Class menuControlForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(menuControlForm))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.dgMenu = New ZentaDex.SortedDataGridView()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EnableAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.cMenu = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cItem = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cEnabled = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.cID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.dgMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgMenu
        '
        Me.dgMenu.AllowUserToAddRows = False
        Me.dgMenu.AllowUserToDeleteRows = False
        Me.dgMenu.AllowUserToResizeRows = False
        Me.dgMenu.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgMenu.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.cMenu, Me.cItem, Me.cEnabled, Me.cID})
        Me.dgMenu.ContextMenuStrip = Me.ContextMenuStrip1
        Me.dgMenu.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.dgMenu.Location = New System.Drawing.Point(22, 53)
        Me.dgMenu.MaxSortColumns = 3
        Me.dgMenu.MultiSelect = False
        Me.dgMenu.Name = "dgMenu"
        Me.dgMenu.RowHeadersVisible = False
        Me.dgMenu.ShowCellErrors = False
        Me.dgMenu.ShowEditingIcon = False
        Me.dgMenu.ShowRowErrors = False
        Me.dgMenu.Size = New System.Drawing.Size(404, 197)
        Me.dgMenu.SortedColumns = CType(resources.GetObject("dgMenu.SortedColumns"), System.Collections.Generic.List(Of ZentaDex.DataGridComparer.SortColDefn))
        Me.dgMenu.SuspendRepaint = False
        Me.dgMenu.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.dgMenu, "Set visibility of Commands")
        '
        'cMenu
        '
        Me.cMenu.HeaderText = "Menu"
        Me.cMenu.Name = "cMenu"
        Me.cMenu.ReadOnly = True
        '
        'cItem
        '
        Me.cItem.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.cItem.HeaderText = "Command"
        Me.cItem.Name = "cItem"
        Me.cItem.ReadOnly = True
        '
        'cEnabled
        '
        Me.cEnabled.HeaderText = "Enabled"
        Me.cEnabled.Name = "cEnabled"
        '
        'cID
        '
        Me.cID.HeaderText = "ID"
        Me.cID.Name = "cID"
        Me.cID.Visible = False
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EnableAllToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(127, 26)
        '
        'EnableAllToolStripMenuItem
        '
        Me.EnableAllToolStripMenuItem.Name = "EnableAllToolStripMenuItem"
        Me.EnableAllToolStripMenuItem.Size = New System.Drawing.Size(126, 22)
        Me.EnableAllToolStripMenuItem.Text = "Enable All"
        '
        'menuControlForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(446, 262)
        Me.Controls.Add(Me.dgMenu)
        Me.HelpProvider1.SetHelpKeyword(Me, "MENU CONTROL")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "menuControlForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Menu Control Form"
        CType(Me.dgMenu, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgMenu As SortedDataGridView
    Friend WithEvents cMenu As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cItem As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cEnabled As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents cID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents EnableAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
