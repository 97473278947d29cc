<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class visibilityForm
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
        Me.nsVisGrp = New System.Windows.Forms.NumericUpDown()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdExport = New System.Windows.Forms.Button()
        Me.cmdImport = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdOpenExcel = New System.Windows.Forms.Button()
        Me.cmdSetVis = New System.Windows.Forms.Button()
        Me.cbIsolate = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.tvAll = New System.Windows.Forms.TreeView()
        Me.tvSelected = New System.Windows.Forms.TreeView()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tbSetName = New System.Windows.Forms.TextBox()
        CType(Me.nsVisGrp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'nsVisGrp
        '
        Me.nsVisGrp.Location = New System.Drawing.Point(45, 31)
        Me.nsVisGrp.Maximum = New Decimal(New Integer() {9, 0, 0, 0})
        Me.nsVisGrp.Name = "nsVisGrp"
        Me.nsVisGrp.Size = New System.Drawing.Size(49, 20)
        Me.nsVisGrp.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.nsVisGrp, "Visibility group")
        Me.nsVisGrp.Value = New Decimal(New Integer() {9, 0, 0, 0})
        '
        'cmdExport
        '
        Me.cmdExport.Location = New System.Drawing.Point(16, 467)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.Size = New System.Drawing.Size(75, 23)
        Me.cmdExport.TabIndex = 7
        Me.cmdExport.Text = "Export"
        Me.ToolTip1.SetToolTip(Me.cmdExport, "Export sets to excel file")
        Me.cmdExport.UseVisualStyleBackColor = True
        '
        'cmdImport
        '
        Me.cmdImport.Location = New System.Drawing.Point(97, 467)
        Me.cmdImport.Name = "cmdImport"
        Me.cmdImport.Size = New System.Drawing.Size(75, 23)
        Me.cmdImport.TabIndex = 9
        Me.cmdImport.Text = "Import"
        Me.ToolTip1.SetToolTip(Me.cmdImport, "Import settings from excel file")
        Me.cmdImport.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(320, 496)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 10
        Me.cmdOK.Text = "Save"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Apply values")
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdOpenExcel
        '
        Me.cmdOpenExcel.Location = New System.Drawing.Point(16, 496)
        Me.cmdOpenExcel.Name = "cmdOpenExcel"
        Me.cmdOpenExcel.Size = New System.Drawing.Size(75, 23)
        Me.cmdOpenExcel.TabIndex = 8
        Me.cmdOpenExcel.Text = "open Export file"
        Me.ToolTip1.SetToolTip(Me.cmdOpenExcel, "Open the export file ")
        Me.cmdOpenExcel.UseVisualStyleBackColor = True
        '
        'cmdSetVis
        '
        Me.cmdSetVis.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdSetVis.Location = New System.Drawing.Point(219, 467)
        Me.cmdSetVis.Name = "cmdSetVis"
        Me.cmdSetVis.Size = New System.Drawing.Size(176, 23)
        Me.cmdSetVis.TabIndex = 15
        Me.cmdSetVis.Text = "Apply to Current View"
        Me.ToolTip1.SetToolTip(Me.cmdSetVis, "Apply values")
        Me.cmdSetVis.UseVisualStyleBackColor = True
        '
        'cbIsolate
        '
        Me.cbIsolate.AutoSize = True
        Me.cbIsolate.Location = New System.Drawing.Point(338, 66)
        Me.cbIsolate.Name = "cbIsolate"
        Me.cbIsolate.Size = New System.Drawing.Size(57, 17)
        Me.cbIsolate.TabIndex = 17
        Me.cbIsolate.Text = "Isolate"
        Me.ToolTip1.SetToolTip(Me.cbIsolate, "Isolate the selected categories rather" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "than toggle them off and o" & _
        "n.")
        Me.cbIsolate.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 13)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Accelerator Set"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 68)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(103, 13)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Available Categories"
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        Me.HelpProvider1.Tag = "VIS"
        '
        'tvAll
        '
        Me.tvAll.CheckBoxes = True
        Me.tvAll.Location = New System.Drawing.Point(16, 95)
        Me.tvAll.Name = "tvAll"
        Me.tvAll.Size = New System.Drawing.Size(178, 362)
        Me.tvAll.TabIndex = 13
        '
        'tvSelected
        '
        Me.tvSelected.CheckBoxes = True
        Me.tvSelected.Location = New System.Drawing.Point(217, 95)
        Me.tvSelected.Name = "tvSelected"
        Me.tvSelected.Size = New System.Drawing.Size(178, 362)
        Me.tvSelected.TabIndex = 14
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(219, 496)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 16
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(216, 68)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(90, 13)
        Me.Label3.TabIndex = 18
        Me.Label3.Text = "Active Categories"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(126, 9)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(54, 13)
        Me.Label4.TabIndex = 19
        Me.Label4.Text = "Set Name"
        '
        'tbSetName
        '
        Me.tbSetName.Location = New System.Drawing.Point(129, 31)
        Me.tbSetName.Name = "tbSetName"
        Me.tbSetName.Size = New System.Drawing.Size(266, 20)
        Me.tbSetName.TabIndex = 20
        '
        'visibilityForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(412, 529)
        Me.Controls.Add(Me.tbSetName)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cbIsolate)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSetVis)
        Me.Controls.Add(Me.tvSelected)
        Me.Controls.Add(Me.tvAll)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdImport)
        Me.Controls.Add(Me.cmdOpenExcel)
        Me.Controls.Add(Me.cmdExport)
        Me.Controls.Add(Me.nsVisGrp)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "SETUP VISIBILITY")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.HelpProvider1.SetHelpString(Me, "")
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "visibilityForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "VisibilityForm"
        CType(Me.nsVisGrp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents nsVisGrp As System.Windows.Forms.NumericUpDown
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdExport As System.Windows.Forms.Button
    Friend WithEvents cmdOpenExcel As System.Windows.Forms.Button
    Friend WithEvents cmdImport As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents tvAll As System.Windows.Forms.TreeView
    Friend WithEvents tvSelected As System.Windows.Forms.TreeView
    Friend WithEvents cmdSetVis As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cbIsolate As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbSetName As System.Windows.Forms.TextBox
End Class
