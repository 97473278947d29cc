' Revit document lookups shared by the add-in: fill patterns and filled region types by name or
' id, the first element type of a category, the first printable view, shared or direction-specific
' parameters, the IFC export setting names, the keynote file path, and level matching between a
' linked model and the host model. Most lookups run a FilteredElementCollector over one class,
' then scan the results in collector order, so "first" means first as the collector returns it.
' Several methods fall back to MYactiveDoc.doc when no document is passed. The formatting region
' runs parsFormatForm in a loop and turns its rows into preview text or element values.
Imports System.Windows.Forms
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.DB.Lighting
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports Autodesk.Revit.Exceptions
Imports BIM.IFC.Export.UI

Partial Public Class Utils

#Region "Filled Regions"

    ''' <summary>
    ''' Returns the fill pattern whose name matches vName and whose target passes a test: the
    ''' pattern passes when target is the value 2, when the pattern's own target equals target, or
    ''' when the pattern's target is 2. Without exactMatch, every pattern whose name contains vName
    ''' (case-insensitive) is gathered. An exact name among them wins; a single candidate is
    ''' returned as is; otherwise the first candidate is returned. Example: vName "Solid" with
    ''' "Solid Fill" and "Solid White" gathered, and neither equal to "Solid", gives the first of
    ''' the two.
    ''' </summary>
    Public Shared Function getFillPatternElementByName(ByVal vName As String, ByVal doc As Document,
                                                        Optional ByVal exactMatch As Boolean = False,
                                                        Optional ByVal target As FillPatternTarget = CType(2, FillPatternTarget),
                                                        Optional ByVal returnFirst As Boolean = False,
                                                        Optional ByRef returnedFirstItem As Boolean = False) As FillPatternElement
        ' Blank names stop here, before any collector is built, and returnedFirstItem is left
        ' untouched.
        If String.IsNullOrWhiteSpace(vName) Then Return Nothing

        Dim filter As New ElementClassFilter(GetType(FillPatternElement))

        Dim collector As New FilteredElementCollector(doc)
        collector.WherePasses(filter)

        Dim ID_list As ICollection(Of Autodesk.Revit.DB.Element) = collector.ToElements()
        Dim fp_List As New List(Of FillPatternElement)

        Dim fpFoundFirstMatch As FillPatternElement = Nothing

        For Each fp As FillPatternElement In ID_list
            ' In exactMatch mode fp_List is never filled, so a miss reaches the count checks below
            ' with zero candidates.
            If Not exactMatch Then
                If InStr(fp.Name.ToLower, vName.ToLower) > 0 Then
                    If target = CType(2, FillPatternTarget) Or fp.GetFillPattern.Target = target Or fp.GetFillPattern.Target = CType(2, FillPatternTarget) Then
                        fp_List.Add(fp)
                    End If
                End If
            Else
                'strict matching so that for example it can distinguish between solid white and solid white dense by Name
                If fp.Name.Equals(vName) Then
                    If target = CType(2, FillPatternTarget) Or fp.GetFillPattern.Target = target Or fp.GetFillPattern.Target = CType(2, FillPatternTarget) Then
                        Return fp
                    End If
                End If
            End If      ' else exactly matched

            ' Independent of the name match, this tracks a fallback: the first pattern that passes
            ' the target test whose name contains "solid" exactly when vName does
            ' (case-insensitive). Only returnFirst makes use of it.
            If vName.ToLower.Contains("solid") Then
                If fpFoundFirstMatch Is Nothing AndAlso fp.Name.ToLower.Contains("solid") Then

                    If target = CType(2, FillPatternTarget) Or fp.GetFillPattern.Target = target Or fp.GetFillPattern.Target = CType(2, FillPatternTarget) Then
                        fpFoundFirstMatch = fp
                    End If
                End If
            Else

                If fpFoundFirstMatch Is Nothing AndAlso Not fp.Name.ToLower.Contains("solid") Then

                    If target = CType(2, FillPatternTarget) Or fp.GetFillPattern.Target = target Or fp.GetFillPattern.Target = CType(2, FillPatternTarget) Then
                        fpFoundFirstMatch = fp
                    End If
                End If
            End If
        Next
        ' With no candidates and returnFirst set, control falls to the Else branch, where the loop
        ' does nothing and the solid/non-solid fallback is returned, which can itself be Nothing.
        If fp_List.Count = 0 AndAlso Not returnFirst Then
            Return Nothing
        ElseIf fp_List.Count = 1 Then
            Return fp_List(0)
        Else
            For i = 0 To fp_List.Count - 1
                If fp_List(i).Name.Equals(vName) Then
                    Return fp_List(i)
                End If
            Next

            ' returnedFirstItem is set only on this path, so the caller can tell the fallback from
            ' a real name match.
            If returnFirst Then
                returnedFirstItem = True
                Return fpFoundFirstMatch
            Else
                Return fp_List(0)
            End If
        End If

    End Function

    ''' <summary>
    ''' Linear scan of every fill pattern; returns Nothing when no pattern has this id.
    ''' </summary>
    Public Shared Function getFillPatternNameByID(ByVal eid As ElementId, ByVal doc As Document) As String

        Dim filter As New ElementClassFilter(GetType(FillPatternElement))

        Dim collector As New FilteredElementCollector(doc)
        collector.WherePasses(filter)

        Dim ID_list As ICollection(Of Autodesk.Revit.DB.Element) = collector.ToElements()

        For Each fp As FillPatternElement In ID_list
            If fp.Id = eid Then Return fp.Name
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' With modelOnly, only patterns whose target is FillPatternTarget.Model are kept; otherwise
    ''' every fill pattern in the document is returned in collector order.
    ''' </summary>
    Public Shared Function getFillPatterns(Optional ByVal doc As Document = Nothing, Optional ByVal modelOnly As Boolean = False) As List(Of FillPatternElement)

        If doc Is Nothing Then doc = MYactiveDoc.doc

        Dim filter As New ElementClassFilter(GetType(FillPatternElement))

        Dim collector As New FilteredElementCollector(doc)
        collector.WherePasses(filter)

        Dim ID_list As ICollection(Of Autodesk.Revit.DB.Element) = collector.ToElements()

        Dim fp_List As New List(Of FillPatternElement)

        For Each fp As FillPatternElement In ID_list
            If modelOnly Then
                If fp.GetFillPattern.Target.Equals(FillPatternTarget.Model) Then
                    fp_List.Add(fp)
                End If
            Else
                fp_List.Add(fp)
            End If
        Next

        Return fp_List

    End Function

    ''' <summary>
    ''' Exact, case-sensitive name match first; the optional wild pass then takes the first type
    ''' whose name starts with vName (matchStart) or contains it. On a miss Nothing is returned and
    ''' exactlyMatched keeps whatever value the caller passed in.
    ''' </summary>
    Public Shared Function getFillRegionTypeByName(ByVal vName As String, ByVal doc As Document,
                                                   Optional ByVal wild As Boolean = False,
                                                   Optional ByVal matchStart As Boolean = False,
                                                   Optional ByRef exactlyMatched As Boolean = False) As FilledRegionType

        If String.IsNullOrWhiteSpace(vName) Then Return Nothing

        If doc Is Nothing Then doc = MYactiveDoc.doc

        Dim filter As New ElementClassFilter(GetType(FilledRegionType))

        Dim collector As New FilteredElementCollector(doc)
        collector.WherePasses(filter)

        Dim ID_list As ICollection(Of Autodesk.Revit.DB.Element) = collector.ToElements()

        Dim fp_List As New List(Of FilledRegionType)

        For Each fp As FilledRegionType In ID_list
            ' The exact pass runs over the whole list before any wildcard pass, so an exact name
            ' beats an earlier partial match.
            If fp.Name.Equals(vName) Then
                exactlyMatched = True
                Return fp
            End If
        Next

        If wild Then
            If matchStart Then
                For Each fp As FilledRegionType In ID_list
                    If fp.Name.StartsWith(vName) Then
                        exactlyMatched = False
                        Return fp
                    End If
                Next
            Else
                For Each fp As FilledRegionType In ID_list
                    If fp.Name.Contains(vName) Then
                        exactlyMatched = False
                        Return fp
                    End If
                Next
            End If
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' A blank name returns every filled region type; otherwise only types whose name equals name
    ''' exactly, which can be an empty list.
    ''' </summary>
    Public Shared Function getFillRegionTypes(Optional ByVal doc As Document = Nothing, Optional ByVal name As String = Nothing) As List(Of FilledRegionType)

        If doc Is Nothing Then doc = MYactiveDoc.doc

        Dim filter As New ElementClassFilter(GetType(FilledRegionType))

        Dim collector As New FilteredElementCollector(doc)
        collector.WherePasses(filter)

        Dim ID_list As ICollection(Of Autodesk.Revit.DB.Element) = collector.ToElements()

        Dim fp_List As New List(Of FilledRegionType)

        For Each fp As FilledRegionType In ID_list
            If String.IsNullOrWhiteSpace(name) Or name = fp.Name Then
                fp_List.Add(fp)
            End If

        Next

        Return fp_List

    End Function

    ''' <summary>
    ''' Reads from the active document only. allElements is assigned before First is called, so for
    ''' a category with no types the caller still gets an empty list while the exception from First
    ''' is caught and Nothing is returned.
    ''' </summary>
    Public Shared Function getFirstFamilyTypebyBuiltInCategory(ByVal builtInCat As BuiltInCategory, Optional ByRef allElements As List(Of ElementType) = Nothing) As Element
        'Example: Dim comp As Element = getFirstFamilyTypebyBuiltInCategory(BuiltInCategory.OST_TelephoneDevices, allElements)
        Try
            Dim catFilter As New ElementCategoryFilter(builtInCat)
            Dim doc As Document = MYactiveDoc.doc
            Dim catCollector As New FilteredElementCollector(doc)

            allElements = catCollector.WherePasses(catFilter).WhereElementIsElementType.ToElements.Cast(Of ElementType).ToList

            Return allElements.First
        Catch ex As Exception
            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' Only printable views count. With vType left at -1 the first printable view is returned;
    ''' anyPlanView accepts any view whose ViewType name contains "plan"; otherwise the ViewType
    ''' must equal vType. If that finds nothing, anyView takes a second pass for the first printable
    ''' view of any type.
    ''' </summary>
    Public Shared Function getFirstView(Optional ByVal localdoc As Document = Nothing, Optional ByVal vType As ViewType = CType(-1, ViewType), Optional ByVal anyView As Boolean = False, Optional ByVal anyPlanView As Boolean = False) As Autodesk.Revit.DB.View
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        Dim objects_iterator As FilteredElementIterator
        Dim oneFilter As New ElementClassFilter(GetType(Autodesk.Revit.DB.View))
        Dim allViews As New FilteredElementCollector(localdoc)

        objects_iterator = allViews.WherePasses(oneFilter).GetElementIterator()
        objects_iterator.Reset()
        objects_iterator.Reset()

        While objects_iterator.MoveNext()

            Dim v As Autodesk.Revit.DB.View = TryCast(objects_iterator.Current, Autodesk.Revit.DB.View)
            If v.CanBePrinted Then
                ' This check comes before the type tests, so the default vType ignores
                ' anyPlanView.
                If vType = -1 Then
                    Return v
                End If
                If anyPlanView Then
                    If v.ViewType.ToString.ToLower.Contains("plan") Then Return v
                End If
                If v.ViewType.Equals(vType) Then Return v
            End If
        End While

        If anyView Then
            ' The iterator is reset so the fallback pass scans again from the first view.
            objects_iterator.Reset()
            While objects_iterator.MoveNext()
                Dim v As Autodesk.Revit.DB.View = TryCast(objects_iterator.Current, Autodesk.Revit.DB.View)
                If v.CanBePrinted Then
                    Return v
                End If
            End While
        End If
        Return Nothing
    End Function

