' Revit external command that lets the user pick a face and creates a section view framing it,
' plus shared helpers that build sections and elevations from a line and describe a section as
' comma-separated text. Execute stores the application and active UI document in Shared fields,
' runs the licence check and then RunMain, which passes the picked face to sectFrmFace.
' sectFrmFace measures the face's extreme points, sizes a crop box from them, orients it on the
' face normal and creates the view, opening its own transaction only when the document is not
' already modifiable. sectFrmLine and elevFrmLine first turn a line and a direction into a
' rectangular face.
#Region "Namespaces"
Imports System
Imports System.Collections.Generic
Imports Autodesk
Imports Autodesk.Revit
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports ZentaDex.Utils

#End Region ' Namespaces

<Transaction(TransactionMode.Manual)> _
<Journaling(JournalingMode.NoCommandData)> _
Public Class makeSect
    Implements Autodesk.Revit.UI.IExternalCommand

    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As Autodesk.Revit.UI.ExternalCommandData


    ''' <summary>
    ''' Returns Succeeded whatever RunMain did; batchMode and activeCmd are reset afterwards so
    ''' later commands do not see "Sect".
    ''' </summary>
    Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute

        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument

        myDocInit(commandData)
        Call timedLicenseCheck.regularCheckLicense()
        Command.activeCmd = "Sect"
        RunMain()

        Command.batchMode = False
        Command.activeCmd = ""
        Return Result.Succeeded
    End Function 'Execute

    Sub RunMain()
        Dim pickedObj As Reference
        Try
            ' Cancelling the pick throws; the exception is swallowed, pickedObj stays Nothing and
            ' nothing is created.
            pickedObj = mdoc.Selection.PickObject(ObjectType.Face)
        Catch ex As Exception
        End Try

        If Not (pickedObj Is Nothing) Then
            Dim pickedFace As Face = MYactiveDoc.doc.GetElement(pickedObj).GetGeometryObjectFromReference(pickedObj)
            sectFrmFace(pickedFace, True)
        End If

    End Sub
    Public Shared Function sectFrmFace(pickedFace As Face, Optional openView As Boolean = True, Optional newViews As Boolean = False) As ViewSection
        ' Callers outside Execute may leave mdoc unset, so a UIDocument is built from
        ' MYactiveDoc.doc for the ActiveView change later.
        If mdoc Is Nothing Then mdoc = New UIDocument(MYactiveDoc.doc)
        Call pickedFace.ComputeNormal(New UV)

        Dim cpt1 As XYZ, cpt2 As XYZ
        Dim pt2 As XYZ
        Dim firstPoint As Boolean = True
        ' Only each edge's start point is sampled; on closed loops this covers every vertex, but a
        ' curved edge bulging past its ends does not widen cpt1 and cpt2, which serve as the low
        ' and high corners below.
        For Each edgeL As EdgeArray In pickedFace.EdgeLoops
            For Each edge As Edge In edgeL
                Dim pt As XYZ = edge.Evaluate(0)

                If firstPoint = True Then
                    firstPoint = False
                    cpt1 = pt
                    cpt2 = pt
                    pt2 = edge.Evaluate(1)
                Else
                    chkMaxMinPts(cpt1, cpt2, pt, pt)
                End If
            Next
        Next
        Dim minSectCrop As XYZ = cpt1
        ' The high corner is dropped to the low Z, so distBotToBot spans the bottom of the box and
        ' sets the crop width, while faceHeight sets its height.
        pt2 = New XYZ(cpt2.X, cpt2.Y, cpt1.Z)

        Dim distBotToBot As Double = XYZMath.FindDistance(minSectCrop, pt2, False)
        Dim sectDepth As Double = mm2f(100)
        Dim faceHeight As Double = cpt2.Z - cpt1.Z
        Dim sectMult As Double = 0.6
        ' 0.6 is applied to each half, so the crop is 1.2 times the face: with distBotToBot 10 and
        ' faceHeight 8, X runs -6 to 6 and Y -4.8 to 4.8.
        Dim sectMax As XYZ = New XYZ(distBotToBot * sectMult, faceHeight * sectMult, 0)
        Dim sectMin As XYZ = New XYZ(-distBotToBot * sectMult, -faceHeight * sectMult, -sectDepth)

        Dim sectCrop As New BoundingBoxXYZ
        sectCrop.Enabled = True

        ' Only Max gets the 0.5 offset, so along the box's local Z the crop runs from -sectDepth
        ' up to 0.5.
        Dim tol As XYZ = New XYZ(0, 0, 0.5)
        sectCrop.Max = sectMax.Add(tol)
        sectCrop.Min = sectMin

        Dim trans As Transform = Transform.Identity
        ' Only BasisZ, the face normal at the UV minimum, survives from the derivatives; it is
        ' negated and then BasisX and BasisY are rebuilt from it, and the origin moves to the
        ' centre of the measured box.
        trans = pickedFace.ComputeDerivatives(pickedFace.GetBoundingBox.Min())
        Dim ptCen As XYZ = XYZMath.FindMidPoint(cpt2, cpt1)

        trans.Origin = ptCen
        trans.BasisZ = trans.BasisZ.Negate

        trans.BasisX = XYZMath.FindRightDirection(trans.BasisZ)
        trans.BasisY = XYZMath.FindUpDirection(trans.BasisZ)
        ' batchMode is cleared again on every exit: the early return, the normal path and the
        ' catch all reach a reset.
        Command.batchMode = True
        Dim retval As ViewSection
        Dim openedTrans As Boolean = False

        Try
            sectCrop.Transform = trans
            If Not MYactiveDoc.doc.IsModifiable Then
                transStart("newsection", False)
                openedTrans = True
                If Not MYactiveDoc.doc.IsModifiable() Then
                    Command.batchMode = False
                    MsgBox("Unable to generate isolated 3D")
                    Return Nothing
                End If
            End If

            Dim vname As String = ""
            If Not newViews Then
                vname = "tmpSect-" & MYactiveApp.app.Username
                ' With a fixed per-user name, any earlier temporary section is deleted first so
                ' the rename below does not collide and each user keeps only one.
                chkViewExists_Delete(vname, True, Nothing, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing)

            End If

            Dim cview As ViewSection = createSect(sectCrop, MYactiveDoc.doc)

            If Not newViews Then
                cview.Name = vname
            End If

            retval = cview
            transStop(False, False, False)
            Try
                If openView = True Then
                    ' A failure to switch views is ignored; the created view is still returned.
                    mdoc.ActiveView = cview
                End If
            Catch ex As Exception

            End Try
        Catch ex As Exception
            ' Rollback happens only for a transaction this method opened; on failure retval stays
            ' Nothing.
            If openedTrans Then transRollBack()
            MsgBox("Section view creation failed." & vbCrLf & ex.Message & ex.StackTrace)
        End Try
        Command.batchMode = False

        Return retval
    End Function
    Public Shared Function sectFrmLine(l As Line, dirOfView As XYZ, faceHeight As Double) As ViewSection
        Dim cvlist As New List(Of Curve)
        cvlist.Add(l)

        Dim p1 As XYZ = l.GetEndPoint(0)
        Dim p2 As XYZ = l.GetEndPoint(1)
        ' Offsetting both ends by dirOfView closes a rectangle p1, p2, p3, p4: for l from (0,0,0)
        ' to (10,0,0) and dirOfView (0,-1,0) the far corners are (10,-1,0) and (0,-1,0). The
        ' length of dirOfView sets the rectangle's depth.
        Dim p3 As XYZ = p2.Add(dirOfView)
        Dim p4 As XYZ = p1.Add(dirOfView)
        cvlist.Add(Line.CreateBound(p2, p3))
        cvlist.Add(Line.CreateBound(p3, p4))
        cvlist.Add(Line.CreateBound(p4, p1))

        ' Passing openView False and newViews True keeps the name createSect gives, leaves any
        ' temporary section in place and does not switch the active view.
        Return sectFrmFace(faceUtils.faceFromCurveloopOrListofcurve(Nothing, dirOfView, cvlist, XYZ.BasisZ, faceHeight), False, True)
    End Function

    Public Shared Function elevFrmLine(l As Line, dirOfView As XYZ, faceHeight As Double, vname As String, vplan As ViewPlan, markerType As ViewFamilyType, Optional vscale As Double = 0.02, Optional ByRef retFace As Face = Nothing, Optional markerOffset As Double = 3, Optional ByRef retMarker As ElevationMarker = Nothing, Optional zeroAnn As Boolean = True) As ViewSection
        Dim cvlist As New List(Of Curve)
        cvlist.Add(l)

        Dim p1 As XYZ = l.GetEndPoint(0)
        Dim p2 As XYZ = l.GetEndPoint(1)
        Dim p3 As XYZ = p2.Add(dirOfView)
        Dim p4 As XYZ = p1.Add(dirOfView)
        cvlist.Add(Line.CreateBound(p2, p3))
        cvlist.Add(Line.CreateBound(p3, p4))
        cvlist.Add(Line.CreateBound(p4, p1))

        Dim d1 As XYZ = l.Direction
        ' The marker sits at the line's midpoint pushed markerOffset times dirOfView: with the
        ' line above and offset 3 it lands at (5,-3,0).
        Dim markerLoc As XYZ = XYZMath.FindMidPoint(p1, p2).Add(dirOfView.Multiply(markerOffset))
        Dim retval As ViewSection
        Dim tface As Face = faceUtils.faceFromCurveloopOrListofcurve(Nothing, dirOfView, cvlist, XYZ.BasisZ, faceHeight)
        retFace = tface
        ' The generated face is handed back through retFace, and elevFrmFacePoints can fill
        ' retMarker, so callers get the face, marker and view together.
        retVal = zoneViews.elevFrmFacePoints(getListFacePoints(tface), markerLoc, dirOfView, vname, vplan, markerType, vscale, retMarker, zeroAnn)


        Return retVal
    End Function

    Public Shared Function vinfo(cview As ViewSection) As String
        Dim retval As String = ""
        ' Fields are appended in a fixed order: type name, crop minimum, crop maximum, origin,
        ' view direction, up direction, each followed by a comma.
        retval &= MYactiveDoc.doc.GetElement(cview.GetTypeId).Name & ","

        Dim vcrop As BoundingBoxXYZ = cview.CropBox
        retval &= strXYZ(vcrop.Min, False, ",", False) & "," & strXYZ(vcrop.Max, False, ",", False) & ","
        Dim oplan As XYZ = cview.Origin
        retval &= (strXYZ(oplan, False, ",", False)) & ","
        Dim vdir As XYZ = cview.ViewDirection
        retval &= strXYZ(vdir, False, ",", False) & ","
        Dim vup As XYZ = cview.UpDirection
        retval &= strXYZ(vup, False, ",", False) & ","
        ' The logged line has the trailing comma trimmed, but the returned string keeps it after
        ' the wrapped view name.
        writelog(wrap(cview.Name, True, False, ",") & retval.trimEnd(","), Command.arSaveTo & "sec.xlsx", True, False, False, False, False, False)
        Return wrap(cview.Name, False, False, ",") & "," & retval

    End Function


End Class
