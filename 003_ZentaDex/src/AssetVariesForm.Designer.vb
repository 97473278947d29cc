<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AssetVariesForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AssetVariesForm))
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.cmdUseMatched = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdOverride = New System.Windows.Forms.Button()
        Me.cmdDuplicate = New System.Windows.Forms.Button()
        Me.cmdIgnore = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.SuspendLayout()
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(34, 22)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBox1.Size = New System.Drawing.Size(437, 141)
        Me.TextBox1.TabIndex = 0
        '
        'cmdUseMatched
        '
        Me.cmdUseMatched.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdUseMatched.Location = New System.Drawing.Point(28, 178)
        Me.cmdUseMatched.Name = "cmdUseMatched"
        Me.cmdUseMatched.Size = New System.Drawing.Size(105, 23)
        Me.cmdUseMatched.TabIndex = 1
        Me.cmdUseMatched.Text = "Use Matched"
        Me.ToolTip1.SetToolTip(Me.cmdUseMatched, "Use the matched Asset in the Active Document. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "eg. ""Cyan(1)"" in " & _
                "the current project may be matched to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "the linked Asset ""Cyan"".")
        Me.cmdUseMatched.UseVisualStyleBackColor = True
        '
        'cmdOverride
        '
        Me.cmdOverride.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOverride.Location = New System.Drawing.Point(137, 178)
        Me.cmdOverride.Name = "cmdOverride"
        Me.cmdOverride.Size = New System.Drawing.Size(112, 23)
        Me.cmdOverride.TabIndex = 2
        Me.cmdOverride.Text = "Override Matched"
        Me.ToolTip1.SetToolTip(Me.cmdOverride, resources.GetString("cmdOverride.ToolTip"))
        Me.cmdOverride.UseVisualStyleBackColor = True
        '
        'cmdDuplicate
        '
        Me.cmdDuplicate.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdDuplicate.Location = New System.Drawing.Point(253, 178)
        Me.cmdDuplicate.Name = "cmdDuplicate"
        Me.cmdDuplicate.Size = New System.Drawing.Size(105, 23)
        Me.cmdDuplicate.TabIndex = 3
        Me.cmdDuplicate.Text = "Duplicate"
        Me.ToolTip1.SetToolTip(Me.cmdDuplicate, "Duplicate the linked Asset into the current project." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "The name wi" & _
                "ll be the next available eg. An asset named ""Cyan"" may" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "be duplicated to a new asset nam" & _
                "ed ""Cyan(2)"".")
        Me.cmdDuplicate.UseVisualStyleBackColor = True
        '
        'cmdIgnore
        '
        Me.cmdIgnore.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdIgnore.Location = New System.Drawing.Point(362, 178)
        Me.cmdIgnore.Name = "cmdIgnore"
        Me.cmdIgnore.Size = New System.Drawing.Size(105, 23)
        Me.cmdIgnore.TabIndex = 4
        Me.cmdIgnore.Text = "No Change"
        Me.ToolTip1.SetToolTip(Me.cmdIgnore, "Do not make any changes to the Asset the" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "material uses." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.cmdIgnore.UseVisualStyleBackColor = True
        '
        'AssetVariesForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(503, 218)
        Me.Controls.Add(Me.cmdIgnore)
        Me.Controls.Add(Me.cmdDuplicate)
        Me.Controls.Add(Me.cmdOverride)
        Me.Controls.Add(Me.cmdUseMatched)
        Me.Controls.Add(Me.TextBox1)
        Me.HelpProvider1.SetHelpKeyword(Me, "Asset Resolver")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AssetVariesForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Assets Vary - Select option"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents cmdUseMatched As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdOverride As System.Windows.Forms.Button
    Friend WithEvents cmdDuplicate As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cmdIgnore As System.Windows.Forms.Button
End Class
