' Builds plan rectangles around walls and creates wall elevation views cropped to the wall.
' wallinPlanasCurveLoop turns a wall's location line, or the chord of an arc wall, into a
' four-corner plan loop padded along and across the wall. makeElev places a four-way elevation
' marker in a plan view and turns it until an elevation looks along the wall's facing direction.
' It then crops that view to the wall face found in the view's geometry, falling back to a loop
' built from face segments or to a stretched copy of the default crop. makeElev must be entered
' inside an open transaction, which it stops and restarts through transStart/transStop; whether
' one is still open on return depends on the path taken.
Option Strict Off
Imports Autodesk.Revit.DB.Architecture
Imports System.Collections.Generic
Imports System.Linq
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI.Selection
Imports System.Data.SqlTypes
Imports System.Math
Imports System.Security.Permissions
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes
Imports System.IO
Imports ZentaDex.ZentaDex
Imports Autodesk.Revit.Exceptions
Imports System.Runtime.CompilerServices

Partial Public Class ARCWSchedule
    Implements IExternalCommand
#Region "Wall Elevations"
    ''' <summary>
    ''' Returns a four-point plan loop around the wall. ewAddExt pads both ends along the wall and
    ''' nsAddExt pads across it. linkTrans moves a linked wall's geometry into host coordinates and
    ''' defaults to identity. Returns Nothing for a null wall or a curved wall whose curve is not an
    ''' Arc.
    ''' </summary>
    Shared Function wallinPlanasCurveLoop(w As Wall, Optional ewAddExt As Double = 0, Optional nsAddExt As Double = 1, Optional linkTrans As Transform = Nothing) As CurveLoop
        If w Is Nothing Then Return Nothing
        If linkTrans Is Nothing Then linkTrans = Transform.Identity
        Dim inPlan As Boolean = False
        ' inPlan is passed in and can be set by myWallCurveAsLine; the code treats True as the
        ' curved-wall case handled below.
        Dim WCurve = myWallCurveAsLine(w, 0, inPlan)
        Dim wallCrv = WCurve.CreateTransformed(linkTrans)
        Dim wallLine As Line = wallCrv
        Dim wallNormal As XYZ = linkTrans.OfVector(w.Orientation)
        ' The normal from myWallNormal, mapped through linkTrans, is the one the straight-wall
        ' branch uses.
        wallNormal = linkTrans.OfVector(myWallNormal(w))
        Dim wallDir As XYZ = wallLine.Direction
        Dim bCrvs As New List(Of Curve)
        'left side
        Dim wSP As XYZ = wallCrv.GetEndPoint(0)
        Dim WEP As XYZ = wallCrv.GetEndPoint(1)
        ' For arcs the rectangle is built on the chord line. The normal is recomputed to point
        ' from the chord toward the bulge, and the far edge is pushed out by the sagitta so the
        ' whole arc fits inside.
        If inPlan = True Then
            Dim wArc As Arc = TryCast(myWallCurve(w), Arc)
            If wArc Is Nothing Then
                MsgBox("Unable to process wall using complex curve")
                Return Nothing
            End If
            Dim AWallArcCrv As Arc = wArc.CreateTransformed(linkTrans)
            Dim ArcMidPt As XYZ = AWallArcCrv.Evaluate(0.5, True)
            Dim CurveProjectPt As XYZ = XYZMath.projectPointtoLine(ArcMidPt, wallLine)
            wallNormal = ArcMidPt.Subtract(CurveProjectPt).Normalize
            Dim RadExtend As Double = 0.0
            ' The arc is longer than half a circle, so its widest point lies beyond the chord
            ' ends. Each end is then stretched so the width equals the diameter; for example,
            ' radius 10 and chord 12 give RadExtend = (20 - 12) / 2 = 4 per side.
            If Math.PI * AWallArcCrv.Radius < AWallArcCrv.Length Then
                RadExtend = ((2 * AWallArcCrv.Radius) - wallLine.Length) / 2
            End If
            Dim leftSide As XYZ = wSP.Subtract(wallDir.Multiply(ewAddExt)).Subtract(wallNormal.Multiply(nsAddExt)).Subtract(wallDir.Multiply(RadExtend))
            Dim RightSide As XYZ = WEP.Add(wallDir.Multiply(ewAddExt)).Subtract(wallNormal.Multiply(nsAddExt)).Add(wallDir.Multiply(RadExtend))
            ' ArcWidth is the sagitta, the distance from the arc midpoint to the chord, and it is
            ' added only to the top edge.
            Dim ArcWidth = XYZMath.FindDistance(ArcMidPt, CurveProjectPt, True)
            Dim rSideTp As XYZ = WEP.Add(wallDir.Multiply(ewAddExt)).Add(wallNormal.Multiply(nsAddExt + ArcWidth)).Add(wallDir.Multiply(RadExtend))
            Dim lSideTp As XYZ = wSP.Subtract(wallDir.Multiply(ewAddExt)).Add(wallNormal.Multiply(nsAddExt + ArcWidth)).Subtract(wallDir.Multiply(RadExtend))
            ' The points go in order around the rectangle (start-low, end-low, end-high,
            ' start-high), so consecutive points form its edges.
            Return faceUtils.pointsAsCurveloop(New List(Of XYZ) From {leftSide, RightSide, rSideTp, lSideTp})
        Else
            ' For straight walls the rectangle is symmetric about the location line: nsAddExt on
            ' each side and ewAddExt beyond each end.
            Dim ewSub = wallDir.Multiply(ewAddExt)
            Dim nsSub = wallNormal.Multiply(nsAddExt)
            Dim leftSide As XYZ = wSP.Subtract(ewSub).Subtract(nsSub)
            Dim RightSide As XYZ = WEP.Add(ewSub).Subtract(nsSub)
            Dim rSideTp As XYZ = WEP.Add(ewSub).Add(nsSub)
            Dim lSideTp As XYZ = wSP.Subtract(ewSub).Add(nsSub)
            Return faceUtils.pointsAsCurveloop(New List(Of XYZ) From {leftSide, RightSide, rSideTp, lSideTp})
        End If
    End Function
    ''' <summary>
    ''' Creates an elevation of wall w in plan view p using elevation type vTypeElev, and returns
    ''' the cropped ViewSection. It returns Nothing when p is Nothing or the marker type has fewer
    ''' than four view slots. vViewExtension widens the crop sideways, and linkTrans maps a linked
    ''' wall into p's document.
    ''' </summary>
    Shared Function makeElev(p As ViewPlan, w As Wall, viewScale As String, vTypeElev As ViewFamilyType, vViewExtension As Double, Optional linkTrans As Transform = Nothing) As ViewSection
        If p Is Nothing Then Return Nothing
        If linkTrans Is Nothing Then linkTrans = Transform.Identity
        Dim pDoc As Document = p.Document
        Dim wType As WallType = CType(myGetElement(w.GetTypeId, w.Document), WallType)
        Dim inPlan As Boolean = False
        ' By default the view looks against the wall's orientation, or along it when the wall is
        ' flipped.
        Dim BuildingFacing As XYZ = linkTrans.OfVector(w.Orientation.Negate)
        If w.Flipped Then BuildingFacing = linkTrans.OfVector(w.Orientation)
        Dim WCurve = myWallCurve(w).CreateTransformed(linkTrans)
        Dim WArc As Arc = TryCast(WCurve, Arc)
        ' addWidth becomes the view's far clip offset; straight walls get the 2 ft minimum.
        Const minCropWidth As Double = 2.0 'feet
        Dim addWidth As Double = minCropWidth
        Dim reversecrop As Boolean = False
        If WArc IsNot Nothing Then
            Dim WArcMidPt As XYZ = WArc.Evaluate(0.5, True)
            ' BasisY of ComputeDerivatives is the second derivative, which for an arc points from
            ' the curve toward the centre. It replaces BuildingFacing, so arc walls are viewed
            ' looking toward the centre.
            Dim arcDir As XYZ = WArc.ComputeDerivatives(0.5, True).BasisY.Normalize
            If w.Flipped Then
                arcDir = arcDir
            End If
            Dim arcCorrectedF As XYZ = WArc.Center.Subtract(WArcMidPt).Normalize
            Dim expectedDir As XYZ = arcDir
            ' reversecrop records whether that derivative direction matches the midpoint-to-centre
            ' direction; it later chooses where the marker sits.
            If (nearlyequals(arcCorrectedF, expectedDir, 0.001, False, False, -1) = True) Then
                reversecrop = True
            Else
                reversecrop = False
            End If
            BuildingFacing = arcDir
            Dim wSP As XYZ = WCurve.GetEndPoint(0)
            Dim WEP As XYZ = WCurve.GetEndPoint(1)
            ' The far clip must reach past the bulge: a 3 ft sagitta gives addWidth = 3 + 2 = 5
            ' ft.
            addWidth = (XYZMath.DistToSegment(WArcMidPt, wSP, WEP)) + minCropWidth
        End If
        Dim wallFacing As XYZ = BuildingFacing
        Dim camPt As Double = XYZMath.vectorToAngle(BuildingFacing, False, True, False, wallFacing, False)
        ' The marker starts at the wall's bounding-box centre, shifted one unit along the facing
        ' direction.
        Dim baseOfset As XYZ = linkTrans.OfPoint(w.BoundingBox(Nothing).myMidPoint).Add(BuildingFacing.Multiply(1))
        Dim eMarker As ElevationMarker
        Dim [eNum] As String = ""
        If WArc IsNot Nothing Then
            Dim WArcSP As XYZ = WArc.GetEndPoint(0)
            Dim WArcep As XYZ = WArc.GetEndPoint(1)
            Dim WSegMidPt As XYZ = XYZMath.FindMidPoint(WArcSP, WArcep)
            Dim WArcMidPt As XYZ = WArc.Evaluate(0.5, True)
            Dim WFacing = WArcMidPt.Subtract(WArc.Center).Normalize
            ' Subtracting the negated facing adds one unit of facing. The marker goes in front of
            ' the chord midpoint when reversecrop is set, otherwise in front of the arc midpoint.
            If reversecrop Then
                baseOfset = WSegMidPt.Subtract(BuildingFacing.Negate)
            Else
                baseOfset = WArcMidPt.Subtract(BuildingFacing.Negate)
            End If
        End If

        eMarker = ElevationMarker.CreateElevationMarker(pDoc, vTypeElev.Id, baseOfset, viewScale)
        Dim aElev As ViewSection = Nothing
        Dim nsecEV As ViewSection = Nothing
        ' Slots 0, 2 and 3 are all used below, so a marker with fewer than four slots is rejected
        ' before any view is made.
        If eMarker.MaximumViewCount < 4 Then
            MsgBox("You must use a 4 way elevation marker for Elevation creation. Refer to https://help.example/elevation-markers for more information")
            Return nsecEV
        End If
        ' The slot-3 view exists only to measure and correct the marker's rotation; it is deleted
        ' after the marker is moved.
        nsecEV = eMarker.CreateElevation(pDoc, p.Id, 3)
        nsecEV.CropBoxActive = True
        ' When the facing angle is zero the marker keeps its default rotation.
        If Not nearlyequals(camPt, 0.0, 0.00000001) Then
            Dim camDir As XYZ = nsecEV.ViewDirection
            Dim camangle As Double = XYZMath.vectorToAngle(camDir, False, True, False, Nothing, False)
            Dim rotangle As Double = myDoubleasPIRounded(camPt - camangle + (PI / 2))
            Dim testdir As XYZ = nsecEV.ViewDirection
            Const tolerance As Double = 0.00000001
            ' The marker is first turned by -rotangle about a vertical axis through its base
            ' point.
            ElementTransformUtils.RotateElement(pDoc, eMarker.Id, myPtAsAxis(baseOfset), (-rotangle))
            testdir = nsecEV.ViewDirection
            Dim adjustedAngle As Double = XYZMath.vectorToAngle(nsecEV.ViewDirection, False, True, False, Nothing, False)
            ' If no rounded or unrounded comparison of the new view angle plus a quarter turn
            ' matches camPt, turning by 2 * rotangle leaves a net turn of +rotangle, the opposite
            ' sense.
            If Not nearlyequals(myDoubleasPIRounded(adjustedAngle + (PI / 2)), camPt, tolerance) And Not nearlyequals(adjustedAngle + (PI / 2), camPt, tolerance) And Not nearlyequals(myDoubleasPIRounded(adjustedAngle + (PI / 2)), myDoubleasPIRounded(camPt), tolerance) Then
                ElementTransformUtils.RotateElement(pDoc, eMarker.Id, myPtAsAxis(baseOfset), (2 * rotangle))
            End If
        End If
        aElev = nsecEV
        Dim bb1 As BoundingBoxXYZ = eMarker.BoundingBox(p)
        Dim bbeWidth As Double = bb1.myBBWidth(True)
        Dim bbHeight As Double = bb1.myBBHeight(True)
        ' The marker is later pushed along the facing by its larger plan extent minus one; a 3 x 3
        ' box moves 2 ft.
        Dim npMove As Double = (Math.Max(bbeWidth, bbHeight)) - 1
        Dim translationVector As XYZ = BuildingFacing.Multiply(npMove)
        Dim nsec1 As ViewSection = nsecEV
        If eMarker.IsAvailableIndex(0) Then
            nsec1 = eMarker.CreateElevation(pDoc, p.Id, 0)
            ' The working view takes the elevation type's default template and the far clip
            ' computed above.
            nsec1.Parameter(BuiltInParameter.VIEW_TEMPLATE).Set(vTypeElev.Parameter(BuiltInParameter.DEFAULT_VIEW_TEMPLATE).AsElementId)
            If nsec1.myCanAlterParameter(BuiltInParameter.VIEWER_BOUND_OFFSET_FAR) Then nsec1.Parameter(BuiltInParameter.VIEWER_BOUND_OFFSET_FAR).Set(addWidth)
            ' This stop commits the caller's transaction, so the marker and views exist before
            ' their directions are compared.
            transStop(True, False, False)
            Dim trycount As Integer = 0
            Dim bldAngl = myAngle(BuildingFacing, True)
            ' The loop runs at most three passes (trycount 0, 1 and 2) while the view direction
            ' still differs from the facing.
            While Not nearlyequals(nsec1.ViewDirection, BuildingFacing, 0.001, False, False, -1) And Not trycount > 2
                ' A view looking exactly the wrong way is replaced by the slot-2 view from the
                ' same marker, set up the same way. The replaced view is then deleted.
                If nearlyequals(nsec1.ViewDirection, BuildingFacing.Negate, 0.001, False, False, -1) Then
                    transStart("Reconcile Angle", False)
                    Dim delview As ViewSection = nsec1
                    nsec1 = eMarker.CreateElevation(pDoc, p.Id, 2)
                    nsec1.CropBoxActive = True
                    nsec1.Parameter(BuiltInParameter.VIEW_TEMPLATE).Set(vTypeElev.Parameter(BuiltInParameter.DEFAULT_VIEW_TEMPLATE).AsElementId)
                    If nsec1.myCanAlterParameter(BuiltInParameter.VIEWER_BOUND_OFFSET_FAR) Then nsec1.Parameter(BuiltInParameter.VIEWER_BOUND_OFFSET_FAR).Set(addWidth)
                    pDoc.Delete(delview.Id)
                    transStop(True, False, False)
                    trycount += 1
                Else
                    transStart("Reconcile Angle", False)
                    Dim vAngl = myAngle(nsec1.ViewDirection, True)
                    ' Otherwise the marker is turned by the difference between the facing angle
                    ' and the current view angle.
                    Dim requiredRot = bldAngl - vAngl
                    ElementTransformUtils.RotateElement(nsec1.Document, eMarker.Id, myPtAsAxis(baseOfset), requiredRot)
                    transStop(True, False, False)
                    trycount += 1
                End If
            End While
        End If
        transStart("VTemplate", False)
        ElementTransformUtils.MoveElement(pDoc, eMarker.Id, translationVector)
        ' The slot-3 helper view is removed once the marker is placed.
        Dim deletedIds As List(Of ElementId) = pDoc.Delete(aElev.Id)
        ' Geometry is read as seen by the working view, hidden objects included, so the face
        ' search matches what the elevation shows.
        Dim opt = New Options() With {.View = nsec1, .ComputeReferences = False, .IncludeNonVisibleObjects = True}
        Dim wallFaceSegs As List(Of Line) = Nothing
        Dim wallSolid As Solid = faceUtils.GetSolid(w, opt, linkTrans, wallFaceSegs, False, Nothing)
        Dim vBounds As CurveLoop = Nothing
        Dim vBB As BoundingBoxXYZ = Nothing
        Dim vPlane As Plane = Nothing
        Dim vFace As Face = Nothing
        ' The wall face whose normal matches the view direction is looked up. Its outline may come
        ' back through vBounds even when no face is returned.
        Dim WallV3 As Face = faceUtils.GetFaces(wallSolid, nsec1.ViewDirection, vBounds, False, vBB, vFace, 0.001, Nothing)
        Dim WallV3crv As List(Of Curve) = Nothing
        Dim archFix As Boolean = WArc IsNot Nothing
        ' When no face is found, the code first tries to close a loop from more than three face
        ' segments. CurveLoop.Create throws on segments that do not join, and that error is
        ' swallowed, leaving vBounds Nothing.
        If WallV3 Is Nothing Then
            If vBounds Is Nothing Then
                If wallFaceSegs IsNot Nothing AndAlso wallFaceSegs.Count > 3 Then
                    Dim faceCurves As New List(Of Curve)
                    For Each ln As Curve In wallFaceSegs
                        faceCurves.Add(ln)
                    Next
                    Try
                        vBounds = CurveLoop.Create(faceCurves)
                    Catch ex As Exception
                    End Try
                    If vBounds IsNot Nothing Then
                        WallV3crv = faceCurves
                        ' archFix lets the loop be reversed at ExitEarly if Revit rejects its
                        ' winding.
                        archFix = True
                    End If
                End If
            End If
            If vBounds IsNot Nothing Then
                GoTo ExitEarly
            End If
            ' eNum is only built up here; nothing else reads it.
            [eNum] = [eNum] & nsec1.Name & "{Unable to get wall boundary. Cropping failed.}"
            nsec1.CropBoxWidth
            Dim wCLine As Line = TryCast(myWallCurveAsLine(w, 0, False).CreateTransformed(linkTrans), Line)
            Dim wLength = wCLine.Length
            Dim wRadius As Double = Nothing
            If WArc IsNot Nothing Then
                If PI * WArc.Radius < WArc.Length Then wRadius = WArc.Radius
            End If
            Dim wallbox = w.BoundingBox(Nothing)
            Dim wMax As XYZ = linkTrans.OfPoint(wallbox.Max)
            Dim wMin As XYZ = linkTrans.OfPoint(wallbox.Min)
            Dim wMid As XYZ = linkTrans.OfPoint(wallbox.myMidPoint)
            Dim vcropShape As ViewCropRegionShapeManager = nsec1.GetCropRegionShapeManager
            Dim vCropcrv = vcropShape.GetCropShape.First
            mySketchPlane(nsec1, vPlane)
            ' Fallback crop: the view's current crop shape is given the wall's transformed
            ' bounding-box top and bottom heights.
            Dim OutcurveLoop As CurveLoop = myCrvLoopSetMaxzMinz(vCropcrv, wMax.Z, wMin.Z, WCurve.GetEndPoint(0), WCurve.GetEndPoint(1), vPlane)
            Dim cropEastWest As Boolean = False
            Dim crvLoopNE As CurveLoop = curveloopGrowEastWest(OutcurveLoop, vViewExtension, 0.1, False, cropEastWest)
            ' When curveloopGrowEastWest reports that it could not widen the loop, inPlan is set
            ' so that later widening steps are skipped.
            If cropEastWest = False Then
                inPlan = True
            End If
            vcropShape.SetCropShape(crvLoopNE)
            transStop(True, False, False)
            transStart("RDS", False)
            Dim vsW As View = nsec1
            vsW.myEnableAnnotationCrop
            nsec1 = vsW
            transStop(True, False, False)
            transStart("RDS", False)
            nsec1.CropBoxHeight
            Dim wallFullHeight As Double = w.BoundingBox(Nothing).myBBHeight(False)
            ' A crop height within 1 ft of the wall's full height is accepted. The method then
            ' returns with the "RDS" transaction still open.
            If nearlyequals(nsec1.CropBoxHeight, wallFullHeight, 1) Then
                GoTo tryExit
            End If
            Dim BaseZ = wMin.Z
            Dim TopZ = wMax.Z
            Dim vcropReShape As ViewCropRegionShapeManager = nsec1.GetCropRegionShapeManager
            Dim vCropcrvcurves = faceUtils.curveloopAscurveList(vcropReShape.GetCropShape.First)
            Dim ocropZThicnessTop As Double = vCropcrvcurves.First().GetEndPoint(0).Z
            Dim ocropZThicnessBot As Double = vCropcrvcurves.First().GetEndPoint(0).Z
            ' Scanning every end point gives the crop's lowest and highest Z, which identify its
            ' bottom and top edges.
            For Each crv As Curve In vCropcrvcurves
                Dim sp As XYZ = crv.GetEndPoint(0)
                Dim ep As XYZ = crv.GetEndPoint(1)
                If sp.Z > ocropZThicnessTop Then ocropZThicnessTop = sp.Z
                If ep.Z > ocropZThicnessTop Then ocropZThicnessTop = ep.Z
                If sp.Z < ocropZThicnessBot Then ocropZThicnessBot = sp.Z
                If ep.Z < ocropZThicnessBot Then ocropZThicnessBot = ep.Z
            Next
            Dim XYList As New List(Of Curve)
            ' Every crop curve is cast to Line here, so an arc in the crop shape would throw.
            For Each linE As Line In vCropcrvcurves
                Dim linsp As XYZ = linE.GetEndPoint(0)
                Dim linep As XYZ = linE.GetEndPoint(1)
                ' The first test accepts vertical edges in either sense, and the second picks the
                ' upward ones. Vertical edges are rebuilt between BaseZ and TopZ with their
                ' direction kept, so the loop stays connected.
                If nearlyequals(linE.Direction, New XYZ(0, 0, 1), 0.001, False, True, -1) Then
                    If nearlyequals(linE.Direction, New XYZ(0, 0, 1), 0.001, False, False, -1) Then
                        Dim upLine As Line = Line.CreateBound(New XYZ(linsp.X, linsp.Y, BaseZ), New XYZ(linep.X, linep.Y, TopZ))
                        XYList.Add(upLine)
                    Else
                        Dim downLine As Line = Line.CreateBound(New XYZ(linsp.X, linsp.Y, TopZ), New XYZ(linep.X, linep.Y, BaseZ))
                        XYList.Add(downLine)
                    End If
                ElseIf nearlyequals(linE.GetEndPoint(0).Z, ocropZThicnessBot, 0.00000001) Then
                    Dim bottomLine As Line = Line.CreateBound(New XYZ(linsp.X, linsp.Y, BaseZ), New XYZ(linep.X, linep.Y, BaseZ))
                    XYList.Add(bottomLine)
                Else
                    Dim topLine As Line = Line.CreateBound(New XYZ(linsp.X, linsp.Y, TopZ), New XYZ(linep.X, linep.Y, TopZ))
                    XYList.Add(topLine)
                End If
            Next
            Dim outcurveLoopVE As CurveLoop = CurveLoop.Create(XYList)
            Dim vEastWest As Boolean = False
            If inPlan = False Then
                Dim vcropShapeEW As CurveLoop = curveloopGrowEastWest(outcurveLoopVE, vViewExtension, 0.1, False, vEastWest)
                If vEastWest = False Then
                    inPlan = True
                End If
                vcropReShape.SetCropShape(vcropShapeEW)
            End If
            transStop(True, False, False)
            transStart("RDS", False)
            vsW = nsec1
            vsW.myEnableAnnotationCrop
            nsec1 = vsW
            transStop(True, False, False)
            transStart("RDS", False)
            ' This fallback also returns with the "RDS" transaction open.
            GoTo tryExit
        End If
        Dim bbbV3 As BoundingBoxXYZ = Nothing
        nsec1.myViewMidPtandBB("", bbbV3, 0)
        Dim wallrefFace = WallV3
        vBounds = faceUtils.getFaceasCurveloop(wallrefFace, WallV3crv, Nothing)
        ' Walls with an edited profile, or with an attached top or base, have their face outline's
        ' heights reset by updMaxMin to the wall's bounding-box bottom and top.
        If WallV3crv IsNot Nothing AndAlso WallV3crv.Count >= 2 Then
            If Not (w.SketchId.myIntegerValue.Equals(ElementId.InvalidElementId.myIntegerValue)) Or w.Parameter(BuiltInParameter.WALL_TOP_IS_ATTACHED).AsInteger = 1 Or w.Parameter(BuiltInParameter.WALL_BOTTOM_IS_ATTACHED).AsInteger = 1 Then
                Dim wbbb = w.BoundingBox(Nothing)
                Dim wbbbH As Double = wbbb.myBBHeight(False)
                Dim wallbbbHMax As Double = wbbb.Max.Z
                Dim WbbbHhalf = wbbb.Min.Z
                WallV3crv = updMaxMin(WallV3crv, WbbbHhalf, wallbbbHMax)
                vBounds = CurveLoop.Create(WallV3crv)
                Dim WWL = WallV3crv.Item(1).Length
            End If
        End If
