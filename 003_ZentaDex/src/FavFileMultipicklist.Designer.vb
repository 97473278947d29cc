<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FavFileMultipicklist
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
        Me.colName = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.colType = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.colId = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.CMS1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.miRemove = New System.Windows.Forms.ToolStripMenuItem()
        Me.miProcess = New System.Windows.Forms.ToolStripMenuItem()
        Me.miActView = New System.Windows.Forms.ToolStripMenuItem()
        Me.miAddItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdRemove = New System.Windows.Forms.Button()
        Me.cmdProcess = New System.Windows.Forms.Button()
        Me.cmdAddCurView = New System.Windows.Forms.Button()
        Me.cmdAddItem = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.CMS1.SuspendLayout
        Me.SuspendLayout
        '
        'lvFind
        '
        Me.lvFind.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName, Me.colType, Me.colId})
        Me.lvFind.ContextMenuStrip = Me.CMS1
        Me.lvFind.FullRowSelect = true
        Me.lvFind.GridLines = true
        Me.lvFind.Location = New System.Drawing.Point(23, 50)
        Me.lvFind.Name = "lvFind"
        Me.lvFind.Size = New System.Drawing.Size(583, 194)
        Me.lvFind.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvFind.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.lvFind, "Double click item to place / open item")
        Me.lvFind.UseCompatibleStateImageBehavior = false
        Me.lvFind.View = System.Windows.Forms.View.Details
        '
        'colName
        '
        Me.colName.Text = "Name"
        Me.colName.Width = 350
        '
        'colType
        '
        Me.colType.Text = "Type"
        Me.colType.Width = 180
        '
        'colId
        '
        Me.colId.Text = "ID"
        Me.colId.Width = 50
        '
        'CMS1
        '
        Me.CMS1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miRemove, Me.miProcess, Me.miActView, Me.miAddItem})
        Me.CMS1.Name = "CMS1"
        Me.CMS1.Size = New System.Drawing.Size(136, 92)
        '
        'miRemove
        '
        Me.miRemove.Name = "miRemove"
        Me.miRemove.Size = New System.Drawing.Size(152, 22)
        Me.miRemove.Text = "Remove"
        '
        'miProcess
        '
        Me.miProcess.Name = "miProcess"
        Me.miProcess.Size = New System.Drawing.Size(152, 22)
        Me.miProcess.Text = "Process"
        '
        'miActView
        '
        Me.miActView.Name = "miActView"
        Me.miActView.Size = New System.Drawing.Size(152, 22)
        Me.miActView.Text = "Active View"
        Me.miActView.ToolTipText = "Add the active view"
        '
        'miAddItem
        '
        Me.miAddItem.Name = "miAddItem"
        Me.miAddItem.Size = New System.Drawing.Size(152, 22)
        Me.miAddItem.Text = "Add Item"
        Me.miAddItem.ToolTipText = "Pick and add items to favourites"
        '
        'cmdRemove
        '
        Me.cmdRemove.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdRemove.Location = New System.Drawing.Point(138, 12)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.Size = New System.Drawing.Size(95, 23)
        Me.cmdRemove.TabIndex = 5
        Me.cmdRemove.Text = "Remove"
        Me.ToolTip1.SetToolTip(Me.cmdRemove, "Remove Item  from favourites list")
        Me.cmdRemove.UseVisualStyleBackColor = true
        '
        'cmdProcess
        '
        Me.cmdProcess.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdProcess.Location = New System.Drawing.Point(23, 12)
        Me.cmdProcess.Name = "cmdProcess"
        Me.cmdProcess.Size = New System.Drawing.Size(95, 23)
        Me.cmdProcess.TabIndex = 6
        Me.cmdProcess.Text = "Process"
        Me.ToolTip1.SetToolTip(Me.cmdProcess, "e.g., Go to view, Place Item")
        Me.cmdProcess.UseVisualStyleBackColor = true
        '
        'cmdAddCurView
        '
        Me.cmdAddCurView.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdAddCurView.Location = New System.Drawing.Point(253, 12)
        Me.cmdAddCurView.Name = "cmdAddCurView"
        Me.cmdAddCurView.Size = New System.Drawing.Size(95, 23)
        Me.cmdAddCurView.TabIndex = 7
        Me.cmdAddCurView.Text = "Current View"
        Me.ToolTip1.SetToolTip(Me.cmdAddCurView, "Add the current view to the favourites list")
        Me.cmdAddCurView.UseVisualStyleBackColor = true
        '
        'cmdAddItem
        '
        Me.cmdAddItem.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdAddItem.Location = New System.Drawing.Point(368, 12)
        Me.cmdAddItem.Name = "cmdAddItem"
        Me.cmdAddItem.Size = New System.Drawing.Size(95, 23)
        Me.cmdAddItem.TabIndex = 8
        Me.cmdAddItem.Text = "Add Item(s)"
        Me.ToolTip1.SetToolTip(Me.cmdAddItem, "Select element(s) to add to favourites. Use escape"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"to finish picking.")
        Me.cmdAddItem.UseVisualStyleBackColor = true
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(531, 12)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = true
        '
        'FavFileMultipicklist
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(622, 256)
        Me.Controls.Add(Me.cmdAddItem)
        Me.Controls.Add(Me.cmdAddCurView)
        Me.Controls.Add(Me.cmdProcess)
        Me.Controls.Add(Me.cmdRemove)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.lvFind)
        Me.HelpButton = true
        Me.HelpProvider1.SetHelpKeyword(Me,"ARFAVS")
        Me.HelpProvider1.SetHelpNavigator(Me,System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "FavFileMultipicklist"
        Me.HelpProvider1.SetShowHelp(Me,true)
        Me.Text = "Favourites"
        Me.CMS1.ResumeLayout(false)
        Me.ResumeLayout(false)

End Sub

    Friend WithEvents lvFind As System.Windows.Forms.ListView
    Friend WithEvents colName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colType As System.Windows.Forms.ColumnHeader
    Friend WithEvents colId As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents CMS1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents miRemove As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miProcess As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents cmdProcess As System.Windows.Forms.Button
    Friend WithEvents cmdAddCurView As System.Windows.Forms.Button
    Friend WithEvents cmdAddItem As System.Windows.Forms.Button
    Friend WithEvents miActView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miAddItem As System.Windows.Forms.ToolStripMenuItem
End Class
