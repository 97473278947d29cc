' Builds a plan and an elevation view for each curtain wall reference inside one Revit transaction
' group, then optionally dimensions, tags and places them on sheets. Each reference is wrapped in
' a myCurtainWallClass that carries its views, angle and dimensions from one stage to the next. A
' first loop creates or keeps the plan and elevation for each wall. A second loop duplicates each
' plan with its detailing, rotates the duplicate's crop by the stored angle, tags it, and then
' swaps it in for the original. Sorting, sheet placement, a log dialog and an offer to open views
' follow, and the shared Abort flag can end either loop early through FinishViews.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.Runtime.InteropServices
Imports Autodesk.Revit.UI.Selection

Partial Public Class ARCWSchedule
    Implements IExternalCommand
    ''' <summary>
    ''' Returns the list of new elevations and rotated plan duplicates, or Nothing when cwl is
    ''' Nothing. Kept views are not added to it. The ByRef log gathers braced entries that are shown
    ''' at the end. uniqueWalls feeds the per-wall count lookup and the clipboard summary.
    ''' </summary>
    Public Shared Function createCWViewsrefs(CWSettings As myCWLegendClass, cwl As List(Of Reference), Optional openViews As Boolean = False, Optional uniqueWalls As List(Of uniqueWallClass) = Nothing, Optional ByRef log As String = "") As List(Of View)
        Dim av As View = setActiveView()
        Dim dimRefs As List(Of Reference) = Nothing

        ' Returns before any transaction group is created, so a Nothing list leaves the model
        ' untouched.
        If cwl Is Nothing Then Return Nothing
        Dim ob As List(Of View) = New List(Of View)

        Dim vpName = CWSettings.PlanTag

        ' Runs before the group starts, because a TransactionGroup has to begin outside any
        ' running transaction.
        transStop(True)

        Dim tg As TransactionGroup = New TransactionGroup(av.Document, "Create Curtain Wall Views")
        tg.Start()


        ' The bar is sized to the reference count for the first loop and is reset later for the
        ' cropping pass.
        Using pbar As ProgressForm = Utils.progressBar(cwl.Count, "Curtain Wall View Builder", True)

            Dim rotlist As List(Of myCropBoxRotatorClass) = New List(Of myCropBoxRotatorClass)
            Dim viewstoadd As List(Of View) = New List(Of View)
            ' Views of demolished walls get this phase filter so the wall stays visible in them.
            Dim pf As PhaseFilter = getPhaseFilterShowCurrentandDemolished(av.Document)

            Dim cwclList As List(Of myCurtainWallClass) = New List(Of myCurtainWallClass)
            Dim i As Integer = 0
            For Each r As Reference In cwl
                ' The loop stops as soon as authCounter returns False for the running index. Walls
                ' after that point get no views.
                If authCounter(3, 10, i) = False Then Exit For
                i = i + 1

                Dim cwcl As myCurtainWallClass = New myCurtainWallClass(r)
                Dim wall As Wall = myGetElement(r)
                Dim mk As String = cwcl.Mark
                Dim linst As RevitLinkInstance = cwcl.LinkInstance
                Dim ltrans As Transform = cwcl.LinkTrans
                ' For a wall in a linked model, the link's total transform replaces the cached
                ' LinkTrans. Later crop and elevation geometry is mapped with it.
                If Not linst Is Nothing Then
                    ltrans = linst.GetTotalTransform
                End If
                Dim tc As Curve = cwcl.TransCurve
                Dim tl As Line = cwcl.TransCurveAsLine
                Dim arc As Arc = cwcl.Arc


                ' Only straight or arc location curves are handled. Any other wall is logged and
                ' skipped before it reaches cwclList, so it never gets a cropped plan or a sheet.
                If tl Is Nothing And arc Is Nothing Then
                    log &= "Unable to process{" & mk & "}{Complex location curve used}"
                    Continue For
                End If

                pbar.label.Text = "Processing - " & mk
                pbar.pBar.PerformStep()

                ' View names come from the settings' templates filled from the wall's parameters,
                ' then pass through myValidViewName.
                Dim planName As String = myValidViewName(generateParameterisedName(wall, CWSettings.ViewPlanNameTemplate))
                Dim ElevName As String = myValidViewName(generateParameterisedName(wall, CWSettings.ViewElevNameTemplate))
                Dim sc As String = ""

                If Not uniqueWalls Is Nothing AndAlso uniqueWalls.Count > 0 Then
                    Dim idx As Integer = myGetCnt(uniqueWalls, wall)
                    If idx > 1 Then sc &= "Count " & idx

                End If

                ' Collects the mark, the plan and the elevation for this wall, plus whether each
                ' view is already on a sheet.
                Dim plele As myPlanElevStore = New myPlanElevStore()
                plele.Mark = mk

                Dim wlDoc As Document
                ' Views are always created in the active document, even for linked walls; ltrans
                ' supplies the link offset.
                wlDoc = MYactiveDoc.doc

                If CWSettings.cbPlan Then
                    pbar.label.Text = "Processing - " & mk & " - Creating Plan"
                    Application.DoEvents()
                    transStart("Create Plan")
                    Dim planElem As ViewPlan = Nothing
                    Dim deletedPlan As Boolean = False
                    ' A False result means no view is kept: either none exists, or cbRecreateViews
                    ' removed it and deletedPlan is set. A True result hands back the existing
                    ' plan to keep.
                    If chkViewExists_Delete(planName, CWSettings.cbRecreateViews, planElem, ViewType.FloorPlan, , deletedPlan) = False Then
                        If deletedPlan Then log &= "DELETED Existing plan{" & mk & "}"
                        Dim planType = CWSettings.PlanType
                        Dim clvl As Level = cwcl.LinkLevel
                        Dim ln As String = cwcl.LinkLevelName
                        Dim lrl As Double = cwcl.LinkLevelRL
                        Dim slvl As Double = cwcl.LocalRL
                        Dim widOffset As Boolean = False
                        ' The plan level is looked up by the wall's local RL, replacing the linked
                        ' level read just above. When no level sits exactly at that height,
                        ' widOffset is set and the nearest level is used and logged.
                        clvl = getLevelByProjectRL(slvl, , widOffset)
                        If widOffset Then
                            log &= "{Using nearest level to create plan{" & clvl.Name & "}"
                        End If

                        log &= "Creating Plan{" & mk & "}"
                        ' The name is set after the template is applied. The scale and crop
                        ' settings follow so they end up on the view.
                        planElem = ViewPlan.Create(wlDoc, planType.Id, clvl.Id)
                        viewstoadd.Add(planElem)
                        mySetPlanCutPlanes(planElem, r, clvl, 0.1)
                        myApplyViewTemplate(planElem)
                        planElem.Name = planName

                        planElem.Scale = CWSettings.ViewScale
                        planElem.CropBoxActive = True
                        planElem.CropBoxVisible = True
                        myEnableAnnotationCrop(planElem)
                        myZeroAnnotationCrop(planElem)

                        cwcl.PlanView = planElem

                        If cwcl.Demolished Then
                            planElem.get_Parameter(BuiltInParameter.VIEWER_PHASE_FILTER).[Set](pf.Id)
                        End If

                        plele.Plan = planElem

                        Dim v As ViewCropRegionShapeManager = planElem.GetCropRegionShapeManager

                        ' The crop outline is the wall's plan footprint, extended by
                        ' ViewExtensionNative and mapped through the link transform. If
                        ' SetCropShape fails, only a message is shown and the plan keeps its
                        ' default crop.
                        Dim cwloop As CurveLoop = wallinPlanasCurveLoop(wall, CWSettings.ViewExtensionNative, , ltrans)
                        Try
                            v.SetCropShape(cwloop)
                        Catch ex As Exception
                            MsgBox("Failed to set crop for CW")
                        End Try
                        ' Commits the plan before the rotator and dimensioning steps.
                        transStop(True)

                        Dim bb As Boolean = cwcl.isArc
                        Dim dirLine = cwcl.TransCurveAsLine
                        Dim croplist = New myCropBoxRotatorClass()
                        If Not dirLine Is Nothing Then
                            ' The angle of the reversed wall direction is stored in PlanAngle. The
                            ' second loop uses it to rotate the duplicated plan.
                            Dim ang As Double = XYZMath.vectorToAngle(dirLine.Direction.Negate, False, True)
                            croplist = New myCropBoxRotatorClass With {.view = planElem, .angle = ang, .Wall = wall, .Mark = mk}
                            cwcl.PlanAngle = ang

                        End If

                        ' Only straight walls are dimensioned. When cbDim is off, cwdims stays
                        ' Nothing, so Dims and PlanDims are Nothing as well.
                        If Not cwcl.isArc Then
                            Dim cwdims As List(Of Dimension)
                            If CWSettings.cbDim Then
                                pbar.label.Text = "Processing - " & mk & " - Dimensioning Plan"
                                Application.DoEvents()

                                cwdims = dimCWinPlan(cwcl.Wall, planElem, CWSettings.cbPDimCL, CWSettings.cbPDimFaces, CWSettings.cbPDimOverall, CWSettings.DimOffset * CWSettings.ViewScale, CWSettings.DimStyleString,,, cwcl.Ref, dimRefs)
                            End If
                            croplist.Dims = cwdims
                            cwcl.PlanDims = cwdims
                        Else
                            log &= "Curved Wall - Cannot Dimension}"
                        End If
                        ' A rotator item exists only when a direction line was found, so arc walls
                        ' log a rotator failure here.
                        If Not croplist.view Is Nothing Then rotlist.Add(croplist) Else log &= "Crop Box Rotator item creation failed{" & mk & "}"
                    Else
                        ' A kept plan is still stored in PlanView. It is only queued for sheet
                        ' placement when it is not already on a sheet.
                        log &= "RETAINED Existing plan{" & mk & "}"
                        'views changing from F to D can mess this up !
                        cwcl.PlanView = planElem
                        plele.Plan = planElem
                        If Not myIsViewOnSheet(planElem) Then
                            viewstoadd.Add(planElem)
                        Else
                            plele.PlanIsOnSheet = True
                        End If
                    End If
                End If

                If CWSettings.cbElev Then
                    Dim elevElem As ViewSection = Nothing
                    pbar.label.Text = "Processing - " & mk & " - Creating Elevation"

                    Application.DoEvents()
                    transStart("Create Elevation")
                    Dim deletedElev As Boolean = False

                    ' Follows the same keep-or-create rule as the plan, using the elevation name
                    ' and ViewType.Elevation.
                    If chkViewExists_Delete(ElevName, CWSettings.cbRecreateViews, elevElem, ViewType.Elevation, , deletedElev) = False Then
                        If deletedElev Then log &= "DELETED Existing Elevation{" & mk & "}"
                        log &= "Creating Elevation{" & mk & "}"

                        ' The scale is passed as text. A new transaction is started after
                        ' makeElev, before the view's parameters are edited.
                        elevElem = makeElev(av, wall, CWSettings.ViewScale.ToString, CWSettings.ElevType, CWSettings.ViewExtensionNative, ltrans)
                        transStart("continue Elevations")

                        If cwcl.Demolished Then
                            elevElem.get_Parameter(BuiltInParameter.VIEWER_PHASE_FILTER).[Set](pf.Id)
                        End If

                        elevElem.Name = ElevName
                        myZeroAnnotationCrop(elevElem)

                        ' The crop is hidden, and growElevation then enlarges the view by the same
                        ' extension used for the plan crop.
                        elevElem.CropBoxVisible = False
                        cwcl.ElevView = elevElem
                        ob.Add(elevElem)
                        growElevation(elevElem, CWSettings.ViewExtensionNative)

                        If CWSettings.cbDim Then
                            pbar.label.Text = "Processing - " & mk & " - Dimensioning Elevation"
                            Application.DoEvents()
                            ' DimOffset times ViewScale turns a paper offset into a model offset.
                            ' For example, 0.03 at scale 50 gives 1.5.
                            dimCWinElevVert(cwcl.Wall, elevElem, CWSettings.cbEdimCL, CWSettings.cbEDimFaces, CWSettings.cbEDimOverall, CWSettings.DimOffset * CWSettings.ViewScale, CWSettings.DimStyleString,,, log, r)
                            ' Horizontal dimensions are added only when cbEDimAcross is set. They
                            ' share dimRefs with the plan dimensioning.
                            If CWSettings.cbEDimAcross Then
                                dimCWinElevHori(cwcl.Wall, cwcl.ElevView, CWSettings.cbEdimCL, CWSettings.cbEDimFaces, CWSettings.cbEDimOverall, CWSettings.DimOffset * CWSettings.ViewScale, CWSettings.DimStyleString,,, log, cwcl.Ref, dimRefs)
                            End If
                        End If
                        viewstoadd.Add(elevElem)
                        plele.Elev = elevElem
                        Dim cwEtag As IndependentTag = Nothing
                        ' With no ElevTag type set, elevation tagging is skipped. Otherwise a tag
                        ' is placed by category at the view's midpoint and then switched to the
                        ' chosen type if it differs.
                        Dim noTagType As Boolean = (CWSettings.ElevTag Is Nothing)
                        Try
                            If Not noTagType Then
                                pbar.label.Text = "Processing - " & mk & " - Tagging Elevation"
                                Application.DoEvents()
                                Dim bbelev As BoundingBoxXYZ = Nothing
                                Dim tagPt As XYZ = myViewMidPtandBB(elevElem, , bbelev)
                                transStart("Tag View")
                                cwEtag = IndependentTag.Create(elevElem.Document, elevElem.Id, r, False, TagMode.TM_ADDBY_CATEGORY, TagOrientation.Horizontal, tagPt)
                                If Not cwEtag Is Nothing AndAlso cwEtag.GetTypeId.IntegerValue <> CWSettings.ElevTag.Id.IntegerValue Then
                                    cwEtag.ChangeTypeId(CWSettings.ElevTag.Id)
                                End If
                                transStop(True)
                            End If

                        Catch ex As Exception
                            ' A tagging failure is written to the log file and does not stop the
                            ' elevation from being kept.
                            writelog(ex.Message & vbNewLine & ex.StackTrace)
                        End Try

                        'dynamically change element tagType
                        If Not CWSettings.TagPanelString = "<None>" Then 'tagPanels
                            pbar.label.Text = "Processing - " & mk & " - Tagging Panels"
                            Application.DoEvents()
                            Dim fiss As List(Of FamilyInstance) = New List(Of FamilyInstance)
                            Dim cwg As CurtainGrid = wall.CurtainGrid

                            If Not cwg Is Nothing Then
                                Dim panids As List(Of ElementId) = cwg.GetPanelIds

                                ' Panel ids are resolved in the wall's own document, and only
                                ' results that are not Nothing are kept for tagging.
                                For Each pi As ElementId In panids

                                    Dim fi As FamilyInstance = myGetElement(pi, wall.Document)
                                    If Not fi Is Nothing Then
                                        fiss.Add(fi)
                                    End If

                                Next
                            End If
                            'tagging
                            If fiss.Count > 0 Then

                                transStart("Tag Panels")
                                Dim cnd As Boolean = False
                                For Each fi In fiss
                                    ' CreateIndependentTag sets cnd when no tag family is loaded.
                                    ' The loop then stops after one message instead of repeating
                                    ' it for each panel.
                                    cwEtag = tagView.CreateIndependentTag(fi, elevElem, elevElem.Document, False, tagView.textOrigin.TopCenter, log, Utils.tagRot.Free, 0.01, , , , False, New List(Of FamilyInstance), , , , , True, cnd)
                                    If cnd Then
                                        MsgBox("No tags loaded for tagging panels")
                                        Exit For
                                    End If

                                    Try
                                        ' A failed type change is logged for that panel, and the
                                        ' loop moves on to the next one.
                                        If Not cwEtag Is Nothing AndAlso cwEtag.GetTypeId.IntegerValue <> CWSettings.PanelTag.Id.IntegerValue Then
                                            cwEtag.ChangeTypeId(CWSettings.PanelTag.Id)
                                        End If
                                    Catch ex As Exception
                                        writelog(ex.Message & vbNewLine & ex.StackTrace)
                                    End Try
                                Next

                                transStop(True)
                            End If
                        End If
                    Else
                        ' A kept elevation is stored the same way as a kept plan, and views
                        ' already on a sheet are only flagged.
                        plele.Elev = elevElem
                        cwcl.ElevView = elevElem
                        If Not myIsViewOnSheet(elevElem) Then
                            viewstoadd.Add(elevElem)
                        Else
                            plele.ElevIsOnSheet = True
                        End If
                        log &= "RETAINED Existing Elevation{" & mk & "}"
                    End If
                    ' Closes whichever elevation transaction is still open at the end of this
                    ' stage.
                    transStop(True)
                End If


                Application.DoEvents()
                ' Checked once per wall. Jumping to FinishViews skips the cropping pass and the
                ' plan swap, and the current wall is not added to cwclList.
                If Abort Then
                    pbar.Close()
                    transStop(True)
                    Abort = False
                    GoTo FinishViews
                End If

                cwclList.Add(cwcl)
            Next

            pbar.label.Text = "Cropping plan views"
            ' Resets the bar for the second loop.
            pbar.pBar.Maximum = rotlist.Count
            pbar.pBar.Value = 0
            pbar.pBar.PerformStep()
            Dim rotlist2 As List(Of myCropBoxRotatorClass) = New List(Of myCropBoxRotatorClass)

            If cwclList IsNot Nothing AndAlso cwclList.Count > 0 Then

                For Each cwcl As myCurtainWallClass In cwclList
                    pbar.pBar.PerformStep()
                    If Not cwcl.PlanView Is Nothing Then
                        transStart("Duplicate")
                        ' Duplicating WithDetailing carries the dimensions over to the copy.
                        ' Rotation runs after the duplicate's transaction is committed.
                        Dim dupview As View = myGetElement(cwcl.PlanView.Duplicate(ViewDuplicateOption.WithDetailing))
                        ob.Add(dupview)
                        transStop(True)
                        roomData2.rotateCroppedView(dupview, cwcl.PlanAngle)

                        transStart("Place Text")
                        Dim planTg As IndependentTag = Nothing
                        Dim noTagType As Boolean = (CWSettings.PlanTag Is Nothing)

                        ' The edges of the rotated crop are scanned. The edge running along the
                        ' view's down direction becomes edgeS and the opposite one becomes edgeE,
                        ' and both fall back to the first edge when nothing matches.
                        Dim edgeCurves = faceUtils.curveloopAscurveList(dupview.GetCropRegionShapeManager.GetCropShape.First)

                        Dim directii = dupview.UpDirection.Negate
                        Dim edgeS As Line = edgeCurves(0)
                        Dim edgeE As Line = edgeCurves(0)

                        For Each e In edgeCurves
                            Dim l As Line = e
                            If nearlyequals(l.Direction, directii) Then
                                edgeS = l
                            End If

                            If nearlyequals(l.Direction.Negate, directii) Then
                                edgeE = l
                            End If
                        Next

                        Dim startpoint = edgeS.GetEndPoint(1)
                        ' The tag is pushed past all plan dimension strings. For example, with 3
                        ' dimensions, DimOffset 0.03 and scale 50, dimShift is (3 + 0.5) × 1.5 =
                        ' 5.25.
                        Dim dimShift As Double = (If(cwcl.PlanDims Is Nothing, 0, cwcl.PlanDims.Count) + 0.5) * CWSettings.DimOffset * CWSettings.ViewScale
                        Dim startdim = startpoint.Add(edgeS.Direction.Multiply(dimShift)).Add(dupview.RightDirection)
                        Dim endpoint = edgeE.GetEndPoint(0)
                        Dim enddim = endpoint.Subtract(edgeE.Direction.Multiply(dimShift)).Add(dupview.RightDirection)
                        Dim uvgpoint As XYZ = Nothing
                        ' The start-side point is used only when the vector from startpoint to
                        ' endpoint matches RightDirection within 0.001; otherwise the end-side
                        ' point is used.
                        If nearlyequals(endpoint.Subtract(startpoint), dupview.RightDirection, 0.001) Then
                            uvgpoint = startdim
                        Else
                            uvgpoint = enddim
                        End If

                        Dim isL As Boolean = False
                        myWallCurveAsLine(cwcl.Wall, , isL)

                        ' For arc walls the tag goes at the arc's parameter midpoint, shifted down
                        ' the view by DimOffset times ViewScale.
                        If cwcl.isArc Then
                            Dim arc As Arc = TryCast(cwcl.TransCurve, Arc)

                            If Not arc Is Nothing Then
                                Dim ptto = arc.Evaluate(0.5, True)
                                ptto.Subtract(arc.Center).Normalize()
                                uvgpoint = ptto.Subtract(dupview.UpDirection.Multiply(CWSettings.DimOffset * CWSettings.ViewScale))
                            End If

                        End If
                        ' The crop is turned off while the tag is placed, then turned back on and
                        ' hidden in a separate transaction. Tag failures here are silently
                        ' ignored.
                        dupview.CropBoxActive = False

                        Try
                            If Not noTagType Then planTg = IndependentTag.Create(dupview.Document, dupview.Id, cwcl.Ref, False, TagMode.TM_ADDBY_CATEGORY, TagOrientation.Horizontal, uvgpoint)
                            If Not planTg Is Nothing AndAlso planTg.GetTypeId.IntegerValue <> CWSettings.PlanTag.Id.IntegerValue Then
                                planTg.ChangeTypeId(CWSettings.PlanTag.Id)
                            End If
                        Catch ex As Exception

                        End Try
                        transStop(True)
                        transStart("ApplyNote")
                        dupview.CropBoxActive = True
                        dupview.CropBoxVisible = False
                        transStop(True)
                        ' Grids and levels in the duplicate are trimmed to its crop.
                        gridsAndLevels.cropToViewcrop(dupview)
                        cwcl.NewPlanView = dupview

                        Application.DoEvents()
                        If Abort Then
                            pbar.Close()
                            transStop(True)
                            Abort = False
                            GoTo FinishViews
                        End If
                    End If

                Next
            End If


            If CWSettings.cbPlan Then
                pbar.label.Text = "Deleting original temporary plan views"

                Application.DoEvents()

                ' The original plan's name is read before it is deleted and then given to the
                ' duplicate. Revit requires unique view names, so the rename can only succeed once
                ' the original is gone.
                If cwclList IsNot Nothing AndAlso cwclList.Count > 0 Then
                    transStart("Delete")
                    For Each cwCl As myCurtainWallClass In cwclList
                        If Not cwCl.PlanView Is Nothing Then
                            Dim nam = cwCl.PlanView.Name
                            myDelete(cwCl.PlanView)
                            cwCl.NewPlanView.Name = nam
                            cwCl.PlanView = cwCl.NewPlanView
                            cwCl.NewPlanView = Nothing
                        End If
                    Next
                    transStop(True)
                End If
            End If


            pbar.label.Text = "Renaming plan views"
            Application.DoEvents()

            ' Assimilate merges every inner transaction into a single undo step.
            transStop(True)
            tg.Assimilate()

FinishViews:
            ' This is reached on abort while the group is still open, and closes it the same way.
            ' After the normal path the group has already ended and this is skipped.
            If tg.HasStarted And Not tg.HasEnded Then
                transStop(True)

                tg.Assimilate()
            End If
            ' The walls are sorted before sheet placement, so sheet order follows
            ' myCurtainWallClassSorter rather than input order.
            cwclList.Sort(New myCurtainWallClassSorter())

            Dim vp As List(Of ElementId) = New List(Of ElementId)

            pbar.label.Text = "Placing Views on Sheets"
            Application.DoEvents()
            Dim returnSheets As Boolean = False
            ' Sheets are made only when cbSheet is set and at least one view was queued in the
            ' loops above.
            If CWSettings.cbSheet And viewstoadd.Count > 0 Then
                If Not tg.HasStarted Then
                    tg.SetName("CW Sheet Creation")
                    tg.Start()
                End If

                transStart("PlaceViews")
                ' This value is 0, 1 or 2 and tells the placer how many views belong to each wall.
                Dim numviewsperWall As Integer = 0
                If CWSettings.cbPlan Then numviewsperWall += 1
                If CWSettings.cbElev Then numviewsperWall += 1

                Dim newlist As List(Of View) = New List(Of View)

                ' The queue is rebuilt from the sorted walls, elevation first and then plan. This
                ' replaces the order in which views were collected.
                For k As Integer = 0 To cwclList.Count - 1
                    Dim cwcl As myCurtainWallClass = cwclList.ElementAt(k)
                    If cwcl.hasElev Then
                        newlist.Add(cwcl.ElevView)
                    End If
                    If cwcl.hasPlan Then
                        newlist.Add(cwcl.PlanView)

                    End If
                Next
                viewstoadd = newlist
                ' The bar is closed before placement, and returnSheets stops it being closed again
                ' further down.
                pbar.Close()
                returnSheets = True

                vp = placeViewsonSheets(viewstoadd, CWSettings.TitleBlock, CWSettings.pageWidth, CWSettings.pageHeight, numviewsperWall, CWSettings.xGap, CWSettings.yGap, CWSettings.ViewportType, CWSettings.SheetNumberingTemplate, CWSettings.SheetNameTemplate, , log, CWSettings.MaxDimSpaceAddedToViewport, cwclList)
                transStop(True)


                If tg.HasStarted And Not tg.HasEnded Then
                    transStop(True)

                    tg.Assimilate()
                End If
            End If

            ' The count summary built from uniqueWalls is copied to the clipboard.
            Clipboard.SetText(myGetCounts(uniqueWalls))

            If returnSheets = False Then pbar.Close()
            advancedErrorlogbox(log, "Creation Log")

            ' Sheets take priority over views for opening. A list of 40 or more is not opened; a
            ' message is shown instead. For example, 45 sheets shows "Too many Sheet views", and
            ' the views are not opened either.
            If ((Not vp Is Nothing AndAlso vp.Count > 0) Or (Not ob Is Nothing AndAlso ob.Count > 0)) Then
                If MsgBox("Open views?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    If vp IsNot Nothing AndAlso vp.Count > 0 AndAlso vp.Count < 40 Then
                        For Each v In vp
                            openView(v)
                        Next
                    ElseIf vp IsNot Nothing AndAlso vp.Count >= 40 Then
                        MsgBox("Too many Sheet views to open")
                    ElseIf ob IsNot Nothing AndAlso ob.Count > 0 AndAlso ob.Count < 40 Then
                        For Each v In ob
                            openView(v.Id)
                        Next
                    Else
                        If ob.Count >= 40 Then
                            MsgBox("Too many views to open")
                        End If

                    End If
                End If
            Else
                MsgBox("No views have been created.")

            End If

        End Using

        ' Runs after the Using block has disposed the progress form.
        Return ob
    End Function

End Class
