' Turns Revit Area elements into coloured mass families so that the value of a chosen area
' parameter can be seen in 3D. Execute shows areaMassesForm in a loop through the ShowForm label
' and branches on whichever button is the form's active control. The buttons either add the
' AreaHeight_ZentaDex parameter, delete existing masses, or build masses for all areas of a
' scheme, for areas picked one at a time, or for all areas after deleting the old masses. For each
' area it extrudes the boundary inside a family document made from a template, loads that family
' into the project, gives it a material named from the grouping parameter's value and copies the
' selected area parameters onto the instance. getAreas and getAreaSchemebyName supply the areas
' and the scheme, and the project changes are collected in a TransactionGroup that is assimilated
' into one undo entry before a log and optional 3D views are shown.
#If RELEASE2021 Then
Imports Autodesk.Revit.DB.Electrical
#End If
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB.IFC
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.UI.Selection
Imports System.IO
Imports System.IO.Compression
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging

''' <summary>
''' Manual transaction mode means Revit opens no transaction for this command, so every model change
''' below has to run inside a Transaction the code starts itself, grouped under the
''' TransactionGroup.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.UsingCommandData)>
Public Class areaMasses
    Implements Autodesk.Revit.UI.IExternalCommand

    ''' <summary>
    ''' Paths that reach exitRoutine dispose the form, clear Command.suspendUpdater and return
    ''' Succeeded, including paths that stopped early with a message box. Errors are reported to the
    ''' user through message boxes and the log, not through the message argument.
    ''' </summary>
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Dim rvtApp As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        rvtApp = commandData.Application.Application
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document

        myDocInit(commandData)

        ' famPrefix plus the grouping parameter name is the family name passed to
        ' removeFamilyFromProj. matPrefix starts every material this command creates, and areaHPar
        ' is the per-area length parameter that can override the extrusion height.
        Dim famPrefix As String = "areaMass_"
        Dim matPrefix As String = "AreaMat_"
        Dim areaHPar As String = "AreaHeight_ZentaDex"
        ' ogsList supplies the colours for new materials. Its CutForegroundPatternColor entries
        ' are read in order by matIndex, which wraps back to 0 after the last entry.
        Dim ogsList As List(Of OverrideGraphicSettings) = createOverrideGraphicsSet(20, 1)
        Dim matIndex As Integer = 0
        ' The flag is set for the whole command and is cleared again at exitRoutine.
        Command.suspendUpdater = True
        Dim myAreaMassesForm As New areaMassesForm
        ' Ldoc is the active document. An area whose Document.PathName differs from it comes from
        ' a linked model and needs the link transform.
        Dim Ldoc As Document = MYactiveDoc.doc
        Dim IncludeLinks As Boolean = False
' Every "GoTo ShowForm" returns here, so the dialog can be used repeatedly until it is closed with
' something other than OK.
ShowForm:
        If myAreaMassesForm.ShowDialog = Windows.Forms.DialogResult.OK Then
            IncludeLinks = myAreaMassesForm.cbLinks.Checked
            Call setSharedParameterFileToZentaDex(False, True, False)
            Call setSharedParameterFileToZentaDex(False, False, False)

            ' The dialog returns OK for several buttons, and the name of the control that had
            ' focus tells which action the user chose.
            If myAreaMassesForm.ActiveControl.Name.Equals(myAreaMassesForm.cmdAddHPar.Name) Then
                Dim areaCat As Category = getCat("Areas", "", Nothing, BuiltInCategory.INVALID)
                Dim catSet As New CategorySet
                catSet.Insert(areaCat)
                Dim resultMsg As String = ""
                ' This makes AreaHeight_ZentaDex a shared Length instance parameter bound only to
                ' the Areas category. The mass loop reads it per area as an explicit extrusion
                ' height.
                If chkCreateSharedProjectParameterAndAssociateToProjectOrCatsForge(areaHPar, True, SpecTypeId.Length, True, doc, False, False, catSet, resultMsg, False, BuiltInParameterGroup.INVALID, False, "") Then
                    MsgBox(resultMsg & " " & myWrap(areaHPar, """", False, False))
                Else
                    MsgBox("Parameter adding FAILED. Add " & myWrap(areaHPar, """", False, False) & " length, instance parameter to project manually. Associate this to the Areas category.")
                End If
                GoTo exitRoutine
            End If

            Dim logtxt As String = ""
            Dim i As Integer = 0

            Dim sharedParamName As String = "AreaMassMaterial"

            Dim param As String = "ZentaDex"
            Dim bCreated As Boolean = False
            ' AreaMassMaterial is a material-reference shared parameter. It is later added to
            ' every mass family and associated with the extrusion's material, so the material can
            ' be set per instance.
            If Not ParameterChkAddSharedParamToFileForge(sharedParamName, param, False, True, SpecTypeId.Reference.Material, False, False, bCreated, "") Then
                MsgBox("Unable to add required shared parameter " & sharedParamName & ". Routine exitted.")
                GoTo exitRoutine
            Else
                If bCreated Then logtxt = logtxt & "Created parameter in Shared Parameter File{" & sharedParamName & "}"
            End If

            Dim schemeName As String = myAreaMassesForm.comboAreaScheme.Text
            Dim areaScheme As AreaScheme = getAreaSchemebyName(schemeName, Nothing)
            Dim MassParametersDict As New SortedList(Of String, String)
            ' For each checked parameter name, a shared parameter "Mass_" plus that name is
            ' ensured with the same data type as the area parameter. The parameter is only
            ' registered when the first area of the scheme has it. If there are no areas at all,
            ' the user goes back to the form.
            For Each item In myAreaMassesForm.lbPars.CheckedItems
                Dim parName As String = item
                Dim Areas As List(Of Element) = getAreas(doc, areaScheme, myAreaMassesForm.cbLinks.Checked)
                If Areas.Count = 0 Then
                    MsgBox("No Areas to colour. Try enabling include links.")
                    GoTo ShowForm
                End If
                Dim areaParam As Parameter = CType(Areas.First, Area).GetParameters(parName).FirstOrDefault
                If areaParam IsNot Nothing Then
                    MassParametersDict.Add(parName, "Mass_" & parName)
                    param = "ZentaDex"
                    bCreated = False
                    If Not ParameterChkAddSharedParamToFileForge("Mass_" & parName, param, False, True, areaParam.Definition.GetDataType(), False, False, bCreated, "") Then
                        MsgBox("Unable to add required shared parameter Mass_" & parName & ". Routine exitted.")
                        GoTo exitRoutine
                    Else
                        If bCreated Then logtxt = logtxt & "Created parameter in Shared Parameter File{Mass_" & parName & "}"
                    End If
                End If
            Next

            Dim areas2Mass As New List(Of Element)

            Dim alltogo As Boolean = False
            ' Project-side transactions, which cover deletions, family loads, materials and
            ' placements, are started while this group is open, so Assimilate merges them into a
            ' single undo entry. RollBack discards them.
            Dim transgroup As New TransactionGroup(doc, "Area Mass Routine")
            Dim smoothness As Integer = 50
            transgroup.Start()
            If myAreaMassesForm.ActiveControl.Name = myAreaMassesForm.cmdPick.Name Then
                alltogo = True
Pick:
                Try
                    areas2Mass.Clear()
                    ' Only elements accepted by AreaSelectionFilter can be picked. areas2Mass is
                    ' cleared first, so each pass handles exactly one area.
                    Dim pickref As Reference = MYactiveUIDoc.uidoc.Selection.PickObject(ObjectType.Element, New AreaSelectionFilter, "Select Area")
                    If pickref Is Nothing Then Exit Function
                    areas2Mass.Add(MYactiveDoc.doc.GetElement(pickref.ElementId))
                Catch ex As Exception
                    Call transStop(True, False, False)
                    transgroup.Assimilate()
                    GoTo ShowForm
                End Try
            Else
                areas2Mass = getAreas(doc, areaScheme, IncludeLinks)
                ' An empty scheme undoes the group and returns to the form instead of continuing
                ' with nothing to process.
                If areas2Mass.Count = 0 Then
                    MsgBox("No areas found for area type " & areaScheme.Name)
                    transgroup.RollBack()
                    GoTo ShowForm
                Else
                    alltogo = False
                End If
            End If

            Dim floorPar As String = "Department"
            ' The combo text replaces the "Department" default. This parameter groups the areas
            ' and names their materials, families, view filters and views.
            floorPar = myAreaMassesForm.comboPar.Text

            Dim sharedParamdef As Definition = ParameterGetSharedDefinition(sharedParamName, "")

            Dim masssharedParamsDict As New SortedList(Of String, Definition)
            For Each shparam In MassParametersDict.Values
                Dim para2Transfer As Definition = ParameterGetSharedDefinition(shparam, "")
                If para2Transfer IsNot Nothing Then
                    ' Image-type parameters are skipped with a message and only the other mass
                    ' parameters are collected for transfer. The definition is fetched a second
                    ' time for the stored value.
                    If Not para2Transfer.GetDataType.Equals(SpecTypeId.Reference.Image) Then
                        masssharedParamsDict.Add(shparam, ParameterGetSharedDefinition(shparam, ""))
                    Else
                        MsgBox("Unable to transfer Image type parameters. Ignoring '" & shparam & "'.")
                    End If
                End If
            Next


            ' The trackbar value is used later as the Transparency of each newly created material.
            smoothness = myAreaMassesForm.TrackBar1.Value

            Dim masslevs As SortedList(Of Double, Level) = getLevels(Nothing, Nothing, False, False, False)

            If myAreaMassesForm.ActiveControl.Name = myAreaMassesForm.cmdUpdView.Name Then

                ' The "update" button first removes the existing areaMass_ families for this
                ' grouping parameter. Declining rolls back the group and returns to the form.
                If MsgBox("Delete existing Area Masses for " & myWrap(floorPar, """", False, False) & "?", vbYesNo) = MsgBoxResult.Yes Then
                    Call roomMasses.removeFamilyFromProj(famPrefix & floorPar, True, False, True)
                Else
                    MsgBox("Routine aborted.")
                    transgroup.RollBack()
                    GoTo ShowForm
                End If
            ElseIf myAreaMassesForm.ActiveControl.Name = myAreaMassesForm.cmdDelete.Name Then
                ' The delete button removes the families, keeps that change through Assimilate and
                ' goes back to the form without building anything.
                If roomMasses.removeFamilyFromProj(famPrefix & floorPar, True, False, False) = True Then
                    MsgBox("Deleted all Area mass families using " & myWrap(floorPar, """", False, False))
                Else
                    MsgBox("Deletion failed for Area mass families using " & myWrap(floorPar, """", False, False))
                End If
                transgroup.Assimilate()
                GoTo ShowForm
            End If

            If myAreaMassesForm.ActiveControl.Name = myAreaMassesForm.cmdAll.Name Or myAreaMassesForm.ActiveControl.Name = myAreaMassesForm.cmdUpdView.Name Or myAreaMassesForm.ActiveControl.Name = myAreaMassesForm.cmdPick.Name Then

                ' Colour assignment starts at the number of materials getMatsbyName returns for
                ' the prefix and parameter, so new materials continue the colour sequence. The
                ' index resets to 0 if that count runs past ogsList.
                matIndex = getMatsbyName(matPrefix & floorPar, Nothing).Count
                If matIndex > ogsList.Count - 1 Then matIndex = 0

                Dim famTempPath As String = rvtApp.FamilyTemplatePath

                Dim rmFamTempFile As String = ""
                rmFamTempFile = Command.arFamilies & "roomMass.rft"

                ' A one-off family made from roomMass.rft receives AreaMassMaterial and every
                ' Mass_ parameter. It is then saved as an .rfa and renamed to .rft, so each
                ' per-area family created from it already contains these parameters.
                Dim famDoc As Document = rvtApp.NewFamilyDocument(rmFamTempFile)

                Dim flDoc As New Transaction(famDoc)
                flDoc.Start("CreateTemplate")
                Dim famCat As Category = famDoc.OwnerFamily.FamilyCategory
                Dim famTempRFA As String = Command.artemp & "AreaMass_Template" & Command.RevitVersion & ".rfa"
                famDoc.FamilyManager.AddParameter(sharedParamdef, BuiltInParameterGroup.PG_GEOMETRY, True)

                Dim fdParList As New SortedList(Of String, FamilyParameter)
                For Each pardef In masssharedParamsDict.Values
                    Dim fpar As FamilyParameter = famDoc.FamilyManager.Parameter(pardef)
                    If fpar Is Nothing Then
                        Dim extpardef As ExternalDefinition = TryCast(pardef, ExternalDefinition)
                        If extpardef IsNot Nothing Then
                            Try
                                fdParList.Add(pardef.Name.Replace(" ", ""), famDoc.FamilyManager.AddParameter(extpardef, BuiltInParameterGroup.PG_GEOMETRY, True))
                            Catch ex As Exception
                                Debug.Print(ex.Message)
                            End Try
                        End If
                    End If
                Next

                flDoc.Commit()

                famDoc.SaveAs(famTempRFA, New SaveAsOptions With {.OverwriteExistingFile = True})
                famDoc.Close()

                ' Any template left from an earlier run is deleted before the rename. If File.Move
                ' fails, rmFamTempFile stays on roomMass.rft and the per-area families get their
                ' parameters added individually instead.
                Dim fampat As String = famTempRFA.Replace(".rfa", ".rft")
                If File.Exists(fampat) Then
                    Try
                        File.Delete(fampat)
                    Catch ex As Exception
                        MsgBox("Failed to create new template file. Parameters may be stuffed")
                    End Try
                End If
                Try
                    File.Move(famTempRFA, famTempRFA.Replace(".rfa", ".rft"))
                    rmFamTempFile = fampat
                Catch ex As Exception

                End Try


                ' massnames detects areas whose name and number repeat. massareaNames collects
                ' each distinct grouping value, which is used later for one view per value.
                Dim massnames As New List(Of String)
                Dim massareaNames As New List(Of String)
                Using pb As ProgressForm = Utils.progressBar(areas2Mass.Count, "Area Mass Generation", True)
                    For Each a As Area In areas2Mass
                        Dim masslevel As Double = 0

                        ' catName is the area's value of the grouping parameter, with "NotSet"
                        ' given as the default. It is passed through myValidViewName and myIsNull
                        ' with "Null" as the fallback, so it can be used in file, material and
                        ' view names.
                        Dim catName As String = GetSetParVal(a, floorPar, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        catName = myIsNull(myValidViewName(catName, "-", True, True), "Null")
                        If Not massareaNames.Contains(catName) Then
                            massareaNames.Add(catName)
                        End If

                        pb.label.Text = a.Name
                        pb.pBar.PerformStep()
                        ' An area with no Location or with a zero perimeter has no boundary to
                        ' extrude and is skipped.
                        If a.Location IsNot Nothing Then
                            If nearlyequals(a.Perimeter, 0, 0.00000001) Then
                                GoTo nextmass
                            End If
                            Dim myTransf As Transform = Transform.Identity
                            If Not a.Document.PathName = Ldoc.PathName Then
                                ' For a linked area the link instance's total transform moves its
                                ' boundary into host coordinates. masslevs is replaced with the
                                ' linked model's levels, because the level lookup uses that
                                ' model's elevations.
                                myTransf = getRevitLinkInstanceOfElement(a, Ldoc).GetTotalTransform()
                                masslevs = Utils.getLevels(Nothing, a.Document, False, True, False)
                            End If

                            Dim roomname As String = GetSetParVal(a, "Name", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                            Dim spaceName As String = roomname & "_" & a.Number
                            If massnames.Contains(spaceName) Then
                                MsgBox("This routine relies on each Area having a unique Area Number. Please correct and try again.")
                                GoTo onex
                            Else
                                massnames.Add(spaceName)
                            End If


                            Dim levelparam As ElementId = a.get_Parameter(BuiltInParameter.ROOM_LEVEL_ID).AsElementId
                            Dim myareaschem As Element = a.AreaScheme
                            Dim sName As String = myareaschem.Name
                            Dim Curves As List(Of Curve) = New List(Of Curve)

                            ' Areas from another scheme, which can come from a pick, are skipped.
                            ' The message appears only in pick mode, so a full run skips them
                            ' silently.
                            If Not areaScheme.Name.Equals(myareaschem.Name) Then
                                If alltogo Then MsgBox("Area is not of the correct scheme type. Skipping.")
                                GoTo nextmass
                            End If

                            Dim areaSchemeName As String = myareaschem.Name

                            Dim boundaryLoops As IList(Of IList(Of BoundarySegment))

                            Dim option1 As New SpatialElementBoundaryOptions()
                            ' The boundary is taken at the centre of the bounding lines. Only the
                            ' first loop, boundaryLoops(0), is extruded.
                            option1.SpatialElementBoundaryLocation = SpatialElementBoundaryLocation.Center
                            boundaryLoops = a.GetBoundarySegments(option1)
                            If boundaryLoops.Count = 0 Then GoTo nextmass
                            Dim boundarySegments As Autodesk.Revit.DB.BoundarySegment

                            For ls = 0 To a.GetBoundarySegments(option1)(0).Count - 1
                                boundarySegments = boundaryLoops(0)(ls)
                                Dim segCurve As Curve = boundarySegments.GetCurve()

                                ' Straight segments are transformed as they are. Any other curve,
                                ' such as an arc, is transformed and then tessellated, and each
                                ' pair of consecutive points becomes a Line; an arc tessellated
                                ' into 6 points gives 5 chords.
                                If segCurve.GetType() = GetType(Line) Then
                                    Dim segLine As Line = TryCast(boundarySegments.GetCurve(), Line)
                                    Dim transformed As Line = segLine.CreateTransformed(myTransf)
                                    Curves.Add(transformed)
                                Else
                                    Dim tess As Autodesk.Revit.DB.XYZ() = boundarySegments.GetCurve().CreateTransformed(myTransf).Tessellate().ToArray()
                                    For p = 0 To tess.Count - 2
                                        Curves.Add(Line.CreateBound(tess(p), tess(p + 1)))
                                    Next
                                End If
                            Next

                            ' Each area gets its own family document from the prepared template,
                            ' extruded and saved under its own file name.
                            Dim massFamDoc As Document = rvtApp.NewFamilyDocument(rmFamTempFile)
                            Dim flTrans As New Transaction(massFamDoc)
                            flTrans.Start("Add Mass")

                            famCat = massFamDoc.OwnerFamily.FamilyCategory
                            ' Placing every mass in the subcategory "AreaMass" plus the scheme
                            ' name lets the views below switch these masses on and off through
                            ' mygetCats(doc, "AreaMass").
                            Dim Subcat As Category = massFamDoc.Settings.Categories.NewSubcategory(famCat, "AreaMass" & areaSchemeName)

                            Dim areaHightStr As String = GetSetParVal(a, areaHPar, "NotSet", False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)

                            ' A non-blank AreaHeight_ZentaDex value becomes the extrusion height.
                            ' Otherwise masslevel stays 0 and is derived from the levels.
                            If Not String.IsNullOrWhiteSpace(areaHightStr) Then masslevel = CDbl(areaHightStr)

                            Dim currLevel As Level = CType(myGetElement(a.LevelId, a.Document), Level)
                            If currLevel Is Nothing Then MsgBox("Unable to create mass for area: " & myWrap(spaceName, """", False, False) & ". Aborting routine.") : GoTo exitRoutine

                            Dim currElevation As Double = currLevel.ProjectElevation
                            Dim projElevatio As Double = myTransf.OfPoint(New Autodesk.Revit.DB.XYZ(0, 0, currLevel.ProjectElevation)).Z

                            ' The height is the gap to the next level up, or the gap from the
                            ' level below when the area sits on the top level. With levels at 0,
                            ' 3.5 and 7, an area on 3.5 gives 7 − 3.5 = 3.5, and one on 7 gives 7
                            ' − 3.5 = 3.5. With a single level, or an elevation not in the keys
                            ' (idx = −1), ElementAt throws and the height becomes 9 in Revit's
                            ' internal length units.
                            If masslevel = 0 Then
                                Dim idx As Integer = masslevs.IndexOfKey(currElevation)
                                Try
                                    If idx < masslevs.Count - 1 Then
                                        masslevel = masslevs.ElementAt(idx + 1).Value.ProjectElevation - masslevs.ElementAt(idx).Value.ProjectElevation
                                    Else
                                        masslevel = masslevs.ElementAt(idx).Value.ProjectElevation - masslevs.ElementAt(idx - 1).Value.ProjectElevation
                                    End If
                                Catch ex As Exception
                                    masslevel = 9
                                End Try
                            End If

                            Dim CurveLoop As CurveLoop = Autodesk.Revit.DB.CurveLoop.Create(Curves)
                            Dim curveLoops As New List(Of Autodesk.Revit.DB.CurveLoop)
                            curveLoops.Add(CurveLoop)

                            ' The first boundary loop is extruded straight up the Z axis by
                            ' masslevel, starting from the height of the boundary curves. If no
                            ' solid is returned, the area is skipped.
                            Dim myMass As Solid = GeometryCreationUtilities.CreateExtrusionGeometry(curveLoops, New Autodesk.Revit.DB.XYZ(0, 0, 1), masslevel)

                            If myMass Is Nothing Then
                                MsgBox("FAILED: Solid for space: " & a.Name & " is nothing")
                                GoTo nextmass
                            End If


                            Dim myFreeForm As FreeFormElement = FreeFormElement.Create(massFamDoc, myMass)
                            myFreeForm.Subcategory = Subcat

                            Dim fp As FamilyParameter = getFamilyParameter(sharedParamdef.Name, massFamDoc.FamilyManager.Parameters, True)
                            For Each p As FamilyParameter In massFamDoc.FamilyManager.Parameters
                                Debug.Print(p.Definition.Name)
                            Next
                            If fp Is Nothing Then
                                Try
                                    fp = massFamDoc.FamilyManager.AddParameter(sharedParamdef, BuiltInParameterGroup.PG_GEOMETRY, True)
                                Catch ex As Exception
                                    MsgBox(ex.Message & vbCrLf & ex.StackTrace)
                                End Try
                            End If
                            Dim massParList As New SortedList(Of String, FamilyParameter)
                            For Each pardef In masssharedParamsDict.Values

                                Dim fpar As FamilyParameter = massFamDoc.FamilyManager.Parameter(pardef)

                                If fpar Is Nothing Then
                                    Try
                                        ' Mass_ parameters missing from this family are added.
                                        ' Failures are written to the log file rather than shown
                                        ' to the user, and the area is still processed.
                                        fpar = massFamDoc.FamilyManager.AddParameter(pardef, BuiltInParameterGroup.PG_GEOMETRY, True)
                                        If Not massParList.ContainsKey(pardef.Name.Replace(" ", "")) Then
                                            massParList.Add(pardef.Name.Replace(" ", ""), fpar)
                                        End If

                                    Catch ex As Exception
                                        writelog("Adding Family Parameter: " & pardef.Name, "", False, False, False, False, True, False)
                                        writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, True, False)
                                    End Try
                                End If
                            Next
                            massFamDoc.FamilyManager.AssociateElementParameterToFamilyParameter(myFreeForm.get_Parameter(BuiltInParameter.MATERIAL_ID_PARAM), fp)

                            flTrans.Commit()
                            ' For example, "Department", "Office", "Office_101" and scheme "Gross"
                            ' give AreaMass_Department_Office_Office_101_Gross.rfa in the temp
                            ' folder. Any earlier file of that name must be deleted first, and if
                            ' it cannot be deleted the whole routine stops.
                            Dim fam As String = Command.artemp & myValidFileName("AreaMass_" & floorPar & "_" & catName & "_" & spaceName & "_" & areaSchemeName & ".rfa", "-")
                            If Not fileDelete(fam, False) Then
                                MsgBox("Unable to create temporary mass file. Routine Aborted.")
                                ArExplorerSelFile(fam, 0)
                                massFamDoc.Close(False)
                                transgroup.Assimilate()
                                GoTo exitRoutine
                            End If
                            massFamDoc.SaveAs(fam)
                            massFamDoc.Close(False)
                            logtxt = logtxt & "Created Family{" & fam & "}"
                            Dim flTrans1 As New Transaction(doc, "PlaceMass")
                            flTrans1.Start()
                            Dim famsym As FamilySymbol
                            Dim myfam As Family = Nothing
                            Try
                                ' The family is loaded with ArFamilyLoadOptionsOverwritePars. If
                                ' loading returns False or throws, that area's transaction is
                                ' rolled back and the next area is processed.
                                If Not doc.LoadFamily(fam, New ArFamilyLoadOptionsOverwritePars, myfam) Then
                                    Debug.Print("Family Load failed.")
                                    flTrans1.RollBack()
                                    Continue For
                                End If
                            Catch ex As Exception
                                Debug.Print("Family Load failed.")
                                flTrans1.RollBack()
                                Continue For
                            End Try

                            ' The material name is the prefix, the parameter, the value and the
                            ' scheme, for example AreaMat_Department_Office_Gross. All areas
                            ' sharing a value therefore share one material and one colour.
                            If Not String.IsNullOrWhiteSpace(catName) Then
                                catName = matPrefix & floorPar & "_" & catName & "_" & sName
                            Else
                                catName = matPrefix & floorPar & "_Default" & "_" & sName
                            End If
                            Dim mymat As Material = getMatbyName(catName, doc)

                            Dim matid As ElementId = Nothing
                            If mymat IsNot Nothing Then
                                matid = mymat.Id
                            Else
                                ' Only a newly created material takes the next colour from ogsList
                                ' for its shading and pattern colours, together with the trackbar
                                ' transparency. The colour index then moves on and wraps to 0
                                ' after the last entry.
                                matid = Material.Create(doc, catName)
                                mymat = myGetElement(matid, Nothing)
                                Dim newcolour As Autodesk.Revit.DB.Color = ogsList(matIndex).CutForegroundPatternColor
                                mymat.Color = newcolour
                                mymat.CutBackgroundPatternColor = newcolour
                                mymat.CutForegroundPatternColor = newcolour
                                mymat.SurfaceBackgroundPatternColor = newcolour
                                mymat.SurfaceForegroundPatternColor = newcolour
                                mymat.Transparency = smoothness
                                logtxt = logtxt & "Created Material{" & catName & "}"
                                matIndex = matIndex + 1
                                If matIndex > ogsList.Count - 1 Then matIndex = 0
                            End If

                            ' The first type of the loaded family is used. If an instance of it
                            ' already exists it is reused, so a repeated run does not add a second
                            ' instance.
                            Dim fitylist As List(Of FamilySymbol) = getFamilySymbols(myfam)
                            famsym = fitylist.First
                            Dim insts As FamilyInstance = getFamilyInstanceOfFamilyType(famsym, doc)
                            If insts Is Nothing Then
                                famsym.Activate()
                                ' The instance is placed at the origin, because the extruded
                                ' curves already carry the area's real position, including any
                                ' link transform.
                                insts = doc.Create.NewFamilyInstance(New Autodesk.Revit.DB.XYZ(), myActivateAndReturn(famsym), Autodesk.Revit.DB.Structure.StructuralType.NonStructural)
                            End If
                            Dim f As Parameter = insts.GetParameters(sharedParamName).FirstOrDefault
                            f.Set(matid)
                            logtxt = logtxt & "Assigned Material{" & catName & "}"


                            For pari = 0 To MassParametersDict.Count - 1
                                Dim bset As Boolean = False
                                ' The inner call reads the area's value of the selected parameter,
                                ' and that value is passed to the outer call for the instance's
                                ' paired Mass_ parameter. bset then decides whether a "Set
                                ' Parameter" row is logged.
                                Dim setval As String = GetSetParVal(insts, MassParametersDict.Values(pari), GetSetParVal(a, MassParametersDict.Keys(pari), "NotSet", False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False), False, Nothing, True, Nothing, False, -1, bset, False, Nothing, False, False)

                                If bset Then logtxt = logtxt & "Set Parameter{" & MassParametersDict.Values(pari) & "{to{" & setval & "}"

                            Next

                            i = i + 1
                            flTrans1.Commit()
                            ' DoEvents lets the progress form respond, and the global Abort flag
                            ' it can set stops the loop. The flag is reset before jumping to the
                            ' log.
                            Application.DoEvents()
                            If Abort Then
                                pb.Close()
                                Abort = False
                                GoTo onex
                            End If
                        End If
nextmass:
                    Next
                End Using
                If alltogo Then
                    GoTo Pick
                End If
onex:
                ' All per-area transactions are merged into one undo entry before the log is
                ' shown.
                transgroup.Assimilate()
                Dim failmsg As String = logtxt
                Dim Tmsg As String = "Mass Creation Log. Created " & i & " areas"
                Dim cmdButton As String = "OK"
                ' Log rows end with "}" and fields are split by "{", so "Created
                ' Material{AreaMat_…}" shows as a two-column row under the header
                ' "Description{Information}".
                Dim fieldSplitChar As String = "{"
                Dim rowSplitChar As String = "}"
                Dim header As String = "Description{Information}"
                Dim returnSelection As Boolean = False
                Dim helpReference As String = "AREA MASSES"
                Dim hideId As Boolean = False
                Dim widthMultiplier As Double = 1
                Dim sortCol As Integer = 0
                Dim timerSecs As Integer = 0
                Dim horizScroll As Boolean = False
                Dim sortable As Boolean = True
                Dim widths As String() = Nothing
                Dim sortReturnValues As Boolean = True
                Dim saveSuffix As String = ""
                Dim addPickParsCmd As Boolean = False
                Dim addedCMS As dynamicCMS = Nothing
                Call advancedErrorlogbox(failmsg, Tmsg, cmdButton, fieldSplitChar, rowSplitChar, header, returnSelection, helpReference, hideId, widthMultiplier, sortCol, timerSecs, Nothing, horizScroll, sortable, widths, True, True, sortReturnValues, saveSuffix, addPickParsCmd, False, addedCMS, False, Nothing, False)


                ' The overall view shows every area mass for this parameter. Mass and AreaMass
                ' subcategories are switched on, while Generic Models and RoomMass subcategories
                ' are hidden.
                Dim newerView As String = "Area Masses-" & floorPar
                If MsgBox("Create/Open overall view '" & newerView & "'?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    ' The TransactionGroup is restarted after its earlier Assimilate, so the view
                    ' changes form their own undo entry.
                    transgroup.Start("Overall Views")
                    Dim oview As Autodesk.Revit.DB.View = getViewByName(newerView, doc, ViewType.ThreeD, False, True)
                    If oview Is Nothing Then
                        transStart("Create 3D View", False)
                        oview = create3d(doc)
                        oview.Name = newerView
                        oview.DisplayStyle = DisplayStyle.ShadingWithEdges
                        myRevealAllCats(oview, False)
                        Dim cat As Category = getCatbyID(BuiltInCategory.OST_Mass, Nothing)
                        If cat.AllowsVisibilityControl(oview) Then
                            If Not cat.Visible(oview) Then
                                cat.Visible(oview) = True
                            End If
                        End If

                        cat = getCatbyID(BuiltInCategory.OST_GenericModel, Nothing)
                        If cat.AllowsVisibilityControl(oview) Then
                            If cat.Visible(oview) Then
                                cat.Visible(oview) = False
                            End If
                        End If

                        Dim catlist As List(Of Category) = mygetCats(doc, "RoomMass")
                        For Each cat In catlist
                            If cat.AllowsVisibilityControl(oview) Then
                                If cat.Visible(oview) Then
                                    cat.Visible(oview) = False
                                End If
                            End If
                        Next
                        catlist = mygetCats(doc, "AreaMass")
                        For Each cat In catlist
                            If cat.AllowsVisibilityControl(oview) Then
                                If Not cat.Visible(oview) Then
                                    cat.Visible(oview) = True
                                End If
                            End If
                        Next
                        Call transStop(True, False, False)
                        ' The view filter is added after the view transaction is closed, with the
                        ' family prefix and parameter name as its argument.
                        Call roomMasses.addViewFilter(doc, oview, "AreaMass_" & floorPar)

                    End If


                    If oview IsNot Nothing Then
                        Call transStop(True, False, False)
                        openView(oview.Id, Nothing, "", False)
                        ' Opening the view and then making it active switches the user straight to
                        ' the result.
                        MYactiveUIDoc.uidoc.ActiveView = oview
                    Else
                        logtxt += "Unable to create Isolated view}"
                        If transgroup.HasStarted Then transgroup.Assimilate()
                        GoTo exitRoutine
                    End If
                    If transgroup.HasStarted Then transgroup.Assimilate()

                End If

                Dim views As String = ""
                If massareaNames.Count > 0 Then
                    For Each item In massareaNames
                        views = views & wrap(item, False, False, ",") & vbCrLf
                    Next
                End If
                If i > 0 Then
                    ' One view per distinct grouping value is offered only when at least one mass
                    ' was created. The message lists the values collected in massareaNames.
                    If MsgBox("Create/Open views for all " & massareaNames.Count & " parameter values?" & vbCrLf & views, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        ' The group is started again only if the previous one has ended, so this
                        ' section works whether or not the overall view was made.
                        If transgroup.HasEnded Then transgroup.Start("Parameter Value Views")
                        For Each item As String In massareaNames

                            ' An empty value is named "Null", matching the fallback used for
                            ' catName.
                            If String.IsNullOrEmpty(item) Then
                                item = "Null"
                            End If
                            newerView = "Area Masses-" & floorPar & "-" & item

                            Dim oview As Autodesk.Revit.DB.View = getViewByName(newerView, doc, ViewType.ThreeD, False, True)
                            If oview Is Nothing Then
                                transStart("Create 3D View", False)
                                oview = create3d(doc)
                                oview.Name = newerView
                                oview.DisplayStyle = DisplayStyle.ShadingWithEdges
                                myRevealAllCats(oview, False)
                                Dim cat As Category = getCatbyID(BuiltInCategory.OST_Mass, Nothing)
                                If cat.AllowsVisibilityControl(oview) Then
                                    If Not cat.Visible(oview) Then
                                        cat.Visible(oview) = True
                                    End If
                                End If

                                cat = getCatbyID(BuiltInCategory.OST_GenericModel, Nothing)
                                If cat.AllowsVisibilityControl(oview) Then
                                    If cat.Visible(oview) Then
                                        cat.Visible(oview) = False
                                    End If
                                End If

                                Dim catlist As List(Of Category) = mygetCats(doc, "RoomMass")
                                For Each cat In catlist
                                    If cat.AllowsVisibilityControl(oview) Then
                                        If cat.Visible(oview) Then
                                            cat.Visible(oview) = False
                                        End If
                                    End If
                                Next
                                catlist = mygetCats(doc, "AreaMass")
                                For Each cat In catlist
                                    If cat.AllowsVisibilityControl(oview) Then
                                        If Not cat.Visible(oview) Then
                                            cat.Visible(oview) = True
                                        End If
                                    End If
                                Next
                                Call transStop(True, False, False)
                                Call roomMasses.addViewFilter(doc, oview, "AreaMass_" & floorPar)
                                ' Besides the shared AreaMass filter, each per-value view gets a
                                ' background-lighten filter keyed on the parameter and value, for
                                ' example Department_Office.
                                Call roomMasses.addViewFilterBackGroundLighten(doc, oview, floorPar & "_" & item)

                            End If
                            If oview IsNot Nothing Then
                                Call transStop(True, False, False)
                                openView(oview.Id, Nothing, "", False)
                                MYactiveUIDoc.uidoc.ActiveView = oview
                            Else
                                logtxt = logtxt & "Unable to create Isolated view}"
                                If transgroup.HasStarted Then transgroup.Assimilate()
                                GoTo exitRoutine
                            End If

                        Next
                        If transgroup.HasStarted Then transgroup.Assimilate()
                    End If
                End If
            End If
        End If
' Every GoTo exitRoutine lands here. The form is disposed, setSharedParameterFileToZentaDex is
' called again and the updater flag is cleared.
exitRoutine:
        myAreaMassesForm.Dispose()
        Call setSharedParameterFileToZentaDex(True, False, False)
        Command.suspendUpdater = False
        Return Result.Succeeded

    End Function

    ''' <summary>
    ''' Returns the host areas of the given scheme and, when includeLinks is True, the areas of each
    ''' linked document. The result is empty when nothing matches.
    ''' </summary>
    Public Shared Function getAreas(doc As Document, areaScheme As AreaScheme, Optional includeLinks As Boolean = False) As List(Of Element)
        getAreas = New List(Of Element)
        Dim areas As IList(Of Element) = New FilteredElementCollector(doc).OfCategory(BuiltInCategory.OST_Areas).ToElements()
        For Each area As Area In areas
            ' Host areas are matched by scheme Id.
            If area.AreaScheme.Id.IntegerValue = areaScheme.Id.IntegerValue Then
                getAreas.Add(area)
            End If
        Next
        If includeLinks = True Then
            For Each ldoc As Document In GetLinkedDocuments(doc, "")
                areas = New FilteredElementCollector(ldoc).OfCategory(BuiltInCategory.OST_Areas).ToElements()
                For Each area As Area In areas
                    ' Linked areas are matched by scheme name, because a linked document has its
                    ' own element Ids.
                    If area.AreaScheme.Name = areaScheme.Name Then
                        getAreas.Add(area)
                    End If
                Next
            Next
        End If
    End Function
    ''' <summary>
    ''' Returns every area scheme in the given document, or in the active document when doc is
    ''' Nothing.
    ''' </summary>
    Public Shared Function getAreaSchemes(Optional doc As Document = Nothing) As List(Of AreaScheme)
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim areas As FilteredElementCollector = New FilteredElementCollector(doc)
        areas.OfCategory(BuiltInCategory.OST_AreaSchemes)
        getAreaSchemes = New List(Of AreaScheme)
        For Each area As AreaScheme In areas
            getAreaSchemes.Add(area)
        Next
    End Function

    ''' <summary>
    ''' Scans the area schemes with a case-sensitive exact name comparison. It returns the first
    ''' match, or Nothing when no scheme has that name.
    ''' </summary>
    Public Shared Function getAreaSchemebyName(schemName As String, Optional doc As Document = Nothing) As AreaScheme

        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim areas As FilteredElementCollector = New FilteredElementCollector(doc)
        Dim areaSchemes As IEnumerable(Of Element) = areas.OfCategory(BuiltInCategory.OST_AreaSchemes).ToElements.Where(Function(a) a.Name.Equals(schemName))

        For Each area As AreaScheme In areas
            If area.Name.Equals(schemName) Then
                Return area
            End If
        Next
        Return Nothing

    End Function

End Class
