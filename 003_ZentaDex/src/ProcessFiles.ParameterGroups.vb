' Maintains parameters in a family document for the ProcessFiles command: moving a family
' parameter to another parameter group, reporting formulas that reference shared parameters,
' looking for a named shared parameter in loaded families, and adding family or shared parameters.
' The methods share class state: fdoc_shared as the family being edited, m_manager as its
' FamilyManager (filled lazily when Nothing), and errlogString, to which progress and errors are
' appended after errFiller. Group changes swap a parameter to a temporary definition and back with
' FamilyManager.ReplaceParameter, which takes the target group. Work that needs its own
' transaction or another document stops the shared transaction with Utils.transStop and restarts
' it with Utils.transStart.
#Region "Imports"

Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection

Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging

Imports System.Runtime.InteropServices.Marshal
Imports System.Windows

Imports ZentaDex.xlUtility.ExcelRoutines

Imports Autodesk.Revit.Exceptions

#End Region 'Imports

Partial Public Class ProcessFiles
    Implements Autodesk.Revit.UI.IExternalCommand

    ''' <summary>
    ''' Returns True once the parameter has been re-attached in the target group, and False when it
    ''' is not found, is built-in, the group is not user assignable, a temporary definition cannot
    ''' be made, its shared definition is missing, or an exception occurs. A blank BuiltInGroup
    ''' turns on quiet mode: the expected failures are not logged and the parameter keeps its
    ''' current group, so only its definition is re-attached. failedResolve is set True when a
    ''' shared parameter does not take the name from the shared parameter file.
    ''' </summary>
    Private Function changeParameterGroup(parName As String, BuiltInGroup As String, Optional ByRef failedResolve As Boolean = False) As Boolean
        Dim bQuiet As Boolean = False
        Dim tTmp1 As Transaction = Nothing
        If String.IsNullOrWhiteSpace(BuiltInGroup) Then bQuiet = True
        Try
            If m_manager Is Nothing Then m_manager = fdoc_shared.FamilyManager
            Dim par_orig As FamilyParameter = Utils.getFamilyParameter(parName, fdoc_shared.FamilyManager.Parameters, False)
            If par_orig Is Nothing Then Return False
            ' Only parameters whose internal definition maps to no BuiltInParameter (INVALID) can
            ' be replaced, so any others are rejected before anything is changed.
            If TypeOf par_orig.Definition Is InternalDefinition Then
                If CType(par_orig.Definition, InternalDefinition).BuiltInParameter <> BuiltInParameter.INVALID Then
                    If Not bQuiet Then errlogString += errFiller & "Unable to change BuiltIn parameter group for: " + parName & " to " & BuiltInGroup & vbCrLf
                    Return False
                End If
            End If
            If String.IsNullOrEmpty(BuiltInGroup) Then
                BuiltInGroup = par_orig.Definition.ParameterGroup.ToString
            End If

            Dim paraOrig_type As ForgeTypeId = par_orig.Definition.GetDataType
            Dim paraOrig_group As BuiltInParameterGroup
            If Not String.IsNullOrWhiteSpace(BuiltInGroup) Then
                paraOrig_group = getBuiltInParameterGroup(BuiltInGroup)
            Else
                bQuiet = True
                paraOrig_group = par_orig.Definition.ParameterGroup
            End If
            ' Checked before any edit, so a refused group leaves the family unchanged.
            If Not m_manager.IsUserAssignableParameterGroup(paraOrig_group) Then
                If Not bQuiet Then errlogString += errFiller & "Parameter group is not user assignable for: " + parName & " to " & BuiltInGroup & vbCrLf
                Return False
            End If
            ' There is one temporary name per data type, for example Tmp_Length for a parameter
            ' whose spec label is Length; colons are replaced so the label can be used in a
            ' parameter name.
            Dim TempParName As String = "Tmp_" + LabelUtils.GetLabelForSpec(paraOrig_type).Replace(":", "-")

            If Not bQuiet Then errlogString += errFiller & "Changing parameter group for: " + parName & " to " & BuiltInGroup & vbCrLf

            ' A non-shared parameter is replaced by a temporary shared definition of the same data
            ' type in the target group, then replaced back by a non-shared parameter with its
            ' original name. The net result is the same family parameter in the new group, and the
            ' method returns True without reaching the shared branch.
            If Not par_orig.IsShared Then 'revert to shared

                Utils.setSharedParameterFileToZentaDex(False, True, False)
                Utils.setSharedParameterFileToZentaDex(False, False, False)
                'define a unit neutral parameter
                Utils.ParameterChkAddSharedParamToFileForge(
                    "dummy",
                    "TMP",
                    True,
                    True,
                    Nothing,
                    False,
                    False,
                    False,
                    "")
                ' If the temporary definition cannot be written, the shared parameter file setting
                ' is restored on this path too before returning False.
                If Not Utils.ParameterChkAddSharedParamToFileForge(
                    TempParName,
                    "TMP",
                    False,
                    True,
                    par_orig.Definition.GetDataType,
                    True,
                    False,
                    False,
                    "") Then
                    errlogString += errFiller & "Error: Unable to create temporary parameter " + TempParName & vbCrLf
                    Utils.setSharedParameterFileToZentaDex(True, False, False)
                    Return False
                End If
                Dim tmpDefinition As Definition = Utils.ParameterGetSharedDefinition(TempParName, "")
                ' The first replace keeps the instance or type setting and applies the new group;
                ' the second restores the original name as a non-shared parameter.
                Dim fp_tmp As FamilyParameter = m_manager.ReplaceParameter(par_orig, CType(tmpDefinition, ExternalDefinition), paraOrig_group, par_orig.IsInstance)
                Dim fp As FamilyParameter = m_manager.ReplaceParameter(fp_tmp, parName, paraOrig_group, fp_tmp.IsInstance)
                Utils.setSharedParameterFileToZentaDex(True, False, False)
                Return True


            End If 'set to shared-now deal with shared parameters
            ' The shared definition is looked up by name first and then by the parameter's GUID in
            ' m_sharedFilePath. A GUID match may carry a different name, so the re-attach below
            ' also renames the parameter to the name in the file.
            Dim ex_def As ExternalDefinition = Utils.ParameterGetSharedDefinition(parName, "")
            If ex_def Is Nothing Then
                Debug.Print(par_orig.Definition.Name)
                ex_def = Utils.ParameterGetSharedDefinitionbyGuid(par_orig.GUID, m_sharedFilePath)
                If Not ex_def Is Nothing Then errlogString += errFiller & "Attempting Name Change: Shared parameter named " + parName & " to " & ex_def.Name & vbCrLf
            End If
            If ex_def Is Nothing Then
                If Not bQuiet Then errlogString += errFiller & "Error: Shared parameter " + parName & " does not exist in Shared Parameter file." & vbCrLf
                Return False
            Else
                ' The shared transaction is stopped so that a dedicated transaction can run on
                ' fdoc_shared and commit between steps.
                Utils.transStop(True, False, False)
                tTmp1 = New Transaction(fdoc_shared, "Trans")
                tTmp1.Start()
                ' A temporary parameter left from an earlier run is removed so the replace to
                ' TempParName does not clash by name.
                Dim fptemp As FamilyParameter = m_manager.Parameter(TempParName)
                If Not fptemp Is Nothing Then m_manager.RemoveParameter(fptemp)

                ' Replacing the shared parameter with a non-shared one named TempParName detaches
                ' the shared definition while keeping the parameter, its instance or type setting,
                ' and the target group.
                Dim fp_tmp As FamilyParameter = m_manager.ReplaceParameter(par_orig, TempParName, paraOrig_group, par_orig.IsInstance)
                Dim d = fdoc_shared.PathName & ":" & fdoc_shared.IsModifiable
                Dim param_shared_familyFile As List(Of SharedParameterElement) = Utils.getallSharedparameterelements(parName, Nothing)
                Dim tTmp As New SubTransaction(fdoc_shared)

                If Not param_shared_familyFile Is Nothing Then
                    For Each ase In param_shared_familyFile
                        tTmp1.Commit()
                        tTmp1.Start()
                        fdoc_shared.Delete(ase.Id)
                        tTmp1.Commit()
                        tTmp1.Start()
                    Next
                End If
                ' Re-attaches the definition from the shared parameter file in the target group,
                ' which also applies that definition's name.
                par_orig = m_manager.ReplaceParameter(fp_tmp, ex_def, paraOrig_group, fp_tmp.IsInstance)
                tTmp1.Commit()

                ' The shared transaction is restarted after the dedicated one commits, so callers
                ' find it open again.
                Utils.transStart("ZentaDex", False)
                ' A name that differs from the file's name means the rename did not take; the
                ' method still returns True, and the failure shows only in failedResolve and the
                ' log.
                If par_orig.Definition.Name <> ex_def.Name Then
                    errlogString += errFiller & "FAILED: Name Change: Shared parameter named " + parName & " failed rename to " & ex_def.Name & vbCrLf
                    failedResolve = True
                Else
                    errlogString += errFiller & "SUCCESS: Name Change: Shared parameter named " + parName & " to " & ex_def.Name & vbCrLf
                End If

            End If

        Catch ex As Exception
            ' Exceptions are logged and the function returns False; a dedicated transaction still
            ' open is rolled back and the shared one is restarted.
            If tTmp1 IsNot Nothing AndAlso tTmp1.GetStatus() = TransactionStatus.Started Then
                ' Undoes the partial edits in the dedicated transaction before the shared
                ' transaction is restarted.
                tTmp1.RollBack()
                Utils.transStart("ZentaDex", False)
            End If
            If Not bQuiet Then errlogString += errFiller & "Error: " & ex.Message & vbCrLf
            If Command.debugAr Then
                MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            End If
            Return False

        End Try
        ' Reached after the shared branch completes, whether or not the rename check passed.
        Return True
    End Function

    ''' <summary>
    ''' Maps each formula-driven parameter's name to the first shared family parameter found among
    ''' the tokens of its formula, and returns True when any exist. A non-family document returns
    ''' False and leaves clashPars as it was; otherwise clashPars is replaced by the new list.
    ''' </summary>
    Public Shared Function usesFormulaswithParameters(localDoc As Document, Optional ByRef clashPars As SortedList(Of String, FamilyParameter) = Nothing) As Boolean
        If Not localDoc.IsFamilyDocument Then Return False

        If clashPars Is Nothing Then clashPars = New SortedList(Of String, FamilyParameter)
        Dim output As New SortedList(Of String, FamilyParameter)

        Dim manager As FamilyManager = localDoc.FamilyManager
        For Each param As FamilyParameter In manager.Parameters

            If param.IsDeterminedByFormula Then
                Dim formulaText As String = param.Definition.Name & " = " & param.Formula

                ' Brackets become spaces and the text is split on spaces: "(Width + Depth)" gives
                ' the tokens "", "Width", "+", "Depth", "". A name next to an operator with no
                ' space, as in "Width+1", or a name that contains spaces is not matched.
                Dim tmp() As String = param.Formula.Replace("(", " ").Replace(")", " ").Replace("  ", " ").Split(" "c)

                For i = 0 To tmp.GetUpperBound(0) Step 1
                    Dim par_tmp As FamilyParameter = Utils.getFamilyParameter(tmp(i), manager.Parameters, False)
                    If par_tmp Is Nothing Then
                        'not a family parameter
                    ElseIf par_tmp.IsShared Then
                        ' Only the first shared parameter found in a formula is kept for that
                        ' parameter.
                        If output.ContainsKey(param.Definition.Name) Then
                            'already recorded for this parameter
                        Else
                            output.Add(param.Definition.Name, par_tmp)
                        End If
                    End If

                Next

            End If
        Next
        clashPars = output
        Return (clashPars.Count > 0)
    End Function

    ''' <summary>
    ''' Returns True at the first match of the name in an editable loaded family that has at least
    ''' one type. Tag families are opened with EditFamily and searched for SharedParameterElements
    ''' with that name; other families match when the first type, or a placed instance of any type,
    ''' has a parameter with that name.
    ''' </summary>
    Public Shared Function hasNestedSharedParameter(localDoc As Document, name As String, Optional ignore2D As Boolean = False) As Boolean

        Dim fec As New FilteredElementCollector(localDoc)

        Dim filter2 As ElementFilter
            filter2 = New ElementClassFilter(GetType(Family))
        Dim flist As New List(Of Element)
            flist = fec.WherePasses(filter2).ToElements

        For Each fam As Family In flist
            If fam.IsEditable Then
                'Only invisible for Certain types of family.
                Dim fsl As List(Of FamilySymbol)
                ' With ignore2D set, view-based families are skipped.
                If Not (ignore2D And fam.FamilyPlacementType.Equals(FamilyPlacementType.ViewBased)) Then
                    fsl = Utils.getFamilySymbols(fam)
                    If fsl.Count = 0 Then Continue For 'skip those with no types
                    If fam.FamilyCategory.IsTagCategory Then

                        ' EditFamily cannot be called while a transaction is open in localDoc, so
                        ' the shared transaction is stopped first and restarted after the family
                        ' document is closed.
                        Utils.transStop(True, False, False)

                        'Need to open in an editable version
                        Dim tmpdoc As Document = localDoc.EditFamily(fam)
                        If Not tmpdoc Is Nothing Then
                            Dim fpL As List(Of SharedParameterElement) = Utils.getallSharedparameterelements(name, tmpdoc)
                            If Not fpL Is Nothing AndAlso fpL.Count > 0 Then
                                ' On a match the family document is closed and the shared
                                ' transaction restarted before returning.
                                tmpdoc.Close()
                                Utils.transStart("HotF", False)
                                Return True
                            End If
                        End If
                        tmpdoc.Close(False)
                        Utils.transStart(CStr(True), False)


                    Else
                        'Now check family instance
                        For Each para_obj As Parameter In fsl(0).Parameters
                            ' The match is on definition name only, so any parameter with that
                            ' name counts, shared or not.
                            If para_obj.Definition.Name = name Then
                                Return True
                            End If
                        Next
                        For Each fs As FamilySymbol In fsl
                            ' Types without a placed instance in localDoc are skipped.
                            Dim HostedChild As FamilyInstance = Utils.getFamilyInstanceOfFamilyType(fs, localDoc)
                            If HostedChild Is Nothing Then
                                Continue For
                            Else

                                For Each para_obj As Parameter In HostedChild.Parameters
                                    If para_obj.Definition.Name = name Then
                                        Return True
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Adds a non-shared family parameter of the data type named by parType. "Automatic" chooses
    ''' the group from the data type through getAutoBuiltInParameterGroup; any other value is
    ''' resolved by name. When value is not blank, it is written to every family type through
    ''' getSetParValForAllTypes.
    ''' </summary>
    Private Function AddFamilyParameterForge(parName As String,
                                      BuiltInGroup As String,
                                      parType As String,
                                      asInstance As Boolean,
                                      value As String) As Boolean

        Try
            errlogString += errFiller & "Adding parameter: " + parName & " to " & fdoc_shared.PathName & vbCrLf

            If m_manager Is Nothing Then m_manager = fdoc_shared.FamilyManager
            Dim familyParType As ForgeTypeId = Utils.getParTypeForge(parType)

            Dim paramGroup As BuiltInParameterGroup
            If BuiltInGroup = "Automatic" Then
                paramGroup = getAutoBuiltInParameterGroup(familyParType, "")
            Else
                paramGroup = getBuiltInParameterGroup(BuiltInGroup)
            End If
            ' AddParameter is given the group as a ForgeTypeId, so the enum value is converted
            ' first.
            Dim paramGroupId As ForgeTypeId = ParameterUtils.GetParameterGroupTypeId(paramGroup)
            m_manager.AddParameter(parName, paramGroupId, familyParType, asInstance)

            If Not String.IsNullOrWhiteSpace(value) Then
                getSetParValForAllTypes(fdoc_shared, m_manager.Parameters, parName, value, "")
            End If
        Catch ex As Exception
            errlogString += errFiller & "Error: " + ex.Message & ex.StackTrace & vbCrLf
            ' If AddParameter fails, for instance because the name is already in use, the value is
            ' still written to any parameter with that name, but the result is still False.
            If Not String.IsNullOrWhiteSpace(value) Then
                getSetParValForAllTypes(fdoc_shared, m_manager.Parameters, parName, value, "")
            End If
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Adds each definition in m_sharedFile that matches parName (compared without case), or every
    ''' definition when parName is "All", and skips any already in the family. With an explicit
    ''' group name that group is used; otherwise a group is inferred from the data type and then
    ''' from substrings of the definition name.
    ''' </summary>
    Private Function AddSharedParameter(Optional ByVal parName As String = "All",
                                       Optional ByVal BuiltInGroup As String = Nothing,
                                       Optional ByVal asInstance As Boolean = True,
                                       Optional localDoc As Document = Nothing) As Boolean

        ' Falls back from fdoc_shared to the active document.
        If localDoc Is Nothing Then localDoc = fdoc_shared
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        ' The additions run inside the shared transaction, which the Finally block stops on every
        ' exit, including early returns.
        Utils.transStart("addSharedParameters", False)
        Try
        m_familyFilePath = localDoc.PathName
        For Each dg As DefinitionGroup In m_sharedFile.Groups
            For Each definition As Definition In dg.Definitions
                Dim d = CType(definition, Autodesk.Revit.DB.ExternalDefinition)

                If parName = "All" OrElse parName.ToLower = d.Name.ToLower Then
                    If m_manager Is Nothing Then m_manager = localDoc.FamilyManager

                    If Not m_manager.Parameter(d.Name) Is Nothing Then Continue For
                    Dim paramGroup As BuiltInParameterGroup = BuiltInParameterGroup.INVALID
                    Try
                        If BuiltInGroup IsNot Nothing AndAlso BuiltInGroup.Length > 0 AndAlso BuiltInGroup <> "Automatic" Then
                            paramGroup = getBuiltInParameterGroup(BuiltInGroup.ToUpper)
                            ' An unknown group name only raises a message box; the resolved value
                            ' is still used when the parameter is added.
                            If paramGroup.ToString.ToUpper <> BuiltInGroup.ToUpper And LabelUtils.GetLabelFor(paramGroup).ToUpper <> BuiltInGroup.ToUpper Then
                                MsgBox("No such parameter group " & BuiltInGroup.ToUpper)
                            End If
                        Else
                            If definition.GetDataType = SpecTypeId.Length Then paramGroup = BuiltInParameterGroup.PG_GEOMETRY
                            If definition.GetDataType = SpecTypeId.String.Text Then paramGroup = CType(-5000123, BuiltInParameterGroup)
                            If definition.GetDataType = SpecTypeId.Reference.Material Then paramGroup = BuiltInParameterGroup.PG_MATERIALS
                            If definition.GetDataType = SpecTypeId.Int.Integer Then paramGroup = CType(-5000173, BuiltInParameterGroup)
                            If definition.GetDataType = SpecTypeId.Wattage Then paramGroup = CType(-5000124, BuiltInParameterGroup)
                            If d.name.Contains("Finish") Then paramGroup = BuiltInParameterGroup.PG_MATERIALS
                            If d.name.Contains("OperationalSpace") Then paramGroup = CType(-5000119, BuiltInParameterGroup)
                            If d.name.Contains("SafetyZone") Then paramGroup = CType(-5000119, BuiltInParameterGroup)
                            If d.name.Contains("WallOrSafety") Then paramGroup = CType(-5000119, BuiltInParameterGroup)


                            If d.name.Contains("SalvageOrReuse") Then paramGroup = CType(-5000157, BuiltInParameterGroup)
                            If d.name.Contains("Voltage") Then paramGroup = CType(-5000124, BuiltInParameterGroup)
                            If d.name.Contains("NumberOfLamps") Then paramGroup = CType(-5000124, BuiltInParameterGroup)

                            If d.name.Contains("AccousticRating") Then paramGroup = CType(-5000161, BuiltInParameterGroup)
                            If d.name.Contains("FireRating") Then paramGroup = CType(-5000148, BuiltInParameterGroup)
                            If d.name.Contains("InstallationGroup") Then paramGroup = CType(-5000173, BuiltInParameterGroup)

                            If d.name.Contains("Type") Then paramGroup = BuiltInParameterGroup.PG_IDENTITY_DATA
                            If d.name.Contains("BowlCapacity") Then paramGroup = CType(-5000111, BuiltInParameterGroup)

                            If d.name.Contains("Tapholes") Then paramGroup = CType(-5000111, BuiltInParameterGroup)
                            If d.name.Contains("Trap") Then paramGroup = CType(-5000111, BuiltInParameterGroup)

                            If d.name.Contains("Flush") Then paramGroup = BuiltInParameterGroup.PG_IDENTITY_DATA
                            If d.name.Contains("WasteOutlet") Then paramGroup = BuiltInParameterGroup.PG_GEOMETRY
                            If d.name.Contains("WELSRating") Then paramGroup = BuiltInParameterGroup.PG_IDENTITY_DATA
                            If d.name.Contains("GlazingType") Then paramGroup = BuiltInParameterGroup.PG_MATERIALS

                        End If
                        m_manager.AddParameter(d, paramGroup, asInstance)
                        errlogString += errFiller & "added Shared Parameter: " + d.Name & ", type: " & d.GetDataType.myGetForgeName(True) & ", to group: " & LabelUtils.GetLabelFor(paramGroup) & vbCrLf
                        ' With "All" the search continues so every missing definition is added.
                        If parName <> "All" Then Return True

                    Catch ex2 As Exception
                        ' When adding with the chosen group fails, one retry uses INVALID. If that
                        ' also fails, the first error is logged and False is returned, which ends
                        ' the whole loop.
                        Try
                            m_manager.AddParameter(d, BuiltInParameterGroup.INVALID, asInstance)
                            If parName <> "All" Then Return True
                        Catch ex3 As Exception
                            errlogString += ex2.Message & ex2.StackTrace & vbCrLf
                            Return False
                        End Try
                    End Try

                End If
            Next
        Next
        Finally
        Utils.transStop(False, False, False)
        End Try

        ' Also returned when no definition matched or every match was already present.
        Return True
    End Function
End Class
