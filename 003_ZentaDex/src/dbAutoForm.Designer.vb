<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dbAutoForm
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
        Me.comboExport = New System.Windows.Forms.ComboBox()
        Me.comboImport = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tbExportDB = New System.Windows.Forms.TextBox()
        Me.tbImportDB = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tbExportPreview = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.tbImportPreview = New System.Windows.Forms.TextBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdExport = New System.Windows.Forms.Button()
        Me.cmdImport = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.SuspendLayout()
        '
        'comboExport
        '
        Me.comboExport.FormattingEnabled = True
        Me.comboExport.Items.AddRange(New Object() {"MS Access 2000 - 2003", "MS Access 2007", "ODBC"})
        Me.comboExport.Location = New System.Drawing.Point(16, 108)
        Me.comboExport.Name = "comboExport"
        Me.comboExport.Size = New System.Drawing.Size(121, 21)
        Me.comboExport.TabIndex = 0
        Me.comboExport.Text = "ODBC"
        Me.ToolTip1.SetToolTip(Me.comboExport, "DBLink Tab containing database")
        '
        'comboImport
        '
        Me.comboImport.FormattingEnabled = True
        Me.comboImport.Items.AddRange(New Object() {"MS Access 2000 - 2003", "MS Access 2007", "ODBC"})
        Me.comboImport.Location = New System.Drawing.Point(16, 198)
        Me.comboImport.Name = "comboImport"
        Me.comboImport.Size = New System.Drawing.Size(121, 21)
        Me.comboImport.TabIndex = 1
        Me.comboImport.Text = "ODBC"
        Me.ToolTip1.SetToolTip(Me.comboImport, "DBLink Tab containing database")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 89)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(108, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Export Database Tab"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 179)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(107, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Import Database Tab"
        '
        'tbExportDB
        '
        Me.tbExportDB.Location = New System.Drawing.Point(186, 108)
        Me.tbExportDB.Name = "tbExportDB"
        Me.tbExportDB.Size = New System.Drawing.Size(199, 20)
        Me.tbExportDB.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.tbExportDB, "the exact database string")
        '
        'tbImportDB
        '
        Me.tbImportDB.Location = New System.Drawing.Point(186, 198)
        Me.tbImportDB.Name = "tbImportDB"
        Me.tbImportDB.Size = New System.Drawing.Size(199, 20)
        Me.tbImportDB.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.tbImportDB, "The exact database string")
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(183, 89)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Database"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(183, 179)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Database"
        '
        'tbExportPreview
        '
        Me.tbExportPreview.Location = New System.Drawing.Point(16, 151)
        Me.tbExportPreview.Name = "tbExportPreview"
        Me.tbExportPreview.Size = New System.Drawing.Size(369, 20)
        Me.tbExportPreview.TabIndex = 8
        Me.ToolTip1.SetToolTip(Me.tbExportPreview, "The value to be stored in the project parameter")
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 134)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(45, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Preview"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(16, 231)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(45, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Preview"
        '
        'tbImportPreview
        '
        Me.tbImportPreview.Location = New System.Drawing.Point(19, 248)
        Me.tbImportPreview.Name = "tbImportPreview"
        Me.tbImportPreview.Size = New System.Drawing.Size(369, 20)
        Me.tbImportPreview.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.tbImportPreview, "The value to be stored in the project parameter")
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(313, 287)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 12
        Me.cmdOK.Text = "Save"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Save the Export/Import parameters")
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(222, 287)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 13
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdExport
        '
        Me.cmdExport.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdExport.Location = New System.Drawing.Point(19, 21)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.Size = New System.Drawing.Size(107, 39)
        Me.cmdExport.TabIndex = 14
        Me.cmdExport.Text = "Export"
        Me.ToolTip1.SetToolTip(Me.cmdExport, "Export to the defined database")
        Me.cmdExport.UseVisualStyleBackColor = True
        '
        'cmdImport
        '
        Me.cmdImport.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdImport.Location = New System.Drawing.Point(278, 21)
        Me.cmdImport.Name = "cmdImport"
        Me.cmdImport.Size = New System.Drawing.Size(107, 39)
        Me.cmdImport.TabIndex = 15
        Me.cmdImport.Text = "Import"
        Me.ToolTip1.SetToolTip(Me.cmdImport, "Import from the defined database")
        Me.cmdImport.UseVisualStyleBackColor = True
        '
        'dbAutoForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(411, 326)
        Me.Controls.Add(Me.cmdImport)
        Me.Controls.Add(Me.cmdExport)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.tbImportPreview)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.tbExportPreview)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.tbImportDB)
        Me.Controls.Add(Me.tbExportDB)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.comboImport)
        Me.Controls.Add(Me.comboExport)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpProvider1.SetHelpKeyword(Me, "DBLINK AUTO")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dbAutoForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "DBLink Automation"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents comboExport As System.Windows.Forms.ComboBox
    Friend WithEvents comboImport As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbExportDB As System.Windows.Forms.TextBox
    Friend WithEvents tbImportDB As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbExportPreview As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents tbImportPreview As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdExport As System.Windows.Forms.Button
    Friend WithEvents cmdImport As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
End Class
