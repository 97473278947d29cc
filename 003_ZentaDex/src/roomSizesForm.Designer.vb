<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class roomSizesForm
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
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdPickDims = New System.Windows.Forms.Button()
        Me.cmdNoIgnore = New System.Windows.Forms.Button()
        Me.cmdIgnore = New System.Windows.Forms.Button()
        Me.cmdRmInfo = New System.Windows.Forms.Button()
        Me.cmdRoom = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(20, 23)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(136, 23)
        Me.cmdOK.TabIndex = 32
        Me.cmdOK.Text = "Process Rooms"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Process all rooms")
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdPickDims
        '
        Me.cmdPickDims.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdPickDims.Location = New System.Drawing.Point(20, 83)
        Me.cmdPickDims.Name = "cmdPickDims"
        Me.cmdPickDims.Size = New System.Drawing.Size(136, 23)
        Me.cmdPickDims.TabIndex = 31
        Me.cmdPickDims.Text = "Pick Length and Width"
        Me.ToolTip1.SetToolTip(Me.cmdPickDims, "Pick a room and manually override the length and width values")
        Me.cmdPickDims.UseVisualStyleBackColor = True
        '
        'cmdNoIgnore
        '
        Me.cmdNoIgnore.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdNoIgnore.Location = New System.Drawing.Point(20, 158)
        Me.cmdNoIgnore.Name = "cmdNoIgnore"
        Me.cmdNoIgnore.Size = New System.Drawing.Size(136, 23)
        Me.cmdNoIgnore.TabIndex = 30
        Me.cmdNoIgnore.Text = "Include Room"
        Me.ToolTip1.SetToolTip(Me.cmdNoIgnore, "Pick a room to be included in automatic processing." + Global.Microsoft.VisualBasic.ChrW(13) + Global.Microsoft.VisualBasic.ChrW(10) + Global.Microsoft.VisualBasic.ChrW(13) + Global.Microsoft.VisualBasic.ChrW(10) + "Rooms are process" &
        "ed by default.")
        Me.cmdNoIgnore.UseVisualStyleBackColor = True
        '
        'cmdIgnore
        '
        Me.cmdIgnore.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdIgnore.Location = New System.Drawing.Point(20, 133)
        Me.cmdIgnore.Name = "cmdIgnore"
        Me.cmdIgnore.Size = New System.Drawing.Size(136, 23)
        Me.cmdIgnore.TabIndex = 29
        Me.cmdIgnore.Text = "Ignore Room"
        Me.ToolTip1.SetToolTip(Me.cmdIgnore, "Pick a room to be ignored in any automatic processing")
        Me.cmdIgnore.UseVisualStyleBackColor = True
        '
        'cmdRmInfo
        '
        Me.cmdRmInfo.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdRmInfo.Location = New System.Drawing.Point(20, 210)
        Me.cmdRmInfo.Name = "cmdRmInfo"
        Me.cmdRmInfo.Size = New System.Drawing.Size(136, 23)
        Me.cmdRmInfo.TabIndex = 34
        Me.cmdRmInfo.Text = "Room Info"
        Me.ToolTip1.SetToolTip(Me.cmdRmInfo, "Report on parameters for a room")
        Me.cmdRmInfo.UseVisualStyleBackColor = True
        '
        'cmdRoom
        '
        Me.cmdRoom.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdRoom.Location = New System.Drawing.Point(20, 54)
        Me.cmdRoom.Name = "cmdRoom"
        Me.cmdRoom.Size = New System.Drawing.Size(136, 23)
        Me.cmdRoom.TabIndex = 33
        Me.cmdRoom.Text = "Process Room"
        Me.ToolTip1.SetToolTip(Me.cmdRoom, "Automatically Process One Room")
        Me.cmdRoom.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(20, 257)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(136, 23)
        Me.cmdCancel.TabIndex = 35
        Me.cmdCancel.Text = "Done"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Exit this command")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'roomSizesForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(176, 301)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdRmInfo)
        Me.Controls.Add(Me.cmdRoom)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdPickDims)
        Me.Controls.Add(Me.cmdNoIgnore)
        Me.Controls.Add(Me.cmdIgnore)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpProvider1.SetHelpKeyword(Me, "ROOM SIZES")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "roomSizesForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Size Rooms"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdPickDims As System.Windows.Forms.Button
    Friend WithEvents cmdNoIgnore As System.Windows.Forms.Button
    Friend WithEvents cmdIgnore As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdRmInfo As System.Windows.Forms.Button
    Friend WithEvents cmdRoom As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
End Class
