Imports ZentaDex.stdUtils

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class filterForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(filterForm))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tabFilter = New System.Windows.Forms.TabPage()
        Me.cmdFilterComplex = New System.Windows.Forms.Button()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.tbFilApreview = New System.Windows.Forms.TextBox()
        Me.panFilA4 = New System.Windows.Forms.Panel()
        Me.tbFilAtext4 = New System.Windows.Forms.TextBox()
        Me.rbFilA4Or = New System.Windows.Forms.RadioButton()
        Me.comboFilACond4 = New System.Windows.Forms.ComboBox()
        Me.rbFilA4And = New System.Windows.Forms.RadioButton()
        Me.comboFilA4 = New System.Windows.Forms.ComboBox()
        Me.panFilA3 = New System.Windows.Forms.Panel()
        Me.tbFilAtext3 = New System.Windows.Forms.TextBox()
        Me.rbFilA3Or = New System.Windows.Forms.RadioButton()
        Me.comboFilACond3 = New System.Windows.Forms.ComboBox()
        Me.rbFilA3And = New System.Windows.Forms.RadioButton()
        Me.comboFilA3 = New System.Windows.Forms.ComboBox()
        Me.panFilA2 = New System.Windows.Forms.Panel()
        Me.tbFilAtext2 = New System.Windows.Forms.TextBox()
        Me.rbFilA2Or = New System.Windows.Forms.RadioButton()
        Me.comboFilACond2 = New System.Windows.Forms.ComboBox()
        Me.rbFilA2And = New System.Windows.Forms.RadioButton()
        Me.comboFilA2 = New System.Windows.Forms.ComboBox()
        Me.tbFilAtext1 = New System.Windows.Forms.TextBox()
        Me.comboFilACond1 = New System.Windows.Forms.ComboBox()
        Me.comboFilA1 = New System.Windows.Forms.ComboBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.tabFilterComplex = New System.Windows.Forms.TabPage()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.cmdFilterSimple = New System.Windows.Forms.Button()
        Me.cmdFilCondition = New System.Windows.Forms.Button()
        Me.lbFilCondition = New System.Windows.Forms.ListBox()
        Me.cmdFilDivide = New System.Windows.Forms.Button()
        Me.cmdFileTimes = New System.Windows.Forms.Button()
        Me.cmdFilMinus = New System.Windows.Forms.Button()
        Me.cmdFilPlus = New System.Windows.Forms.Button()
        Me.cmdFilOR = New System.Windows.Forms.Button()
        Me.cmdFilAND = New System.Windows.Forms.Button()
        Me.cmdFilRight = New System.Windows.Forms.Button()
        Me.cmdFilLeft = New System.Windows.Forms.Button()
        Me.lbFilPars = New System.Windows.Forms.ListBox()
        Me.cmdFilAdd = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbFilterText = New System.Windows.Forms.TextBox()
        Me.CMSAddRemove = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsSelAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsNone = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdHelp = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabControl1.SuspendLayout()
        Me.tabFilter.SuspendLayout()
        Me.panFilA4.SuspendLayout()
        Me.panFilA3.SuspendLayout()
        Me.panFilA2.SuspendLayout()
        Me.tabFilterComplex.SuspendLayout()
        Me.CMSAddRemove.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tabFilter)
        Me.TabControl1.Controls.Add(Me.tabFilterComplex)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(535, 446)
        Me.TabControl1.TabIndex = 0
        '
        'tabFilter
        '
        Me.tabFilter.Controls.Add(Me.cmdFilterComplex)
        Me.tabFilter.Controls.Add(Me.Label14)
        Me.tabFilter.Controls.Add(Me.tbFilApreview)
        Me.tabFilter.Controls.Add(Me.panFilA4)
        Me.tabFilter.Controls.Add(Me.panFilA3)
        Me.tabFilter.Controls.Add(Me.panFilA2)
        Me.tabFilter.Controls.Add(Me.tbFilAtext1)
        Me.tabFilter.Controls.Add(Me.comboFilACond1)
        Me.tabFilter.Controls.Add(Me.comboFilA1)
        Me.tabFilter.Controls.Add(Me.Label13)
        Me.tabFilter.Location = New System.Drawing.Point(4, 22)
        Me.tabFilter.Name = "tabFilter"
        Me.tabFilter.Size = New System.Drawing.Size(527, 420)
        Me.tabFilter.TabIndex = 5
        Me.tabFilter.Text = "Filter"
        Me.tabFilter.UseVisualStyleBackColor = True
        '
        'cmdFilterComplex
        '
        Me.cmdFilterComplex.Location = New System.Drawing.Point(401, 385)
        Me.cmdFilterComplex.Name = "cmdFilterComplex"
        Me.cmdFilterComplex.Size = New System.Drawing.Size(115, 23)
        Me.cmdFilterComplex.TabIndex = 12
        Me.cmdFilterComplex.Text = "Complex Filter"
        Me.ToolTip1.SetToolTip(Me.cmdFilterComplex, "Use the complex filter interface")
        Me.cmdFilterComplex.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(13, 333)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(45, 13)
        Me.Label14.TabIndex = 11
        Me.Label14.Text = "Preview"
        '
        'tbFilApreview
        '
        Me.tbFilApreview.Location = New System.Drawing.Point(13, 352)
        Me.tbFilApreview.Name = "tbFilApreview"
        Me.tbFilApreview.Size = New System.Drawing.Size(458, 20)
        Me.tbFilApreview.TabIndex = 10
        '
        'panFilA4
        '
        Me.panFilA4.Controls.Add(Me.tbFilAtext4)
        Me.panFilA4.Controls.Add(Me.rbFilA4Or)
        Me.panFilA4.Controls.Add(Me.comboFilACond4)
        Me.panFilA4.Controls.Add(Me.rbFilA4And)
        Me.panFilA4.Controls.Add(Me.comboFilA4)
        Me.panFilA4.Location = New System.Drawing.Point(13, 256)
        Me.panFilA4.Name = "panFilA4"
        Me.panFilA4.Size = New System.Drawing.Size(503, 69)
        Me.panFilA4.TabIndex = 9
        '
        'tbFilAtext4
        '
        Me.tbFilAtext4.Location = New System.Drawing.Point(83, 36)
        Me.tbFilAtext4.Name = "tbFilAtext4"
        Me.tbFilAtext4.Size = New System.Drawing.Size(174, 20)
        Me.tbFilAtext4.TabIndex = 7
        '
        'rbFilA4Or
        '
        Me.rbFilA4Or.AutoSize = True
        Me.rbFilA4Or.Location = New System.Drawing.Point(14, 37)
        Me.rbFilA4Or.Name = "rbFilA4Or"
        Me.rbFilA4Or.Size = New System.Drawing.Size(41, 17)
        Me.rbFilA4Or.TabIndex = 1
        Me.rbFilA4Or.Text = "OR"
        Me.rbFilA4Or.UseVisualStyleBackColor = True
        '
        'comboFilACond4
        '
        Me.comboFilACond4.FormattingEnabled = True
        Me.comboFilACond4.Items.AddRange(New Object() {"Equals,=", "Does Not Equal,!=", "Greater Than,>", "Greater than or Equal,>=", "Less Than,<", "Less Than or Equal,<=", "Contains,*", "Does Not Contain,!*", "Contains Exact,*E", "Does not Contain Exact,!*E", "Begins With,^", "Begins With Exact,^E", "Ends With,$", "Ends with exact,$E", "Does not begin with,!^", "Does not begin with Exact,!^E", "Does not end with,!$", "Does not end with Exact,!$E"})
        Me.comboFilACond4.Location = New System.Drawing.Point(284, 9)
        Me.comboFilACond4.Name = "comboFilACond4"
        Me.comboFilACond4.Size = New System.Drawing.Size(174, 21)
        Me.comboFilACond4.TabIndex = 6
        '
        'rbFilA4And
        '
        Me.rbFilA4And.AutoSize = True
        Me.rbFilA4And.Checked = True
        Me.rbFilA4And.Location = New System.Drawing.Point(14, 9)
        Me.rbFilA4And.Name = "rbFilA4And"
        Me.rbFilA4And.Size = New System.Drawing.Size(48, 17)
        Me.rbFilA4And.TabIndex = 0
        Me.rbFilA4And.TabStop = True
        Me.rbFilA4And.Text = "AND"
        Me.rbFilA4And.UseVisualStyleBackColor = True
        '
        'comboFilA4
        '
        Me.comboFilA4.FormattingEnabled = True
        Me.comboFilA4.Items.AddRange(New Object() {"(none)", "Angle", "Height", "Mark", "Width"})
        Me.comboFilA4.Location = New System.Drawing.Point(83, 9)
        Me.comboFilA4.Name = "comboFilA4"
        Me.comboFilA4.Size = New System.Drawing.Size(174, 21)
        Me.comboFilA4.Sorted = True
        Me.comboFilA4.TabIndex = 5
        Me.comboFilA4.Text = "(none)"
        '
        'panFilA3
        '
        Me.panFilA3.Controls.Add(Me.tbFilAtext3)
        Me.panFilA3.Controls.Add(Me.rbFilA3Or)
        Me.panFilA3.Controls.Add(Me.comboFilACond3)
        Me.panFilA3.Controls.Add(Me.rbFilA3And)
        Me.panFilA3.Controls.Add(Me.comboFilA3)
        Me.panFilA3.Location = New System.Drawing.Point(13, 170)
        Me.panFilA3.Name = "panFilA3"
        Me.panFilA3.Size = New System.Drawing.Size(503, 69)
        Me.panFilA3.TabIndex = 8
        '
        'tbFilAtext3
        '
        Me.tbFilAtext3.Location = New System.Drawing.Point(83, 36)
        Me.tbFilAtext3.Name = "tbFilAtext3"
        Me.tbFilAtext3.Size = New System.Drawing.Size(174, 20)
        Me.tbFilAtext3.TabIndex = 7
        '
        'rbFilA3Or
        '
        Me.rbFilA3Or.AutoSize = True
        Me.rbFilA3Or.Location = New System.Drawing.Point(14, 37)
        Me.rbFilA3Or.Name = "rbFilA3Or"
        Me.rbFilA3Or.Size = New System.Drawing.Size(41, 17)
        Me.rbFilA3Or.TabIndex = 1
        Me.rbFilA3Or.Text = "OR"
        Me.rbFilA3Or.UseVisualStyleBackColor = True
        '
        'comboFilACond3
        '
        Me.comboFilACond3.FormattingEnabled = True
        Me.comboFilACond3.Items.AddRange(New Object() {"Equals,=", "Does Not Equal,!=", "Greater Than,>", "Greater than or Equal,>=", "Less Than,<", "Less Than or Equal,<=", "Contains,*", "Does Not Contain,!*", "Contains Exact,*E", "Does not Contain Exact,!*E", "Begins With,^", "Begins With Exact,^E", "Ends With,$", "Ends with exact,$E", "Does not begin with,!^", "Does not begin with Exact,!^E", "Does not end with,!$", "Does not end with Exact,!$E"})
        Me.comboFilACond3.Location = New System.Drawing.Point(284, 9)
        Me.comboFilACond3.Name = "comboFilACond3"
        Me.comboFilACond3.Size = New System.Drawing.Size(174, 21)
        Me.comboFilACond3.TabIndex = 6
        '
        'rbFilA3And
        '
        Me.rbFilA3And.AutoSize = True
        Me.rbFilA3And.Checked = True
        Me.rbFilA3And.Location = New System.Drawing.Point(14, 9)
        Me.rbFilA3And.Name = "rbFilA3And"
        Me.rbFilA3And.Size = New System.Drawing.Size(48, 17)
        Me.rbFilA3And.TabIndex = 0
        Me.rbFilA3And.TabStop = True
        Me.rbFilA3And.Text = "AND"
        Me.rbFilA3And.UseVisualStyleBackColor = True
        '
        'comboFilA3
        '
        Me.comboFilA3.FormattingEnabled = True
        Me.comboFilA3.Items.AddRange(New Object() {"(none)", "Angle", "Height", "Mark", "Width"})
        Me.comboFilA3.Location = New System.Drawing.Point(83, 9)
        Me.comboFilA3.Name = "comboFilA3"
        Me.comboFilA3.Size = New System.Drawing.Size(174, 21)
        Me.comboFilA3.Sorted = True
        Me.comboFilA3.TabIndex = 5
        Me.comboFilA3.Text = "(none)"
        '
        'panFilA2
        '
        Me.panFilA2.Controls.Add(Me.tbFilAtext2)
        Me.panFilA2.Controls.Add(Me.rbFilA2Or)
        Me.panFilA2.Controls.Add(Me.comboFilACond2)
        Me.panFilA2.Controls.Add(Me.rbFilA2And)
        Me.panFilA2.Controls.Add(Me.comboFilA2)
        Me.panFilA2.Location = New System.Drawing.Point(13, 86)
        Me.panFilA2.Name = "panFilA2"
        Me.panFilA2.Size = New System.Drawing.Size(503, 69)
        Me.panFilA2.TabIndex = 4
        '
        'tbFilAtext2
        '
        Me.tbFilAtext2.Location = New System.Drawing.Point(83, 36)
        Me.tbFilAtext2.Name = "tbFilAtext2"
        Me.tbFilAtext2.Size = New System.Drawing.Size(174, 20)
        Me.tbFilAtext2.TabIndex = 7
        '
        'rbFilA2Or
        '
        Me.rbFilA2Or.AutoSize = True
        Me.rbFilA2Or.Location = New System.Drawing.Point(14, 37)
        Me.rbFilA2Or.Name = "rbFilA2Or"
        Me.rbFilA2Or.Size = New System.Drawing.Size(41, 17)
        Me.rbFilA2Or.TabIndex = 1
        Me.rbFilA2Or.Text = "OR"
        Me.rbFilA2Or.UseVisualStyleBackColor = True
        '
        'comboFilACond2
        '
        Me.comboFilACond2.FormattingEnabled = True
        Me.comboFilACond2.Items.AddRange(New Object() {"Equals,=", "Does Not Equal,!=", "Greater Than,>", "Greater than or Equal,>=", "Less Than,<", "Less Than or Equal,<=", "Contains,*", "Does Not Contain,!*", "Contains Exact,*E", "Does not Contain Exact,!*E", "Begins With,^", "Begins With Exact,^E", "Ends With,$", "Ends with exact,$E", "Does not begin with,!^", "Does not begin with Exact,!^E", "Does not end with,!$", "Does not end with Exact,!$E"})
        Me.comboFilACond2.Location = New System.Drawing.Point(284, 9)
        Me.comboFilACond2.Name = "comboFilACond2"
        Me.comboFilACond2.Size = New System.Drawing.Size(174, 21)
        Me.comboFilACond2.TabIndex = 6
        '
        'rbFilA2And
        '
        Me.rbFilA2And.AutoSize = True
        Me.rbFilA2And.Checked = True
        Me.rbFilA2And.Location = New System.Drawing.Point(14, 9)
        Me.rbFilA2And.Name = "rbFilA2And"
        Me.rbFilA2And.Size = New System.Drawing.Size(48, 17)
        Me.rbFilA2And.TabIndex = 0
        Me.rbFilA2And.TabStop = True
        Me.rbFilA2And.Text = "AND"
        Me.rbFilA2And.UseVisualStyleBackColor = True
        '
        'comboFilA2
        '
        Me.comboFilA2.FormattingEnabled = True
        Me.comboFilA2.Items.AddRange(New Object() {"(none)", "Angle", "Height", "Mark", "Width"})
        Me.comboFilA2.Location = New System.Drawing.Point(83, 9)
        Me.comboFilA2.Name = "comboFilA2"
        Me.comboFilA2.Size = New System.Drawing.Size(174, 21)
        Me.comboFilA2.Sorted = True
        Me.comboFilA2.TabIndex = 5
        Me.comboFilA2.Text = "(none)"
        '
        'tbFilAtext1
        '
        Me.tbFilAtext1.Location = New System.Drawing.Point(96, 57)
        Me.tbFilAtext1.Name = "tbFilAtext1"
        Me.tbFilAtext1.Size = New System.Drawing.Size(174, 20)
        Me.tbFilAtext1.TabIndex = 3
        '
        'comboFilACond1
        '
        Me.comboFilACond1.FormattingEnabled = True
        Me.comboFilACond1.Items.AddRange(New Object() {"Equals,=", "Does Not Equal,!=", "Greater Than,>", "Greater than or Equal,>=", "Less Than,<", "Less Than or Equal,<=", "Contains,*", "Does Not Contain,!*", "Contains Exact,*E", "Does not Contain Exact,!*E", "Begins With,^", "Begins With Exact,^E", "Ends With,$", "Ends with exact,$E", "Does not begin with,!^", "Does not begin with Exact,!^E", "Does not end with,!$", "Does not end with Exact,!$E"})
        Me.comboFilACond1.Location = New System.Drawing.Point(297, 30)
        Me.comboFilACond1.Name = "comboFilACond1"
        Me.comboFilACond1.Size = New System.Drawing.Size(174, 21)
        Me.comboFilACond1.TabIndex = 2
        '
        'comboFilA1
        '
        Me.comboFilA1.FormattingEnabled = True
        Me.comboFilA1.Items.AddRange(New Object() {"(none)", "Angle", "Height", "Mark", "Width"})
        Me.comboFilA1.Location = New System.Drawing.Point(96, 30)
        Me.comboFilA1.Name = "comboFilA1"
        Me.comboFilA1.Size = New System.Drawing.Size(174, 21)
        Me.comboFilA1.Sorted = True
        Me.comboFilA1.TabIndex = 1
        Me.comboFilA1.Text = "(none)"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(24, 30)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(46, 13)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "Filter by:"
        '
        'tabFilterComplex
        '
        Me.tabFilterComplex.Controls.Add(Me.Button1)
        Me.tabFilterComplex.Controls.Add(Me.cmdFilterSimple)
        Me.tabFilterComplex.Controls.Add(Me.cmdFilCondition)
        Me.tabFilterComplex.Controls.Add(Me.lbFilCondition)
        Me.tabFilterComplex.Controls.Add(Me.cmdFilDivide)
        Me.tabFilterComplex.Controls.Add(Me.cmdFileTimes)
        Me.tabFilterComplex.Controls.Add(Me.cmdFilMinus)
        Me.tabFilterComplex.Controls.Add(Me.cmdFilPlus)
        Me.tabFilterComplex.Controls.Add(Me.cmdFilOR)
        Me.tabFilterComplex.Controls.Add(Me.cmdFilAND)
        Me.tabFilterComplex.Controls.Add(Me.cmdFilRight)
        Me.tabFilterComplex.Controls.Add(Me.cmdFilLeft)
        Me.tabFilterComplex.Controls.Add(Me.lbFilPars)
        Me.tabFilterComplex.Controls.Add(Me.cmdFilAdd)
        Me.tabFilterComplex.Controls.Add(Me.Label1)
        Me.tabFilterComplex.Controls.Add(Me.tbFilterText)
        Me.tabFilterComplex.Location = New System.Drawing.Point(4, 22)
        Me.tabFilterComplex.Name = "tabFilterComplex"
        Me.tabFilterComplex.Size = New System.Drawing.Size(527, 420)
        Me.tabFilterComplex.TabIndex = 2
        Me.tabFilterComplex.Text = "Filter"
        Me.tabFilterComplex.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(235, 223)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(31, 23)
        Me.Button1.TabIndex = 15
        Me.Button1.Text = """"
        Me.ToolTip1.SetToolTip(Me.Button1, "Quote. Encase values in these.")
        Me.Button1.UseVisualStyleBackColor = True
        '
        'cmdFilterSimple
        '
        Me.cmdFilterSimple.Location = New System.Drawing.Point(349, 376)
        Me.cmdFilterSimple.Name = "cmdFilterSimple"
        Me.cmdFilterSimple.Size = New System.Drawing.Size(120, 23)
        Me.cmdFilterSimple.TabIndex = 14
        Me.cmdFilterSimple.Text = "Simple Filter"
        Me.ToolTip1.SetToolTip(Me.cmdFilterSimple, "Use a simple filter approach. Current complex filter may be lost.")
        Me.cmdFilterSimple.UseVisualStyleBackColor = True
        '
        'cmdFilCondition
        '
        Me.cmdFilCondition.Location = New System.Drawing.Point(349, 76)
        Me.cmdFilCondition.Name = "cmdFilCondition"
        Me.cmdFilCondition.Size = New System.Drawing.Size(96, 23)
        Me.cmdFilCondition.TabIndex = 13
        Me.cmdFilCondition.Text = "Add Condition"
        Me.ToolTip1.SetToolTip(Me.cmdFilCondition, "Add selected condition to filter")
        Me.cmdFilCondition.UseVisualStyleBackColor = True
        '
        'lbFilCondition
        '
        Me.lbFilCondition.FormattingEnabled = True
        Me.lbFilCondition.Items.AddRange(New Object() {"Equals,=", "Does Not Equal,!=", "Greater Than,>", "Greater than or Equal,>=", "Less Than,<", "Less Than or Equal,<=", "Contains,*", "Does Not Contain,!*", "Contains Exact,*E", "Does not Contain Exact,!*E", "Begins With,^", "Begins With Exact,^E", "Ends With,$", "Ends with exact,$E", "Does not begin with,!^", "Does not begin with Exact,!^E", "Does not end with,!$", "Does not end with Exact,!$E"})
        Me.lbFilCondition.Location = New System.Drawing.Point(349, 118)
        Me.lbFilCondition.Name = "lbFilCondition"
        Me.lbFilCondition.Size = New System.Drawing.Size(120, 212)
        Me.lbFilCondition.TabIndex = 12
        '
        'cmdFilDivide
        '
        Me.cmdFilDivide.Location = New System.Drawing.Point(288, 179)
        Me.cmdFilDivide.Name = "cmdFilDivide"
        Me.cmdFilDivide.Size = New System.Drawing.Size(31, 23)
        Me.cmdFilDivide.TabIndex = 11
        Me.cmdFilDivide.Text = "/"
        Me.ToolTip1.SetToolTip(Me.cmdFilDivide, "Divide")
        Me.cmdFilDivide.UseVisualStyleBackColor = True
        '
        'cmdFileTimes
        '
        Me.cmdFileTimes.Location = New System.Drawing.Point(251, 179)
        Me.cmdFileTimes.Name = "cmdFileTimes"
        Me.cmdFileTimes.Size = New System.Drawing.Size(31, 23)
        Me.cmdFileTimes.TabIndex = 10
        Me.cmdFileTimes.Text = "*"
        Me.ToolTip1.SetToolTip(Me.cmdFileTimes, "Multiply")
        Me.cmdFileTimes.UseVisualStyleBackColor = True
        '
        'cmdFilMinus
        '
        Me.cmdFilMinus.Location = New System.Drawing.Point(214, 179)
        Me.cmdFilMinus.Name = "cmdFilMinus"
        Me.cmdFilMinus.Size = New System.Drawing.Size(31, 23)
        Me.cmdFilMinus.TabIndex = 9
        Me.cmdFilMinus.Text = "-"
        Me.ToolTip1.SetToolTip(Me.cmdFilMinus, "Substraction")
        Me.cmdFilMinus.UseVisualStyleBackColor = True
        '
        'cmdFilPlus
        '
        Me.cmdFilPlus.Location = New System.Drawing.Point(177, 179)
        Me.cmdFilPlus.Name = "cmdFilPlus"
        Me.cmdFilPlus.Size = New System.Drawing.Size(31, 23)
        Me.cmdFilPlus.TabIndex = 8
        Me.cmdFilPlus.Text = "+"
        Me.ToolTip1.SetToolTip(Me.cmdFilPlus, "Addition")
        Me.cmdFilPlus.UseVisualStyleBackColor = True
        '
        'cmdFilOR
        '
        Me.cmdFilOR.Location = New System.Drawing.Point(251, 118)
        Me.cmdFilOR.Name = "cmdFilOR"
        Me.cmdFilOR.Size = New System.Drawing.Size(44, 23)
        Me.cmdFilOR.TabIndex = 7
        Me.cmdFilOR.Text = "OR"
        Me.ToolTip1.SetToolTip(Me.cmdFilOR, "OR")
        Me.cmdFilOR.UseVisualStyleBackColor = True
        '
        'cmdFilAND
        '
        Me.cmdFilAND.Location = New System.Drawing.Point(196, 118)
        Me.cmdFilAND.Name = "cmdFilAND"
        Me.cmdFilAND.Size = New System.Drawing.Size(44, 23)
        Me.cmdFilAND.TabIndex = 6
        Me.cmdFilAND.Text = "AND"
        Me.ToolTip1.SetToolTip(Me.cmdFilAND, "AND")
        Me.cmdFilAND.UseVisualStyleBackColor = True
        '
        'cmdFilRight
        '
        Me.cmdFilRight.Location = New System.Drawing.Point(251, 81)
        Me.cmdFilRight.Name = "cmdFilRight"
        Me.cmdFilRight.Size = New System.Drawing.Size(44, 23)
        Me.cmdFilRight.TabIndex = 5
        Me.cmdFilRight.Text = ")"
        Me.ToolTip1.SetToolTip(Me.cmdFilRight, "Close Bracket")
        Me.cmdFilRight.UseVisualStyleBackColor = True
        '
        'cmdFilLeft
        '
        Me.cmdFilLeft.Location = New System.Drawing.Point(196, 81)
        Me.cmdFilLeft.Name = "cmdFilLeft"
        Me.cmdFilLeft.Size = New System.Drawing.Size(44, 23)
        Me.cmdFilLeft.TabIndex = 4
        Me.cmdFilLeft.Text = "("
        Me.ToolTip1.SetToolTip(Me.cmdFilLeft, "Open Bracket")
        Me.cmdFilLeft.UseVisualStyleBackColor = True
        '
        'lbFilPars
        '
        Me.lbFilPars.FormattingEnabled = True
        Me.lbFilPars.Items.AddRange(New Object() {"Height", "Width", "Mark", "Description", "Null"})
        Me.lbFilPars.Location = New System.Drawing.Point(28, 118)
        Me.lbFilPars.Name = "lbFilPars"
        Me.lbFilPars.Size = New System.Drawing.Size(120, 212)
        Me.lbFilPars.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.lbFilPars, resources.GetString("lbFilPars.ToolTip"))
        '
        'cmdFilAdd
        '
        Me.cmdFilAdd.Location = New System.Drawing.Point(28, 76)
        Me.cmdFilAdd.Name = "cmdFilAdd"
        Me.cmdFilAdd.Size = New System.Drawing.Size(96, 23)
        Me.cmdFilAdd.TabIndex = 2
        Me.cmdFilAdd.Text = "Add Parameter"
        Me.ToolTip1.SetToolTip(Me.cmdFilAdd, "Add selected parameter to filter")
        Me.cmdFilAdd.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(30, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(29, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Filter"
        '
        'tbFilterText
        '
        Me.tbFilterText.Location = New System.Drawing.Point(28, 39)
        Me.tbFilterText.Name = "tbFilterText"
        Me.tbFilterText.Size = New System.Drawing.Size(441, 20)
        Me.tbFilterText.TabIndex = 0
        '
        'CMSAddRemove
        '
        Me.CMSAddRemove.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsSelAll, Me.cmsNone})
        Me.CMSAddRemove.Name = "CMS"
        Me.CMSAddRemove.Size = New System.Drawing.Size(138, 48)
        '
        'cmsSelAll
        '
        Me.cmsSelAll.Name = "cmsSelAll"
        Me.cmsSelAll.Size = New System.Drawing.Size(137, 22)
        Me.cmsSelAll.Text = "Select All"
        '
        'cmsNone
        '
        Me.cmsNone.Name = "cmsNone"
        Me.cmsNone.Size = New System.Drawing.Size(137, 22)
        Me.cmsNone.Text = "Select None"
        '
        'cmdHelp
        '
        Me.cmdHelp.DialogResult = System.Windows.Forms.DialogResult.None
        Me.cmdHelp.Location = New System.Drawing.Point(457, 464)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(75, 23)
        Me.cmdHelp.TabIndex = 1
        Me.cmdHelp.Text = "Help"
        Me.cmdHelp.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(376, 464)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(295, 464)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'filterForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(558, 494)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdHelp)
        Me.Name = "filterForm"
        Me.Text = "Selection Filter"
        Me.TabControl1.ResumeLayout(False)
        Me.tabFilter.ResumeLayout(False)
        Me.tabFilter.PerformLayout()
        Me.panFilA4.ResumeLayout(False)
        Me.panFilA4.PerformLayout()
        Me.panFilA3.ResumeLayout(False)
        Me.panFilA3.PerformLayout()
        Me.panFilA2.ResumeLayout(False)
        Me.panFilA2.PerformLayout()
        Me.tabFilterComplex.ResumeLayout(False)
        Me.tabFilterComplex.PerformLayout()
        Me.CMSAddRemove.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents tabFilterComplex As TabPage
    Friend WithEvents cmdHelp As Button
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button
    Friend WithEvents cmdFilCondition As Button
    Friend WithEvents lbFilCondition As ListBox
    Friend WithEvents cmdFilDivide As Button
    Friend WithEvents cmdFileTimes As Button
    Friend WithEvents cmdFilMinus As Button
    Friend WithEvents cmdFilPlus As Button
    Friend WithEvents cmdFilOR As Button
    Friend WithEvents cmdFilAND As Button
    Friend WithEvents cmdFilRight As Button
    Friend WithEvents cmdFilLeft As Button
    Friend WithEvents lbFilPars As ListBox
    Friend WithEvents cmdFilAdd As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents tbFilterText As TextBox
    Friend WithEvents CMSAddRemove As ContextMenuStrip
    Friend WithEvents cmsSelAll As ToolStripMenuItem
    Friend WithEvents cmsParNone As ToolStripMenuItem
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents cmsNone As ToolStripMenuItem
    Friend WithEvents tabFilter As TabPage
    Friend WithEvents panFilA4 As Panel
    Friend WithEvents tbFilAtext4 As TextBox
    Friend WithEvents rbFilA4Or As RadioButton
    Friend WithEvents comboFilACond4 As ComboBox
    Friend WithEvents rbFilA4And As RadioButton
    Friend WithEvents comboFilA4 As ComboBox
    Friend WithEvents panFilA3 As Panel
    Friend WithEvents tbFilAtext3 As TextBox
    Friend WithEvents rbFilA3Or As RadioButton
    Friend WithEvents comboFilACond3 As ComboBox
    Friend WithEvents rbFilA3And As RadioButton
    Friend WithEvents comboFilA3 As ComboBox
    Friend WithEvents panFilA2 As Panel
    Friend WithEvents tbFilAtext2 As TextBox
    Friend WithEvents rbFilA2Or As RadioButton
    Friend WithEvents comboFilACond2 As ComboBox
    Friend WithEvents rbFilA2And As RadioButton
    Friend WithEvents comboFilA2 As ComboBox
    Friend WithEvents tbFilAtext1 As TextBox
    Friend WithEvents comboFilACond1 As ComboBox
    Friend WithEvents comboFilA1 As ComboBox
    Friend WithEvents Label13 As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents tbFilApreview As TextBox
    Friend WithEvents cmdFilterComplex As Button
    Friend WithEvents cmdFilterSimple As Button
    Friend WithEvents Button1 As Button
End Class
