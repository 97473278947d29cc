<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RenumRoomsBatchForm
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
        Me.lbRms = New System.Windows.Forms.ListBox()
        Me.cmdProcess = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbInc = New System.Windows.Forms.TextBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cbNotes = New System.Windows.Forms.CheckBox()
        Me.cbViews = New System.Windows.Forms.CheckBox()
        Me.cbWindows = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cbDoors = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'lbRms
        '
        Me.lbRms.FormattingEnabled = True
        Me.lbRms.Location = New System.Drawing.Point(26, 30)
        Me.lbRms.Name = "lbRms"
        Me.lbRms.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbRms.Size = New System.Drawing.Size(216, 394)
        Me.lbRms.Sorted = True
        Me.lbRms.TabIndex = 0
        '
        'cmdProcess
        '
        Me.cmdProcess.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdProcess.Location = New System.Drawing.Point(272, 391)
        Me.cmdProcess.Name = "cmdProcess"
        Me.cmdProcess.Size = New System.Drawing.Size(102, 33)
        Me.cmdProcess.TabIndex = 1
        Me.cmdProcess.Text = "Process"
        Me.cmdProcess.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(274, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Increment +/-"
        '
        'tbInc
        '
        Me.tbInc.Location = New System.Drawing.Point(274, 57)
        Me.tbInc.Name = "tbInc"
        Me.tbInc.Size = New System.Drawing.Size(100, 20)
        Me.tbInc.TabIndex = 5
        Me.tbInc.Text = "1"
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(272, 343)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(102, 33)
        Me.cmdClose.TabIndex = 6
        Me.cmdClose.Text = "Cancel"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cbNotes
        '
        Me.cbNotes.AutoSize = True
        Me.cbNotes.Location = New System.Drawing.Point(277, 196)
        Me.cbNotes.Name = "cbNotes"
        Me.cbNotes.Size = New System.Drawing.Size(54, 17)
        Me.cbNotes.TabIndex = 21
        Me.cbNotes.Text = "Notes"
        Me.cbNotes.UseVisualStyleBackColor = True
        '
        'cbViews
        '
        Me.cbViews.AutoSize = True
        Me.cbViews.Location = New System.Drawing.Point(277, 173)
        Me.cbViews.Name = "cbViews"
        Me.cbViews.Size = New System.Drawing.Size(54, 17)
        Me.cbViews.TabIndex = 20
        Me.cbViews.Text = "Views"
        Me.cbViews.UseVisualStyleBackColor = True
        '
        'cbWindows
        '
        Me.cbWindows.AutoSize = True
        Me.cbWindows.Location = New System.Drawing.Point(277, 150)
        Me.cbWindows.Name = "cbWindows"
        Me.cbWindows.Size = New System.Drawing.Size(70, 17)
        Me.cbWindows.TabIndex = 19
        Me.cbWindows.Text = "Windows"
        Me.cbWindows.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(274, 100)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(87, 13)
        Me.Label5.TabIndex = 18
        Me.Label5.Text = "Associated Items"
        '
        'cbDoors
        '
        Me.cbDoors.AutoSize = True
        Me.cbDoors.Location = New System.Drawing.Point(277, 127)
        Me.cbDoors.Name = "cbDoors"
        Me.cbDoors.Size = New System.Drawing.Size(54, 17)
        Me.cbDoors.TabIndex = 17
        Me.cbDoors.Text = "Doors"
        Me.cbDoors.UseVisualStyleBackColor = True
        '
        'RenumRoomsBatchForm
        '
        Me.AcceptButton = Me.cmdProcess
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(395, 442)
        Me.Controls.Add(Me.cbNotes)
        Me.Controls.Add(Me.cbViews)
        Me.Controls.Add(Me.cbWindows)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cbDoors)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.tbInc)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdProcess)
        Me.Controls.Add(Me.lbRms)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "BATCH RENUMBER ROOMS")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RenumRoomsBatchForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "ZentaDex - Batch Renumber"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lbRms As System.Windows.Forms.ListBox
    Friend WithEvents cmdProcess As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbInc As System.Windows.Forms.TextBox
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cbNotes As System.Windows.Forms.CheckBox
    Friend WithEvents cbViews As System.Windows.Forms.CheckBox
    Friend WithEvents cbWindows As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cbDoors As System.Windows.Forms.CheckBox
End Class
