<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class linesToBoundariesForm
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cbRooms = New System.Windows.Forms.CheckBox()
        Me.cbAreas = New System.Windows.Forms.CheckBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cbDelete = New System.Windows.Forms.CheckBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cbRooms
        '
        Me.cbRooms.AutoSize = True
        Me.cbRooms.Location = New System.Drawing.Point(21, 14)
        Me.cbRooms.Name = "cbRooms"
        Me.cbRooms.Size = New System.Drawing.Size(110, 17)
        Me.cbRooms.TabIndex = 0
        Me.cbRooms.Text = "Room Boundaries"
        Me.ToolTip1.SetToolTip(Me.cbRooms, "Convert Lines to Room Boundary lines")
        Me.cbRooms.UseVisualStyleBackColor = True
        '
        'cbAreas
        '
        Me.cbAreas.AutoSize = True
        Me.cbAreas.Location = New System.Drawing.Point(21, 48)
        Me.cbAreas.Name = "cbAreas"
        Me.cbAreas.Size = New System.Drawing.Size(104, 17)
        Me.cbAreas.TabIndex = 1
        Me.cbAreas.Text = "Area Boundaries"
        Me.ToolTip1.SetToolTip(Me.cbAreas, "Convert Lines to Area Boundary lines")
        Me.cbAreas.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(62, 147)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(107, 23)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "Convert Lines"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Select and convert lines")
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cbDelete
        '
        Me.cbDelete.AutoSize = True
        Me.cbDelete.Location = New System.Drawing.Point(21, 80)
        Me.cbDelete.Name = "cbDelete"
        Me.cbDelete.Size = New System.Drawing.Size(85, 17)
        Me.cbDelete.TabIndex = 3
        Me.cbDelete.Text = "Delete Lines"
        Me.ToolTip1.SetToolTip(Me.cbDelete, "Delete the original lines after new boundaries created")
        Me.cbDelete.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(62, 118)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(107, 23)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Exit the command")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'linesToBoundariesForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(181, 182)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cbDelete)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cbAreas)
        Me.Controls.Add(Me.cbRooms)
        Me.HelpProvider1.SetHelpKeyword(Me, "LINES TO ROOM / AREA BOUNDARIES")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "linesToBoundariesForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Create Boundaries"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cbRooms As System.Windows.Forms.CheckBox
    Friend WithEvents cbAreas As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cbDelete As System.Windows.Forms.CheckBox
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
