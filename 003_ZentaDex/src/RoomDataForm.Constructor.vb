' Builds the room data form: sets the help file, records form-to-grid margins, applies
' formControls settings, hides the shape-crop and elevation-extend controls when the Revit version
' is "13", then lays out the controls once.
Imports System.ComponentModel
Imports Autodesk.Revit.Creation
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Partial Public Class RoomDataForm
    Inherits System.Windows.Forms.Form

    Protected m_treeTypeNodes As ArrayList = New ArrayList
    Protected m_types As ArrayList = New ArrayList
    Dim firstRun As Boolean = True

    Public Sub New(ByVal obj As Object)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile

        dgvWidthDiff = Me.Width - dgv.Width
        dgvWidthDiff = Me.Width - (GroupBox2.Width + 50)
        dgvHeightDiff = Me.Height - dgv.Height

        formControls.getsetForm(Me, False, formControls.setFormLocationType.resizeFormAndControls)
        setvars(False)
        tagCatsElev = Nothing
        tagCatsPlan = Nothing

        ' The extend box is set to "0" before it is hidden, so it holds zero while not visible.
        If Command.RevitVersion = "13" Then
            cbShapeCrop.Visible = False
            tbElevExtend.Text = "0"
            tbElevExtend.Visible = False
            Label18.Visible = False
        End If


        ' Runs the resize logic directly so the controls fit the margins measured above.
        RoomDataForm_Resize(Nothing, Nothing)
        formControls.setComboWidth(lbGridFillRegionType)
        formControls.setComboWidth(lbGridFam)

    End Sub

End Class
