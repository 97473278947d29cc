''' <summary>
''' Keeps the form's size and its Higher and Auto check boxes in step with values stored under
''' RmHeight: the constructor calls setvars with False after setting the help file, and FormClosing
''' calls it with True.
''' </summary>
Public Class roomHeightsForm

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        Me.HelpProvider1.HelpNamespace = Command.arHelpFile
        setvars(False)
    End Sub


    Public Sub setvars(mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        Utils.getSetStrVar("RmHeight", cbHigher.Checked, "Higher", mode, False, False, Nothing)
        Utils.getSetStrVar("RmHeight", cbAuto.Checked, "Auto", mode, False, False, Nothing)

    End Sub

    Private Sub roomHeightsForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub


End Class
