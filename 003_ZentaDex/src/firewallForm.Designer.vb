<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class firewallForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(firewallForm))
        Me.cmdTagAll = New System.Windows.Forms.Button()
        Me.cmdTag = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cbMulti = New System.Windows.Forms.CheckBox()
        Me.cbCreate = New System.Windows.Forms.CheckBox()
        Me.comboPar = New System.Windows.Forms.ComboBox()
        Me.cmdUpdView = New System.Windows.Forms.Button()
        Me.cbDelete = New System.Windows.Forms.CheckBox()
        Me.rbInstance = New System.Windows.Forms.RadioButton()
        Me.rbType = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdUpdAll = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cmdTagAll
        '
        Me.cmdTagAll.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdTagAll.Location = New System.Drawing.Point(154, 23)
        Me.cmdTagAll.Name = "cmdTagAll"
        Me.cmdTagAll.Size = New System.Drawing.Size(120, 23)
        Me.cmdTagAll.TabIndex = 0
        Me.cmdTagAll.Text = "Apply Tape"
        Me.ToolTip1.SetToolTip(Me.cmdTagAll, "Apply tape to all fire rated wall items")
        Me.cmdTagAll.UseVisualStyleBackColor = True
        '
        'cmdTag
        '
        Me.cmdTag.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdTag.Location = New System.Drawing.Point(154, 51)
        Me.cmdTag.Name = "cmdTag"
        Me.cmdTag.Size = New System.Drawing.Size(120, 23)
        Me.cmdTag.TabIndex = 1
        Me.cmdTag.Text = "Pick && Tape"
        Me.ToolTip1.SetToolTip(Me.cmdTag, "Apply Tape to selected items")
        Me.cmdTag.UseVisualStyleBackColor = True
        '
        'cmdDelete
        '
        Me.cmdDelete.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdDelete.Location = New System.Drawing.Point(19, 200)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(103, 23)
        Me.cmdDelete.TabIndex = 2
        Me.cmdDelete.Text = "Delete All"
        Me.ToolTip1.SetToolTip(Me.cmdDelete, "Remove all tape that generated using the defined" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "parameter.")
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(154, 235)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(120, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cbMulti
        '
        Me.cbMulti.AutoSize = True
        Me.cbMulti.Checked = True
        Me.cbMulti.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbMulti.Location = New System.Drawing.Point(172, 89)
        Me.cbMulti.Name = "cbMulti"
        Me.cbMulti.Size = New System.Drawing.Size(68, 17)
        Me.cbMulti.TabIndex = 4
        Me.cbMulti.Text = "MultiLine"
        Me.ToolTip1.SetToolTip(Me.cbMulti, "Use the multi line family line_based_text-MulitLine.rfa" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "instead of line_based_text.rfa family")
        Me.cbMulti.UseVisualStyleBackColor = True
        '
        'cbCreate
        '
        Me.cbCreate.AutoSize = True
        Me.cbCreate.Checked = True
        Me.cbCreate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbCreate.Location = New System.Drawing.Point(172, 112)
        Me.cbCreate.Name = "cbCreate"
        Me.cbCreate.Size = New System.Drawing.Size(89, 17)
        Me.cbCreate.TabIndex = 6
        Me.cbCreate.Text = "Create Types"
        Me.ToolTip1.SetToolTip(Me.cbCreate, resources.GetString("cbCreate.ToolTip"))
        Me.cbCreate.UseVisualStyleBackColor = True
        '
        'comboPar
        '
        Me.comboPar.FormattingEnabled = True
        Me.comboPar.Location = New System.Drawing.Point(19, 159)
        Me.comboPar.Margin = New System.Windows.Forms.Padding(2)
        Me.comboPar.Name = "comboPar"
        Me.comboPar.Size = New System.Drawing.Size(102, 21)
        Me.comboPar.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.comboPar, "Parameter to use for Tape creation")
        '
        'cmdUpdView
        '
        Me.cmdUpdView.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdUpdView.Location = New System.Drawing.Point(154, 172)
        Me.cmdUpdView.Name = "cmdUpdView"
        Me.cmdUpdView.Size = New System.Drawing.Size(120, 23)
        Me.cmdUpdView.TabIndex = 12
        Me.cmdUpdView.Text = "Update View"
        Me.ToolTip1.SetToolTip(Me.cmdUpdView, "Update all Wall Tape items in this view")
        Me.cmdUpdView.UseVisualStyleBackColor = True
        '
        'cbDelete
        '
        Me.cbDelete.AutoSize = True
        Me.cbDelete.Location = New System.Drawing.Point(172, 204)
        Me.cbDelete.Name = "cbDelete"
        Me.cbDelete.Size = New System.Drawing.Size(106, 17)
        Me.cbDelete.TabIndex = 13
        Me.cbDelete.Text = "Delete Unhosted"
        Me.ToolTip1.SetToolTip(Me.cbDelete, "Delete items that no longer have a host")
        Me.cbDelete.UseVisualStyleBackColor = True
        '
        'rbInstance
        '
        Me.rbInstance.AutoSize = True
        Me.rbInstance.Location = New System.Drawing.Point(32, 57)
        Me.rbInstance.Margin = New System.Windows.Forms.Padding(2)
        Me.rbInstance.Name = "rbInstance"
        Me.rbInstance.Size = New System.Drawing.Size(90, 17)
        Me.rbInstance.TabIndex = 7
        Me.rbInstance.TabStop = True
        Me.rbInstance.Text = "Wall Instance"
        Me.rbInstance.UseVisualStyleBackColor = True
        '
        'rbType
        '
        Me.rbType.AutoSize = True
        Me.rbType.Location = New System.Drawing.Point(32, 89)
        Me.rbType.Margin = New System.Windows.Forms.Padding(2)
        Me.rbType.Name = "rbType"
        Me.rbType.Size = New System.Drawing.Size(73, 17)
        Me.rbType.TabIndex = 8
        Me.rbType.TabStop = True
        Me.rbType.Text = "Wall Type"
        Me.rbType.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 28)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(102, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Use parameter from:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 127)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Parameter:"
        '
        'cmdUpdAll
        '
        Me.cmdUpdAll.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdUpdAll.Location = New System.Drawing.Point(154, 146)
        Me.cmdUpdAll.Name = "cmdUpdAll"
        Me.cmdUpdAll.Size = New System.Drawing.Size(120, 23)
        Me.cmdUpdAll.TabIndex = 14
        Me.cmdUpdAll.Text = "Update Project"
        Me.ToolTip1.SetToolTip(Me.cmdUpdAll, "Update all Wall Tape items in the project")
        Me.cmdUpdAll.UseVisualStyleBackColor = True
        '
        'firewallForm
        '
        Me.AcceptButton = Me.cmdTagAll
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(291, 272)
        Me.Controls.Add(Me.cmdUpdAll)
        Me.Controls.Add(Me.cbDelete)
        Me.Controls.Add(Me.cmdUpdView)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.comboPar)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.rbType)
        Me.Controls.Add(Me.rbInstance)
        Me.Controls.Add(Me.cbCreate)
        Me.Controls.Add(Me.cbMulti)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdTag)
        Me.Controls.Add(Me.cmdTagAll)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "FIREWALL TAPE")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "firewallForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Parameter Wall Tape"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmdTagAll As System.Windows.Forms.Button
    Friend WithEvents cmdTag As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cbMulti As System.Windows.Forms.CheckBox
    Friend WithEvents cbCreate As System.Windows.Forms.CheckBox
    Friend WithEvents rbInstance As System.Windows.Forms.RadioButton
    Friend WithEvents rbType As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents comboPar As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdUpdView As System.Windows.Forms.Button
    Friend WithEvents cbDelete As System.Windows.Forms.CheckBox
    Friend WithEvents cmdUpdAll As System.Windows.Forms.Button
End Class
