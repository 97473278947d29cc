<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class roomHeightsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(roomHeightsForm))
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdRmInfo = New System.Windows.Forms.Button()
        Me.cmdNoIgnore = New System.Windows.Forms.Button()
        Me.cmdIgnore = New System.Windows.Forms.Button()
        Me.cmdRoom = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cbHigher = New System.Windows.Forms.CheckBox()
        Me.cbAuto = New System.Windows.Forms.CheckBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cmdRmInfo
        '
        Me.cmdRmInfo.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdRmInfo.Location = New System.Drawing.Point(12, 13)
        Me.cmdRmInfo.Name = "cmdRmInfo"
        Me.cmdRmInfo.Size = New System.Drawing.Size(92, 23)
        Me.cmdRmInfo.TabIndex = 39
        Me.cmdRmInfo.Text = "Room Info"
        Me.ToolTip1.SetToolTip(Me.cmdRmInfo, "Display room information")
        Me.cmdRmInfo.UseVisualStyleBackColor = True
        '
        'cmdNoIgnore
        '
        Me.cmdNoIgnore.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdNoIgnore.Location = New System.Drawing.Point(140, 42)
        Me.cmdNoIgnore.Name = "cmdNoIgnore"
        Me.cmdNoIgnore.Size = New System.Drawing.Size(92, 23)
        Me.cmdNoIgnore.TabIndex = 38
        Me.cmdNoIgnore.Text = "Include Room"
        Me.ToolTip1.SetToolTip(Me.cmdNoIgnore, "Include room for processing. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Sets " &
        "DisableHeightUpdate_ZentaDex to false")
        Me.cmdNoIgnore.UseVisualStyleBackColor = True
        '
        'cmdIgnore
        '
        Me.cmdIgnore.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdIgnore.Location = New System.Drawing.Point(140, 13)
        Me.cmdIgnore.Name = "cmdIgnore"
        Me.cmdIgnore.Size = New System.Drawing.Size(92, 23)
        Me.cmdIgnore.TabIndex = 37
        Me.cmdIgnore.Text = "Ignore Room"
        Me.ToolTip1.SetToolTip(Me.cmdIgnore, "Ignore room when processing. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Sets " &
        "DisableHeightUpdate_ZentaDex to True")
        Me.cmdIgnore.UseVisualStyleBackColor = True
        '
        'cmdRoom
        '
        Me.cmdRoom.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdRoom.Location = New System.Drawing.Point(140, 138)
        Me.cmdRoom.Name = "cmdRoom"
        Me.cmdRoom.Size = New System.Drawing.Size(92, 23)
        Me.cmdRoom.TabIndex = 36
        Me.cmdRoom.Text = "Process Room"
        Me.ToolTip1.SetToolTip(Me.cmdRoom, "Assign height to picked room")
        Me.cmdRoom.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(140, 167)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(92, 23)
        Me.cmdOK.TabIndex = 34
        Me.cmdOK.Text = "Process All"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Assign finish values to room parameters")
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cbHigher
        '
        Me.cbHigher.AutoSize = True
        Me.cbHigher.Location = New System.Drawing.Point(140, 105)
        Me.cbHigher.Name = "cbHigher"
        Me.cbHigher.Size = New System.Drawing.Size(97, 17)
        Me.cbHigher.TabIndex = 40
        Me.cbHigher.Text = "Move to higher"
        Me.ToolTip1.SetToolTip(Me.cbHigher, resources.GetString("cbHigher.ToolTip"))
        Me.cbHigher.UseVisualStyleBackColor = True
        '
        'cbAuto
        '
        Me.cbAuto.AutoSize = True
        Me.cbAuto.Location = New System.Drawing.Point(140, 82)
        Me.cbAuto.Name = "cbAuto"
        Me.cbAuto.Size = New System.Drawing.Size(78, 17)
        Me.cbAuto.TabIndex = 41
        Me.cbAuto.Text = "Auto Move"
        Me.ToolTip1.SetToolTip(Me.cbAuto, resources.GetString("cbAuto.ToolTip"))
        Me.cbAuto.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(12, 167)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(92, 23)
        Me.cmdCancel.TabIndex = 35
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'roomHeightsForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(247, 201)
        Me.Controls.Add(Me.cbAuto)
        Me.Controls.Add(Me.cbHigher)
        Me.Controls.Add(Me.cmdRmInfo)
        Me.Controls.Add(Me.cmdNoIgnore)
        Me.Controls.Add(Me.cmdIgnore)
        Me.Controls.Add(Me.cmdRoom)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpProvider1.SetHelpKeyword(Me, "ROOM HEIGHTS")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "roomHeightsForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "roomHeightsForm"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdRmInfo As System.Windows.Forms.Button
    Friend WithEvents cmdNoIgnore As System.Windows.Forms.Button
    Friend WithEvents cmdIgnore As System.Windows.Forms.Button
    Friend WithEvents cmdRoom As Button
    Friend WithEvents cmdCancel As Button
    Friend WithEvents cmdOK As Button
    Friend WithEvents cbHigher As CheckBox
    Friend WithEvents cbAuto As CheckBox
End Class