#End Region


#Region "Formatting"

    ''' <summary>
    ''' Loops until the user closes parsFormatForm without choosing a new source. OK from any other
    ''' control returns the form's retArr and preview text; Cancel returns currentPars unchanged,
    ''' though preview is still set from the form.
    ''' </summary>
    Public Shared Function getFormattedPars(ByVal e As Element, ByRef preview As String, Optional ByVal currentPars As String(,) = Nothing, Optional ByVal additionalPars As String() = Nothing, Optional descendMaterials As Boolean = True) As String(,)
        Dim dialogR As DialogResult
        Dim parList As String()

parsStart:
        ' The list is rebuilt on every pass because e may have been swapped for a new source
        ' element.
        parList = ListParsArray(e.Parameters, False, Nothing, descendMaterials)

        If Not additionalPars Is Nothing Then
            ' Extra caller-supplied names are merged into the parameter list shown in the form.
            parList = combineArrays(parList, additionalPars, True)
        End If
        Using parsForm As New parsFormatForm(parList, currentPars, e)
        dialogR = parsForm.ShowDialog()
        If dialogR = DialogResult.OK Then
            ' Which button confirmed the dialog is read from the form's active control; only
            ' cmdSetSource leads to picking a new source.
            If parsForm.ActiveControl.Name = parsForm.cmdSetSource.Name Then
                'to re-select a new source of parameters 
                Dim famHost As Element = selectFamilyorHostObjTypeofCategory(e.Category, e.Document)
                Dim refF As Family = TryCast(famHost, Family)
                If Not refF Is Nothing Then
                    Dim fs2 As FamilySymbol = Nothing

                    ' For a chosen family, the first active symbol becomes the new source and the
                    ' dialog restarts at once; if none is active, the first symbol listed is used.
                    For Each fsID As ElementId In refF.GetFamilySymbolIds
                        Dim fs As FamilySymbol = myGetElement(fsID, e.Document)
                        If fs2 Is Nothing Then fs2 = fs
                        If fs.IsActive Then
                            e = fs
                            ' Jumping out of the Using block disposes this form before a new one
                            ' is built at parsStart.
                            GoTo parsStart

                        End If

                    Next
                    e = fs2
                ElseIf famHost Is Nothing Then
                    preview = parsForm.tbPreview.Text
                    Return parsFormatForm.retArr
                Else
                    e = famHost
                End If
                ' A non-family type restarts the dialog with that type as the source.
                GoTo parsStart
            Else
                preview = parsForm.tbPreview.Text
                Return parsFormatForm.retArr
            End If
        Else
            preview = parsForm.tbPreview.Text
            Return currentPars
        End If
        End Using
    End Function


    ''' <summary>
    ''' Each non-blank entry of parametersS is pipe-delimited; its fields go to bldParPreviewString
    ''' with no value, and the pieces are concatenated.
    ''' </summary>
    Public Shared Function getFormattedParsPreview(ByVal leg As myLegendClass) As String
        Dim preview = ""
        For Each pa As String In leg.parametersS
            If Not String.IsNullOrWhiteSpace(pa) Then
                Dim fields = pa.Split("|"c)
                preview &= parsFormatForm.bldParPreviewString(fields, Nothing)
            End If
        Next
        Return preview
    End Function

    ''' <summary>
    ''' Same preview for a two-dimensional array: one row per parameter, skipping rows whose first
    ''' column is blank.
    ''' </summary>
    Public Shared Function getFormattedParsPreview(ByVal pa As String(,)) As String
        Dim preview = ""
        For i = 0 To pa.GetUpperBound(0)
            If Not String.IsNullOrWhiteSpace(pa(i, 0)) Then
                preview &= parsFormatForm.bldParPreviewString(pa, i, Nothing)
            End If
        Next
        Return preview
    End Function

    ''' <summary>
    ''' Column 0 of each row names the parameter and column 7 is parsed as an integer and passed to
    ''' the lookup. Names with a colon go through getSetParValMulti, others through GetSetParVal;
    ''' both get the text "NotSet" and a No/Yes array. Blank values become nullValue before each row
    ''' is formatted and appended. Null input returns Nothing, not an empty string.
    ''' </summary>
    Public Shared Function getFormattedParValue(ByVal e As Element, ByVal pa As String(,), Optional ByVal nullValue As String = "", Optional ByVal marksFilter As String = Nothing) As String
        Dim fullVal = ""
        Dim retVal = ""
        Dim ynArr = {"No", "Yes"}
        If pa Is Nothing Or e Is Nothing Then Return Nothing
        For i = 0 To pa.GetUpperBound(0)
            Dim parval = ""
            If pa(i, 0).Contains(":") Then ' allows to have to levels of shared parameters mixed as IFC:1 OR RAC:2
                parval = getSetParValMulti(e, pa(i, 0), "NotSet", True, Nothing, False, ynArr, False, False, Nothing, False, myStringasInteger(pa(i, 7)), marksFilter, True)
            Else
                parval = GetSetParVal(e, pa(i, 0), "NotSet", False, Nothing, False, ynArr, False, myStringasInteger(pa(i, 7)), False, False, marksFilter, False, False)
            End If
            If String.IsNullOrWhiteSpace(parval) Then parval = nullValue
            retVal &= parsFormatForm.bldParPreviewString(pa, i, parval)
            fullVal &= parval
        Next
        Return retVal
    End Function


#End Region


#Region "General"


    ''' <summary>
    ''' For a workshared document the central model path is returned in user-visible form instead of
    ''' the local file path.
    ''' </summary>
    Public Shared Function getFullRevitProjectPath(Optional ByVal localdoc As Document = Nothing) As String
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        Dim path = localdoc.PathName
        If localdoc.IsWorkshared Then
            path = ModelPathUtils.ConvertModelPathToUserVisiblePath(localdoc.GetWorksharingCentralModelPath())
        End If
        Return path
    End Function

    ''' <summary>
    ''' TryCast yields Nothing whenever the element looked up by GroupId is not a Group.
    ''' </summary>
    Public Shared Function getGroupByElement(ByVal e As Element) As Group
        Return TryCast(e.Document.GetElement(e.GroupId), Group)
    End Function


