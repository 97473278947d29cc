<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DelMatForm
    Inherits System.Windows.Forms.Form

    'Form overrides didpose to clean up the component list.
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
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cbAll = New System.Windows.Forms.Button()
        Me.cbNone = New System.Windows.Forms.Button()
        Me.clbMat = New System.Windows.Forms.ListBox()
        Me.cbUncoded = New System.Windows.Forms.CheckBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(148, 438)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "OK"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Delete currently selected items")
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cbAll
        '
        Me.cbAll.Location = New System.Drawing.Point(11, 346)
        Me.cbAll.Name = "cbAll"
        Me.cbAll.Size = New System.Drawing.Size(75, 23)
        Me.cbAll.TabIndex = 2
        Me.cbAll.Text = "All"
        Me.ToolTip1.SetToolTip(Me.cbAll, "Select All Items")
        Me.cbAll.UseVisualStyleBackColor = True
        '
        'cbNone
        '
        Me.cbNone.Location = New System.Drawing.Point(11, 375)
        Me.cbNone.Name = "cbNone"
        Me.cbNone.Size = New System.Drawing.Size(75, 23)
        Me.cbNone.TabIndex = 3
        Me.cbNone.Text = "None"
        Me.ToolTip1.SetToolTip(Me.cbNone, "Select no items")
        Me.cbNone.UseVisualStyleBackColor = True
        '
        'clbMat
        '
        Me.clbMat.FormattingEnabled = True
        Me.clbMat.Location = New System.Drawing.Point(12, 31)
        Me.clbMat.Name = "clbMat"
        Me.clbMat.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.clbMat.Size = New System.Drawing.Size(211, 303)
        Me.clbMat.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.clbMat, "Select items to be deleted")
        '
        'cbUncoded
        '
        Me.cbUncoded.AutoSize = True
        Me.cbUncoded.Location = New System.Drawing.Point(129, 350)
        Me.cbUncoded.Name = "cbUncoded"
        Me.cbUncoded.Size = New System.Drawing.Size(94, 17)
        Me.cbUncoded.TabIndex = 5
        Me.cbUncoded.Text = "Uncoded Only"
        Me.ToolTip1.SetToolTip(Me.cbUncoded, "Do not delete materials if they have an assigned code")
        Me.cbUncoded.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(148, 412)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Delete currently selected items")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(49, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Materials"
        '
        'DelMatForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(239, 473)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cbUncoded)
        Me.Controls.Add(Me.clbMat)
        Me.Controls.Add(Me.cbNone)
        Me.Controls.Add(Me.cbAll)
        Me.Controls.Add(Me.cmdOK)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "PURGE MATERIALS")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DelMatForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "ZentaDex - Delete Materials"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cbAll As System.Windows.Forms.Button
    Friend WithEvents cbNone As System.Windows.Forms.Button
    Friend WithEvents clbMat As System.Windows.Forms.ListBox
    Friend WithEvents cbUncoded As System.Windows.Forms.CheckBox
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
