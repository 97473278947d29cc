''' <summary>
''' Dialog whose four buttons each store a code in the shared result: 1 for cmdRegen, 2 for cmdOpen,
''' 3 for cmdExcel, 4 for cmdCancel. On load and close it calls getsetForm through setvars, passing
''' False and True.
''' </summary>
Public Class openRegenForm
    ''' <summary>
    ''' Shared across all instances and starts at -1; the form never resets it, so a code from an
    ''' earlier showing stays until another button is pressed.
    ''' </summary>
    Public Shared result As Integer = -1
    Private Sub cmdRegen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRegen.Click
        result = 1
    End Sub

    Private Sub cmdOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpen.Click
        result = 2
    End Sub
    Private Sub cmdExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExcel.Click
        result = 3
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        result = 4
    End Sub

    Private Sub fixRefForm_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        setvars(True)

    End Sub

    Private Sub fixRefForm_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        setvars(False)
    End Sub


    Public Sub setvars(mode As Boolean)
        getsetForm(Me, mode, setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub


End Class
