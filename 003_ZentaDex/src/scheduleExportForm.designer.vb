<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class scheduleExportForm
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
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbProject = New System.Windows.Forms.TextBox()
        Me.cmdReset = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdExport = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cbMultiSheet = New System.Windows.Forms.CheckBox()
        Me.cbXlsx = New System.Windows.Forms.CheckBox()
        Me.cbCSV = New System.Windows.Forms.CheckBox()
        Me.cbTxt = New System.Windows.Forms.CheckBox()
        Me.cbTitle = New System.Windows.Forms.CheckBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.cbOverWrite = New System.Windows.Forms.CheckBox()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        Me.dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ID, Me.colName})
        Me.dgv.Location = New System.Drawing.Point(26, 196)
        Me.dgv.Name = "dgv"
        Me.dgv.RowHeadersVisible = False
        Me.dgv.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv.ShowCellErrors = False
        Me.dgv.ShowEditingIcon = False
        Me.dgv.ShowRowErrors = False
        Me.dgv.Size = New System.Drawing.Size(338, 252)
        Me.dgv.TabIndex = 0
        '
        'ID
        '
        Me.ID.HeaderText = "ID"
        Me.ID.Name = "ID"
        Me.ID.Visible = False
        '
        'colName
        '
        Me.colName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colName.HeaderText = "Name"
        Me.colName.Name = "colName"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(23, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Project"
        '
        'tbProject
        '
        Me.tbProject.Location = New System.Drawing.Point(26, 33)
        Me.tbProject.Name = "tbProject"
        Me.tbProject.Size = New System.Drawing.Size(284, 20)
        Me.tbProject.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.tbProject, "Project / Prefix for file names")
        '
        'cmdReset
        '
        Me.cmdReset.Location = New System.Drawing.Point(316, 33)
        Me.cmdReset.Name = "cmdReset"
        Me.cmdReset.Size = New System.Drawing.Size(48, 23)
        Me.cmdReset.TabIndex = 7
        Me.cmdReset.Text = "Reset"
        Me.ToolTip1.SetToolTip(Me.cmdReset, "Reset to this projects name")
        Me.cmdReset.UseVisualStyleBackColor = True
        '
        'cmdExport
        '
        Me.cmdExport.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdExport.Location = New System.Drawing.Point(26, 461)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.Size = New System.Drawing.Size(209, 23)
        Me.cmdExport.TabIndex = 8
        Me.cmdExport.Text = "Export Selected"
        Me.ToolTip1.SetToolTip(Me.cmdExport, "Export selected schedules")
        Me.cmdExport.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(261, 461)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(103, 23)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cbMultiSheet
        '
        Me.cbMultiSheet.AutoSize = True
        Me.cbMultiSheet.Location = New System.Drawing.Point(137, 67)
        Me.cbMultiSheet.Name = "cbMultiSheet"
        Me.cbMultiSheet.Size = New System.Drawing.Size(103, 17)
        Me.cbMultiSheet.TabIndex = 10
        Me.cbMultiSheet.Text = "Single Excel File"
        Me.ToolTip1.SetToolTip(Me.cbMultiSheet, "Export selected Schedules into a single XLSX file." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Each schedule will be on a new worksheet.")
        Me.cbMultiSheet.UseVisualStyleBackColor = True
        '
        'cbXlsx
        '
        Me.cbXlsx.AutoSize = True
        Me.cbXlsx.Location = New System.Drawing.Point(26, 67)
        Me.cbXlsx.Name = "cbXlsx"
        Me.cbXlsx.Size = New System.Drawing.Size(102, 17)
        Me.cbXlsx.TabIndex = 11
        Me.cbXlsx.Text = "Create Excel file"
        Me.ToolTip1.SetToolTip(Me.cbXlsx, "Create Excel XLSX file")
        Me.cbXlsx.UseVisualStyleBackColor = True
        '
        'cbCSV
        '
        Me.cbCSV.AutoSize = True
        Me.cbCSV.Location = New System.Drawing.Point(26, 90)
        Me.cbCSV.Name = "cbCSV"
        Me.cbCSV.Size = New System.Drawing.Size(97, 17)
        Me.cbCSV.TabIndex = 12
        Me.cbCSV.Text = "Create CSV file"
        Me.ToolTip1.SetToolTip(Me.cbCSV, "Create CSV file")
        Me.cbCSV.UseVisualStyleBackColor = True
        '
        'cbTxt
        '
        Me.cbTxt.AutoSize = True
        Me.cbTxt.Location = New System.Drawing.Point(26, 113)
        Me.cbTxt.Name = "cbTxt"
        Me.cbTxt.Size = New System.Drawing.Size(155, 17)
        Me.cbTxt.TabIndex = 13
        Me.cbTxt.Text = "Create Tab Delimited txt file"
        Me.ToolTip1.SetToolTip(Me.cbTxt, "Create Tab Delimited txt file" & Global.Microsoft.VisualBasic.Constants.vbCr & Global.Microsoft.VisualBasic.Constants.vbLf)
        Me.cbTxt.UseVisualStyleBackColor = True
        '
        'cbTitle
        '
        Me.cbTitle.AutoSize = True
        Me.cbTitle.Location = New System.Drawing.Point(26, 136)
        Me.cbTitle.Name = "cbTitle"
        Me.cbTitle.Size = New System.Drawing.Size(84, 17)
        Me.cbTitle.TabIndex = 14
        Me.cbTitle.Text = "Include Title"
        Me.ToolTip1.SetToolTip(Me.cbTitle, "Include the title to export file")
        Me.cbTitle.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        '
        'cbOverWrite
        '
        Me.cbOverWrite.AutoSize = True
        Me.cbOverWrite.Location = New System.Drawing.Point(293, 136)
        Me.cbOverWrite.Name = "cbOverWrite"
        Me.cbOverWrite.Size = New System.Drawing.Size(71, 17)
        Me.cbOverWrite.TabIndex = 15
        Me.cbOverWrite.Text = "Overwrite"
        Me.ToolTip1.SetToolTip(Me.cbOverWrite, "Overwrite existing files. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "If unchecked you will be prompted to overwrite.")
        Me.cbOverWrite.UseVisualStyleBackColor = True
        '
        'scheduleExportForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(390, 496)
        Me.Controls.Add(Me.cbOverWrite)
        Me.Controls.Add(Me.cbTitle)
        Me.Controls.Add(Me.cbTxt)
        Me.Controls.Add(Me.cbCSV)
        Me.Controls.Add(Me.cbXlsx)
        Me.Controls.Add(Me.cbMultiSheet)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdExport)
        Me.Controls.Add(Me.cmdReset)
        Me.Controls.Add(Me.tbProject)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.dgv)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "EXPORT SCHEDULES")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "scheduleExportForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Schedule Exporter"
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents dgv As DataGridView
    Friend WithEvents ID As DataGridViewTextBoxColumn
    Friend WithEvents colName As DataGridViewTextBoxColumn
    Friend WithEvents Label1 As Label
    Friend WithEvents tbProject As TextBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents cmdReset As Button
    Friend WithEvents cmdExport As Button
    Friend WithEvents cmdCancel As Button
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents cbMultiSheet As CheckBox
    Friend WithEvents cbXlsx As CheckBox
    Friend WithEvents cbCSV As CheckBox
    Friend WithEvents cbTxt As CheckBox
    Friend WithEvents cbTitle As CheckBox
    Friend WithEvents cbOverWrite As CheckBox
End Class
