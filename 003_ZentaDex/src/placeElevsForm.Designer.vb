<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class placeElevsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(placeElevsForm))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lbTblock = New System.Windows.Forms.ComboBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.rbAutoInc = New System.Windows.Forms.RadioButton()
        Me.tbStartNo = New System.Windows.Forms.TextBox()
        Me.rbFirstName = New System.Windows.Forms.RadioButton()
        Me.dgrid = New ZentaDex.SortedDataGridView()
        Me.colID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colScale = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.tbSpacing = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lbViewport = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tbShtNamePrefix = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.tbSheetNameSuffix = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        CType(Me.dgrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(316, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Title Block Family"
        '
        'lbTblock
        '
        Me.lbTblock.DropDownWidth = 300
        Me.lbTblock.FormattingEnabled = True
        Me.lbTblock.Location = New System.Drawing.Point(319, 36)
        Me.lbTblock.Name = "lbTblock"
        Me.lbTblock.Size = New System.Drawing.Size(150, 21)
        Me.lbTblock.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.lbTblock, "Title Block Family for New Sheets")
        '
        'rbAutoInc
        '
        Me.rbAutoInc.AutoSize = True
        Me.rbAutoInc.Location = New System.Drawing.Point(74, 143)
        Me.rbAutoInc.Name = "rbAutoInc"
        Me.rbAutoInc.Size = New System.Drawing.Size(97, 17)
        Me.rbAutoInc.TabIndex = 6
        Me.rbAutoInc.TabStop = True
        Me.rbAutoInc.Text = "Auto Increment"
        Me.ToolTip1.SetToolTip(Me.rbAutoInc, "Add a numeric to the prefix ")
        Me.rbAutoInc.UseVisualStyleBackColor = True
        '
        'tbStartNo
        '
        Me.tbStartNo.Location = New System.Drawing.Point(192, 169)
        Me.tbStartNo.Name = "tbStartNo"
        Me.tbStartNo.Size = New System.Drawing.Size(46, 20)
        Me.tbStartNo.TabIndex = 7
        Me.tbStartNo.Text = "001"
        Me.ToolTip1.SetToolTip(Me.tbStartNo, "Starting number to be assigned to sheets" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "you are currently creating.")
        '
        'rbFirstName
        '
        Me.rbFirstName.AutoSize = True
        Me.rbFirstName.Location = New System.Drawing.Point(74, 109)
        Me.rbFirstName.Name = "rbFirstName"
        Me.rbFirstName.Size = New System.Drawing.Size(117, 17)
        Me.rbFirstName.TabIndex = 9
        Me.rbFirstName.TabStop = True
        Me.rbFirstName.Text = "Use first view name"
        Me.ToolTip1.SetToolTip(Me.rbFirstName, "Name sheets based on the prefix and the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "name of the first view on that sheet.")
        Me.rbFirstName.UseVisualStyleBackColor = True
        '
        'dgrid
        '
        Me.dgrid.AllowUserToAddRows = False
        Me.dgrid.AllowUserToDeleteRows = False
        Me.dgrid.AllowUserToOrderColumns = True
        Me.dgrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colID, Me.colName, Me.colType, Me.colScale})
        Me.dgrid.Location = New System.Drawing.Point(12, 254)
        Me.dgrid.MaxSortColumns = 3
        Me.dgrid.Name = "dgrid"
        Me.dgrid.RowHeadersVisible = False
        Me.dgrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgrid.ShowEditingIcon = False
        Me.dgrid.Size = New System.Drawing.Size(457, 214)
        Me.dgrid.SortedColumns = CType(resources.GetObject("dgrid.SortedColumns"), System.Collections.Generic.List(Of DataGridComparer.SortColDefn))
        Me.dgrid.SuspendRepaint = False
        Me.dgrid.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.dgrid, "Select views to be placed on sheets." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "View wi" &
        "ll be placed according to the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "order they were selected.")
        '
        'colID
        '
        Me.colID.HeaderText = "ID"
        Me.colID.Name = "colID"
        Me.colID.Visible = False
        '
        'colName
        '
        Me.colName.HeaderText = "View Name"
        Me.colName.Name = "colName"
        Me.colName.Width = 151
        '
        'colType
        '
        Me.colType.HeaderText = "View Type"
        Me.colType.Name = "colType"
        Me.colType.Width = 152
        '
        'colScale
        '
        Me.colScale.HeaderText = "Scale"
        Me.colScale.Name = "colScale"
        Me.colScale.Width = 151
        '
        'Button1
        '
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button1.Location = New System.Drawing.Point(381, 183)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(88, 23)
        Me.Button1.TabIndex = 12
        Me.Button1.Text = "Place Views"
        Me.ToolTip1.SetToolTip(Me.Button1, "Place the selected views onto sheets")
        Me.Button1.UseVisualStyleBackColor = True
        '
        'tbSpacing
        '
        Me.tbSpacing.Location = New System.Drawing.Point(319, 152)
        Me.tbSpacing.Name = "tbSpacing"
        Me.tbSpacing.Size = New System.Drawing.Size(150, 20)
        Me.tbSpacing.TabIndex = 15
        Me.ToolTip1.SetToolTip(Me.tbSpacing, resources.GetString("tbSpacing.ToolTip"))
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(316, 69)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(75, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Viewport Type"
        '
        'lbViewport
        '
        Me.lbViewport.DropDownWidth = 300
        Me.lbViewport.FormattingEnabled = True
        Me.lbViewport.Location = New System.Drawing.Point(319, 94)
        Me.lbViewport.Name = "lbViewport"
        Me.lbViewport.Size = New System.Drawing.Size(150, 21)
        Me.lbViewport.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(15, 30)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(33, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Prefix"
        '
        'tbShtNamePrefix
        '
        Me.tbShtNamePrefix.Location = New System.Drawing.Point(74, 27)
        Me.tbShtNamePrefix.Name = "tbShtNamePrefix"
        Me.tbShtNamePrefix.Size = New System.Drawing.Size(198, 20)
        Me.tbShtNamePrefix.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(88, 174)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(83, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Starting Number"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(319, 183)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(56, 23)
        Me.cmdCancel.TabIndex = 11
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'tbSheetNameSuffix
        '
        Me.tbSheetNameSuffix.Location = New System.Drawing.Point(74, 67)
        Me.tbSheetNameSuffix.Name = "tbSheetNameSuffix"
        Me.tbSheetNameSuffix.Size = New System.Drawing.Size(198, 20)
        Me.tbSheetNameSuffix.TabIndex = 14
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(15, 70)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(33, 13)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Suffix"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.tbSheetNameSuffix)
        Me.GroupBox1.Controls.Add(Me.tbShtNamePrefix)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.tbStartNo)
        Me.GroupBox1.Controls.Add(Me.rbFirstName)
        Me.GroupBox1.Controls.Add(Me.rbAutoInc)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 9)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(287, 207)
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Sheet Name"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(316, 129)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(90, 13)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "Viewport Spacing"
        '
        'placeElevsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(484, 479)
        Me.Controls.Add(Me.tbSpacing)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.dgrid)
        Me.Controls.Add(Me.lbViewport)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lbTblock)
        Me.Controls.Add(Me.Label1)
        Me.HelpProvider1.SetHelpKeyword(Me, "Place Views")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "placeElevsForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Place Views on Sheets"
        CType(Me.dgrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents lbTblock As ComboBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents Label2 As Label
    Friend WithEvents lbViewport As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents tbShtNamePrefix As TextBox
    Friend WithEvents rbAutoInc As RadioButton
    Friend WithEvents tbStartNo As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents rbFirstName As RadioButton
    Friend WithEvents dgrid As SortedDataGridView
    Friend WithEvents colID As DataGridViewTextBoxColumn
    Friend WithEvents colName As DataGridViewTextBoxColumn
    Friend WithEvents colType As DataGridViewTextBoxColumn
    Friend WithEvents colScale As DataGridViewTextBoxColumn
    Friend WithEvents cmdCancel As Button
    Friend WithEvents Button1 As Button
    Friend WithEvents tbSheetNameSuffix As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label6 As Label
    Friend WithEvents tbSpacing As TextBox
End Class
