<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RenumMasterForm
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
        Me.cmdRooms = New System.Windows.Forms.Button()
        Me.cmdWindows = New System.Windows.Forms.Button()
        Me.cmdDoors = New System.Windows.Forms.Button()
        Me.cmdElev = New System.Windows.Forms.Button()
        Me.cmdBatchRooms = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdEverything = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdDone = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.SuspendLayout()
        '
        'cmdRooms
        '
        Me.cmdRooms.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdRooms.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdRooms.Location = New System.Drawing.Point(37, 31)
        Me.cmdRooms.Name = "cmdRooms"
        Me.cmdRooms.Size = New System.Drawing.Size(92, 23)
        Me.cmdRooms.TabIndex = 0
        Me.cmdRooms.Text = "Rooms"
        Me.cmdRooms.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.cmdRooms, "Renumber rooms by sequential picking")
        Me.cmdRooms.UseVisualStyleBackColor = True
        '
        'cmdWindows
        '
        Me.cmdWindows.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdWindows.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdWindows.Location = New System.Drawing.Point(37, 148)
        Me.cmdWindows.Name = "cmdWindows"
        Me.cmdWindows.Size = New System.Drawing.Size(92, 23)
        Me.cmdWindows.TabIndex = 1
        Me.cmdWindows.Text = "Windows"
        Me.cmdWindows.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.cmdWindows, "Renumber windows to match room numbers")
        Me.cmdWindows.UseVisualStyleBackColor = True
        '
        'cmdDoors
        '
        Me.cmdDoors.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdDoors.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdDoors.Location = New System.Drawing.Point(37, 119)
        Me.cmdDoors.Name = "cmdDoors"
        Me.cmdDoors.Size = New System.Drawing.Size(92, 23)
        Me.cmdDoors.TabIndex = 2
        Me.cmdDoors.Text = "Doors"
        Me.cmdDoors.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.cmdDoors, "renumber doors to match room number")
        Me.cmdDoors.UseVisualStyleBackColor = True
        '
        'cmdElev
        '
        Me.cmdElev.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdElev.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdElev.Location = New System.Drawing.Point(37, 90)
        Me.cmdElev.Name = "cmdElev"
        Me.cmdElev.Size = New System.Drawing.Size(92, 23)
        Me.cmdElev.TabIndex = 3
        Me.cmdElev.Text = "Elevations"
        Me.cmdElev.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.cmdElev, "Rename Room elevations to match rooms")
        Me.cmdElev.UseVisualStyleBackColor = True
        '
        'cmdBatchRooms
        '
        Me.cmdBatchRooms.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdBatchRooms.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdBatchRooms.Location = New System.Drawing.Point(37, 61)
        Me.cmdBatchRooms.Name = "cmdBatchRooms"
        Me.cmdBatchRooms.Size = New System.Drawing.Size(92, 23)
        Me.cmdBatchRooms.TabIndex = 4
        Me.cmdBatchRooms.Text = "Batch Rooms"
        Me.cmdBatchRooms.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.cmdBatchRooms, "Batch Increase / Decreas room numbers")
        Me.cmdBatchRooms.UseVisualStyleBackColor = True
        '
        'cmdEverything
        '
        Me.cmdEverything.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdEverything.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdEverything.Location = New System.Drawing.Point(37, 177)
        Me.cmdEverything.Name = "cmdEverything"
        Me.cmdEverything.Size = New System.Drawing.Size(92, 23)
        Me.cmdEverything.TabIndex = 7
        Me.cmdEverything.Text = "Everything Else"
        Me.cmdEverything.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.cmdEverything, "Renumber anything else")
        Me.cmdEverything.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(21, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Renumber"
        '
        'cmdDone
        '
        Me.cmdDone.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdDone.Location = New System.Drawing.Point(37, 222)
        Me.cmdDone.Name = "cmdDone"
        Me.cmdDone.Size = New System.Drawing.Size(92, 23)
        Me.cmdDone.TabIndex = 8
        Me.cmdDone.Text = "Done"
        Me.cmdDone.UseVisualStyleBackColor = True
        '
        'RenumMasterForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdDone
        Me.ClientSize = New System.Drawing.Size(164, 267)
        Me.Controls.Add(Me.cmdDone)
        Me.Controls.Add(Me.cmdEverything)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdBatchRooms)
        Me.Controls.Add(Me.cmdElev)
        Me.Controls.Add(Me.cmdDoors)
        Me.Controls.Add(Me.cmdWindows)
        Me.Controls.Add(Me.cmdRooms)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "RENUMBER MASTER")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RenumMasterForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "RenumMasterForm"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdRooms As System.Windows.Forms.Button
    Friend WithEvents cmdWindows As System.Windows.Forms.Button
    Friend WithEvents cmdDoors As System.Windows.Forms.Button
    Friend WithEvents cmdElev As System.Windows.Forms.Button
    Friend WithEvents cmdBatchRooms As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdEverything As System.Windows.Forms.Button
    Friend WithEvents cmdDone As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
End Class
