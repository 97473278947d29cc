<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NameFormatForm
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
        Me.tbPre = New System.Windows.Forms.TextBox()
        Me.tbSuf1 = New System.Windows.Forms.TextBox()
        Me.tbSuf2 = New System.Windows.Forms.TextBox()
        Me.tbSuf3 = New System.Windows.Forms.TextBox()
        Me.tbSuf4 = New System.Windows.Forms.TextBox()
        Me.tbSuf5 = New System.Windows.Forms.TextBox()
        Me.tbSuf6 = New System.Windows.Forms.TextBox()
        Me.tbPreview = New System.Windows.Forms.TextBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lb1 = New System.Windows.Forms.ComboBox()
        Me.lb2 = New System.Windows.Forms.ComboBox()
        Me.lb3 = New System.Windows.Forms.ComboBox()
        Me.lb4 = New System.Windows.Forms.ComboBox()
        Me.lb5 = New System.Windows.Forms.ComboBox()
        Me.lb6 = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tbControlFile = New System.Windows.Forms.TextBox()
        Me.cmdControlFile = New System.Windows.Forms.Button()
        Me.comboDrop = New System.Windows.Forms.ComboBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdOpen = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbPre
        '
        Me.tbPre.Location = New System.Drawing.Point(22, 48)
        Me.tbPre.Name = "tbPre"
        Me.tbPre.Size = New System.Drawing.Size(56, 20)
        Me.tbPre.TabIndex = 1
        '
        'tbSuf1
        '
        Me.tbSuf1.Location = New System.Drawing.Point(307, 48)
        Me.tbSuf1.Name = "tbSuf1"
        Me.tbSuf1.Size = New System.Drawing.Size(63, 20)
        Me.tbSuf1.TabIndex = 2
        '
        'tbSuf2
        '
        Me.tbSuf2.Location = New System.Drawing.Point(307, 85)
        Me.tbSuf2.Name = "tbSuf2"
        Me.tbSuf2.Size = New System.Drawing.Size(63, 20)
        Me.tbSuf2.TabIndex = 4
        '
        'tbSuf3
        '
        Me.tbSuf3.Location = New System.Drawing.Point(307, 121)
        Me.tbSuf3.Name = "tbSuf3"
        Me.tbSuf3.Size = New System.Drawing.Size(63, 20)
        Me.tbSuf3.TabIndex = 6
        '
        'tbSuf4
        '
        Me.tbSuf4.Location = New System.Drawing.Point(307, 157)
        Me.tbSuf4.Name = "tbSuf4"
        Me.tbSuf4.Size = New System.Drawing.Size(63, 20)
        Me.tbSuf4.TabIndex = 8
        '
        'tbSuf5
        '
        Me.tbSuf5.Location = New System.Drawing.Point(307, 197)
        Me.tbSuf5.Name = "tbSuf5"
        Me.tbSuf5.Size = New System.Drawing.Size(63, 20)
        Me.tbSuf5.TabIndex = 10
        '
        'tbSuf6
        '
        Me.tbSuf6.Location = New System.Drawing.Point(307, 231)
        Me.tbSuf6.Name = "tbSuf6"
        Me.tbSuf6.Size = New System.Drawing.Size(63, 20)
        Me.tbSuf6.TabIndex = 12
        '
        'tbPreview
        '
        Me.tbPreview.Location = New System.Drawing.Point(22, 273)
        Me.tbPreview.Name = "tbPreview"
        Me.tbPreview.Size = New System.Drawing.Size(348, 20)
        Me.tbPreview.TabIndex = 13
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(307, 419)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 14
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'lb1
        '
        Me.lb1.AllowDrop = True
        Me.lb1.FormattingEnabled = True
        Me.lb1.Location = New System.Drawing.Point(98, 48)
        Me.lb1.Name = "lb1"
        Me.lb1.Size = New System.Drawing.Size(191, 21)
        Me.lb1.TabIndex = 15
        '
        'lb2
        '
        Me.lb2.AllowDrop = True
        Me.lb2.FormattingEnabled = True
        Me.lb2.Location = New System.Drawing.Point(98, 85)
        Me.lb2.Name = "lb2"
        Me.lb2.Size = New System.Drawing.Size(191, 21)
        Me.lb2.TabIndex = 16
        '
        'lb3
        '
        Me.lb3.AllowDrop = True
        Me.lb3.FormattingEnabled = True
        Me.lb3.Location = New System.Drawing.Point(98, 121)
        Me.lb3.Name = "lb3"
        Me.lb3.Size = New System.Drawing.Size(191, 21)
        Me.lb3.TabIndex = 17
        '
        'lb4
        '
        Me.lb4.AllowDrop = True
        Me.lb4.FormattingEnabled = True
        Me.lb4.Location = New System.Drawing.Point(98, 157)
        Me.lb4.Name = "lb4"
        Me.lb4.Size = New System.Drawing.Size(191, 21)
        Me.lb4.TabIndex = 18
        '
        'lb5
        '
        Me.lb5.AllowDrop = True
        Me.lb5.FormattingEnabled = True
        Me.lb5.Location = New System.Drawing.Point(98, 197)
        Me.lb5.Name = "lb5"
        Me.lb5.Size = New System.Drawing.Size(191, 21)
        Me.lb5.TabIndex = 19
        '
        'lb6
        '
        Me.lb6.AllowDrop = True
        Me.lb6.FormattingEnabled = True
        Me.lb6.Location = New System.Drawing.Point(98, 231)
        Me.lb6.Name = "lb6"
        Me.lb6.Size = New System.Drawing.Size(191, 21)
        Me.lb6.TabIndex = 20
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(22, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(33, 13)
        Me.Label1.TabIndex = 27
        Me.Label1.Text = "Prefix"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(95, 27)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(55, 13)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "Parameter"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(313, 27)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(33, 13)
        Me.Label3.TabIndex = 29
        Me.Label3.Text = "Suffix"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(22, 257)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(76, 13)
        Me.Label4.TabIndex = 30
        Me.Label4.Text = "Preview Name"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(4, 27)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(35, 13)
        Me.Label5.TabIndex = 31
        Me.Label5.Text = "Name"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'tbControlFile
        '
        Me.tbControlFile.Location = New System.Drawing.Point(80, 19)
        Me.tbControlFile.Name = "tbControlFile"
        Me.tbControlFile.Size = New System.Drawing.Size(221, 20)
        Me.tbControlFile.TabIndex = 32
        Me.ToolTip1.SetToolTip(Me.tbControlFile, "File containing predefined File Name templates")
        '
        'cmdControlFile
        '
        Me.cmdControlFile.Location = New System.Drawing.Point(307, 17)
        Me.cmdControlFile.Name = "cmdControlFile"
        Me.cmdControlFile.Size = New System.Drawing.Size(30, 23)
        Me.cmdControlFile.TabIndex = 33
        Me.cmdControlFile.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmdControlFile, "Select Name Template file")
        Me.cmdControlFile.UseVisualStyleBackColor = True
        '
        'comboDrop
        '
        Me.comboDrop.FormattingEnabled = True
        Me.comboDrop.Location = New System.Drawing.Point(80, 46)
        Me.comboDrop.Name = "comboDrop"
        Me.comboDrop.Size = New System.Drawing.Size(220, 21)
        Me.comboDrop.TabIndex = 34
        Me.ToolTip1.SetToolTip(Me.comboDrop, "Select predefined Name template")
        '
        'cmdOpen
        '
        Me.cmdOpen.Location = New System.Drawing.Point(336, 17)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Size = New System.Drawing.Size(43, 23)
        Me.cmdOpen.TabIndex = 35
        Me.cmdOpen.Text = "Edit"
        Me.ToolTip1.SetToolTip(Me.cmdOpen, "Edit Name Template file")
        Me.cmdOpen.UseVisualStyleBackColor = True
        '
        'cmdAdd
        '
        Me.cmdAdd.Location = New System.Drawing.Point(307, 44)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(39, 23)
        Me.cmdAdd.TabIndex = 37
        Me.cmdAdd.Text = "Add"
        Me.ToolTip1.SetToolTip(Me.cmdAdd, "Edit Name Template file")
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdAdd)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.cmdOpen)
        Me.GroupBox1.Controls.Add(Me.tbControlFile)
        Me.GroupBox1.Controls.Add(Me.comboDrop)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.cmdControlFile)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(397, 93)
        Me.GroupBox1.TabIndex = 35
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Control File"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 54)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(51, 13)
        Me.Label6.TabIndex = 36
        Me.Label6.Text = "Template"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.tbPre)
        Me.GroupBox2.Controls.Add(Me.tbSuf1)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.tbSuf2)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.tbSuf3)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.tbSuf4)
        Me.GroupBox2.Controls.Add(Me.tbSuf5)
        Me.GroupBox2.Controls.Add(Me.tbSuf6)
        Me.GroupBox2.Controls.Add(Me.tbPreview)
        Me.GroupBox2.Controls.Add(Me.lb1)
        Me.GroupBox2.Controls.Add(Me.lb2)
        Me.GroupBox2.Controls.Add(Me.lb3)
        Me.GroupBox2.Controls.Add(Me.lb6)
        Me.GroupBox2.Controls.Add(Me.lb4)
        Me.GroupBox2.Controls.Add(Me.lb5)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 102)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(397, 311)
        Me.GroupBox2.TabIndex = 37
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Name Builder"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(226, 419)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 38
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'NameFormatForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(426, 458)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NameFormatForm"
        Me.Text = "NameFormatForm"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tbPre As System.Windows.Forms.TextBox
    Friend WithEvents tbSuf1 As System.Windows.Forms.TextBox
    Friend WithEvents tbSuf2 As System.Windows.Forms.TextBox
    Friend WithEvents tbSuf3 As System.Windows.Forms.TextBox
    Friend WithEvents tbSuf4 As System.Windows.Forms.TextBox
    Friend WithEvents tbSuf5 As System.Windows.Forms.TextBox
    Friend WithEvents tbSuf6 As System.Windows.Forms.TextBox
    Friend WithEvents tbPreview As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lb1 As System.Windows.Forms.ComboBox
    Friend WithEvents lb2 As System.Windows.Forms.ComboBox
    Friend WithEvents lb3 As System.Windows.Forms.ComboBox
    Friend WithEvents lb4 As System.Windows.Forms.ComboBox
    Friend WithEvents lb5 As System.Windows.Forms.ComboBox
    Friend WithEvents lb6 As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tbControlFile As System.Windows.Forms.TextBox
    Friend WithEvents cmdControlFile As System.Windows.Forms.Button
    Friend WithEvents comboDrop As System.Windows.Forms.ComboBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdOpen As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
End Class
