' Trims grids and levels in the active Revit view against a picked cutting curve, applies extent,
' bubble, propagation and 3D-maximising settings to the grids and levels in that view, and clips
' grids to a view's crop outline. Execute fills the shared fields and runs RunMain, which shows
' gridsForm and then either loops over pick-and-trim operations or makes a two-pass batch over
' grids and then levels. cropToViewcrop temporarily enlarges the crop and hides markers and grids
' that the enlargement alone reveals. It then trims grids through trimGridsinElevation or
' trimGridsToViewCrop, restores the original crop, and hides elevation markers and their views.
' Model changes are bracketed by Utils.transStart and Utils.transStop pairs, so each step closes
' its transaction before the next one opens.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection

''' <summary>
''' Manual transaction mode means the command opens and closes its own transactions, which it does
''' through the Utils helpers rather than Revit doing it around Execute.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class gridsAndLevels
    Implements IExternalCommand
    ''' <summary>
    ''' Shared so that helpers and later calls can reach the active UI document after Execute has
    ''' set it; it is overwritten on every run of the command.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData

    ''' <summary>
    ''' Entry point called by Revit. The context is initialised and the licence routine runs before
    ''' any dialog or pick, and a final transStop closes anything RunMain may have left open. The
    ''' result is Succeeded on every path that returns normally.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        ' Initialises the shared document context read by the MYactiveDoc and MYactiveUIDoc
        ' members used further down, so it must run before RunMain.
        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()

        RunMain()
        Dim treatAllFailuresAsWarnings As Boolean = True
        Dim forceTrans As Boolean = False
        Dim hasFailed As Boolean = False
        ' Passing True for treatAllFailuresAsWarnings with no forced commit matches how every
        ' other transaction in this class is closed, apart from the elevation trim and per-grid
        ' crop trim, which pass False.
        Utils.transStop(treatAllFailuresAsWarnings, forceTrans, hasFailed)
        Return Result.Succeeded
    End Function


    ''' <summary>
    ''' Drives the dialog. A trim button (cmdTrim or cmdTrim2D) starts an endless pick loop that
    ''' only leaves by jumping back to showForm when the user cancels. Any other OK button falls
    ''' through to the batch settings pass. Cancelling the dialog does nothing.
    ''' </summary>
    Sub RunMain()
        Dim v As View = Utils.setActiveView()

        ' Grids and levels are collected once, before the dialog opens, and reused by the batch
        ' pass however many times the dialog is shown again.
        Dim grids As List(Of Grid) = getGrids(v.Document, v.Id)
        Dim levels As List(Of Level) = getLevels(v.Document, v.Id)
        Dim gridsDialog As New gridsForm
' Target of the GoTo jumps made when a pick is cancelled or the picked cutter is unusable, so the
' dialog is shown again with the same grid and level lists.
showForm:
        If gridsDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' The button that closed the dialog is found from the form's ActiveControl name, so
            ' both trim buttons must return DialogResult.OK.
            If gridsDialog.ActiveControl.Name = gridsDialog.cmdTrim.Name Or gridsDialog.ActiveControl.Name = gridsDialog.cmdTrim2D.Name Then
                ' grow3d is True only for cmdTrim2D. Later it selects between changing only the
                ' view-specific end and also rewriting the model curve.
                Dim grow3d As Boolean = False
                If gridsDialog.ActiveControl.Name = gridsDialog.cmdTrim2D.Name Then
                    grow3d = True
                End If
                Do
                    ' First pick: the cutting curve. Returning Nothing (Esc) goes back to the
                    ' dialog rather than ending the command.
                    Dim gridLine As Reference = pickCurveDatum("Select line for intersection")
                    If gridLine Is Nothing Then GoTo showForm
                    Dim p As Element = myGetElement(gridLine.ElementId)
                    Dim cgridLine As CurveElement = TryCast(p, CurveElement)
                    Dim dpgridLine As DatumPlane = TryCast(p, DatumPlane)
                    ' The cutter must be either a curve element, which gives its GeometryCurve, or
                    ' a datum plane, which gives the first of its view-specific curves in this
                    ' view. Anything else returns to the dialog.
                    If cgridLine Is Nothing And dpgridLine Is Nothing Then GoTo showForm
                    Dim Lineh As Curve = Nothing
                    If cgridLine IsNot Nothing Then Lineh = cgridLine.GeometryCurve
                    If dpgridLine IsNot Nothing Then Lineh = dpgridLine.GetCurvesInView(DatumExtentType.ViewSpecific, v).First
                    If Lineh Is Nothing Then GoTo showForm
                    ' Second, inner loop: the same cutter trims any number of grids or levels in
                    ' turn. Esc leaves this loop and asks for a new cutter.
                    Do
                        Dim pickpointonElem As Reference = pickDatumPlane("Pick Grid/Level")

                        If pickpointonElem Is Nothing Then
                            Exit Do
                        End If
                        ' The pick's GlobalPoint tells which end of the datum the user clicked
                        ' near, and that end is the one cut off.
                        Dim clickpointpickB As XYZ = pickpointonElem.GlobalPoint
                        Dim clickedElem As Element = myGetElement(pickpointonElem.ElementId)
                        ' Implicit narrowing from Element to DatumPlane. The pick filter is what
                        ' limits the element to grids and levels.
                        Dim pickedPlane As DatumPlane = clickedElem
                        Dim curvesininview3dExtent As List(Of Curve) = Nothing
                        Dim curvesininview2dExtent As List(Of Curve) = Nothing
                        ' Only the first view-specific curve is used below. The model-extent list
                        ' read here is not used afterwards.
                        curvesininview3dExtent = pickedPlane.GetCurvesInView(DatumExtentType.Model, v)
                        curvesininview2dExtent = pickedPlane.GetCurvesInView(DatumExtentType.ViewSpecific, v)
                        Dim isArc As Boolean = False
                        If pickedPlane IsNot Nothing Then
                            Dim c1 As XYZ = curvesininview2dExtent(0).GetEndPoint(0)
                            Dim c2 As XYZ = curvesininview2dExtent(0).GetEndPoint(1)
                            Dim trimFirstPoint As Boolean = True
                            ' End chosen by distance to the click. For example, with End0 at
                            ' (0,0), End1 at (10,0) and a click at (2,0), the distances are 2 and
                            ' 8, so trimFirstPoint stays True: End0 is replaced by the
                            ' intersection and End1 is kept. Equal distances also trim End0.
                            If XYZMath.FindDistance(c1, clickpointpickB, False) > XYZMath.FindDistance(c2, clickpointpickB, False) Then
                                trimFirstPoint = False
                            Else
                                trimFirstPoint = True
                            End If
                            Dim ln As Line = TryCast(Lineh, Line)
                            Dim formerLine As Line = TryCast(curvesininview2dExtent(0), Line)
                            Dim ipoint As XYZ = Nothing
                            ' When both curves are lines, the 2D intersection is used with the
                            ' datum's End0 height. In a view whose up direction is world Z, such
                            ' as an elevation or section, the 3D intersection replaces it.
                            If ln IsNot Nothing And formerLine IsNot Nothing Then
                                Dim p2d As XYZ = XYZMath.intersectLines(curvesininview2dExtent(0), Lineh)
                                Dim p3d As XYZ = XYZMath.int3dLines(curvesininview2dExtent(0), Lineh, False)

                                If p2d IsNot Nothing Then ipoint = New XYZ(p2d.X, p2d.Y, c1.Z)

                                If nearlyequals(v.UpDirection, New XYZ(0, 0, 1)) Then ipoint = p3d
                            Else
                                ' For a non-line cutter or a non-line datum curve, the cutter is
                                ' first moved onto the datum's plane or height so that the curve
                                ' intersection routine can meet the two in 3D.
                                If TypeOf Lineh Is Arc Then
                                    Dim pickedArc As Arc = TryCast(Lineh, Arc)
                                    Dim center As XYZ = pickedArc.Center

                                    ' An arc cutter is translated by the offset from its centre to
                                    ' the point that XYZMath.intLineandplane returns for the view
                                    ' direction, the datum end c1 and a line through the centre
                                    ' along the view direction. This shifts the arc only along the
                                    ' view direction.
                                    Dim trans As Transform = Transform.CreateTranslation(XYZMath.intLineandplane(v.ViewDirection, c1, center, center.Add(v.ViewDirection)).Subtract(center))
                                    Lineh = pickedArc.CreateTransformed(trans)
                                ElseIf TypeOf Lineh Is Ellipse Then
                                    Dim el As Ellipse = TryCast(Lineh, Ellipse)
                                    ' Ellipses and splines are moved only vertically, so that
                                    ' their centre or first control point sits at the datum's End0
                                    ' height.
                                    Dim trans As Transform = Transform.CreateTranslation(New XYZ(0, 0, c1.Z - el.Center.Z))
                                    Lineh = el.CreateTransformed(trans)
                                ElseIf TypeOf Lineh Is HermiteSpline Then
                                    Dim el As HermiteSpline = TryCast(Lineh, HermiteSpline)
                                    Dim trans As Transform = Transform.CreateTranslation(New XYZ(0, 0, c1.Z - el.ControlPoints(0).Z))
                                    Lineh = el.CreateTransformed(trans)
                                ElseIf TypeOf Lineh Is NurbSpline Then
                                    Dim el As NurbSpline = TryCast(Lineh, NurbSpline)
                                    Dim trans As Transform = Transform.CreateTranslation(New XYZ(0, 0, c1.Z - el.CtrlPoints(0).Z))
                                    Lineh = el.CreateTransformed(trans)
                                End If
                                ' A straight datum curve is extended to an unbound line, so the
                                ' cutter can meet it beyond its current ends, which allows grids
                                ' to be lengthened as well as shortened. The click point guides
                                ' which intersection is picked.
                                Dim l As Line = TryCast(curvesininview2dExtent(0), Line)
                                If l IsNot Nothing Then
                                    Dim l2 As Line = Line.CreateUnbound(l.Origin, l.Direction)
                                    ipoint = XYZMath.intersectcurves(Lineh, l2, clickpointpickB)
                                End If
                                ' For an arc datum, the cutter is dropped or raised to the arc's
                                ' centre height, and isArc switches the rebuild below to arc
                                ' construction.
                                Dim a As Arc = TryCast(curvesininview2dExtent(0), Arc)
                                If a IsNot Nothing Then
                                    isArc = True

                                    Dim trans As Transform = Transform.CreateTranslation(New XYZ(0, 0, a.Center.Z - Lineh.GetEndPoint(0).Z))
                                    Lineh = Lineh.CreateTransformed(trans)
                                    ipoint = XYZMath.intersectcurves(Lineh, a, clickpointpickB)
                                End If
                            End If
                            ' A failed intersection skips this grid but keeps the loop running, so
                            ' the user can pick another grid with the same cutter.
                            If ipoint Is Nothing Then
                                MsgBox("Unable to find intersection. Make sure lines visually overlap.")
                                GoTo losertwo
                            End If


                            ' The new curve runs from the intersection to the kept end. The check
                            ' for an intersection lying on the kept end refuses to build a
                            ' zero-length curve.
                            Dim newVline As Curve = Nothing
                            If Not isArc Then
                                If trimFirstPoint Then
                                    If Not nearlyequals(ipoint, c2) Then
                                        newVline = Line.CreateBound(ipoint, c2)
                                    Else
                                        MsgBox("Unable to update item using calculated points.")
                                        GoTo losertwo
                                    End If
                                Else
                                    If Not nearlyequals(c1, ipoint) Then
                                        newVline = Line.CreateBound(c1, ipoint)
                                        'Create New Line firstpart
                                    Else
                                        MsgBox("Unable to update item using calculated points.")
                                        GoTo losertwo
                                    End If
                                End If
                            Else
                                'Create Arc To New Grid

                                Dim arv As Arc = curvesininview2dExtent(0)
                                ' Rebuilding an arc needs a third point on the old arc. It is
                                ' found by intersecting the arc with the unbound line from the
                                ' centre through the midpoint of the new chord, using the arc's
                                ' mid-parameter point to choose between the two crossings.
                                If trimFirstPoint Then
                                    If Not nearlyequals(ipoint, c2) Then

                                        newVline = Line.CreateBound(ipoint, c2)

                                        Dim m As XYZ = XYZMath.Midpoint(ipoint, c2)

                                        Dim cut2 As Line = Line.CreateUnbound(arv.Center, arv.Center.Subtract(m).Normalize)
                                        Dim ipthree As XYZ = XYZMath.intersectcurves(arv, cut2, arv.Evaluate(0.5, True))

                                        ' Arc.Create with two ends and a point on the arc keeps
                                        ' the original circle and spans only the part between the
                                        ' intersection and the kept end.
                                        newVline = Arc.Create(ipoint, c2, ipthree)

                                    Else
                                        MsgBox("Unable to update item using calculated points.")
                                        GoTo losertwo
                                    End If
                                Else
                                    If Not nearlyequals(c1, ipoint) Then
                                        newVline = Line.CreateBound(c1, ipoint)
                                        Dim m As XYZ = XYZMath.Midpoint(c1, ipoint)


                                        Dim cut2 As Line = Line.CreateUnbound(arv.Center, arv.Center.Subtract(m).Normalize)
                                        Dim ipthree As XYZ = XYZMath.intersectcurves(arv, cut2, arv.Evaluate(0.5, True))
                                        newVline = Arc.Create(c1, ipoint, ipthree)
                                    Else
                                        MsgBox("Unable to update item using calculated points.")
                                        GoTo losertwo

                                    End If
                                End If

                            End If


                            ' Both end extent types are read before the curve is set, so they can
                            ' be written back after SetCurveInView has changed the datum.
                            Utils.transStart("Updating grid")
                            Dim ss3d As DatumExtentType = pickedPlane.GetDatumExtentTypeInView(DatumEnds.End0, v)

                            Dim ss3dEnd As DatumExtentType = pickedPlane.GetDatumExtentTypeInView(DatumEnds.End1, v)
                            pickedPlane.SetCurveInView(DatumExtentType.ViewSpecific, v, newVline)
                            ' With cmdTrim2D, the trimmed end is made view-specific and the other
                            ' end gets its old extent type back, so only this view shows the new
                            ' end.
                            If grow3d Then
                                If trimFirstPoint Then
                                    pickedPlane.SetDatumExtentType(DatumEnds.End0, v, DatumExtentType.ViewSpecific)
                                    pickedPlane.SetDatumExtentType(DatumEnds.End1, v, ss3dEnd)
                                Else
                                    pickedPlane.SetDatumExtentType(DatumEnds.End0, v, ss3d)
                                    pickedPlane.SetDatumExtentType(DatumEnds.End1, v, DatumExtentType.ViewSpecific)
                                End If
                            Else
                                ' With cmdTrim, when either end was using 3D extents, the model
                                ' curve is also replaced and both end types are restored, so the
                                ' trim reaches other views that show the 3D extents.
                                If ss3d = DatumExtentType.Model Or ss3dEnd = DatumExtentType.Model Then
                                    pickedPlane.SetCurveInView(DatumExtentType.Model, v, newVline)
                                    pickedPlane.SetDatumExtentType(DatumEnds.End0, v, ss3d)
                                    pickedPlane.SetDatumExtentType(DatumEnds.End1, v, ss3dEnd)
                                End If
                            End If
                            Dim treatAllFailuresAsWarnings As Boolean = True
                            Dim forceTrans As Boolean = False
                            Dim hasFailed As Boolean = False
                            Utils.transStop(treatAllFailuresAsWarnings, forceTrans, hasFailed)
                        End If
losertwo:
                    Loop
                Loop
            End If

            ' wh takes the values 1 and 2: pass 1 handles grids when cbGrids is checked, and pass
            ' 2 handles levels when cbLevels is checked. An unchecked box or an empty list skips
            ' straight to skiprest, so no transaction is opened for that pass.
            Dim wh As Integer = 1
            Do
                Dim dpList As New List(Of DatumPlane)
                If wh = 1 Then
                    If gridsDialog.cbGrids.Checked = True Then
                        If grids.Count <> 0 Then
                            For Each l As DatumPlane In grids
                                dpList.Add(l)
                            Next
                        Else
                            GoTo skiprest
                        End If
                    Else
                        GoTo skiprest
                    End If
                Else
                    If gridsDialog.cbLevels.Checked = True Then
                        If levels.Count <> 0 Then
                            For Each l As DatumPlane In levels
                                dpList.Add(l)
                            Next
                        Else
                            GoTo skiprest
                        End If
                    Else
                        GoTo skiprest
                    End If
                End If
                ' One transaction per pass covers every datum in the list. The document is
                ' regenerated before it is closed.
                Utils.transStart("Update Datum Planes")
                For Each dplane As DatumPlane In dpList


                    ' Extent radio buttons: rbNoChange leaves the ends alone, rb3dExtent sets both
                    ' ends to Model, and any other choice sets both ends to ViewSpecific.
                    If Not gridsDialog.rbNoChange.Checked Then

                        Dim dem As DatumExtentType = DatumExtentType.ViewSpecific

                        If gridsDialog.rb3dExtent.Checked Then
                            dem = DatumExtentType.Model
                        End If
                        dplane.SetDatumExtentType(DatumEnds.End0, v, dem)
                        dplane.SetDatumExtentType(DatumEnds.End1, v, dem)
                    End If

                    ' Bubble radio buttons map End0 to left and End1 to right. Each show or hide
                    ' call has its own Try, so a datum that refuses one end still has the other
                    ' end set.
                    If Not gridsDialog.rbBubNoChange.Checked Then
                        If gridsDialog.rbNone.Checked Then
                            Try

                                dplane.HideBubbleInView(DatumEnds.End0, v)
                            Catch ex As Exception

                            End Try

                            Try
                                dplane.HideBubbleInView(DatumEnds.End1, v)
                            Catch ex As Exception

                            End Try

                        ElseIf gridsDialog.rbLeft.Checked Then
                            Try
                                dplane.ShowBubbleInView(DatumEnds.End0, v)
                            Catch ex As Exception

                            End Try

                            Try
                                dplane.HideBubbleInView(DatumEnds.End1, v)
                            Catch ex As Exception

                            End Try

                        ElseIf gridsDialog.rbRight.Checked Then
                            Try
                                dplane.HideBubbleInView(DatumEnds.End0, v)
                            Catch ex As Exception

                            End Try

                            Try
                                dplane.ShowBubbleInView(DatumEnds.End1, v)
                            Catch ex As Exception

                            End Try

                        ElseIf gridsDialog.rbBoth.Checked Then
                            Try
                                dplane.ShowBubbleInView(DatumEnds.End0, v)
                            Catch ex As Exception

                            End Try

                            Try
                                dplane.ShowBubbleInView(DatumEnds.End1, v)
                            Catch ex As Exception

                            End Try
                        End If
                    End If

                    ' Propagation copies this view's extents to every view the datum reports as
                    ' eligible. It runs before the maximise step, so propagated views receive the
                    ' state as it was before maximising.
                    If gridsDialog.cbProp.Checked Then
                        Dim viewlist As ISet(Of ElementId) = dplane.GetPropagationViews(v)
                        Dim vList As New List(Of View)
                        For Each item As ElementId In viewlist
                            vList.Add(TryCast(myGetElement(item), View))
                        Next
                        dplane.PropagateToViews(v, viewlist)
                    End If
                    ' Maximising sets both ends to 3D first, then extends the 3D extents. This
                    ' overrides whatever extent radio button was chosen above.
                    If gridsDialog.cbMax.Checked Then

                        Dim dem As DatumExtentType = Autodesk.Revit.DB.DatumExtentType.Model
                        dplane.SetDatumExtentType(DatumEnds.End0, v, dem)
                        dplane.SetDatumExtentType(DatumEnds.End1, v, dem)

                        dplane.Maximize3DExtents()
                    End If

                Next
                ' Regenerate is called inside the open transaction, so the changes are applied to
                ' the model before transStop closes it.
                v.Document.Regenerate()
                Dim treatAllFailuresAsWarnings As Boolean = True
                Dim forceTrans As Boolean = False
                Dim hasFailed As Boolean = False
                Utils.transStop(treatAllFailuresAsWarnings, forceTrans, hasFailed)
' skiprest only advances the pass counter. The loop ends after pass 2.
skiprest:
                wh = wh + 1
            Loop While wh < 3

            ' The view is refreshed once, after both passes, rather than after each datum.
            MYactiveUIDoc.uidoc.RefreshActiveView()

        End If
    End Sub

    ''' <summary>
    ''' Clips a view's grids to its crop outline and hides annotation that lies far outside it. It
    ''' returns False only when no view is given; every other path returns True. If the document was
    ''' already modifiable on entry, a transaction is reopened before returning, so the caller still
    ''' has one open.
    ''' </summary>
    Shared Function cropToViewcrop(Optional v As View = Nothing) As Boolean
        Dim s As Boolean = False
        Dim width As Double
        Dim height As Double

        Dim maxsize As Double

        If v Is Nothing Then
            Return False
        End If

        ' Recorded before any transaction is opened or closed here, so the end of the method can
        ' tell whether the caller expects a transaction to be open.
        Dim needSideTran As Boolean = v.Document.IsModifiable
        Dim viewCropM As ViewCropRegionShapeManager = v.GetCropRegionShapeManager()

        ' Only the first crop loop is used, both to build the enlarged crops and to restore the
        ' crop afterwards.
        Dim listLooper As CurveLoop = viewCropM.GetCropShape().First


        ' Elements of a single built-in category, collected in this view, are the candidates for
        ' hiding below.
        Dim elemsonSheet As List(Of Element) = getViewSectionsMarkersInView(v.Document, v.Id)
        Dim midptCrop As XYZ = Nothing

        ' Elevations and sections measure their crop through a box taken from the section view,
        ' and plans use the CropBox directly. Both give a height, a width and a middle point.
        If isElev(v) Then
            Dim viewS As ViewSection = TryCast(v, ViewSection)
            If viewS IsNot Nothing Then
                Dim BB As BoundingBoxXYZ = getElevSectViewAsBoundingBox(viewS)

                height = myBBHeight(BB, (Not isElev(v)))
                width = myBBWidth(BB, (Not isElev(v)))

                midptCrop = myViewMidPtandBB(viewS)
            End If
        Else
            Dim BB As BoundingBoxXYZ = v.CropBox

            height = myBBHeight(BB, (Not isElev(v)))
            width = myBBWidth(BB, (Not isElev(v)))

            midptCrop = myMidPoint(BB)
        End If

        ' maxsize is the larger side of the crop, and it sets the hiding thresholds. For example,
        ' a 40 by 30 crop gives maxsize 40. An element is then hidden when its larger side is over
        ' 80, when (in elevation) its middle is more than 80 above or below the crop middle, or
        ' when (in plan) its middle is more than 40 from the crop middle.
        maxsize = Math.Max(height, width)
        Dim badItems As New List(Of ElementId)
        For Each ef As Element In elemsonSheet
            Dim bbSect As BoundingBoxXYZ = ef.BoundingBox(v)

            ' An element with no bounding box in this view is always hidden.
            If bbSect Is Nothing Then
                badItems.Add(ef.Id)
            Else
                Dim bbHeight As Double = myBBHeight(bbSect, (Not isElev(v)))
                Dim bbwidth As Double = myBBWidth(bbSect, (Not isElev(v)))
                Dim maxSectSize As Double = Math.Max(bbwidth, bbHeight)
                If maxSectSize > maxsize * 2 Then
                    badItems.Add(ef.Id)
                Else
                    If isElev(v) Then
                        If Math.Abs(midptCrop.Z - myMidPoint(bbSect).Z) > maxsize * 2 Then
                            badItems.Add(ef.Id)
                        End If
                    Else
                        Dim ddp As Double = (XYZMath.FindDistance(myMidPoint(bbSect), midptCrop, True))
                        If ddp > maxsize Then
                            badItems.Add(ef.Id)
                        End If
                    End If
                End If
                ' The element's "View Name" parameter is read through Utils.GetSetParVal, with
                ' "NotSet" passed as the second argument.
                Dim pp As String = Utils.GetSetParVal(ef, "View Name", "NotSet")

                If pp = Nothing Then badItems.Add(ef.Id)
            End If
        Next
        ' Hiding happens in its own transaction, and only when something qualifies.
        If badItems.Count > 0 Then

            Utils.transStart("Hide Sects")
            v.HideElements(badItems)
            Dim treatAllFailuresAsWarnings As Boolean = True
            Dim forceTrans As Boolean = False
            Dim hasFailed As Boolean = False
            Utils.transStop(treatAllFailuresAsWarnings, forceTrans, hasFailed)
        End If

        ' Grids visible under the original crop, taken before the crop is enlarged. This list is
        ' both the set that gets trimmed and the reference for hiding newly exposed grids.
        Dim grids As List(Of Grid) = getGrids(v.Document, v.Id)

        Dim l1 As CurveLoop = listLooper

        ' Two enlargements of the same loop: one unit for the trimming edges in elevation, and two
        ' units for the temporary crop. The grids are therefore trimmed inside the temporary crop.
        Dim linelist As List(Of Curve) = faceUtils.curveloopAscurveList(curveloopGrow(l1, 1, False, False, False))
        Dim cropShapeLoop As CurveLoop = listLooper
        Dim llpp As CurveLoop = curveloopGrow(cropShapeLoop, 2, False, False, False)

        Utils.transStart("Recrop")

        linelist = faceUtils.curveloopAscurveList(curveloopGrow(l1, 1, False, False, False))
        ' The enlarged crop is applied so that grids near the border are included when the grids
        ' are collected again below.
        viewCropM.SetCropShape(llpp)

        Dim treatAllFailuresAsWarnings2 As Boolean = True
        Dim forceTrans2 As Boolean = False
        Dim hasFailed2 As Boolean = False
        Utils.transStop(treatAllFailuresAsWarnings2, forceTrans2, hasFailed2)

        ' Grids seen after enlarging are compared by id with the earlier list. Those that only the
        ' larger crop shows are hidden, so trimming does not bring new grids into the final view.
        Dim origgrids As List(Of Grid) = getGrids(v.Document, v.Id)
        Dim hideGrids As New List(Of ElementId)
        For Each g As Grid In origgrids
            Dim found As Boolean = False
            For Each g2 As Grid In grids
                If g.Id.IntegerValue = g2.Id.IntegerValue Then
                    found = True
                    Exit For
                End If
            Next
            If found = False Then hideGrids.Add(g.Id)
        Next

        If hideGrids.Count > 0 Then

            Utils.transStart("Hide Grids")
            v.HideElements(hideGrids)
            Dim treatAllFailuresAsWarnings As Boolean = True
            Dim forceTrans As Boolean = False
            Dim hasFailed As Boolean = False
            Utils.transStop(treatAllFailuresAsWarnings, forceTrans, hasFailed)
        End If

        ' Elevations trim every grid against each lengthened edge of the one-unit outline inside
        ' one transaction, which is closed with treatAllFailuresAsWarnings False. Other views use
        ' the crop-based routine, which manages its own transactions.
        If isElev(v) Then
            Utils.transStart("TrimGrids")

            For Each c1 As Curve In linelist
                trimGridsinElevation(v, myGrowLine(c1), Nothing, grids)
            Next
            Dim treatAllFailuresAsWarnings As Boolean = False
            Dim forceTrans As Boolean = False
            Dim hasFailed As Boolean = False
            Utils.transStop(treatAllFailuresAsWarnings, forceTrans, hasFailed)
        Else

            ' This runs while the crop is still the enlarged one, and that routine starts from the
            ' current crop shape. Its outline is therefore pulled in one unit from the enlarged
            ' crop, which leaves it one unit outside the original.
            trimGridsToViewCrop(v, cropOffset:=-1)

        End If

        ' The original first loop is put back, undoing the two-unit enlargement. The trimmed grid
        ' ends stay one unit outside it.
        Utils.transStart("reset Crop")

        viewCropM.SetCropShape(listLooper)
        Dim treatAllFailuresAsWarnings3 As Boolean = True
        Dim forceTrans3 As Boolean = False
        Dim hasFailed3 As Boolean = False
        Utils.transStop(treatAllFailuresAsWarnings3, forceTrans3, hasFailed3)
        ' Only when the caller had a transaction open on entry is a new one started, so the
        ' calling code can carry on editing.
        If needSideTran = True Then

            Utils.transStart("Grid Trim Restart")

        End If

        ' Elevation markers in the view are hidden together with the views they host.
        Dim revSect As List(Of Element) = getElevationMarkers(v.Document, v.Id)
        Dim viewsToHide As New List(Of ElementId)

        If revSect.Count > 0 Then
            For Each s2 As ElevationMarker In revSect
                If s2 IsNot Nothing Then

                    Dim allIDs As New List(Of ElementId)
                    ' An elevation marker has slots 0 to 3. Empty slots return the invalid id,
                    ' whose integer value is -1, and these are skipped.
                    For i As Integer = 0 To 3
                        Dim tt As ElementId = s2.GetViewId(i)
                        If tt IsNot Nothing Then
                            If Not tt.IntegerValue.Equals(-1) Then viewsToHide.Add(tt)
                        End If
                    Next
                End If
            Next

            ' The markers and their hosted views are hidden in one transaction, which is opened
            ' only when at least one marker exists.
            Utils.transStart("Hide Elements Outside Views")

            If revSect.Count > 0 Then v.HideElements(myToIdList(revSect))
            If viewsToHide.Count > 0 Then v.HideElements(viewsToHide)
            Dim treatAllFailuresAsWarnings As Boolean = True
            Dim forceTrans As Boolean = False
            Dim hasFailed As Boolean = False
            Utils.transStop(treatAllFailuresAsWarnings, forceTrans, hasFailed)
        End If

        s = True
        Return s
    End Function

    ''' <summary>
    ''' Returns every ElevationMarker visible in the given view, or every one in the document when
    ''' viewID is Nothing. A Nothing document falls back to the active document.
    ''' </summary>
    Shared Function getElevationMarkers(doc As Document, viewID As ElementId) As List(Of Element)

        If doc Is Nothing Then doc = MYactiveDoc.doc

        Dim filt As ElementClassFilter = New ElementClassFilter(GetType(ElevationMarker))

        Dim col As FilteredElementCollector = New FilteredElementCollector(doc)
        ' A collector built with a view id returns only elements visible in that view, so it
        ' replaces the document-wide collector.
        If Not viewID Is Nothing Then
            col = New FilteredElementCollector(doc, viewID)
        End If
        col.WherePasses(filt)

        Dim iter As FilteredElementIterator = col.GetElementIterator()

        iter.Reset()

        ' iterate elements
        iter.Reset()
        Dim ef As ElevationMarker
        Dim eltList As List(Of ElementId) = New List(Of ElementId)()
        Dim eltListel As List(Of Element) = New List(Of Element)()
        ' The class filter already limits results to elevation markers. TryCast still guards
        ' against Nothing before each one is added.
        While (iter.MoveNext())
            ef = TryCast(iter.Current, ElevationMarker)

            If ef IsNot Nothing Then
                eltList.Add(ef.Id)
                eltListel.Add(ef)
            End If
        End While
        Return eltListel
    End Function

    ''' <summary>
    ''' Collects grids through Utils.getAllInstancesOfType, filtered by viewId when one is given.
    ''' Each returned element is cast to Grid as it is copied into the typed list.
    ''' </summary>
    Shared Function getGrids(Optional localdoc As Document = Nothing, Optional viewId As ElementId = Nothing) As List(Of Grid)
        Dim grids As List(Of Element) = Utils.getAllInstancesOfType(GetType(Grid), viewId)
        Dim vg As New List(Of Grid)
        For Each ff As Grid In grids
            vg.Add(ff)
        Next
        Return vg
    End Function


    ''' <summary>
    ''' Resolves the view element from viewId in localdoc, then returns the instances of one
    ''' built-in category that Utils.getAllofCategoryInstances finds for it.
    ''' </summary>
    Shared Function getViewSectionsMarkersInView(Optional localdoc As Document = Nothing, Optional viewId As ElementId = Nothing) As List(Of Element)
        Return Utils.getAllofCategoryInstances(CType(-2000278, BuiltInCategory), False, myGetElement(viewId, localdoc))

    End Function

    ''' <summary>
    ''' Same pattern as getGrids, for levels. Each element is cast to Level while it is copied.
    ''' </summary>
    Function getLevels(Optional localdoc As Document = Nothing, Optional viewId As ElementId = Nothing) As List(Of Level)
        Dim grids As List(Of Element) = Utils.getAllInstancesOfType(GetType(Level), viewId)
        Dim vg As New List(Of Level)
        For Each ff As Level In grids
            vg.Add(ff)
        Next
        Return vg
    End Function
    ''' <summary>
    ''' Prompts for one element accepted by anyCurveDatumSelectionFilter. Esc raises
    ''' OperationCanceledException, which becomes Nothing and is the cancel signal callers test for.
    ''' Other exceptions are not caught.
    ''' </summary>
    Public Function pickCurveDatum(Optional mes1 As String = "Select Line") As Reference
        Dim gridlineRef As Reference = Nothing
        Try
            gridlineRef = MYactiveUIDoc.uidoc.Selection.PickObject(ObjectType.Element, New anyCurveDatumSelectionFilter, mes1)
        Catch ex As Autodesk.Revit.Exceptions.OperationCanceledException
            Return Nothing
        End Try
        Return gridlineRef
    End Function
    ''' <summary>
    ''' Prompts for one element accepted by anyDatumPlaneFilter. The returned Reference carries the
    ''' GlobalPoint that RunMain uses to choose which end to trim. Cancelling returns Nothing.
    ''' </summary>
    Public Function pickDatumPlane(Optional mes1 As String = "Pick Grid/Level") As Reference
        Dim pickpointElemA As Reference = Nothing
        Try
            pickpointElemA = MYactiveUIDoc.uidoc.Selection.PickObject(ObjectType.Element, New anyDatumPlaneFilter, mes1)
        Catch ex As Autodesk.Revit.Exceptions.OperationCanceledException
            Return Nothing
        End Try
        Return pickpointElemA
    End Function

    ''' <summary>
    ''' Trims each grid in an elevation or section view against one cutting curve, choosing the end
    ''' to cut by heights instead of a click. Each grid is edited in its own transaction, and a grid
    ''' whose curve cannot be computed is skipped. The dp argument is overwritten by the loop
    ''' variable.
    ''' </summary>
    Shared Sub trimGridsinElevation(av As View, curve As Curve, Optional dp As DatumPlane = Nothing, Optional grids As List(Of Grid) = Nothing)
        ' With no list supplied, the grids visible in the view are used. An empty list returns at
        ' once, so no transaction is opened.
        If grids Is Nothing Then grids = getGrids(av.Document, av.Id)
        If grids.Count = 0 Then Exit Sub
        ' The middle of the crop box taken to world coordinates, whose Z is compared below with
        ' the world Z of grid ends.
        Dim iHeightMid As Double = mymidpointtransformed(av.CropBox).Z
        ' needTrans stays True throughout, so each update makes the trimmed end view-specific and
        ' restores the other end.
        Dim needTrans As Boolean = True
        Dim c1 As Curve = curve
        If c1 IsNot Nothing Then

            ' c1 may be replaced by a moved copy inside this loop. Later grids then start from the
            ' moved curve, not from the original argument.
            For Each dp In grids
                Dim OGdatumPlane As DatumPlane = dp
                Dim sttr As String = dp.Name
                Dim curvesin3d As List(Of Curve) = OGdatumPlane.GetCurvesInView(DatumExtentType.Model, av)
                Dim curvesininview As List(Of Curve) = OGdatumPlane.GetCurvesInView(DatumExtentType.ViewSpecific, av)
                ' Grids with no view-specific curve here are skipped.
                If curvesininview.Count = 0 Then Continue For
                Dim ln As Line = TryCast(c1, Line)
                Dim formerLine As Line = TryCast(curvesininview(0), Line)
                ' A straight cutter running parallel to a straight grid, within 0.001 on
                ' direction, cannot meet it, so that grid is skipped.
                If ln IsNot Nothing AndAlso formerLine IsNot Nothing AndAlso ln.Direction.nearlyequals(formerLine.Direction, 0.001, False, True) Then Continue For

                Dim trimFirstPoint As Boolean = True
                Dim angl As Boolean = False
                If OGdatumPlane IsNot Nothing Then
                    If curvesininview IsNot Nothing Then
                        If curvesininview.Count > 0 Then
                            Dim c2 As XYZ = curvesininview(0).GetEndPoint(0)
                            Dim c3 As XYZ = curvesininview(0).GetEndPoint(1)
                            Dim zNEW As XYZ = c1.GetEndPoint(0)
                            Dim z0 As Double = c2.Z
                            Dim z1 As Double = c3.Z

                            ' ain means both ends are at or below the crop middle, and aout means
                            ' both are at or above it. third means End0 is higher than End1.
                            Dim ain As Boolean = ((c2.Z <= iHeightMid) And (c3.Z <= iHeightMid))
                            Dim aout As Boolean = ((z0 >= iHeightMid) And (z1 >= iHeightMid))

                            Dim third As Boolean = (c2.Z > c3.Z)
                            Dim d As Double = c3.Z
                            Dim u As Double = c2.Z
                            ' For a grid lying wholly on one side of the middle, the end nearer
                            ' the middle is trimmed. Below the middle that is the higher end, and
                            ' above it the lower end.
                            If ain Then
                                If third Then
                                    trimFirstPoint = True

                                Else
                                    trimFirstPoint = False

                                End If
                            ElseIf aout Then
                                If third Then
                                    trimFirstPoint = False

                                Else
                                    trimFirstPoint = True

                                End If
                            Else

                                ' For a grid spanning the middle, the cutter's first endpoint
                                ' height decides: a cutter above the middle trims the higher end,
                                ' and one below trims the lower end. If the heights are equal,
                                ' trimFirstPoint keeps its default of True.
                                If iHeightMid > zNEW.Z Then
                                    If third Then
                                        trimFirstPoint = False

                                    Else
                                        trimFirstPoint = True

                                    End If
                                ElseIf iHeightMid < zNEW.Z Then
                                    If third Then
                                        trimFirstPoint = True

                                    Else
                                        trimFirstPoint = False

                                    End If
                                End If

                            End If

                            ' As in RunMain, except that the 2D result takes the cutter's height,
                            ' the 3D result replaces it only when one exists, and a failure skips
                            ' the grid without a message.
                            Dim ipoint As XYZ = Nothing
                            If ln IsNot Nothing And formerLine IsNot Nothing Then
                                Dim p2d As XYZ = XYZMath.intersectLines(curvesininview(0), c1)
                                Dim p3d As XYZ = XYZMath.int3dLines(curvesininview(0), c1, False)
                                If p2d IsNot Nothing Then
                                    ipoint = New XYZ(p2d.X, p2d.Y, zNEW.Z)
                                End If

                                If nearlyequals(av.UpDirection, New XYZ(0, 0, 1)) Then
                                    If p3d IsNot Nothing Then ipoint = p3d
                                End If
                                If ipoint Is Nothing Then

                                    Continue For
                                End If
                            Else
                                ' Non-line cutters are moved onto the grid exactly as in RunMain,
                                ' using the grid's End0 (c2 here) as the reference, and the
                                ' cutter's first endpoint guides the intersection.
                                If TypeOf c1 Is Arc Then
                                    Dim cropArc As Arc = TryCast(c1, Arc)
                                    Dim center As XYZ = cropArc.Center

                                    Dim trans As Transform = Transform.CreateTranslation(XYZMath.intLineandplane(av.ViewDirection, c2, center, center.Add(av.ViewDirection)).Subtract(center))
                                    c1 = cropArc.CreateTransformed(trans)
                                ElseIf TypeOf c1 Is Ellipse Then
                                    Dim el As Ellipse = TryCast(c1, Ellipse)
                                    Dim trans As Transform = Transform.CreateTranslation(New XYZ(0, 0, c2.Z - el.Center.Z))
                                    c1 = el.CreateTransformed(trans)
                                ElseIf TypeOf c1 Is HermiteSpline Then
                                    Dim el As HermiteSpline = TryCast(c1, HermiteSpline)
                                    Dim trans As Transform = Transform.CreateTranslation(New XYZ(0, 0, c2.Z - el.ControlPoints(0).Z))
                                    c1 = el.CreateTransformed(trans)
                                ElseIf TypeOf c1 Is NurbSpline Then
                                    Dim el As NurbSpline = TryCast(c1, NurbSpline)
                                    Dim trans As Transform = Transform.CreateTranslation(New XYZ(0, 0, c2.Z - el.CtrlPoints(0).Z))
                                    c1 = el.CreateTransformed(trans)
                                End If
                                Dim l As Line = TryCast(curvesininview(0), Line)
                                If l IsNot Nothing Then
                                    Dim l2 As Line = Line.CreateUnbound(l.Origin, l.Direction)
                                    ipoint = XYZMath.intersectcurves(c1, l2, zNEW)
                                End If
                                Dim a As Arc = TryCast(curvesininview(0), Arc)
                                ' angl marks an arc grid, so the rebuild below constructs an arc
                                ' through a third point instead of a line.
                                If a IsNot Nothing Then
                                    angl = True

                                    Dim trans As Transform = Transform.CreateTranslation(New XYZ(0, 0, a.Center.Z - c1.GetEndPoint(0).Z))
                                    c1 = c1.CreateTransformed(trans)
                                    ipoint = XYZMath.intersectcurves(c1, a, zNEW)
                                End If
                                If ipoint Is Nothing Then
                                    MsgBox("Unable to find intersection. Make sure lines visually overlap.")
                                    Continue For
                                End If
                            End If


                            Dim newVline As Curve = Nothing
                            If Not angl Then
                                If trimFirstPoint Then
                                    If Not nearlyequals(ipoint, c3) Then
                                        ' A grid wholly above or below the middle does not end at
                                        ' the cutter. Its new end is placed at the crop middle
                                        ' height, plus one unit toward the cut side. For example,
                                        ' a vertical grid from Z 0 (kept) to Z 10, with a middle
                                        ' at 20, gets a new end at Z 21.
                                        If ain Or aout Then
                                            Dim dirv1 As XYZ = ipoint.Subtract(c3).Normalize()

                                            ipoint = mySetZ(ipoint, iHeightMid).Add(dirv1)
                                        End If
                                        newVline = Line.CreateBound(ipoint, c3)
                                    Else
                                        MsgBox("Unable to update item using calculated points.")
                                        Continue For
                                    End If
                                Else
                                    If Not nearlyequals(c2, ipoint) Then
                                        If ain Or aout Then
                                            Dim dirv1 As XYZ = ipoint.Subtract(c2).Normalize()

                                            ipoint = mySetZ(ipoint, iHeightMid).Add(dirv1)
                                        End If
                                        newVline = Line.CreateBound(c2, ipoint)
                                        'Create New Line firstpart
                                    Else
                                        MsgBox("Unable to update item using calculated points.")
                                        Continue For
                                    End If
                                End If
                            Else
                                'Create Arc To New Grid

                                Dim arv As Arc = curvesininview(0)
                                ' The arc rebuild uses the same centre-through-chord-midpoint
                                ' construction as RunMain to find a third point on the old arc.
                                If trimFirstPoint Then
                                    If Not nearlyequals(ipoint, c3) Then

                                        newVline = Line.CreateBound(ipoint, c3)

                                        Dim m As XYZ = XYZMath.Midpoint(ipoint, c3)

                                        Dim cut2 As Line = Line.CreateUnbound(arv.Center, arv.Center.Subtract(m).Normalize)
                                        Dim ipthree As XYZ = XYZMath.intersectcurves(arv, cut2, arv.Evaluate(0.5, True))

                                        newVline = Arc.Create(ipoint, c3, ipthree)

                                    Else
                                        MsgBox("Unable to update item using calculated points.")
                                        Continue For
                                    End If
                                Else
                                    If Not nearlyequals(c2, ipoint) Then
                                        newVline = Line.CreateBound(c2, ipoint)
                                        Dim m As XYZ = XYZMath.Midpoint(c2, ipoint)


                                        Dim cut2 As Line = Line.CreateUnbound(arv.Center, arv.Center.Subtract(m).Normalize)
                                        Dim ipthree As XYZ = XYZMath.intersectcurves(arv, cut2, arv.Evaluate(0.5, True))
                                        newVline = Arc.Create(c2, ipoint, ipthree)
                                    Else
                                        MsgBox("Unable to update item using calculated points.")
                                        Continue For

                                    End If
                                End If

                            End If


                            ' Extent types are read before the curve changes, then written back
                            ' after it, as in RunMain.
                            Utils.transStart("Updating grid")
                            Dim ss3d As DatumExtentType = OGdatumPlane.GetDatumExtentTypeInView(DatumEnds.End0, av)

                            Dim ss3dEnd As DatumExtentType = OGdatumPlane.GetDatumExtentTypeInView(DatumEnds.End1, av)
                            ' Failures while setting the curve or extents are swallowed, but the
                            ' transaction is still closed below, so one bad grid does not stop the
                            ' rest.
                            Try
                                OGdatumPlane.SetCurveInView(DatumExtentType.ViewSpecific, av, newVline)
                                If needTrans Then
                                    If trimFirstPoint Then
                                        OGdatumPlane.SetDatumExtentType(DatumEnds.End0, av, DatumExtentType.ViewSpecific)
                                        OGdatumPlane.SetDatumExtentType(DatumEnds.End1, av, ss3dEnd)
                                    Else
                                        OGdatumPlane.SetDatumExtentType(DatumEnds.End0, av, ss3d)
                                        OGdatumPlane.SetDatumExtentType(DatumEnds.End1, av, DatumExtentType.ViewSpecific)
                                    End If
                                Else
                                    If ss3d = DatumExtentType.Model Or ss3dEnd = DatumExtentType.Model Then

                                        OGdatumPlane.SetCurveInView(DatumExtentType.Model, av, newVline)
                                        OGdatumPlane.SetDatumExtentType(DatumEnds.End0, av, ss3d)
                                        OGdatumPlane.SetDatumExtentType(DatumEnds.End1, av, ss3dEnd)
                                    End If
                                End If
                            Catch ex As Exception

                            End Try

                            Dim treatAllFailuresAsWarnings1 As Boolean = True
                            Dim forceTrans1 As Boolean = False
                            Dim hasFailed1 As Boolean = False
                            Utils.transStop(treatAllFailuresAsWarnings1, forceTrans1, hasFailed1)
                        End If
                    End If
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Trims each grid's view-specific curves to the view's crop outline, grown by cropOffset or
    ''' pulled in when cropOffset is negative. A curve is changed only when it crosses the outline
    ''' exactly twice.
    ''' </summary>
    Shared Sub trimGridsToViewCrop(av As View, Optional dp As DatumPlane = Nothing _
                                   , Optional grids As List(Of Grid) = Nothing _
                                   , Optional cropOffset As Double = 1)
        ' With no grids, execution jumps to the end label, so no transaction is opened.
        If grids Is Nothing Then grids = getGrids(av.Document, av.Id)
        If grids.Count = 0 Then GoTo l1
        ' The crop box middle serves as the intersection hint, moved to each curve's height.
        Dim mid As XYZ = myMidPoint(av.CropBox)
        Dim viewCropM As ViewCropRegionShapeManager = av.GetCropRegionShapeManager()

        Dim ddd As Boolean = False
        ' The crop outline is grown by cropOffset, default 1, or pulled in where it is negative, and split into
        ' separate edge curves.
        Dim linelistC As List(Of Curve) = faceUtils.curveloopAscurveList(curveloopGrow(viewCropM.GetCropShape().First, Math.Abs(cropOffset), cropOffset < 0, ddd, True))


        ' Each grid gets its own transaction. It is opened before its curves are processed and
        ' closed after them.
        For Each dp In grids
            Dim OGdatumPlane As DatumPlane = dp

            Dim curvesin3d As List(Of Curve) = OGdatumPlane.GetCurvesInView(DatumExtentType.Model, av)
            Dim curvesininview As List(Of Curve) = OGdatumPlane.GetCurvesInView(DatumExtentType.ViewSpecific, av)
            Utils.transStart("ZentaDex")

            For Each c1 As Curve In curvesininview
                ' Outline edges are moved to the height of the curve's first endpoint before
                ' intersecting, because the outline and the grid may lie at different heights.
                Dim intersectZ As Double = c1.GetEndPoint(0).Z
                Dim intersectlist As New List(Of XYZ)
                For Each c2 As Curve In linelistC
                    Dim c2p As Curve = myLineUsingZ(c2, intersectZ)
                    Dim tplane As XYZ = XYZMath.intersectcurves(c2p, c1, mySetZ(mid, intersectZ))
                    If tplane IsNot Nothing Then intersectlist.Add(tplane)
                Next
                ' Exactly two crossings are treated as entry and exit through the outline. A curve
                ' with more or fewer crossings keeps its current shape.
                If intersectlist.Count = 2 Then
                    Dim m As XYZ
                    Dim dirv1 As XYZ
                    Dim dirv2 As XYZ
                    Dim newLine As Line
                    ' A straight grid becomes the bounded line between the two crossings, in the
                    ' order the outline edges produced them.
                    Dim ln As Line = TryCast(c1, Line)
                    If ln IsNot Nothing Then
                        m = XYZMath.Midpoint(intersectlist(0), intersectlist(1))
                        dirv1 = intersectlist(0).Subtract(m).Normalize
                        dirv2 = intersectlist(1)
                        newLine = Line.CreateBound(intersectlist(0), dirv2)
                        OGdatumPlane.SetCurveInView(DatumExtentType.ViewSpecific, av, newLine)
                    End If

                    ' An arc grid becomes an arc through both crossings and the point where the
                    ' line from the centre through their midpoint meets the old arc, which keeps
                    ' the new arc on the original circle.
                    Dim ar As Arc = TryCast(c1, Arc)
                    If ar IsNot Nothing Then

                        Dim c As XYZ = ar.Center
                        Dim m2 As XYZ = XYZMath.Midpoint(intersectlist(0), intersectlist(1))
                        Dim dirv3arc As Line = Line.CreateUnbound(c, m2.Subtract(c))
                        Dim ml As XYZ = XYZMath.intersectcurves(ar, dirv3arc, m2)
                        Dim newArc As Arc = Nothing

                        ' If Arc.Create throws, for example because the three points are collinear
                        ' or coincide, newArc stays Nothing and the grid is left as it was.
                        Try
                            newArc = Arc.Create(intersectlist(0), intersectlist(1), ml)


                        Catch ex As Exception

                            'do nothing
                        End Try
                        If newArc IsNot Nothing Then
                            OGdatumPlane.SetCurveInView(DatumExtentType.ViewSpecific, av, newArc)
                            Dim treatAllFailuresAsWarnings As Boolean = True
                            Dim forceTrans As Boolean = False
                            Dim hasFailed As Boolean = False
                            ' The transaction is closed here so that the stored curve can be read
                            ' back. Revit may keep either span of the circle through the two
                            ' crossings.
                            Utils.transStop(treatAllFailuresAsWarnings, forceTrans, hasFailed)
                            Dim newArcAr As List(Of Curve) = OGdatumPlane.GetCurvesInView(DatumExtentType.ViewSpecific, av)
                            For Each arcCurve As Curve In newArcAr
                                Dim ar2 As Arc = TryCast(arcCurve, Arc)
                                If ar2 IsNot Nothing Then
                                    If ar2.Center.nearlyequals(newArc.Center, 0.001) AndAlso
                                        ar2.Radius.nearlyequals(newArc.Radius, 0.00000001) Then
                                        ' A stored arc on the same circle that is longer than the
                                        ' original means the other span was kept. The reversed arc
                                        ' is then set in a new transaction, which the per-grid
                                        ' transStop below closes.
                                        If ar2.ApproximateLength > ar.ApproximateLength Then
                                            Dim newArcReverse As Curve = newArc.CreateReversed

                                            Utils.transStart("ZentaDex")
                                            OGdatumPlane.SetCurveInView(DatumExtentType.ViewSpecific, av, newArcReverse)


                                        End If
                                    End If
                                End If
                            Next
                        End If

                    End If

                End If
            Next
            ' The per-grid transaction is closed with treatAllFailuresAsWarnings False, unlike the
            ' True used after the arc update above.
            Dim treatAllFailuresAsWarnings11 As Boolean = False
            Dim forceTrans11 As Boolean = False
            Dim hasFailed1 As Boolean = False
            Utils.transStop(treatAllFailuresAsWarnings11, forceTrans11, hasFailed1)
        Next
' Reached directly when there are no grids, or after every grid has been processed.
l1:
    End Sub

End Class
