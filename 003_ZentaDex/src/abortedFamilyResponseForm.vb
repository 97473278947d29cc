''' <summary>
''' Dialog that shows a file name and stores which of six buttons the user pressed in a shared
''' response field, which the caller reads after the dialog closes. When shown it calls
''' setvars(False), which passes the form to getsetForm and then puts the mouse pointer on the
''' resume button; when closing it calls setvars(True).
''' </summary>
Public Class abortedFamilyResponseForm
    ''' <summary>
    ''' Nothing here resets it, so closing without a button click leaves the value from an earlier
    ''' showing.
    ''' </summary>
    Public Shared response As afResponse
    Public Sub New(file As String)

        InitializeComponent()

        lblFile.Text = file

    End Sub
    Public Sub setvars(mode As Boolean)
        getsetForm(Me, mode, setFormLocationType.resizeFormOnly, False, False, False, "", False, Nothing)

        If mode = False Then
            Dim cPos As Cursor = New Cursor(Cursor.Current.Handle)
            ' Cursor.Position is shared, so this moves the system pointer; e.g. form X 100, button
            ' X 40, width 80 gives X 180.
            cPos.Position = New Point(MyBase.Location.X + cmdResume.Location.X + cmdResume.Width / 2, Location.Y + cmdResume.Location.Y + cmdResume.Height / 2)
        End If

    End Sub

    Private Sub cmdAbort_Click(sender As Object, e As EventArgs) Handles cmdAbort.Click
        response = afResponse.rAbort
    End Sub

    Private Sub cmdResume_Click(sender As Object, e As EventArgs) Handles cmdResume.Click
        response = afResponse.rContinue
    End Sub

    Private Sub cmdRestart_Click(sender As Object, e As EventArgs) Handles cmdRestart.Click
        response = afResponse.rRestart
    End Sub

    Private Sub cmdOpen_Click(sender As Object, e As EventArgs) Handles cmdOpen.Click
        response = afResponse.rOpen
    End Sub

    Private Sub cmdSkip_Click(sender As Object, e As EventArgs) Handles cmdSkip.Click
        response = afResponse.rSkip
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        response = afResponse.rIgnore
    End Sub

    Private Sub abortedFamilyResponseForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub

    Private Sub abortedFamilyResponseForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        setvars(False)
    End Sub
End Class
