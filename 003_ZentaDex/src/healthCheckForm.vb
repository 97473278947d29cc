' Hosts the Revit model health-check panel, where each button hands off to a routine in
' healthCheck or another cleanup module and the form itself only routes clicks. The tabBars
' control repaints through healthCheck.drawBars, and the latest PaintEventArgs is kept in a shared
' field. The form's location is restored in the constructor and saved on Closed through the same
' setvars call with its mode flipped. Double-clicking a summary cell routes by the cell's text to
' worksets, design options, a single workset or a family.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Imports System.ComponentModel
Public Class healthCheckForm
    ''' <summary>
    ''' Replaced on every tabBars paint, and being Shared it holds one value across all instances of
    ''' the form.
    ''' </summary>
    Public Shared pea As PaintEventArgs
    ''' <summary>
    ''' The constructor passes False and Closed passes True; the locationOnly argument limits
    ''' getsetForm to the form's position.
    ''' </summary>
    Public Sub setvars(mode As Boolean)
        getsetForm(Me, mode, setFormLocationType.locationOnly, False, False, False, "", False, Nothing)
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.


        Me.HelpProvider1.HelpNamespace() = Command.arHelpFile


        setvars(False) ' to set the form location

        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Despite its name this handles tabBars.Paint, so the bars are redrawn whenever the tab
    ''' control repaints rather than the whole form.
    ''' </summary>
    Private Sub healthCheckForm_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles tabBars.Paint
        pea = e
        healthCheck.drawBars(e)
    End Sub

    Private Sub healthCheckForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
    End Sub

    Public Sub setTooltip(c As Control, value As String)
        ToolTip1.SetToolTip(c, value)
    End Sub

    Private Sub cmdGroups_Click(sender As Object, e As EventArgs) Handles cmdGroups.Click
        groupCleanup.groups()
    End Sub

    Private Sub cmdImports_Click(sender As Object, e As EventArgs) Handles cmdImports.Click
        Dim uiapp = New UIApplication(healthCheck.app)
        Command.showlistimportsform(uiapp)
    End Sub

    Private Sub cmdViews_Click(sender As Object, e As EventArgs) Handles cmdViews.Click
        cleanup.gt(MYactiveUIDoc.uidoc, True)
    End Sub

    Private Sub cmdInplace_Click(sender As Object, e As EventArgs) Handles cmdInplace.Click
        inplacefamViewCreator.main()
    End Sub

    Private Sub cmdRooms_Click(sender As Object, e As EventArgs) Handles cmdRooms.Click
        healthCheck.deleteRooms(Nothing)
    End Sub

    Private Sub healthCheckForm_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed
        setvars(True) ' to get and save the form location
    End Sub

    Private Sub cmdModel_Click(sender As Object, e As EventArgs) Handles cmdModel.Click
        healthCheck.modelLineViewCreator(Nothing)
    End Sub

    Private Sub cmdWarnings_Click(sender As Object, e As EventArgs) Handles cmdWarnings.Click
        healthCheck.listWarnings(Nothing, False)
    End Sub

    Private Sub cmdCatOver_Click(sender As Object, e As EventArgs) Handles cmdCatOver.Click
        healthCheck.openIDsofData("CatOver", False, True)
    End Sub
    Private Sub cmdElOver_Click(sender As Object, e As EventArgs) Handles cmdElOver.Click
        healthCheck.openIDsofData("ElOver", True, False)
    End Sub

    Private Sub cmdTypeMark_Click(sender As Object, e As EventArgs) Handles cmdTypeMark.Click
        healthCheck.listTypeMarks("TypeMark")
    End Sub

    Private Sub cmdFamilies_Click(sender As Object, e As EventArgs) Handles cmdFamilies.Click
        healthCheck.openFamiliesFolder()
    End Sub

    ''' <summary>
    ''' Wired to double-clicks only. The text is checked in order: the two fixed labels, then user
    ''' workset names, and anything left goes to openFamily; for example, "Level 1" with no workset
    ''' of that name is opened as a family.
    ''' </summary>
    Private Sub dgSummary_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgSummary.CellContentDoubleClick
        Dim s As String = dgSummary.CurrentCell.Value

        Dim ws As Workset

        If s = "Worksets" Then
            worksetViewCreator.main(Nothing)
        ElseIf s = "Design Options" Then
            Dim uiapp = New UIApplication(healthCheck.app)
            Command.showdesoptsform(uiapp)
            ' Setting DialogResult ends a modal showing of this form once the design options form
            ' has been opened.
            Me.DialogResult = DialogResult.Cancel
            Exit Sub
        Else
            ' If this returns Nothing, the loop is skipped and the text goes straight to
            ' openFamily.
            Dim worksets As List(Of Workset) = myGetWorksets(MYactiveDoc.doc, WorksetKind.UserWorkset)
            If worksets IsNot Nothing Then
                For Each ws In worksets
                    If ws.Name = s Then
                        worksetViewCreator.main(ws)
                        Exit Sub
                    End If
                Next
            End If
            healthCheck.openFamily(s)
        End If

    End Sub

    Private Sub cmdViewsNoTemplate_Click(sender As Object, e As EventArgs) Handles cmdViewsNoTemplate.Click
        healthCheck.openIDsofData("ViewsNoTemplate", False, False)
    End Sub

End Class
