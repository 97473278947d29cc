Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class deleteProtectForm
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
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdProtect = New System.Windows.Forms.Button()
        Me.cmdUnProtect = New System.Windows.Forms.Button()
        Me.cmdSelect = New System.Windows.Forms.Button()
        Me.cmdDeSelect = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.SuspendLayout()
        '
        'cmdProtect
        '
        Me.cmdProtect.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.HelpProvider1.SetHelpKeyword(Me.cmdProtect, "DELETION PREVENTION")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdProtect, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdProtect.Location = New System.Drawing.Point(21, 26)
        Me.cmdProtect.Name = "cmdProtect"
        Me.HelpProvider1.SetShowHelp(Me.cmdProtect, True)
        Me.cmdProtect.Size = New System.Drawing.Size(164, 23)
        Me.cmdProtect.TabIndex = 5
        Me.cmdProtect.Text = "Protect"
        Me.ToolTip1.SetToolTip(Me.cmdProtect, "Select Items to be protected from deletion")
        Me.cmdProtect.UseVisualStyleBackColor = True
        '
        'cmdUnProtect
        '
        Me.cmdUnProtect.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.HelpProvider1.SetHelpKeyword(Me.cmdUnProtect, "DELETION PREVENTION")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdUnProtect, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdUnProtect.Location = New System.Drawing.Point(21, 58)
        Me.cmdUnProtect.Name = "cmdUnProtect"
        Me.HelpProvider1.SetShowHelp(Me.cmdUnProtect, True)
        Me.cmdUnProtect.Size = New System.Drawing.Size(164, 23)
        Me.cmdUnProtect.TabIndex = 6
        Me.cmdUnProtect.Text = "UnProtect"
        Me.ToolTip1.SetToolTip(Me.cmdUnProtect, "Remove items from deletion protection")
        Me.cmdUnProtect.UseVisualStyleBackColor = True
        '
        'cmdSelect
        '
        Me.cmdSelect.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.HelpProvider1.SetHelpKeyword(Me.cmdSelect, "DELETION PREVENTION")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdSelect, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdSelect.Location = New System.Drawing.Point(21, 100)
        Me.cmdSelect.Name = "cmdSelect"
        Me.HelpProvider1.SetShowHelp(Me.cmdSelect, True)
        Me.cmdSelect.Size = New System.Drawing.Size(164, 23)
        Me.cmdSelect.TabIndex = 7
        Me.cmdSelect.Text = "Select"
        Me.ToolTip1.SetToolTip(Me.cmdSelect, "Select items that are protected from deletion")
        Me.cmdSelect.UseVisualStyleBackColor = True
        '
        'cmdDeSelect
        '
        Me.cmdDeSelect.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.HelpProvider1.SetHelpKeyword(Me.cmdDeSelect, "DELETION PREVENTION")
        Me.HelpProvider1.SetHelpNavigator(Me.cmdDeSelect, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmdDeSelect.Location = New System.Drawing.Point(21, 129)
        Me.cmdDeSelect.Name = "cmdDeSelect"
        Me.HelpProvider1.SetShowHelp(Me.cmdDeSelect, True)
        Me.cmdDeSelect.Size = New System.Drawing.Size(164, 23)
        Me.cmdDeSelect.TabIndex = 8
        Me.cmdDeSelect.Text = "Deselect"
        Me.ToolTip1.SetToolTip(Me.cmdDeSelect, "Remove protected items from current selection set")
        Me.cmdDeSelect.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'deleteProtectForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(215, 191)
        Me.Controls.Add(Me.cmdDeSelect)
        Me.Controls.Add(Me.cmdSelect)
        Me.Controls.Add(Me.cmdProtect)
        Me.Controls.Add(Me.cmdUnProtect)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "DELETION PREVENTION")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "deleteProtectForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Deletion Prevention"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdProtect As System.Windows.Forms.Button
    Friend WithEvents cmdUnProtect As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cmdDeSelect As System.Windows.Forms.Button
    Friend WithEvents cmdSelect As System.Windows.Forms.Button
End Class
