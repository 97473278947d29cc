<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AnalyseForm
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
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbNotepad = New System.Windows.Forms.CheckBox()
        Me.cbExcel = New System.Windows.Forms.CheckBox()
        Me.cbDateP = New System.Windows.Forms.CheckBox()
        Me.cbDateS = New System.Windows.Forms.CheckBox()
        Me.cmdOutDir = New System.Windows.Forms.Button()
        Me.CMS = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdOpen = New System.Windows.Forms.Button()
        Me.cbDailyHours = New System.Windows.Forms.CheckBox()
        Me.cbWeeklyHours = New System.Windows.Forms.CheckBox()
        Me.cbTotalHours = New System.Windows.Forms.CheckBox()
        Me.cbOldHourly = New System.Windows.Forms.CheckBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.CMS.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'cbNotepad
        '
        Me.cbNotepad.AutoSize = True
        Me.cbNotepad.Location = New System.Drawing.Point(52, 22)
        Me.cbNotepad.Name = "cbNotepad"
        Me.cbNotepad.Size = New System.Drawing.Size(107, 17)
        Me.cbNotepad.TabIndex = 6
        Me.cbNotepad.Text = "Open in Notepad"
        Me.ToolTip1.SetToolTip(Me.cbNotepad, "Open created files in Notepad")
        Me.cbNotepad.UseVisualStyleBackColor = True
        '
        'cbExcel
        '
        Me.cbExcel.AutoSize = True
        Me.cbExcel.Location = New System.Drawing.Point(52, 55)
        Me.cbExcel.Name = "cbExcel"
        Me.cbExcel.Size = New System.Drawing.Size(92, 17)
        Me.cbExcel.TabIndex = 7
        Me.cbExcel.Text = "Open in Excel"
        Me.ToolTip1.SetToolTip(Me.cbExcel, "Open created files in Excel")
        Me.cbExcel.UseVisualStyleBackColor = True
        '
        'cbDateP
        '
        Me.cbDateP.AutoSize = True
        Me.cbDateP.Location = New System.Drawing.Point(15, 110)
        Me.cbDateP.Name = "cbDateP"
        Me.cbDateP.Size = New System.Drawing.Size(78, 17)
        Me.cbDateP.TabIndex = 5
        Me.cbDateP.Text = "Date Prefix"
        Me.ToolTip1.SetToolTip(Me.cbDateP, "Prefix resultant reports with a reverse date")
        Me.cbDateP.UseVisualStyleBackColor = True
        '
        'cbDateS
        '
        Me.cbDateS.AutoSize = True
        Me.cbDateS.Location = New System.Drawing.Point(102, 110)
        Me.cbDateS.Name = "cbDateS"
        Me.cbDateS.Size = New System.Drawing.Size(78, 17)
        Me.cbDateS.TabIndex = 6
        Me.cbDateS.Text = "Date Suffix"
        Me.ToolTip1.SetToolTip(Me.cbDateS, "Append reverse date to output file names ")
        Me.cbDateS.UseVisualStyleBackColor = True
        '
        'cmdOutDir
        '
        Me.cmdOutDir.ContextMenuStrip = Me.CMS
        Me.cmdOutDir.Image = My.Resources.Resources.savefiles
        Me.cmdOutDir.Location = New System.Drawing.Point(48, 22)
        Me.cmdOutDir.Name = "cmdOutDir"
        Me.cmdOutDir.Size = New System.Drawing.Size(30, 30)
        Me.cmdOutDir.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.cmdOutDir, "Select the output folder for report files")
        Me.cmdOutDir.UseVisualStyleBackColor = True
        '
        'CMS
        '
        Me.CMS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmOpen})
        Me.CMS.Name = "CMS"
        Me.CMS.Size = New System.Drawing.Size(140, 26)
        '
        'tsmOpen
        '
        Me.tsmOpen.Name = "tsmOpen"
        Me.tsmOpen.Size = New System.Drawing.Size(139, 22)
        Me.tsmOpen.Text = "Open Folder"
        '
        'cmdOpen
        '
        Me.cmdOpen.ContextMenuStrip = Me.CMS
        Me.cmdOpen.Image = My.Resources.Resources.openfile
        Me.cmdOpen.Location = New System.Drawing.Point(52, 25)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Size = New System.Drawing.Size(30, 30)
        Me.cmdOpen.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.cmdOpen, "Select TimeTracker files to be used for" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "generating Project time reports")
        Me.cmdOpen.UseVisualStyleBackColor = True
        '
        'cbDailyHours
        '
        Me.cbDailyHours.AutoSize = True
        Me.cbDailyHours.Location = New System.Drawing.Point(15, 76)
        Me.cbDailyHours.Name = "cbDailyHours"
        Me.cbDailyHours.Size = New System.Drawing.Size(80, 17)
        Me.cbDailyHours.TabIndex = 3
        Me.cbDailyHours.Text = "Daily Hours"
        Me.ToolTip1.SetToolTip(Me.cbDailyHours, "List details of the daily hours worked on a project")
        Me.cbDailyHours.UseVisualStyleBackColor = True
        '
        'cbWeeklyHours
        '
        Me.cbWeeklyHours.AutoSize = True
        Me.cbWeeklyHours.Location = New System.Drawing.Point(15, 48)
        Me.cbWeeklyHours.Name = "cbWeeklyHours"
        Me.cbWeeklyHours.Size = New System.Drawing.Size(93, 17)
        Me.cbWeeklyHours.TabIndex = 2
        Me.cbWeeklyHours.Text = "Weekly Hours"
        Me.ToolTip1.SetToolTip(Me.cbWeeklyHours, "Include a summary of the weekly hours a" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "user works on a project")
        Me.cbWeeklyHours.UseVisualStyleBackColor = True
        '
        'cbTotalHours
        '
        Me.cbTotalHours.AutoSize = True
        Me.cbTotalHours.Location = New System.Drawing.Point(15, 20)
        Me.cbTotalHours.Name = "cbTotalHours"
        Me.cbTotalHours.Size = New System.Drawing.Size(81, 17)
        Me.cbTotalHours.TabIndex = 0
        Me.cbTotalHours.Text = "Total Hours"
        Me.ToolTip1.SetToolTip(Me.cbTotalHours, "Include a report on the total hours a" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "user has worked on projects.")
        Me.cbTotalHours.UseVisualStyleBackColor = True
        '
        'cbOldHourly
        '
        Me.cbOldHourly.AutoSize = True
        Me.cbOldHourly.Checked = True
        Me.cbOldHourly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbOldHourly.Location = New System.Drawing.Point(251, 193)
        Me.cbOldHourly.Name = "cbOldHourly"
        Me.cbOldHourly.Size = New System.Drawing.Size(159, 17)
        Me.cbOldHourly.TabIndex = 4
        Me.cbOldHourly.Text = "Defunct Hourly usage report"
        Me.ToolTip1.SetToolTip(Me.cbOldHourly, "Defunct Report on licenses in use per hour")
        Me.cbOldHourly.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(13, 370)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(198, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "Create Reports"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdOpen)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 10)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(94, 70)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Log Files - Input"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cbDateS)
        Me.GroupBox2.Controls.Add(Me.cbDateP)
        Me.GroupBox2.Controls.Add(Me.cbTotalHours)
        Me.GroupBox2.Controls.Add(Me.cbWeeklyHours)
        Me.GroupBox2.Controls.Add(Me.cbDailyHours)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 87)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(199, 144)
        Me.GroupBox2.TabIndex = 9
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Report Details"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cbExcel)
        Me.GroupBox3.Controls.Add(Me.cbNotepad)
        Me.GroupBox3.Location = New System.Drawing.Point(13, 244)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(198, 87)
        Me.GroupBox3.TabIndex = 10
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "View Results"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(13, 341)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(198, 23)
        Me.cmdCancel.TabIndex = 11
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.cmdOutDir)
        Me.GroupBox4.Location = New System.Drawing.Point(114, 13)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(97, 67)
        Me.GroupBox4.TabIndex = 12
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Results Folder"
        '
        'AnalyseForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(224, 403)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.cbOldHourly)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "BelnoRio-ANALYSE")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AnalyseForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "BelnoRio-Analyse"
        Me.CMS.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdOpen As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cbNotepad As System.Windows.Forms.CheckBox
    Friend WithEvents cbExcel As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdOutDir As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents CMS As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbDateS As System.Windows.Forms.CheckBox
    Friend WithEvents cbDateP As System.Windows.Forms.CheckBox
    Friend WithEvents cbTotalHours As System.Windows.Forms.CheckBox
    Friend WithEvents cbWeeklyHours As System.Windows.Forms.CheckBox
    Friend WithEvents cbDailyHours As System.Windows.Forms.CheckBox
    Friend WithEvents cbOldHourly As System.Windows.Forms.CheckBox

End Class
