<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CleanupForm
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
        Me.cbNonSheetViews = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbViewsAll = New System.Windows.Forms.CheckBox()
        Me.cbSheets = New System.Windows.Forms.CheckBox()
        Me.cbSched = New System.Windows.Forms.CheckBox()
        Me.tbViews = New System.Windows.Forms.TextBox()
        Me.cmdRevDel = New System.Windows.Forms.Button()
        Me.cmdResetRev = New System.Windows.Forms.Button()
        Me.tbIncViews = New System.Windows.Forms.TextBox()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cbNonSheetViews
        '
        Me.cbNonSheetViews.AutoSize = True
        Me.cbNonSheetViews.Location = New System.Drawing.Point(24, 32)
        Me.cbNonSheetViews.Name = "cbNonSheetViews"
        Me.cbNonSheetViews.Size = New System.Drawing.Size(105, 17)
        Me.cbNonSheetViews.TabIndex = 0
        Me.cbNonSheetViews.Text = "Non sheet views"
        Me.ToolTip1.SetToolTip(Me.cbNonSheetViews, "Delete all views not on sheets")
        Me.cbNonSheetViews.UseVisualStyleBackColor = True
        '
        'cbViewsAll
        '
        Me.cbViewsAll.AutoSize = True
        Me.cbViewsAll.Location = New System.Drawing.Point(24, 66)
        Me.cbViewsAll.Name = "cbViewsAll"
        Me.cbViewsAll.Size = New System.Drawing.Size(68, 17)
        Me.cbViewsAll.TabIndex = 1
        Me.cbViewsAll.Text = "All Views"
        Me.ToolTip1.SetToolTip(Me.cbViewsAll, "Delete all views from project")
        Me.cbViewsAll.UseVisualStyleBackColor = True
        '
        'cbSheets
        '
        Me.cbSheets.AutoSize = True
        Me.cbSheets.Location = New System.Drawing.Point(24, 100)
        Me.cbSheets.Name = "cbSheets"
        Me.cbSheets.Size = New System.Drawing.Size(59, 17)
        Me.cbSheets.TabIndex = 2
        Me.cbSheets.Text = "Sheets"
        Me.ToolTip1.SetToolTip(Me.cbSheets, "Delete all sheets from project")
        Me.cbSheets.UseVisualStyleBackColor = True
        '
        'cbSched
        '
        Me.cbSched.AutoSize = True
        Me.cbSched.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbSched.ForeColor = System.Drawing.Color.Red
        Me.cbSched.Location = New System.Drawing.Point(24, 138)
        Me.cbSched.Name = "cbSched"
        Me.cbSched.Size = New System.Drawing.Size(85, 17)
        Me.cbSched.TabIndex = 4
        Me.cbSched.Text = "Schedules"
        Me.ToolTip1.SetToolTip(Me.cbSched, "WARNING. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This will delete all schedules whether they" &
        " are placed on sheets" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "or not.")
        Me.cbSched.UseVisualStyleBackColor = True
        Me.cbSched.Visible = False
        '
        'tbViews
        '
        Me.tbViews.Location = New System.Drawing.Point(21, 233)
        Me.tbViews.Name = "tbViews"
        Me.tbViews.Size = New System.Drawing.Size(207, 20)
        Me.tbViews.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.tbViews, "View names to exclude. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Use wildcards eg. *level*;01???")
        '
        'cmdRevDel
        '
        Me.cmdRevDel.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdRevDel.Location = New System.Drawing.Point(97, 22)
        Me.cmdRevDel.Name = "cmdRevDel"
        Me.cmdRevDel.Size = New System.Drawing.Size(134, 23)
        Me.cmdRevDel.TabIndex = 0
        Me.cmdRevDel.Text = "Delete Clouds in View"
        Me.ToolTip1.SetToolTip(Me.cmdRevDel, "Delete revision clouds from this view")
        Me.cmdRevDel.UseVisualStyleBackColor = True
        '
        'cmdResetRev
        '
        Me.cmdResetRev.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdResetRev.Location = New System.Drawing.Point(97, 51)
        Me.cmdResetRev.Name = "cmdResetRev"
        Me.cmdResetRev.Size = New System.Drawing.Size(134, 23)
        Me.cmdResetRev.TabIndex = 1
        Me.cmdResetRev.Text = "Reset Project"
        Me.ToolTip1.SetToolTip(Me.cmdResetRev, "Delete all revision clouds in the project " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "as well as all, except" &
        " one, Revision definitions.")
        Me.cmdResetRev.UseVisualStyleBackColor = True
        '
        'tbIncViews
        '
        Me.tbIncViews.Location = New System.Drawing.Point(24, 190)
        Me.tbIncViews.Name = "tbIncViews"
        Me.tbIncViews.Size = New System.Drawing.Size(207, 20)
        Me.tbIncViews.TabIndex = 9
        Me.ToolTip1.SetToolTip(Me.tbIncViews, "View names must match to be included. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Use wildcards eg. *level*;01???")
        '
        'cmdDelete
        '
        Me.cmdDelete.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdDelete.Location = New System.Drawing.Point(143, 138)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(88, 23)
        Me.cmdDelete.TabIndex = 3
        Me.cmdDelete.Text = "Delete"
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.tbIncViews)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.tbViews)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.cmdCancel)
        Me.GroupBox1.Controls.Add(Me.cbSched)
        Me.GroupBox1.Controls.Add(Me.cbNonSheetViews)
        Me.GroupBox1.Controls.Add(Me.cmdDelete)
        Me.GroupBox1.Controls.Add(Me.cbViewsAll)
        Me.GroupBox1.Controls.Add(Me.cbSheets)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(260, 265)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Views"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(24, 173)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(73, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Include Views"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(21, 216)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(76, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Exclude Views"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(143, 100)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(88, 23)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cmdResetRev)
        Me.GroupBox2.Controls.Add(Me.cmdRevDel)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 283)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(260, 91)
        Me.GroupBox2.TabIndex = 5
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Revision Deletion"
        '
        'CleanupForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(284, 383)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "VIEW CLEANUP")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CleanupForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Cleanup Project Views"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents cbNonSheetViews As CheckBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents cbViewsAll As CheckBox
    Friend WithEvents cbSheets As CheckBox
    Friend WithEvents cmdDelete As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents cbSched As CheckBox
    Friend WithEvents cmdCancel As Button
    Friend WithEvents tbViews As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents cmdRevDel As Button
    Friend WithEvents cmdResetRev As Button
    Friend WithEvents tbIncViews As TextBox
    Friend WithEvents Label2 As Label
End Class
