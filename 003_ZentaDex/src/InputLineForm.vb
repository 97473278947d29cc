Public Class InputLineForm
    Public Sub New(FormName As String, Label As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Label1.Text = Label
        Me.Text = FormName
    End Sub
    ''' <summary>
    ''' Form layout passes through getsetForm with mode False on load and True on close.
    ''' </summary>
    Private Sub fixRefForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub


    Private Sub fixRefForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        setvars(False)
    End Sub
    Sub setvars(mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub
End Class
