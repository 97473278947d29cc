Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class useCurrentSheetForm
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
        Me.cmdCurrent = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdNewSheets = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'cmdCurrent
        '
        Me.cmdCurrent.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.cmdCurrent.Location = New System.Drawing.Point(76, 43)
        Me.cmdCurrent.Name = "cmdCurrent"
        Me.cmdCurrent.Size = New System.Drawing.Size(120, 23)
        Me.cmdCurrent.TabIndex = 0
        Me.cmdCurrent.Text = "Current Sheet"
        Me.ToolTip1.SetToolTip(Me.cmdCurrent, "Place views on the current sheet. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "New sheets will be created" & _
                " if required.")
        Me.cmdCurrent.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(22, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(82, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Place views on:"
        '
        'cmdNewSheets
        '
        Me.cmdNewSheets.DialogResult = System.Windows.Forms.DialogResult.No
        Me.cmdNewSheets.Location = New System.Drawing.Point(76, 72)
        Me.cmdNewSheets.Name = "cmdNewSheets"
        Me.cmdNewSheets.Size = New System.Drawing.Size(120, 23)
        Me.cmdNewSheets.TabIndex = 2
        Me.cmdNewSheets.Text = "New Sheets"
        Me.ToolTip1.SetToolTip(Me.cmdNewSheets, "Place views on a new series of sheets.")
        Me.cmdNewSheets.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(76, 122)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(120, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Quit the command")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'useCurrentSheetForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(218, 160)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdNewSheets)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdCurrent)
        Me.Name = "useCurrentSheetForm"
        Me.Text = "Sheet Selection Form"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdCurrent As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdNewSheets As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
