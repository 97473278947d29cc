''' <summary>
''' Options dialog for the line conversion. Its window placement and three checkboxes are loaded
''' when the form is built and stored again when it closes, both through setvars.
''' </summary>
Public Class linesToBoundariesForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'help
        Me.HelpProvider1.HelpNamespace = arHelpFile

        ' Called with False here and with True on closing, so one mapping both reads and writes
        ' the form state.
        setvars(False)

    End Sub

    Private Sub linesToBoundariesFormFormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub
    Public Sub setvars(mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeAndLoadData, True, False, False, "", False, Nothing)

        getSetStrVar("LineBoundaries", cbAreas.Checked, "Areas", mode, True, False, Nothing)
        getSetStrVar("LineBoundaries", cbRooms.Checked, "Rooms", mode, True, False, Nothing)
        getSetStrVar("LineBoundaries", cbDelete.Checked, "Delete", mode, True, False, Nothing)
    End Sub

End Class
