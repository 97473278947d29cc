Imports System.Windows.Forms
Imports Autodesk.Revit.UI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class quickSelectForm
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
        Me.tv = New System.Windows.Forms.TreeView()
        Me.CMS = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CMSUncheckAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.CMSCollapseAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.CMSExpandAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.rbAnd = New System.Windows.Forms.RadioButton()
        Me.rbOR = New System.Windows.Forms.RadioButton()
        Me.cmdSelect = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbSaveSet = New System.Windows.Forms.CheckBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbViewSpecific = New System.Windows.Forms.CheckBox()
        Me.tbSetName = New System.Windows.Forms.TextBox()
        Me.cbIsolate = New System.Windows.Forms.CheckBox()
        Me.CMS.SuspendLayout()
        Me.SuspendLayout()
        '
        'tv
        '
        Me.tv.AllowDrop = True
        Me.tv.CheckBoxes = True
        Me.tv.ContextMenuStrip = Me.CMS
        Me.tv.HideSelection = False
        Me.tv.Location = New System.Drawing.Point(13, 115)
        Me.tv.Name = "tv"
        Me.tv.Size = New System.Drawing.Size(249, 241)
        Me.tv.TabIndex = 0
        '
        'CMS
        '
        Me.CMS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CMSUncheckAll, Me.CMSCollapseAll, Me.CMSExpandAll})
        Me.CMS.Name = "CMS"
        Me.CMS.Size = New System.Drawing.Size(138, 70)
        '
        'CMSUncheckAll
        '
        Me.CMSUncheckAll.Name = "CMSUncheckAll"
        Me.CMSUncheckAll.Size = New System.Drawing.Size(137, 22)
        Me.CMSUncheckAll.Text = "Uncheck All"
        '
        'CMSCollapseAll
        '
        Me.CMSCollapseAll.Name = "CMSCollapseAll"
        Me.CMSCollapseAll.Size = New System.Drawing.Size(137, 22)
        Me.CMSCollapseAll.Text = "Collapse All"
        '
        'CMSExpandAll
        '
        Me.CMSExpandAll.Name = "CMSExpandAll"
        Me.CMSExpandAll.Size = New System.Drawing.Size(137, 22)
        Me.CMSExpandAll.Text = "Expand All"
        '
        'rbAnd
        '
        Me.rbAnd.AutoSize = True
        Me.rbAnd.Checked = True
        Me.rbAnd.Location = New System.Drawing.Point(132, 17)
        Me.rbAnd.Name = "rbAnd"
        Me.rbAnd.Size = New System.Drawing.Size(48, 17)
        Me.rbAnd.TabIndex = 1
        Me.rbAnd.TabStop = True
        Me.rbAnd.Text = "AND"
        Me.rbAnd.UseVisualStyleBackColor = True
        '
        'rbOR
        '
        Me.rbOR.AutoSize = True
        Me.rbOR.Location = New System.Drawing.Point(189, 17)
        Me.rbOR.Name = "rbOR"
        Me.rbOR.Size = New System.Drawing.Size(41, 17)
        Me.rbOR.TabIndex = 2
        Me.rbOR.TabStop = True
        Me.rbOR.Text = "OR"
        Me.rbOR.UseVisualStyleBackColor = True
        '
        'cmdSelect
        '
        Me.cmdSelect.Location = New System.Drawing.Point(187, 362)
        Me.cmdSelect.Name = "cmdSelect"
        Me.cmdSelect.Size = New System.Drawing.Size(75, 23)
        Me.cmdSelect.TabIndex = 3
        Me.cmdSelect.Text = "Select"
        Me.cmdSelect.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(97, 362)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(81, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Selection Mode"
        '
        'cbSaveSet
        '
        Me.cbSaveSet.AutoSize = True
        Me.cbSaveSet.Checked = True
        Me.cbSaveSet.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSaveSet.Location = New System.Drawing.Point(132, 82)
        Me.cbSaveSet.Name = "cbSaveSet"
        Me.cbSaveSet.Size = New System.Drawing.Size(98, 17)
        Me.cbSaveSet.TabIndex = 6
        Me.cbSaveSet.Text = "Save Selection"
        Me.ToolTip1.SetToolTip(Me.cbSaveSet, "Save the selection set as ""TempAR""")
        Me.cbSaveSet.UseVisualStyleBackColor = True
        '
        'cbViewSpecific
        '
        Me.cbViewSpecific.AutoSize = True
        Me.cbViewSpecific.Location = New System.Drawing.Point(132, 45)
        Me.cbViewSpecific.Name = "cbViewSpecific"
        Me.cbViewSpecific.Size = New System.Drawing.Size(101, 17)
        Me.cbViewSpecific.TabIndex = 8
        Me.cbViewSpecific.Text = "Find in this view"
        Me.ToolTip1.SetToolTip(Me.cbViewSpecific, "Only check for items in this view")
        Me.cbViewSpecific.UseVisualStyleBackColor = True
        '
        'tbSetName
        '
        Me.tbSetName.Location = New System.Drawing.Point(15, 45)
        Me.tbSetName.Name = "tbSetName"
        Me.tbSetName.Size = New System.Drawing.Size(78, 20)
        Me.tbSetName.TabIndex = 7
        Me.tbSetName.Text = "TempAR"
        Me.tbSetName.Visible = False
        '
        'cbIsolate
        '
        Me.cbIsolate.AutoSize = True
        Me.cbIsolate.Checked = True
        Me.cbIsolate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbIsolate.Location = New System.Drawing.Point(13, 82)
        Me.cbIsolate.Name = "cbIsolate"
        Me.cbIsolate.Size = New System.Drawing.Size(74, 17)
        Me.cbIsolate.TabIndex = 9
        Me.cbIsolate.Text = "3D Isolate"
        Me.ToolTip1.SetToolTip(Me.cbIsolate, "Isolate the selected items in a 3D view")
        Me.cbIsolate.UseVisualStyleBackColor = True
        '
        'quickSelectForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(276, 394)
        Me.Controls.Add(Me.cbIsolate)
        Me.Controls.Add(Me.cbViewSpecific)
        Me.Controls.Add(Me.tbSetName)
        Me.Controls.Add(Me.cbSaveSet)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSelect)
        Me.Controls.Add(Me.rbOR)
        Me.Controls.Add(Me.rbAnd)
        Me.Controls.Add(Me.tv)
        Me.HelpProvider1.SetHelpKeyword(Me, "SELECT BY PARAMETER VALUE")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "quickSelectForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Parameter Selector"
        Me.CMS.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents tv As System.Windows.Forms.TreeView
    Friend WithEvents rbAnd As System.Windows.Forms.RadioButton
    Friend WithEvents rbOR As System.Windows.Forms.RadioButton
    Friend WithEvents cmdSelect As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbSaveSet As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents tbSetName As TextBox
    Friend WithEvents CMS As ContextMenuStrip
    Friend WithEvents CMSUncheckAll As ToolStripMenuItem
    Friend WithEvents CMSCollapseAll As ToolStripMenuItem
    Friend WithEvents CMSExpandAll As ToolStripMenuItem
    Friend WithEvents cbViewSpecific As CheckBox
    Friend WithEvents cbIsolate As CheckBox
End Class
