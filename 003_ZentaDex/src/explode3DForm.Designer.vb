<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class explode3DForm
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
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbFactor = New System.Windows.Forms.TextBox()
        Me.tbDistance = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.rbFactor = New System.Windows.Forms.RadioButton()
        Me.rbDistance = New System.Windows.Forms.RadioButton()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'tbFactor
        '
        Me.tbFactor.Location = New System.Drawing.Point(165, 51)
        Me.tbFactor.Name = "tbFactor"
        Me.tbFactor.Size = New System.Drawing.Size(100, 20)
        Me.tbFactor.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.tbFactor, "Factor to displace levels by." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e.g., A factor 2 results in a lev" &
        "el at 10m being " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "displaced to 20m. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Depending o" &
        "n your building a factor of 2 to 10" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "is likely to achieve the best results.")
        '
        'tbDistance
        '
        Me.tbDistance.Location = New System.Drawing.Point(165, 85)
        Me.tbDistance.Name = "tbDistance"
        Me.tbDistance.Size = New System.Drawing.Size(100, 20)
        Me.tbDistance.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.tbDistance, "Distance to displace levels." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Levels will be displaced" &
        " an equal amount" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "regardless of the height of the levels. This " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ensures all levels will be at a regular spacing.")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(24, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Displacement"
        '
        'rbFactor
        '
        Me.rbFactor.AutoSize = True
        Me.rbFactor.Location = New System.Drawing.Point(49, 51)
        Me.rbFactor.Name = "rbFactor"
        Me.rbFactor.Size = New System.Drawing.Size(69, 17)
        Me.rbFactor.TabIndex = 1
        Me.rbFactor.TabStop = True
        Me.rbFactor.Text = "by Factor"
        Me.rbFactor.UseVisualStyleBackColor = True
        '
        'rbDistance
        '
        Me.rbDistance.AutoSize = True
        Me.rbDistance.Location = New System.Drawing.Point(49, 85)
        Me.rbDistance.Name = "rbDistance"
        Me.rbDistance.Size = New System.Drawing.Size(81, 17)
        Me.rbDistance.TabIndex = 2
        Me.rbDistance.TabStop = True
        Me.rbDistance.Text = "by Distance"
        Me.rbDistance.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(165, 129)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(100, 23)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "Displace"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(49, 129)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(100, 23)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'explode3DForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(296, 177)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.tbDistance)
        Me.Controls.Add(Me.tbFactor)
        Me.Controls.Add(Me.rbDistance)
        Me.Controls.Add(Me.rbFactor)
        Me.Controls.Add(Me.Label1)
        Me.HelpProvider1.SetHelpKeyword(Me, "DISPLACE 3D")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "explode3DForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Displace Elements by Level"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents rbFactor As System.Windows.Forms.RadioButton
    Friend WithEvents rbDistance As System.Windows.Forms.RadioButton
    Friend WithEvents tbFactor As System.Windows.Forms.TextBox
    Friend WithEvents tbDistance As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
