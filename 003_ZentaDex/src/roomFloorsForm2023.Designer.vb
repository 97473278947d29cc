<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class roomFloorsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(roomFloorsForm))
        Me.cmdPick = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.comboFloors = New System.Windows.Forms.ComboBox()
        Me.comboFinish = New System.Windows.Forms.ComboBox()
        Me.tbOffset = New System.Windows.Forms.TextBox()
        Me.cbDoors = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbOffsetbyThickness = New System.Windows.Forms.CheckBox()
        Me.cmdAllRooms = New System.Windows.Forms.Button()
        Me.cbUseRoomFloor = New System.Windows.Forms.CheckBox()
        Me.cbUseDefaultFloor = New System.Windows.Forms.CheckBox()
        Me.cmdAllInView = New System.Windows.Forms.Button()
        Me.cbRoomNum = New System.Windows.Forms.CheckBox()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SelectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectNoneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdPick
        '
        Me.cmdPick.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdPick.Location = New System.Drawing.Point(269, 265)
        Me.cmdPick.Name = "cmdPick"
        Me.cmdPick.Size = New System.Drawing.Size(95, 23)
        Me.cmdPick.TabIndex = 1
        Me.cmdPick.Text = "Pick && Create"
        Me.ToolTip1.SetToolTip(Me.cmdPick, "Create a Floor for the selected rooms")
        Me.cmdPick.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(269, 234)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(95, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'comboFloors
        '
        Me.comboFloors.FormattingEnabled = True
        Me.comboFloors.Location = New System.Drawing.Point(155, 20)
        Me.comboFloors.Margin = New System.Windows.Forms.Padding(2)
        Me.comboFloors.Name = "comboFloors"
        Me.comboFloors.Size = New System.Drawing.Size(210, 21)
        Me.comboFloors.Sorted = True
        Me.comboFloors.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.comboFloors, "Parameter to use for colouring the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "created Floors.")
        '
        'comboFinish
        '
        Me.comboFinish.FormattingEnabled = True
        Me.comboFinish.Location = New System.Drawing.Point(156, 135)
        Me.comboFinish.Margin = New System.Windows.Forms.Padding(2)
        Me.comboFinish.Name = "comboFinish"
        Me.comboFinish.Size = New System.Drawing.Size(210, 21)
        Me.comboFinish.Sorted = True
        Me.comboFinish.TabIndex = 22
        Me.ToolTip1.SetToolTip(Me.comboFinish, "Room perimeter extends to this Wall Face")
        '
        'tbOffset
        '
        Me.tbOffset.Location = New System.Drawing.Point(156, 175)
        Me.tbOffset.Name = "tbOffset"
        Me.tbOffset.Size = New System.Drawing.Size(95, 20)
        Me.tbOffset.TabIndex = 19
        Me.ToolTip1.SetToolTip(Me.tbOffset, "By default floors are created on the" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "same level as the room an" &
        "d extended DOWN." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Use this value to " &
        "offset the floor above or" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "below the room base level.")
        '
        'cbDoors
        '
        Me.cbDoors.AutoSize = True
        Me.cbDoors.Location = New System.Drawing.Point(271, 201)
        Me.cbDoors.Name = "cbDoors"
        Me.cbDoors.Size = New System.Drawing.Size(95, 17)
        Me.cbDoors.TabIndex = 20
        Me.cbDoors.Text = "Allow for doors"
        Me.ToolTip1.SetToolTip(Me.cbDoors, "Extend floors into door inserts." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) &
        Global.Microsoft.VisualBasic.ChrW(10) & "The inset is to the middle of the wall.")
        Me.cbDoors.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(21, 138)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(87, 13)
        Me.Label1.TabIndex = 21
        Me.Label1.Text = "Wall Face to use"
        Me.ToolTip1.SetToolTip(Me.Label1, "Ideally use the finish face of walls")
        '
        'cbOffsetbyThickness
        '
        Me.cbOffsetbyThickness.AutoSize = True
        Me.cbOffsetbyThickness.Location = New System.Drawing.Point(271, 177)
        Me.cbOffsetbyThickness.Name = "cbOffsetbyThickness"
        Me.cbOffsetbyThickness.Size = New System.Drawing.Size(93, 17)
        Me.cbOffsetbyThickness.TabIndex = 23
        Me.cbOffsetbyThickness.Text = "Use thickness"
        Me.ToolTip1.SetToolTip(Me.cbOffsetbyThickness, "Use the thickness of the floor type" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "as the offset.")
        Me.cbOffsetbyThickness.UseVisualStyleBackColor = True
        '
        'cmdAllRooms
        '
        Me.cmdAllRooms.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdAllRooms.Location = New System.Drawing.Point(35, 265)
        Me.cmdAllRooms.Name = "cmdAllRooms"
        Me.cmdAllRooms.Size = New System.Drawing.Size(95, 23)
        Me.cmdAllRooms.TabIndex = 24
        Me.cmdAllRooms.Text = "All Rooms"
        Me.ToolTip1.SetToolTip(Me.cmdAllRooms, resources.GetString("cmdAllRooms.ToolTip"))
        Me.cmdAllRooms.UseVisualStyleBackColor = True
        '
        'cbUseRoomFloor
        '
        Me.cbUseRoomFloor.AutoSize = True
        Me.cbUseRoomFloor.Location = New System.Drawing.Point(155, 51)
        Me.cbUseRoomFloor.Name = "cbUseRoomFloor"
        Me.cbUseRoomFloor.Size = New System.Drawing.Size(165, 17)
        Me.cbUseRoomFloor.TabIndex = 25
        Me.cbUseRoomFloor.Text = "Use Room 'Floor Finish' value"
        Me.ToolTip1.SetToolTip(Me.cbUseRoomFloor, "Use the value assigned to the Rooms" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "'Floor Finish' parameter to " &
        "create floors.")
        Me.cbUseRoomFloor.UseVisualStyleBackColor = True
        '
        'cbUseDefaultFloor
        '
        Me.cbUseDefaultFloor.AutoSize = True
        Me.cbUseDefaultFloor.Location = New System.Drawing.Point(155, 74)
        Me.cbUseDefaultFloor.Name = "cbUseDefaultFloor"
        Me.cbUseDefaultFloor.Size = New System.Drawing.Size(195, 17)
        Me.cbUseDefaultFloor.TabIndex = 26
        Me.cbUseDefaultFloor.Text = "Use Default 'Floor Type' if not found"
        Me.ToolTip1.SetToolTip(Me.cbUseDefaultFloor, resources.GetString("cbUseDefaultFloor.ToolTip"))
        Me.cbUseDefaultFloor.UseVisualStyleBackColor = True
        '
        'cmdAllInView
        '
        Me.cmdAllInView.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdAllInView.Location = New System.Drawing.Point(156, 265)
        Me.cmdAllInView.Name = "cmdAllInView"
        Me.cmdAllInView.Size = New System.Drawing.Size(95, 23)
        Me.cmdAllInView.TabIndex = 27
        Me.cmdAllInView.Text = "All In View"
        Me.ToolTip1.SetToolTip(Me.cmdAllInView, resources.GetString("cmdAllInView.ToolTip"))
        Me.cmdAllInView.UseVisualStyleBackColor = True
        '
        'cbRoomNum
        '
        Me.cbRoomNum.AutoSize = True
        Me.cbRoomNum.Location = New System.Drawing.Point(155, 97)
        Me.cbRoomNum.Name = "cbRoomNum"
        Me.cbRoomNum.Size = New System.Drawing.Size(128, 17)
        Me.cbRoomNum.TabIndex = 28
        Me.cbRoomNum.Text = "Assign Room Number"
        Me.ToolTip1.SetToolTip(Me.cbRoomNum, "Assign the room number to the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & """RoomNumber_ZentaDex"" paramet" &
        "er." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "If the RoomNu" &
        "mber_ZentaDex parameter does not" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "exist if will be created and assigne" &
        "d to the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Floors category. ")
        Me.cbRoomNum.UseVisualStyleBackColor = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectAllToolStripMenuItem, Me.SelectNoneToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(138, 48)
        '
        'SelectAllToolStripMenuItem
        '
        Me.SelectAllToolStripMenuItem.Name = "SelectAllToolStripMenuItem"
        Me.SelectAllToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.SelectAllToolStripMenuItem.Text = "Select All"
        '
        'SelectNoneToolStripMenuItem
        '
        Me.SelectNoneToolStripMenuItem.Name = "SelectNoneToolStripMenuItem"
        Me.SelectNoneToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.SelectNoneToolStripMenuItem.Text = "Select None"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(20, 20)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(57, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Floor Type"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(21, 182)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(109, 13)
        Me.Label4.TabIndex = 18
        Me.Label4.Text = "Offset from room level"
        '
        'roomFloorsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(384, 300)
        Me.Controls.Add(Me.cbRoomNum)
        Me.Controls.Add(Me.cmdAllInView)
        Me.Controls.Add(Me.cbUseDefaultFloor)
        Me.Controls.Add(Me.cbUseRoomFloor)
        Me.Controls.Add(Me.cmdAllRooms)
        Me.Controls.Add(Me.cbOffsetbyThickness)
        Me.Controls.Add(Me.comboFinish)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cbDoors)
        Me.Controls.Add(Me.tbOffset)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.comboFloors)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdPick)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "ROOM Floors")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "roomFloorsForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Room Floor Creation"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmdPick As Windows.Forms.Button
    Friend WithEvents HelpProvider1 As Windows.Forms.HelpProvider
    Friend WithEvents ToolTip1 As Windows.Forms.ToolTip
    Friend WithEvents cmdCancel As Windows.Forms.Button
    Friend WithEvents comboFloors As Windows.Forms.ComboBox
    Friend WithEvents Label2 As Windows.Forms.Label
    Friend WithEvents Label4 As Windows.Forms.Label
    Friend WithEvents ContextMenuStrip1 As Windows.Forms.ContextMenuStrip
    Friend WithEvents SelectAllToolStripMenuItem As Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectNoneToolStripMenuItem As Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbOffset As Windows.Forms.TextBox
    Friend WithEvents cbDoors As Windows.Forms.CheckBox
    Friend WithEvents Label1 As Windows.Forms.Label
    Friend WithEvents comboFinish As Windows.Forms.ComboBox
    Friend WithEvents cbOffsetbyThickness As Windows.Forms.CheckBox
    Friend WithEvents cmdAllRooms As Windows.Forms.Button
    Friend WithEvents cbUseRoomFloor As Windows.Forms.CheckBox
    Friend WithEvents cbUseDefaultFloor As Windows.Forms.CheckBox
    Friend WithEvents cmdAllInView As Windows.Forms.Button
    Friend WithEvents cbRoomNum As Windows.Forms.CheckBox
End Class
