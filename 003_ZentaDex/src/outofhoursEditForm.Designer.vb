<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class outofhoursEditForm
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
        Me.lbBits = New System.Windows.Forms.ListBox()
        Me.cmdInsert = New System.Windows.Forms.Button()
        Me.cmdComment = New System.Windows.Forms.Button()
        Me.cmdUndo = New System.Windows.Forms.Button()
        Me.cmdUnco = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.tbText = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdSaveAs = New System.Windows.Forms.Button()
        Me.cmdWiz = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lbBits
        '
        Me.lbBits.FormattingEnabled = True
        Me.lbBits.Items.AddRange(New Object() {"process{export", "process{backup", "process{compact '2014 only", "process{update", "-----", "file{c:\temp\project.rvt", "audit{true '2014 onwards", "purge", "ignorelinks{true", "fileclose", "save", "export", "addversion", "compact '2014 onwards", "update", "quit", "processfolder{c:\temp\fams", "processfolder{end", "-----", "exporttype{DWG", "exporttype{IFC", "exporttype{PDF", "exporttype{IMG", "exporttype{NWC", "exportpath{c:\temp\exports", "name{A<Sheet Number>-<Sheet Name>-[<Current Revision>]", "name{<filename>-<name>", "----", "IFCConfig{myIFCsetup", "DWGConfig{myDWGExportSetup", "PDFPrinter{Revit PDF-XChange 4.0 Lite{A1 Setup", "IMGConfig{300{72", "----", "set{My Export Set", "view{Ground Floor", "viewcleanup{True", "deleteviews{[All],[Sheets],[Unplaced],[Clear]", "deletefamily{[FamilyName],[*FamilyName],[Clear]", "parameter{Name{Value", "parameter{Name{&<vbcr><day>-<month>-<year>", "parameter{Name{<Other Parameter>+1{Math", "parameter{Clear", "librarypath{c:\temp", "reloadFamilies{[Folder e.g. c:\temp]{[SubFolders - True/False]{[Overwrite Pars - True/False{[Excel Control File]]", "reloadFamily{[File e.g. c:\temp\fam1.rfa]{[Overwrite Pars True/False]", "loadFamilies{[Folder e.g. c:\temp]{[Subfolders- True/False]{[Overwrite Existing - True/False[{[Overwrite Pars]{[Excel Control File]", "loadFamily{[File e.g. c:\temp\chair.rfa]{[Overwrite Existing - True/False[{[Overwrite Pars]", "----", "wait{2", "timing{13:00", "timing{22:00{6:00", "----", "copy{to_folder 'From exportpath folder", "copy{to_folder{*.log", "copy{from_folder{to_folder{*.*", "move{to_folder 'From exportpath", "move{to_folder{*.log", "move{from_folder{to_folder{*.*", "delete{*.log", "delete"})
        Me.lbBits.Location = New System.Drawing.Point(23, 69)
        Me.lbBits.Name = "lbBits"
        Me.lbBits.Size = New System.Drawing.Size(179, 446)
        Me.lbBits.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.lbBits, "Sample command usage")
        '
        'cmdInsert
        '
        Me.cmdInsert.Location = New System.Drawing.Point(122, 37)
        Me.cmdInsert.Name = "cmdInsert"
        Me.cmdInsert.Size = New System.Drawing.Size(75, 23)
        Me.cmdInsert.TabIndex = 2
        Me.cmdInsert.Text = "Insert"
        Me.ToolTip1.SetToolTip(Me.cmdInsert, "Insert the selected command")
        Me.cmdInsert.UseVisualStyleBackColor = True
        '
        'cmdComment
        '
        Me.cmdComment.Location = New System.Drawing.Point(183, 43)
        Me.cmdComment.Name = "cmdComment"
        Me.cmdComment.Size = New System.Drawing.Size(75, 23)
        Me.cmdComment.TabIndex = 3
        Me.cmdComment.Text = "Comment"
        Me.ToolTip1.SetToolTip(Me.cmdComment, "Comment selected lines")
        Me.cmdComment.UseVisualStyleBackColor = True
        '
        'cmdUndo
        '
        Me.cmdUndo.Location = New System.Drawing.Point(83, 43)
        Me.cmdUndo.Name = "cmdUndo"
        Me.cmdUndo.Size = New System.Drawing.Size(75, 23)
        Me.cmdUndo.TabIndex = 4
        Me.cmdUndo.Text = "Undo"
        Me.ToolTip1.SetToolTip(Me.cmdUndo, "Undo the last change")
        Me.cmdUndo.UseVisualStyleBackColor = True
        '
        'cmdUnco
        '
        Me.cmdUnco.Location = New System.Drawing.Point(264, 43)
        Me.cmdUnco.Name = "cmdUnco"
        Me.cmdUnco.Size = New System.Drawing.Size(79, 23)
        Me.cmdUnco.TabIndex = 5
        Me.cmdUnco.Text = "Un Comment"
        Me.ToolTip1.SetToolTip(Me.cmdUnco, "Uncomment selected lines")
        Me.cmdUnco.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 53)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Script"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(15, 47)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(54, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Samples"
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(290, 6)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(53, 23)
        Me.cmdOK.TabIndex = 8
        Me.cmdOK.Text = "Save"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Save the script")
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(83, 6)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel the changes")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'tbText
        '
        Me.tbText.Location = New System.Drawing.Point(12, 75)
        Me.tbText.Multiline = True
        Me.tbText.Name = "tbText"
        Me.tbText.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbText.Size = New System.Drawing.Size(331, 446)
        Me.tbText.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.tbText, "your out of hours script")
        '
        'cmdSaveAs
        '
        Me.cmdSaveAs.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdSaveAs.Location = New System.Drawing.Point(226, 6)
        Me.cmdSaveAs.Name = "cmdSaveAs"
        Me.cmdSaveAs.Size = New System.Drawing.Size(58, 23)
        Me.cmdSaveAs.TabIndex = 12
        Me.cmdSaveAs.Text = "Save As"
        Me.ToolTip1.SetToolTip(Me.cmdSaveAs, "Save the script under a new name")
        Me.cmdSaveAs.UseVisualStyleBackColor = True
        '
        'cmdWiz
        '
        Me.cmdWiz.Location = New System.Drawing.Point(122, 0)
        Me.cmdWiz.Name = "cmdWiz"
        Me.cmdWiz.Size = New System.Drawing.Size(75, 23)
        Me.cmdWiz.TabIndex = 13
        Me.cmdWiz.Text = "Wizard"
        Me.ToolTip1.SetToolTip(Me.cmdWiz, "Use the wizard to help generate the script" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "for the" & _
        " currently open file.")
        Me.cmdWiz.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cmdWiz)
        Me.Panel1.Controls.Add(Me.lbBits)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.cmdInsert)
        Me.Panel1.Location = New System.Drawing.Point(349, 6)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(214, 526)
        Me.Panel1.TabIndex = 11
        '
        'outofhoursEditForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(563, 532)
        Me.Controls.Add(Me.cmdSaveAs)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.tbText)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdUnco)
        Me.Controls.Add(Me.cmdUndo)
        Me.Controls.Add(Me.cmdComment)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "outofhoursEditForm"
        Me.Text = "Out of Hours Edit"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbBits As System.Windows.Forms.ListBox
    Friend WithEvents cmdInsert As System.Windows.Forms.Button
    Friend WithEvents cmdComment As System.Windows.Forms.Button
    Friend WithEvents cmdUndo As System.Windows.Forms.Button
    Friend WithEvents cmdUnco As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents tbText As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmdSaveAs As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cmdWiz As System.Windows.Forms.Button
End Class
