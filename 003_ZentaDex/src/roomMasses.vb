' Builds one mass family per Revit room from the room's solid geometry, loads and places it in the
' project, and gives each mass a material and copies of chosen room parameter values. Execute
' hands control to makeRoomMass, which reshows its dialog in a loop until the user cancels or
' finishes. Shared parameters are first added to a template family saved as .rft. Each room then
' gets its own family document made from that template, saved to a temporary folder, loaded and
' placed, and all of it runs inside one TransactionGroup. Once the masses are placed,
' createMass3dView and createMultiMass3DViews can build 3D views that use the two filter helpers,
' and removeFamilyFromProj clears earlier masses.
Imports System.IO
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.Attributes


''' <summary>
''' Manual transaction mode is needed because makeRoomMass and the view helpers open their own
''' Transaction and TransactionGroup objects instead of running inside one made by Revit.
''' </summary>
<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.UsingCommandData)>
Public Class roomMasses
    Implements IExternalCommand

#Region "Reset Rooms"

    ''' <summary>Automatic Interface methods run when button clicked</summary>
    Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute

        Dim uiapp As UIApplication = commandData.Application
        Dim app As Autodesk.Revit.ApplicationServices.Application = uiapp.Application
        Dim uidoc As UIDocument = uiapp.ActiveUIDocument
        Dim doc As document = uidoc.Document


        ' Runs before makeRoomMass, which in several places reads the shared MYactiveDoc,
        ' MYactiveApp and MYactiveUIDoc holders rather than the doc argument.
        Call myDocInit(commandData)
        makeRoomMass(doc)
        ' Succeeded is returned on every path, including cancelling the dialog or deleting without
        ' creating anything.
        Return Result.Succeeded

    End Function

#End Region

#Region "room Mesh"

    ''' <summary>
    ''' When inRooms is given, those rooms are used and no picking or collecting of rooms takes
    ''' place; otherwise the button that closed the dialog decides between picking one room at a
    ''' time and taking every room.
    ''' </summary>
    Public Shared Sub makeRoomMass(Optional ByVal doc As Document = Nothing, Optional ByVal inRooms As List(Of Room) = Nothing)

        ' Used with colourBy as the name pattern handed to removeFamilyFromProj; each family file
        ' is named RoomMass_ + colourBy + value + room name, so every mass grouped by one
        ' parameter shares this prefix.
        Const ArfamPrefix As String = "RoomMass_"
        ' Material names are this stub + colourBy + "_" + value, so masses with the same value
        ' share one material and one colour.
        Const roomMaterialStub As String = "RmMassMat_"

        ' Colour palette: only each entry's CutForegroundPatternColor is read, and matidx cycles
        ' through the entries, going back to 0 after the last.
        Dim OMs As List(Of OverrideGraphicSettings) = createOverrideGraphicsSet(20, 1)
        Dim matidx As Integer = 0

        ' Stays set for the whole routine and is cleared again at routineexit.
        Command.suspendUpdater = True

#Region "form"

        ' One form instance is reused every time control jumps back to RESET, so its checked
        ' items, combo text and slider keep their values between passes; it is disposed only at
        ' routineexit.
        Dim myform As New roomMassesForm(inRooms)

        ' Its PathName is compared with each room's document to spot rooms that come from linked
        ' models.
        Dim defDoc As Document = MYactiveDoc.doc
        Dim AreIncludingLinks As Boolean = False

        'Sometimes called with a doc 
RESET:
        ' Any result other than OK skips straight to routineexit.
        Dim result As Windows.Forms.DialogResult = myform.ShowDialog
        If result = Windows.Forms.DialogResult.OK Then

            AreIncludingLinks = myform.cbLinks.Checked

            ' The shared parameter file is switched before definitions are checked and read below;
            ' the call at routineexit with the first flag True is its counterpart.
            setSharedParameterFileToZentaDex(False, True, False)
            setSharedParameterFileToZentaDex(False, False, False)

            Dim writeOutputString As String = ""

