<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class extraFamsForm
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
        Me.cmdExportFams = New System.Windows.Forms.Button()
        Me.cmdCreateType = New System.Windows.Forms.Button()
        Me.cmdEditExcel = New System.Windows.Forms.Button()
        Me.cmdAddPar = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbDir = New System.Windows.Forms.TextBox()
        Me.cmdDumpAType = New System.Windows.Forms.Button()
        Me.cmdUnGhost = New System.Windows.Forms.Button()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.cmdFindPaths = New System.Windows.Forms.Button()
        Me.cmdUnghostRoom = New System.Windows.Forms.Button()
        Me.cmdAssignType = New System.Windows.Forms.Button()
        Me.cmdAssignRoom = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.comboGhostPar = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdExportFams
        '
        Me.cmdExportFams.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdExportFams.Location = New System.Drawing.Point(20, 145)
        Me.cmdExportFams.Name = "cmdExportFams"
        Me.cmdExportFams.Size = New System.Drawing.Size(182, 23)
        Me.cmdExportFams.TabIndex = 17
        Me.cmdExportFams.Text = "Export Families to Ghost File"
        Me.ToolTip1.SetToolTip(Me.cmdExportFams, "Export Families in project to Excel")
        Me.cmdExportFams.UseVisualStyleBackColor = True
        '
        'cmdCreateType
        '
        Me.cmdCreateType.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdCreateType.Location = New System.Drawing.Point(20, 174)
        Me.cmdCreateType.Name = "cmdCreateType"
        Me.cmdCreateType.Size = New System.Drawing.Size(182, 23)
        Me.cmdCreateType.TabIndex = 16
        Me.cmdCreateType.Text = "Export Type to Ghost File"
        Me.ToolTip1.SetToolTip(Me.cmdCreateType, "Export selected families to a type in Excel file")
        Me.cmdCreateType.UseVisualStyleBackColor = True
        '
        'cmdEditExcel
        '
        Me.cmdEditExcel.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdEditExcel.Location = New System.Drawing.Point(20, 19)
        Me.cmdEditExcel.Name = "cmdEditExcel"
        Me.cmdEditExcel.Size = New System.Drawing.Size(182, 23)
        Me.cmdEditExcel.TabIndex = 10
        Me.cmdEditExcel.Text = "Edit Ghost Families File"
        Me.cmdEditExcel.UseVisualStyleBackColor = True
        '
        'cmdAddPar
        '
        Me.cmdAddPar.Location = New System.Drawing.Point(39, 14)
        Me.cmdAddPar.Name = "cmdAddPar"
        Me.cmdAddPar.Size = New System.Drawing.Size(181, 23)
        Me.cmdAddPar.TabIndex = 9
        Me.cmdAddPar.Text = "Enable Ghost Families Parameter"
        Me.ToolTip1.SetToolTip(Me.cmdAddPar, "Add the ""ExtraFamilies_ZentaDex parameter to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "your project and ""Rooms"" cat" &
        "egory." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Alternatively select an existing parameter from" &
        Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "the list below.")
        Me.cmdAddPar.UseVisualStyleBackColor = True
        '
        'tbDir
        '
        Me.tbDir.Location = New System.Drawing.Point(20, 77)
        Me.tbDir.Name = "tbDir"
        Me.tbDir.Size = New System.Drawing.Size(154, 20)
        Me.tbDir.TabIndex = 18
        Me.ToolTip1.SetToolTip(Me.tbDir, "Root folder for family library")
        '
        'cmdDumpAType
        '
        Me.cmdDumpAType.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdDumpAType.Location = New System.Drawing.Point(276, 114)
        Me.cmdDumpAType.Name = "cmdDumpAType"
        Me.cmdDumpAType.Size = New System.Drawing.Size(182, 23)
        Me.cmdDumpAType.TabIndex = 20
        Me.cmdDumpAType.Text = "Insert Ghost Type Families"
        Me.ToolTip1.SetToolTip(Me.cmdDumpAType, "Select a Ghost Type and a location to insert families")
        Me.cmdDumpAType.UseVisualStyleBackColor = True
        '
        'cmdUnGhost
        '
        Me.cmdUnGhost.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdUnGhost.Location = New System.Drawing.Point(276, 215)
        Me.cmdUnGhost.Name = "cmdUnGhost"
        Me.cmdUnGhost.Size = New System.Drawing.Size(182, 23)
        Me.cmdUnGhost.TabIndex = 21
        Me.cmdUnGhost.Text = "UnGhost All Ghost Familes"
        Me.ToolTip1.SetToolTip(Me.cmdUnGhost, "Pick up on ghost definitions for rooms and " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "insert familes into rooms.")
        Me.cmdUnGhost.UseVisualStyleBackColor = True
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Location = New System.Drawing.Point(169, 77)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(35, 23)
        Me.cmdBrowse.TabIndex = 22
        Me.cmdBrowse.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmdBrowse, "Select root folder for library")
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'cmdFindPaths
        '
        Me.cmdFindPaths.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdFindPaths.Location = New System.Drawing.Point(20, 106)
        Me.cmdFindPaths.Name = "cmdFindPaths"
        Me.cmdFindPaths.Size = New System.Drawing.Size(182, 23)
        Me.cmdFindPaths.TabIndex = 23
        Me.cmdFindPaths.Text = "Resolve Ghost Family Paths"
        Me.ToolTip1.SetToolTip(Me.cmdFindPaths, "Resolve paths of families in Excel file")
        Me.cmdFindPaths.UseVisualStyleBackColor = True
        '
        'cmdUnghostRoom
        '
        Me.cmdUnghostRoom.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdUnghostRoom.Location = New System.Drawing.Point(276, 186)
        Me.cmdUnghostRoom.Name = "cmdUnghostRoom"
        Me.cmdUnghostRoom.Size = New System.Drawing.Size(182, 23)
        Me.cmdUnghostRoom.TabIndex = 24
        Me.cmdUnghostRoom.Text = "Pick and UnGhost"
        Me.ToolTip1.SetToolTip(Me.cmdUnghostRoom, "Pick a room and place ghost families into room.")
        Me.cmdUnghostRoom.UseVisualStyleBackColor = True
        '
        'cmdAssignType
        '
        Me.cmdAssignType.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdAssignType.Location = New System.Drawing.Point(276, 14)
        Me.cmdAssignType.Name = "cmdAssignType"
        Me.cmdAssignType.Size = New System.Drawing.Size(182, 23)
        Me.cmdAssignType.TabIndex = 26
        Me.cmdAssignType.Text = "Assign Ghost Type to Room"
        Me.ToolTip1.SetToolTip(Me.cmdAssignType, "Pick a ghost TYPE to assign to rooms")
        Me.cmdAssignType.UseVisualStyleBackColor = True
        '
        'cmdAssignRoom
        '
        Me.cmdAssignRoom.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdAssignRoom.Location = New System.Drawing.Point(276, 43)
        Me.cmdAssignRoom.Name = "cmdAssignRoom"
        Me.cmdAssignRoom.Size = New System.Drawing.Size(182, 23)
        Me.cmdAssignRoom.TabIndex = 27
        Me.cmdAssignRoom.Text = "Ghost Room to Other Rooms"
        Me.ToolTip1.SetToolTip(Me.cmdAssignRoom, "Pick a room to be ghosted to other rooms")
        Me.cmdAssignRoom.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(276, 269)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(182, 23)
        Me.cmdCancel.TabIndex = 28
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 58)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(102, 13)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "Family Library Folder"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdEditExcel)
        Me.GroupBox1.Controls.Add(Me.cmdCreateType)
        Me.GroupBox1.Controls.Add(Me.cmdFindPaths)
        Me.GroupBox1.Controls.Add(Me.cmdExportFams)
        Me.GroupBox1.Controls.Add(Me.cmdBrowse)
        Me.GroupBox1.Controls.Add(Me.tbDir)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(22, 95)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(226, 217)
        Me.GroupBox1.TabIndex = 25
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Ghost File Maintenance"
        '
        'comboGhostPar
        '
        Me.comboGhostPar.FormattingEnabled = True
        Me.comboGhostPar.Location = New System.Drawing.Point(39, 66)
        Me.comboGhostPar.Name = "comboGhostPar"
        Me.comboGhostPar.Size = New System.Drawing.Size(181, 21)
        Me.comboGhostPar.TabIndex = 29
        Me.ToolTip1.SetToolTip(Me.comboGhostPar, "Existing Room Parameter to be used for" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Extra / Ghost Families. This woul" &
        "d typically" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "be a parameter related to ""Room Type"".")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(45, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 13)
        Me.Label2.TabIndex = 30
        Me.Label2.Text = "Existing Room Type Parameter"
        '
        'extraFamsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(484, 328)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.comboGhostPar)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdAssignRoom)
        Me.Controls.Add(Me.cmdAssignType)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdUnghostRoom)
        Me.Controls.Add(Me.cmdUnGhost)
        Me.Controls.Add(Me.cmdDumpAType)
        Me.Controls.Add(Me.cmdAddPar)
        Me.HelpProvider1.SetHelpKeyword(Me, "GHOST FAMILIES")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "extraFamsForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Ghost Families"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdExportFams As System.Windows.Forms.Button
    Friend WithEvents cmdCreateType As System.Windows.Forms.Button
    Friend WithEvents cmdEditExcel As System.Windows.Forms.Button
    Friend WithEvents cmdAddPar As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents tbDir As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdDumpAType As System.Windows.Forms.Button
    Friend WithEvents cmdUnGhost As System.Windows.Forms.Button
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents cmdFindPaths As System.Windows.Forms.Button
    Friend WithEvents cmdUnghostRoom As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdAssignType As System.Windows.Forms.Button
    Friend WithEvents cmdAssignRoom As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents comboGhostPar As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
