<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class foreBackForm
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
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cmdFore As System.Windows.Forms.Button
    Friend WithEvents cmdBack As System.Windows.Forms.Button
    Friend WithEvents rbAll As System.Windows.Forms.RadioButton
    Friend WithEvents rbThisView As System.Windows.Forms.RadioButton
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdFore = New System.Windows.Forms.Button()
        Me.cmdBack = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.rbAll = New System.Windows.Forms.RadioButton()
        Me.rbThisView = New System.Windows.Forms.RadioButton()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.SuspendLayout()
        '
        'cmdFore
        '
        Me.cmdFore.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdFore.Location = New System.Drawing.Point(28, 90)
        Me.cmdFore.Name = "cmdFore"
        Me.cmdFore.Size = New System.Drawing.Size(109, 23)
        Me.cmdFore.TabIndex = 20
        Me.cmdFore.Text = "Foreground"
        Me.ToolTip1.SetToolTip(Me.cmdFore, "Bring import instances to the foreground")
        Me.cmdFore.UseVisualStyleBackColor = True
        '
        'cmdBack
        '
        Me.cmdBack.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdBack.Location = New System.Drawing.Point(28, 119)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.Size = New System.Drawing.Size(109, 23)
        Me.cmdBack.TabIndex = 21
        Me.cmdBack.Text = "Background"
        Me.ToolTip1.SetToolTip(Me.cmdBack, "Send import instances to the background")
        Me.cmdBack.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(28, 181)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(109, 23)
        Me.cmdCancel.TabIndex = 24
        Me.cmdCancel.Text = "Exit"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Exit the command")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'rbAll
        '
        Me.rbAll.AutoSize = True
        Me.rbAll.Location = New System.Drawing.Point(28, 22)
        Me.rbAll.Name = "rbAll"
        Me.rbAll.Size = New System.Drawing.Size(66, 17)
        Me.rbAll.TabIndex = 22
        Me.rbAll.TabStop = True
        Me.rbAll.Text = "All views"
        Me.ToolTip1.SetToolTip(Me.rbAll, "Process all views in project")
        Me.rbAll.UseVisualStyleBackColor = True
        '
        'rbThisView
        '
        Me.rbThisView.AutoSize = True
        Me.rbThisView.Location = New System.Drawing.Point(28, 54)
        Me.rbThisView.Name = "rbThisView"
        Me.rbThisView.Size = New System.Drawing.Size(129, 17)
        Me.rbThisView.TabIndex = 23
        Me.rbThisView.TabStop = True
        Me.rbThisView.Text = "Process only this view"
        Me.ToolTip1.SetToolTip(Me.rbThisView, "Process just the current view")
        Me.rbThisView.UseVisualStyleBackColor = True
        '
        'foreBackForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(181, 226)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.rbThisView)
        Me.Controls.Add(Me.rbAll)
        Me.Controls.Add(Me.cmdFore)
        Me.Controls.Add(Me.cmdBack)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpProvider1.SetHelpKeyword(Me, "ORDER IMPORTS")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "foreBackForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Import Instances"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