#Region "Parameter Checks"

            Dim colourBy As String
            Dim idx As Integer = 0
            Const paramMat As String = "RoomMassMaterial"
            Dim Created As Boolean = False
            ' The material-reference parameter must exist in the shared parameter file because it
            ' is added to every mass family and receives the material id; if it can't be added,
            ' the routine ends.
            If Not ParameterChkAddSharedParamToFileForge(paramMat, "ZentaDex", False, True, SpecTypeId.Reference.Material, False, False, Created, "") Then
                MsgBox("Unable to add required shared parameter " & paramMat & ". Routine exitted.")
                GoTo routineexit
            End If
            If Created Then
                ' Log entries use "{" between fields and "}" at the end, the delimiters later
                ' passed to advancedErrorlogbox.
                writeOutputString &= "Created parameter in Shared Parameter File{" & paramMat & "}"
            End If
            ' Maps each checked room parameter name to the mass parameter that receives its value;
            ' for example "Department" maps to "Mass_Department".
            Dim paramlist As New SortedList(Of String, String)

            For Each par As String In myform.lbPars.CheckedItems
                ' A single sample room is fetched only so each checked parameter's data type can
                ' be read; with no rooms at all, control returns to the dialog.
                Dim roomSelection As Room = roomData.getrooms(MYactiveDoc.doc, False, Nothing, Nothing, AreIncludingLinks, True, Nothing, False).FirstOrDefault
                If roomSelection Is Nothing Then
                    MsgBox("No rooms to colour. Try enabling include links.")
                    GoTo Reset
                End If
                ' Checked parameters missing from the sample room are left out of paramlist, so
                ' they are never copied to masses.
                Dim parFound As Parameter = roomSelection.GetParameters(par).FirstOrDefault
                If parFound IsNot Nothing Then
                    paramlist.Add(par, "Mass_" & par)
                    Created = False
                    ' The Mass_ shared parameter is given the same data type as the room
                    ' parameter, so the value can be copied across unchanged.
                    If Not ParameterChkAddSharedParamToFileForge("Mass_" & par, "ZentaDex", False, True, parFound.Definition.GetDataType, False, False, Created, "") Then
                        MsgBox("Unable to add required shared parameter Mass_" & par & ". Routine exitted.")
                        GoTo routineexit
                    End If
                    If Created Then
                        writeOutputString &= "Created parameter in Shared Parameter File{Mass_" & par & "}"
                    End If

                End If
            Next

            ' Only a starting value; it is replaced by the dialog slider further on.
            Dim transparency As Integer = 50

#End Region

            Dim sels As New List(Of Element)
            Dim pickedOne As Boolean = False

            ' Gathers every per-room transaction so the whole run can be assimilated into one undo
            ' step.
            Dim tg As New TransactionGroup(doc, "Room Mass Routine")

            tg.Start()

            If inRooms Is Nothing Then
                ' The button used to close the dialog is worked out by comparing the form's
                ' ActiveControl name with each button.
                If myform.ActiveControl.Name = myform.cmdPick.Name Then
                    pickedOne = True
