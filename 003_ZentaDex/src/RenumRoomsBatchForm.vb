''' <summary>
''' Keeps this dialog's size and its four checkbox choices under the Rooms settings group, restoring
''' them when constructed and saving them when either button is clicked.
''' </summary>
Public Class RenumRoomsBatchForm

    ''' <summary>
    ''' True saves the form size and checkboxes; False restores them.
    ''' </summary>
    Public Sub setvars(mode As Boolean)
        getsetForm(Me, mode, setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)

        ' One call per checkbox both reads and writes, so restore and save share one key list.
        getSetIntVar("Rooms",
                    cbViews.Checked,
                    "Views",
                    mode, True)
        getSetIntVar("Rooms",
        cbDoors.Checked,
        "Doors",
        mode, True)
        getSetIntVar("Rooms",
        cbWindows.Checked,
        "Windows",
        mode, True)
        getSetIntVar("Rooms",
        cbNotes.Checked,
        "Notes",
        mode, True)


    End Sub


    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        HelpProvider1.HelpNamespace = Command.arHelpFile
        ' Add any initialization after the InitializeComponent() call.

        'restore position
        setvars(False)
    End Sub

    Private Sub cbCancel_Click(sender As Object, e As System.EventArgs) Handles cmdClose.Click
        'save position
        setvars(True)
    End Sub

    Private Sub cmdProcess_Click(sender As Object, e As System.EventArgs) Handles cmdProcess.Click

        'save position
        setvars(True)
    End Sub

End Class
