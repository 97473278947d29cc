' Lets the user repeatedly pick a planar face and then an elevation marker, turns the marker so
' its elevation view faces that surface, and moves the view's cut plane to sit an offset away from
' it. Execute stores the Revit application and active document in shared fields, runs setup and
' the license check, and sets the active command flag around the pick loop, clearing it
' afterwards. The loop ends when either pick is cancelled or no elevation view is found.
' getEMCentre and projectBBtoPlane are geometry helpers for a marker's centre and a bounding box.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports System.Runtime.InteropServices
Imports Autodesk.Revit.Attributes

<Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class alignElev
    Implements Autodesk.Revit.UI.IExternalCommand
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute

        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument


        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()

        Command.activeCmd = "Sect"
        RunMain()
        Command.batchMode = False
        Command.activeCmd = ""

        Return Autodesk.Revit.UI.Result.Succeeded

    End Function
    Sub RunMain()

        Dim actView = setActiveView()

        Dim elevOffset As Double = 1
        ' The offset is a stored setting with a default of "3" in project units, converted to
        ' internal units before use.
        getSetStrVar("RoomData", elevOffset, "ElevationOffset", False, "3")
        elevOffset = unitsProjtoNative(elevOffset)

        While True
            Dim pickRef As Reference = Nothing
            ' PickObject throws when the user cancels; the empty Catch leaves pickRef as Nothing,
            ' so the loop exits below.
            Try
                pickRef = mdoc.Selection.PickObject(ObjectType.Face)
            Catch ex As Exception
            End Try

            If pickRef Is Nothing Then
                Exit Sub
            End If

            Dim el = MYactiveDoc.doc.GetElement(pickRef)
            ' A face that is not planar is skipped and the face pick is repeated.
            Dim pickedFace = TryCast(el.GetGeometryObjectFromReference(pickRef), PlanarFace)
            If pickedFace Is Nothing Then Continue While

            Dim emk = pickAnElement("Select the elevation marker", New elevationPointerSelectionFilter)
            If emk Is Nothing Then
                Exit Sub
            End If

            ' The view is first taken as the element whose id is one above the marker's id; if
            ' that is not a view, it is searched for by the marker's view name and type name.
            Dim elemCam = emk.Document.GetElement(New ElementId(emk.Id.IntegerValue + 1))
            If elemCam Is Nothing Then
                emk.Document.GetElement(New ElementId(emk.Id.IntegerValue))
            End If

            Dim vs As ViewSection = TryCast(elemCam, View)
            If vs Is Nothing Then
                Dim elevCamDname = emk.Parameter(BuiltInParameter.VIEW_NAME).AsString
                Dim elevCamFName = myGetElement(emk.Parameter(BuiltInParameter.ELEM_TYPE_PARAM).AsElementId, actView.Document).Name
                vs = Utils.getViewByNameAndTypeName(elevCamDname, elevCamFName)
            End If

            If vs Is Nothing Then Exit Sub

            Dim viewDesBB As BoundingBoxXYZ = Nothing
            myViewMidPtandBB(vs, , viewDesBB)
            Dim em = getElevationMarker(vs)
            Dim tg As New TransactionGroup(vs.Document, "Rotate/Shift " & vs.Name)
            'Gotta move the view sect section plane
            If em IsNot Nothing Then
                Dim markerCenter = myMidPoint(em.BoundingBox(actView))

                Dim trident = Transform.Identity
                Dim emDesiredViewDir As XYZ = pickedFace.FaceNormal.Negate
                Dim ang_is = myAngle(emDesiredViewDir)
                Dim ang_rev_Is = myAngle(vs.ViewDirection.Negate)
                ' The turn is the angle of the desired direction, opposite the face normal, minus
                ' the angle of the view's reversed direction; when they match, rotAng is 0 and no
                ' rotation transaction is opened.
                Dim rotAng = ang_is - ang_rev_Is
                If Command.debugAr Then viewSectionInfo(vs, "Before")

                If Not nearlyequals(rotAng, 0, 0.00000001) Then

                    tg.Start()
                    transStart("Rotate Elevation Marker")
                    ElementTransformUtils.RotateElement(el.Document, em.Id, myPtAsAxis(markerCenter), rotAng)
                    ' If the first rotation turned the wrong way, rotating by minus twice the
                    ' angle undoes it and turns the same amount the other way; the identity
                    ' transform leaves the desired direction unchanged.
                    If (Not nearlyequals(vs.ViewDirection.Negate, trident.OfVector(emDesiredViewDir))) Then
                        ElementTransformUtils.RotateElement(em.Document, em.Id, myPtAsAxis(markerCenter), -rotAng * 2)
                    End If
                    el.Document.Regenerate()
                    transStop(True, False)
                    If Command.debugAr Then viewSectionInfo(vs, "After Rotation")
                End If
                ' The cut plane moves even without a rotation, but the group starts only for a
                ' rotation, so only then are both steps merged into one undo entry.
                moveViewSectionCutPlane(vs, pickedFace, elevOffset)
            End If
            If tg.HasStarted Then
                tg.Assimilate()
            End If
        End While
    End Sub
    ''' <summary>
    ''' Creates elevation views in every free slot of the marker, reads its bounding box midpoint in
    ''' the active view, then deletes those views; it opens its own transactions, hence the warning.
    ''' </summary>
    Public Function getEMCentre(em As ElevationMarker) As xyz
        If em.Document.IsModifiable Then
            MsgBox("Document must not be modifiable to determine Elevation Mark Centre point")
        End If

        Dim trnElevSetGeometry As New Transaction(em.Document, "Enable all elevs")
        trnElevSetGeometry.Start()
        Dim stElevGEoAll As New SubTransaction(em.Document)

        stElevGEoAll.Start()
        Dim emCtrOriginal As XYZ = myMidPoint(em.BoundingBox(em.Document.ActiveView))
        Dim vsEmIds = New List(Of ElementId)
        For index = 0 To em.MaximumViewCount - 1
            If em.IsAvailableIndex(index) Then
                Dim elNewDraft = em.CreateElevation(em.Document, getViewByName(Nothing, em.Document, ViewType.FloorPlan, False, True).Id, index)
                vsEmIds.Add(elNewDraft.Id)
            End If
        Next
        stElevGEoAll.Commit()
        em.Document.Regenerate()
        trnElevSetGeometry.Commit()

        Dim emCtr As XYZ = myMidPoint(em.BoundingBox(em.Document.ActiveView))
        trnElevSetGeometry.Start()
        em.Document.Delete(vsEmIds)
        trnElevSetGeometry.Commit()
        Return emCtr

    End Function
    ''' <summary>
    ''' Replaces the box's Max and Min with their projections onto the face's plane, pushed out by
    ''' offset, and returns the same box, so the caller's box changes too.
    ''' </summary>
    Public Shared Function projectBBtoPlane(bb As BoundingBoxXYZ, pf As PlanarFace, Optional offset As Double = 1)
        Dim facenorm = pf.FaceNormal
        Dim origMax = bb.Max
        Dim origMin = bb.Min
        Dim maxProj As XYZ = projectPointToPlane(pf, bb.Max, , offset)
        Dim minProj As XYZ = projectPointToPlane(pf, bb.Min, , offset)
        bb.Max = maxProj
        bb.Min = minProj
        Return bb
    End Function
End Class
