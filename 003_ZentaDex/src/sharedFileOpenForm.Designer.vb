<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sharedFileOpenForm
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
        Me.tbRvtPath = New System.Windows.Forms.TextBox()
        Me.cmdBrowseRvt = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOpen = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.comboWorksetSet = New System.Windows.Forms.ComboBox()
        Me.cmdGenerate = New System.Windows.Forms.Button()
        Me.cmdBrowseControl = New System.Windows.Forms.Button()
        Me.tbControlFile = New System.Windows.Forms.TextBox()
        Me.cmdEditCntrl = New System.Windows.Forms.Button()
        Me.cbDetach = New System.Windows.Forms.CheckBox()
        Me.cbLocal = New System.Windows.Forms.CheckBox()
        Me.cmdBrowseLocal = New System.Windows.Forms.Button()
        Me.tbLocalFolder = New System.Windows.Forms.TextBox()
        Me.cmdCurrentGenerate = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(79, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Project to open"
        '
        'tbRvtPath
        '
        Me.tbRvtPath.Location = New System.Drawing.Point(19, 41)
        Me.tbRvtPath.Name = "tbRvtPath"
        Me.tbRvtPath.Size = New System.Drawing.Size(325, 20)
        Me.tbRvtPath.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.tbRvtPath, "The project to be opened")
        '
        'cmdBrowseRvt
        '
        Me.cmdBrowseRvt.Location = New System.Drawing.Point(350, 39)
        Me.cmdBrowseRvt.Name = "cmdBrowseRvt"
        Me.cmdBrowseRvt.Size = New System.Drawing.Size(27, 23)
        Me.cmdBrowseRvt.TabIndex = 2
        Me.cmdBrowseRvt.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmdBrowseRvt, "Browse for the project to open")
        Me.cmdBrowseRvt.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(264, 263)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 23)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOpen
        '
        Me.cmdOpen.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOpen.Location = New System.Drawing.Point(350, 263)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Size = New System.Drawing.Size(77, 23)
        Me.cmdOpen.TabIndex = 5
        Me.cmdOpen.Text = "Open"
        Me.ToolTip1.SetToolTip(Me.cmdOpen, "Open the specified RVT file and workset ""Set""")
        Me.cmdOpen.UseVisualStyleBackColor = True
        '
        'comboWorksetSet
        '
        Me.comboWorksetSet.FormattingEnabled = True
        Me.comboWorksetSet.Location = New System.Drawing.Point(19, 145)
        Me.comboWorksetSet.Name = "comboWorksetSet"
        Me.comboWorksetSet.Size = New System.Drawing.Size(205, 21)
        Me.comboWorksetSet.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.comboWorksetSet, "The workset ""Set"" to open")
        '
        'cmdGenerate
        '
        Me.cmdGenerate.Location = New System.Drawing.Point(383, 39)
        Me.cmdGenerate.Name = "cmdGenerate"
        Me.cmdGenerate.Size = New System.Drawing.Size(44, 23)
        Me.cmdGenerate.TabIndex = 8
        Me.cmdGenerate.Text = "Cntrl"
        Me.ToolTip1.SetToolTip(Me.cmdGenerate, "Create/Update a control file for the selected RVT file.")
        Me.cmdGenerate.UseVisualStyleBackColor = True
        '
        'cmdBrowseControl
        '
        Me.cmdBrowseControl.Location = New System.Drawing.Point(350, 87)
        Me.cmdBrowseControl.Name = "cmdBrowseControl"
        Me.cmdBrowseControl.Size = New System.Drawing.Size(27, 23)
        Me.cmdBrowseControl.TabIndex = 11
        Me.cmdBrowseControl.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmdBrowseControl, "Browse for an existing control file")
        Me.cmdBrowseControl.UseVisualStyleBackColor = True
        '
        'tbControlFile
        '
        Me.tbControlFile.Location = New System.Drawing.Point(19, 89)
        Me.tbControlFile.Name = "tbControlFile"
        Me.tbControlFile.Size = New System.Drawing.Size(325, 20)
        Me.tbControlFile.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.tbControlFile, "Browse for the existing Workset control file")
        '
        'cmdEditCntrl
        '
        Me.cmdEditCntrl.Location = New System.Drawing.Point(383, 86)
        Me.cmdEditCntrl.Name = "cmdEditCntrl"
        Me.cmdEditCntrl.Size = New System.Drawing.Size(44, 23)
        Me.cmdEditCntrl.TabIndex = 12
        Me.cmdEditCntrl.Text = "Edit"
        Me.ToolTip1.SetToolTip(Me.cmdEditCntrl, "Edit an existing control file")
        Me.cmdEditCntrl.UseVisualStyleBackColor = True
        '
        'cbDetach
        '
        Me.cbDetach.AutoSize = True
        Me.cbDetach.Location = New System.Drawing.Point(366, 184)
        Me.cbDetach.Name = "cbDetach"
        Me.cbDetach.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cbDetach.Size = New System.Drawing.Size(61, 17)
        Me.cbDetach.TabIndex = 13
        Me.cbDetach.Text = "Detach"
        Me.ToolTip1.SetToolTip(Me.cbDetach, "Detach the file from central")
        Me.cbDetach.UseVisualStyleBackColor = True
        '
        'cbLocal
        '
        Me.cbLocal.AutoSize = True
        Me.cbLocal.Location = New System.Drawing.Point(19, 184)
        Me.cbLocal.Name = "cbLocal"
        Me.cbLocal.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbLocal.Size = New System.Drawing.Size(86, 17)
        Me.cbLocal.TabIndex = 14
        Me.cbLocal.Text = "Create Local"
        Me.ToolTip1.SetToolTip(Me.cbLocal, "If the file is a central file, create a local copy in" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "the c:\temp folder.")
        Me.cbLocal.UseVisualStyleBackColor = True
        '
        'cmdBrowseLocal
        '
        Me.cmdBrowseLocal.Location = New System.Drawing.Point(350, 224)
        Me.cmdBrowseLocal.Name = "cmdBrowseLocal"
        Me.cmdBrowseLocal.Size = New System.Drawing.Size(27, 23)
        Me.cmdBrowseLocal.TabIndex = 17
        Me.cmdBrowseLocal.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmdBrowseLocal, "Browse for an existing control file")
        Me.cmdBrowseLocal.UseVisualStyleBackColor = True
        '
        'tbLocalFolder
        '
        Me.tbLocalFolder.Location = New System.Drawing.Point(19, 226)
        Me.tbLocalFolder.Name = "tbLocalFolder"
        Me.tbLocalFolder.Size = New System.Drawing.Size(325, 20)
        Me.tbLocalFolder.TabIndex = 16
        Me.ToolTip1.SetToolTip(Me.tbLocalFolder, "Browse for the existing Workset control file")
        '
        'cmdCurrentGenerate
        '
        Me.cmdCurrentGenerate.Location = New System.Drawing.Point(350, 12)
        Me.cmdCurrentGenerate.Name = "cmdCurrentGenerate"
        Me.cmdCurrentGenerate.Size = New System.Drawing.Size(77, 23)
        Me.cmdCurrentGenerate.TabIndex = 18
        Me.cmdCurrentGenerate.Text = "Create"
        Me.ToolTip1.SetToolTip(Me.cmdCurrentGenerate, "Create a control file for the currently open project.")
        Me.cmdCurrentGenerate.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 120)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(79, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Workset Group"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 70)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(59, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Control File"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(16, 207)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(81, 13)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Local file Folder"
        '
        'sharedFileOpenForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(437, 294)
        Me.Controls.Add(Me.cmdCurrentGenerate)
        Me.Controls.Add(Me.cmdBrowseLocal)
        Me.Controls.Add(Me.tbLocalFolder)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cbLocal)
        Me.Controls.Add(Me.cbDetach)
        Me.Controls.Add(Me.cmdEditCntrl)
        Me.Controls.Add(Me.cmdBrowseControl)
        Me.Controls.Add(Me.tbControlFile)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmdGenerate)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.comboWorksetSet)
        Me.Controls.Add(Me.cmdOpen)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdBrowseRvt)
        Me.Controls.Add(Me.tbRvtPath)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "WORKSET FILE OPEN")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "sharedFileOpenForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Workset File Opener"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbRvtPath As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowseRvt As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOpen As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents comboWorksetSet As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdGenerate As System.Windows.Forms.Button
    Friend WithEvents cmdBrowseControl As System.Windows.Forms.Button
    Friend WithEvents tbControlFile As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmdEditCntrl As System.Windows.Forms.Button
    Friend WithEvents cbDetach As System.Windows.Forms.CheckBox
    Friend WithEvents cbLocal As System.Windows.Forms.CheckBox
    Friend WithEvents cmdBrowseLocal As System.Windows.Forms.Button
    Friend WithEvents tbLocalFolder As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmdCurrentGenerate As System.Windows.Forms.Button
End Class
