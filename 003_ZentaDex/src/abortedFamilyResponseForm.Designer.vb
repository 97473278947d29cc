<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class abortedFamilyResponseForm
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblFile = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdResume = New System.Windows.Forms.Button()
        Me.cmdRestart = New System.Windows.Forms.Button()
        Me.cmdSkip = New System.Windows.Forms.Button()
        Me.cmdOpen = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.cmdAbort = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(285, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Processing previously aborted. Select an option to proceed"
        '
        'lblFile
        '
        Me.lblFile.AutoSize = True
        Me.lblFile.Location = New System.Drawing.Point(12, 40)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(23, 13)
        Me.lblFile.TabIndex = 1
        Me.lblFile.Text = "File"
        '
        'cmdResume
        '
        Me.cmdResume.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdResume.Location = New System.Drawing.Point(470, 99)
        Me.cmdResume.Name = "cmdResume"
        Me.cmdResume.Size = New System.Drawing.Size(75, 23)
        Me.cmdResume.TabIndex = 2
        Me.cmdResume.Text = "Resume"
        Me.ToolTip1.SetToolTip(Me.cmdResume, "Resume processing from the previously aborted item")
        Me.cmdResume.UseVisualStyleBackColor = True
        '
        'cmdRestart
        '
        Me.cmdRestart.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdRestart.Location = New System.Drawing.Point(375, 99)
        Me.cmdRestart.Name = "cmdRestart"
        Me.cmdRestart.Size = New System.Drawing.Size(75, 23)
        Me.cmdRestart.TabIndex = 3
        Me.cmdRestart.Text = "Restart"
        Me.ToolTip1.SetToolTip(Me.cmdRestart, "Restart processing")
        Me.cmdRestart.UseVisualStyleBackColor = True
        '
        'cmdSkip
        '
        Me.cmdSkip.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdSkip.Location = New System.Drawing.Point(282, 99)
        Me.cmdSkip.Name = "cmdSkip"
        Me.cmdSkip.Size = New System.Drawing.Size(75, 23)
        Me.cmdSkip.TabIndex = 4
        Me.cmdSkip.Text = "Skip"
        Me.ToolTip1.SetToolTip(Me.cmdSkip, "Skip the aborted item and proceed with next item")
        Me.cmdSkip.UseVisualStyleBackColor = True
        '
        'cmdOpen
        '
        Me.cmdOpen.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOpen.Location = New System.Drawing.Point(188, 99)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Size = New System.Drawing.Size(75, 23)
        Me.cmdOpen.TabIndex = 5
        Me.cmdOpen.Text = "Edit"
        Me.ToolTip1.SetToolTip(Me.cmdOpen, "Open the family file for editting")
        Me.cmdOpen.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button1.Location = New System.Drawing.Point(282, 58)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(168, 23)
        Me.Button1.TabIndex = 7
        Me.Button1.Text = "Ignore Previous Pick"
        Me.ToolTip1.SetToolTip(Me.Button1, "Ignore the aborted set of items and process" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "the current selection of items")
        Me.Button1.UseVisualStyleBackColor = True
        '
        'cmdAbort
        '
        Me.cmdAbort.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdAbort.Location = New System.Drawing.Point(470, 58)
        Me.cmdAbort.Name = "cmdAbort"
        Me.cmdAbort.Size = New System.Drawing.Size(75, 23)
        Me.cmdAbort.TabIndex = 6
        Me.cmdAbort.Text = "Abort"
        Me.ToolTip1.SetToolTip(Me.cmdAbort, "Abort processing")
        Me.cmdAbort.UseVisualStyleBackColor = True
        '
        'abortedFamilyResponseForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(554, 131)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.cmdAbort)
        Me.Controls.Add(Me.cmdOpen)
        Me.Controls.Add(Me.cmdSkip)
        Me.Controls.Add(Me.cmdRestart)
        Me.Controls.Add(Me.cmdResume)
        Me.Controls.Add(Me.lblFile)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "abortedFamilyResponseForm"
        Me.Text = "Aborted process response"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblFile As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdResume As System.Windows.Forms.Button
    Friend WithEvents cmdRestart As System.Windows.Forms.Button
    Friend WithEvents cmdSkip As System.Windows.Forms.Button
    Friend WithEvents cmdOpen As System.Windows.Forms.Button
    Friend WithEvents cmdAbort As System.Windows.Forms.Button
    Friend WithEvents Button1 As Button
End Class
