<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class openRegenForm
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
        Me.cmdOpen = New System.Windows.Forms.Button()
        Me.cmdRegen = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdExcel = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'cmdOpen
        '
        Me.cmdOpen.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOpen.Location = New System.Drawing.Point(25, 16)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Size = New System.Drawing.Size(154, 23)
        Me.cmdOpen.TabIndex = 0
        Me.cmdOpen.Text = "Edit Data"
        Me.ToolTip1.SetToolTip(Me.cmdOpen, "Edit the data in the default editor")
        Me.cmdOpen.UseVisualStyleBackColor = True
        '
        'cmdRegen
        '
        Me.cmdRegen.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdRegen.Location = New System.Drawing.Point(25, 74)
        Me.cmdRegen.Name = "cmdRegen"
        Me.cmdRegen.Size = New System.Drawing.Size(154, 23)
        Me.cmdRegen.TabIndex = 1
        Me.cmdRegen.Text = "Regenerate and Edit Data"
        Me.ToolTip1.SetToolTip(Me.cmdRegen, "Regenerate the data from data in the reoprt file")
        Me.cmdRegen.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(25, 145)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(154, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel Edit"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel the edit operation")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdExcel
        '
        Me.cmdExcel.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdExcel.Location = New System.Drawing.Point(25, 45)
        Me.cmdExcel.Name = "cmdExcel"
        Me.cmdExcel.Size = New System.Drawing.Size(154, 23)
        Me.cmdExcel.TabIndex = 3
        Me.cmdExcel.Text = "Edit Data in Excel"
        Me.ToolTip1.SetToolTip(Me.cmdExcel, "Edit the data in Excel")
        Me.cmdExcel.UseVisualStyleBackColor = True
        '
        'openRegenForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(209, 180)
        Me.Controls.Add(Me.cmdExcel)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdRegen)
        Me.Controls.Add(Me.cmdOpen)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "openRegenForm"
        Me.Text = "Regen/Open"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdOpen As System.Windows.Forms.Button
    Friend WithEvents cmdRegen As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdExcel As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
