' Loads and saves the user's settings for building masses from Revit areas. A single routine,
' setvars, runs in both directions. Called with False from the constructor, it fills the parameter
' and area scheme lists and then restores the saved choices. Called with True on closing, it
' stores the choices and writes the form's control values into a project parameter on the project
' information element. The lists must be filled before restoring, because a checked item is
' restored only if it is already in the list.
Imports Autodesk.Revit.DB

Public Class areaMassesForm

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        HelpProvider1.HelpNamespace = Command.arHelpFile

        ' This runs after InitializeComponent so that the controls exist when they are filled.
        setvars(False)

    End Sub

    ''' <summary>
    ''' False reads the stored values into the controls, and True writes the control values back
    ''' out.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)

        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly)

        getSetStrVar("areaMasses", cbLinks.Checked, "links", mode, False)

        If mode = False Then
            If mode = False Then
                Dim cat As Category = getCat("areas")
                Dim pars() As String = tableParVals(New List(Of Category) From {cat},
                    commonParsOnly:=False,
                    staticAndRev:=True,
                    byInstance:=True,
                    writeableonly:=True, parsOnly:=True,
                    includeLinks:=cbLinks.Checked
                )
                pars = pars.myAddValue("Level", )

                If pars Is Nothing Then
                    If GetLinkedDocuments(MYactiveDoc.doc).Count = 0 Then
                        MsgBox("No areas in project. Please create and try again.")
                    Else
                        ' Only the checkbox changes here and the lists stay empty, but closing
                        ' saves the checked state, so links are included the next time the form
                        ' opens.
                        cbLinks.Checked = True
                    End If
                Else
                    For i As Integer = 0 To pars.GetUpperBound(0)
                        comboPar.Items.Add(pars(i))
                        lbPars.Items.Add(pars(i))
                    Next
                    Dim schemes As List(Of AreaScheme) = areaMasses.getAreaSchemes
                    For Each sch As AreaScheme In schemes
                        comboAreaScheme.Items.Add(sch.Name)
                    Next
                End If
            End If
        End If

        ' "Area Type" and "Rentable" are the defaults used when nothing is stored.
        getSetStrVar("areaMasses", comboPar.Text, "par", mode, "Area Type", , comboPar)
        getSetStrVar("areaMasses", comboAreaScheme.Text, "scheme", mode, "Rentable", , comboAreaScheme)


        If mode = True Then

            ' Checked names are joined with "{", so "Name" and "Level" become "Name{Level{". The
            ' trailing separator yields an empty last item that matches no list entry.
            Dim selectedPars As String = ""
            For Each itm As String In lbPars.CheckedItems
                selectedPars &= itm & "{"
            Next

            getSetStrVar("areaMasses", selectedPars, "SelectedPars", mode, "")

        Else

            Dim selectedPars As String = ""
            getSetStrVar("areaMasses", selectedPars, "SelectedPars", mode, "")
            Dim parItems() As String = selectedPars.Split("{"c)

            For i As Integer = 0 To parItems.GetUpperBound(0)
                ' Saved names that are no longer offered are skipped.
                If lbPars.Items.Contains(parItems(i)) = True Then
                    Dim idx As Integer = lbPars.Items.IndexOf(parItems(i))
                    lbPars.SetItemChecked(idx, True)
                End If
            Next

        End If

        Dim parName As String = "areaMasses_ZentaDex"

        ' Saving goes ahead only if this shared length parameter exists or can be created.
        Dim success As Boolean = chkCreateSharedProjectParameterAndAssociateToProjectOrCatsForge(
            parName, True, SpecTypeId.Length, True, MYactiveDoc.doc,
            True, True)


        If success = True Then

            If mode = True Then
                ' An already modifiable document is written directly; otherwise the write needs
                ' its own transaction.
                If MYactiveDoc.doc.IsModifiable = True Then
                    Dim e As Element = GetProjectInfoElem()
                    GetSetParVal(e, parName, getControlValues(Me.Controls, , True, , True))
                Else
                    Using t As New Transaction(MYactiveDoc.doc, "SavePars")
                        t.Start()
                        Dim e As Element = GetProjectInfoElem()
                        GetSetParVal(e, parName, getControlValues(Me.Controls, , True, , True))
                        t.Commit()
                    End Using
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' This handles FormClosing despite the name, so settings are saved on every close.
    ''' </summary>
    Private Sub areaMassesForm_FormClosed(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        setvars(True)
    End Sub


End Class
