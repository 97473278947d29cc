<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class KeynoteFinderForm
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.dgv1 = New System.Windows.Forms.DataGridView()
        Me.CMS1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tmsMatchAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.tmsMatchGrp = New System.Windows.Forms.ToolStripMenuItem()
        Me.tmsMatchDes = New System.Windows.Forms.ToolStripMenuItem()
        Me.dgv2 = New System.Windows.Forms.DataGridView()
        Me.cmdFile1 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdRefresh = New System.Windows.Forms.Button()
        Me.tbSearch1 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbCode = New System.Windows.Forms.CheckBox()
        Me.cbDesc = New System.Windows.Forms.CheckBox()
        CType(Me.dgv1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CMS1.SuspendLayout()
        CType(Me.dgv2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgv1
        '
        Me.dgv1.AllowUserToAddRows = False
        Me.dgv1.AllowUserToDeleteRows = False
        Me.dgv1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgv1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv1.Location = New System.Drawing.Point(26, 70)
        Me.dgv1.Name = "dgv1"
        Me.dgv1.ShowCellToolTips = False
        Me.dgv1.Size = New System.Drawing.Size(625, 150)
        Me.dgv1.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.dgv1, "This is your sorted Keynote File")
        '
        'CMS1
        '
        Me.CMS1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tmsMatchAll, Me.tmsMatchGrp, Me.tmsMatchDes})
        Me.CMS1.Name = "CMS1"
        Me.CMS1.Size = New System.Drawing.Size(172, 70)
        '
        'tmsMatchAll
        '
        Me.tmsMatchAll.Name = "tmsMatchAll"
        Me.tmsMatchAll.Size = New System.Drawing.Size(171, 22)
        Me.tmsMatchAll.Text = "Match Values"
        '
        'tmsMatchGrp
        '
        Me.tmsMatchGrp.Name = "tmsMatchGrp"
        Me.tmsMatchGrp.Size = New System.Drawing.Size(171, 22)
        Me.tmsMatchGrp.Text = "Match Group"
        '
        'tmsMatchDes
        '
        Me.tmsMatchDes.Name = "tmsMatchDes"
        Me.tmsMatchDes.Size = New System.Drawing.Size(171, 22)
        Me.tmsMatchDes.Text = "Match Description"
        '
        'dgv2
        '
        Me.dgv2.AllowUserToAddRows = False
        Me.dgv2.AllowUserToDeleteRows = False
        Me.dgv2.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgv2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv2.Location = New System.Drawing.Point(26, 244)
        Me.dgv2.Name = "dgv2"
        Me.dgv2.ShowCellErrors = False
        Me.dgv2.ShowCellToolTips = False
        Me.dgv2.ShowEditingIcon = False
        Me.dgv2.ShowRowErrors = False
        Me.dgv2.Size = New System.Drawing.Size(625, 150)
        Me.dgv2.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.dgv2, "These are the entries found matching your search." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Clicking on a c" &
        "ell will copy the contents to the clipboard. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This can then be used in Revit.")
        '
        'cmdFile1
        '
        Me.cmdFile1.Location = New System.Drawing.Point(576, 43)
        Me.cmdFile1.Name = "cmdFile1"
        Me.cmdFile1.Size = New System.Drawing.Size(75, 23)
        Me.cmdFile1.TabIndex = 3
        Me.cmdFile1.Text = "...."
        Me.ToolTip1.SetToolTip(Me.cmdFile1, "Browse for the Keynote File")
        Me.cmdFile1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(27, 54)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "File 1"
        Me.ToolTip1.SetToolTip(Me.Label1, "Current Keynote File")
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Location = New System.Drawing.Point(576, 15)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(75, 23)
        Me.cmdRefresh.TabIndex = 10
        Me.cmdRefresh.Text = "Refresh"
        Me.ToolTip1.SetToolTip(Me.cmdRefresh, "Refresh the data grids")
        Me.cmdRefresh.UseVisualStyleBackColor = True
        '
        'tbSearch1
        '
        Me.tbSearch1.Location = New System.Drawing.Point(127, 15)
        Me.tbSearch1.Name = "tbSearch1"
        Me.tbSearch1.Size = New System.Drawing.Size(75, 20)
        Me.tbSearch1.TabIndex = 11
        Me.ToolTip1.SetToolTip(Me.tbSearch1, "String to search for." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Use "";"" to search for" &
        " items meeting multiple match " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "criteria. eg. ""door;frame"" " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "would return item" &
        "s that contain both ""door"" & ""frame"".")
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(27, 15)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 13)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Search for"
        '
        'cbCode
        '
        Me.cbCode.AutoSize = True
        Me.cbCode.Location = New System.Drawing.Point(268, 15)
        Me.cbCode.Margin = New System.Windows.Forms.Padding(2)
        Me.cbCode.Name = "cbCode"
        Me.cbCode.Size = New System.Drawing.Size(56, 17)
        Me.cbCode.TabIndex = 16
        Me.cbCode.Text = "Codes"
        Me.ToolTip1.SetToolTip(Me.cbCode, "Search codes for string")
        Me.cbCode.UseVisualStyleBackColor = True
        '
        'cbDesc
        '
        Me.cbDesc.AutoSize = True
        Me.cbDesc.Location = New System.Drawing.Point(355, 15)
        Me.cbDesc.Margin = New System.Windows.Forms.Padding(2)
        Me.cbDesc.Name = "cbDesc"
        Me.cbDesc.Size = New System.Drawing.Size(79, 17)
        Me.cbDesc.TabIndex = 17
        Me.cbDesc.Text = "Description"
        Me.ToolTip1.SetToolTip(Me.cbDesc, "Search description for string")
        Me.cbDesc.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(681, 417)
        Me.Controls.Add(Me.cbDesc)
        Me.Controls.Add(Me.cbCode)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.tbSearch1)
        Me.Controls.Add(Me.cmdRefresh)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdFile1)
        Me.Controls.Add(Me.dgv2)
        Me.Controls.Add(Me.dgv1)
        Me.Name = "Form1"
        Me.Text = "Keynote Finder"
        CType(Me.dgv1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CMS1.ResumeLayout(False)
        CType(Me.dgv2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents dgv1 As DataGridView
    Friend WithEvents dgv2 As DataGridView
    Friend WithEvents cmdFile1 As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents cmdRefresh As Button
    Friend WithEvents CMS1 As ContextMenuStrip
    Friend WithEvents tmsMatchAll As ToolStripMenuItem
    Friend WithEvents tmsMatchGrp As ToolStripMenuItem
    Friend WithEvents tmsMatchDes As ToolStripMenuItem
    Friend WithEvents tbSearch1 As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents cbCode As CheckBox
    Friend WithEvents cbDesc As CheckBox
End Class
