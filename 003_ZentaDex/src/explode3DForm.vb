''' <summary>
''' Saves and restores the explode dialog's distance, factor and chosen radio option under the
''' "explode3D" section. setvars passes one direction flag to every helper: True when the form is
''' closing and False when it is first shown. The defaults are 20, 4 and by-factor.
''' </summary>
Public Class explode3DForm

    Public Sub setvars(ByVal mode As Boolean)
        getsetForm(Me, mode, setFormLocationType.resizeFormOnly)
        getSetStrVar("explode3D", tbDistance.Text, "Distance", mode, "20", True)
        getSetStrVar("explode3D", tbFactor.Text, "Factor", mode, "4")
        getSetIntVar("explode3D", rbFactor.Checked, "byFactor", mode, True)
        getSetIntVar("explode3D", rbDistance.Checked, "byDist", mode, False)
    End Sub

    Private Sub explode3DForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub
    Private Sub explode3DForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        setvars(False)
    End Sub

    Public Sub New()

        InitializeComponent()
        HelpProvider1.HelpNamespace = Command.arHelpFile

    End Sub

End Class
