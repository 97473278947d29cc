<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class reloadFamiliesForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(reloadFamiliesForm))
        Me.cbOverwrite = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbDir = New System.Windows.Forms.TextBox()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.cmdGenExcel = New System.Windows.Forms.Button()
        Me.cmdReloadExcel = New System.Windows.Forms.Button()
        Me.tbControlFile = New System.Windows.Forms.TextBox()
        Me.cmdBrowseExcel = New System.Windows.Forms.Button()
        Me.cmdReloadLib = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.cbExistingOnly = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cbOverwrite
        '
        Me.cbOverwrite.AutoSize = True
        Me.cbOverwrite.Location = New System.Drawing.Point(10, 22)
        Me.cbOverwrite.Name = "cbOverwrite"
        Me.cbOverwrite.Size = New System.Drawing.Size(127, 17)
        Me.cbOverwrite.TabIndex = 1
        Me.cbOverwrite.Text = "Overwrite Parameters"
        Me.ToolTip1.SetToolTip(Me.cbOverwrite, "Overwrite parameters when reloading families." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Note that this does" &
        " apply if you use a " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "control file and are replacing famil" &
        "ies in" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "the project wi" &
        "th a differently name family.")
        Me.cbOverwrite.UseVisualStyleBackColor = True
        '
        'tbDir
        '
        Me.tbDir.Location = New System.Drawing.Point(16, 89)
        Me.tbDir.Name = "tbDir"
        Me.tbDir.Size = New System.Drawing.Size(262, 20)
        Me.tbDir.TabIndex = 4
        Me.tbDir.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ToolTip1.SetToolTip(Me.tbDir, "Directory to search for families")
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Location = New System.Drawing.Point(284, 86)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(33, 23)
        Me.cmdBrowse.TabIndex = 5
        Me.cmdBrowse.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmdBrowse, "Browse for family library folder")
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'cmdGenExcel
        '
        Me.cmdGenExcel.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdGenExcel.Location = New System.Drawing.Point(224, 126)
        Me.cmdGenExcel.Name = "cmdGenExcel"
        Me.cmdGenExcel.Size = New System.Drawing.Size(144, 23)
        Me.cmdGenExcel.TabIndex = 7
        Me.cmdGenExcel.Text = "Generate Control"
        Me.ToolTip1.SetToolTip(Me.cmdGenExcel, resources.GetString("cmdGenExcel.ToolTip"))
        Me.cmdGenExcel.UseVisualStyleBackColor = True
        '
        'cmdReloadExcel
        '
        Me.cmdReloadExcel.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdReloadExcel.Location = New System.Drawing.Point(224, 44)
        Me.cmdReloadExcel.Name = "cmdReloadExcel"
        Me.cmdReloadExcel.Size = New System.Drawing.Size(143, 23)
        Me.cmdReloadExcel.TabIndex = 8
        Me.cmdReloadExcel.Text = "Reload Using Control"
        Me.ToolTip1.SetToolTip(Me.cmdReloadExcel, "Reload families based on the control" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "file.")
        Me.cmdReloadExcel.UseVisualStyleBackColor = True
        '
        'tbControlFile
        '
        Me.tbControlFile.Location = New System.Drawing.Point(16, 45)
        Me.tbControlFile.Name = "tbControlFile"
        Me.tbControlFile.Size = New System.Drawing.Size(262, 20)
        Me.tbControlFile.TabIndex = 8
        Me.tbControlFile.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ToolTip1.SetToolTip(Me.tbControlFile, "Excel file containing family reload" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "information.")
        '
        'cmdBrowseExcel
        '
        Me.cmdBrowseExcel.Location = New System.Drawing.Point(284, 45)
        Me.cmdBrowseExcel.Name = "cmdBrowseExcel"
        Me.cmdBrowseExcel.Size = New System.Drawing.Size(33, 23)
        Me.cmdBrowseExcel.TabIndex = 10
        Me.cmdBrowseExcel.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmdBrowseExcel, "Browse for the Excel control file.")
        Me.cmdBrowseExcel.UseVisualStyleBackColor = True
        '
        'cmdReloadLib
        '
        Me.cmdReloadLib.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdReloadLib.Location = New System.Drawing.Point(224, 15)
        Me.cmdReloadLib.Name = "cmdReloadLib"
        Me.cmdReloadLib.Size = New System.Drawing.Size(143, 23)
        Me.cmdReloadLib.TabIndex = 9
        Me.cmdReloadLib.Text = "Reload from Library"
        Me.ToolTip1.SetToolTip(Me.cmdReloadLib, "Reload families by matching family" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "names in the project to families" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) &
        "located in the Family Library.")
        Me.cmdReloadLib.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 71)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(95, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Family Library Path"
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbExistingOnly)
        Me.GroupBox1.Controls.Add(Me.cmdReloadLib)
        Me.GroupBox1.Controls.Add(Me.cbOverwrite)
        Me.GroupBox1.Controls.Add(Me.cmdReloadExcel)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 173)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(374, 77)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Reload"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cmdEdit)
        Me.GroupBox2.Controls.Add(Me.cmdBrowseExcel)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.tbControlFile)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.cmdGenExcel)
        Me.GroupBox2.Controls.Add(Me.tbDir)
        Me.GroupBox2.Controls.Add(Me.cmdBrowse)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(374, 155)
        Me.GroupBox2.TabIndex = 10
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Setup"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 26)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Excel Control File"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(292, 265)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(87, 23)
        Me.cmdCancel.TabIndex = 11
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdEdit
        '
        Me.cmdEdit.Location = New System.Drawing.Point(323, 45)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(44, 23)
        Me.cmdEdit.TabIndex = 11
        Me.cmdEdit.Text = "Edit"
        Me.ToolTip1.SetToolTip(Me.cmdEdit, "Open the control file")
        Me.cmdEdit.UseVisualStyleBackColor = True
        '
        'cbExistingOnly
        '
        Me.cbExistingOnly.AutoSize = True
        Me.cbExistingOnly.Location = New System.Drawing.Point(10, 45)
        Me.cbExistingOnly.Name = "cbExistingOnly"
        Me.cbExistingOnly.Size = New System.Drawing.Size(126, 17)
        Me.cbExistingOnly.TabIndex = 10
        Me.cbExistingOnly.Text = "Existing Families Only"
        Me.ToolTip1.SetToolTip(Me.cbExistingOnly, resources.GetString("cbExistingOnly.ToolTip"))
        Me.cbExistingOnly.UseVisualStyleBackColor = True
        '
        'reloadFamiliesForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(398, 296)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "BATCH RELOAD FAMILIES")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "reloadFamiliesForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Batch Reload Families"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cbOverwrite As System.Windows.Forms.CheckBox
    Friend WithEvents tbDir As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdGenExcel As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cmdReloadExcel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdBrowseExcel As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbControlFile As System.Windows.Forms.TextBox
    Friend WithEvents cmdReloadLib As System.Windows.Forms.Button
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents cbExistingOnly As System.Windows.Forms.CheckBox
End Class
