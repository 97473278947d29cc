<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Wallsform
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
        Me.cmdWallEle = New System.Windows.Forms.Button()
        Me.rbDesc = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.tbSep = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cbThick = New System.Windows.Forms.CheckBox()
        Me.rbBoth = New System.Windows.Forms.RadioButton()
        Me.rbCode = New System.Windows.Forms.RadioButton()
        Me.numSet = New System.Windows.Forms.NumericUpDown()
        Me.cmdPickPars = New System.Windows.Forms.Button()
        Me.cbHeader = New System.Windows.Forms.CheckBox()
        Me.cmdUpd = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.OK = New System.Windows.Forms.Button()
        Me.cbCodesOnly = New System.Windows.Forms.CheckBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbPreview = New System.Windows.Forms.TextBox()
        Me.lbTextNotes = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        CType(Me.numSet, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdWallEle
        '
        Me.cmdWallEle.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdWallEle.Location = New System.Drawing.Point(203, 81)
        Me.cmdWallEle.Name = "cmdWallEle"
        Me.cmdWallEle.Size = New System.Drawing.Size(100, 23)
        Me.cmdWallEle.TabIndex = 11
        Me.cmdWallEle.Text = "Assign Parameters"
        Me.ToolTip1.SetToolTip(Me.cmdWallEle, "Update all ""Wall Element"" fields to compound layer values")
        Me.cmdWallEle.UseVisualStyleBackColor = True
        '
        'rbDesc
        '
        Me.rbDesc.AutoSize = True
        Me.rbDesc.Location = New System.Drawing.Point(25, 55)
        Me.rbDesc.Name = "rbDesc"
        Me.rbDesc.Size = New System.Drawing.Size(78, 17)
        Me.rbDesc.TabIndex = 12
        Me.rbDesc.TabStop = True
        Me.rbDesc.Text = "Description"
        Me.ToolTip1.SetToolTip(Me.rbDesc, "Assign description to Wall Element ...")
        Me.rbDesc.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.tbSep)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.cbThick)
        Me.GroupBox1.Controls.Add(Me.rbBoth)
        Me.GroupBox1.Controls.Add(Me.rbCode)
        Me.GroupBox1.Controls.Add(Me.rbDesc)
        Me.GroupBox1.Controls.Add(Me.cmdWallEle)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 224)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(309, 116)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Wall Parameter Assignment"
        Me.ToolTip1.SetToolTip(Me.GroupBox1, "Assign wall layer information to Wall Type parameters")
        '
        'tbSep
        '
        Me.tbSep.Location = New System.Drawing.Point(203, 51)
        Me.tbSep.Name = "tbSep"
        Me.tbSep.Size = New System.Drawing.Size(100, 20)
        Me.tbSep.TabIndex = 21
        Me.tbSep.Text = " : "
        Me.ToolTip1.SetToolTip(Me.tbSep, "Separator characters ")
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(148, 55)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 13)
        Me.Label3.TabIndex = 20
        Me.Label3.Text = "Separator"
        '
        'cbThick
        '
        Me.cbThick.AutoSize = True
        Me.cbThick.Checked = True
        Me.cbThick.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbThick.Location = New System.Drawing.Point(203, 27)
        Me.cbThick.Name = "cbThick"
        Me.cbThick.Size = New System.Drawing.Size(75, 17)
        Me.cbThick.TabIndex = 19
        Me.cbThick.Text = "Thickness"
        Me.ToolTip1.SetToolTip(Me.cbThick, "Include the thickness of the material layer")
        Me.cbThick.UseVisualStyleBackColor = True
        '
        'rbBoth
        '
        Me.rbBoth.AutoSize = True
        Me.rbBoth.Location = New System.Drawing.Point(25, 84)
        Me.rbBoth.Name = "rbBoth"
        Me.rbBoth.Size = New System.Drawing.Size(109, 17)
        Me.rbBoth.TabIndex = 14
        Me.rbBoth.TabStop = True
        Me.rbBoth.Text = "Code & Description"
        Me.rbBoth.UseVisualStyleBackColor = True
        '
        'rbCode
        '
        Me.rbCode.AutoSize = True
        Me.rbCode.Location = New System.Drawing.Point(25, 26)
        Me.rbCode.Name = "rbCode"
        Me.rbCode.Size = New System.Drawing.Size(50, 17)
        Me.rbCode.TabIndex = 13
        Me.rbCode.TabStop = True
        Me.rbCode.Text = "Code"
        Me.rbCode.UseVisualStyleBackColor = True
        '
        'numSet
        '
        Me.numSet.Location = New System.Drawing.Point(278, 30)
        Me.numSet.Maximum = New Decimal(New Integer() {9, 0, 0, 0})
        Me.numSet.Name = "numSet"
        Me.numSet.Size = New System.Drawing.Size(46, 20)
        Me.numSet.TabIndex = 17
        Me.ToolTip1.SetToolTip(Me.numSet, "Material Note set definition")
        '
        'cmdPickPars
        '
        Me.cmdPickPars.Location = New System.Drawing.Point(224, 61)
        Me.cmdPickPars.Name = "cmdPickPars"
        Me.cmdPickPars.Size = New System.Drawing.Size(100, 26)
        Me.cmdPickPars.TabIndex = 14
        Me.cmdPickPars.Text = "Pick Parameters"
        Me.ToolTip1.SetToolTip(Me.cmdPickPars, "Select the parameters to be used to generate the note item.")
        Me.cmdPickPars.UseVisualStyleBackColor = True
        '
        'cbHeader
        '
        Me.cbHeader.AutoSize = True
        Me.cbHeader.Checked = True
        Me.cbHeader.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbHeader.Location = New System.Drawing.Point(224, 126)
        Me.cbHeader.Name = "cbHeader"
        Me.cbHeader.Size = New System.Drawing.Size(66, 17)
        Me.cbHeader.TabIndex = 19
        Me.cbHeader.Text = "Headers"
        Me.ToolTip1.SetToolTip(Me.cbHeader, "Include headers for parameter list")
        Me.cbHeader.UseVisualStyleBackColor = True
        '
        'cmdUpd
        '
        Me.cmdUpd.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdUpd.Location = New System.Drawing.Point(224, 188)
        Me.cmdUpd.Name = "cmdUpd"
        Me.cmdUpd.Size = New System.Drawing.Size(100, 23)
        Me.cmdUpd.TabIndex = 20
        Me.cmdUpd.Text = "Update Note"
        Me.ToolTip1.SetToolTip(Me.cmdUpd, "Update a note to current values")
        Me.cmdUpd.UseVisualStyleBackColor = True
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(218, 346)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(100, 23)
        Me.Cancel.TabIndex = 9
        Me.Cancel.Text = "Cancel"
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'OK
        '
        Me.OK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK.Location = New System.Drawing.Point(224, 154)
        Me.OK.Name = "OK"
        Me.OK.Size = New System.Drawing.Size(100, 23)
        Me.OK.TabIndex = 8
        Me.OK.Text = "Place Note"
        Me.OK.UseVisualStyleBackColor = True
        '
        'cbCodesOnly
        '
        Me.cbCodesOnly.AutoSize = True
        Me.cbCodesOnly.Checked = True
        Me.cbCodesOnly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbCodesOnly.Location = New System.Drawing.Point(224, 98)
        Me.cbCodesOnly.Name = "cbCodesOnly"
        Me.cbCodesOnly.Size = New System.Drawing.Size(81, 17)
        Me.cbCodesOnly.TabIndex = 10
        Me.cbCodesOnly.Text = "Coded Only"
        Me.cbCodesOnly.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(221, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 13)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "Parameter Set"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(45, 13)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "Preview"
        '
        'tbPreview
        '
        Me.tbPreview.Location = New System.Drawing.Point(15, 30)
        Me.tbPreview.Multiline = True
        Me.tbPreview.Name = "tbPreview"
        Me.tbPreview.ReadOnly = True
        Me.tbPreview.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbPreview.Size = New System.Drawing.Size(188, 113)
        Me.tbPreview.TabIndex = 15
        '
        'lbTextNotes
        '
        Me.lbTextNotes.FormattingEnabled = True
        Me.lbTextNotes.Location = New System.Drawing.Point(12, 188)
        Me.lbTextNotes.Name = "lbTextNotes"
        Me.lbTextNotes.Size = New System.Drawing.Size(190, 21)
        Me.lbTextNotes.Sorted = True
        Me.lbTextNotes.TabIndex = 21
        Me.ToolTip1.SetToolTip(Me.lbTextNotes, "Text Note Type to be used")
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 164)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(54, 13)
        Me.Label4.TabIndex = 22
        Me.Label4.Text = "Text Style"
        '
        'Wallsform
        '
        Me.AcceptButton = Me.OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(344, 383)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lbTextNotes)
        Me.Controls.Add(Me.cmdUpd)
        Me.Controls.Add(Me.cbHeader)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.numSet)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbPreview)
        Me.Controls.Add(Me.cmdPickPars)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cbCodesOnly)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.OK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "WALLS NOTE")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Wallsform"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Walls Note"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.numSet, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents OK As System.Windows.Forms.Button
    Friend WithEvents cbCodesOnly As System.Windows.Forms.CheckBox
    Friend WithEvents cmdWallEle As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbBoth As System.Windows.Forms.RadioButton
    Friend WithEvents rbCode As System.Windows.Forms.RadioButton
    Friend WithEvents rbDesc As System.Windows.Forms.RadioButton
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents numSet As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbPreview As System.Windows.Forms.TextBox
    Friend WithEvents cmdPickPars As System.Windows.Forms.Button
    Friend WithEvents cbThick As System.Windows.Forms.CheckBox
    Friend WithEvents cbHeader As System.Windows.Forms.CheckBox
    Friend WithEvents cmdUpd As System.Windows.Forms.Button
    Friend WithEvents tbSep As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lbTextNotes As ComboBox
    Friend WithEvents Label4 As Label
End Class
