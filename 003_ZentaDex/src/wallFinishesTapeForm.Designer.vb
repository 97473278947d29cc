<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wallFinishesTapeForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(wallFinishesTapeForm))
        Me.cmdTagAll = New System.Windows.Forms.Button()
        Me.cmdTag = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cbMulti = New System.Windows.Forms.CheckBox()
        Me.cbCreate = New System.Windows.Forms.CheckBox()
        Me.cbKeynote = New System.Windows.Forms.CheckBox()
        Me.cbSkipSplit = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tbOffset = New System.Windows.Forms.TextBox()
        Me.tbSep = New System.Windows.Forms.TextBox()
        Me.cmdUpdView = New System.Windows.Forms.Button()
        Me.cbDelete = New System.Windows.Forms.CheckBox()
        Me.cmdUpdAll = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbIncLinks = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'cmdTagAll
        '
        Me.cmdTagAll.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdTagAll.Location = New System.Drawing.Point(23, 8)
        Me.cmdTagAll.Name = "cmdTagAll"
        Me.cmdTagAll.Size = New System.Drawing.Size(120, 23)
        Me.cmdTagAll.TabIndex = 0
        Me.cmdTagAll.Text = "Apply Tape To All"
        Me.ToolTip1.SetToolTip(Me.cmdTagAll, "Apply Wall Finishes Tape to all rooms where" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "the wall has an assigned Mark or Keynote.")
        Me.cmdTagAll.UseVisualStyleBackColor = True
        '
        'cmdTag
        '
        Me.cmdTag.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdTag.Location = New System.Drawing.Point(23, 36)
        Me.cmdTag.Name = "cmdTag"
        Me.cmdTag.Size = New System.Drawing.Size(120, 23)
        Me.cmdTag.TabIndex = 1
        Me.cmdTag.Text = "Pick && Tape"
        Me.ToolTip1.SetToolTip(Me.cmdTag, "Apply Tape to selected Rooms")
        Me.cmdTag.UseVisualStyleBackColor = True
        '
        'cmdDelete
        '
        Me.cmdDelete.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdDelete.Location = New System.Drawing.Point(23, 368)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(120, 23)
        Me.cmdDelete.TabIndex = 2
        Me.cmdDelete.Text = "Delete All"
        Me.ToolTip1.SetToolTip(Me.cmdDelete, "Remove all Wall Finishes tape from this view")
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(23, 396)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(120, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cbMulti
        '
        Me.cbMulti.AutoSize = True
        Me.cbMulti.Checked = True
        Me.cbMulti.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbMulti.Location = New System.Drawing.Point(30, 67)
        Me.cbMulti.Name = "cbMulti"
        Me.cbMulti.Size = New System.Drawing.Size(68, 17)
        Me.cbMulti.TabIndex = 4
        Me.cbMulti.Text = "MultiLine"
        Me.ToolTip1.SetToolTip(Me.cbMulti, "Use the multi line family line_based_text-MulitLine.rfa" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "instead " & _
                "of line_based_text.rfa family. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This us" & _
                "es different colors for different codes.")
        Me.cbMulti.UseVisualStyleBackColor = True
        '
        'cbCreate
        '
        Me.cbCreate.AutoSize = True
        Me.cbCreate.Checked = True
        Me.cbCreate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbCreate.Location = New System.Drawing.Point(30, 90)
        Me.cbCreate.Name = "cbCreate"
        Me.cbCreate.Size = New System.Drawing.Size(89, 17)
        Me.cbCreate.TabIndex = 6
        Me.cbCreate.Text = "Create Types"
        Me.ToolTip1.SetToolTip(Me.cbCreate, resources.GetString("cbCreate.ToolTip"))
        Me.cbCreate.UseVisualStyleBackColor = True
        '
        'cbKeynote
        '
        Me.cbKeynote.AutoSize = True
        Me.cbKeynote.Checked = True
        Me.cbKeynote.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbKeynote.Location = New System.Drawing.Point(30, 113)
        Me.cbKeynote.Name = "cbKeynote"
        Me.cbKeynote.Size = New System.Drawing.Size(87, 17)
        Me.cbKeynote.TabIndex = 7
        Me.cbKeynote.Text = "Use Keynote"
        Me.ToolTip1.SetToolTip(Me.cbKeynote, "Use the Keynote value rather than the material Mark value")
        Me.cbKeynote.UseVisualStyleBackColor = True
        '
        'cbSkipSplit
        '
        Me.cbSkipSplit.AutoSize = True
        Me.cbSkipSplit.Checked = True
        Me.cbSkipSplit.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSkipSplit.Location = New System.Drawing.Point(30, 177)
        Me.cbSkipSplit.Name = "cbSkipSplit"
        Me.cbSkipSplit.Size = New System.Drawing.Size(112, 17)
        Me.cbSkipSplit.TabIndex = 10
        Me.cbSkipSplit.Text = "Skip Split Regions"
        Me.ToolTip1.SetToolTip(Me.cbSkipSplit, resources.GetString("cbSkipSplit.ToolTip"))
        Me.cbSkipSplit.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(30, 197)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(77, 13)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Multi Split Char"
        Me.ToolTip1.SetToolTip(Me.Label2, resources.GetString("Label2.ToolTip"))
        '
        'tbOffset
        '
        Me.tbOffset.Location = New System.Drawing.Point(55, 150)
        Me.tbOffset.Margin = New System.Windows.Forms.Padding(2)
        Me.tbOffset.Name = "tbOffset"
        Me.tbOffset.Size = New System.Drawing.Size(76, 20)
        Me.tbOffset.TabIndex = 8
        Me.ToolTip1.SetToolTip(Me.tbOffset, "The distance to offset the Wall Finish Tape" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "from the wall.")
        '
        'tbSep
        '
        Me.tbSep.Location = New System.Drawing.Point(55, 216)
        Me.tbSep.Margin = New System.Windows.Forms.Padding(2)
        Me.tbSep.Name = "tbSep"
        Me.tbSep.Size = New System.Drawing.Size(76, 20)
        Me.tbSep.TabIndex = 11
        Me.ToolTip1.SetToolTip(Me.tbSep, "The character to be used to separate material " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "codes, e.g., M1/M2/M3")
        '
        'cmdUpdView
        '
        Me.cmdUpdView.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdUpdView.Location = New System.Drawing.Point(23, 279)
        Me.cmdUpdView.Name = "cmdUpdView"
        Me.cmdUpdView.Size = New System.Drawing.Size(120, 23)
        Me.cmdUpdView.TabIndex = 13
        Me.cmdUpdView.Text = "Update View"
        Me.ToolTip1.SetToolTip(Me.cmdUpdView, "Update all Wall Finishes Tape in the" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "current view. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Consider using ""Delete " & _
                "All"" and ""Apply Tape""" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "to ensure no walls are missed.")
        Me.cmdUpdView.UseVisualStyleBackColor = True
        '
        'cbDelete
        '
        Me.cbDelete.AutoSize = True
        Me.cbDelete.Location = New System.Drawing.Point(38, 335)
        Me.cbDelete.Name = "cbDelete"
        Me.cbDelete.Size = New System.Drawing.Size(104, 17)
        Me.cbDelete.TabIndex = 14
        Me.cbDelete.Text = "Delete unhosted"
        Me.ToolTip1.SetToolTip(Me.cbDelete, "Wall Finish Tape is linked to a specific wall." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "If the linked wall no longer exists delete the" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "wall tape item." & _
                " " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "If this is not checked items will show ""NA"".")
        Me.cbDelete.UseVisualStyleBackColor = True
        '
        'cmdUpdAll
        '
        Me.cmdUpdAll.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdUpdAll.Location = New System.Drawing.Point(22, 306)
        Me.cmdUpdAll.Name = "cmdUpdAll"
        Me.cmdUpdAll.Size = New System.Drawing.Size(120, 23)
        Me.cmdUpdAll.TabIndex = 15
        Me.cmdUpdAll.Text = "Update All"
        Me.ToolTip1.SetToolTip(Me.cmdUpdAll, "Update all Wall Finishes Tape in the" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ENTIRE PROJECT. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.cmdUpdAll.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(30, 133)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Tape Offset"
        '
        'cbIncLinks
        '
        Me.cbIncLinks.AutoSize = True
        Me.cbIncLinks.Checked = True
        Me.cbIncLinks.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbIncLinks.Location = New System.Drawing.Point(30, 248)
        Me.cbIncLinks.Name = "cbIncLinks"
        Me.cbIncLinks.Size = New System.Drawing.Size(89, 17)
        Me.cbIncLinks.TabIndex = 16
        Me.cbIncLinks.Text = "Include Links"
        Me.ToolTip1.SetToolTip(Me.cbIncLinks, "Include walls in linked rooms")
        Me.cbIncLinks.UseVisualStyleBackColor = True
        '
        'wallFinishesTapeForm
        '
        Me.AcceptButton = Me.cmdTagAll
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(166, 427)
        Me.Controls.Add(Me.cbIncLinks)
        Me.Controls.Add(Me.cmdUpdAll)
        Me.Controls.Add(Me.cbDelete)
        Me.Controls.Add(Me.cmdUpdView)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.tbSep)
        Me.Controls.Add(Me.cbSkipSplit)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbOffset)
        Me.Controls.Add(Me.cbKeynote)
        Me.Controls.Add(Me.cbCreate)
        Me.Controls.Add(Me.cbMulti)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdTag)
        Me.Controls.Add(Me.cmdTagAll)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "WALL FINISH TAPE")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "wallFinishesTapeForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Wall Finish Tape"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmdTagAll As Button
    Friend WithEvents cmdTag As Button
    Friend WithEvents cmdDelete As Button
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents cmdCancel As Button
    Friend WithEvents cbMulti As CheckBox
    Friend WithEvents cbCreate As CheckBox
    Friend WithEvents cbKeynote As CheckBox
    Friend WithEvents tbOffset As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents cbSkipSplit As CheckBox
    Friend WithEvents Label2 As Label
    Friend WithEvents tbSep As TextBox
    Friend WithEvents cmdUpdView As Button
    Friend WithEvents cbDelete As CheckBox
    Friend WithEvents cmdUpdAll As Button
    Friend WithEvents cbIncLinks As CheckBox
End Class
