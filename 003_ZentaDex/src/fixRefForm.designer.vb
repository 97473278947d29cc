<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fixRefForm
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
        Me.lvFind = New System.Windows.Forms.ListView()
        Me.colName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colHidden = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colId = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdHide = New System.Windows.Forms.Button()
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lvFind
        '
        Me.lvFind.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName, Me.colType, Me.colHidden, Me.colId})
        Me.lvFind.FullRowSelect = True
        Me.lvFind.GridLines = True
        Me.lvFind.Location = New System.Drawing.Point(21, 25)
        Me.lvFind.Name = "lvFind"
        Me.lvFind.Size = New System.Drawing.Size(571, 192)
        Me.lvFind.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvFind.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.lvFind, "Select sheets that reference should not appear in")
        Me.lvFind.UseCompatibleStateImageBehavior = False
        Me.lvFind.View = System.Windows.Forms.View.Details
        '
        'colName
        '
        Me.colName.Text = "Sheet"
        Me.colName.Width = 327
        '
        'colType
        '
        Me.colType.Text = "View Name"
        Me.colType.Width = 180
        '
        'colHidden
        '
        Me.colHidden.Text = "Is Hidden"
        '
        'colId
        '
        Me.colId.Text = "ID"
        Me.colId.Width = 0
        '
        'cmdHide
        '
        Me.cmdHide.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdHide.Location = New System.Drawing.Point(461, 238)
        Me.cmdHide.Name = "cmdHide"
        Me.cmdHide.Size = New System.Drawing.Size(131, 23)
        Me.cmdHide.TabIndex = 5
        Me.cmdHide.Text = "Hide/UnHide in Views"
        Me.ToolTip1.SetToolTip(Me.cmdHide, "Hide / UnHide view marker in selected views")
        Me.cmdHide.UseVisualStyleBackColor = True
        '
        'cmdAll
        '
        Me.cmdAll.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdAll.Location = New System.Drawing.Point(21, 238)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(99, 23)
        Me.cmdAll.TabIndex = 6
        Me.cmdAll.Text = "Show All Views"
        Me.ToolTip1.SetToolTip(Me.cmdAll, "Show all views item occurs in")
        Me.cmdAll.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(316, 238)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(125, 23)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'fixRefForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(615, 278)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdAll)
        Me.Controls.Add(Me.cmdHide)
        Me.Controls.Add(Me.lvFind)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "UPDATE REFERENCE")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fixRefForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "ZentaDex - Fix sheet references"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvFind As System.Windows.Forms.ListView
    Friend WithEvents colName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colType As System.Windows.Forms.ColumnHeader
    Friend WithEvents colId As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdHide As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cmdAll As Windows.Forms.Button
    Friend WithEvents colHidden As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdCancel As Windows.Forms.Button
End Class
