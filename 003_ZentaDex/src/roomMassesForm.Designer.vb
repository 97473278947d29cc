<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class roomMassesForm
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
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.cmdPick = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.comboPar = New System.Windows.Forms.ComboBox()
        Me.cmdUpdAll = New System.Windows.Forms.Button()
        Me.TrackBar1 = New System.Windows.Forms.TrackBar()
        Me.lbPars = New System.Windows.Forms.CheckedListBox()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SelectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectNoneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cbLinks = New System.Windows.Forms.CheckBox()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdAll
        '
        Me.cmdAll.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdAll.Location = New System.Drawing.Point(268, 15)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(120, 23)
        Me.cmdAll.TabIndex = 0
        Me.cmdAll.Text = "Create Masses"
        Me.ToolTip1.SetToolTip(Me.cmdAll, "Create Masses for all rooms")
        Me.cmdAll.UseVisualStyleBackColor = True
        '
        'cmdPick
        '
        Me.cmdPick.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdPick.Location = New System.Drawing.Point(268, 43)
        Me.cmdPick.Name = "cmdPick"
        Me.cmdPick.Size = New System.Drawing.Size(120, 23)
        Me.cmdPick.TabIndex = 1
        Me.cmdPick.Text = "Pick && Create Mass"
        Me.ToolTip1.SetToolTip(Me.cmdPick, "Create a mass for the selected rooms")
        Me.cmdPick.UseVisualStyleBackColor = True
        '
        'cmdDelete
        '
        Me.cmdDelete.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdDelete.Location = New System.Drawing.Point(268, 143)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(120, 23)
        Me.cmdDelete.TabIndex = 2
        Me.cmdDelete.Text = "Delete All"
        Me.ToolTip1.SetToolTip(Me.cmdDelete, "Delete all existing masses that were" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "created usi" &
        "ng the currently selected" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "parameter")
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(268, 216)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(120, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'comboPar
        '
        Me.comboPar.FormattingEnabled = True
        Me.comboPar.Location = New System.Drawing.Point(12, 62)
        Me.comboPar.Margin = New System.Windows.Forms.Padding(2)
        Me.comboPar.Name = "comboPar"
        Me.comboPar.Size = New System.Drawing.Size(102, 21)
        Me.comboPar.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.comboPar, "Parameter to use for colouring the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "created masses.")
        '
        'cmdUpdAll
        '
        Me.cmdUpdAll.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdUpdAll.Location = New System.Drawing.Point(268, 94)
        Me.cmdUpdAll.Name = "cmdUpdAll"
        Me.cmdUpdAll.Size = New System.Drawing.Size(120, 23)
        Me.cmdUpdAll.TabIndex = 14
        Me.cmdUpdAll.Text = "Update Project"
        Me.ToolTip1.SetToolTip(Me.cmdUpdAll, "Update all mass items in project")
        Me.cmdUpdAll.UseVisualStyleBackColor = True
        '
        'TrackBar1
        '
        Me.TrackBar1.LargeChange = 20
        Me.TrackBar1.Location = New System.Drawing.Point(144, 62)
        Me.TrackBar1.Maximum = 100
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(102, 45)
        Me.TrackBar1.SmallChange = 5
        Me.TrackBar1.TabIndex = 15
        Me.TrackBar1.TickFrequency = 10
        Me.ToolTip1.SetToolTip(Me.TrackBar1, "Transparency of created masses")
        Me.TrackBar1.Value = 50
        '
        'lbPars
        '
        Me.lbPars.AllowDrop = True
        Me.lbPars.CheckOnClick = True
        Me.lbPars.ContextMenuStrip = Me.ContextMenuStrip1
        Me.lbPars.FormattingEnabled = True
        Me.lbPars.HorizontalScrollbar = True
        Me.lbPars.Location = New System.Drawing.Point(12, 130)
        Me.lbPars.Name = "lbPars"
        Me.lbPars.Size = New System.Drawing.Size(234, 109)
        Me.lbPars.TabIndex = 17
        Me.ToolTip1.SetToolTip(Me.lbPars, "Select room parameters to be assigned to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mass families. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e.g. Se" &
        "lect ""Department"" to easily select all items related " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "to a department. ")
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectAllToolStripMenuItem, Me.SelectNoneToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(138, 48)
        '
        'SelectAllToolStripMenuItem
        '
        Me.SelectAllToolStripMenuItem.Name = "SelectAllToolStripMenuItem"
        Me.SelectAllToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.SelectAllToolStripMenuItem.Text = "Select All"
        '
        'SelectNoneToolStripMenuItem
        '
        Me.SelectNoneToolStripMenuItem.Name = "SelectNoneToolStripMenuItem"
        Me.SelectNoneToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.SelectNoneToolStripMenuItem.Text = "Select None"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 15)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(76, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Color rooms by"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 45)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Parameter:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(141, 45)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(75, 13)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Transparency:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(11, 104)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(87, 13)
        Me.Label4.TabIndex = 18
        Me.Label4.Text = "Copy Parameters"
        '
        'cbLinks
        '
        Me.cbLinks.AutoSize = True
        Me.cbLinks.Location = New System.Drawing.Point(144, 15)
        Me.cbLinks.Name = "cbLinks"
        Me.cbLinks.Size = New System.Drawing.Size(85, 17)
        Me.cbLinks.TabIndex = 19
        Me.cbLinks.Text = "Include links"
        Me.ToolTip1.SetToolTip(Me.cbLinks, "Include rooms in linked files")
        Me.cbLinks.UseVisualStyleBackColor = True
        '
        'roomMassesForm
        '
        Me.AcceptButton = Me.cmdAll
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(400, 252)
        Me.Controls.Add(Me.cbLinks)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lbPars)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TrackBar1)
        Me.Controls.Add(Me.cmdUpdAll)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.comboPar)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdPick)
        Me.Controls.Add(Me.cmdAll)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "ROOM MASSES")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "roomMassesForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Room Mass Creation"
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents cmdPick As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents comboPar As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdUpdAll As System.Windows.Forms.Button
    Friend WithEvents TrackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lbPars As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SelectAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectNoneToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbLinks As System.Windows.Forms.CheckBox
End Class
