<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ParsSelectOrderForm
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
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdRemove = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdRemoveAll = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdAddAll = New System.Windows.Forms.Button()
        Me.cmdOR = New System.Windows.Forms.Button()
        Me.cmdAND = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.CMSLeft = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsNone = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsSortL = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdUp = New System.Windows.Forms.Button()
        Me.cmdDown = New System.Windows.Forms.Button()
        Me.CMSRight = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsAllR = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsNoneR = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsSortR = New System.Windows.Forms.ToolStripMenuItem()
        Me.lbPSchedName = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lvAll = New System.Windows.Forms.ListBox()
        Me.lvSelected = New System.Windows.Forms.ListBox()
        Me.CMSLeft.SuspendLayout()
        Me.CMSRight.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdAdd
        '
        Me.cmdAdd.Location = New System.Drawing.Point(2, 3)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(55, 23)
        Me.cmdAdd.TabIndex = 3
        Me.cmdAdd.Text = ">"
        Me.ToolTip1.SetToolTip(Me.cmdAdd, "Move selected items to set")
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'cmdRemove
        '
        Me.cmdRemove.Location = New System.Drawing.Point(2, 163)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.Size = New System.Drawing.Size(56, 23)
        Me.cmdRemove.TabIndex = 4
        Me.cmdRemove.Text = "<"
        Me.ToolTip1.SetToolTip(Me.cmdRemove, "Remove selected")
        Me.cmdRemove.UseVisualStyleBackColor = True
        '
        'cmdRemoveAll
        '
        Me.cmdRemoveAll.Location = New System.Drawing.Point(2, 192)
        Me.cmdRemoveAll.Name = "cmdRemoveAll"
        Me.cmdRemoveAll.Size = New System.Drawing.Size(56, 23)
        Me.cmdRemoveAll.TabIndex = 6
        Me.cmdRemoveAll.Text = "<<"
        Me.ToolTip1.SetToolTip(Me.cmdRemoveAll, "Remove all")
        Me.cmdRemoveAll.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(273, 406)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 10
        Me.cmdOK.Text = "OK"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Apply values")
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdAddAll
        '
        Me.cmdAddAll.Location = New System.Drawing.Point(2, 32)
        Me.cmdAddAll.Name = "cmdAddAll"
        Me.cmdAddAll.Size = New System.Drawing.Size(55, 23)
        Me.cmdAddAll.TabIndex = 5
        Me.cmdAddAll.Text = ">>"
        Me.ToolTip1.SetToolTip(Me.cmdAddAll, "Move all items to set")
        Me.cmdAddAll.UseVisualStyleBackColor = True
        '
        'cmdOR
        '
        Me.cmdOR.Location = New System.Drawing.Point(2, 90)
        Me.cmdOR.Name = "cmdOR"
        Me.cmdOR.Size = New System.Drawing.Size(55, 23)
        Me.cmdOR.TabIndex = 16
        Me.cmdOR.Text = ">OR>"
        Me.ToolTip1.SetToolTip(Me.cmdOR, "Create an 'OR' parameter field.  Use the parameter that actually has a value.")
        Me.cmdOR.UseVisualStyleBackColor = True
        '
        'cmdAND
        '
        Me.cmdAND.Location = New System.Drawing.Point(1, 61)
        Me.cmdAND.Name = "cmdAND"
        Me.cmdAND.Size = New System.Drawing.Size(55, 23)
        Me.cmdAND.TabIndex = 17
        Me.cmdAND.Text = ">AND>"
        Me.ToolTip1.SetToolTip(Me.cmdAND, "Create a compiled parameter field.  Report on both parameters in the one field.")
        Me.cmdAND.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(19, 10)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(106, 13)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Available Parameters"
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        Me.HelpProvider1.Tag = ""
        '
        'CMSLeft
        '
        Me.CMSLeft.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsAll, Me.cmsNone, Me.cmsSortL})
        Me.CMSLeft.Name = "CMS"
        Me.CMSLeft.Size = New System.Drawing.Size(153, 92)
        '
        'cmsAll
        '
        Me.cmsAll.Name = "cmsAll"
        Me.cmsAll.Size = New System.Drawing.Size(152, 22)
        Me.cmsAll.Text = "Select All"
        '
        'cmsNone
        '
        Me.cmsNone.Name = "cmsNone"
        Me.cmsNone.Size = New System.Drawing.Size(152, 22)
        Me.cmsNone.Text = "Select None"
        '
        'cmsSortL
        '
        Me.cmsSortL.Name = "cmsSortL"
        Me.cmsSortL.Size = New System.Drawing.Size(152, 22)
        Me.cmsSortL.Text = "Sort"
        '
        'cmdUp
        '
        Me.cmdUp.Location = New System.Drawing.Point(355, 87)
        Me.cmdUp.Name = "cmdUp"
        Me.cmdUp.Size = New System.Drawing.Size(37, 23)
        Me.cmdUp.TabIndex = 13
        Me.cmdUp.Text = "UP"
        Me.cmdUp.UseVisualStyleBackColor = True
        '
        'cmdDown
        '
        Me.cmdDown.Location = New System.Drawing.Point(354, 116)
        Me.cmdDown.Name = "cmdDown"
        Me.cmdDown.Size = New System.Drawing.Size(37, 23)
        Me.cmdDown.TabIndex = 14
        Me.cmdDown.Text = "DN"
        Me.cmdDown.UseVisualStyleBackColor = True
        '
        'CMSRight
        '
        Me.CMSRight.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsAllR, Me.cmsNoneR, Me.cmsSortR})
        Me.CMSRight.Name = "CMSRight"
        Me.CMSRight.Size = New System.Drawing.Size(138, 70)
        '
        'cmsAllR
        '
        Me.cmsAllR.Name = "cmsAllR"
        Me.cmsAllR.Size = New System.Drawing.Size(137, 22)
        Me.cmsAllR.Text = "Select All"
        '
        'cmsNoneR
        '
        Me.cmsNoneR.Name = "cmsNoneR"
        Me.cmsNoneR.Size = New System.Drawing.Size(137, 22)
        Me.cmsNoneR.Text = "Select None"
        '
        'cmsSortR
        '
        Me.cmsSortR.Name = "cmsSortR"
        Me.cmsSortR.Size = New System.Drawing.Size(137, 22)
        Me.cmsSortR.Text = "Sort"
        '
        'lbPSchedName
        '
        Me.lbPSchedName.FormattingEnabled = True
        Me.lbPSchedName.Location = New System.Drawing.Point(233, 6)
        Me.lbPSchedName.Name = "lbPSchedName"
        Me.lbPSchedName.Size = New System.Drawing.Size(152, 21)
        Me.lbPSchedName.TabIndex = 15
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(217, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(93, 13)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Active Parameters"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(273, 377)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 18
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cmdRemoveAll)
        Me.Panel1.Controls.Add(Me.cmdAdd)
        Me.Panel1.Controls.Add(Me.cmdRemove)
        Me.Panel1.Controls.Add(Me.cmdAddAll)
        Me.Panel1.Controls.Add(Me.cmdAND)
        Me.Panel1.Controls.Add(Me.cmdOR)
        Me.Panel1.Location = New System.Drawing.Point(154, 87)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(60, 221)
        Me.Panel1.TabIndex = 19
        '
        'lvAll
        '
        Me.lvAll.ContextMenuStrip = Me.CMSLeft
        Me.lvAll.FormattingEnabled = True
        Me.lvAll.Location = New System.Drawing.Point(22, 38)
        Me.lvAll.Name = "lvAll"
        Me.lvAll.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lvAll.Size = New System.Drawing.Size(120, 329)
        Me.lvAll.TabIndex = 20
        '
        'lvSelected
        '
        Me.lvSelected.ContextMenuStrip = Me.CMSRight
        Me.lvSelected.FormattingEnabled = True
        Me.lvSelected.Location = New System.Drawing.Point(228, 37)
        Me.lvSelected.Name = "lvSelected"
        Me.lvSelected.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lvSelected.Size = New System.Drawing.Size(120, 329)
        Me.lvSelected.TabIndex = 21
        '
        'ParsSelectOrderForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(400, 436)
        Me.Controls.Add(Me.lvSelected)
        Me.Controls.Add(Me.lvAll)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdDown)
        Me.Controls.Add(Me.cmdUp)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdOK)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "PICKING PARAMETERS")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.HelpProvider1.SetHelpString(Me, "")
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ParsSelectOrderForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Parameter Form"
        Me.CMSLeft.ResumeLayout(False)
        Me.CMSRight.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents cmdRemoveAll As System.Windows.Forms.Button
    Friend WithEvents cmdAddAll As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cmdUp As System.Windows.Forms.Button
    Friend WithEvents cmdDown As System.Windows.Forms.Button
    Friend WithEvents lbPSchedName As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CMSLeft As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsNone As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CMSRight As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsAllR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsNoneR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdOR As System.Windows.Forms.Button
    Friend WithEvents cmdAND As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lvAll As System.Windows.Forms.ListBox
    Friend WithEvents lvSelected As System.Windows.Forms.ListBox
    Friend WithEvents cmsSortR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsSortL As System.Windows.Forms.ToolStripMenuItem
End Class
