<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class areaCropsForm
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
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbOffset = New System.Windows.Forms.TextBox()
        Me.cmdNameStr = New System.Windows.Forms.Button()
        Me.tbNameTemplate = New System.Windows.Forms.TextBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cbOpenViews = New System.Windows.Forms.CheckBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cbCommon = New System.Windows.Forms.CheckBox()
        Me.cbOffice = New System.Windows.Forms.CheckBox()
        Me.cbExterior = New System.Windows.Forms.CheckBox()
        Me.cbFloor = New System.Windows.Forms.CheckBox()
        Me.cbVertical = New System.Windows.Forms.CheckBox()
        Me.cbStore = New System.Windows.Forms.CheckBox()
        Me.lbPlanTemplate = New System.Windows.Forms.ComboBox()
        Me.lbAreaTemplate = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(22, 287)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(75, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Offset for Crop"
        '
        'tbOffset
        '
        Me.tbOffset.Location = New System.Drawing.Point(25, 307)
        Me.tbOffset.Name = "tbOffset"
        Me.tbOffset.Size = New System.Drawing.Size(100, 20)
        Me.tbOffset.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.tbOffset, "Distance to expand Area for crop")
        '
        'cmdNameStr
        '
        Me.cmdNameStr.Location = New System.Drawing.Point(25, 343)
        Me.cmdNameStr.Name = "cmdNameStr"
        Me.cmdNameStr.Size = New System.Drawing.Size(245, 23)
        Me.cmdNameStr.TabIndex = 3
        Me.cmdNameStr.Text = "Naming Template"
        Me.ToolTip1.SetToolTip(Me.cmdNameStr, "Create a naming template for new views")
        Me.cmdNameStr.UseVisualStyleBackColor = True
        '
        'tbNameTemplate
        '
        Me.tbNameTemplate.Location = New System.Drawing.Point(25, 372)
        Me.tbNameTemplate.Name = "tbNameTemplate"
        Me.tbNameTemplate.ReadOnly = True
        Me.tbNameTemplate.Size = New System.Drawing.Size(245, 20)
        Me.tbNameTemplate.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.tbNameTemplate, "Template Naming String")
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(195, 408)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "Create"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Create dependent views using areas for cropping")
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cbOpenViews
        '
        Me.cbOpenViews.AutoSize = True
        Me.cbOpenViews.Location = New System.Drawing.Point(165, 310)
        Me.cbOpenViews.Name = "cbOpenViews"
        Me.cbOpenViews.Size = New System.Drawing.Size(105, 17)
        Me.cbOpenViews.TabIndex = 2
        Me.cbOpenViews.Text = "Open new views"
        Me.cbOpenViews.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(25, 408)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cbCommon
        '
        Me.cbCommon.AutoSize = True
        Me.cbCommon.Location = New System.Drawing.Point(26, 29)
        Me.cbCommon.Name = "cbCommon"
        Me.cbCommon.Size = New System.Drawing.Size(132, 17)
        Me.cbCommon.TabIndex = 7
        Me.cbCommon.Text = "Building Common Area"
        Me.cbCommon.UseVisualStyleBackColor = True
        '
        'cbOffice
        '
        Me.cbOffice.AutoSize = True
        Me.cbOffice.Location = New System.Drawing.Point(26, 51)
        Me.cbOffice.Name = "cbOffice"
        Me.cbOffice.Size = New System.Drawing.Size(79, 17)
        Me.cbOffice.TabIndex = 8
        Me.cbOffice.Text = "Office Area"
        Me.cbOffice.UseVisualStyleBackColor = True
        '
        'cbExterior
        '
        Me.cbExterior.AutoSize = True
        Me.cbExterior.Location = New System.Drawing.Point(26, 73)
        Me.cbExterior.Name = "cbExterior"
        Me.cbExterior.Size = New System.Drawing.Size(86, 17)
        Me.cbExterior.TabIndex = 9
        Me.cbExterior.Text = "Exterior Area"
        Me.cbExterior.UseVisualStyleBackColor = True
        '
        'cbFloor
        '
        Me.cbFloor.AutoSize = True
        Me.cbFloor.Location = New System.Drawing.Point(26, 95)
        Me.cbFloor.Name = "cbFloor"
        Me.cbFloor.Size = New System.Drawing.Size(74, 17)
        Me.cbFloor.TabIndex = 10
        Me.cbFloor.Text = "Floor Area"
        Me.cbFloor.UseVisualStyleBackColor = True
        '
        'cbVertical
        '
        Me.cbVertical.AutoSize = True
        Me.cbVertical.Location = New System.Drawing.Point(26, 117)
        Me.cbVertical.Name = "cbVertical"
        Me.cbVertical.Size = New System.Drawing.Size(147, 17)
        Me.cbVertical.TabIndex = 11
        Me.cbVertical.Text = "Major Vertical Penetration"
        Me.cbVertical.UseVisualStyleBackColor = True
        '
        'cbStore
        '
        Me.cbStore.AutoSize = True
        Me.cbStore.Location = New System.Drawing.Point(26, 139)
        Me.cbStore.Name = "cbStore"
        Me.cbStore.Size = New System.Drawing.Size(76, 17)
        Me.cbStore.TabIndex = 12
        Me.cbStore.Text = "Store Area"
        Me.cbStore.UseVisualStyleBackColor = True
        '
        'lbPlanTemplate
        '
        Me.lbPlanTemplate.DropDownWidth = 200
        Me.lbPlanTemplate.FormattingEnabled = True
        Me.lbPlanTemplate.Location = New System.Drawing.Point(26, 35)
        Me.lbPlanTemplate.Name = "lbPlanTemplate"
        Me.lbPlanTemplate.Size = New System.Drawing.Size(242, 21)
        Me.lbPlanTemplate.TabIndex = 13
        '
        'lbAreaTemplate
        '
        Me.lbAreaTemplate.DropDownWidth = 200
        Me.lbAreaTemplate.FormattingEnabled = True
        Me.lbAreaTemplate.Location = New System.Drawing.Point(25, 87)
        Me.lbAreaTemplate.Name = "lbAreaTemplate"
        Me.lbAreaTemplate.Size = New System.Drawing.Size(243, 21)
        Me.lbAreaTemplate.TabIndex = 14
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(23, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(107, 13)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Plan Type to process"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(22, 68)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(101, 13)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Matched Area Type"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbCommon)
        Me.GroupBox1.Controls.Add(Me.cbOffice)
        Me.GroupBox1.Controls.Add(Me.cbExterior)
        Me.GroupBox1.Controls.Add(Me.cbFloor)
        Me.GroupBox1.Controls.Add(Me.cbVertical)
        Me.GroupBox1.Controls.Add(Me.cbStore)
        Me.GroupBox1.Location = New System.Drawing.Point(26, 115)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(242, 165)
        Me.GroupBox1.TabIndex = 17
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Area Types"
        Me.ToolTip1.SetToolTip(Me.GroupBox1, "The built in Revit Area Types")
        '
        'areaCropsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(291, 439)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lbAreaTemplate)
        Me.Controls.Add(Me.lbPlanTemplate)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.tbNameTemplate)
        Me.Controls.Add(Me.cmdNameStr)
        Me.Controls.Add(Me.cbOpenViews)
        Me.Controls.Add(Me.tbOffset)
        Me.Controls.Add(Me.Label1)
        Me.HelpProvider1.SetHelpKeyword(Me, "AREA CROPS")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "areaCropsForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Area Crops Form"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents tbOffset As System.Windows.Forms.TextBox
    Friend WithEvents cbOpenViews As System.Windows.Forms.CheckBox
    Friend WithEvents cmdNameStr As System.Windows.Forms.Button
    Friend WithEvents tbNameTemplate As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cbCommon As System.Windows.Forms.CheckBox
    Friend WithEvents cbOffice As System.Windows.Forms.CheckBox
    Friend WithEvents cbExterior As System.Windows.Forms.CheckBox
    Friend WithEvents cbFloor As System.Windows.Forms.CheckBox
    Friend WithEvents cbVertical As System.Windows.Forms.CheckBox
    Friend WithEvents cbStore As System.Windows.Forms.CheckBox
    Friend WithEvents lbPlanTemplate As System.Windows.Forms.ComboBox
    Friend WithEvents lbAreaTemplate As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
End Class
