<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class registryExpImpForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(registryExpImpForm))
        Me.cmdExport = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdImport = New System.Windows.Forms.Button()
        Me.cbRunOnce = New System.Windows.Forms.CheckBox()
        Me.cbForce = New System.Windows.Forms.CheckBox()
        Me.cbUpdate = New System.Windows.Forms.CheckBox()
        Me.cmdBrowseLic = New System.Windows.Forms.Button()
        Me.cmdOpenData = New System.Windows.Forms.Button()
        Me.cmdSimulate = New System.Windows.Forms.Button()
        Me.cmdCopyDataFiles = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.cbGlobal = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'cmdExport
        '
        Me.cmdExport.Location = New System.Drawing.Point(20, 43)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.Size = New System.Drawing.Size(147, 23)
        Me.cmdExport.TabIndex = 0
        Me.cmdExport.Text = "Export Registry"
        Me.ToolTip1.SetToolTip(Me.cmdExport, "Export ZentaDex registry to a file")
        Me.cmdExport.UseVisualStyleBackColor = True
        '
        'cmdImport
        '
        Me.cmdImport.Location = New System.Drawing.Point(20, 144)
        Me.cmdImport.Name = "cmdImport"
        Me.cmdImport.Size = New System.Drawing.Size(147, 23)
        Me.cmdImport.TabIndex = 1
        Me.cmdImport.Text = "Import Registry"
        Me.ToolTip1.SetToolTip(Me.cmdImport, "Import ZentaDex registry settings")
        Me.cmdImport.UseVisualStyleBackColor = True
        '
        'cbRunOnce
        '
        Me.cbRunOnce.AutoSize = True
        Me.cbRunOnce.Location = New System.Drawing.Point(47, 75)
        Me.cbRunOnce.Name = "cbRunOnce"
        Me.cbRunOnce.Size = New System.Drawing.Size(88, 17)
        Me.cbRunOnce.TabIndex = 2
        Me.cbRunOnce.Text = "To RunOnce"
        Me.ToolTip1.SetToolTip(Me.cbRunOnce, "Export Registry Settings to the network" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "RunOnce" & _
                " folder. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "These registry settingswill be applied the" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & " first time" & _
                " a user runs Revit with ZentaDex" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & " installed." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.cbRunOnce.UseVisualStyleBackColor = True
        '
        'cbForce
        '
        Me.cbForce.AutoSize = True
        Me.cbForce.Location = New System.Drawing.Point(47, 98)
        Me.cbForce.Name = "cbForce"
        Me.cbForce.Size = New System.Drawing.Size(116, 17)
        Me.cbForce.TabIndex = 3
        Me.cbForce.Text = "To Forced Settings"
        Me.ToolTip1.SetToolTip(Me.cbForce, "Export Registry Settings to the network" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ForcedSettings" & _
                " folder. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "These registry settings will be applied wheneve " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "a user" & _
                " runs Revit with ZentaDex installed." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.cbForce.UseVisualStyleBackColor = True
        '
        'cbUpdate
        '
        Me.cbUpdate.AutoSize = True
        Me.cbUpdate.Location = New System.Drawing.Point(47, 121)
        Me.cbUpdate.Name = "cbUpdate"
        Me.cbUpdate.Size = New System.Drawing.Size(118, 17)
        Me.cbUpdate.TabIndex = 4
        Me.cbUpdate.Text = "To Update Settings"
        Me.ToolTip1.SetToolTip(Me.cbUpdate, "Export Registry Settings to the network" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Update" & _
                " folder. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "These registry settings will be applied once when " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "a user" & _
                " runs Revit with ZentaDex installed." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.cbUpdate.UseVisualStyleBackColor = True
        '
        'cmdBrowseLic
        '
        Me.cmdBrowseLic.Location = New System.Drawing.Point(20, 224)
        Me.cmdBrowseLic.Name = "cmdBrowseLic"
        Me.cmdBrowseLic.Size = New System.Drawing.Size(145, 23)
        Me.cmdBrowseLic.TabIndex = 6
        Me.cmdBrowseLic.Text = "Open License Folder"
        Me.ToolTip1.SetToolTip(Me.cmdBrowseLic, "Open the network license folder with Explorer")
        Me.cmdBrowseLic.UseVisualStyleBackColor = True
        '
        'cmdOpenData
        '
        Me.cmdOpenData.Location = New System.Drawing.Point(20, 253)
        Me.cmdOpenData.Name = "cmdOpenData"
        Me.cmdOpenData.Size = New System.Drawing.Size(145, 23)
        Me.cmdOpenData.TabIndex = 7
        Me.cmdOpenData.Text = "Open Data Folder"
        Me.ToolTip1.SetToolTip(Me.cmdOpenData, "Open the ZentaDex data folder")
        Me.cmdOpenData.UseVisualStyleBackColor = True
        '
        'cmdSimulate
        '
        Me.cmdSimulate.Location = New System.Drawing.Point(20, 296)
        Me.cmdSimulate.Name = "cmdSimulate"
        Me.cmdSimulate.Size = New System.Drawing.Size(147, 23)
        Me.cmdSimulate.TabIndex = 8
        Me.cmdSimulate.Text = "Simulate Logon"
        Me.ToolTip1.SetToolTip(Me.cmdSimulate, "Simulate the logon process")
        Me.cmdSimulate.UseVisualStyleBackColor = True
        '
        'cmdCopyDataFiles
        '
        Me.cmdCopyDataFiles.Location = New System.Drawing.Point(20, 195)
        Me.cmdCopyDataFiles.Name = "cmdCopyDataFiles"
        Me.cmdCopyDataFiles.Size = New System.Drawing.Size(147, 23)
        Me.cmdCopyDataFiles.TabIndex = 5
        Me.cmdCopyDataFiles.Text = "Copy Data Files"
        Me.ToolTip1.SetToolTip(Me.cmdCopyDataFiles, "Create and Open folders to allow you " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "copy " & _
                "Data folder files into logon" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "control folders.")
        Me.cmdCopyDataFiles.UseVisualStyleBackColor = True
        '
        'cbGlobal
        '
        Me.cbGlobal.AutoSize = True
        Me.cbGlobal.Location = New System.Drawing.Point(22, 15)
        Me.cbGlobal.Name = "cbGlobal"
        Me.cbGlobal.Size = New System.Drawing.Size(124, 17)
        Me.cbGlobal.TabIndex = 9
        Me.cbGlobal.Text = "Use GLOBAL folders"
        Me.ToolTip1.SetToolTip(Me.cbGlobal, resources.GetString("cbGlobal.ToolTip"))
        Me.cbGlobal.UseVisualStyleBackColor = True
        '
        'registryExpImpForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(186, 336)
        Me.Controls.Add(Me.cbGlobal)
        Me.Controls.Add(Me.cmdSimulate)
        Me.Controls.Add(Me.cmdOpenData)
        Me.Controls.Add(Me.cmdBrowseLic)
        Me.Controls.Add(Me.cmdCopyDataFiles)
        Me.Controls.Add(Me.cbUpdate)
        Me.Controls.Add(Me.cbForce)
        Me.Controls.Add(Me.cbRunOnce)
        Me.Controls.Add(Me.cmdImport)
        Me.Controls.Add(Me.cmdExport)
        Me.HelpProvider1.SetHelpKeyword(Me, "MANAGE SETUP")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "registryExpImpForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Registry"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdExport As Button
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents cmdImport As Button
    Friend WithEvents cbRunOnce As CheckBox
    Friend WithEvents cbForce As CheckBox
    Friend WithEvents cbUpdate As CheckBox
    Friend WithEvents cmdCopyDataFiles As Button
    Friend WithEvents cmdBrowseLic As Button
    Friend WithEvents cmdOpenData As Button
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents cmdSimulate As Button
    Friend WithEvents cbGlobal As CheckBox
End Class
