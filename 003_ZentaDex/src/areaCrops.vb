' Runs a Revit external command that, after a dialog, creates or updates dependent plan views
' cropped to the outline of each area in a matching area plan. Execute first gathers the target
' plans: either the active view, or every floor and ceiling plan whose parameter text equals the
' chosen template. It then pairs each plan with an area plan on the same level and, for each area,
' reuses or duplicates a named dependent view and sets its crop shape from the area boundary,
' optionally offset. getAreas supplies the areas, filtered by type flags, and the scheme helpers
' read area schemes from a given or default document.
Imports System.IO
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection

Imports Form = System.Windows.Forms
Imports ve = ZentaDex.Utils


''' <summary>
''' Manual transaction mode means the command must open its own transactions, which Execute does
''' with transStart and transStop around each plan.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class areaCrops
    Implements IExternalCommand

    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim uiApp As UIApplication = commandData.Application
        Dim app As Application = uiApp.Application
        Dim uiDoc As UIDocument = uiApp.ActiveUIDocument
        Dim doc As Document = uiDoc.Document
        Utils.myDocInit(commandData)

        ' Captured once; getAreas later reads activeView.Document, so every area comes from the
        ' active view's document.
        Dim activeView As View = Utils.setActiveView(Nothing, Nothing)
        ' Nothing when the active view is not a ViewPlan; this is only fatal when the user chose
        ' "<Active View>".
        Dim activeAP As ViewPlan = TryCast(activeView, ViewPlan)
        ' These defaults are overwritten from the dialog before they are used.
        Dim addScope As Boolean = True
        Dim nameTemplate As String = "<Name>-<Number>"
        Dim offset As String = "1.5"
        Dim cropForm As New areaCropsForm
        If cropForm.ShowDialog = Form.DialogResult.OK Then
            Dim myStr As String = ""
            ' get user inputs
            Dim viewTemplate As String = cropForm.lbPlanTemplate.Text
            Dim areaTemplate As String = cropForm.lbAreaTemplate.Text

            '1. get the views for processing
            '     a. determine if active view is a plan
            Dim activeV As Boolean = viewTemplate.Equals("<Active View>")
            ' "<Select>" means no fixed area plan type, so area plans are matched level by level
            ' inside the main loop, possibly with a prompt.
            Dim filterAreatype As Boolean = areaTemplate.Equals("<Select>")
            Dim flrPlans As New List(Of View)
            ' Keyed by the level id's integer value, so each level maps to at most one area plan
            ' of the chosen type.
            Dim areaPlanCrop As New SortedList(Of Integer, View)
            ' Exit Function here returns the default Result value and also skips the
            ' suspendUpdater reset at the end.
            If activeAP Is Nothing And activeV Then
                MsgBox("Your active view is not a plan view. Routine aborted.")
                Exit Function
            End If
            ' If a template was chosen instead, the list is cleared at 52, so a Nothing entry from
            ' a non-plan active view is discarded.
            flrPlans.Add(activeAP)
            '     b. get other views
            If Not activeV Then
                flrPlans.Clear()
                Dim flP As List(Of View) = getViewsByName(Nothing, Nothing, ViewType.FloorPlan, True)
                Dim clP As List(Of View) = getViewsByName(Nothing, Nothing, ViewType.CeilingPlan, True)

                For Each vw As View In flP
                    ' Floor plans are added before ceiling plans, so that is the processing order.
                    If vw.Parameter(CType(-1139998, BuiltInParameter)).AsString = viewTemplate Then
                        flrPlans.Add(vw)
                    End If
                Next
                For Each vw As View In clP
                    If vw.Parameter(CType(-1139998, BuiltInParameter)).AsString = viewTemplate Then
                        flrPlans.Add(vw)
                    End If
                Next
            End If
            ' get area plans if filter is active
            If Not filterAreatype Then
                areaPlanCrop.Clear()
                Dim areaPlans As List(Of View) = getViewsByName(Nothing, Nothing, ViewType.AreaPlan, True)
                For Each ap As View In areaPlans
                    If ap.Parameter(CType(-1139998, BuiltInParameter)).AsString = areaTemplate Then
                        ' With two matching area plans on one level, the first is kept, the second
                        ' only raises a warning, and the loop continues.
                        If Not areaPlanCrop.ContainsKey(ap.GenLevel.Id.IntegerValue) Then
                            areaPlanCrop.Add(ap.GenLevel.Id.IntegerValue, ap)
                        Else
                            MsgBox("Your Area Plans of type " & myWrap(areaTemplate, "'", False, False) &
                            " should only have 1 view per level." & myWrap(ap.GenLevel.Name, "'", False, False) &
                            " has at least two Area Plans. This may cause inconsistent generation of cropped areas.")
                        End If

                    End If
                Next

            End If
            'manipulate and associate view to a spatial element
            offset = unitsProjtoNative(cropForm.tbOffset.Text, Nothing)
            nameTemplate = cropForm.tbNameTemplate.Text
            addScope = cropForm.cbOpenViews.Checked
            Dim newViews As New List(Of ElementId)
            For Each fl As View In flrPlans
                ' The braces mark segments for advancedErrorlogbox, which receives "{" and "}" as
                ' its delimiters at 225.
                myStr &= "Generating cropped areas for{" & fl.Name & "}"
                Dim areaPlans As New List(Of View)


                areaPlans.Clear()
                ' Any area plan whose level id equals this plan's level is a candidate. None
                ' aborts the whole command, several prompt the user, and exactly one is used
                ' directly.
                If filterAreatype Then
                    Dim apViews As List(Of View) = getViewsByName(Nothing, Nothing, ViewType.AreaPlan, True)
                    Dim flrLvlId As ElementId = fl.GenLevel.Id
                    Dim flrAP As New List(Of View)
                    For Each apView As View In apViews
                        Dim ap As ViewPlan = TryCast(apView, ViewPlan)
                        If ap IsNot Nothing Then
                            If ap.GenLevel.Id.IntegerValue = flrLvlId.IntegerValue Then
                                flrAP.Add(ap)
                            End If
                        End If
                    Next
                    'Area plan selection by level
                    If flrAP.Count = 0 Then
                        MsgBox("There are no Area Plans associated to this level. Routine aborted.")
                        ' Aborting here leaves the plans already processed with their committed
                        ' crops.
                        Exit Function
                    ElseIf flrAP.Count > 1 Then
                        areaPlans = selectViews(flrAP,
                                                "Select Area Plan for cropping operation", "Select",
                                                True, "CROP BY AREAS", False, Nothing, "default", False)
                        ' A Nothing result from the prompt ends the command.
                        If areaPlans Is Nothing Then
                            Exit Function
                        End If
                    Else
                        areaPlans = flrAP
                    End If
                Else
                    ' With no match for this level, areaPlans stays empty and the skip branch
                    ' below handles it.
                    If areaPlanCrop.ContainsKey(fl.GenLevel.Id.IntegerValue) Then
                        areaPlans.Add(areaPlanCrop(fl.GenLevel.Id.IntegerValue))
                    Else
                        Debug.Print("Key Not found")
                    End If
                End If

                ' The transaction opens before the count check so both the skip path and the crop
                ' path close it with transStop.
                transStart("Create Cropped Views for: " & fl.Name, False)
                If areaPlans.Count = 0 Then
                    'skip this one
                    MsgBox("There are no Area Plans associated to this Plan. Skipped - " & fl.Name)
                    myStr &= "There are no Area Plans associated to " & fl.Name & "{Skipped}"
                    transStop(True, False, False)
                    Continue For
                ElseIf areaPlans.Count = 1 Then
                    Dim ap As ViewPlan = areaPlans.Item(0)
                    ' The six dialog checkboxes become the area type flags that getAreas passes to
                    ' myCheckAreaType.
                    Dim areas As List(Of Element) = getAreas(activeView.Document, ap.Id,
                                                             cropForm.cbCommon.Checked,
                                                             cropForm.cbOffice.Checked,
                                                             cropForm.cbExterior.Checked,
                                                             cropForm.cbFloor.Checked,
                                                             cropForm.cbVertical.Checked,
                                                             cropForm.cbStore.Checked)
                    For Each cropArea As Area In areas
                        'use the area id and 'inlay' crop region to the area field by boundary
                        Dim boundSegments As IList(Of IList(Of BoundarySegment)) = cropArea.GetBoundarySegments(New SpatialElementBoundaryOptions() With {
                                                                                                            .SpatialElementBoundaryLocation = SpatialElementBoundaryLocation.Finish}
                                                                                                            )

                        ' An area with no boundary loops produces no view at all.
                        If boundSegments.Count = 0 Then
                            'skip this area
                        Else
                            Dim areaName As String = cropArea.Name
                            Dim areaNumber As String = cropArea.Number
                            Dim vwName As String = generateParameterisedName(cropArea,
                                                                                nameTemplate,
                                                                                False, False)
                            ' A view of the same name and view type is reused, so rerunning the
                            ' command updates crops instead of adding duplicates.
                            Dim newVw As ViewPlan = getViewByName(vwName, Nothing, fl.ViewType, False, False)
                            If newVw Is Nothing Then
                                ' The new view is a dependent of the plan being processed and is
                                ' renamed to the generated name.
                                newVw = myGetElement(fl.Duplicate(ViewDuplicateOption.AsDependent), Nothing)
                                newVw.Name = vwName
                                myStr &= "-- Created:{" & vwName & "}"
                            Else
                                ' Non-editable existing views are skipped entirely and are not
                                ' added to newViews.
                                If Not myIsEditable(newVw) Then
                                    myStr &= "-- Area Plan not editable. Crop not updated.{" & vwName & "}"
                                    Continue For
                                End If
                            End If
                            ' Both created and reused views are recorded, so both kinds are opened
                            ' later when the checkbox is set.
                            newViews.Add(newVw.Id)

                            'convert boundary segments into list of lines
                            Dim crvLines As New List(Of Curve)
                            ' Only the first boundary loop is turned into crop lines; any further
                            ' loops are ignored.
                            For i As Integer = 0 To boundSegments(0).Count - 1
                                Dim crv As BoundarySegment = boundSegments(0)(i)
                                If crv.GetCurve.GetType = GetType(Line) Then
                                    Dim ln As Line = DirectCast(crv.GetCurve, Line)
                                    crvLines.Add(ln)
                                Else
                                    ' Curved segments become chords between consecutive
                                    ' tessellation points: five points give four lines, t running
                                    ' 0 to 3.
                                    Dim tessellatedCrv As List(Of XYZ) = crv.GetCurve.Tessellate
                                    For t As Integer = 0 To tessellatedCrv.Count - 2
                                        crvLines.Add(Line.CreateBound(tessellatedCrv(t), tessellatedCrv(t + 1)))
                                    Next

                                End If
                            Next
                            newVw.CropBoxActive = True
                            newVw.Parameter(CType(-1005094, BuiltInParameter)).Set(1)
                            Dim cropLoop As CurveLoop = Nothing
                            If Not String.IsNullOrWhiteSpace(offset) Then
                                ' The offset was converted from project units at 86 and is negated
                                ' before offsetting. If the offset curves cannot form a CurveLoop,
                                ' the unoffset lines are used and the failure is logged.
                                Dim newCurve As List(Of Curve) = roomData2.offsetCurveLoop(crvLines, offset * -1)
                                Try
                                    cropLoop = CurveLoop.Create(newCurve)
                                Catch ex As Exception
                                    cropLoop = CurveLoop.Create(crvLines)
                                    myStr &= "FAILED Crop offset - Using non offset crop" &
                                        "{" & cropArea.Number & " - " & cropArea.Name & "}"

                                End Try
                            Else
                                cropLoop = CurveLoop.Create(crvLines)
                            End If


                            ' Cropping is switched on again just before the shape is set.
                            newVw.CropBoxActive = True
                            Dim cropMGR As ViewCropRegionShapeManager = newVw.GetCropRegionShapeManager()
                            ' The shape is applied only when the manager accepts the loop;
                            ' otherwise the view keeps its previous crop and the log notes it.
                            If cropMGR.IsValidObject And cropMGR.IsCropRegionShapeValid(cropLoop) Then
                                cropMGR.SetCropShape(cropLoop)
                            Else
                                myStr &= "FAILED Crop Offset. Sorry!"
                            End If

                        End If
                    Next
                End If
                ' Closes the one transaction opened for this plan at 130.
                transStop(True, False, False)
            Next
            If addScope And newViews.Count > 0 Then
                For Each id As ElementId In newViews
                    Dim m As String = ""
                    ' The message returned in m is not used.
                    openView(id, Nothing, m, False)
                Next
            End If
            advancedErrorlogbox(myStr, "Area Crop Creation Log", "OK", "{", "}", Nothing, False, Nothing, False, 1, 0, 0, Nothing,
                                False, True, Nothing, True, True, True, "", False, True, Nothing, False, Nothing, False)
        End If
        ' Reached on the normal path, including when the dialog is cancelled, but not after the
        ' early exits above.
        Command.suspendUpdater = False
        Return Result.Succeeded
    End Function

    ''' <summary>
    ''' With an area plan id, the collector is scoped to that view, so only its areas are
    ''' considered. Otherwise every area in the document is scanned. Non-Area elements are dropped,
    ''' and an area is kept only when myCheckAreaType accepts the six flags; all of them default to
    ''' True.
    ''' </summary>
    Public Shared Function getAreas(doc As Document,
                              Optional areaPlanId As ElementId = Nothing,
                              Optional comm As Boolean = True, Optional office As Boolean = True,
                              Optional exterior As Boolean = True, Optional floor As Boolean = True,
                              Optional vert As Boolean = True, Optional store As Boolean = True) As List(Of Element)
        If Not areaPlanId Is Nothing Then
            Dim areas As IList(Of Element) = (New FilteredElementCollector(doc, areaPlanId)).OfCategory(BuiltInCategory.OST_Areas).ToElements
            'add filter for area type here
            Dim areasByType As New List(Of Element)
            For Each elem As Element In areas
                Dim thisArea As Area = TryCast(elem, Area)
                If thisArea IsNot Nothing Then
                    If thisArea.myCheckAreaType(comm, office, exterior, floor, vert, store) Then
                        areasByType.Add(elem)
                    End If
                End If
            Next
            Return areasByType
        Else
            Dim areas As IList(Of Element) = (New FilteredElementCollector(doc)).OfCategory(BuiltInCategory.OST_Areas).ToElements
            'add filter for area type here
            Dim areasByType As New List(Of Element)
            For Each elem As Element In areas
                Dim thisArea As Area = TryCast(elem, Area)
                If thisArea IsNot Nothing Then
                    If thisArea.myCheckAreaType(comm, office, exterior, floor, vert, store) Then
                        areasByType.Add(elem)
                    End If
                End If
            Next
            Return areasByType
        End If
    End Function

    Public Shared Function getAreaSchemes(Optional doc As Document = Nothing) As List(Of AreaScheme)
        ' With no document given, the one held by MYactiveDoc is used.
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim schFilter As New FilteredElementCollector(doc)
        schFilter.OfCategory(BuiltInCategory.OST_AreaSchemes)
        Dim schemes As New List(Of AreaScheme)
        ' Each collected element is cast to AreaScheme as the loop runs.
        For Each sch As AreaScheme In schFilter
            schemes.Add(sch)
        Next

        Return schemes
    End Function

    ''' <summary>
    ''' Returns the first scheme whose name matches exactly, using String.Equals, which is ordinal
    ''' and case-sensitive, or Nothing if no name matches.
    ''' </summary>
    Public Shared Function getAreaSchemebyName(schemName As String, Optional doc As Document = Nothing) As AreaScheme
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim schFilter As New FilteredElementCollector(doc)

        schFilter.OfCategory(BuiltInCategory.OST_AreaSchemes).ToElements.Where(
                Function(o) o.Name.Equals(schemName))
        ' The search walks every scheme in the collector and compares names itself.
        For Each sch As AreaScheme In schFilter
            If sch.Name.Equals(schemName) Then
                Return sch
            End If

        Next

        Return Nothing
    End Function
End Class
