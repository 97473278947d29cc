' Shows a dialog with the caller's title and message and a checkbox. When OK is clicked, the
' checkbox state is copied into the shared defResponse, which callers can read after the form
' closes. The window size is restored on load and saved on close through setvars.
Imports System.ComponentModel

Public Class msgboxyesnodefaultform

    ''' <summary>
    ''' Shared across instances, it keeps its last value until OK is clicked again.
    ''' </summary>
    Public Shared defResponse As Boolean = False

    Public Sub New(ByVal FormName As String, ByVal Label As String, Optional ByRef useAsDefault As Boolean = True)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        lblMessage.Text = Label
        Me.Text = FormName
        cbDefault.Checked = useAsDefault
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        defResponse = cbDefault.Checked
    End Sub

    Private Sub fixRefForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub

    Private Sub fixRefForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        setvars(False)
    End Sub

    Sub setvars(ByVal mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)

    End Sub

End Class
