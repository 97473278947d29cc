<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class areaMassesForm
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
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.cmdPick = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.comboPar = New System.Windows.Forms.ComboBox()
        Me.cmdUpdView = New System.Windows.Forms.Button()
        Me.TrackBar1 = New System.Windows.Forms.TrackBar()
        Me.comboAreaScheme = New System.Windows.Forms.ComboBox()
        Me.cmdAddHPar = New System.Windows.Forms.Button()
        Me.lbPars = New System.Windows.Forms.CheckedListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cbLinks = New System.Windows.Forms.CheckBox()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdAll
        '
        Me.cmdAll.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdAll.Location = New System.Drawing.Point(280, 12)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(142, 23)
        Me.cmdAll.TabIndex = 0
        Me.cmdAll.Text = "Create Masses"
        Me.ToolTip1.SetToolTip(Me.cmdAll, "Create Masses for all areas")
        Me.cmdAll.UseVisualStyleBackColor = True
        '
        'cmdPick
        '
        Me.cmdPick.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdPick.Location = New System.Drawing.Point(280, 41)
        Me.cmdPick.Name = "cmdPick"
        Me.cmdPick.Size = New System.Drawing.Size(142, 23)
        Me.cmdPick.TabIndex = 1
        Me.cmdPick.Text = "Pick && Create Mass"
        Me.ToolTip1.SetToolTip(Me.cmdPick, "Create a mass for the selected areas")
        Me.cmdPick.UseVisualStyleBackColor = True
        '
        'cmdDelete
        '
        Me.cmdDelete.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdDelete.Location = New System.Drawing.Point(280, 190)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(142, 23)
        Me.cmdDelete.TabIndex = 2
        Me.cmdDelete.Text = "Delete All"
        Me.ToolTip1.SetToolTip(Me.cmdDelete, "Delete all existing masses created" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "using the current parameter")
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(280, 258)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(142, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'comboPar
        '
        Me.comboPar.FormattingEnabled = True
        Me.comboPar.Location = New System.Drawing.Point(26, 61)
        Me.comboPar.Margin = New System.Windows.Forms.Padding(2)
        Me.comboPar.Name = "comboPar"
        Me.comboPar.Size = New System.Drawing.Size(102, 21)
        Me.comboPar.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.comboPar, "Parameter to use for colouring the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "created masses.")
        '
        'cmdUpdView
        '
        Me.cmdUpdView.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdUpdView.Location = New System.Drawing.Point(280, 96)
        Me.cmdUpdView.Name = "cmdUpdView"
        Me.cmdUpdView.Size = New System.Drawing.Size(142, 23)
        Me.cmdUpdView.TabIndex = 12
        Me.cmdUpdView.Text = "Update Project"
        Me.ToolTip1.SetToolTip(Me.cmdUpdView, "Update all masses for areas in this view." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.cmdUpdView.UseVisualStyleBackColor = True
        '
        'TrackBar1
        '
        Me.TrackBar1.LargeChange = 20
        Me.TrackBar1.Location = New System.Drawing.Point(157, 52)
        Me.TrackBar1.Maximum = 100
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(102, 45)
        Me.TrackBar1.SmallChange = 5
        Me.TrackBar1.TabIndex = 15
        Me.TrackBar1.TickFrequency = 10
        Me.ToolTip1.SetToolTip(Me.TrackBar1, "Transparency of created masses")
        Me.TrackBar1.Value = 50
        '
        'comboAreaScheme
        '
        Me.comboAreaScheme.FormattingEnabled = True
        Me.comboAreaScheme.Location = New System.Drawing.Point(19, 111)
        Me.comboAreaScheme.Name = "comboAreaScheme"
        Me.comboAreaScheme.Size = New System.Drawing.Size(240, 21)
        Me.comboAreaScheme.TabIndex = 17
        Me.ToolTip1.SetToolTip(Me.comboAreaScheme, "The area scheme to be used for generating" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mass items.")
        '
        'cmdAddHPar
        '
        Me.cmdAddHPar.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdAddHPar.Location = New System.Drawing.Point(280, 125)
        Me.cmdAddHPar.Name = "cmdAddHPar"
        Me.cmdAddHPar.Size = New System.Drawing.Size(142, 23)
        Me.cmdAddHPar.TabIndex = 19
        Me.cmdAddHPar.Text = "Add Height Parameter"
        Me.ToolTip1.SetToolTip(Me.cmdAddHPar, "Add a height pararameter to the project and" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "associate it to the Are" &
    "as category. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This will be used for extruding areas. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Where this has a value of 0 the distanc" &
    "e between" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "levels will be used. ")
        Me.cmdAddHPar.UseVisualStyleBackColor = True
        '
        'lbPars
        '
        Me.lbPars.AllowDrop = True
        Me.lbPars.CheckOnClick = True
        Me.lbPars.FormattingEnabled = True
        Me.lbPars.HorizontalScrollbar = True
        Me.lbPars.Location = New System.Drawing.Point(19, 174)
        Me.lbPars.Name = "lbPars"
        Me.lbPars.Size = New System.Drawing.Size(234, 109)
        Me.lbPars.TabIndex = 20
        Me.ToolTip1.SetToolTip(Me.lbPars, "Select area parameters to be assigned to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mass families. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e.g. Sele" &
    "ct ""Department"" to easily select all items related " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "to a department. ")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 15)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(120, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Color by Area parameter"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 41)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Parameter:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(147, 40)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(75, 13)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Transparency:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(16, 90)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(71, 13)
        Me.Label4.TabIndex = 18
        Me.Label4.Text = "Area Scheme"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(18, 144)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(87, 13)
        Me.Label5.TabIndex = 21
        Me.Label5.Text = "Copy Parameters"
        '
        'cbLinks
        '
        Me.cbLinks.AutoSize = True
        Me.cbLinks.Location = New System.Drawing.Point(150, 12)
        Me.cbLinks.Name = "cbLinks"
        Me.cbLinks.Size = New System.Drawing.Size(89, 17)
        Me.cbLinks.TabIndex = 22
        Me.cbLinks.Text = "Include Links"
        Me.ToolTip1.SetToolTip(Me.cbLinks, "Include Linked Doc Areas")
        Me.cbLinks.UseVisualStyleBackColor = True
        '
        'areaMassesForm
        '
        Me.AcceptButton = Me.cmdAll
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(432, 293)
        Me.Controls.Add(Me.cbLinks)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lbPars)
        Me.Controls.Add(Me.cmdAddHPar)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.comboAreaScheme)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TrackBar1)
        Me.Controls.Add(Me.cmdUpdView)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.comboPar)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdPick)
        Me.Controls.Add(Me.cmdAll)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "AREA MASSES")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "areaMassesForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Area Mass Creation"
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents cmdPick As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents cmdCancel As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents comboPar As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents cmdUpdView As Button
    Friend WithEvents TrackBar1 As TrackBar
    Friend WithEvents Label3 As Label
    Friend WithEvents comboAreaScheme As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents cmdAddHPar As Button
    Friend WithEvents Label5 As Label
    Friend WithEvents lbPars As CheckedListBox
    Friend WithEvents cbLinks As CheckBox
End Class
