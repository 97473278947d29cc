''' <summary>
''' Restores the dialog's size and its All / This View choice from stored settings when it is
''' constructed, and writes them back when it closes, by calling setvars with False on load and True
''' on close.
''' </summary>
Public Class foreBackForm

    Public Sub setvars(ByVal mode As Boolean)
        Dim tform As System.Windows.Forms.Form = Me
        getsetForm(tform, mode, setFormLocationType.resizeFormOnly)

        getSetStrVar("ImportInstances", Me.rbAll.Checked, "All", mode, True)
        getSetStrVar("ImportInstances", Me.rbThisView.Checked, "View", mode, False)
    End Sub

    Public Sub New()
        InitializeComponent()
        Me.HelpProvider1.HelpNamespace = Command.arHelpFile
        Me.setvars(False)
    End Sub

    Private Sub foreBackForm_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me.setvars(True)
    End Sub

End Class
