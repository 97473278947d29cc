' Opens a 3D view cropped to the extent of the active section or plan view. Execute stores the UI
' document and application in shared fields, runs the licence check and RunMain, then calls
' transStop. RunMain builds a BoundingBoxXYZ from the active view's crop box. For a section, the
' crop axes are remapped into a box that is turned to the section's right direction and placed at
' its origin. For a plan, the box spans from the bottom clip plane to the cut plane. CreateView3d
' receives the box, and a ceiling plan's 3D view is then turned to look upward.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Analysis
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.ExternalService
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.DB.IFC
Imports Autodesk.Revit.DB.Lighting
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class viewTo3d
    Implements IExternalCommand
    Public Shared mdoc As UIDocument
    Public Shared m_doc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)

        timedLicenseCheck.regularCheckLicense()

        RunMain()

        transStop(True, False, False)
    End Function
    Sub RunMain()
        Dim currentView As View = mdoc.ActiveView
        ' The full type name must match exactly, so only plain ViewSection views take this branch;
        ' every other view falls through to the plan check.
        If currentView.GetType.ToString = "Autodesk.Revit.DB.ViewSection" Then
            Dim sectView As ViewSection = currentView
            Dim bbTo3d As New BoundingBoxXYZ
            Dim xTo3d As XYZ = sectView.RightDirection

            ' The crop's X span is kept, its Y span becomes the box height in Z, and Y runs from 0
            ' to the negated crop Min.Z. For example, a crop from (-10,0,-30) to (10,15,0) gives a
            ' box from (-10,0,0) to (10,30,15).
            Dim ll3d As New XYZ(sectView.CropBox.Min.X, 0, sectView.CropBox.Min.Y)
            Dim ur3d As New XYZ(sectView.CropBox.Max.X, sectView.CropBox.Min.Z * -1, sectView.CropBox.Max.Y)

            bbTo3d.Min = ll3d
            bbTo3d.Max = ur3d
            Dim trTo3d As Transform = Transform.Identity
            ' The heading is the section's right direction, whatever the crop extents are.
            Dim vNormal As XYZ = xTo3d
            Dim degreeOffset As Double = XYZMath.vectorToAngle(vNormal, False, False, False, Nothing, False)
            ' The rotation is built about the Z axis at the world origin, and the translation to
            ' the section's origin is then set on the same transform.
            trTo3d = Transform.CreateRotationAtPoint(New XYZ(0, 0, 1), deg2rad(degreeOffset), New XYZ())
            trTo3d.Origin = sectView.Origin
            bbTo3d.Transform = trTo3d
            CreateView3d(Isolate3d.bldTempViewName(currentView, False), MYactiveUIDoc.uidoc, Nothing, Nothing, True, 0, bbTo3d, False)

        Else
            Dim pView As ViewPlan = TryCast(currentView, ViewPlan)
            If pView Is Nothing Then
                MsgBox("Unable to convert views of type: " & wrap(currentView.GetType.ToString, False, False, ",") & " to 3d")
                Exit Sub
            End If
            Dim cViewRange As PlanViewRange = pView.GetViewRange

            ' A positive level id means that the plane is tied to a level, so the offset is added
            ' to that level's ProjectElevation to get an absolute elevation; otherwise the offset
            ' alone is used.
            Dim lvL As ElementId = cViewRange.GetLevelId(PlanViewPlane.CutPlane)
            Dim oF1 As Double = cViewRange.GetOffset(PlanViewPlane.CutPlane)
            If lvL.IntegerValue > 0 Then
                oF1 = CType(mdoc.Document.GetElement(lvL), Autodesk.Revit.DB.Level).ProjectElevation + oF1
            End If

            Dim lvH As ElementId = cViewRange.GetLevelId(PlanViewPlane.BottomClipPlane)
            Dim oF2 As Double = cViewRange.GetOffset(PlanViewPlane.BottomClipPlane)
            If lvH.IntegerValue > 0 Then
                Dim lvl2 As Autodesk.Revit.DB.Level = mdoc.Document.GetElement(lvH)

                If Not lvl2 Is Nothing Then
                    oF2 = lvl2.ProjectElevation + oF2
                End If
            End If
            Dim currentCropBox As BoundingBoxXYZ = currentView.CropBox
            Dim currentTransform As Transform = currentCropBox.Transform
            Dim pt1 As New XYZ(0, 0, oF2)

            ' The two checks guarantee a top above the bottom. For example, with a cut plane at 8
            ' and a bottom clip at 12, the top is reset from getSetLevel plus 20. If that is still
            ' 12 or less, the top becomes 12 + 10 = 22.
            If oF1 < oF2 Then
                oF1 = (getSetLevel("", mdoc.Document, False, False, True, False, False).ProjectElevation) + 20
            End If
            If (oF1 - oF2) <= 0 Then
                oF1 = oF2 + 10

            End If
            Dim pt2 As New XYZ(0, 0, oF1)

            ' Plan extents come straight from the crop box, while both elevations are mapped into
            ' the crop box's local frame by its inverse transform, because the new box reuses that
            ' transform.
            Dim ltFrntPt As New XYZ(currentCropBox.Min.X, currentCropBox.Min.Y, currentTransform.Inverse.OfPoint(pt1).Z)
            Dim rtBckPt As New XYZ(currentCropBox.Max.X, currentCropBox.Max.Y, currentTransform.Inverse.OfPoint(pt2).Z)
            Dim bbTo3d As New BoundingBoxXYZ
            bbTo3d.Max = rtBckPt
            bbTo3d.Min = ltFrntPt
            bbTo3d.Transform = currentCropBox.Transform
            Dim farFarAway As XYZ = New XYZ(1, 1, -1)

            'Create the 3D view here to ensure that the bounding box alignment is correct
            Dim v3D As View3D
            v3D = Utils.CreateView3d(Isolate3d.bldTempViewName(currentView, False), MYactiveUIDoc.uidoc, Nothing, Nothing, True, 0, bbTo3d, False)
            If currentView.ViewType.Equals(ViewType.CeilingPlan) Then
                Dim e As XYZ = v3D.GetOrientation.EyePosition
                Dim uMP As XYZ = XYZMath.FindMidPoint(rtBckPt, ltFrntPt)

                ' The eye is reflected below the box midpoint: an eye at Z 50 with a midpoint at
                ' 10 gives a difference of 40 and a new eye height of -30.
                Dim vDiff As Double = e.Z - uMP.Z
                Dim ve As New XYZ(e.X, e.Y, (uMP.Z - vDiff))
                ' The forward vector points upward and is perpendicular to the up vector (dot
                ' product -1-1+2 = 0), as a camera orientation requires.
                Dim vo3d As New ViewOrientation3D(ve, (New XYZ(-1, -1, 2)).Normalize, (New XYZ(1, 1, 1)).Normalize)
                ' The orientation change modifies the document, so under manual transaction mode
                ' it is wrapped in its own transStart/transStop pair.
                transStart("Below3d", False)
                v3D.SetOrientation(vo3d)
                transStop(False, False, False)
            End If
        End If
        Return
    End Sub
End Class
