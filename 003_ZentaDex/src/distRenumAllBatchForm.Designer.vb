<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class distRenumAllBatchForm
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
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.tbInc = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdProcess = New System.Windows.Forms.Button()
        Me.dgNos = New System.Windows.Forms.DataGridView()
        Me.Numer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbParameter = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdSelPar = New System.Windows.Forms.Button()
        CType(Me.dgNos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(267, 337)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(102, 33)
        Me.cmdClose.TabIndex = 26
        Me.cmdClose.Text = "Cancel"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'tbInc
        '
        Me.tbInc.Location = New System.Drawing.Point(267, 51)
        Me.tbInc.Name = "tbInc"
        Me.tbInc.Size = New System.Drawing.Size(100, 20)
        Me.tbInc.TabIndex = 25
        Me.tbInc.Text = "1"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(267, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 13)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = "Increment +/-"
        '
        'cmdProcess
        '
        Me.cmdProcess.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdProcess.Location = New System.Drawing.Point(267, 385)
        Me.cmdProcess.Name = "cmdProcess"
        Me.cmdProcess.Size = New System.Drawing.Size(102, 33)
        Me.cmdProcess.TabIndex = 23
        Me.cmdProcess.Text = "Process"
        Me.cmdProcess.UseVisualStyleBackColor = True
        '
        'dgNos
        '
        Me.dgNos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgNos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Numer, Me.ID})
        Me.dgNos.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgNos.Location = New System.Drawing.Point(23, 24)
        Me.dgNos.Name = "dgNos"
        Me.dgNos.ReadOnly = True
        Me.dgNos.RowHeadersVisible = False
        Me.dgNos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgNos.ShowCellErrors = False
        Me.dgNos.ShowEditingIcon = False
        Me.dgNos.ShowRowErrors = False
        Me.dgNos.Size = New System.Drawing.Size(214, 394)
        Me.dgNos.TabIndex = 27
        '
        'Numer
        '
        Me.Numer.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Numer.HeaderText = "Number"
        Me.Numer.Name = "Numer"
        Me.Numer.ReadOnly = True
        '
        'ID
        '
        Me.ID.HeaderText = "ID"
        Me.ID.Name = "ID"
        Me.ID.ReadOnly = True
        '
        'tbParameter
        '
        Me.tbParameter.Location = New System.Drawing.Point(267, 139)
        Me.tbParameter.Name = "tbParameter"
        Me.tbParameter.Size = New System.Drawing.Size(100, 20)
        Me.tbParameter.TabIndex = 29
        Me.tbParameter.Text = "Mark"
        Me.ToolTip1.SetToolTip(Me.tbParameter, "Parameter to be used for renumbering")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(267, 120)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(94, 13)
        Me.Label2.TabIndex = 31
        Me.Label2.Text = "Number parameter"
        '
        'cmdSelPar
        '
        Me.cmdSelPar.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdSelPar.Location = New System.Drawing.Point(267, 90)
        Me.cmdSelPar.Name = "cmdSelPar"
        Me.cmdSelPar.Size = New System.Drawing.Size(102, 23)
        Me.cmdSelPar.TabIndex = 30
        Me.cmdSelPar.Text = "Select Parameter"
        Me.cmdSelPar.UseVisualStyleBackColor = True
        '
        'distRenumAllBatchForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(391, 436)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdSelPar)
        Me.Controls.Add(Me.tbParameter)
        Me.Controls.Add(Me.dgNos)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.tbInc)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdProcess)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpProvider1.SetHelpKeyword(Me, "BATCH RENUMBER ANYTHING")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "distRenumAllBatchForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Batch Renumber"
        CType(Me.dgNos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmdClose As Button
    Friend WithEvents tbInc As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents cmdProcess As Button
    Friend WithEvents dgNos As DataGridView
    Friend WithEvents Numer As DataGridViewTextBoxColumn
    Friend WithEvents ID As DataGridViewTextBoxColumn
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents tbParameter As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents cmdSelPar As Button
End Class
