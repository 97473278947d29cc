<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class siteForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(siteForm))
        Me.cmdBoundary = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdSitetoFloor = New System.Windows.Forms.Button()
        Me.cmdFloorToSite = New System.Windows.Forms.Button()
        Me.tbOffset = New System.Windows.Forms.TextBox()
        Me.cbFlrTop = New System.Windows.Forms.CheckBox()
        Me.tbMinDist = New System.Windows.Forms.TextBox()
        Me.cmdMesh = New System.Windows.Forms.Button()
        Me.cmdDropLine = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.comboLStyle = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cbDelLine = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdBoundary
        '
        Me.cmdBoundary.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdBoundary.Location = New System.Drawing.Point(19, 25)
        Me.cmdBoundary.Name = "cmdBoundary"
        Me.cmdBoundary.Size = New System.Drawing.Size(140, 23)
        Me.cmdBoundary.TabIndex = 0
        Me.cmdBoundary.Text = "Site Edges >> Lines"
        Me.ToolTip1.SetToolTip(Me.cmdBoundary, "Create model lines at topography boundaries" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Unlike topography edge" & _
        "s these lines can be " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "used in snapping operations")
        Me.cmdBoundary.UseVisualStyleBackColor = True
        '
        'cmdSitetoFloor
        '
        Me.cmdSitetoFloor.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdSitetoFloor.Location = New System.Drawing.Point(395, 38)
        Me.cmdSitetoFloor.Name = "cmdSitetoFloor"
        Me.cmdSitetoFloor.Size = New System.Drawing.Size(140, 23)
        Me.cmdSitetoFloor.TabIndex = 1
        Me.cmdSitetoFloor.Text = "Site >> Floor"
        Me.ToolTip1.SetToolTip(Me.cmdSitetoFloor, "Add points to the site item to match the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "underside of the floor")
        Me.cmdSitetoFloor.UseVisualStyleBackColor = True
        '
        'cmdFloorToSite
        '
        Me.cmdFloorToSite.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdFloorToSite.Location = New System.Drawing.Point(395, 82)
        Me.cmdFloorToSite.Name = "cmdFloorToSite"
        Me.cmdFloorToSite.Size = New System.Drawing.Size(140, 23)
        Me.cmdFloorToSite.TabIndex = 2
        Me.cmdFloorToSite.Text = "Floor >> Site"
        Me.ToolTip1.SetToolTip(Me.cmdFloorToSite, "Adjust a floor element to the surface of" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "the selected site item")
        Me.cmdFloorToSite.UseVisualStyleBackColor = True
        '
        'tbOffset
        '
        Me.tbOffset.Location = New System.Drawing.Point(17, 43)
        Me.tbOffset.Name = "tbOffset"
        Me.tbOffset.Size = New System.Drawing.Size(112, 20)
        Me.tbOffset.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.tbOffset, resources.GetString("tbOffset.ToolTip"))
        '
        'cbFlrTop
        '
        Me.cbFlrTop.AutoSize = True
        Me.cbFlrTop.Location = New System.Drawing.Point(17, 73)
        Me.cbFlrTop.Name = "cbFlrTop"
        Me.cbFlrTop.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbFlrTop.Size = New System.Drawing.Size(112, 17)
        Me.cbFlrTop.TabIndex = 8
        Me.cbFlrTop.Text = "Z Align to floor top"
        Me.ToolTip1.SetToolTip(Me.cbFlrTop, "By default the underside of floor slabs are" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "used. Check this to align using floor tops.")
        Me.cbFlrTop.UseVisualStyleBackColor = True
        '
        'tbMinDist
        '
        Me.tbMinDist.Location = New System.Drawing.Point(17, 124)
        Me.tbMinDist.Name = "tbMinDist"
        Me.tbMinDist.Size = New System.Drawing.Size(112, 20)
        Me.tbMinDist.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.tbMinDist, resources.GetString("tbMinDist.ToolTip"))
        '
        'cmdMesh
        '
        Me.cmdMesh.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdMesh.Location = New System.Drawing.Point(19, 67)
        Me.cmdMesh.Name = "cmdMesh"
        Me.cmdMesh.Size = New System.Drawing.Size(140, 23)
        Me.cmdMesh.TabIndex = 13
        Me.cmdMesh.Text = "Mesh >> Lines"
        Me.ToolTip1.SetToolTip(Me.cmdMesh, "Create model lines for topography mesh" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This can be a useful visual " & _
        "aid")
        Me.cmdMesh.UseVisualStyleBackColor = True
        '
        'cmdDropLine
        '
        Me.cmdDropLine.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdDropLine.Location = New System.Drawing.Point(19, 108)
        Me.cmdDropLine.Name = "cmdDropLine"
        Me.cmdDropLine.Size = New System.Drawing.Size(140, 23)
        Me.cmdDropLine.TabIndex = 14
        Me.cmdDropLine.Text = "Lines >> Site"
        Me.ToolTip1.SetToolTip(Me.cmdDropLine, "Drape lines onto the topography as model lines")
        Me.cmdDropLine.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(395, 217)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(140, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(17, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(94, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Z Alignment Offset"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 102)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(71, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Point spacing"
        '
        'comboLStyle
        '
        Me.comboLStyle.FormattingEnabled = True
        Me.comboLStyle.Location = New System.Drawing.Point(19, 189)
        Me.comboLStyle.Name = "comboLStyle"
        Me.comboLStyle.Size = New System.Drawing.Size(140, 21)
        Me.comboLStyle.TabIndex = 11
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 170)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(81, 13)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Edge Line Style"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.tbOffset)
        Me.GroupBox1.Controls.Add(Me.cbFlrTop)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.tbMinDist)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 13)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(166, 227)
        Me.GroupBox1.TabIndex = 14
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Settings"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cbDelLine)
        Me.GroupBox2.Controls.Add(Me.cmdDropLine)
        Me.GroupBox2.Controls.Add(Me.comboLStyle)
        Me.GroupBox2.Controls.Add(Me.cmdBoundary)
        Me.GroupBox2.Controls.Add(Me.cmdMesh)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Location = New System.Drawing.Point(188, 13)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(190, 227)
        Me.GroupBox2.TabIndex = 15
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Lines"
        '
        'cbDelLine
        '
        Me.cbDelLine.AutoSize = True
        Me.cbDelLine.Location = New System.Drawing.Point(49, 138)
        Me.cbDelLine.Name = "cbDelLine"
        Me.cbDelLine.Size = New System.Drawing.Size(104, 17)
        Me.cbDelLine.TabIndex = 15
        Me.cbDelLine.Text = "Delete pick lines"
        Me.ToolTip1.SetToolTip(Me.cbDelLine, "Delete the original lines once they have been" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "draped onto the site.")
        Me.cbDelLine.UseVisualStyleBackColor = True
        '
        'siteForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(547, 252)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdFloorToSite)
        Me.Controls.Add(Me.cmdSitetoFloor)
        Me.HelpProvider1.SetHelpKeyword(Me, "SITE TOOLS")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "siteForm"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Site Tools"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdBoundary As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents cmdSitetoFloor As System.Windows.Forms.Button
    Friend WithEvents cmdFloorToSite As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents tbOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cbFlrTop As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tbMinDist As System.Windows.Forms.TextBox
    Friend WithEvents comboLStyle As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdMesh As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdDropLine As System.Windows.Forms.Button
    Friend WithEvents cbDelLine As System.Windows.Forms.CheckBox
End Class
