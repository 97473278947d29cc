<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class zoomToForm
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
        Me.cb3d = New System.Windows.Forms.CheckBox()
        Me.cb3DIso = New System.Windows.Forms.CheckBox()
        Me.cb2D = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.cbSelect = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'cb3d
        '
        Me.cb3d.AutoSize = True
        Me.cb3d.Location = New System.Drawing.Point(24, 24)
        Me.cb3d.Name = "cb3d"
        Me.cb3d.Size = New System.Drawing.Size(70, 17)
        Me.cb3d.TabIndex = 0
        Me.cb3d.Text = "3D Zoom"
        Me.ToolTip1.SetToolTip(Me.cb3d, "Zoom to selected items in a 3D view")
        Me.cb3d.UseVisualStyleBackColor = True
        '
        'cb3DIso
        '
        Me.cb3DIso.AutoSize = True
        Me.cb3DIso.Location = New System.Drawing.Point(24, 59)
        Me.cb3DIso.Name = "cb3DIso"
        Me.cb3DIso.Size = New System.Drawing.Size(110, 17)
        Me.cb3DIso.TabIndex = 1
        Me.cb3DIso.Text = "3D Zoom Isolated"
        Me.ToolTip1.SetToolTip(Me.cb3DIso, "Zoom to selected items in a 3D view")
        Me.cb3DIso.UseVisualStyleBackColor = True
        '
        'cb2D
        '
        Me.cb2D.AutoSize = True
        Me.cb2D.Location = New System.Drawing.Point(24, 94)
        Me.cb2D.Name = "cb2D"
        Me.cb2D.Size = New System.Drawing.Size(70, 17)
        Me.cb2D.TabIndex = 2
        Me.cb2D.Text = "2D Zoom"
        Me.ToolTip1.SetToolTip(Me.cb2D, "Zoom to the selected items in a 2D view")
        Me.cb2D.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(69, 190)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "Zoom"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Zoom to the items")
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(69, 161)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel the command")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cbSelect
        '
        Me.cbSelect.AutoSize = True
        Me.cbSelect.Location = New System.Drawing.Point(24, 129)
        Me.cbSelect.Name = "cbSelect"
        Me.cbSelect.Size = New System.Drawing.Size(56, 17)
        Me.cbSelect.TabIndex = 5
        Me.cbSelect.Text = "Select"
        Me.ToolTip1.SetToolTip(Me.cbSelect, "Select the item ")
        Me.cbSelect.UseVisualStyleBackColor = True
        '
        'zoomToForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(156, 225)
        Me.Controls.Add(Me.cbSelect)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cb2D)
        Me.Controls.Add(Me.cb3DIso)
        Me.Controls.Add(Me.cb3d)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "zoomToForm"
        Me.Text = "Zoom to Items"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cb3d As Windows.Forms.CheckBox
    Friend WithEvents cb3DIso As Windows.Forms.CheckBox
    Friend WithEvents cb2D As Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As Windows.Forms.ToolTip
    Friend WithEvents cmdOK As Windows.Forms.Button
    Friend WithEvents cmdCancel As Windows.Forms.Button
    Friend WithEvents HelpProvider1 As Windows.Forms.HelpProvider
    Friend WithEvents cbSelect As Windows.Forms.CheckBox
End Class
