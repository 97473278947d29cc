''' <summary>
''' Records which choice the user picks in this dialog: each button handler stores its own code in
''' clickedType, which a caller can read after the form closes. On Load the form calls setvars with
''' False, and on FormClosed with True, so formControls.getsetForm runs with the resize-only
''' location option at both ends of the form's life.
''' </summary>
Public Class RenumMasterForm
    ''' <summary>
    ''' Stays 0 until a handler runs; a later click overwrites an earlier one, so only the last
    ''' button clicked counts.
    ''' </summary>
    Public clickedType As Integer
    Private Sub cmdRooms_Click(sender As Object, e As EventArgs) Handles cmdRooms.Click
        clickedType = 1
    End Sub

    Private Sub cmdElev_Click(sender As Object, e As EventArgs) Handles cmdElev.Click
        clickedType = 3
    End Sub

    Private Sub cmdDoors_Click(sender As Object, e As EventArgs) Handles cmdDoors.Click
        clickedType = 4
    End Sub

    Private Sub cmdWindows_Click(sender As Object, e As EventArgs) Handles cmdWindows.Click
        clickedType = 5
    End Sub

    Private Sub cmdBatchRooms_Click(sender As Object, e As EventArgs) Handles cmdBatchRooms.Click
        clickedType = 2
    End Sub

    Private Sub cmdEverything_Click(sender As Object, e As EventArgs) Handles cmdEverything.Click
        clickedType = 7
    End Sub

    Private Sub cmdMirr_Click(sender As Object, e As EventArgs)
        clickedType = 6
    End Sub
    Private Sub fixRefForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub

    Private Sub fixRefForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        setvars(False)
    End Sub

    ''' <summary>
    ''' Both event handlers route through here, differing only in mode.
    ''' </summary>
    Public Sub setvars(mode As Boolean)
        formControls.getsetForm(
            Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
    End Sub
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        Me.HelpProvider1.HelpNamespace = Command.arHelpFile

    End Sub
End Class
