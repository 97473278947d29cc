''' <summary>
''' Points its help provider at Command.arHelpFile, and calls getsetForm through setvars on load
''' with False and on close with True.
''' </summary>
Public Class changeProtectForm

    Sub New()
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile
    End Sub

    Private Sub fixRefForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub

    Private Sub fixRefForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setvars(False)

    End Sub
    ''' <summary>
    ''' Only mode varies; all other getsetForm arguments stay fixed.
    ''' </summary>
    Sub setvars(mode As Boolean)
        getsetForm(Me, mode, setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub

End Class
