<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class catSelectorForm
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
        Me.cblDisc = New System.Windows.Forms.CheckedListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbModel = New System.Windows.Forms.CheckBox()
        Me.cbTag = New System.Windows.Forms.CheckBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.tvCats = New System.Windows.Forms.TreeView()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.SuspendLayout()
        '
        'cblDisc
        '
        Me.cblDisc.CheckOnClick = True
        Me.cblDisc.FormattingEnabled = True
        Me.cblDisc.Items.AddRange(New Object() {"Architecture", "Structural", "Mechanical", "Electrical", "Piping"})
        Me.cblDisc.Location = New System.Drawing.Point(19, 38)
        Me.cblDisc.Name = "cblDisc"
        Me.cblDisc.Size = New System.Drawing.Size(186, 79)
        Me.cblDisc.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(19, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(29, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Filter"
        '
        'cbModel
        '
        Me.cbModel.AutoSize = True
        Me.cbModel.Location = New System.Drawing.Point(19, 134)
        Me.cbModel.Name = "cbModel"
        Me.cbModel.Size = New System.Drawing.Size(95, 17)
        Me.cbModel.TabIndex = 2
        Me.cbModel.Text = "Model Families"
        Me.cbModel.UseVisualStyleBackColor = True
        '
        'cbTag
        '
        Me.cbTag.AutoSize = True
        Me.cbTag.Location = New System.Drawing.Point(19, 157)
        Me.cbTag.Name = "cbTag"
        Me.cbTag.Size = New System.Drawing.Size(85, 17)
        Me.cbTag.TabIndex = 3
        Me.cbTag.Text = "Tag Families"
        Me.cbTag.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(19, 417)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(130, 417)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 6
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'tvCats
        '
        Me.tvCats.Location = New System.Drawing.Point(19, 192)
        Me.tvCats.Name = "tvCats"
        Me.tvCats.Size = New System.Drawing.Size(186, 209)
        Me.tvCats.TabIndex = 7
        '
        'catSelectorForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(226, 454)
        Me.Controls.Add(Me.tvCats)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cbTag)
        Me.Controls.Add(Me.cbModel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cblDisc)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "catSelectorForm"
        Me.Text = "Family Categories"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cblDisc As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbModel As System.Windows.Forms.CheckBox
    Friend WithEvents cbTag As System.Windows.Forms.CheckBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents tvCats As System.Windows.Forms.TreeView
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
End Class
