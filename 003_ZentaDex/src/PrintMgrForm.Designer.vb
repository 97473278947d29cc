<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrintMgrForm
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cbPrinter = New System.Windows.Forms.ComboBox()
        Me.cbSetup = New System.Windows.Forms.ComboBox()
        Me.lbViews = New System.Windows.Forms.ListBox()
        Me.tbFolder = New System.Windows.Forms.TextBox()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.tbNaming = New System.Windows.Forms.TextBox()
        Me.cbCombine = New System.Windows.Forms.CheckBox()
        Me.cmdPrint = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Printer"
        '
        'cbPrinter
        '
        Me.cbPrinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbPrinter.Location = New System.Drawing.Point(100, 12)
        Me.cbPrinter.Name = "cbPrinter"
        Me.cbPrinter.Size = New System.Drawing.Size(320, 21)
        Me.cbPrinter.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Print setup"
        '
        'cbSetup
        '
        Me.cbSetup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSetup.Location = New System.Drawing.Point(100, 39)
        Me.cbSetup.Name = "cbSetup"
        Me.cbSetup.Size = New System.Drawing.Size(320, 21)
        Me.cbSetup.TabIndex = 1
        '
        'lbViews
        '
        Me.lbViews.Location = New System.Drawing.Point(12, 68)
        Me.lbViews.Name = "lbViews"
        Me.lbViews.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbViews.Size = New System.Drawing.Size(408, 212)
        Me.lbViews.Sorted = True
        Me.lbViews.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 293)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Folder"
        '
        'tbFolder
        '
        Me.tbFolder.Location = New System.Drawing.Point(100, 290)
        Me.tbFolder.Name = "tbFolder"
        Me.tbFolder.Size = New System.Drawing.Size(280, 20)
        Me.tbFolder.TabIndex = 3
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Location = New System.Drawing.Point(386, 288)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(34, 23)
        Me.cmdBrowse.TabIndex = 4
        Me.cmdBrowse.Text = "..."
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 320)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "File name"
        '
        'tbNaming
        '
        Me.tbNaming.Location = New System.Drawing.Point(100, 317)
        Me.tbNaming.Name = "tbNaming"
        Me.tbNaming.Size = New System.Drawing.Size(320, 20)
        Me.tbNaming.TabIndex = 5
        Me.tbNaming.Text = "<Sheet Number>-<Sheet Name>"
        '
        'cbCombine
        '
        Me.cbCombine.AutoSize = True
        Me.cbCombine.Location = New System.Drawing.Point(100, 343)
        Me.cbCombine.Name = "cbCombine"
        Me.cbCombine.TabIndex = 6
        Me.cbCombine.Text = "One combined file"
        '
        'cmdPrint
        '
        Me.cmdPrint.Location = New System.Drawing.Point(264, 370)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.Size = New System.Drawing.Size(75, 23)
        Me.cmdPrint.TabIndex = 7
        Me.cmdPrint.Text = "Print"
        Me.cmdPrint.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(345, 370)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'PrintMgrForm
        '
        Me.AcceptButton = Me.cmdPrint
        Me.CancelButton = Me.cmdCancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(432, 405)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cbPrinter)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cbSetup)
        Me.Controls.Add(Me.lbViews)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.tbFolder)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.tbNaming)
        Me.Controls.Add(Me.cbCombine)
        Me.Controls.Add(Me.cmdPrint)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PrintMgrForm"
        Me.Text = "Named Print"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cbPrinter As System.Windows.Forms.ComboBox
    Friend WithEvents cbSetup As System.Windows.Forms.ComboBox
    Friend WithEvents lbViews As System.Windows.Forms.ListBox
    Friend WithEvents tbFolder As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents tbNaming As System.Windows.Forms.TextBox
    Friend WithEvents cbCombine As System.Windows.Forms.CheckBox
    Friend WithEvents cmdPrint As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
