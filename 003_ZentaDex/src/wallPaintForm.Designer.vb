<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wallPaintForm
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
        Me.ComboFam = New System.Windows.Forms.ComboBox()
        Me.comboType = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdTag = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdUpd = New System.Windows.Forms.Button()
        Me.cmdUpdAll = New System.Windows.Forms.Button()
        Me.comboMatPar = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ComboFamPar = New System.Windows.Forms.ComboBox()
        Me.rbNone = New System.Windows.Forms.RadioButton()
        Me.rbOne = New System.Windows.Forms.RadioButton()
        Me.rbTwo = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbDelete = New System.Windows.Forms.CheckBox()
        Me.cmdLoad = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'ComboFam
        '
        Me.ComboFam.FormattingEnabled = True
        Me.ComboFam.Location = New System.Drawing.Point(18, 23)
        Me.ComboFam.Name = "ComboFam"
        Me.ComboFam.Size = New System.Drawing.Size(121, 21)
        Me.ComboFam.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.ComboFam, "AnnotationSymbol Tag Family." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ZentaDex provides Gencode.rfa a" & _
        "s a default" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "family to be used for this tagging.")
        '
        'comboType
        '
        Me.comboType.FormattingEnabled = True
        Me.comboType.Items.AddRange(New Object() {"GenCode"})
        Me.comboType.Location = New System.Drawing.Point(15, 68)
        Me.comboType.Name = "comboType"
        Me.comboType.Size = New System.Drawing.Size(121, 21)
        Me.comboType.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.comboType, "AnnotationSymbol Family Type" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ARU" & _
        "tils provides gencode.rfa as a default" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "family to be used for this tagging process.")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 49)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(63, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Family Type"
        '
        'cmdTag
        '
        Me.cmdTag.BackColor = System.Drawing.SystemColors.Control
        Me.cmdTag.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdTag.Location = New System.Drawing.Point(182, 246)
        Me.cmdTag.Name = "cmdTag"
        Me.cmdTag.Size = New System.Drawing.Size(75, 23)
        Me.cmdTag.TabIndex = 7
        Me.cmdTag.Text = "Tag"
        Me.ToolTip1.SetToolTip(Me.cmdTag, "Tag the finish of a wall")
        Me.cmdTag.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(182, 220)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdUpd
        '
        Me.cmdUpd.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdUpd.Location = New System.Drawing.Point(182, 191)
        Me.cmdUpd.Name = "cmdUpd"
        Me.cmdUpd.Size = New System.Drawing.Size(75, 23)
        Me.cmdUpd.TabIndex = 9
        Me.cmdUpd.Text = "Assign"
        Me.ToolTip1.SetToolTip(Me.cmdUpd, "Re-Assign a tag to a wall face")
        Me.cmdUpd.UseVisualStyleBackColor = True
        '
        'cmdUpdAll
        '
        Me.cmdUpdAll.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdUpdAll.Location = New System.Drawing.Point(182, 79)
        Me.cmdUpdAll.Name = "cmdUpdAll"
        Me.cmdUpdAll.Size = New System.Drawing.Size(75, 23)
        Me.cmdUpdAll.TabIndex = 10
        Me.cmdUpdAll.Text = "Update All"
        Me.ToolTip1.SetToolTip(Me.cmdUpdAll, "Update all existing tags")
        Me.cmdUpdAll.UseVisualStyleBackColor = True
        '
        'comboMatPar
        '
        Me.comboMatPar.FormattingEnabled = True
        Me.comboMatPar.Items.AddRange(New Object() {"Mark", "Description", "Key"})
        Me.comboMatPar.Location = New System.Drawing.Point(15, 17)
        Me.comboMatPar.Name = "comboMatPar"
        Me.comboMatPar.Size = New System.Drawing.Size(86, 21)
        Me.comboMatPar.TabIndex = 11
        Me.comboMatPar.Text = "Mark"
        Me.ToolTip1.SetToolTip(Me.comboMatPar, "Material parameter for tag")
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(15, 96)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(87, 13)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "Family Parameter"
        '
        'ComboFamPar
        '
        Me.ComboFamPar.FormattingEnabled = True
        Me.ComboFamPar.Items.AddRange(New Object() {"GenCode"})
        Me.ComboFamPar.Location = New System.Drawing.Point(15, 115)
        Me.ComboFamPar.Name = "ComboFamPar"
        Me.ComboFamPar.Size = New System.Drawing.Size(121, 21)
        Me.ComboFamPar.TabIndex = 13
        Me.ToolTip1.SetToolTip(Me.ComboFamPar, "Family Parameter to be set with the value" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "of the ""Ta" & _
        "g Value"" parameter.")
        '
        'rbNone
        '
        Me.rbNone.AutoSize = True
        Me.rbNone.Location = New System.Drawing.Point(23, 27)
        Me.rbNone.Name = "rbNone"
        Me.rbNone.Size = New System.Drawing.Size(51, 17)
        Me.rbNone.TabIndex = 15
        Me.rbNone.TabStop = True
        Me.rbNone.Text = "None"
        Me.ToolTip1.SetToolTip(Me.rbNone, "No leader arrow")
        Me.rbNone.UseVisualStyleBackColor = True
        '
        'rbOne
        '
        Me.rbOne.AutoSize = True
        Me.rbOne.Location = New System.Drawing.Point(23, 50)
        Me.rbOne.Name = "rbOne"
        Me.rbOne.Size = New System.Drawing.Size(61, 17)
        Me.rbOne.TabIndex = 16
        Me.rbOne.TabStop = True
        Me.rbOne.Text = "Straight"
        Me.ToolTip1.SetToolTip(Me.rbOne, "Include a straight leader to the middle point" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "of the selected " & _
        "wall.")
        Me.rbOne.UseVisualStyleBackColor = True
        '
        'rbTwo
        '
        Me.rbTwo.AutoSize = True
        Me.rbTwo.Location = New System.Drawing.Point(23, 73)
        Me.rbTwo.Name = "rbTwo"
        Me.rbTwo.Size = New System.Drawing.Size(54, 17)
        Me.rbTwo.TabIndex = 17
        Me.rbTwo.TabStop = True
        Me.rbTwo.Text = "Elbow"
        Me.ToolTip1.SetToolTip(Me.rbTwo, "Place a two point leader")
        Me.rbTwo.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ComboFam)
        Me.GroupBox1.Controls.Add(Me.comboType)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.ComboFamPar)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 13)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(153, 152)
        Me.GroupBox1.TabIndex = 18
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Tag Family"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rbNone)
        Me.GroupBox2.Controls.Add(Me.rbOne)
        Me.GroupBox2.Controls.Add(Me.rbTwo)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 173)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(153, 97)
        Me.GroupBox2.TabIndex = 19
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Leader Arrow"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.comboMatPar)
        Me.GroupBox3.Location = New System.Drawing.Point(182, 13)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(115, 54)
        Me.GroupBox3.TabIndex = 20
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Tag Value"
        '
        'cbDelete
        '
        Me.cbDelete.AutoSize = True
        Me.cbDelete.Location = New System.Drawing.Point(182, 112)
        Me.cbDelete.Name = "cbDelete"
        Me.cbDelete.Size = New System.Drawing.Size(101, 17)
        Me.cbDelete.TabIndex = 21
        Me.cbDelete.Text = "Delete Unfound"
        Me.ToolTip1.SetToolTip(Me.cbDelete, "Delete tags whose reference no longer exists")
        Me.cbDelete.UseVisualStyleBackColor = True
        '
        'cmdLoad
        '
        Me.cmdLoad.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdLoad.Location = New System.Drawing.Point(182, 140)
        Me.cmdLoad.Name = "cmdLoad"
        Me.cmdLoad.Size = New System.Drawing.Size(75, 23)
        Me.cmdLoad.TabIndex = 22
        Me.cmdLoad.Text = "Load Tag"
        Me.ToolTip1.SetToolTip(Me.cmdLoad, "Load the ZentaDex Wall Paint Tag GenCode")
        Me.cmdLoad.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'wallPaintForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(306, 282)
        Me.Controls.Add(Me.cmdLoad)
        Me.Controls.Add(Me.cbDelete)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdUpdAll)
        Me.Controls.Add(Me.cmdUpd)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdTag)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "TAG WALL PAINT")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "wallPaintForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "AR Tag Wall Paint"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ComboFam As ComboBox
    Friend WithEvents comboType As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents cmdTag As Button
    Friend WithEvents cmdCancel As Button
    Friend WithEvents cmdUpd As Button
    Friend WithEvents cmdUpdAll As Button
    Friend WithEvents comboMatPar As ComboBox
    Friend WithEvents Label5 As Label
    Friend WithEvents ComboFamPar As ComboBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents rbNone As RadioButton
    Friend WithEvents rbOne As RadioButton
    Friend WithEvents rbTwo As RadioButton
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents cbDelete As CheckBox
    Friend WithEvents cmdLoad As Button
End Class
