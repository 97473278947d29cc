<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RenumRoomsform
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RenumRoomsform))
        Me.tbPrefix = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.rbSig1 = New System.Windows.Forms.RadioButton()
        Me.rbSig2 = New System.Windows.Forms.RadioButton()
        Me.rbSig3 = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tbStart = New System.Windows.Forms.TextBox()
        Me.cmdModify = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbSuf = New System.Windows.Forms.TextBox()
        Me.cbDoors = New System.Windows.Forms.CheckBox()
        Me.cbWindows = New System.Windows.Forms.CheckBox()
        Me.cbViews = New System.Windows.Forms.CheckBox()
        Me.cbNotes = New System.Windows.Forms.CheckBox()
        Me.cmdSelPar = New System.Windows.Forms.Button()
        Me.tbParameter = New System.Windows.Forms.TextBox()
        Me.cbMatchTypeName = New System.Windows.Forms.CheckBox()
        Me.cmdModByLine = New System.Windows.Forms.Button()
        Me.cmdByLineSeries = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'tbPrefix
        '
        Me.tbPrefix.Location = New System.Drawing.Point(27, 45)
        Me.tbPrefix.Name = "tbPrefix"
        Me.tbPrefix.Size = New System.Drawing.Size(100, 20)
        Me.tbPrefix.TabIndex = 0
        Me.tbPrefix.Text = "G."
        Me.ToolTip1.SetToolTip(Me.tbPrefix, "Prefix numbers with this")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(24, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(33, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Prefix"
        '
        'rbSig1
        '
        Me.rbSig1.AutoSize = True
        Me.rbSig1.Location = New System.Drawing.Point(160, 45)
        Me.rbSig1.Name = "rbSig1"
        Me.rbSig1.Size = New System.Drawing.Size(31, 17)
        Me.rbSig1.TabIndex = 2
        Me.rbSig1.Text = "1"
        Me.ToolTip1.SetToolTip(Me.rbSig1, "Set number to one place")
        Me.rbSig1.UseVisualStyleBackColor = True
        '
        'rbSig2
        '
        Me.rbSig2.AutoSize = True
        Me.rbSig2.Checked = True
        Me.rbSig2.Location = New System.Drawing.Point(160, 69)
        Me.rbSig2.Name = "rbSig2"
        Me.rbSig2.Size = New System.Drawing.Size(31, 17)
        Me.rbSig2.TabIndex = 3
        Me.rbSig2.TabStop = True
        Me.rbSig2.Text = "2"
        Me.ToolTip1.SetToolTip(Me.rbSig2, "Add a 0 for numbers below 10")
        Me.rbSig2.UseVisualStyleBackColor = True
        '
        'rbSig3
        '
        Me.rbSig3.AutoSize = True
        Me.rbSig3.Location = New System.Drawing.Point(160, 93)
        Me.rbSig3.Name = "rbSig3"
        Me.rbSig3.Size = New System.Drawing.Size(31, 17)
        Me.rbSig3.TabIndex = 4
        Me.rbSig3.Text = "3"
        Me.ToolTip1.SetToolTip(Me.rbSig3, "Add 0's for numbers below 100")
        Me.rbSig3.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(24, 88)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(112, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Start Number / Letters"
        Me.ToolTip1.SetToolTip(Me.Label2, "Enter your starting number or letter")
        '
        'tbStart
        '
        Me.tbStart.Location = New System.Drawing.Point(27, 113)
        Me.tbStart.Name = "tbStart"
        Me.tbStart.Size = New System.Drawing.Size(100, 20)
        Me.tbStart.TabIndex = 5
        Me.tbStart.Text = "1"
        Me.ToolTip1.SetToolTip(Me.tbStart, "Start numbering from ")
        '
        'cmdModify
        '
        Me.cmdModify.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdModify.Location = New System.Drawing.Point(280, 220)
        Me.cmdModify.Name = "cmdModify"
        Me.cmdModify.Size = New System.Drawing.Size(100, 23)
        Me.cmdModify.TabIndex = 7
        Me.cmdModify.Text = "ReNumber"
        Me.cmdModify.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(280, 191)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(100, 23)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(157, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(79, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Number Places"
        '
        'tbSuf
        '
        Me.tbSuf.Location = New System.Drawing.Point(27, 179)
        Me.tbSuf.Name = "tbSuf"
        Me.tbSuf.Size = New System.Drawing.Size(100, 20)
        Me.tbSuf.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.tbSuf, "Suffix numbers with this")
        '
        'cbDoors
        '
        Me.cbDoors.AutoSize = True
        Me.cbDoors.Location = New System.Drawing.Point(280, 47)
        Me.cbDoors.Name = "cbDoors"
        Me.cbDoors.Size = New System.Drawing.Size(54, 17)
        Me.cbDoors.TabIndex = 12
        Me.cbDoors.Text = "Doors"
        Me.ToolTip1.SetToolTip(Me.cbDoors, "Update associated doors that have room numbers included in their mark")
        Me.cbDoors.UseVisualStyleBackColor = True
        '
        'cbWindows
        '
        Me.cbWindows.AutoSize = True
        Me.cbWindows.Location = New System.Drawing.Point(280, 70)
        Me.cbWindows.Name = "cbWindows"
        Me.cbWindows.Size = New System.Drawing.Size(70, 17)
        Me.cbWindows.TabIndex = 14
        Me.cbWindows.Text = "Windows"
        Me.ToolTip1.SetToolTip(Me.cbWindows, "Update associated windows that have room numbers included in their mark")
        Me.cbWindows.UseVisualStyleBackColor = True
        '
        'cbViews
        '
        Me.cbViews.AutoSize = True
        Me.cbViews.Location = New System.Drawing.Point(280, 93)
        Me.cbViews.Name = "cbViews"
        Me.cbViews.Size = New System.Drawing.Size(54, 17)
        Me.cbViews.TabIndex = 15
        Me.cbViews.Text = "Views"
        Me.ToolTip1.SetToolTip(Me.cbViews, "Update associated views that have room numbers included in their Name or Title o" &
        "n Sheet")
        Me.cbViews.UseVisualStyleBackColor = True
        '
        'cbNotes
        '
        Me.cbNotes.AutoSize = True
        Me.cbNotes.Location = New System.Drawing.Point(280, 116)
        Me.cbNotes.Name = "cbNotes"
        Me.cbNotes.Size = New System.Drawing.Size(54, 17)
        Me.cbNotes.TabIndex = 16
        Me.cbNotes.Text = "Notes"
        Me.ToolTip1.SetToolTip(Me.cbNotes, "Update text that has the room number as part of its text. Use this with care.")
        Me.cbNotes.UseVisualStyleBackColor = True
        '
        'cmdSelPar
        '
        Me.cmdSelPar.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdSelPar.Location = New System.Drawing.Point(280, 73)
        Me.cmdSelPar.Name = "cmdSelPar"
        Me.cmdSelPar.Size = New System.Drawing.Size(100, 23)
        Me.cmdSelPar.TabIndex = 33
        Me.cmdSelPar.Text = "Set Parameter"
        Me.ToolTip1.SetToolTip(Me.cmdSelPar, "Select the parameter to be used for renumbering")
        Me.cmdSelPar.UseVisualStyleBackColor = True
        '
        'tbParameter
        '
        Me.tbParameter.Location = New System.Drawing.Point(280, 45)
        Me.tbParameter.Name = "tbParameter"
        Me.tbParameter.Size = New System.Drawing.Size(100, 20)
        Me.tbParameter.TabIndex = 32
        Me.tbParameter.Text = "Mark"
        Me.ToolTip1.SetToolTip(Me.tbParameter, "Parameter to be used for renumbering")
        '
        'cbMatchTypeName
        '
        Me.cbMatchTypeName.AutoSize = True
        Me.cbMatchTypeName.Location = New System.Drawing.Point(160, 223)
        Me.cbMatchTypeName.Name = "cbMatchTypeName"
        Me.cbMatchTypeName.Size = New System.Drawing.Size(109, 17)
        Me.cbMatchTypeName.TabIndex = 35
        Me.cbMatchTypeName.Text = "Restrict Selection"
        Me.ToolTip1.SetToolTip(Me.cbMatchTypeName, resources.GetString("cbMatchTypeName.ToolTip"))
        Me.cbMatchTypeName.UseVisualStyleBackColor = True
        '
        'cmdModByLine
        '
        Me.cmdModByLine.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdModByLine.Location = New System.Drawing.Point(280, 116)
        Me.cmdModByLine.Name = "cmdModByLine"
        Me.cmdModByLine.Size = New System.Drawing.Size(100, 23)
        Me.cmdModByLine.TabIndex = 36
        Me.cmdModByLine.Text = "By Points"
        Me.ToolTip1.SetToolTip(Me.cmdModByLine, "Select items by picking two points")
        Me.cmdModByLine.UseVisualStyleBackColor = True
        '
        'cmdByLineSeries
        '
        Me.cmdByLineSeries.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdByLineSeries.Location = New System.Drawing.Point(280, 145)
        Me.cmdByLineSeries.Name = "cmdByLineSeries"
        Me.cmdByLineSeries.Size = New System.Drawing.Size(100, 23)
        Me.cmdByLineSeries.TabIndex = 37
        Me.cmdByLineSeries.Text = "By Line"
        Me.ToolTip1.SetToolTip(Me.cmdByLineSeries, "Select items by picking an existing line string")
        Me.cmdByLineSeries.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(24, 155)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(33, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Suffix"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(277, 20)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(87, 13)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Associated Items"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(280, 21)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(94, 13)
        Me.Label6.TabIndex = 34
        Me.Label6.Text = "Number parameter"
        '
        'RenumRoomsform
        '
        Me.AcceptButton = Me.cmdModify
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(399, 252)
        Me.Controls.Add(Me.cmdByLineSeries)
        Me.Controls.Add(Me.cmdModByLine)
        Me.Controls.Add(Me.cbMatchTypeName)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cmdSelPar)
        Me.Controls.Add(Me.tbParameter)
        Me.Controls.Add(Me.cbNotes)
        Me.Controls.Add(Me.cbViews)
        Me.Controls.Add(Me.cbWindows)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cbDoors)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.tbSuf)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdModify)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.tbStart)
        Me.Controls.Add(Me.rbSig3)
        Me.Controls.Add(Me.rbSig2)
        Me.Controls.Add(Me.rbSig1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbPrefix)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "RENUMBER ROOMS")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RenumRoomsform"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "ZentaDex - Renumber Rooms"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents tbPrefix As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents rbSig1 As System.Windows.Forms.RadioButton
    Friend WithEvents rbSig2 As System.Windows.Forms.RadioButton
    Friend WithEvents rbSig3 As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbStart As System.Windows.Forms.TextBox
    Friend WithEvents cmdModify As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbSuf As System.Windows.Forms.TextBox
    Friend WithEvents cbDoors As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cbWindows As System.Windows.Forms.CheckBox
    Friend WithEvents cbViews As System.Windows.Forms.CheckBox
    Friend WithEvents cbNotes As Windows.Forms.CheckBox
    Friend WithEvents Label6 As Windows.Forms.Label
    Friend WithEvents cmdSelPar As Windows.Forms.Button
    Friend WithEvents tbParameter As Windows.Forms.TextBox
    Friend WithEvents cbMatchTypeName As Windows.Forms.CheckBox
    Friend WithEvents cmdModByLine As Windows.Forms.Button
    Friend WithEvents cmdByLineSeries As Windows.Forms.Button
End Class
