' Copies a Revit material from another document into the active document (MYactiveDoc.doc), or
' reconciles it with a local material of the same name. copyMatintoCurrentDoc is the entry point.
' It looks up the local namesake, compares the two, and passes any difference to
' reconcileLinkedMaterial, which asks the user (unless silent) and then calls copyMatToActivedoc.
' copyMatToActivedoc makes all its edits between transStart and transStop: parameters, pattern
' colours, fill patterns and surface values, then the appearance, structural and thermal resolvers
' in that order. Each resolver reuses, overrides or creates an asset in the active document and
' appends a tab-indented line to a shared ByRef message string.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Visual
Public Class materialUtils
    ''' <summary>
    ''' Labels how a candidate property set relates to the source asset in the structural and
    ''' thermal resolvers. ParameterMatch is set when compareParameterSets reports identical
    ''' parameters. NameMatch is set when only the nearest name-based candidate was found. NoMatch
    ''' is the starting value before any candidate is examined.
    ''' </summary>
    Public Enum assetMatch
        NameMatch = 1
        ParameterMatch = 2
        CompleteMatch = 3
        NoMatch = 4
    End Enum
    ''' <summary>
    ''' Outcome codes returned by copyMatintoCurrentDoc and reconcileLinkedMaterial. Members without
    ''' an explicit value continue from the previous one, so CopyFailed is 4, NoMaterialSubmitted is
    ''' 5, ExistingOveridden is 7 and ExistingOverrideFailed is 8. Inserting a member before them
    ''' would shift those numbers.
    ''' </summary>
    Public Enum materialCopyResult
        Identical = 0
        ExistsButDifferent = 1
        Notfound = 2
        Copied = 3
        CopyFailed
        NoMaterialSubmitted
        CopyAborted = 6
        ExistingOveridden
        ExistingOverrideFailed
    End Enum
    ''' <param name="localmat">an existing local material to be compared with the linked material</param>
    ''' <param name="result">the results of the comparison</param>
    ''' <param name="retmaterial">the material to be returned</param>
    ''' <param name="silent">dont pop up windows</param>
    Public Shared Function reconcileLinkedMaterial(ByVal linkedMat As Material, Optional ByVal localmat As Material = Nothing, Optional ByVal result As String = "", Optional ByRef retmaterial As Material = Nothing, Optional silent As Boolean = False) As materialCopyResult
        'materialCopyResult: ExistsButDifferent, CopyAborted, Copied, CopyFailed, ExistingOveridden, ExistingOverrideFailed

        If Not localmat Is Nothing Then


            ' A local material of the same name exists and differs. The user is asked whether to
            ' overwrite it; silent skips the prompt and always overwrites. The difference text
            ' produced by compareMaterials arrives in result and is shown inside the prompt, so
            ' the user sees what differs before answering.
            If silent = True OrElse MsgBoxResult.Yes = MsgBox("Material " & myWrap(linkedMat.Name) & " exists in both documents but differ." & myRepeat(vbCrLf) & result & vbCrLf & _
                                  "Using " & myWrap(linkedMat.Name) & " material of current document." & vbCrLf & vbCrLf & _
                                  "UPDATE material in current document?", MsgBoxStyle.YesNo) Then

                ' s receives, through copyMatToActivedoc's ByRef retMessage, the step-by-step
                ' report of what was created, matched or overridden. It is then appended to the
                ' confirmation box.
                Dim s As String = ""
                ' overwrite True lets copyMatToActivedoc edit the existing local material in place
                ' instead of refusing because the name is taken. A Nothing result means the copy
                ' did not complete.
                retmaterial = copyMatToActivedoc(linkedMat, True, s, silent)
                If Not retmaterial Is Nothing Then
                    If Not silent Then MsgBox("Material " & myWrap(retmaterial.Name) & " overriden." & vbCrLf & s)
                    Return materialCopyResult.ExistingOveridden
                Else
                    Return materialCopyResult.ExistingOverrideFailed
                End If
            Else
                ' Declining leaves retmaterial as copyMatintoCurrentDoc set it, which is the
                ' existing local material, so the caller still receives a usable material.
                Return materialCopyResult.ExistsButDifferent
            End If
        Else
            ' No local material exists, so the prompt only asks whether to copy; silent answers
            ' yes.
            If silent = True OrElse MsgBoxResult.Yes = MsgBox("Copy linked material " & myWrap(linkedMat.Name) & " to current document?", MsgBoxStyle.YesNo) Then
                ' overwrite is False and no message variable is supplied, so the report is
                ' discarded. If a material of that name exists by the time of the copy,
                ' copyMatToActivedoc returns Nothing and this reports CopyFailed.
                retmaterial = copyMatToActivedoc(linkedMat, False, , silent)
                If retmaterial Is Nothing Then
                    Return materialCopyResult.CopyFailed
                Else
                    Return materialCopyResult.Copied
                End If

            Else
                ' Declining the copy leaves retmaterial as the caller passed it in.
                Return materialCopyResult.CopyAborted
            End If
        End If
    End Function
    ''' <summary>
    ''' if "create" is submitted as True then the linked material will be copied into the local doc
    ''' when no material of a matching name exists in the local document. If a matching name exists
    ''' then the two materials are compared and reconciled.
    ''' </summary>
    ''' <returns>Identical, Notfound, or the result of reconcileLinkedMaterial</returns>
    Public Shared Function copyMatintoCurrentDoc(ByVal mat As Material, Optional ByRef retMaterial As Material = Nothing, Optional ByVal create As Boolean = True, Optional silent As Boolean = False) As materialCopyResult
        ' A missing source material is reported as Identical rather than NoMaterialSubmitted, so
        ' callers treat it as nothing to do.
        If mat Is Nothing Then
            Return materialCopyResult.Identical
        Else
            Dim activeDoc As Document = MYactiveDoc.doc
            ' A material whose own document is already the active document needs no copying.
            If mat.Document.Equals(activeDoc) Then
                Return materialCopyResult.Identical
            Else
                ' The local counterpart is found purely by the source material's name.
                Dim localMat As Material = getMatbyName(mat.Name)
                Dim result As String = ""

                If Not localMat Is Nothing Then
                    ' retMaterial points at the local material before any reconciliation. If the
                    ' user later declines the update, the caller still gets the existing local
                    ' material.
                    retMaterial = localMat

                    ' compareMaterials fills result with the differences. reconcileLinkedMaterial
                    ' shows them in its prompt.
                    If compareMaterials(mat, localMat, result) Then
                        Return materialCopyResult.Identical
                    Else
                        Return reconcileLinkedMaterial(mat, localMat, result, retMaterial, silent)
                    End If

                ElseIf create Then
                    ' A missing material is copied only when create is True; result is still empty
                    ' here because no comparison took place.
                    Return reconcileLinkedMaterial(mat, , result, retMaterial, silent)
                Else
                    ' With create False the call becomes a plain existence check.
                    Return materialCopyResult.Notfound
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' creates a material of the same name in the active doc with all its properties cloned. If one already exists
    ''' and overwrite is True then the existing material is updated, otherwise nothing is copied.
    ''' </summary>
    Public Shared Function copyMatToActivedoc(ByVal frmMat As Material, Optional ByVal overwrite As Boolean = False, Optional ByRef retMessage As String = Nothing, Optional silent As Boolean = False) As Material
        ' The target is the active document. The source document comes from frmMat.Document, which
        ' is why fill patterns are looked up in both documents below.
        Dim tdoc As Autodesk.Revit.DB.Document = MYactiveDoc.doc
        Dim toMat As Autodesk.Revit.DB.Material = getMatbyName(frmMat.Name, tdoc)

        ' And evaluates both operands. The refusal only happens when the name exists and overwrite
        ' is False. For example, with an existing material and overwrite False, the method logs,
        ' returns Nothing and never opens a transaction.
        If Not toMat Is Nothing And Not overwrite Then
            writelog("Copy material failed. Material alrady exists.")
            ' The refusal text is only written when the caller supplied a non-Nothing string, so
            ' an omitted argument stays Nothing.
            If Not retMessage Is Nothing Then retMessage = "Copy material failed. Material alrady exists."
            Return Nothing
        Else

            ' Every element change below, including those made by the three resolvers, happens
            ' between this transStart and the transStop near the end.
            transStart("Reconcile Material - " & frmMat.Name)

            Dim newMatId As Autodesk.Revit.DB.ElementId
            Dim newMat As Autodesk.Revit.DB.Material

            ' A missing target is created under the source name. An existing one is edited in
            ' place, so its Id, and every element already using it, stays the same.
            If toMat Is Nothing Then
                newMatId = Autodesk.Revit.DB.Material.Create(tdoc, frmMat.Name)
                newMat = tdoc.GetElement(newMatId)
                retMessage = Chr(9) & "Material Created in Active Document" & vbCrLf
            Else
                newMatId = toMat.Id
                newMat = toMat
                retMessage = Chr(9) & "Material EXISTS in Active Document" & vbCrLf
            End If

            ' copyPars output is reshaped into message lines. Each '{' becomes ', ', and each '}'
            ' becomes a line break plus a tab. For example, "A{x}B{y}" becomes "A, x", new line,
            ' tab, "B, y", new line, tab. TrimEnd then strips the trailing whitespace before a
            ' single line break is added.
            retMessage &= Chr(9) & copyPars(frmMat, newMat, , , , , , , True).Replace("{", ", ").Replace("}", vbCrLf & Chr(9)).TrimEnd & vbCrLf

            ' Pattern colours are plain values and copy across directly. Pattern Ids belong to the
            ' source document and cannot be reused, hence the name-based mapping that follows.
            newMat.CutForegroundPatternColor = frmMat.CutForegroundPatternColor
            newMat.CutBackgroundPatternColor = frmMat.CutBackgroundPatternColor
            newMat.SurfaceForegroundPatternColor = frmMat.SurfaceForegroundPatternColor
            newMat.SurfaceBackgroundPatternColor = frmMat.SurfaceBackgroundPatternColor

            newMat.Color = frmMat.Color
            ' Each of the four pattern slots is mapped by name. If the source slot has no pattern,
            ' the slot is cleared. If a fill pattern of that name exists in the active document,
            ' it is reused. Otherwise the source pattern definition is copied into a new
            ' FillPatternElement.
            Dim n As String = getFillPatternNameByID(frmMat.CutForegroundPatternId, frmMat.Document)
            If String.IsNullOrEmpty(n) Then
                newMat.CutForegroundPatternId = ElementId.InvalidElementId
            Else
                If Not getFillPatternElementByName(n, tdoc) Is Nothing Then
                    newMat.CutForegroundPatternId = getFillPatternElementByName(n, tdoc).Id
                Else
                    ' The new element takes its FillPattern from the source document's element of
                    ' the same name, so the pattern definition matches the source.
                    newMat.CutForegroundPatternId = FillPatternElement.Create(tdoc, getFillPatternElementByName(n, frmMat.Document).GetFillPattern).Id
                End If
            End If

            ' The cut background slot, and the two surface slots after it, repeat the same name
            ' mapping.
            n = getFillPatternNameByID(frmMat.CutBackgroundPatternId, frmMat.Document)
            If String.IsNullOrEmpty(n) Then
                newMat.CutBackgroundPatternId = ElementId.InvalidElementId
            Else
                If Not getFillPatternElementByName(n, tdoc) Is Nothing Then
                    newMat.CutBackgroundPatternId = getFillPatternElementByName(n, tdoc).Id
                Else
                    newMat.CutBackgroundPatternId = FillPatternElement.Create(tdoc, getFillPatternElementByName(n, frmMat.Document).GetFillPattern).Id
                End If
            End If

            n = getFillPatternNameByID(frmMat.SurfaceForegroundPatternId, frmMat.Document)
            If String.IsNullOrEmpty(n) Then
                newMat.SurfaceForegroundPatternId = ElementId.InvalidElementId
            Else
                If Not getFillPatternElementByName(n, tdoc) Is Nothing Then
                    newMat.SurfaceForegroundPatternId = getFillPatternElementByName(n, tdoc).Id
                Else
                    newMat.SurfaceForegroundPatternId = FillPatternElement.Create(tdoc, getFillPatternElementByName(n, frmMat.Document).GetFillPattern).Id
                End If
            End If

            n = getFillPatternNameByID(frmMat.SurfaceBackgroundPatternId, frmMat.Document)
            If String.IsNullOrEmpty(n) Then
                newMat.SurfaceBackgroundPatternId = ElementId.InvalidElementId
            Else

                If Not getFillPatternElementByName(n, tdoc) Is Nothing Then
                    newMat.SurfaceBackgroundPatternId = getFillPatternElementByName(n, tdoc).Id
                Else
                    newMat.SurfaceBackgroundPatternId = FillPatternElement.Create(tdoc, getFillPatternElementByName(n, frmMat.Document).GetFillPattern).Id
                End If
            End If

            ' Shininess, smoothness and transparency are scalar values and copy directly.
            newMat.Shininess = frmMat.Shininess
            newMat.Smoothness = frmMat.Smoothness
            newMat.Transparency = frmMat.Transparency

            ' toMat is Nothing when the material was just created, so each resolver can tell a
            ' fresh material from one being overwritten; newMat receives the assets. Each resolver
            ' catches its own exceptions, so a failure in one still lets the later ones,
            ' Regenerate and transStop run.
            resolveRenderAppearance(frmMat, toMat, newMat, retMessage, silent)
            resolveStructuralAsset(frmMat, toMat, newMat, retMessage, silent)
            resolveThermalAsset(frmMat, toMat, newMat, retMessage, silent)

            ' Regenerate runs before transStop so the document reflects the new asset assignments
            ' before the edits are closed.
            newMat.Document.Regenerate()
            transStop()

            ' The returned material always lives in the active document, whether it was newly
            ' created or updated in place.
            Return newMat 'completed successfully
        End If

    End Function
    ''' <summary>
    ''' Returns Nothing for a Nothing material, for a material with no structural asset, or when the
    ''' Id resolves to no element. retPSE is only written when the property set is found, so a
    ''' caller's earlier value survives the other cases.
    ''' </summary>
    Public Shared Function getMaterialStructuralAsset(mat As Material, Optional ByRef retPSE As PropertySetElement = Nothing) As StructuralAsset
        If mat Is Nothing Then Return Nothing
        If mat.StructuralAssetId.Equals(ElementId.InvalidElementId) Then Return Nothing
        ' CType raises an exception, rather than returning Nothing, if the element is not a
        ' PropertySetElement.
        Dim pse As PropertySetElement = CType(mat.Document.GetElement(mat.StructuralAssetId), PropertySetElement)
        If pse Is Nothing Then Return Nothing
        retPSE = pse
        Return pse.GetStructuralAsset
    End Function
    ''' <summary>
    ''' Applies the same checks as getMaterialStructuralAsset but returns the property set element,
    ''' whose Parameters are what the resolvers compare.
    ''' </summary>
    Public Shared Function getMaterialStructuralPSE(mat As Material) As PropertySetElement
        If mat Is Nothing Then Return Nothing
        If mat.StructuralAssetId.Equals(ElementId.InvalidElementId) Then Return Nothing
        Return CType(mat.Document.GetElement(mat.StructuralAssetId), PropertySetElement)
    End Function

    ''' <summary>
    ''' Thermal counterpart of getMaterialStructuralAsset, reading ThermalAssetId and
    ''' GetThermalAsset, with the same Nothing cases and the same rule for retPSE.
    ''' </summary>
    Public Shared Function getMaterialThermalAsset(mat As Material, Optional ByRef retPSE As PropertySetElement = Nothing) As ThermalAsset
        If mat Is Nothing Then Return Nothing
        If mat.ThermalAssetId.Equals(ElementId.InvalidElementId) Then Return Nothing
        Dim pse As PropertySetElement = CType(mat.Document.GetElement(mat.ThermalAssetId), PropertySetElement)
        If pse Is Nothing Then Return Nothing
        retPSE = pse
        Return pse.GetThermalAsset
    End Function
    ''' <summary>
    ''' Thermal counterpart of getMaterialStructuralPSE.
    ''' </summary>
    Public Shared Function getMaterialThermalPSE(mat As Material) As PropertySetElement
        If mat Is Nothing Then Return Nothing
        If mat.ThermalAssetId.Equals(ElementId.InvalidElementId) Then Return Nothing
        Return CType(mat.Document.GetElement(mat.ThermalAssetId), PropertySetElement)
    End Function
    ''' <summary>
    ''' Chooses the structural property set that newMat ends up using. A source set whose parameters
    ''' equal the local material's set changes nothing. Otherwise the active document is searched by
    ''' name for the closest set, the user chooses to use, override or create, and newMat is pointed
    ''' at the result. A source without a structural asset clears newMat's.
    ''' </summary>
    Public Shared Sub resolveStructuralAsset(ByRef frmmat As Material, ByRef tomat As Material, ByRef newMat As Material, ByRef retmessage As String, Optional silent As Boolean = False)

        Try

            ' Nothing to do when neither the source nor the target material has a structural
            ' asset.
            If frmmat.StructuralAssetId.Equals(ElementId.InvalidElementId) And newMat.StructuralAssetId.Equals(ElementId.InvalidElementId) Then Return

            If Not frmmat.StructuralAssetId.Equals(ElementId.InvalidElementId) Then
                'Simplest way: if the picked material asset is a complete match to the local material asset then we are done and
                'we don't go any further

                'if the material from the linked is different then we need to check more.
                Dim frmAsset As StructuralAsset = Nothing
                ' frmPSE and frmAsset come from the source document. In the CreateNew branch the
                ' asset's Name is changed and the asset is used to create the new set in the
                ' active document.
                Dim frmPSE As PropertySetElement = getMaterialStructuralPSE(frmmat)

                frmAsset = getMaterialStructuralAsset(frmmat)

                Dim assetDiffs As String = ""
                Dim assetMatch As assetMatch = assetMatch.NoMatch

                Dim localPSE As PropertySetElement = getMaterialStructuralPSE(tomat)

                ' When toMat is Nothing (a freshly created material), this shortcut is skipped and
                ' the candidate search below always runs.
                If Not frmPSE Is Nothing And Not getMaterialStructuralPSE(tomat) Is Nothing Then
                    ' Identical parameters with the local material's own set end the method,
                    ' leaving newMat's current structural asset untouched.
                    If compareParameterSets(frmPSE.Parameters, getMaterialStructuralPSE(tomat).Parameters, assetDiffs, True, True) Then
                        Return 'complete match, nothing to do here
                    End If
                End If


                Dim matchPSE As PropertySetElement = Nothing
                Dim parmatchdetails As String = ""
                Dim result As AssetVariesForm.assetresolution = AssetVariesForm.assetresolution.CreateNew
                ' newname is only used in the CreateNew branch, which rebuilds it before use.
                Dim newname As String = frmPSE.Name

                ' The candidates are every physical property set whose name contains the
                ' myStripNumber form of the linked name.
                Dim alllocal As List(Of PropertySetElement) = getPropertySetElements(myStripNumber(frmPSE.Name),, , True)
                ' Keeps only sets that carry a structural asset, so similarly named thermal-only
                ' sets are never offered.
                alllocal.RemoveAll(Function(x) x.GetStructuralAsset Is Nothing)

                Dim nearestPSE As PropertySetElement = Nothing
                ' 999 is only a starting ceiling. Because nearestPSE is Nothing when the first
                ' non-matching candidate is tested, that candidate is always taken whatever its
                ' count.
                Dim smallestDifference As Integer = 999

                ' The first candidate with identical parameters wins and stops the loop. Otherwise
                ' the candidate whose difference text has the smallest split upper bound is
                ' remembered. For example, counts of 5, 2, 3 keep the second candidate, and a
                ' later tie does not replace an earlier one because the test is strictly less
                ' than.
                For Each cpse In alllocal
                    If compareParameterSets(frmPSE.Parameters, cpse.Parameters, assetDiffs, True, True) Then
                        matchPSE = cpse
                        result = AssetVariesForm.assetresolution.UseMatched
                        assetMatch = assetMatch.ParameterMatch
                        Exit For
                    Else
                        If nearestPSE Is Nothing Or assetDiffs.Split(vbCrLf).GetUpperBound(0) < smallestDifference Then
                            nearestPSE = cpse
                            smallestDifference = assetDiffs.Split(vbCrLf).GetUpperBound(0)
                        End If
                    End If
                Next
                ' With no exact match, the nearest candidate is used and labelled NameMatch. With
                ' no candidates at all, matchPSE stays Nothing and result keeps its initial
                ' CreateNew.
                If matchPSE Is Nothing Then
                    matchPSE = nearestPSE
                    assetMatch = assetMatch.NameMatch
                End If

                If Not matchPSE Is Nothing Then
                    ' Rebuilds the difference text for the chosen candidate alone, because
                    ' assetDiffs holds whatever the last loop comparison left there.
                    compareParameterSets(frmPSE.Parameters, matchPSE.Parameters, parmatchdetails, True, True)
                    If assetMatch = assetMatch.NoMatch Then
                        result = AssetVariesForm.assetresolution.CreateNew
                    Else
                        Dim form As New AssetVariesForm
                        form.Text = "Physical Assets Vary"
                        Dim localmatname As String = "Nothing"
                        If Not localPSE Is Nothing Then localmatname = localPSE.Name


                        ' NameMatch lists the differing parameters. ParameterMatch shows the
                        ' source, local and proposed names and disables override, since that
                        ' candidate already equals the source.
                        Select Case assetMatch

                            Case assetMatch.NameMatch

                                form.TextBox1.Text = "Physical Asset of MATCHING name found: " & myWrap(matchPSE.Name) & myRepeat(vbCrLf) & parmatchdetails.Replace("{", ", ").Replace("}", vbCrLf)

                            Case assetMatch.ParameterMatch
                                form.TextBox1.Text = "Matching Physical Asset of DIFFERENT NAME found: " & myRepeat(vbCrLf) & _
                                       "Current Name of Asset in picked Material: " & myWrap(frmAsset.Name) & vbCrLf & _
                                       "Current Name of Asset in local Material:  " & myWrap(localmatname) & vbCrLf & _
                                       "Proposed Asset to use: " & myWrap(matchPSE.GetStructuralAsset.Name)
                                form.cmdOverride.Enabled = False

                        End Select

                        ' In silent mode the decision is OverrideExisting for either match kind.
                        ' Cancelling the form returns without touching newMat's structural asset.
                        If Not silent Then
                            If Windows.Forms.DialogResult.OK = form.ShowDialog Then
                                ' The chosen action is read from the shared
                                ' AssetVariesForm.assetResolutionResult, not from this form
                                ' instance.
                                result = AssetVariesForm.assetResolutionResult
                            Else
                                Return
                            End If
                        Else
                            result = AssetVariesForm.assetresolution.OverrideExisting
                        End If

                    End If

                End If

                ' Each branch sets both StructuralAssetId and the Structural aspect, so the
                ' material points at the chosen set either way.
                Select Case result

                    Case AssetVariesForm.assetresolution.UseMatched
                        newMat.StructuralAssetId = matchPSE.Id
                        newMat.SetMaterialAspectByPropertySet(MaterialAspect.Structural, matchPSE.Id)

                        retmessage &= Chr(9) & "Using existing MATCHED Physical Asset " & myWrap(matchPSE.GetStructuralAsset.Name) & vbCrLf

                    Case AssetVariesForm.assetresolution.OverrideExisting
                        ' Overriding writes the source parameters into the local candidate itself,
                        ' so any other material referencing that property set changes too.
                        copyPars(frmPSE, matchPSE, , , , , , , True)

                        newMat.StructuralAssetId = matchPSE.Id
                        newMat.SetMaterialAspectByPropertySet(MaterialAspect.Structural, matchPSE.Id)
                        retmessage &= Chr(9) & "OVERRODE existing Physical Asset " & myWrap(matchPSE.GetStructuralAsset.Name) & vbCrLf
                    Case AssetVariesForm.assetresolution.CreateNew
                        ' The name is built from the source asset name through myStripNumber and
                        ' myIncrement. It is then incremented again until no property set in the
                        ' active document has exactly that name, because wild is False in that
                        ' lookup.
                        newname = myIncrement(myStripNumber(frmAsset.Name), 1, True)
                        While getPropertySetElements(newname, , True).Count <> 0
                            newname = myIncrement(newname)
                        End While
                        ' The source asset is renamed before PropertySetElement.Create so the new
                        ' set is created under the unique name.
                        frmAsset.Name = newname
                        Dim newPSE As PropertySetElement = PropertySetElement.Create(MYactiveDoc.doc, frmAsset)
                        newPSE.GetStructuralAsset()
                        ' copyPars fills the new set with the source set's parameter values.
                        Dim newpdetails As String = copyPars(frmPSE, newPSE, , , , , , , True).Replace("{", ",").Replace("}", vbCrLf)

                        newMat.StructuralAssetId = newPSE.Id
                        newMat.SetMaterialAspectByPropertySet(MaterialAspect.Structural, newPSE.Id)

                        retmessage &= Chr(9) & "CREATED and ASSIGNED Physical Asset: " & myWrap(newname) & vbCrLf
                End Select

                ' Returning here skips the clearing step below, which only applies when the source
                ' has no structural asset.
                Return
            End If

            ' The source has no structural asset but newMat does, so it is cleared to match the
            ' source.
            If Not newMat.StructuralAssetId = ElementId.InvalidElementId Then
                newMat.StructuralAssetId = ElementId.InvalidElementId
                newMat.SetMaterialAspectByPropertySet(MaterialAspect.Structural, ElementId.InvalidElementId)
                retmessage &= Chr(9) & "Physical Asset set to NOTHING" & vbCrLf
            End If
        Catch ex As Exception
           ' Errors are shown with their stack trace and then swallowed, so copyMatToActivedoc
           ' carries on with the thermal step and transStop.
           MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Thermal counterpart of resolveStructuralAsset, with the same comparison, candidate search,
    ''' prompt and three resolutions. It uses thermal Ids, GetThermalAsset and the Thermal aspect,
    ''' and passes False instead of True as the last compareParameterSets argument.
    ''' </summary>
    Public Shared Sub resolveThermalAsset(ByRef frmmat As Material, ByRef tomat As Material, ByRef newMat As Material,  ByRef retmessage As String, Optional silent As Boolean = False)
        Try

            If frmmat.ThermalAssetId.Equals(ElementId.InvalidElementId) And newMat.ThermalAssetId.Equals(ElementId.InvalidElementId) Then Return

            If Not frmmat.ThermalAssetId.Equals(ElementId.InvalidElementId) Then

                Dim frmPSE As PropertySetElement = getMaterialThermalPSE(frmmat)
                Dim frmAsset As ThermalAsset = getMaterialThermalAsset(frmmat)
                Dim assetDiffs As String = ""
                Dim assetMatch As assetMatch = assetMatch.NoMatch
                Dim localPSE As PropertySetElement = getMaterialThermalPSE(tomat)
                If Not frmPSE Is Nothing And Not getMaterialThermalPSE(tomat) Is Nothing Then
                    ' An exact match with the local material's thermal set leaves newMat
                    ' unchanged.
                    If compareParameterSets(frmPSE.Parameters, getMaterialThermalPSE(tomat).Parameters, assetDiffs, True, False) Then
                        Return 'complete match, nothing to do here
                    End If
                End If

                Dim matchPSE As PropertySetElement = Nothing ' will be set to the PSE of the local that matches best.
                Dim parmatchdetails As String = ""
                Dim result As AssetVariesForm.assetresolution = AssetVariesForm.assetresolution.CreateNew
                Dim newname As String = frmPSE.Name

                Dim alllocal As List(Of PropertySetElement) = getPropertySetElements(myStripNumber(frmPSE.Name),, , True)
                ' Candidates without a thermal asset are dropped, so structural-only sets with a
                ' similar name are not offered.
                alllocal.RemoveAll(Function(x) x.GetThermalAsset Is Nothing)

                Dim nearestPSE As PropertySetElement = Nothing
                Dim smallestDifference As Integer = 999

                For Each cpse In alllocal
                    ' Uses the same first-exact-match, otherwise fewest-differences selection as
                    ' the structural resolver, with the same 999 starting ceiling.
                    If compareParameterSets(frmPSE.Parameters, cpse.Parameters, assetDiffs, True, False) Then
                        matchPSE = cpse
                        result = AssetVariesForm.assetresolution.UseMatched
                        assetMatch = assetMatch.ParameterMatch
                        Exit For
                    Else
                        If nearestPSE Is Nothing Or assetDiffs.Split(vbCrLf).GetUpperBound(0) < smallestDifference Then
                            nearestPSE = cpse
                            smallestDifference = assetDiffs.Split(vbCrLf).GetUpperBound(0)
                        End If
                    End If
                Next
                ' With no exact match, the nearest candidate is labelled NameMatch. With none at
                ' all, result stays CreateNew and no form is shown.
                If matchPSE Is Nothing Then
                    matchPSE = nearestPSE
                    assetMatch = assetMatch.NameMatch
                End If

                If Not matchPSE Is Nothing Then
                    compareParameterSets(frmPSE.Parameters, matchPSE.Parameters, parmatchdetails, True, False)
                    If assetMatch = assetMatch.NoMatch Then
                        result = AssetVariesForm.assetresolution.CreateNew
                    Else
                        Dim form As New AssetVariesForm
                        form.Text = "Thermal Assets Vary"
                        Dim localmatname As String = "Nothing"
                        If Not localPSE Is Nothing Then localmatname = localPSE.Name

                        Select Case assetMatch

                            Case assetMatch.NameMatch
                                form.TextBox1.Text = "Thermal Asset of MATCHING name found: " & myWrap(matchPSE.Name) & myRepeat(vbCrLf) & parmatchdetails.Replace("{", ", ").Replace("}", vbCrLf)
                            Case assetMatch.ParameterMatch
                                form.TextBox1.Text = "Matching Thermal Asset of DIFFERENT NAME found: " & myRepeat(vbCrLf) & _
                                       "Current Name of Asset in picked Material: " & myWrap(frmAsset.Name) & vbCrLf & _
                                       "Current Name of Asset in local Material:  " & myWrap(localmatname) & vbCrLf & _
                                       "Proposed Asset to use: " & myWrap(matchPSE.GetThermalAsset.Name)
                                form.cmdOverride.Enabled = False

                        End Select

                        ' Silent mode always overrides the chosen candidate. Cancel returns,
                        ' leaving newMat's thermal asset as it was.
                        If Not silent Then
                            If Windows.Forms.DialogResult.OK = form.ShowDialog Then
                                result = AssetVariesForm.assetResolutionResult
                            Else
                                Return
                            End If
                        Else
                            result = AssetVariesForm.assetresolution.OverrideExisting
                        End If

                    End If

                End If

                Select Case result

                    Case AssetVariesForm.assetresolution.UseMatched
                        newMat.ThermalAssetId = matchPSE.Id
                        newMat.SetMaterialAspectByPropertySet(MaterialAspect.Thermal, matchPSE.Id)
                        retmessage &= Chr(9) & "Using existing MATCHED Thermal Asset " & myWrap(matchPSE.GetThermalAsset.Name) & vbCrLf
                    ' Overriding changes the shared local thermal set for any material that
                    ' references it.
                    Case AssetVariesForm.assetresolution.OverrideExisting
                        copyPars(frmPSE, matchPSE, , , , , , , True)
                        newMat.ThermalAssetId = matchPSE.Id
                        newMat.SetMaterialAspectByPropertySet(MaterialAspect.Thermal, matchPSE.Id)
                        retmessage &= Chr(9) & "OVERRODE existing Thermal Asset " & myWrap(matchPSE.GetThermalAsset.Name) & vbCrLf

                    Case AssetVariesForm.assetresolution.CreateNew

                        ' Uses the same unique-naming loop as the structural CreateNew branch. The
                        ' renamed source asset seeds the new set, and copyPars then fills in its
                        ' parameters.
                        newname = myIncrement(myStripNumber(frmAsset.Name), 1, True)
                        While getPropertySetElements(newname, , True).Count <> 0
                            newname = myIncrement(newname)
                        End While

                        frmAsset.Name = newname
                        Dim newPSE As PropertySetElement = PropertySetElement.Create(MYactiveDoc.doc, frmAsset)
                        copyPars(frmPSE, newPSE, , , , , , , True)
                        newMat.ThermalAssetId = newPSE.Id
                        newMat.SetMaterialAspectByPropertySet(MaterialAspect.Thermal, newPSE.Id)
                        retmessage &= Chr(9) & "CREATED and ASSIGNED Thermal Asset: " & myWrap(newname) & vbCrLf
                End Select
                Return
            End If

            ' The source has no thermal asset, so any thermal asset on newMat is removed.
            If Not newMat.ThermalAssetId = ElementId.InvalidElementId Then
                newMat.ThermalAssetId = ElementId.InvalidElementId
                newMat.SetMaterialAspectByPropertySet(MaterialAspect.Thermal, ElementId.InvalidElementId)
                retmessage &= Chr(9) & "Thermal Asset set to NOTHING" & vbCrLf
            End If

        Catch ex As Exception
            ' The error is reported and swallowed, so the caller continues to Regenerate and
            ' transStop.
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Chooses the appearance asset for newMat, reporting each step through retmessage. It is
    ''' declared without a return type, so it returns Object, and every path returns Nothing; its
    ''' effects are the changes to newMat and the message text.
    ''' </summary>
    Public Shared Function resolveRenderAppearance(ByRef frmmat As Material, ByRef tomat as Material, ByRef newMat As Material, ByRef retmessage As String, Optional silent As Boolean = False)
        Try

            Dim appdoc As Document = MYactiveDoc.doc
            If Not frmmat.AppearanceAssetId.Equals(ElementId.InvalidElementId) Then
                ' The source appearance element and its rendering asset are read from the source
                ' document. A whitespace-only result from myAppearanceAssetCompare is treated as
                ' meaning no differences.
                Dim piAppAss As AppearanceAssetElement = CType(frmmat.Document.GetElement(frmmat.AppearanceAssetId), AppearanceAssetElement)
                Dim piAsset As Visual.Asset = piAppAss.GetRenderingAsset
                Dim locAppAss As AppearanceAssetElement = Nothing
                ' toMat is Nothing for a freshly created material, so the early match check only
                ' applies when an existing local material is being updated.
                If Not tomat Is Nothing Then
                    locAppAss = CType(tomat.Document.GetElement(tomat.AppearanceAssetId), AppearanceAssetElement)
                    If Not locAppAss Is Nothing Then
                        Dim locAsset As Visual.Asset = locAppAss.GetRenderingAsset
                        If String.IsNullOrWhiteSpace(myAppearanceAssetCompare(piAppAss.GetRenderingAsset, locAppAss.GetRenderingAsset)) Then
                            'complete match, nothing to do here
                            Return Nothing
                        End If
                    End If
                End If
                Dim appDetails As String = ""
                Dim assetres As AssetVariesForm.assetresolution = AssetVariesForm.assetresolution.UseMatched
                ' The lookup uses the source appearance element's exact name in the active
                ' document, regardless of which appearance the local material currently uses.
                Dim existingAapEle As AppearanceAssetElement = AppearanceAssetElement.GetAppearanceAssetElementByName(appdoc, piAppAss.Name)
                If Not existingAapEle Is Nothing Then
                    Dim existingAsset As Visual.Asset = existingAapEle.GetRenderingAsset
                    appDetails = myAppearanceAssetCompare(piAsset, existingAsset)
                    Dim form As New AssetVariesForm
                    form.Text = "Appearance Assets Vary"
                    ' If the contents are identical, the form offers reuse and disables Duplicate.
                    ' If they differ, it lists the differences and disables UseMatched.
                    If String.IsNullOrWhiteSpace(appDetails) Then

                        If piAppAss.Name.Equals(existingAapEle.Name) Then
                            form.TextBox1.Text = "Matching Rendering Asset found: " & existingAapEle.Name
                        Else
                            form.TextBox1.Text = "Matching Rendering Asset of DIFFERENT NAME found: " & myRepeat(vbCrLf) & "Current Name of Asset in Use: " & piAppAss.Name & vbCrLf & "Proposed Asset to use: " & existingAapEle.Name
                        End If
                        form.cmdDuplicate.Enabled = False
                    Else
                        form.TextBox1.Text = "Rendering Asset of MATCHING name found: " & wrap(existingAapEle.Name) & myRepeat(vbCrLf)
                        form.TextBox1.Text &= appDetails.Replace("{", ", ").Replace("}", vbCrLf)
                        form.cmdUseMatched.Enabled = False
                    End If

                    If Not silent Then
                        If Windows.Forms.DialogResult.OK = form.ShowDialog Then
                            assetres = AssetVariesForm.assetResolutionResult
                        Else
                            Return Nothing
                        End If
                    Else
                        ' Silent mode overrides the same-named element even when its contents
                        ' already match.
                        assetres = AssetVariesForm.assetresolution.OverrideExisting
                    End If
                Else
                    ' No element of that name exists in the active document, so a new one will be
                    ' created.
                    assetres = AssetVariesForm.assetresolution.CreateNew
                End If

                Select Case assetres
                    Case AssetVariesForm.assetresolution.CreateNew
                        ' Names are tried starting from myStripNumber of the source name. A taken
                        ' name whose content matches is reused at once and the function exits;
                        ' otherwise myIncrement moves to the next name. For example, if the first
                        ' name is taken with different values and the next one is free, the asset
                        ' is created under that next name.
                        Dim newname As String = myStripNumber(piAppAss.Name)
                        While Not AppearanceAssetElement.GetAppearanceAssetElementByName(appdoc, newname) Is Nothing
                            existingAapEle = AppearanceAssetElement.GetAppearanceAssetElementByName(appdoc, newname)
                            Dim existingAsset As Visual.Asset = existingAapEle.GetRenderingAsset
                            appDetails = myAppearanceAssetCompare(piAsset, existingAsset)
                            If String.IsNullOrWhiteSpace(appDetails) Then
                                newMat.AppearanceAssetId = existingAapEle.Id
                                retmessage &= "MATCHED appearance Asset values to: " & existingAapEle.Name & vbCrLf
                                ' Exit Function returns Nothing like every other path.
                                Exit Function
                            End If
                            newname = myIncrement(newname)
                        End While


                        ' The new element is created in the active document from the source
                        ' rendering asset under the first free name.
                        Dim newAppAssetEle As AppearanceAssetElement = AppearanceAssetElement.Create(appdoc, newname, piAppAss.GetRenderingAsset)
                        retmessage &= Chr(9) & "CREATED Appearance Asset: " & newname & vbCrLf
                        newMat.AppearanceAssetId = newAppAssetEle.Id
                    Case AssetVariesForm.assetresolution.OverrideExisting

                        ' Override copies the element parameters and then replaces the rendering
                        ' asset itself, so every material using this element takes on the source's
                        ' appearance.
                        retmessage &= copyPars(piAppAss, existingAapEle, , , , , , , True)

                        existingAapEle.SetRenderingAsset(piAsset)
                        newMat.AppearanceAssetId = existingAapEle.Id
                        retmessage &= Chr(9) & "OVERRODE local Appearance Asset: " & existingAapEle.Name & vbCrLf

                    Case AssetVariesForm.assetresolution.UseMatched
                        newMat.AppearanceAssetId = existingAapEle.Id
                        retmessage &= Chr(9) & "Using existing MATCHED Rendering Asset: " & existingAapEle.Name & vbCrLf
                    ' NoChange leaves newMat's appearance untouched and only reports the local
                    ' element's name, or "Nothing" when there was none.
                    Case AssetVariesForm.assetresolution.NoChange
                        retmessage &= Chr(9) & "Rendering Asset UNCHANGED. Using: " & If(locAppAss Is Nothing, "Nothing", locAppAss.Name) & vbCrLf
                End Select

                Return Nothing
            Else
                ' The source has no appearance. The appearance is only cleared when toMat had one,
                ' so for a newly created material nothing changes.
                If Not tomat Is Nothing AndAlso Not tomat.AppearanceAssetId.Equals(ElementId.InvalidElementId) Then
                    retmessage &= Chr(9) & "Appearance Asset set to NOTHING" & vbCrLf
                    newMat.AppearanceAssetId = ElementId.InvalidElementId
                End If
                Return Nothing
            End If
        Catch ex As Exception
            ' The error is shown and swallowed, and the function then returns Nothing.
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' Collects property set elements from localDoc, which defaults to the active document. A
    ''' Nothing vname returns all of them. With wild False, only exact name equality counts. With
    ''' wild True, any name containing myStripNumber of vname is included.
    ''' </summary>
    Public Shared Function getPropertySetElements(Optional ByVal vname As String = Nothing, Optional ByVal localDoc As Autodesk.Revit.DB.Document = Nothing, Optional ByVal isThermal As Boolean = False, Optional ByVal wild As Boolean = False) As List(Of PropertySetElement)

        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        Dim eClassFilter As New ElementClassFilter(GetType(PropertySetElement))
        Dim collector As New FilteredElementCollector(localDoc)
        collector.WherePasses(eClassFilter)
        Dim eltIterator As FilteredElementIterator = collector.GetElementIterator()
        eltIterator.Reset()

        eltIterator.Reset()
        Dim p As PropertySetElement

        Dim rval As New List(Of PropertySetElement)
        While eltIterator.MoveNext

            p = TryCast(eltIterator.Current, PropertySetElement)
            ' TryCast skips any element that is not a PropertySetElement instead of throwing.
            If p Is Nothing Then Continue While

            If vname Is Nothing Then
                rval.Add(p)
                Continue While
            End If
            If wild = False Then
                If p.Name.Equals(vname) Then rval.Add(p)
                Continue While
            End If

            ' In wild mode the resolvers already pass a name that went through myStripNumber, and
            ' it passes through myStripNumber once more here before the Contains test.
            If p.Name.Contains(myStripNumber(vname)) Then rval.Add(p)

        End While
        Return rval
    End Function
End Class
