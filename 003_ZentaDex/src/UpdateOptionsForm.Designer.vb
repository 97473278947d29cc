<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class updateOptionsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.rbAppend = New System.Windows.Forms.RadioButton()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.rbSubFolder = New System.Windows.Forms.RadioButton()
        Me.rbSaves = New System.Windows.Forms.RadioButton()
        Me.cmdFolder = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cbOverwrite = New System.Windows.Forms.CheckBox()
        Me.tbSubFolder = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tbSaves = New System.Windows.Forms.TextBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'rbAppend
        '
        Me.rbAppend.AutoSize = True
        Me.rbAppend.Location = New System.Drawing.Point(26, 30)
        Me.rbAppend.Name = "rbAppend"
        Me.rbAppend.Size = New System.Drawing.Size(155, 17)
        Me.rbAppend.TabIndex = 0
        Me.rbAppend.TabStop = True
        Me.rbAppend.Text = "Append Version Information"
        Me.ToolTip1.SetToolTip(Me.rbAppend, "File names will have the current Revit Version" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "appended to their name, eg. 8965-fred would be sav" &
        "ed" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "to the same folder and be named 8965-fred-2014")
        Me.rbAppend.UseVisualStyleBackColor = True
        '
        'rbSubFolder
        '
        Me.rbSubFolder.AutoSize = True
        Me.rbSubFolder.Location = New System.Drawing.Point(26, 63)
        Me.rbSubFolder.Name = "rbSubFolder"
        Me.rbSubFolder.Size = New System.Drawing.Size(111, 17)
        Me.rbSubFolder.TabIndex = 1
        Me.rbSubFolder.TabStop = True
        Me.rbSubFolder.Text = "Save to sub folder"
        Me.ToolTip1.SetToolTip(Me.rbSubFolder, "Files will be saved with the same name but to a sub folder" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "beneath " &
        " the original location. ")
        Me.rbSubFolder.UseVisualStyleBackColor = True
        '
        'rbSaves
        '
        Me.rbSaves.AutoSize = True
        Me.rbSaves.Location = New System.Drawing.Point(26, 148)
        Me.rbSaves.Name = "rbSaves"
        Me.rbSaves.Size = New System.Drawing.Size(114, 17)
        Me.rbSaves.TabIndex = 4
        Me.rbSaves.TabStop = True
        Me.rbSaves.Text = "Save to new folder"
        Me.ToolTip1.SetToolTip(Me.rbSaves, "Files will be saved to the one location regardless of " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "their original location" &
        " ")
        Me.rbSaves.UseVisualStyleBackColor = True
        '
        'cmdFolder
        '
        Me.cmdFolder.Location = New System.Drawing.Point(236, 188)
        Me.cmdFolder.Name = "cmdFolder"
        Me.cmdFolder.Size = New System.Drawing.Size(27, 23)
        Me.cmdFolder.TabIndex = 7
        Me.cmdFolder.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmdFolder, "Pick folder for central saves")
        Me.cmdFolder.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(188, 255)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 9
        Me.cmdOK.Text = "Update"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Update the files")
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cbOverwrite
        '
        Me.cbOverwrite.AutoSize = True
        Me.cbOverwrite.Location = New System.Drawing.Point(26, 232)
        Me.cbOverwrite.Margin = New System.Windows.Forms.Padding(2)
        Me.cbOverwrite.Name = "cbOverwrite"
        Me.cbOverwrite.Size = New System.Drawing.Size(92, 17)
        Me.cbOverwrite.TabIndex = 10
        Me.cbOverwrite.Text = "Overwrite files"
        Me.ToolTip1.SetToolTip(Me.cbOverwrite, "Set this to force existing files to be overwritten." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Because multip" &
        "le files may use a linked file you only" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "want the linked file to be created if it does not" &
        " exist. ")
        Me.cbOverwrite.UseVisualStyleBackColor = True
        '
        'tbSubFolder
        '
        Me.tbSubFolder.Location = New System.Drawing.Point(57, 109)
        Me.tbSubFolder.Name = "tbSubFolder"
        Me.tbSubFolder.Size = New System.Drawing.Size(177, 20)
        Me.tbSubFolder.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(57, 87)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(84, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Sub folder name"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(53, 168)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(82, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Folder for saves"
        '
        'tbSaves
        '
        Me.tbSaves.Location = New System.Drawing.Point(53, 190)
        Me.tbSaves.Name = "tbSaves"
        Me.tbSaves.Size = New System.Drawing.Size(177, 20)
        Me.tbSaves.TabIndex = 5
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(188, 226)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'updateOptionsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 296)
        Me.Controls.Add(Me.cbOverwrite)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdFolder)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.tbSaves)
        Me.Controls.Add(Me.rbSaves)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbSubFolder)
        Me.Controls.Add(Me.rbSubFolder)
        Me.Controls.Add(Me.rbAppend)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "updateOptionsForm"
        Me.Text = "Project Update Options"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rbAppend As System.Windows.Forms.RadioButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents rbSubFolder As System.Windows.Forms.RadioButton
    Friend WithEvents rbSaves As System.Windows.Forms.RadioButton
    Friend WithEvents tbSubFolder As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbSaves As System.Windows.Forms.TextBox
    Friend WithEvents cmdFolder As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cbOverwrite As System.Windows.Forms.CheckBox
End Class
