<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WallFinishesForm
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
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(WallFinishesForm))
        rbSeq = New RadioButton()
        rbNorth = New RadioButton()
        ToolTip1 = New ToolTip(components)
        spTol = New NumericUpDown()
        Label1 = New Label()
        cmdOK = New Button()
        cbMark = New CheckBox()
        cbDesc = New CheckBox()
        cmdRoom = New Button()
        rbArea = New RadioButton()
        rbExtent = New RadioButton()
        GroupBox1 = New GroupBox()
        cmdNorth = New Button()
        cmdEast = New Button()
        cmdSouth = New Button()
        cmdWest = New Button()
        cmdIgnore = New Button()
        cmdNoIgnore = New Button()
        Button1 = New Button()
        cmdSequence = New Button()
        cmdNESW = New Button()
        cbCols = New CheckBox()
        tbMinLength = New TextBox()
        Label2 = New Label()
        cmdRmInfo = New Button()
        cbIntense = New CheckBox()
        nsGrid = New NumericUpDown()
        Label3 = New Label()
        cmdFlrCeil = New Button()
        cmdPickFlrCeil = New Button()
        cmdCancel = New Button()
        GroupBox2 = New GroupBox()
        GroupBox3 = New GroupBox()
        HelpProvider1 = New HelpProvider()
        GroupBox4 = New GroupBox()
        GroupBox5 = New GroupBox()
        Label4 = New Label()
        tbSep = New TextBox()
        CType(spTol, ComponentModel.ISupportInitialize).BeginInit()
        GroupBox1.SuspendLayout()
        CType(nsGrid, ComponentModel.ISupportInitialize).BeginInit()
        GroupBox2.SuspendLayout()
        GroupBox3.SuspendLayout()
        GroupBox4.SuspendLayout()
        GroupBox5.SuspendLayout()
        SuspendLayout()
        ' 
        ' rbSeq
        ' 
        rbSeq.AutoSize = True
        rbSeq.Location = New Point(13, 19)
        rbSeq.Name = "rbSeq"
        rbSeq.Size = New Size(75, 17)
        rbSeq.TabIndex = 0
        rbSeq.TabStop = True
        rbSeq.Text = "Sequential"
        ToolTip1.SetToolTip(rbSeq, "Assign walls to parameters sequentially, starting from North, in a clockwise direction")
        rbSeq.UseVisualStyleBackColor = True
        ' 
        ' rbNorth
        ' 
        rbNorth.AutoSize = True
        rbNorth.Location = New Point(13, 49)
        rbNorth.Name = "rbNorth"
        rbNorth.Size = New Size(143, 17)
        rbNorth.TabIndex = 1
        rbNorth.TabStop = True
        rbNorth.Text = "North, South, East, West"
        ToolTip1.SetToolTip(rbNorth, "Assign main walls to North, South, etc parameters")
        rbNorth.UseVisualStyleBackColor = True
        ' 
        ' spTol
        ' 
        spTol.Location = New Point(85, 36)
        spTol.Maximum = New Decimal(New Integer() {45, 0, 0, 0})
        spTol.Name = "spTol"
        spTol.Size = New Size(55, 20)
        spTol.TabIndex = 2
        ToolTip1.SetToolTip(spTol, "Angle tolerance for determining major walls orientation")
        spTol.Value = New Decimal(New Integer() {5, 0, 0, 0})
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Location = New Point(6, 20)
        Label1.Name = "Label1"
        Label1.Size = New Size(134, 13)
        Label1.TabIndex = 3
        Label1.Text = "Wall Angle Tolerance Step"
        ToolTip1.SetToolTip(Label1, "Tolerance to determine what is a north wall")
        ' 
        ' cmdOK
        ' 
        cmdOK.DialogResult = DialogResult.OK
        cmdOK.Location = New Point(272, 297)
        cmdOK.Name = "cmdOK"
        cmdOK.Size = New Size(75, 23)
        cmdOK.TabIndex = 4
        cmdOK.Text = "Process All"
        ToolTip1.SetToolTip(cmdOK, "Assign finish values to room parameters")
        cmdOK.UseVisualStyleBackColor = True
        ' 
        ' cbMark
        ' 
        cbMark.AutoSize = True
        cbMark.Location = New Point(23, 17)
        cbMark.Name = "cbMark"
        cbMark.Size = New Size(90, 17)
        cbMark.TabIndex = 5
        cbMark.Text = "Material Mark"
        ToolTip1.SetToolTip(cbMark, "Assign material mark to room parameter")
        cbMark.UseVisualStyleBackColor = True
        ' 
        ' cbDesc
        ' 
        cbDesc.AutoSize = True
        cbDesc.Location = New Point(23, 36)
        cbDesc.Name = "cbDesc"
        cbDesc.Size = New Size(119, 17)
        cbDesc.TabIndex = 6
        cbDesc.Text = "Material Description"
        ToolTip1.SetToolTip(cbDesc, "Assign material description to room parameter")
        cbDesc.UseVisualStyleBackColor = True
        ' 
        ' cmdRoom
        ' 
        cmdRoom.DialogResult = DialogResult.OK
        cmdRoom.Location = New Point(255, 109)
        cmdRoom.Name = "cmdRoom"
        cmdRoom.Size = New Size(92, 23)
        cmdRoom.TabIndex = 8
        cmdRoom.Text = "Process Room"
        ToolTip1.SetToolTip(cmdRoom, "Assign finish values to room parameters")
        cmdRoom.UseVisualStyleBackColor = True
        ' 
        ' rbArea
        ' 
        rbArea.AutoSize = True
        rbArea.Location = New Point(14, 19)
        rbArea.Name = "rbArea"
        rbArea.Size = New Size(47, 17)
        rbArea.TabIndex = 9
        rbArea.TabStop = True
        rbArea.Text = "Area"
        ToolTip1.SetToolTip(rbArea, "Main walls are those of largest area")
        rbArea.UseVisualStyleBackColor = True
        ' 
        ' rbExtent
        ' 
        rbExtent.AutoSize = True
        rbExtent.Location = New Point(14, 48)
        rbExtent.Name = "rbExtent"
        rbExtent.Size = New Size(55, 17)
        rbExtent.TabIndex = 10
        rbExtent.TabStop = True
        rbExtent.Text = "Extent"
        ToolTip1.SetToolTip(rbExtent, "Main walls are those furthest North, East, etc.")
        rbExtent.UseVisualStyleBackColor = True
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(rbArea)
        GroupBox1.Controls.Add(rbExtent)
        GroupBox1.Location = New Point(15, 103)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Size(169, 80)
        GroupBox1.TabIndex = 11
        GroupBox1.TabStop = False
        GroupBox1.Text = "Main Wall Determined By"
        ToolTip1.SetToolTip(GroupBox1, "Determine main wall by")
        ' 
        ' cmdNorth
        ' 
        cmdNorth.DialogResult = DialogResult.OK
        cmdNorth.Location = New Point(378, 150)
        cmdNorth.Name = "cmdNorth"
        cmdNorth.Size = New Size(106, 23)
        cmdNorth.TabIndex = 14
        cmdNorth.Text = "Assign North Wall"
        ToolTip1.SetToolTip(cmdNorth, "Manually Assign North Wall Material")
        cmdNorth.UseVisualStyleBackColor = True
        ' 
        ' cmdEast
        ' 
        cmdEast.DialogResult = DialogResult.OK
        cmdEast.Location = New Point(378, 175)
        cmdEast.Name = "cmdEast"
        cmdEast.Size = New Size(106, 23)
        cmdEast.TabIndex = 15
        cmdEast.Text = "Assign East Wall"
        ToolTip1.SetToolTip(cmdEast, "Manually Assign East Wall Material")
        cmdEast.UseVisualStyleBackColor = True
        ' 
        ' cmdSouth
        ' 
        cmdSouth.DialogResult = DialogResult.OK
        cmdSouth.Location = New Point(378, 200)
        cmdSouth.Name = "cmdSouth"
        cmdSouth.Size = New Size(106, 23)
        cmdSouth.TabIndex = 16
        cmdSouth.Text = "Assign South Wall"
        ToolTip1.SetToolTip(cmdSouth, "Manually Assign South Wall Material")
        cmdSouth.UseVisualStyleBackColor = True
        ' 
        ' cmdWest
        ' 
        cmdWest.DialogResult = DialogResult.OK
        cmdWest.Location = New Point(378, 225)
        cmdWest.Name = "cmdWest"
        cmdWest.Size = New Size(106, 23)
        cmdWest.TabIndex = 17
        cmdWest.Text = "Assign West Wall"
        ToolTip1.SetToolTip(cmdWest, "Manually Assign West Wall Material")
        cmdWest.UseVisualStyleBackColor = True
        ' 
        ' cmdIgnore
        ' 
        cmdIgnore.DialogResult = DialogResult.OK
        cmdIgnore.Location = New Point(378, 273)
        cmdIgnore.Name = "cmdIgnore"
        cmdIgnore.Size = New Size(106, 23)
        cmdIgnore.TabIndex = 18
        cmdIgnore.Text = "Ignore Room"
        ToolTip1.SetToolTip(cmdIgnore, "Ignore room when processing. Set DisableFinishUpdate_ZentaDex to True")
        cmdIgnore.UseVisualStyleBackColor = True
        ' 
        ' cmdNoIgnore
        ' 
        cmdNoIgnore.DialogResult = DialogResult.OK
        cmdNoIgnore.Location = New Point(378, 297)
        cmdNoIgnore.Name = "cmdNoIgnore"
        cmdNoIgnore.Size = New Size(106, 23)
        cmdNoIgnore.TabIndex = 19
        cmdNoIgnore.Text = "Include Room"
        ToolTip1.SetToolTip(cmdNoIgnore, "Include room for processing. Sets DisableFinishUpdate_ZentaDex to false")
        cmdNoIgnore.UseVisualStyleBackColor = True
        ' 
        ' Button1
        ' 
        Button1.Location = New Point(317, 165)
        Button1.Name = "Button1"
        Button1.Size = New Size(30, 23)
        Button1.TabIndex = 20
        Button1.Text = ">>"
        ToolTip1.SetToolTip(Button1, "Hide/Reveal commands")
        Button1.UseVisualStyleBackColor = True
        ' 
        ' cmdSequence
        ' 
        cmdSequence.DialogResult = DialogResult.OK
        cmdSequence.Location = New Point(378, 12)
        cmdSequence.Name = "cmdSequence"
        cmdSequence.Size = New Size(106, 23)
        cmdSequence.TabIndex = 21
        cmdSequence.Text = "Pick Sequential"
        ToolTip1.SetToolTip(cmdSequence, "Manually pick walls in sequential order")
        cmdSequence.UseVisualStyleBackColor = True
        ' 
        ' cmdNESW
        ' 
        cmdNESW.DialogResult = DialogResult.OK
        cmdNESW.Location = New Point(378, 41)
        cmdNESW.Name = "cmdNESW"
        cmdNESW.Size = New Size(106, 23)
        cmdNESW.TabIndex = 22
        cmdNESW.Text = "Pick NESW"
        ToolTip1.SetToolTip(cmdNESW, "Manually pick walls in NESW order")
        cmdNESW.UseVisualStyleBackColor = True
        ' 
        ' cbCols
        ' 
        cbCols.AutoSize = True
        cbCols.Location = New Point(6, 101)
        cbCols.Name = "cbCols"
        cbCols.Size = New Size(99, 17)
        cbCols.TabIndex = 23
        cbCols.Text = "Ignore Columns"
        ToolTip1.SetToolTip(cbCols, "Do not report on column materials")
        cbCols.UseVisualStyleBackColor = True
        ' 
        ' tbMinLength
        ' 
        tbMinLength.Location = New Point(85, 75)
        tbMinLength.Name = "tbMinLength"
        tbMinLength.Size = New Size(55, 20)
        tbMinLength.TabIndex = 24
        tbMinLength.Text = "200"
        ToolTip1.SetToolTip(tbMinLength, "Minimum Wall Length to report on")
        ' 
        ' Label2
        ' 
        Label2.AutoSize = True
        Label2.Location = New Point(6, 59)
        Label2.Name = "Label2"
        Label2.Size = New Size(108, 13)
        Label2.TabIndex = 25
        Label2.Text = "Minimum Wall Length"
        ToolTip1.SetToolTip(Label2, "Tolerance to determine what is a north wall")
        ' 
        ' cmdRmInfo
        ' 
        cmdRmInfo.DialogResult = DialogResult.OK
        cmdRmInfo.Location = New Point(255, 137)
        cmdRmInfo.Name = "cmdRmInfo"
        cmdRmInfo.Size = New Size(92, 23)
        cmdRmInfo.TabIndex = 27
        cmdRmInfo.Text = "Room Info"
        ToolTip1.SetToolTip(cmdRmInfo, "Display room information")
        cmdRmInfo.UseVisualStyleBackColor = True
        ' 
        ' cbIntense
        ' 
        cbIntense.AutoSize = True
        cbIntense.Location = New Point(23, 50)
        cbIntense.Name = "cbIntense"
        cbIntense.Size = New Size(116, 17)
        cbIntense.TabIndex = 26
        cbIntense.Text = "Intense Processing"
        ToolTip1.SetToolTip(cbIntense, "Use intense processing to determine all room" & vbCrLf & "floor and ceiling finishes. A grid of points " & vbCrLf & "will be used to check for small pieces of ceiling" & vbCrLf & "and floor.")
        cbIntense.UseVisualStyleBackColor = True
        ' 
        ' nsGrid
        ' 
        nsGrid.Location = New Point(73, 71)
        nsGrid.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        nsGrid.Name = "nsGrid"
        nsGrid.Size = New Size(55, 20)
        nsGrid.TabIndex = 26
        ToolTip1.SetToolTip(nsGrid, resources.GetString("nsGrid.ToolTip"))
        nsGrid.Value = New Decimal(New Integer() {5, 0, 0, 0})
        ' 
        ' Label3
        ' 
        Label3.AutoSize = True
        Label3.Location = New Point(20, 74)
        Label3.Name = "Label3"
        Label3.Size = New Size(26, 13)
        Label3.TabIndex = 26
        Label3.Text = "Grid"
        ToolTip1.SetToolTip(Label3, "Tolerance to determine what is a north wall")
        ' 
        ' cmdFlrCeil
        ' 
        cmdFlrCeil.DialogResult = DialogResult.OK
        cmdFlrCeil.Location = New Point(22, 21)
        cmdFlrCeil.Name = "cmdFlrCeil"
        cmdFlrCeil.Size = New Size(106, 23)
        cmdFlrCeil.TabIndex = 29
        cmdFlrCeil.Text = "Floor Ceiling"
        ToolTip1.SetToolTip(cmdFlrCeil, "Pick a room to have floor and ceiling " & vbCrLf & "parameters AUTOMATICALLY assigned. Wall finishes will" & vbCrLf & "not be affected.")
        cmdFlrCeil.UseVisualStyleBackColor = True
        ' 
        ' cmdPickFlrCeil
        ' 
        cmdPickFlrCeil.DialogResult = DialogResult.OK
        cmdPickFlrCeil.Location = New Point(380, 74)
        cmdPickFlrCeil.Name = "cmdPickFlrCeil"
        cmdPickFlrCeil.Size = New Size(106, 23)
        cmdPickFlrCeil.TabIndex = 30
        cmdPickFlrCeil.Text = "Pick Floor / Ceil"
        ToolTip1.SetToolTip(cmdPickFlrCeil, resources.GetString("cmdPickFlrCeil.ToolTip"))
        cmdPickFlrCeil.UseVisualStyleBackColor = True
        ' 
        ' cmdCancel
        ' 
        cmdCancel.DialogResult = DialogResult.Cancel
        cmdCancel.Location = New Point(201, 297)
        cmdCancel.Name = "cmdCancel"
        cmdCancel.Size = New Size(65, 23)
        cmdCancel.TabIndex = 7
        cmdCancel.Text = "Cancel"
        cmdCancel.UseVisualStyleBackColor = True
        ' 
        ' GroupBox2
        ' 
        GroupBox2.Controls.Add(rbSeq)
        GroupBox2.Controls.Add(rbNorth)
        GroupBox2.Location = New Point(14, 17)
        GroupBox2.Name = "GroupBox2"
        GroupBox2.Size = New Size(168, 80)
        GroupBox2.TabIndex = 12
        GroupBox2.TabStop = False
        GroupBox2.Text = "Sequence type"
        ' 
        ' GroupBox3
        ' 
        GroupBox3.Controls.Add(tbSep)
        GroupBox3.Controls.Add(Label4)
        GroupBox3.Controls.Add(cbMark)
        GroupBox3.Controls.Add(cbDesc)
        GroupBox3.Location = New Point(201, 17)
        GroupBox3.Name = "GroupBox3"
        GroupBox3.Size = New Size(146, 80)
        GroupBox3.TabIndex = 13
        GroupBox3.TabStop = False
        GroupBox3.Text = "Report parameters"
        ' 
        ' HelpProvider1
        ' 
        HelpProvider1.HelpNamespace = ""
        ' 
        ' GroupBox4
        ' 
        GroupBox4.Controls.Add(Label1)
        GroupBox4.Controls.Add(cbCols)
        GroupBox4.Controls.Add(tbMinLength)
        GroupBox4.Controls.Add(Label2)
        GroupBox4.Controls.Add(spTol)
        GroupBox4.Location = New Point(13, 189)
        GroupBox4.Name = "GroupBox4"
        GroupBox4.Size = New Size(171, 131)
        GroupBox4.TabIndex = 26
        GroupBox4.TabStop = False
        GroupBox4.Text = "Options"
        ' 
        ' GroupBox5
        ' 
        GroupBox5.Controls.Add(Label3)
        GroupBox5.Controls.Add(cmdFlrCeil)
        GroupBox5.Controls.Add(nsGrid)
        GroupBox5.Controls.Add(cbIntense)
        GroupBox5.Location = New Point(201, 190)
        GroupBox5.Name = "GroupBox5"
        GroupBox5.Size = New Size(146, 100)
        GroupBox5.TabIndex = 28
        GroupBox5.TabStop = False
        GroupBox5.Text = "Floor Ceiling Options"
        ' 
        ' Label4
        ' 
        Label4.AutoSize = True
        Label4.Location = New Point(20, 56)
        Label4.Name = "Label4"
        Label4.Size = New Size(53, 13)
        Label4.TabIndex = 30
        Label4.Text = "Seperator"
        ToolTip1.SetToolTip(Label4, "Tolerance to determine what is a north wall")
        ' 
        ' tbSep
        ' 
        tbSep.Location = New Point(80, 56)
        tbSep.Name = "tbSep"
        tbSep.Size = New Size(59, 20)
        tbSep.TabIndex = 31
        tbSep.Text = " - "
        ' 
        ' WallFinishesForm
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        CancelButton = cmdCancel
        ClientSize = New Size(498, 334)
        Controls.Add(cmdPickFlrCeil)
        Controls.Add(GroupBox5)
        Controls.Add(cmdRmInfo)
        Controls.Add(GroupBox4)
        Controls.Add(cmdNESW)
        Controls.Add(cmdSequence)
        Controls.Add(Button1)
        Controls.Add(cmdNoIgnore)
        Controls.Add(cmdIgnore)
        Controls.Add(cmdWest)
        Controls.Add(cmdSouth)
        Controls.Add(cmdEast)
        Controls.Add(cmdNorth)
        Controls.Add(GroupBox3)
        Controls.Add(GroupBox2)
        Controls.Add(GroupBox1)
        Controls.Add(cmdRoom)
        Controls.Add(cmdCancel)
        Controls.Add(cmdOK)
        HelpButton = True
        HelpProvider1.SetHelpKeyword(Me, "ASSIGN ROOM FINISHES")
        HelpProvider1.SetHelpNavigator(Me, HelpNavigator.KeywordIndex)
        MaximizeBox = False
        MinimizeBox = False
        Name = "WallFinishesForm"
        HelpProvider1.SetShowHelp(Me, True)
        Text = "Assign Room Finishes"
        ToolTip1.SetToolTip(Me, "Assign wall /floor finishes to rooms")
        CType(spTol, ComponentModel.ISupportInitialize).EndInit()
        GroupBox1.ResumeLayout(False)
        GroupBox1.PerformLayout()
        CType(nsGrid, ComponentModel.ISupportInitialize).EndInit()
        GroupBox2.ResumeLayout(False)
        GroupBox2.PerformLayout()
        GroupBox3.ResumeLayout(False)
        GroupBox3.PerformLayout()
        GroupBox4.ResumeLayout(False)
        GroupBox4.PerformLayout()
        GroupBox5.ResumeLayout(False)
        GroupBox5.PerformLayout()
        ResumeLayout(False)
    End Sub
    Friend WithEvents rbSeq As RadioButton
    Friend WithEvents rbNorth As RadioButton
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents spTol As NumericUpDown
    Friend WithEvents Label1 As Label
    Friend WithEvents cmdOK As Button
    Friend WithEvents cbMark As CheckBox
    Friend WithEvents cbDesc As CheckBox
    Friend WithEvents cmdCancel As Button
    Friend WithEvents cmdRoom As Button
    Friend WithEvents rbArea As RadioButton
    Friend WithEvents rbExtent As RadioButton
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents cmdNorth As Button
    Friend WithEvents cmdEast As Button
    Friend WithEvents cmdSouth As Button
    Friend WithEvents cmdWest As Button
    Friend WithEvents cmdIgnore As Button
    Friend WithEvents cmdNoIgnore As Button
    Friend WithEvents Button1 As Button
    Friend WithEvents cmdSequence As Button
    Friend WithEvents cmdNESW As Button
    Friend WithEvents cbCols As CheckBox
    Friend WithEvents tbMinLength As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents cmdRmInfo As Button
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents Label3 As Label
    Friend WithEvents nsGrid As NumericUpDown
    Friend WithEvents cbIntense As CheckBox
    Friend WithEvents cmdFlrCeil As Button
    Friend WithEvents cmdPickFlrCeil As Button
    Friend WithEvents tbSep As TextBox
    Friend WithEvents Label4 As Label
End Class
