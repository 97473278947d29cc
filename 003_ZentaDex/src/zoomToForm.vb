' Sets up a Revit add-in dialog with the command's help file. Both OK and Cancel call
' setvars(True), passing getsetForm the resizeAndLoadData location type.
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB

Public Class zoomToForm

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.HelpProvider1.HelpNamespace = Command.arHelpFile
        ' This runs in the constructor rather than a Load handler, so mode False is applied before
        ' the form is ever shown.
        setvars(False)
    End Sub

    Public Sub setvars(mode As Boolean)
        Dim useForm As System.Windows.Forms.Form = Me
        getsetForm(useForm, mode, formControls.setFormLocationType.resizeAndLoadData, True, False, False, "", False, Nothing)
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        setvars(True)

    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        setvars(True)

    End Sub
End Class
