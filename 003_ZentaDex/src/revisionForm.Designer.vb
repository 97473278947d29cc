<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class revisionForm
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
        Me.cmdEnable = New System.Windows.Forms.Button()
        Me.cmdDisable = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdEnable
        '
        Me.cmdEnable.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.HelpProvider1.SetHelpKeyword(Me.cmdEnable, "Revision Monitoring")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdEnable, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdEnable.Location = New System.Drawing.Point(15, 30)
        Me.cmdEnable.Name = "cmdEnable"
        Me.HelpProvider1.SetShowHelp(Me.cmdEnable, True)
        Me.cmdEnable.Size = New System.Drawing.Size(112, 23)
        Me.cmdEnable.TabIndex = 3
        Me.cmdEnable.Text = "Enable"
        Me.ToolTip1.SetToolTip(Me.cmdEnable, "Enable revision / deletion triggers")
        Me.cmdEnable.UseVisualStyleBackColor = True
        '
        'cmdDisable
        '
        Me.cmdDisable.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.HelpProvider1.SetHelpKeyword(Me.cmdDisable, "Revision Monitoring")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdDisable, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdDisable.Location = New System.Drawing.Point(15, 62)
        Me.cmdDisable.Name = "cmdDisable"
        Me.HelpProvider1.SetShowHelp(Me.cmdDisable, True)
        Me.cmdDisable.Size = New System.Drawing.Size(112, 23)
        Me.cmdDisable.TabIndex = 4
        Me.cmdDisable.Text = "Disable"
        Me.ToolTip1.SetToolTip(Me.cmdDisable, "Disable revision / deletion triggers for this project")
        Me.cmdDisable.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdEnable)
        Me.GroupBox1.Controls.Add(Me.cmdDisable)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(156, 100)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Monitor Events"
        Me.ToolTip1.SetToolTip(Me.GroupBox1, "Monitor Revision and Deletion events")
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'RevDelForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(185, 125)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "Revision Monitoring")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RevDelForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Revision Monitor"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdEnable As System.Windows.Forms.Button
    Friend WithEvents cmdDisable As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
End Class