' Pick mode comes back here after each room is placed, so rooms can be picked one after another.
repick:
                    Dim pickedRef As Reference
                    Try
                        sels.Clear()
                        ' Pressing Escape during PickObject throws, so the catch block is the
                        ' normal way out of pick mode: it closes any open transaction, assimilates
                        ' the group and reshows the dialog.
                        pickedRef = MYactiveUIDoc.uidoc.Selection.PickObject(
                                                ObjectType.Element, New RoomSelectionFilter(),
                                                "Select Room for Massing")
                    Catch ex As Exception
                        transStop(True, False, False)
                        tg.Assimilate()
                        GoTo RESET
                    End Try
                    If pickedRef Is Nothing Then Exit Sub
                    sels.Add(MYactiveDoc.doc.GetElement(pickedRef.ElementId))
                Else
                    ' No room was picked and none were passed in, so every room is collected,
                    ' including linked ones when the checkbox is ticked.
                    sels = roomData.getrooms(doc, True, Nothing, Nothing, AreIncludingLinks, True, Nothing, False)
                    pickedOne = False
                End If
            Else
                ' Passed-in rooms are copied into sels as plain Elements so all three sources can
                ' be looped over the same way.
                sels.Clear()
                For Each r As Element In inRooms
                    sels.Add(r)
                Next
            End If


            colourBy = "Department"

            ' The grouping parameter: its value on each room sets the family name, the material
            ' and the per-value views.
            colourBy = myform.comboPar.Text
            Dim ParDefMat As Definition = ParameterGetSharedDefinition(paramMat, "")


            ' Keyed by the Mass_ names so the same definitions can be added to the template and to
            ' each room family.
            Dim ParDefs As New SortedList(Of String, Definition)
            For Each child As String In paramlist.Values
                ParDefs.Add(child, ParameterGetSharedDefinition(child, ""))
            Next
            transparency = myform.TrackBar1.Value

            ' Update All deletes the existing families for this grouping before rebuilding them;
            ' answering No rolls back the group and returns to the dialog.
            If myform.ActiveControl.Name = myform.cmdUpdAll.Name Then
                If MsgBox("Delete existing Room Masses for " & myWrap(colourBy, """", False, False) & "?", vbYesNo) = vbYes Then
                    removeFamilyFromProj(ArfamPrefix & colourBy, True, False, True)
                Else
                    MsgBox("Routine aborted.")
                    tg.RollBack()
                    GoTo reset
                End If
            ElseIf myform.ActiveControl.Name = myform.cmdDelete.Name Then
                ' Delete removes the families for this grouping, reports the outcome, and returns
                ' to the dialog without creating anything.
                If removeFamilyFromProj(ArfamPrefix & colourBy, True, False, False) Then
                    MsgBox("Deleted all room mass families using " & myWrap(colourBy, """", False, False), vbOKOnly)
                Else
                    MsgBox("Deletion failed for room mass families using " & myWrap(colourBy, """", False, False), vbOKOnly)
                End If
                tg.Assimilate()
                GoTo Reset
            End If
            If myform.ActiveControl.Name = myform.cmdAll.Name OrElse myform.ActiveControl.Name = myform.cmdUpdAll.Name OrElse myform.ActiveControl.Name = myform.cmdPick.Name Then
                'get set of materials that can be used.
                matidx = getMatsbyName(roomMaterialStub & colourBy, Nothing).Count
                If matidx > OMs.Count - 1 Then matidx = 0

                Dim Rfamapp As Autodesk.Revit.ApplicationServices.Application = MYactiveApp.app

                Dim tempPath As String = Rfamapp.FamilyTemplatePath
                tempPath = ""
                ' The base template is read from the arFamilies folder; the version with added
                ' parameters replaces it below if the rename works.
                tempPath = Command.arFamilies & "roomMass.rft"

                ' The shared parameters are added once here, and the result is saved as a new
                ' template so every room family made from it already has them.
                Dim FamDoc As Document = Rfamapp.NewFamilyDocument(tempPath)
                Dim FamDocTransaction As New Transaction(FamDoc, "CreateTemplate")
                FamDocTransaction.Start()
                Dim f As Document = FamDoc
                Dim famcat As Autodesk.Revit.DB.Category = f.OwnerFamily.FamilyCategory
                Dim newfile1 As String = Command.arTemp & "RoomMass_Template" & Command.RevitVersion & ".rfa"
                Dim framparm As FamilyParameter
                ' The material parameter is added as an instance parameter so each placed mass can
                ' carry its own material.
                f.FamilyManager.AddParameter(ParDefMat, BuiltInParameterGroup.PG_MATERIALS, True)
                Dim framparmlist As New SortedList(Of String, FamilyParameter)
                For Each p As Definition In ParDefs.Values
                    ' Parameters already in the family are skipped; an add that fails is printed
                    ' and skipped, so the family is still built without that parameter.
                    framparm = f.FamilyManager.Parameter(p)
                    If framparm Is Nothing Then
                        Dim dfex = TryCast(p, ExternalDefinition)
                        If dfex IsNot Nothing Then
                            Try
                                framparmlist.Add(p.Name.Replace(" ", ""), f.FamilyManager.AddParameter(dfex, BuiltInParameterGroup.PG_MATERIALS, True))
                            Catch ex As Exception
                                Debug.Print(ex.Message)
                            End Try
                        End If
                    End If
                Next
                FamDocTransaction.Commit()
                ' Saved as .rfa in the temp folder, with the Revit version in the name and any
                ' earlier copy overwritten.
                FamDoc.SaveAs(newfile1, New SaveAsOptions() With {.OverwriteExistingFile = True})
                FamDoc.Close()
                ' The saved .rfa is renamed to .rft so NewFamilyDocument accepts it as a template;
                ' an old .rft is deleted first because File.Move fails when the target already
                ' exists.
                Dim newfilerft As String = newfile1.Replace(".rfa", ".rft")
                If File.Exists(newfilerft) Then
                    Try
                        File.Delete(newfilerft)
                    Catch ex As Exception
                        MsgBox("Failed to create new template file. Parameters may be stuffed")
                    End Try
                End If
                Try
                    File.Move(newfile1, newfile1.Replace(".rfa", ".rft"))
                    ' Only after a successful move does tempPath point at the new template;
                    ' otherwise the base template stays in use and the room loop adds the
                    ' parameters itself.
                    tempPath = newfilerft
                Catch ex As Exception

                End Try

                ' Distinct grouping values seen in this run, used to name and list the per-value
                ' views.
                Dim usedParVals As New List(Of String)
                Dim roomMaterial As Material
                Dim roomMaterialID As ElementId

                ' Set to the phase of each room that passes the location check, so it ends up
                ' holding the last such room's phase; it stays invalid if every room was skipped,
                ' and then no views are offered.
                Dim massotalviewID As ElementId = ElementId.InvalidElementId

#Region "rooms loop"
                ' The bar moves on once per room, skipped rooms included.
                Using pbar As ProgressForm = Utils.progressBar(sels.Count, "Room Mass Generation", True)

                    For Each r As Room In sels
                        ' The room's grouping value, passed through myIsNull with "Null" as the
                        ' fallback; it names the family and is recorded even if the room is
                        ' skipped below.
                        Dim FamilyName As String = myIsNull(GetSetParVal(r, colourBy, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False), "Null")
                        If Not usedParVals.Contains(FamilyName) Then usedParVals.Add(FamilyName)
                        pbar.label.Text = r.Name & " " & FamilyName
                        pbar.pBar.PerformStep()

                        ' Unplaced rooms (no location) and unenclosed rooms (perimeter within 1e-8
                        ' of zero) have no solid to mass, so they are skipped.
                        If r.Location Is Nothing OrElse nearlyequals(r.Perimeter, 0, 0.00000001) Then
                            GoTo getOutSkip
                        End If

                        massotalviewID = r.Parameter(BuiltInParameter.ROOM_PHASE_ID).AsElementId
                        Dim rt As Transform = Transform.Identity
                        ' A room from a linked model is moved by its link instance's total
                        ' transform so its solid sits in host coordinates; host rooms keep the
                        ' identity transform.
                        If r.Document.PathName <> defDoc.PathName Then
                            rt = getRevitLinkInstanceOfElement(r, defDoc).GetTotalTransform
                        End If
                        Dim sol As Solid = faceUtils.GetSolid(r, Nothing, rt, Nothing, False, Nothing)
                        If sol Is Nothing Then
                            MsgBox("FAILED: Solid for space: " & r.Name & " is nothing")
                            GoTo getOutSkip
                        End If

                        ' Each room gets its own family document made from the prepared template.
                        Dim famDoccc As Document = MYactiveApp.app.NewFamilyDocument(tempPath)
                        Dim newFitting1Trans As New Transaction(famDoccc, "Add Mass")
                        newFitting1Trans.Start()
                        Dim famdocfamcat As Autodesk.Revit.DB.Category = famDoccc.OwnerFamily.FamilyCategory
                        ' The template's category must have a "RoomMass" subcategory; the views
                        ' later show categories of that name and hide "AreaMass" ones.
                        Dim subc As Autodesk.Revit.DB.Category = famDoccc.Settings.Categories.Item(famdocfamcat.Name).SubCategories.Item("RoomMass")
                        ' FreeFormElement can only be created in a family document; it turns the
                        ' room solid into the mass geometry.
                        Dim ff As GenericForm = FreeFormElement.Create(famDoccc, sol)
                        ff.Subcategory = subc

                        Dim newfile31 As String = Command.arTemp & myValidFileName("RoomMass_" & colourBy & "_" & FamilyName & "_" & myValidFileName(r.Name, "-") & ".rfa", "-")

                        Dim roomValdefffam As FamilyParameter
                        roomValdefffam = famDoccc.FamilyManager.Parameter(ParDefMat)
                        ' Only needed when the template lacks the material parameter, which is the
                        ' case when the rename to .rft failed.
                        If roomValdefffam Is Nothing Then
                            roomValdefffam = famDoccc.FamilyManager.AddParameter(ParDefMat, BuiltInParameterGroup.PG_MATERIALS, True)
                        End If

                        Dim massParm As FamilyParameter
                        Dim massParmList As New SortedList(Of String, FamilyParameter)
                        For Each p As Definition In ParDefs.Values
                            massParm = famDoccc.FamilyManager.Parameter(p)
                            If massParm Is Nothing Then
                                Dim dfex = TryCast(p, ExternalDefinition)
                                If dfex IsNot Nothing Then
                                    Try
                                        massParmList.Add(p.Name.Replace(" ", ""), famDoccc.FamilyManager.AddParameter(dfex, BuiltInParameterGroup.PG_MATERIALS, True))
                                    Catch ex As Exception
                                        Debug.Print(ex.Message)
                                    End Try
                                End If
                            End If
                        Next
                        ' Links the free form's material to the family parameter, so setting
                        ' RoomMassMaterial on the placed instance colours the mass.
                        famDoccc.FamilyManager.AssociateElementParameterToFamilyParameter(ff.Parameter(BuiltInParameter.MATERIAL_ID_PARAM), roomValdefffam)
                        newFitting1Trans.Commit()

                        ' SaveAs below is called without the overwrite option, so any stale file
                        ' of the same name must be deleted first; if that fails, the file is shown
                        ' in Explorer and the run stops, keeping the masses already placed.
                        If Not fileDelete(newfile31, False) Then
                            MsgBox("Unable to create temporary mass file. Routine Aborted.")
                            ArExplorerSelFile(newfile31, 0)
                            famDoccc.Close(False)
                            tg.Assimilate()
                            GoTo routineexit
                        End If

                        famDoccc.SaveAs(newfile31)
                        famDoccc.Close()
                        writeOutputString &= "Created Family{" & ArfamPrefix & colourBy & "_" & FamilyName & "_" & myValidFileName(r.Name, "-") & "}"

                        'reload if needed.
                        Dim newFittingTrans As New Transaction(doc, "PlaceMass")

                        newFittingTrans.Start()

                        Dim fam As Family = Nothing
                        Try
                            ' Loaded with options that overwrite parameter values; if the load
                            ' fails, this room's transaction is rolled back and the room is not
                            ' counted in idx.
                            If Not doc.LoadFamily(newfile31, New ArFamilyLoadOptionsOverwritePars, fam) Then
                                Debug.Print("Family Load failed.")
                                newFittingTrans.RollBack()
                                Continue For
                            End If

                        Catch ex As Exception
                            Debug.Print("Family Load failed.")
                            newFittingTrans.RollBack()
                            Continue For
                        End Try


                        Dim roomParVal As String = GetSetParVal(r, colourBy, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

                        Dim roomValdef As String = roomParVal

                        If Not String.IsNullOrWhiteSpace(roomValdef) Then
                            ' For example, colourBy "Department" and value "Office" give
                            ' "RmMassMat_Department_Office", and a blank value gives
                            ' "RmMassMat_Department_Default"; myValidViewName then cleans the
                            ' name.
                            roomValdef = roomMaterialStub & colourBy & "_" & roomValdef
                        Else
                            roomValdef = roomMaterialStub & colourBy & "_" & "Default"
                        End If
                        roomValdef = myValidViewName(roomValdef, "-", True, True)

                        ' An existing material is reused, so the same value keeps the same colour
                        ' across runs.
                        roomMaterial = getMatbyName(roomValdef, doc)
                        roomMaterialID = Nothing
                        If roomMaterial Is Nothing Then

                            roomMaterialID = Material.Create(doc, roomValdef)

                            roomMaterial = myGetElement(roomMaterialID, Nothing)
                            ' A new material takes the current palette colour for its colour and
                            ' all four pattern colours, plus the slider transparency; matidx moves
                            ' on, wrapping to 0, only when a material is created.
                            Dim col As Autodesk.Revit.DB.Color = (OMs(matidx)).CutForegroundPatternColor
                            roomMaterial.Color = col
                            roomMaterial.CutBackgroundPatternColor = col
                            roomMaterial.CutForegroundPatternColor = col
                            roomMaterial.SurfaceBackgroundPatternColor = col
                            roomMaterial.SurfaceForegroundPatternColor = col
                            roomMaterial.Transparency = transparency

                            writeOutputString &= "Created Material{" & roomValdef & "}"
                            matidx += 1
                            If matidx > OMs.Count - 1 Then matidx = 0

                        Else
                            roomMaterialID = roomMaterial.id
                        End If


                        ' The family's first type is used; an instance of it that already exists
                        ' is reused instead of placing a duplicate.
                        Dim newFitting1Type As FamilySymbol = getFamilySymbols(fam).First
                        Dim newFitting1Instance As FamilyInstance = getFamilyInstanceOfFamilyType(newFitting1Type, doc)
                        If newFitting1Instance Is Nothing Then
                            ' Revit requires a symbol to be activated before it is placed; the
                            ' instance goes at the origin because the solid was already built in
                            ' project coordinates.
                            newFitting1Type.Activate()
                            newFitting1Instance = doc.Create.NewFamilyInstance(New XYZ(), newFitting1Type.myActivateAndReturn, Autodesk.Revit.DB.Structure.StructuralType.NonStructural)
                        End If
                        newFitting1Instance.GetParameters(paramMat).FirstOrDefault.Set(roomMaterialID)
                        writeOutputString &= "Assigned Material{" & roomValdef & "}"

                        ' The room's value, read by the inner call, is passed as the value for the
                        ' matching Mass_ parameter on the instance; a log entry is added only when
                        ' created1 comes back True.
                        For i As Integer = 0 To paramlist.Count - 1
                            Dim created1 As Boolean = False
                            Dim thisval As String = GetSetParVal(newFitting1Instance,
                                     paramlist.Values(i), GetSetParVal(r, paramlist.Keys(i), "NotSet", False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False), False, Nothing, True, Nothing, False, -1, created1, False, Nothing, False, False)
                            If created1 Then
                                writeOutputString &= "Set Parameter{" & paramlist.Values(i) & "{to{" & thisval & "}"
                            End If
                        Next
                        ' The mass is created in the room's phase so it shows in phase-filtered
                        ' views of that room.
                        newFitting1Instance.CreatedPhaseId = r.Parameter(BuiltInParameter.ROOM_PHASE).AsElementId
                        ' Counts rooms that were fully placed; it is shown in the log title and
                        ' gates the per-value views prompt.
                        idx += 1
                        newFittingTrans.Commit()

                        ' Lets the progress form handle a cancel click that sets Abort; aborting
                        ' keeps the rooms already committed and jumps to the log.
                        Windows.Forms.Application.DoEvents()
                        If Abort Then
                            pbar.Close()
                            Abort = False
                            GoTo finishLog
                        End If
getOutSkip:
                    Next
                End Using


#End Region
                ' In pick mode another room is asked for; cancelling that pick goes back to the
                ' dialog through the catch block.
                If pickedOne Then GoTo repick

finishLog:
                ' Joins every committed per-room transaction into the group's single undo entry.
                tg.Assimilate()

                Call advancedErrorlogbox(writeOutputString, "Mass Creation Log. Created " & idx & " areas", "OK", "{", "}", "Description{Information}", False, "ROOM MASSES", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)

                If massotalviewID = ElementId.InvalidElementId Then GoTo routineexit
                ' For example "Room Masses-Department-New Construction", using the phase of the
                ' last room processed.
                Dim viewName As String = "Room Masses-" & colourBy & "-" & myGetElement(massotalviewID, Nothing).Name
                Dim etext As String = "Create/Open overall view '" & viewName & "'?"

                ' The group has just been assimilated, so createMass3dView starts it again for the
                ' view changes.
                If MsgBox(etext, vbYesNo) = vbYes Then createMass3dView(doc, tg, viewName, colourBy, writeOutputString, massotalviewID)

                Dim usedVals As String = ""
                If usedParVals.Count > 0 Then
                    For Each u As String In usedParVals
                        usedVals &= wrap(u, False, False, ",") & vbNewLine
                    Next
                End If
                ' Per-value views are offered only when at least one mass was placed.
                If idx > 0 Then
                    If MsgBox("Create/Open views for all " & usedParVals.Count & " parameter values?" & vbNewLine & usedVals, vbYesNo) = vbYes Then createMultiMass3DViews(doc, tg, colourBy, usedParVals, writeOutputString, massotalviewID)
                End If

            End If
        End If
#End Region
' Common exit: disposes the dialog, switches the shared parameter file again and clears
' suspendUpdater.
routineexit:
        myform.Dispose()
        Call setSharedParameterFileToZentaDex(True, False, False)

        Command.suspendUpdater = False


    End Sub
    ''' <summary>Create a set of different parameter value views</summary>
    ''' <param name="par">Parameter to use</param>
    ''' <param name="parvals">Parameter values</param>
    Public Shared Function createMultiMass3DViews(ByVal doc As Document, tg As TransactionGroup, ByVal par As String, ByVal parvals As List(Of String), ByRef log As String, phaseID As ElementId)
        ' The caller has already assimilated tg, so it is started again here under a new name.
        If tg.HasEnded Then tg.Start("Parameter Value Views")


        Dim name As String = ""
        For Each val As String In parvals
            ' Empty values become "Null", matching the fallback used for family names.
            If String.IsNullOrEmpty(val) Then val = "Null"

            name = "Room Masses-" & par & "-" & val & "-" & myGetElement(phaseID, Nothing).Name
            ' An existing view of the same name is reused, and its setup below is skipped.
            Dim v As View = getViewByName(name, doc, ViewType.ThreeD, False, True)
            'Once we have established the viewID we shouldn';t need to repeat if something goes wrong
            If v Is Nothing Then
                'set up the new view here
                transStart("Create 3D View", False)
                v = create3d(doc)
                ' The template is cleared first so the display style and category visibility set
                ' below are not controlled by a template.
                Call v.myClearTemplate
                v.Name = name
                Try
                    ' Setting the display style can throw; any failure is ignored and the view
                    ' keeps its default style.
                    v.DisplayStyle = DisplayStyle.ShadingWithEdges
                Catch ex As Exception
                End Try
                v.myRevealAllCats(False)

                ' The Mass category is shown and Generic Model hidden, then subcategories named
                ' RoomMass are shown and those named AreaMass hidden, so only room masses remain.
                Dim cat As Autodesk.Revit.DB.Category = getCatbyID(BuiltInCategory.OST_Mass, Nothing)

                If v.myCatVisCanBeChanged(cat) Then If Not cat.Visible(v) Then cat.Visible(v) = True
                cat = getCatbyID(BuiltInCategory.OST_GenericModel, Nothing)

                If v.myCatVisCanBeChanged(cat) Then If cat.Visible(v) Then cat.Visible(v) = False
                Dim cats As List(Of Autodesk.Revit.DB.Category) = mygetCats(doc, "RoomMass")
                For Each cat In cats
                    If v.myCatVisCanBeChanged(cat) Then If Not cat.Visible(v) Then cat.Visible(v) = True
                Next
                cats = mygetCats(doc, "AreaMass")
                For Each cat In cats
                    If v.myCatVisCanBeChanged(cat) Then If cat.Visible(v) Then cat.Visible(v) = False
                Next

                ' The view uses the rooms' phase so masses created in that phase appear.
                v.Parameter(BuiltInParameter.VIEW_PHASE).Set(phaseID)

                ' The view transaction is closed first, because the filter helpers open their own
                ' transaction only when the document is not already modifiable.
                transStop(True, False, False)
                ' Hides masses whose type name lacks "RoomMass_" + parameter, then greys out those
                ' lacking parameter + "_" + value, so for "Department_Office" only Office masses
                ' stand out.
                Call addViewFilter(doc, v, "RoomMass_" & par)
                Call addViewFilterBackGroundLighten(doc, v, par & "_" & val)

            End If
            'We have a view so try to activate it. If it is already active it should do nothing.
            If v IsNot Nothing Then
                transStop(True, False, False)
                ' Each value's view is opened in turn, so the last one in parvals ends up active.
                openView(v.Id, Nothing, "", False)
                MYactiveUIDoc.uidoc.ActiveView = v
            Else
                log &= "Unable to create Isolated view}"
                ' Leaves at the first view that could not be made, assimilating whatever the group
                ' holds.
                If tg.HasStarted Then tg.Assimilate()
                Exit Function

            End If

        Next
        If tg.HasStarted Then tg.Assimilate()

    End Function
    ''' <summary>Create an overall 3D View for parameter values </summary>
    Public Shared Function createMass3dView(ByVal doc As Document, tg As TransactionGroup, ByVal vname As String, ByVal par As String, ByRef log As String, phaseId As ElementId)

        ' Started without a check because the caller has always assimilated the group before
        ' calling.
        tg.Start("Overall View")


        Dim v As View = getViewByName(vname, doc, ViewType.ThreeD, False, True)
        'Once we have established the viewID we shouldn';t need to repeat if something goes wrong
        If v Is Nothing Then
            'set up the new view here
            transStart("Create 3D View", False)
            v = create3d(doc)
            v.myClearTemplate()
            v.Name = vname
            ' The display style is changed only when the view is not controlled by a template.
            If Not v.isControlledByTemplate("") Then
                Try
                    v.DisplayStyle = DisplayStyle.ShadingWithEdges
                Catch ex As Exception
                End Try
            End If
            v.myRevealAllCats(False)

            Dim cat As Autodesk.Revit.DB.Category = getCatbyID(BuiltInCategory.OST_Mass, Nothing)

            If v.myCatVisCanBeChanged(cat) Then If Not cat.Visible(v) Then cat.Visible(v) = True
            cat = getCatbyID(BuiltInCategory.OST_GenericModel, Nothing)

            If v.myCatVisCanBeChanged(cat) Then If cat.Visible(v) Then cat.Visible(v) = False
            Dim cats As List(Of Autodesk.Revit.DB.Category) = mygetCats(doc, "RoomMass")
            For Each cat In cats
                If v.myCatVisCanBeChanged(cat) Then If Not cat.Visible(v) Then cat.Visible(v) = True
            Next
            cats = mygetCats(doc, "AreaMass")
            For Each cat In cats
                If v.myCatVisCanBeChanged(cat) Then If cat.Visible(v) Then cat.Visible(v) = False
            Next

            v.Parameter(BuiltInParameter.VIEW_PHASE).Set(phaseId)


            transStop(True, False, False)
            ' Only the prefix filter is added here, so the overall view shows masses for every
            ' value together.
            Call addViewFilter(doc, v, "RoomMass_" & par)
            ' When the view is new, the group is assimilated here, and the check at the end finds
            ' it already ended.
            If tg.HasStarted Then tg.Assimilate()

        End If
        'We have a view so try to activate it. If it is already active it should do nothing.
        If v IsNot Nothing Then
            transStop(True, False, False)
            openView(v.Id, Nothing, "", False)
            MYactiveUIDoc.uidoc.ActiveView = v
        Else
            log &= "Unable to create Isolated view}"
            Exit Function

        End If
        If tg.HasStarted Then tg.Assimilate()


    End Function


    ''' <summary>Create a parameter filter that hides masses whose type name does not contain the given text</summary>
    Public Shared Function addViewFilter(ByVal doc As Document, ByVal view As View, ByVal Names As String) As Boolean
        Dim t As New Transaction(doc, "Add view filter")
        ' A transaction is started only when none is open, so the method works both on its own and
        ' inside a caller's transaction; it commits only what it started itself.
        If Not doc.IsModifiable Then t.Start()
        ' Filters are looked up by the name "NotContaining-" + text, so an existing filter is
        ' added to the view as it is.
        Dim filter As Element = TryCast(getParameterFilterElement("NotContaining-" & Names, Nothing, Nothing), Autodesk.Revit.DB.ParameterFilterElement)
        If filter Is Nothing Then
            Dim cats As New List(Of ElementId)
            Dim categoryId As New ElementId(BuiltInCategory.OST_Mass)
            cats.Add(categoryId)
            Dim rules As New List(Of FilterRule)
            ' The filter applies only to the Mass category.
            filter = ParameterFilterElement.Create(doc, "NotContaining-" & Names, cats)
            Dim parameterId As New ElementId(BuiltInParameter.ALL_MODEL_TYPE_NAME)
            ' Case-insensitive "does not contain" rule on the type name; for example, with
            ' "RoomMass_Department" a mass whose type name lacks that text matches the rule.
            rules.Add(ParameterFilterRuleFactory.CreateNotContainsRule(parameterId, Names, False))
            Dim filters As New List(Of ElementFilter)
            For Each paramFilter As FilterRule In rules
                Dim filterElem As New ElementParameterFilter(paramFilter)
                filters.Add(filterElem)
            Next
            ' The single rule is wrapped in a logical AND because SetElementFilter takes an
            ' ElementFilter.
            Dim f4 As LogicalAndFilter = New LogicalAndFilter(filters)
            CType(filter, Autodesk.Revit.DB.ParameterFilterElement).SetElementFilter(f4)
            view.AddFilter(filter.Id)
            ' Visibility False hides the matching elements, leaving only masses whose type name
            ' contains the text.
            view.SetFilterVisibility(filter.Id, False)
        Else
            view.AddFilter(filter.Id)
            view.SetFilterVisibility(filter.Id, False)
        End If
        If t.HasStarted Then t.Commit()

    End Function

    ''' <summary>
    ''' Same filter construction as addViewFilter, but the matching masses stay visible and are
    ''' drawn with grey, dashed and partly transparent overrides, so they fade behind the others.
    ''' </summary>
    Public Shared Function addViewFilterBackGroundLighten(ByVal doc As Document, ByVal view As View, ByVal notContainsString As String) As Boolean
        Dim t As New Transaction(doc, "Add view filter")
        If Not doc.IsModifiable Then t.Start()
        Dim filter As Element = TryCast(getParameterFilterElement("NotContaining-" & notContainsString, Nothing, Nothing), Autodesk.Revit.DB.ParameterFilterElement)
        If filter Is Nothing Then
            Dim cats As New List(Of ElementId)
            Dim categoryId As New ElementId(BuiltInCategory.OST_Mass)
            cats.Add(categoryId)
            Dim rules As New List(Of FilterRule)
            filter = ParameterFilterElement.Create(doc, "NotContaining-" & notContainsString, cats)
            ' Matches masses whose type name does not contain the given text, ignoring case.
            Dim r1 As Autodesk.Revit.DB.FilterRule = ParameterFilterRuleFactory.CreateNotContainsRule(New ElementId(BuiltInParameter.ALL_MODEL_TYPE_NAME), notContainsString, False)
            rules.Add(r1)
            Dim filters As New List(Of ElementFilter)
            For Each paramFilter As FilterRule In rules
                Dim filterElem As New ElementParameterFilter(paramFilter)
                filters.Add(filterElem)
            Next
            Dim f4 As LogicalAndFilter = New LogicalAndFilter(filters)
            CType(filter, Autodesk.Revit.DB.ParameterFilterElement).SetElementFilter(f4)
            view.AddFilter(filter.Id)
            view.SetFilterVisibility(filter.Id, True)
            Dim ovrd As Autodesk.Revit.DB.OverrideGraphicSettings = New OverrideGraphicSettings
            ovrd.SetProjectionLineColor(New Autodesk.Revit.DB.Color(200, 200, 200))
            ' Requires a line pattern named "dash" in the document.
            ovrd.SetProjectionLinePatternId(getLinePatternElementByName("dash", doc, Nothing, False).Id)
            ' Matching masses are drawn 40 percent transparent with light grey (200,200,200)
            ' projection lines.
            ovrd.SetSurfaceTransparency(40)
            view.SetFilterOverrides(filter.Id, ovrd)
        Else
            view.AddFilter(filter.Id)
            view.SetFilterVisibility(filter.Id, True)
        End If
        If t.HasStarted Then t.Commit()
    End Function

    ''' <summary>Delete families (or only their instances) whose name matches</summary>
    Public Shared Function removeFamilyFromProj(ByVal famname As String, Optional ByVal wild As Boolean = False, Optional ByVal instancesOnly As Boolean = False, Optional ByVal silent As Boolean = False) As Boolean
        ' Families are looked up by name; with none found, the method returns True and says
        ' "Nothing to delete" only when not silent.
        Dim fams As List(Of Family) = getFamilysbyName(famname, True)
        If fams.Count = 0 Then
            If Not silent Then MsgBox("Nothing to delete")
            Return True
        End If

        Dim log As String = ""
        Dim count As Integer = 0
        ' Deleting whole families also removes their types and instances; instancesOnly keeps the
        ' families and deletes only the placed instances of each type.
        If Not instancesOnly Then
            Dim famIds As New List(Of ElementId)
            For Each fam As Family In fams
                log = log & "Deleting Family{" & fam.Name & "}"
                famIds.Add(fam.Id)
            Next
            ' The deletion happens inside an open transaction before any confirmation, so the
            ' prompt below can still roll it back.
            transStart("Delete Families", False)
            count = famIds.Count
            MYactiveDoc.doc.Delete(famIds)
        Else
            Dim instIds As New List(Of ElementId)
            For Each fam As Family In fams
                For Each symId As ElementId In fam.GetFamilySymbolIds
                    Dim insts As List(Of FamilyInstance) = getFamilyInstancesOfFamilyType(CType(myGetElement(symId, Nothing), FamilySymbol), Nothing)
                    For Each inst As FamilyInstance In insts
                        log = log & "Deleting FamilyInstance{" & fam.Name & "{" & inst.Name & "}"
                        instIds.Add(inst.Id)
                    Next
                Next
            Next
            transStart("Delete Family Instances", False)
            count = instIds.Count
            MYactiveDoc.doc.Delete(instIds)
        End If

        ' Stays "Delete" when silent, so silent calls always keep the deletion.
        Dim resp As String = "Delete"
        If Not silent Then
            resp = advancedErrorlogbox(log, "Delete a total of " & count & " family items?", "Apply", "{", "}", "Operation{Family{Family Type", False, "ROOM MASSES", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
        End If
        ' A response of "2" from the log box rolls back the transaction and returns False; any
        ' other response commits and returns True.
        If resp = "2" Then
            transRollBack(True)
            Return False
        Else
            transStop(True, False, False)
            Return True
        End If
    End Function


#End Region


End Class
