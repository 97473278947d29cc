' Settings dialog for creating floors from rooms: the constructor loads saved values into the
' controls, and closing the form writes them back under the "roomFloors" group through
' getSetStrVar. Loading also fills the floor type list from the active document and the
' finish-surface choices.
Imports Autodesk.Revit.DB

Public Class roomFloorsForm

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile
        setvars(False)

    End Sub

    '================================================================================
    '===	setvars.  Writes variables to files (mode=True) or reads from files 
    '       (mode=False) for the form.
    Public Sub setvars(mode As Boolean)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        getSetStrVar("roomFloors", tbOffset.Text, "Offset", mode, "0", False, Nothing)
        getSetStrVar("roomFloors", cbDoors.Checked, "Doors", mode, False, False, Nothing)
        getSetStrVar("roomFloors", cbOffsetbyThickness.Checked, "OffsetbyThickness", mode, False, False, Nothing)
        getSetStrVar("roomFloors", comboFloors.Text, "FloorType", mode, "Default", False, comboFloors)
        Dim floorTypes As List(Of FloorType)
        ' The lists are rebuilt only when reading; when writing, the current selections are saved
        ' as they stand.
        If Not mode Then
            floorTypes = ExtensionsModule.myGetFloorTypes(MYactiveDoc.doc, Nothing, True)
            comboFloors.Items.Clear()
            For Each ft As FloorType In floorTypes
                comboFloors.Items.Add(ft.Name)
            Next
            comboFinish.Items.Clear()
            comboFinish.Items.Add("Core Center")
            comboFinish.Items.Add("Core Faces")
            comboFinish.Items.Add("Center")
            comboFinish.Items.Add("Finish")
        End If
        ' This runs after the lists are rebuilt, so when reading, the stored floor type is applied
        ' to the filled combo box.
        getSetStrVar("roomFloors", comboFloors.Text, "FloorType", mode, "Default", False, comboFloors)
        getSetStrVar("roomFloors", comboFinish.Text, "FinishSurface", mode, "Finish", False, comboFinish)
        getSetStrVar("roomFloors", cbUseDefaultFloor.Checked, "UseDefault", mode, False, False, Nothing)
        getSetStrVar("roomFloors", cbUseRoomFloor.Checked, "UseRoomFloor", mode, False, False, Nothing)
        getSetStrVar("roomFloors", cbRoomNum.Checked, "AssignRmNum", mode, False, False, Nothing)

    End Sub

    ''' <summary>
    ''' Saves every setting each time the form closes, whatever the reason for closing.
    ''' </summary>
    Private Sub roomFloorsForm_FormClosed(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub

    ''' <summary>
    ''' The manual offset box stays editable only while offset by thickness is unchecked.
    ''' </summary>
    Private Sub cbOffsetbyThickness_CheckedChanged(sender As Object, e As EventArgs) Handles cbOffsetbyThickness.CheckedChanged
        If cbOffsetbyThickness.Checked Then
            tbOffset.Enabled = False
        Else
            tbOffset.Enabled = True
        End If
    End Sub

End Class
