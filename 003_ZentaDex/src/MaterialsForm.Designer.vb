<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MaterialsForm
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
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbCodesOnly = New System.Windows.Forms.CheckBox()
        Me.OK = New System.Windows.Forms.Button()
        Me.cmdPickPars = New System.Windows.Forms.Button()
        Me.numSet = New System.Windows.Forms.NumericUpDown()
        Me.cbHeader = New System.Windows.Forms.CheckBox()
        Me.cmdUpdate = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.tbPreview = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lbTextNotes = New System.Windows.Forms.ComboBox()
        CType(Me.numSet, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cbCodesOnly
        '
        Me.cbCodesOnly.AutoSize = True
        Me.cbCodesOnly.Checked = True
        Me.cbCodesOnly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbCodesOnly.Location = New System.Drawing.Point(225, 108)
        Me.cbCodesOnly.Name = "cbCodesOnly"
        Me.cbCodesOnly.Size = New System.Drawing.Size(81, 17)
        Me.cbCodesOnly.TabIndex = 8
        Me.cbCodesOnly.Text = "Coded Only"
        Me.ToolTip1.SetToolTip(Me.cbCodesOnly, "Report only on materials with a Type Mark")
        Me.cbCodesOnly.UseVisualStyleBackColor = True
        '
        'OK
        '
        Me.OK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK.Location = New System.Drawing.Point(225, 170)
        Me.OK.Name = "OK"
        Me.OK.Size = New System.Drawing.Size(102, 23)
        Me.OK.TabIndex = 4
        Me.OK.Text = "Place Note"
        Me.ToolTip1.SetToolTip(Me.OK, "Place Note on page")
        Me.OK.UseVisualStyleBackColor = True
        '
        'cmdPickPars
        '
        Me.cmdPickPars.Location = New System.Drawing.Point(225, 69)
        Me.cmdPickPars.Name = "cmdPickPars"
        Me.cmdPickPars.Size = New System.Drawing.Size(102, 25)
        Me.cmdPickPars.TabIndex = 9
        Me.cmdPickPars.Text = "Pick Parameters"
        Me.ToolTip1.SetToolTip(Me.cmdPickPars, "Select the parameters to be used to generate the note item.")
        Me.cmdPickPars.UseVisualStyleBackColor = True
        '
        'numSet
        '
        Me.numSet.Location = New System.Drawing.Point(279, 35)
        Me.numSet.Maximum = New Decimal(New Integer() {9, 0, 0, 0})
        Me.numSet.Name = "numSet"
        Me.numSet.Size = New System.Drawing.Size(48, 20)
        Me.numSet.TabIndex = 12
        Me.ToolTip1.SetToolTip(Me.numSet, "Material Note set definition")
        '
        'cbHeader
        '
        Me.cbHeader.AutoSize = True
        Me.cbHeader.Checked = True
        Me.cbHeader.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbHeader.Location = New System.Drawing.Point(225, 139)
        Me.cbHeader.Name = "cbHeader"
        Me.cbHeader.Size = New System.Drawing.Size(61, 17)
        Me.cbHeader.TabIndex = 14
        Me.cbHeader.Text = "Header"
        Me.ToolTip1.SetToolTip(Me.cbHeader, "Include a header section")
        Me.cbHeader.UseVisualStyleBackColor = True
        '
        'cmdUpdate
        '
        Me.cmdUpdate.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdUpdate.Location = New System.Drawing.Point(225, 207)
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.Size = New System.Drawing.Size(102, 23)
        Me.cmdUpdate.TabIndex = 15
        Me.cmdUpdate.Text = "Update Note"
        Me.ToolTip1.SetToolTip(Me.cmdUpdate, "Update an existing note")
        Me.cmdUpdate.UseVisualStyleBackColor = True
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(225, 245)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(102, 23)
        Me.Cancel.TabIndex = 5
        Me.Cancel.Text = "Cancel"
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'tbPreview
        '
        Me.tbPreview.Location = New System.Drawing.Point(22, 34)
        Me.tbPreview.Multiline = True
        Me.tbPreview.Name = "tbPreview"
        Me.tbPreview.ReadOnly = True
        Me.tbPreview.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbPreview.Size = New System.Drawing.Size(190, 159)
        Me.tbPreview.TabIndex = 10
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(22, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(45, 13)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Preview"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(224, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Parameter Set"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(19, 212)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(54, 13)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Text Style"
        '
        'lbTextNotes
        '
        Me.lbTextNotes.FormattingEnabled = True
        Me.lbTextNotes.Location = New System.Drawing.Point(22, 245)
        Me.lbTextNotes.Name = "lbTextNotes"
        Me.lbTextNotes.Size = New System.Drawing.Size(190, 21)
        Me.lbTextNotes.Sorted = True
        Me.lbTextNotes.TabIndex = 17
        '
        'MaterialsForm
        '
        Me.AcceptButton = Me.OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(339, 280)
        Me.Controls.Add(Me.lbTextNotes)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmdUpdate)
        Me.Controls.Add(Me.cbHeader)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.numSet)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbPreview)
        Me.Controls.Add(Me.cmdPickPars)
        Me.Controls.Add(Me.cbCodesOnly)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.OK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "MATERIALS NOTE")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MaterialsForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Material Note"
        CType(Me.numSet, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents OK As System.Windows.Forms.Button
    Friend WithEvents cbCodesOnly As System.Windows.Forms.CheckBox
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cmdPickPars As System.Windows.Forms.Button
    Friend WithEvents tbPreview As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents numSet As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cbHeader As System.Windows.Forms.CheckBox
    Friend WithEvents cmdUpdate As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lbTextNotes As System.Windows.Forms.ComboBox
End Class