ExitEarly:
        Dim vCropRegion = nsec1.GetCropRegionShapeManager
        ' Arc walls and segment-built loops may wind in the direction the crop manager rejects, so
        ' an invalid loop is reversed.
        If archFix Then
            If Not vCropRegion.IsCropRegionShapeValid(vBounds) Then
                vBounds = faceUtils.reverseCurveloop(vBounds, WallV3crv)
            End If
        End If
        ' Sideways widening is applied only to a four-sided outline with a non-zero extension.
        ' GetExactLength throws on a loop that is not closed, and such failures are logged rather
        ' than raised.
        If vViewExtension <> 0 AndAlso WallV3crv IsNot Nothing AndAlso WallV3crv.Count = 4 Then
            Try
                Dim L = vBounds.GetExactLength 'verifies closed curveloop
                Dim vEastWest As Boolean = False
                If inPlan = False Then
                    Dim wallCLength As Double = myWallCurveAsLine(w, 0, False).Length
                    vBounds = curveloopGrowEastWest(vBounds, vViewExtension, 0.1, False, vEastWest)
                    If vEastWest = False Then
                        inPlan = True
                    End If
                End If
            Catch ex As Exception
                writelog("Failed curve offset for Elevation View{" & nsec1.Name & "}", "", False, False, False, False, False, False)
            End Try
        End If
        ' An invalid shape leaves the default crop, shows a message, and returns with the
        ' "VTemplate" transaction still open.
        If vCropRegion.IsCropRegionShapeValid(vBounds) Then
            vBounds.curveloopPts
            vCropRegion.SetCropShape(vBounds)
            transStop(True, False, False)
            nsec1.myViewMidPtandBB("", bbbV3, 0)
        Else
            MsgBox("View crop unable to be applied")
            GoTo tryExit
        End If
        transStart("annCrop", False)
        Dim vsAnno As View = nsec1
        vsAnno.myEnableAnnotationCrop
        nsec1 = vsAnno
        transStop(True, False, False)
        ' Once the crop is set and committed, grids and levels are trimmed to the new crop, and
        ' DoEvents lets the UI process pending messages before returning.
        gridsAndLevels.cropToViewcrop(nsec1)
        System.Windows.Forms.Application.DoEvents()
tryExit:
        Return nsec1
    End Function

#End Region


End Class
