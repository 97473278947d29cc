<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class keyParamMapperForm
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
        Me.tbPrefix = New System.Windows.Forms.TextBox()
        Me.tbSuffix = New System.Windows.Forms.TextBox()
        Me.tbRepTo = New System.Windows.Forms.TextBox()
        Me.tbRepFrm = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmdCreate = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.dgView = New System.Windows.Forms.DataGridView()
        Me.colCatID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colKeyPar = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCatName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupBox1.SuspendLayout()
        CType(Me.dgView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tbPrefix
        '
        Me.tbPrefix.Location = New System.Drawing.Point(17, 41)
        Me.tbPrefix.Name = "tbPrefix"
        Me.tbPrefix.Size = New System.Drawing.Size(100, 20)
        Me.tbPrefix.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.tbPrefix, "Prefix the Key Parameter name with this")
        '
        'tbSuffix
        '
        Me.tbSuffix.Location = New System.Drawing.Point(128, 41)
        Me.tbSuffix.Name = "tbSuffix"
        Me.tbSuffix.Size = New System.Drawing.Size(100, 20)
        Me.tbSuffix.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.tbSuffix, "Suffix the Key Parameter name with this text")
        '
        'tbRepTo
        '
        Me.tbRepTo.Location = New System.Drawing.Point(394, 41)
        Me.tbRepTo.Name = "tbRepTo"
        Me.tbRepTo.Size = New System.Drawing.Size(100, 20)
        Me.tbRepTo.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.tbRepTo, "Replace the text found in the Key Parameter" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "name with this text.")
        '
        'tbRepFrm
        '
        Me.tbRepFrm.Location = New System.Drawing.Point(283, 41)
        Me.tbRepFrm.Name = "tbRepFrm"
        Me.tbRepFrm.Size = New System.Drawing.Size(100, 20)
        Me.tbRepFrm.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.tbRepFrm, "Replace this text in the Key Parameter name")
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.tbPrefix)
        Me.GroupBox1.Controls.Add(Me.tbRepTo)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.tbRepFrm)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.tbSuffix)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(510, 73)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Key Parameter Copy Name Builder"
        Me.ToolTip1.SetToolTip(Me.GroupBox1, "Generate a new parameter based on these rules." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Prefix, Suffix," & _
                " or Replace a common string. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default is to a" & _
                "dd a suffix of _Tag to the key " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "parameter name.")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(17, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(33, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Prefix"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(125, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(33, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Suffix"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(391, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(29, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "With"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(283, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(47, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Replace"
        '
        'cmdCreate
        '
        Me.cmdCreate.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdCreate.Location = New System.Drawing.Point(358, 92)
        Me.cmdCreate.Name = "cmdCreate"
        Me.cmdCreate.Size = New System.Drawing.Size(148, 23)
        Me.cmdCreate.TabIndex = 10
        Me.cmdCreate.Text = "Create/Sync"
        Me.ToolTip1.SetToolTip(Me.cmdCreate, "Create shared text parameter and" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "synchronise Style value to shared text" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "parameter")
        Me.cmdCreate.UseVisualStyleBackColor = True
        '
        'dgView
        '
        Me.dgView.AllowUserToAddRows = False
        Me.dgView.AllowUserToDeleteRows = False
        Me.dgView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colCatID, Me.colKeyPar, Me.colCatName})
        Me.dgView.Location = New System.Drawing.Point(13, 124)
        Me.dgView.Name = "dgView"
        Me.dgView.ReadOnly = True
        Me.dgView.RowHeadersVisible = False
        Me.dgView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgView.ShowCellErrors = False
        Me.dgView.ShowCellToolTips = False
        Me.dgView.ShowEditingIcon = False
        Me.dgView.Size = New System.Drawing.Size(309, 118)
        Me.dgView.TabIndex = 9
        '
        'colCatID
        '
        Me.colCatID.HeaderText = "catID"
        Me.colCatID.Name = "colCatID"
        Me.colCatID.ReadOnly = True
        Me.colCatID.Visible = False
        '
        'colKeyPar
        '
        Me.colKeyPar.HeaderText = "Key Parameter"
        Me.colKeyPar.Name = "colKeyPar"
        Me.colKeyPar.ReadOnly = True
        Me.colKeyPar.Width = 150
        '
        'colCatName
        '
        Me.colCatName.HeaderText = "Category"
        Me.colCatName.Name = "colCatName"
        Me.colCatName.ReadOnly = True
        Me.colCatName.Width = 150
        '
        'keyParamMapperForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(535, 262)
        Me.Controls.Add(Me.cmdCreate)
        Me.Controls.Add(Me.dgView)
        Me.Controls.Add(Me.GroupBox1)
        Me.HelpProvider1.SetHelpKeyword(Me, "KEY PARAMETER CLONER")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "keyParamMapperForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Key Parameter Cloner"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.dgView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbPrefix As System.Windows.Forms.TextBox
    Friend WithEvents tbSuffix As System.Windows.Forms.TextBox
    Friend WithEvents tbRepTo As System.Windows.Forms.TextBox
    Friend WithEvents tbRepFrm As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents dgView As System.Windows.Forms.DataGridView
    Friend WithEvents colCatID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colKeyPar As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCatName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cmdCreate As System.Windows.Forms.Button
End Class
