' Runs a room-mass settings form through one setvars routine, where False loads saved values into
' the controls and True stores them back. The constructor loads once and the FormClosing handler
' saves, so values carry over between sessions. On load, the parameter combo box and checked list
' are filled with room parameter names, and the lists are built again from linked models when the
' host yields none. On save, every control value is also written to a shared text parameter on the
' project information element. When rooms are passed in, the form hides its delete, update-all and
' pick buttons.
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB

Public Class roomMassesForm

    Sub New(Optional rms As List(Of Room) = Nothing)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile
        ' Stored before setvars runs, because setvars reads inRooms at its end to decide which
        ' buttons to show.
        inRooms = rms
        setvars(False)
    End Sub
    Public Sub setvars(mode As Boolean)

        '--set form size/loc
        getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)
        '--set trackbar
        getSetStrVar("roomMasses", TrackBar1.Value, "transparency", mode, "50", False, Nothing)
        getSetStrVar("roomMasses", cbLinks.Checked, "links", mode, False, False, Nothing)
        ' The lists are filled only when loading; saving reads whatever the controls already hold.
        If mode = False Then
            Dim pars() As String
fillPars:
            pars = tableParVals(New List(Of Category) From {getCat("Rooms", "", Nothing, BuiltInCategory.INVALID)}, True, True, False, Nothing, True, Nothing, False, False, ":", True, Nothing, False, Nothing,
                                Nothing, False, False, cbLinks.Checked, False)
            If pars IsNot Nothing Then
                For index = 0 To pars.GetUpperBound(0)
                    comboPar.Items.Add(pars(index))
                    lbPars.Items.Add(pars(index))
                Next
            Else
                If GetLinkedDocuments(MYactiveDoc.doc, "").Count = 0 Then
                    MsgBox("There are no rooms in your project. Please create and try again.")

                ElseIf Not cbLinks.Checked Then
                    ' No room parameters were found but the model has links, so turn on links and
                    ' build the lists again from the linked rooms.
                    cbLinks.Checked = True
                    ' This retry can run only once, because cbLinks is now checked and the ElseIf
                    ' cannot match a second time.
                    GoTo fillPars
                End If


            End If

        End If
        ' Restored after the lists are filled, so the saved text is set once the items exist; the
        ' default is Department.
        getSetStrVar("roomMasses", comboPar.Text, "par", mode, "Department", False, Nothing)

        If mode = True Then
            '--get checked items
            Dim checkedItems As String = ""
            For Each itemChecked As String In lbPars.CheckedItems
                ' Each name is followed by a brace, for example "Department{Name{".
                checkedItems &= itemChecked & "{"
            Next
            getSetStrVar("roomMasses", checkedItems, "SelectedPars", mode, "Department", False, Nothing)
        Else
            '--set the checked items
            Dim selected = ""
            getSetStrVar("roomMasses", selected, "SelectedPars", mode, "Department", False, Nothing)
            ' Splitting "Department{Name{" gives "Department", "Name" and an empty last piece; the
            ' Contains check below checks a piece only if it names a listed parameter.
            Dim selectedPars() As String = selected.Split("{"c)
            For n = 0 To selectedPars.GetUpperBound(0)
                If lbPars.Items.Contains(selectedPars(n)) = True Then
                    Dim index = lbPars.Items.IndexOf(selectedPars(n))
                    lbPars.SetItemChecked(index, True)
                End If
            Next
        End If

        'add shared par to doc
        Dim parName = "roomMasses_ZentaDex"
        ' Control values are stored on the project only when this check on the shared parameter
        ' returns True.
        If chkCreateSharedProjectParameterAndAssociateToProjectOrCatsForge(parName, True, SpecTypeId.String.Text, True, MYactiveDoc.doc, True, True, Nothing, "", False, BuiltInParameterGroup.INVALID, False, "") = True Then
            If mode = True Then
                'get par values 
                If MYactiveDoc.doc.IsModifiable = True Then
                    Dim pi = GetProjectInfoElem(Nothing, Nothing)
                    GetSetParVal(pi, parName, getControlValues(Me.Controls, Nothing, True, False, True, True), False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                Else
                    Using t As New Transaction(MYactiveDoc.doc, "SavePars")
                        t.Start()
                        Dim pi = GetProjectInfoElem(Nothing, Nothing)
                        GetSetParVal(pi, parName, getControlValues(Me.Controls, Nothing, True, False, True, True), False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        t.Commit()
                    End Using
                End If


            End If

        End If

        If inRooms IsNot Nothing Then
            cmdDelete.Visible = False
            cmdUpdAll.Visible = False
            cmdPick.Visible = False
            cmdAll.Text = "Create Mass"
        Else
            cmdDelete.Visible = True
            cmdUpdAll.Visible = True
            cmdPick.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Saves the current control values whenever the form is closing, by any route.
    ''' </summary>
    Private Sub roomMassesForm_FormClosed(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.setvars(True)
    End Sub
    ''' <summary>
    ''' Nothing keeps the full set of buttons; a room list switches the form to create-only.
    ''' </summary>
    Dim inRooms As List(Of Room) = Nothing

    Private Sub SelectAllToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SelectAllToolStripMenuItem.Click
        mySelectAll(lbPars, False)
    End Sub

    Private Sub SelectNoneToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SelectNoneToolStripMenuItem.Click
        mySelectAll(lbPars, True)
    End Sub
End Class
