Imports System.Windows.Forms

''' <summary>
''' Dialog for the deletion-protection commands. Its help topic comes from the add-in help file.
''' </summary>
Public Class deleteProtectForm

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile

    End Sub

    Private Sub fixRefForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub

    Private Sub fixRefForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        setvars(False)
    End Sub

    ''' <summary>
    ''' The same helper runs with mode False on load and True on close.
    ''' </summary>
    Sub setvars(mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub
End Class
