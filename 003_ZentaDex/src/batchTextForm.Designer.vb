<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class batchTextForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(batchTextForm))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tbFrom = New System.Windows.Forms.TextBox()
        Me.tbTo = New System.Windows.Forms.TextBox()
        Me.cbTypes = New System.Windows.Forms.CheckBox()
        Me.cbElem = New System.Windows.Forms.CheckBox()
        Me.cbPars = New System.Windows.Forms.CheckBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.cbIgnoreCase = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(23, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Search for:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(26, 81)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Replace with:"
        '
        'tbFrom
        '
        Me.tbFrom.Location = New System.Drawing.Point(26, 29)
        Me.tbFrom.Name = "tbFrom"
        Me.tbFrom.Size = New System.Drawing.Size(170, 20)
        Me.tbFrom.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.tbFrom, resources.GetString("tbFrom.ToolTip"))
        '
        'tbTo
        '
        Me.tbTo.Location = New System.Drawing.Point(29, 99)
        Me.tbTo.Name = "tbTo"
        Me.tbTo.Size = New System.Drawing.Size(170, 20)
        Me.tbTo.TabIndex = 3
        '
        'cbTypes
        '
        Me.cbTypes.AutoSize = True
        Me.cbTypes.Location = New System.Drawing.Point(26, 137)
        Me.cbTypes.Name = "cbTypes"
        Me.cbTypes.Size = New System.Drawing.Size(96, 17)
        Me.cbTypes.TabIndex = 4
        Me.cbTypes.Text = "Process Types"
        Me.cbTypes.UseVisualStyleBackColor = True
        '
        'cbElem
        '
        Me.cbElem.AutoSize = True
        Me.cbElem.Location = New System.Drawing.Point(26, 166)
        Me.cbElem.Name = "cbElem"
        Me.cbElem.Size = New System.Drawing.Size(110, 17)
        Me.cbElem.TabIndex = 5
        Me.cbElem.Text = "Process Elements"
        Me.cbElem.UseVisualStyleBackColor = True
        '
        'cbPars
        '
        Me.cbPars.AutoSize = True
        Me.cbPars.Location = New System.Drawing.Point(26, 195)
        Me.cbPars.Name = "cbPars"
        Me.cbPars.Size = New System.Drawing.Size(150, 17)
        Me.cbPars.TabIndex = 6
        Me.cbPars.Text = "Process Parameter Values"
        Me.cbPars.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(124, 238)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 7
        Me.cmdOK.Text = "Replace"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(26, 238)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cbIgnoreCase
        '
        Me.cbIgnoreCase.AutoSize = True
        Me.cbIgnoreCase.Location = New System.Drawing.Point(26, 53)
        Me.cbIgnoreCase.Name = "cbIgnoreCase"
        Me.cbIgnoreCase.Size = New System.Drawing.Size(83, 17)
        Me.cbIgnoreCase.TabIndex = 9
        Me.cbIgnoreCase.Text = "Ignore Case"
        Me.ToolTip1.SetToolTip(Me.cbIgnoreCase, "Ignore the case when matching the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & """Search For"" string. ")
        Me.cbIgnoreCase.UseVisualStyleBackColor = True
        '
        'batchTextForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(222, 274)
        Me.Controls.Add(Me.cbIgnoreCase)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cbPars)
        Me.Controls.Add(Me.cbElem)
        Me.Controls.Add(Me.cbTypes)
        Me.Controls.Add(Me.tbTo)
        Me.Controls.Add(Me.tbFrom)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "batchTextForm"
        Me.Text = "Replace Strings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbFrom As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents tbTo As System.Windows.Forms.TextBox
    Friend WithEvents cbTypes As System.Windows.Forms.CheckBox
    Friend WithEvents cbElem As System.Windows.Forms.CheckBox
    Friend WithEvents cbPars As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cbIgnoreCase As System.Windows.Forms.CheckBox
End Class
