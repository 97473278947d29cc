<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class findfamForm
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
        Me.tbFind = New System.Windows.Forms.TextBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lvFind = New System.Windows.Forms.ListView()
        Me.CMS1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.miPlace = New System.Windows.Forms.ToolStripMenuItem()
        Me.miLocation = New System.Windows.Forms.ToolStripMenuItem()
        Me.miOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbCreateJPG = New System.Windows.Forms.CheckBox()
        Me.cbPixels = New System.Windows.Forms.ComboBox()
        Me.cbDir1 = New System.Windows.Forms.CheckBox()
        Me.cbDir2 = New System.Windows.Forms.CheckBox()
        Me.cbDir3 = New System.Windows.Forms.CheckBox()
        Me.cmdLoad = New System.Windows.Forms.Button()
        Me.cmdOpen = New System.Windows.Forms.Button()
        Me.cmdExplore = New System.Windows.Forms.Button()
        Me.tbDir1 = New System.Windows.Forms.TextBox()
        Me.tbDir2 = New System.Windows.Forms.TextBox()
        Me.tbDir3 = New System.Windows.Forms.TextBox()
        Me.cbIncludeFolderNames = New System.Windows.Forms.CheckBox()
        Me.lbViewType = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdSetRoot1 = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.cmdSetRoot2 = New System.Windows.Forms.Button()
        Me.cmdSetRoot3 = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CMS1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbFind
        '
        Me.tbFind.BackColor = System.Drawing.SystemColors.Window
        Me.tbFind.Location = New System.Drawing.Point(40, 28)
        Me.tbFind.Name = "tbFind"
        Me.tbFind.Size = New System.Drawing.Size(84, 20)
        Me.tbFind.TabIndex = 0
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(407, 25)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(314, 25)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "Search"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Search for items")
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'lvFind
        '
        Me.lvFind.ContextMenuStrip = Me.CMS1
        Me.lvFind.FullRowSelect = True
        Me.lvFind.GridLines = True
        Me.lvFind.Location = New System.Drawing.Point(15, 214)
        Me.lvFind.Name = "lvFind"
        Me.lvFind.Size = New System.Drawing.Size(472, 214)
        Me.lvFind.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvFind.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.lvFind, "Double click item to place / open item")
        Me.lvFind.UseCompatibleStateImageBehavior = False
        '
        'CMS1
        '
        Me.CMS1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miPlace, Me.miLocation, Me.miOpen})
        Me.CMS1.Name = "CMS1"
        Me.CMS1.Size = New System.Drawing.Size(153, 70)
        '
        'miPlace
        '
        Me.miPlace.Name = "miPlace"
        Me.miPlace.Size = New System.Drawing.Size(152, 22)
        Me.miPlace.Text = "Place"
        '
        'miLocation
        '
        Me.miLocation.Name = "miLocation"
        Me.miLocation.Size = New System.Drawing.Size(152, 22)
        Me.miLocation.Text = "Open Location"
        '
        'miOpen
        '
        Me.miOpen.Name = "miOpen"
        Me.miOpen.Size = New System.Drawing.Size(152, 22)
        Me.miOpen.Text = "Open File"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(66, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Search for"
        '
        'cbCreateJPG
        '
        Me.cbCreateJPG.AutoSize = True
        Me.cbCreateJPG.Location = New System.Drawing.Point(309, 159)
        Me.cbCreateJPG.Name = "cbCreateJPG"
        Me.cbCreateJPG.Size = New System.Drawing.Size(80, 17)
        Me.cbCreateJPG.TabIndex = 10
        Me.cbCreateJPG.Text = "Create JPG"
        Me.ToolTip1.SetToolTip(Me.cbCreateJPG, "Create associated JPG files in the same folder as the files")
        Me.cbCreateJPG.UseVisualStyleBackColor = True
        '
        'cbPixels
        '
        Me.cbPixels.FormattingEnabled = True
        Me.cbPixels.Items.AddRange(New Object() {"16", "32", "64", "128", "256"})
        Me.cbPixels.Location = New System.Drawing.Point(309, 182)
        Me.cbPixels.Name = "cbPixels"
        Me.cbPixels.Size = New System.Drawing.Size(80, 21)
        Me.cbPixels.TabIndex = 11
        Me.cbPixels.Text = "128"
        Me.ToolTip1.SetToolTip(Me.cbPixels, "Size of JPG")
        '
        'cbDir1
        '
        Me.cbDir1.AutoSize = True
        Me.cbDir1.Location = New System.Drawing.Point(13, 75)
        Me.cbDir1.Name = "cbDir1"
        Me.cbDir1.Size = New System.Drawing.Size(15, 14)
        Me.cbDir1.TabIndex = 17
        Me.ToolTip1.SetToolTip(Me.cbDir1, "Enable searching this folder")
        Me.cbDir1.UseVisualStyleBackColor = True
        '
        'cbDir2
        '
        Me.cbDir2.AutoSize = True
        Me.cbDir2.Location = New System.Drawing.Point(12, 102)
        Me.cbDir2.Name = "cbDir2"
        Me.cbDir2.Size = New System.Drawing.Size(15, 14)
        Me.cbDir2.TabIndex = 18
        Me.ToolTip1.SetToolTip(Me.cbDir2, "Enable searching this folder")
        Me.cbDir2.UseVisualStyleBackColor = True
        '
        'cbDir3
        '
        Me.cbDir3.AutoSize = True
        Me.cbDir3.Location = New System.Drawing.Point(12, 131)
        Me.cbDir3.Name = "cbDir3"
        Me.cbDir3.Size = New System.Drawing.Size(15, 14)
        Me.cbDir3.TabIndex = 19
        Me.ToolTip1.SetToolTip(Me.cbDir3, "Enable searching this folder")
        Me.cbDir3.UseVisualStyleBackColor = True
        '
        'cmdLoad
        '
        Me.cmdLoad.Location = New System.Drawing.Point(15, 180)
        Me.cmdLoad.Name = "cmdLoad"
        Me.cmdLoad.Size = New System.Drawing.Size(84, 23)
        Me.cmdLoad.TabIndex = 21
        Me.cmdLoad.Text = "Load  \ Place"
        Me.ToolTip1.SetToolTip(Me.cmdLoad, "Load a family and if possible place the family")
        Me.cmdLoad.UseVisualStyleBackColor = True
        '
        'cmdOpen
        '
        Me.cmdOpen.Location = New System.Drawing.Point(105, 180)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Size = New System.Drawing.Size(84, 23)
        Me.cmdOpen.TabIndex = 22
        Me.cmdOpen.Text = "Open"
        Me.ToolTip1.SetToolTip(Me.cmdOpen, "Open the family in Revit")
        Me.cmdOpen.UseVisualStyleBackColor = True
        '
        'cmdExplore
        '
        Me.cmdExplore.Location = New System.Drawing.Point(195, 180)
        Me.cmdExplore.Name = "cmdExplore"
        Me.cmdExplore.Size = New System.Drawing.Size(84, 23)
        Me.cmdExplore.TabIndex = 23
        Me.cmdExplore.Text = "Explore To"
        Me.ToolTip1.SetToolTip(Me.cmdExplore, "Go to the file in Windows Explorer")
        Me.cmdExplore.UseVisualStyleBackColor = True
        '
        'tbDir1
        '
        Me.tbDir1.Location = New System.Drawing.Point(40, 69)
        Me.tbDir1.Name = "tbDir1"
        Me.tbDir1.Size = New System.Drawing.Size(407, 20)
        Me.tbDir1.TabIndex = 8
        Me.ToolTip1.SetToolTip(Me.tbDir1, "Folder to search. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Use %Project% to to search th" &
        "e current " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "project folder, e.g., %Project%\families" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        '
        'tbDir2
        '
        Me.tbDir2.Location = New System.Drawing.Point(40, 98)
        Me.tbDir2.Name = "tbDir2"
        Me.tbDir2.Size = New System.Drawing.Size(407, 20)
        Me.tbDir2.TabIndex = 13
        Me.ToolTip1.SetToolTip(Me.tbDir2, "Folder to search. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Use %Project% to to search th" &
        "e current " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "project folder, e.g., %Project%\families")
        '
        'tbDir3
        '
        Me.tbDir3.Location = New System.Drawing.Point(40, 127)
        Me.tbDir3.Name = "tbDir3"
        Me.tbDir3.Size = New System.Drawing.Size(407, 20)
        Me.tbDir3.TabIndex = 15
        Me.ToolTip1.SetToolTip(Me.tbDir3, "Folder to search. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Use %Project% to to search th" &
        "e current " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "project folder, e.g., %Project%\families")
        '
        'cbIncludeFolderNames
        '
        Me.cbIncludeFolderNames.AutoSize = True
        Me.cbIncludeFolderNames.Location = New System.Drawing.Point(158, 30)
        Me.cbIncludeFolderNames.Name = "cbIncludeFolderNames"
        Me.cbIncludeFolderNames.Size = New System.Drawing.Size(129, 17)
        Me.cbIncludeFolderNames.TabIndex = 24
        Me.cbIncludeFolderNames.Text = "Include Folder Names"
        Me.ToolTip1.SetToolTip(Me.cbIncludeFolderNames, "Match folder names as well as file names." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "If a folder contai" &
        "ns the search string, all" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "items in that folder and sub folders will " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "be included in the results")
        Me.cbIncludeFolderNames.UseVisualStyleBackColor = True
        '
        'lbViewType
        '
        Me.lbViewType.FormattingEnabled = True
        Me.lbViewType.Items.AddRange(New Object() {"Large Icon", "Small Icon", "Details", "List", "Tile"})
        Me.lbViewType.Location = New System.Drawing.Point(407, 181)
        Me.lbViewType.Name = "lbViewType"
        Me.lbViewType.Size = New System.Drawing.Size(80, 21)
        Me.lbViewType.TabIndex = 5
        Me.lbViewType.Text = "Large Icon"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 54)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(36, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Folder"
        '
        'cmdSetRoot1
        '
        Me.cmdSetRoot1.Location = New System.Drawing.Point(453, 70)
        Me.cmdSetRoot1.Name = "cmdSetRoot1"
        Me.cmdSetRoot1.Size = New System.Drawing.Size(28, 23)
        Me.cmdSetRoot1.TabIndex = 9
        Me.cmdSetRoot1.Text = "..."
        Me.cmdSetRoot1.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = ""
        '
        'cmdSetRoot2
        '
        Me.cmdSetRoot2.Location = New System.Drawing.Point(453, 99)
        Me.cmdSetRoot2.Name = "cmdSetRoot2"
        Me.cmdSetRoot2.Size = New System.Drawing.Size(28, 23)
        Me.cmdSetRoot2.TabIndex = 14
        Me.cmdSetRoot2.Text = "..."
        Me.cmdSetRoot2.UseVisualStyleBackColor = True
        '
        'cmdSetRoot3
        '
        Me.cmdSetRoot3.Location = New System.Drawing.Point(453, 128)
        Me.cmdSetRoot3.Name = "cmdSetRoot3"
        Me.cmdSetRoot3.Size = New System.Drawing.Size(28, 23)
        Me.cmdSetRoot3.TabIndex = 16
        Me.cmdSetRoot3.Text = "..."
        Me.cmdSetRoot3.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(404, 160)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(44, 13)
        Me.Label3.TabIndex = 20
        Me.Label3.Text = "View by"
        '
        'findfamForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(502, 442)
        Me.Controls.Add(Me.cbIncludeFolderNames)
        Me.Controls.Add(Me.cbDir3)
        Me.Controls.Add(Me.cmdExplore)
        Me.Controls.Add(Me.cmdOpen)
        Me.Controls.Add(Me.cmdLoad)
        Me.Controls.Add(Me.lvFind)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cbDir2)
        Me.Controls.Add(Me.tbDir3)
        Me.Controls.Add(Me.cbDir1)
        Me.Controls.Add(Me.tbDir2)
        Me.Controls.Add(Me.cbPixels)
        Me.Controls.Add(Me.cmdSetRoot3)
        Me.Controls.Add(Me.cmdSetRoot2)
        Me.Controls.Add(Me.cmdSetRoot1)
        Me.Controls.Add(Me.lbViewType)
        Me.Controls.Add(Me.tbDir1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbFind)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cbCreateJPG)
        Me.Controls.Add(Me.cmdCancel)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "FIND FAMILY")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "findfamForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "ZentaDex - Find Families"
        Me.CMS1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbFind As System.Windows.Forms.TextBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lvFind As System.Windows.Forms.ListView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents CMS1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents miPlace As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miLocation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lbViewType As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbDir1 As System.Windows.Forms.TextBox
    Friend WithEvents cmdSetRoot1 As System.Windows.Forms.Button
    Friend WithEvents cbCreateJPG As System.Windows.Forms.CheckBox
    Friend WithEvents cbPixels As System.Windows.Forms.ComboBox
    Friend WithEvents miOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cmdSetRoot2 As System.Windows.Forms.Button
    Friend WithEvents tbDir2 As System.Windows.Forms.TextBox
    Friend WithEvents cmdSetRoot3 As System.Windows.Forms.Button
    Friend WithEvents tbDir3 As System.Windows.Forms.TextBox
    Friend WithEvents cbDir1 As System.Windows.Forms.CheckBox
    Friend WithEvents cbDir2 As System.Windows.Forms.CheckBox
    Friend WithEvents cbDir3 As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmdLoad As Button
    Friend WithEvents cmdOpen As Button
    Friend WithEvents cmdExplore As Button
    Friend WithEvents cbIncludeFolderNames As CheckBox
End Class