#End Region

#Region "Shared Parameter"

    ''' <summary>
    ''' A name ending in " Horizontal" or " Vertical" has the suffix removed. The parameter with
    ''' that base name whose built-in parameter name contains "_HORIZ" or "_VERT" is returned, which
    ''' tells apart two parameters sharing one name. Example: "Offset Horizontal" looks for "Offset"
    ''' with an "_HORIZ" built-in. Other names go to myParameter.
    ''' </summary>
    Public Shared Function getHoriVertParameter(ByVal parName As String, ByVal e As Element) As Parameter
        Dim pLower As String = parName.ToLower
        If e Is Nothing Then Return Nothing

        If pLower.Contains(" horizontal") Then
            parName = parName.Replace(" Horizontal", "")
            For Each p1 As Autodesk.Revit.DB.Parameter In e.Parameters
                If p1.Definition.Name.Equals(parName) Then
                    If CType(p1.Definition, InternalDefinition).BuiltInParameter.ToString.Contains("_HORIZ") Then
                        Return p1
                    End If
                End If
            Next

            ' A suffixed name with no matching directional parameter returns Nothing instead of
            ' falling back to myParameter.
            Return Nothing
        End If
        If pLower.Contains(" vertical") Then
            parName = parName.Replace(" Vertical", "")
            For Each p1 As Autodesk.Revit.DB.Parameter In e.Parameters
                If p1.Definition.Name.Equals(parName) Then
                    If CType(p1.Definition, InternalDefinition).BuiltInParameter.ToString.Contains("_VERT") Then
                        Return p1
                    End If
                End If
            Next

            Return Nothing
        Else
            Return myParameter(e, parName)
        End If
    End Function

    ''' <summary>
    ''' Inverse of getHoriVertParameter: appends " Horizontal" or " Vertical" when the built-in
    ''' parameter name contains "_horiz" or "_vert", so the result can be fed back to
    ''' getHoriVertParameter.
    ''' </summary>
    Public Shared Function getHoriVertParName(ByVal par As Parameter) As String
        Dim internalDef = CType(par.Definition, InternalDefinition)
        If Not internalDef Is Nothing Then
            Dim partype = internalDef.BuiltInParameter.ToString.ToLower
            ' Built-in names containing "family" are checked first and keep their plain name, even
            ' if they also contain a direction token.
            If partype.ToLower.Contains("family") Then Return par.Definition.Name
            If partype.Contains("_horiz") Then
                Return par.Definition.Name & " Horizontal"
            ElseIf partype.Contains("_vert") Then
                Return par.Definition.Name & " Vertical"
            End If
        End If
        If Not par Is Nothing AndAlso Not par.Definition Is Nothing Then
            Return par.Definition.Name
        End If
        ' An empty string comes back only when there is no parameter or definition to name.
        Return ""
    End Function

#End Region

    ''' <summary>
    ''' Names of the built-in IFC configurations are joined with the custom names that
    ''' getIFCConfiguration writes into customExportNames for the active document. The combined list
    ''' is sorted alphabetically.
    ''' </summary>
    Public Shared Function getIFCExportNames(ByVal m_IFCExportConfigMap As myIFCExportConfigurationsMapOverrides) As List(Of String)
        Dim ifcExportNames = New List(Of String)
        For Each config As BIM.IFC.Export.UI.IFCExportConfiguration In myIFCExportConfigurationsMapOverrides.getIFCBuiltInConfigurations.Values
            ifcExportNames.Add(config.Name)
        Next
        Dim customExportNames = New List(Of String)
        myIFCExportConfigurationsMapOverrides.getIFCConfiguration("zz", MYactiveDoc.doc, customExportNames)

        For Each nms As String In customExportNames
            ifcExportNames.Add(nms)
        Next
        ifcExportNames.Sort()
        Return ifcExportNames
    End Function

    ''' <summary>
    ''' Scans every id in collectorsAR.collectionOfAllIDs for an element named with "Standard" whose
    ''' runtime type name contains "keynote". It returns that element's external file reference as a
    ''' user-visible path, local or server. Exceptions for single elements are swallowed so the scan
    ''' goes on; Nothing means no match.
    ''' </summary>
    Public Shared Function getKeyNotePath() As String

        Dim allIDs = collectorsAR.collectionOfAllIDs
        For Each aid As ElementId In allIDs
            Try
                Dim chk = MYactiveDoc.doc.GetElement(aid)
                If chk.Name.Contains("Standard") Then
                    If chk.GetType.ToString.ToLower.Contains("keynote") Then
                        Dim externalFileRef = ExternalFileUtils.GetExternalFileReference(MYactiveDoc.doc, aid)
                        ' The absolute path is tried as a FilePath first and then as a ServerPath;
                        ' a reference of another kind is skipped.
                        Dim keynoteFilePath = TryCast(externalFileRef.GetAbsolutePath(), FilePath)
                        If Not keynoteFilePath Is Nothing Then
                            Return ModelPathUtils.ConvertModelPathToUserVisiblePath(keynoteFilePath)
                        End If

                        Dim keynoteServerPath = TryCast(externalFileRef.GetAbsolutePath(), ServerPath)
                        If Not keynoteServerPath Is Nothing Then
                            Return ModelPathUtils.ConvertModelPathToUserVisiblePath(keynoteServerPath)
                        End If
                    End If

                End If
            Catch ex As Exception


            End Try

        Next

        Return Nothing

    End Function

    Public Shared Function getLevelbyID(ByVal id As ElementId, Optional ByVal doc As Document = Nothing) As Level
        If doc Is Nothing Then doc = MYactiveDoc.doc
        ' CType on a non-Level element throws rather than returning Nothing.
        Return CType(doc.GetElement(id), Level)
    End Function

    ''' <summary>
    ''' Maps the level of an element in a linked model to a host-model level, first by elevation and
    ''' then by name.
    ''' </summary>
    Public Shared Function getLevelMatchingLinkedDoc(ByVal e As Element, ByVal mainDoc As Document, Optional ByVal linkTrans As Transform = Nothing) As Level
        'Purpose: This function takes as input an element from a linked model and translates its level into the according level in the main model
        'This is needed in cases of the linked model being at a different height or at a different level naming than the main model
        If e.Document.PathName = mainDoc.PathName Then Return myGetElement(e.LevelId, Nothing)
        ' The level is read from the linked element's own document, since its LevelId belongs to
        ' that model.
        Dim eLevel As Level = myGetElement(e.LevelId, e.Document)
        If linkTrans Is Nothing Then linkTrans = Transform.Identity
        ' The link transform moves the level's project elevation into host coordinates. Example:
        ' elevation 10.0 with a transform raising Z by 2.0 gives 12.0, which matches a host level
        ' keyed 12.0 exactly or 12.05 within the 0.1 tolerance below.
        Dim newElevation As Double = linkTrans.OfPoint(New XYZ(0, 0, eLevel.ProjectElevation)).Z
        Dim sortedL As SortedList(Of Double, Level) = getLevels(Nothing, mainDoc, False, False, False)
        If sortedL.Count > 0 Then
            If sortedL.ContainsKey(newElevation) Then
                Return sortedL(newElevation)
            Else
                For Each item In sortedL
                    ' Exact Double keys rarely match after a transform, so each host level is also
                    ' checked within 0.1 internal length units.
                    If item.Key.nearlyequals(newElevation, 0.1) Then Return item.Value
                Next

            End If

        End If
        ' Elevation failed, so getLevels is called again with the linked level's name, and its
        ' first entry by ascending key is used; if none is found the user is shown a message and
        ' Nothing is returned.
        sortedL = getLevels(eLevel.Name, mainDoc, False, False, False)
        If sortedL.Count > 0 Then Return sortedL.ElementAt(0).Value Else MsgBox("Unable to match level by RL or Name for linked level: " & eLevel.Name)
        Return Nothing
    End Function

End Class
