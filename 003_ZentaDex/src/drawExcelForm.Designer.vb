Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Drawing
Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class drawExcelForm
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
        Me.tbFile = New System.Windows.Forms.TextBox()
        Me.cmdDir = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdAddUpd = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.cbSheets = New System.Windows.Forms.ComboBox()
        Me.numRowFirst = New System.Windows.Forms.NumericUpDown()
        Me.numRowLast = New System.Windows.Forms.NumericUpDown()
        Me.tbHeaderRows = New System.Windows.Forms.TextBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbHeaders = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cbPickPt = New System.Windows.Forms.CheckBox()
        Me.cbAutosplit = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.tbSplitRows = New System.Windows.Forms.TextBox()
        Me.cbCreateSheets = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.tbNameTemplate = New System.Windows.Forms.TextBox()
        Me.cmdInfo = New System.Windows.Forms.Button()
        CType(Me.numRowFirst, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numRowLast, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(22, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(52, 13)
        Me.Label1.TabIndex = 34
        Me.Label1.Text = "Excel File"
        '
        'tbFile
        '
        Me.tbFile.Location = New System.Drawing.Point(25, 34)
        Me.tbFile.Name = "tbFile"
        Me.tbFile.Size = New System.Drawing.Size(257, 20)
        Me.tbFile.TabIndex = 33
        Me.tbFile.Text = "c:\program files\zentadex\temp\importmaterials.xlsx"
        Me.ToolTip1.SetToolTip(Me.tbFile, "File that contains import data")
        '
        'cmdDir
        '
        Me.cmdDir.Location = New System.Drawing.Point(288, 31)
        Me.cmdDir.Name = "cmdDir"
        Me.cmdDir.Size = New System.Drawing.Size(25, 23)
        Me.cmdDir.TabIndex = 32
        Me.cmdDir.Text = "...."
        Me.ToolTip1.SetToolTip(Me.cmdDir, "Browse for import file")
        Me.cmdDir.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(290, 89)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 35
        Me.cmdCancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdAddUpd
        '
        Me.cmdAddUpd.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdAddUpd.Location = New System.Drawing.Point(290, 111)
        Me.cmdAddUpd.Name = "cmdAddUpd"
        Me.cmdAddUpd.Size = New System.Drawing.Size(75, 23)
        Me.cmdAddUpd.TabIndex = 36
        Me.cmdAddUpd.Text = "Process"
        Me.ToolTip1.SetToolTip(Me.cmdAddUpd, "Import Materials from an Excel file")
        Me.cmdAddUpd.UseVisualStyleBackColor = True
        '
        'cmdEdit
        '
        Me.cmdEdit.Location = New System.Drawing.Point(311, 31)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(54, 23)
        Me.cmdEdit.TabIndex = 37
        Me.cmdEdit.Text = "Edit"
        Me.ToolTip1.SetToolTip(Me.cmdEdit, "Edit import file in excel")
        Me.cmdEdit.UseVisualStyleBackColor = True
        '
        'cbSheets
        '
        Me.cbSheets.FormattingEnabled = True
        Me.cbSheets.Location = New System.Drawing.Point(25, 112)
        Me.cbSheets.Name = "cbSheets"
        Me.cbSheets.Size = New System.Drawing.Size(257, 21)
        Me.cbSheets.TabIndex = 40
        Me.ToolTip1.SetToolTip(Me.cbSheets, "Excel sheet to import/draw")
        '
        'numRowFirst
        '
        Me.numRowFirst.Location = New System.Drawing.Point(25, 177)
        Me.numRowFirst.Name = "numRowFirst"
        Me.numRowFirst.Size = New System.Drawing.Size(96, 20)
        Me.numRowFirst.TabIndex = 41
        Me.ToolTip1.SetToolTip(Me.numRowFirst, "Start from Row" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Use value of 0 or 1 for first row of sprea" &
        "dsheet")
        '
        'numRowLast
        '
        Me.numRowLast.Location = New System.Drawing.Point(162, 177)
        Me.numRowLast.Name = "numRowLast"
        Me.numRowLast.Size = New System.Drawing.Size(96, 20)
        Me.numRowLast.TabIndex = 42
        Me.ToolTip1.SetToolTip(Me.numRowLast, "Finish Row" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Use a value of 0 to go to end of spreadshe" &
        "et.")
        '
        'tbHeaderRows
        '
        Me.tbHeaderRows.Location = New System.Drawing.Point(162, 230)
        Me.tbHeaderRows.Name = "tbHeaderRows"
        Me.tbHeaderRows.Size = New System.Drawing.Size(96, 20)
        Me.tbHeaderRows.TabIndex = 44
        Me.tbHeaderRows.Text = "1"
        Me.ToolTip1.SetToolTip(Me.tbHeaderRows, "Number of header rows ")
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(22, 94)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(104, 13)
        Me.Label2.TabIndex = 39
        Me.Label2.Text = "Sheet for processing"
        '
        'cbHeaders
        '
        Me.cbHeaders.AutoSize = True
        Me.cbHeaders.Location = New System.Drawing.Point(25, 230)
        Me.cbHeaders.Name = "cbHeaders"
        Me.cbHeaders.Size = New System.Drawing.Size(86, 17)
        Me.cbHeaders.TabIndex = 43
        Me.cbHeaders.Text = "Add headers"
        Me.ToolTip1.SetToolTip(Me.cbHeaders, "Add headers row(s) to spreadsheet when" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "only a row range has been specified or " &
        "when" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "autosplit is enabled.")
        Me.cbHeaders.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(22, 159)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(51, 13)
        Me.Label3.TabIndex = 45
        Me.Label3.Text = "First Row"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(159, 159)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(52, 13)
        Me.Label4.TabIndex = 46
        Me.Label4.Text = "Last Row"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(159, 212)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(72, 13)
        Me.Label5.TabIndex = 47
        Me.Label5.Text = "Header Rows"
        '
        'cbPickPt
        '
        Me.cbPickPt.AutoSize = True
        Me.cbPickPt.Location = New System.Drawing.Point(25, 263)
        Me.cbPickPt.Name = "cbPickPt"
        Me.cbPickPt.Size = New System.Drawing.Size(87, 17)
        Me.cbPickPt.TabIndex = 48
        Me.cbPickPt.Text = "Pick location"
        Me.ToolTip1.SetToolTip(Me.cbPickPt, "Allows you to pick the location for the spreadsheet" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "B" &
        "y default the spreadsheet is located at 0,0." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Autosplit sheets are all located at 0,0.")
        Me.cbPickPt.UseVisualStyleBackColor = True
        '
        'cbAutosplit
        '
        Me.cbAutosplit.AutoSize = True
        Me.cbAutosplit.Location = New System.Drawing.Point(25, 296)
        Me.cbAutosplit.Name = "cbAutosplit"
        Me.cbAutosplit.Size = New System.Drawing.Size(71, 17)
        Me.cbAutosplit.TabIndex = 49
        Me.cbAutosplit.Text = "Auto Split"
        Me.ToolTip1.SetToolTip(Me.cbAutosplit, "Auto split spreadsheet into blocks." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "The blocks" &
        " can be on the same sheet or " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "split across multiple sheets.")
        Me.cbAutosplit.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(159, 276)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(94, 13)
        Me.Label6.TabIndex = 51
        Me.Label6.Text = "Rows for auto split"
        Me.ToolTip1.SetToolTip(Me.Label6, "The number of rows included in each split")
        '
        'tbSplitRows
        '
        Me.tbSplitRows.Location = New System.Drawing.Point(162, 293)
        Me.tbSplitRows.Name = "tbSplitRows"
        Me.tbSplitRows.Size = New System.Drawing.Size(96, 20)
        Me.tbSplitRows.TabIndex = 50
        Me.tbSplitRows.Text = "1"
        Me.ToolTip1.SetToolTip(Me.tbSplitRows, "Number of rows for each auto split block")
        '
        'cbCreateSheets
        '
        Me.cbCreateSheets.AutoSize = True
        Me.cbCreateSheets.Location = New System.Drawing.Point(25, 329)
        Me.cbCreateSheets.Name = "cbCreateSheets"
        Me.cbCreateSheets.Size = New System.Drawing.Size(99, 17)
        Me.cbCreateSheets.TabIndex = 52
        Me.cbCreateSheets.Text = "Create Sheet(s)"
        Me.ToolTip1.SetToolTip(Me.cbCreateSheets, "Auto generate sheets for each auto split" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "block. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Naming templa" &
        "te is fixed at " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "XL-<FileName>-<SheetName>-(X)")
        Me.cbCreateSheets.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(159, 331)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(90, 13)
        Me.Label7.TabIndex = 54
        Me.Label7.Text = "Naming Template"
        Me.Label7.Visible = False
        '
        'tbNameTemplate
        '
        Me.tbNameTemplate.Location = New System.Drawing.Point(255, 327)
        Me.tbNameTemplate.Name = "tbNameTemplate"
        Me.tbNameTemplate.Size = New System.Drawing.Size(96, 20)
        Me.tbNameTemplate.TabIndex = 53
        Me.tbNameTemplate.Text = "XL-<Filename>-<Sheet>"
        Me.ToolTip1.SetToolTip(Me.tbNameTemplate, "Naming template for sheets" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e.g. XL<" &
        "Sheet>-<Filename>")
        Me.tbNameTemplate.Visible = False
        '
        'cmdInfo
        '
        Me.cmdInfo.Location = New System.Drawing.Point(290, 60)
        Me.cmdInfo.Name = "cmdInfo"
        Me.cmdInfo.Size = New System.Drawing.Size(75, 23)
        Me.cmdInfo.TabIndex = 55
        Me.cmdInfo.Text = "Sheet Info"
        Me.ToolTip1.SetToolTip(Me.cmdInfo, "Show details about the selected sheet")
        Me.cmdInfo.UseVisualStyleBackColor = True
        '
        'drawExcelForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(392, 361)
        Me.Controls.Add(Me.cmdInfo)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.tbNameTemplate)
        Me.Controls.Add(Me.cbCreateSheets)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.tbSplitRows)
        Me.Controls.Add(Me.cbAutosplit)
        Me.Controls.Add(Me.cbPickPt)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.tbHeaderRows)
        Me.Controls.Add(Me.cbHeaders)
        Me.Controls.Add(Me.numRowLast)
        Me.Controls.Add(Me.numRowFirst)
        Me.Controls.Add(Me.cbSheets)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.cmdAddUpd)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbFile)
        Me.Controls.Add(Me.cmdDir)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "Draw Excel Sheet")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "drawExcelForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Draw Excel in Revit"
        CType(Me.numRowFirst, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numRowLast, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Windows.Forms.Label
    Friend WithEvents tbFile As Windows.Forms.TextBox
    Friend WithEvents cmdDir As Windows.Forms.Button
    Friend WithEvents ToolTip1 As Windows.Forms.ToolTip
    Friend WithEvents cmdCancel As Windows.Forms.Button
    Friend WithEvents cmdAddUpd As Windows.Forms.Button
    Friend WithEvents cmdEdit As Windows.Forms.Button
    Friend WithEvents HelpProvider1 As Windows.Forms.HelpProvider
    Friend WithEvents Label2 As Windows.Forms.Label
    Friend WithEvents cbSheets As Windows.Forms.ComboBox
    Friend WithEvents numRowFirst As Windows.Forms.NumericUpDown
    Friend WithEvents numRowLast As Windows.Forms.NumericUpDown
    Friend WithEvents cbHeaders As Windows.Forms.CheckBox
    Friend WithEvents tbHeaderRows As Windows.Forms.TextBox
    Friend WithEvents Label3 As Windows.Forms.Label
    Friend WithEvents Label4 As Windows.Forms.Label
    Friend WithEvents Label5 As Windows.Forms.Label
    Friend WithEvents cbPickPt As Windows.Forms.CheckBox
    Friend WithEvents cbAutosplit As Windows.Forms.CheckBox
    Friend WithEvents Label6 As Windows.Forms.Label
    Friend WithEvents tbSplitRows As Windows.Forms.TextBox
    Friend WithEvents cbCreateSheets As Windows.Forms.CheckBox
    Friend WithEvents Label7 As Windows.Forms.Label
    Friend WithEvents tbNameTemplate As Windows.Forms.TextBox
    Friend WithEvents cmdInfo As Windows.Forms.Button
End Class
