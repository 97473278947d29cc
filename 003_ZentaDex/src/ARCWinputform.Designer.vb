<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ARCWinputform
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
        Me.cmdIgnore = New System.Windows.Forms.Button()
        Me.cmdAbort = New System.Windows.Forms.Button()
        Me.cmdRenumber = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'cmdIgnore
        '
        Me.cmdIgnore.DialogResult = System.Windows.Forms.DialogResult.Ignore
        Me.cmdIgnore.Location = New System.Drawing.Point(372, 101)
        Me.cmdIgnore.Name = "cmdIgnore"
        Me.cmdIgnore.Size = New System.Drawing.Size(75, 23)
        Me.cmdIgnore.TabIndex = 0
        Me.cmdIgnore.Text = "Ignore"
        Me.ToolTip1.SetToolTip(Me.cmdIgnore, "Ignore duplicate values and process first item" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "using the code.")
        Me.cmdIgnore.UseVisualStyleBackColor = True
        '
        'cmdAbort
        '
        Me.cmdAbort.DialogResult = System.Windows.Forms.DialogResult.Abort
        Me.cmdAbort.Location = New System.Drawing.Point(276, 101)
        Me.cmdAbort.Name = "cmdAbort"
        Me.cmdAbort.Size = New System.Drawing.Size(75, 23)
        Me.cmdAbort.TabIndex = 1
        Me.cmdAbort.Text = "Abort"
        Me.ToolTip1.SetToolTip(Me.cmdAbort, "Stop processing")
        Me.cmdAbort.UseVisualStyleBackColor = True
        '
        'cmdRenumber
        '
        Me.cmdRenumber.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdRenumber.Location = New System.Drawing.Point(464, 101)
        Me.cmdRenumber.Name = "cmdRenumber"
        Me.cmdRenumber.Size = New System.Drawing.Size(75, 23)
        Me.cmdRenumber.TabIndex = 2
        Me.cmdRenumber.Text = "Renumber"
        Me.ToolTip1.SetToolTip(Me.cmdRenumber, "Renumber Curtain walls to create unique names")
        Me.cmdRenumber.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(35, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Label1"
        '
        'ARCWinputform
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(549, 133)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdRenumber)
        Me.Controls.Add(Me.cmdAbort)
        Me.Controls.Add(Me.cmdIgnore)
        Me.Name = "ARCWinputform"
        Me.Text = "Non unique values found"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdIgnore As Button
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents cmdAbort As Button
    Friend WithEvents cmdRenumber As Button
    Friend WithEvents Label1 As Label
End Class
