' Helpers that find, and in some cases create, Revit elements: schedule instances on sheets,
' selected family instances and viewport views, elements looked up by type name and name, fill
' patterns, levels (including mapping a linked model's level to a host level), materials, and form
' settings stored in a project parameter. Most lookups run a FilteredElementCollector or a shared
' Utils helper and then filter in memory by name, id or elevation. Several methods read the shared
' MYactiveDoc.doc or MYactiveUIDoc.uidoc instead of the document they are passed. The methods that
' create materials or write parameters need an open transaction, except where they start their
' own.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events

Partial Public Class Utils

    Public Shared Function getScheduleSheetInstances(
    doc As Document,
    Optional vs As ViewSchedule = Nothing,
    Optional viewId As ElementId = Nothing,
    Optional ignoreRevSched As Boolean = True
    ) As IEnumerable(Of ScheduleSheetInstance)

        ' viewId filters on the instance's owner view (the sheet it sits on) and vs on the
        ' schedule it shows; passing neither returns every schedule instance in doc.
        Dim fec As New FilteredElementCollector(doc)
        Dim ssi As IEnumerable(Of ScheduleSheetInstance)

        If viewId Is Nothing Then
            If vs Is Nothing Then
                ssi = fec.OfClass(GetType(ScheduleSheetInstance)).ToElements.OfType(Of ScheduleSheetInstance)
            Else
                ssi = fec.OfClass(GetType(ScheduleSheetInstance)).ToElements.OfType(Of ScheduleSheetInstance).
                Where(Function(inst) inst.ScheduleId = vs.Id)
            End If
        Else
            If vs Is Nothing Then
                ssi = fec.OfClass(GetType(ScheduleSheetInstance)).ToElements.OfType(Of ScheduleSheetInstance).
               Where(Function(inst) inst.OwnerViewId = viewId)
            Else
                ssi = fec.OfClass(GetType(ScheduleSheetInstance)).ToElements.OfType(Of ScheduleSheetInstance).
                    Where(Function(inst) inst.OwnerViewId = viewId AndAlso
                    inst.ScheduleId = vs.Id)
            End If
        End If
        ' With the filter on, the result is copied into a list; otherwise the caller gets the
        ' deferred OfType/Where query over the collected elements.
        If ignoreRevSched Then 'bug on revision schedules that gives invalid element id
            Dim ssiFil As New List(Of ScheduleSheetInstance)
            For Each item As ScheduleSheetInstance In ssi
                If Not item.IsTitleblockRevisionSchedule Then
                    ssiFil.Add(item)
                End If
            Next
            getScheduleSheetInstances = ssiFil.AsEnumerable
        Else
            getScheduleSheetInstances = ssi
        End If
    End Function

    ''' <summary>
    ''' Selected elements that are not family instances are skipped, so an empty selection or one
    ''' without families yields an empty list.
    ''' </summary>
    Public Shared Function getSelectedFamilyInstances() As List(Of FamilyInstance)
        Dim selElemSet As List(Of ElementId) = getSelectionElementSet()
        Dim selElemSetFI As New List(Of FamilyInstance)
        If selElemSet.Count > 0 Then
            For Each item As ElementId In selElemSet
                Dim fin As FamilyInstance = TryCast(myGetElement(item, Nothing), FamilyInstance)
                If fin IsNot Nothing Then selElemSetFI.Add(fin)
            Next
        End If
        getSelectedFamilyInstances = selElemSetFI
    End Function
    ''' <summary>
    ''' Returns the views shown by the selected viewports, not the viewports themselves; other
    ''' selected elements are ignored.
    ''' </summary>
    Public Shared Function getSelectedViewPorts() As List(Of View)
        Dim selElemSet As List(Of ElementId) = getSelectionElementSet()
        Dim selElemSetFI As New List(Of View)
        If selElemSet.Count > 0 Then
            For Each item As ElementId In selElemSet
                Dim Vp As Viewport = TryCast(myGetElement(item, Nothing), Viewport)
                If Vp IsNot Nothing Then selElemSetFI.Add(myGetElement(Vp.ViewId))
            Next
        End If
        getSelectedViewPorts = selElemSetFI
    End Function

    Public Shared Function getSelectionElementSet() As List(Of ElementId)
        getSelectionElementSet = MYactiveUIDoc.uidoc.Selection.GetElementIds
    End Function


    ''' <summary>
    ''' Collects every view placed on the sheet and lets the user pick from them through
    ''' selectViews.
    ''' </summary>
    Public Shared Function getSelectSheetViews(vs As ViewSheet) As List(Of View)
        Dim views As New List(Of View)
        For Each vpId As ElementId In vs.GetAllPlacedViews
            views.Add(myGetElement(vpId))
        Next
        Return selectViews(views, "Select views")
    End Function
    ''' <summary>
    ''' Dispatches on the eType string: named branches resolve fill patterns, materials, line and
    ''' fill pattern elements and views, and any other eType goes through an element-type, element
    ''' and family-symbol fallback chain. If nothing matches, the result stays Nothing.
    ''' </summary>
    Public Shared Function getsetElementIdbyTypeandName(eType As String, name As String, ByRef doc As Document, Optional createMat As Boolean = False) As ElementId
        name = stripQuote(name)
        Select Case eType
            Case "FillPattern"
                ' Only this branch and the Case Else scan use the doc argument or model
                ' collectors; the other branches look in MYactiveDoc.doc.
                getsetElementIdbyTypeandName = getsetFillPat(name, doc)?.Id
            Case "Material", "MaterialOther"
                Dim matId As ElementId = setMatIDbyName(name)
                ' A new material is created only when the lookup fails and createMat is set;
                ' Material.Create returns the new ElementId directly.
                If matId Is Nothing And createMat Then
                    getsetElementIdbyTypeandName = Material.Create(MYactiveDoc.doc, name)
                Else
                    getsetElementIdbyTypeandName = matId
                End If
            Case "LinePatternElement"
                getsetElementIdbyTypeandName = getLinePatternElementByName(name, MYactiveDoc.doc).Id
            Case "FillPatternElement"
                getsetElementIdbyTypeandName = getFillPatternElementByName(name, MYactiveDoc.doc).Id
            Case "ViewPlan", "View"
                getsetElementIdbyTypeandName = getViewByName(name).Id
            Case Else
                Dim et As ElementType = getElementTypebyName(name, eType) 'could be family or type
                Dim localElems As List(Of Element)
                If et IsNot Nothing Then
                    getsetElementIdbyTypeandName = et.Id
                Else
                    localElems = getElementsbyName(name)
                    ' A plain element is accepted only when exactly one has that name; with two or
                    ' more, the result depends on a family symbol of the eType class with that
                    ' exact name.
                    If localElems.Count = 1 Then
                        getsetElementIdbyTypeandName = localElems(0).Id
                    ElseIf Not String.IsNullOrWhiteSpace(eType) Then
                        Dim sTy As Type = getTypes(eType)
                        Dim typeElems As List(Of Element) = collectorsAR.collectionOfTypesByType(collectorsAR.collectorElemInModel(), sTy)
                        For Each elem As ElementType In typeElems
                            Dim FamSy As FamilySymbol = TryCast(elem, FamilySymbol)
                            If FamSy IsNot Nothing Then
                                If FamSy.Name = name Then
                                    ' The matching symbol is activated before its id is returned,
                                    ' so it can be used for placement; this needs an open
                                    ' transaction.
                                    FamSy.myActivate
                                    getsetElementIdbyTypeandName = FamSy.Id
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
        End Select
    End Function

    ''' <summary>
    ''' Lookup order: the target obtained by casting 2, then Drafting, then Model; the first hit is
    ''' returned.
    ''' </summary>
    Public Shared Function getsetFillPat(fillName As String, ByRef doc As Document) As FillPatternElement
        ' any specific solid fill
        Try
            ' Wrapped in Try so a throw from this lookup falls through to the Drafting and Model
            ' lookups.
            getsetFillPat = FillPatternElement.GetFillPatternElementByName(doc, CType(2, FillPatternTarget), fillName)
            If getsetFillPat IsNot Nothing Then Exit Function
        Catch ex As Exception
        End Try
        getsetFillPat = FillPatternElement.GetFillPatternElementByName(doc, FillPatternTarget.Drafting, fillName)
        If getsetFillPat IsNot Nothing Then Exit Function
        getsetFillPat = FillPatternElement.GetFillPatternElementByName(doc, FillPatternTarget.Model, fillName)
        If getsetFillPat IsNot Nothing Then Exit Function
        ' Fallback for names containing "solid" in any case: the first pattern in getFillPatterns
        ' whose name also contains "solid", e.g. "Solid Black" can resolve to "<Solid fill>".
        ' Other unmatched names return Nothing.
        If fillName.ToLower.Contains("solid") Then
            Dim localSolidFill As New List(Of FillPatternElement)
            For Each item As FillPatternElement In getFillPatterns()
                If item.Name.ToLower.Contains("solid") Then localSolidFill.Add(item)
            Next
            If localSolidFill.Count > 0 Then
                getsetFillPat = localSolidFill.First
            Else
                Return Nothing
            End If
        End If
    End Function
    ''' <summary>
    ''' mode True writes the form's control values into a text parameter on the project information
    ''' element; mode False reads that parameter back into the controls. With no declared return
    ''' type it returns Nothing, except that quickExiCheck returns the existing flag.
    ''' </summary>
    Public Shared Function getsetFormValsinProject(f As System.Windows.Forms.Form, mode As Boolean, Optional spec As String = "", Optional ByRef existing As Boolean = False, Optional setVis As Boolean = True, Optional quickExiCheck As Boolean = False)
        ' Each form, plus an optional spec suffix, gets its own text parameter, e.g. form
        ' "frmMain" with spec "A" uses "frmMainA_ZentaDex".
        Dim formName As String = f.Name + spec + "_ZentaDex"
        ' Nothing happens unless this call succeeds; it also sets existing through the ByRef
        ' argument, which quickExiCheck then returns without touching the form.
        If chkCreateSharedProjectParameterAndAssociateToProjectOrCatsForge(formName, mode, SpecTypeId.String.Text, True, MYactiveDoc.doc, True, True, , , existing) Then
            If quickExiCheck Then
                Return existing
            Else
                If mode Then
                    ' If a transaction is already open, the value is written directly; otherwise a
                    ' "SavePars" transaction is started here, and any exception is swallowed,
                    ' leaving the stored value unchanged.
                    If MYactiveDoc.doc.IsModifiable Then
                        Dim vmPars As Element = GetProjectInfoElem()
                        GetSetParVal(vmPars, formName, formControls.getControlValues(f.Controls))
                    Else
                        Try
                            Using t As New Transaction(MYactiveDoc.doc, "SavePars")
                                t.Start()
                                Dim vmPars As Element = GetProjectInfoElem()
                                GetSetParVal(vmPars, formName, formControls.getControlValues(f.Controls, , , False))
                                t.Commit()
                            End Using
                        Catch ex As Exception

                        End Try
                    End If
                Else
                    If MYactiveDoc.doc.IsModifiable Then
                        Dim vmPars As Element = GetProjectInfoElem()
                        ' GetSetParVal is called with "NotSet", and its result is passed to
                        ' getControlValues to fill the controls; setVis is forwarded with it.
                        formControls.getControlValues(f.Controls, GetSetParVal(vmPars, formName, "NotSet"), , False, setVis)
                    Else
                        Try
                            Using t As New Transaction(MYactiveDoc.doc, "SavePars")
                                t.Start()
                                Dim vmPars As Element = GetProjectInfoElem()
                                formControls.getControlValues(f.Controls, GetSetParVal(vmPars, formName, "NotSet"), , False, setVis)
                                t.Commit()
                            End Using
                        Catch ex As Exception

                        End Try
                    End If

                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Flags are checked in this order: levelAbove first, then one pass handling AnyLevel, an exact
    ''' name match, top and bottom. Names are compared case-insensitively throughout.
    ''' </summary>
    Public Shared Function getSetLevel(lname As String, doc As Document, _
                                Optional AnyLevel As Boolean = False, Optional ActiveView As Boolean = False,
                                Optional top As Boolean = False, Optional bottom As Boolean = False,
                                Optional levelAbove As Boolean = False) As Level
        ' ActiveView replaces lname with the active view's "Associated Level" parameter value.
        If ActiveView Then lname = GetSetParVal(doc.ActiveView, "Associated Level")
        Dim lneFilter As New ElementClassFilter(GetType(Level))
        Dim LevelCol As ICollection(Of Element) = _
          New FilteredElementCollector(doc).WherePasses(lneFilter) _
          .ToElements
        ' -999.0 is a sentinel replaced by the first collected level's elevation, so top and
        ' bottom compare against real values.
        Dim curElv As Double = -999.0
        ' Levels are keyed by elevation; if two share an elevation, only the first one collected
        ' is kept, so levelAbove cannot land on the other.
        Dim sortedLevels As New SortedList(Of Double, Level)
        For Each lev As Level In LevelCol
            Dim lk As Double = lev.Elevation
            If Not sortedLevels.ContainsKey(lk) Then sortedLevels.Add(lk, lev)
        Next
        ' Example: levels L1 at 0, L2 at 3 and L3 at 6; "l2" gives index 1 and returns L3, while
        ' "L3" is the highest level and returns itself. If no name matches, the pass below runs.
        If levelAbove Then
            For index = 0 To sortedLevels.Count - 1
                Dim item As Level = sortedLevels.Values(index)
                If item.Name.ToLower = LCase(lname) Then
                    If index = sortedLevels.Count - 1 Then 'top level
                        Return item
                    Else
                        Return sortedLevels.Values(index + 1)
                    End If
                End If
            Next
        End If
        For Each lev As Level In LevelCol
            If curElv = -999.0 Then curElv = lev.Elevation
            If TypeOf lev Is Level Then
                ' AnyLevel takes the first level and then clears itself, so later top, bottom or
                ' name matches can still overwrite the result.
                If AnyLevel Then
                    getSetLevel = lev
                    AnyLevel = False
                End If
                If LCase(lname) = LCase(lev.Name) Then
                    getSetLevel = lev
                    Exit For
                Else
                    ' Top keeps the highest elevation seen so far, e.g. levels at 3, 0 and 6 give
                    ' curElv 3, then 6, returning the level at 6. Bottom mirrors this for the
                    ' lowest. A name match stops the scan early.
                    If top Then
                        If lev.Elevation >= curElv Then
                            getSetLevel = lev
                            curElv = lev.Elevation
                        End If
                    End If
                    If bottom Then
                        If lev.Elevation <= curElv Then
                            getSetLevel = lev
                            curElv = lev.Elevation
                        End If
                    End If
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' Finds the level named lname (case-sensitive) in doc; for a linked doc with a reference, it
    ''' maps that level to the nearest level from getLevels by transformed elevation.
    ''' </summary>
    Public Shared Function getLocalLevelofLinkLevel(lname As String, doc As Document, _
                                Optional AnyLevel As Boolean = False, Optional ActiveView As Boolean = False, Optional ref As Reference = Nothing) As Level
        Dim isL As Boolean = doc.IsLinked
        ' Reads the associated level from the active view of MYactiveDoc.doc, not from doc.
        If ActiveView Then lname = GetSetParVal(MYactiveDoc.doc.ActiveView, "Associated Level")
        Dim lneFilter As New ElementClassFilter(GetType(Level))
        Dim LevelCol As ICollection(Of Element) = _
          New FilteredElementCollector(doc).WherePasses(lneFilter) _
          .ToElements
        Dim localLev As Level = Nothing
        For Each lev As Level In LevelCol
            If lev.Name = lname Then
                localLev = lev
                Exit For
            End If
        Next
        ' An unlinked document, or no level with that name, returns the name match directly, which
        ' may be Nothing.
        If isL = False OrElse localLev Is Nothing Then Return localLev
        Dim linkinst As RevitLinkInstance
        Dim linkTransform As Transform = Transform.Identity
        If isL Then
            If ref IsNot Nothing Then
                linkinst = myGetLinkInstance(ref)
                ' Get transform from Link document
                linkTransform = linkinst.GetTotalTransform 'something has offset elevation and this gives the right elevations. rvt 2023
                ' The level's project elevation is carried through the link instance's total
                ' transform to get its Z in the host coordinates.
                Dim testpts As New XYZ(0, 0, (localLev.ProjectElevation))
                Dim pt = linkTransform.OfPoint(testpts)
                Dim sl As SortedList(Of Double, Level) = getLevels()
                ' An exact elevation key wins; otherwise the smallest absolute difference under
                ' 999 is chosen. Example: pt.Z 12 with levels at 0 and 12.5 gives diffs 12 and
                ' 0.5, returning the 12.5 level.
                If sl.ContainsKey(pt.Z) Then
                    Return sl.Item(pt.Z)
                Else
                    Dim retlev As Level = Nothing
                    Dim temp As Double = 999
                    For index = 0 To sl.Count - 1
                        Dim diff As Double = Math.Abs((sl.ElementAt(index).Key) - pt.Z)
                        If diff < temp Then
                            temp = diff
                            retlev = sl.ElementAt(index).Value
                        End If
                    Next
                    Return retlev
                End If
            Else
                ' Without a reference, the user is warned and the function returns Nothing.
                MsgBox("You must provide a reference when the item is linked")
            End If
        End If
    End Function
    ''' <summary>
    ''' Exact, case-sensitive name scan over getAllMats; with Create set, a missing material is
    ''' created in localDoc, which needs an open transaction, and the new element is returned.
    ''' </summary>
    Public Shared Function getsetMat(MatName As String, ByRef localDoc As Document, Optional Create As Boolean = False) As Material
        For Each mat As Material In getAllMats(localDoc)
            If mat.Name = MatName Then Return mat
        Next
        If Create Then
            Return localDoc.GetElement(Material.Create(localDoc, MatName))
        Else
            Return Nothing
        End If
    End Function

End Class
