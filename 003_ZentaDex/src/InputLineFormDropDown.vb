''' <summary>
''' Shows a dialog whose caption and label come from the caller, and fills its drop-down with the
''' given strings. Designer-set items are cleared only when a list is passed. On Load it calls
''' setvars(False) and on FormClosed setvars(True). Both route the form through getsetForm with the
''' resizeFormOnly location type.
''' </summary>
Public Class InputLineFormDropDown

    Public Sub New(ByVal FormName As String, ByVal Label As String, ByVal dropVals As List(Of String))

        ' This call is required by the designer.
        InitializeComponent()
        Label1.Text = Label
        Text = FormName
        If dropVals IsNot Nothing Then
            comboBox1.Items.Clear()
            For Each s As String In dropVals
                comboBox1.Items.Add(s)
            Next
        End If
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub fixRefForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        setvars(True)
    End Sub

    Private Sub fixRefForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        setvars(False)
    End Sub

    Public Sub setvars(ByVal mode As Boolean)
        Dim useForm As System.Windows.Forms.Form = Me
        getsetForm(useForm, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub


End Class
