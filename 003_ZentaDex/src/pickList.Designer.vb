<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class pickList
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
        Me.lvGen = New System.Windows.Forms.ListView()
        Me.col1 = New System.Windows.Forms.ColumnHeader()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lvGen
        '
        Me.lvGen.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.col1})
        Me.lvGen.FullRowSelect = True
        Me.lvGen.GridLines = True
        Me.lvGen.Location = New System.Drawing.Point(15, 46)
        Me.lvGen.Name = "lvGen"
        Me.lvGen.Size = New System.Drawing.Size(200, 250)
        Me.lvGen.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvGen.TabIndex = 0
        Me.lvGen.UseCompatibleStateImageBehavior = False
        Me.lvGen.View = System.Windows.Forms.View.Details
        '
        'col1
        '
        Me.col1.Text = ""
        Me.col1.Width = 98
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(15, 13)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(140, 12)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'pickList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(234, 308)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lvGen)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "pickList"
        Me.Text = "pickList"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lvGen As ListView
    Friend WithEvents col1 As ColumnHeader
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button
End Class
