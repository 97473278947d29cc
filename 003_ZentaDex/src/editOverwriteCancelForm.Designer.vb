<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class editOverwriteCancelForm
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
        Me.cmdOverWrite = New System.Windows.Forms.Button()
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'cmdOverWrite
        '
        Me.cmdOverWrite.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOverWrite.Location = New System.Drawing.Point(22, 16)
        Me.cmdOverWrite.Name = "cmdOverWrite"
        Me.cmdOverWrite.Size = New System.Drawing.Size(86, 23)
        Me.cmdOverWrite.TabIndex = 0
        Me.cmdOverWrite.Text = "Overwrite"
        Me.ToolTip1.SetToolTip(Me.cmdOverWrite, "Overwite the control file with the used values file")
        Me.cmdOverWrite.UseVisualStyleBackColor = True
        '
        'cmdEdit
        '
        Me.cmdEdit.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdEdit.Location = New System.Drawing.Point(22, 45)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(86, 23)
        Me.cmdEdit.TabIndex = 1
        Me.cmdEdit.Text = "Edit"
        Me.ToolTip1.SetToolTip(Me.cmdEdit, "Append the used data to the control file")
        Me.cmdEdit.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(22, 91)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(86, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel the edit operation")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'editOverwriteCancelForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(128, 132)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.cmdOverWrite)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "editOverwriteCancelForm"
        Me.Text = "Append / Overwrite"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdOverWrite As Button
    Friend WithEvents cmdEdit As Button
    Friend WithEvents cmdCancel As Button
    Friend WithEvents ToolTip1 As ToolTip
End Class
