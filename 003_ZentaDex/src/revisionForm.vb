Imports System.Windows.Forms
Imports Autodesk.Revit.DB
Imports UI = Autodesk.Revit.UI

''' <summary>
''' F1 on the form or either button opens the help index at "Revision Monitoring".
''' </summary>
Public Class revisionForm

    'For the revision delete monitor
    '=========================================================

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.HelpProvider1.HelpNamespace = Command.arHelpFile

    End Sub

    Private Sub fixRefForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub

    Private Sub fixRefForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        setvars(False)
    End Sub

    ''' <summary>
    ''' Load passes False and FormClosed passes True; the flag goes unchanged to
    ''' formControls.getsetForm.
    ''' </summary>
    Public Sub setvars(mode As Boolean)

        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)

    End Sub

End Class
