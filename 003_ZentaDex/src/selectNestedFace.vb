' Lets the user pick a point on a face, in the host model or inside a linked model, and returns
' that face. The element, document, pick point, materials and optionally a face id string come
' back through ByRef parameters. Execute only runs SelectFace with fresh locals and reports
' success whatever is picked. SelectFace loops on PickObject: each rejected pick shows a message
' and asks again, while a cancelled or failed pick returns Nothing. Host picks resolve the face
' straight from the reference; linked picks parse the nested element id out of the reference's
' stable representation and match a face in the linked document by the pick point.
#Region "Namespaces"
Imports System
Imports System.Collections.Generic
Imports System.Linq

Imports Autodesk.Revit
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
#End Region

<Transaction(TransactionMode.Manual)> _
<Journaling(JournalingMode.NoCommandData)> _
Public Class selectNestedFace
    Implements IExternalCommand
    ''' <summary>
    ''' The returned face and every ByRef output are discarded, and retFaceid is passed as Nothing,
    ''' so no face id string is built on this path.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, _
                    ByRef message As String, _
                    ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim uiapp As UIApplication = commandData.Application

        Dim hitpt As XYZ
        Dim pickedRef As Reference
        Dim retElement As Element
        Dim retdoc As Document
        Dim unhandled As Boolean = False
        Dim filter As Selection.ISelectionFilter = Nothing
        Dim prompt As String = "Please select a face"
        Dim retMaterial As List(Of Autodesk.Revit.DB.Material) = Nothing
        Dim retFaceid As String = Nothing
        Dim associatedSplitFaces As List(Of Autodesk.Revit.DB.Face) = Nothing
        Dim associatedSplitMaterials As List(Of Autodesk.Revit.DB.Material) = Nothing
        Dim retFace As Autodesk.Revit.DB.Face = SelectFace(uiapp, hitpt, pickedRef, retElement, retdoc, unhandled, filter, prompt, retMaterial, retFaceid, associatedSplitFaces, associatedSplitMaterials)
        Return Result.Succeeded
    End Function
    ''' <summary>
    ''' hitpt and retRef receive the raw pick, and retMaterial is replaced on each pick. For host
    ''' picks, retFaceid is filled only when the caller passes a non-Nothing string; linked picks
    ''' overwrite it. associatedSplitFaces and associatedSplitMaterials are set only when a host
    ''' wall face is picked. unhandled is reset on every new pick and stays True only if a linked
    ''' pick had no usable geometry and the user then cancels.
    ''' </summary>
    Public Shared Function SelectFace(uiapp As UIApplication,
                                      ByRef hitpt As XYZ, ByRef retRef As Reference, ByRef retElement As Element,
                                      ByRef retdoc As Document, Optional ByRef unhandled As Boolean = False,
                                      Optional ByVal filter As Selection.ISelectionFilter = Nothing,
                                      Optional ByVal prompt As String = "Please select a face",
                                      Optional ByRef retMaterial As List(Of Material) = Nothing,
                                      Optional ByRef retFaceid As String = Nothing,
                                      Optional ByRef associatedSplitFaces As List(Of Face) = Nothing,
                                      Optional ByRef associatedSplitMaterials As List(Of Material) = Nothing) As Autodesk.Revit.DB.Face
        Dim doc As Document = uiapp.ActiveUIDocument.Document
        ' Linked documents are gathered once, before the loop, and are later matched by title
        ' against the picked link element's name.
        Dim linkeddocs = Utils.GetLinkedDocuments(doc, "")
        Dim sel As Selection.Selection = uiapp.ActiveUIDocument.Selection

        While True
            Dim pickedRef As Reference = Nothing

            ' PickObject throws when the user cancels the pick; the catch turns that, and any
            ' other failure there, into a Nothing result instead of another prompt.
            Try
                If filter Is Nothing Then
                    pickedRef = sel.PickObject(Selection.ObjectType.PointOnElement, prompt)
                Else
                    pickedRef = sel.PickObject(Selection.ObjectType.PointOnElement, filter, prompt)
                End If
            Catch ex As Exception
                Return Nothing
            End Try

            If pickedRef IsNot Nothing Then
                retRef = pickedRef
                Dim pickPt As XYZ = pickedRef.GlobalPoint
                hitpt = pickPt
                retRef = pickedRef
                ' Materials are reset for each pick, so a rejected earlier pick leaves no
                ' materials behind.
                retMaterial = New List(Of Material)
                unhandled = False
                Dim e As Element = doc.GetElement(pickedRef.ElementId)

                ' An invalid LinkedElementId means the pick is on an element of this document.
                ' This branch either returns a face or asks again, so the stable-representation
                ' parsing below runs only for picks inside links.
                If pickedRef.LinkedElementId.IntegerValue = -1 Then
                    'here e is from this project and linked element id is -1
                    retElement = e
                    retdoc = doc
                    ' Only surface and instance references are accepted; any other reference type
                    ' shows a message and the user picks again.
                    If Not (pickedRef.ElementReferenceType = ElementReferenceType.REFERENCE_TYPE_SURFACE Or pickedRef.ElementReferenceType = ElementReferenceType.REFERENCE_TYPE_INSTANCE) Then
                        MsgBox("Selected item is not a face.")
                        Continue While
                    End If
                    Dim pickedFace As Face = TryCast(e.GetGeometryObjectFromReference(pickedRef), Face)
                    ' When the reference resolves to a geometry instance instead of a face, the
                    ' face is matched by pick point in the instance's symbol geometry, and that
                    ' call receives retMaterial, retdoc and retFaceid.
                    If pickedFace Is Nothing Then
                        Dim geoObj As GeometryObject = e.GetGeometryObjectFromReference(pickedRef)
                        If geoObj Is Nothing Then
                            MsgBox("No item found. Try again.")
                            Continue While
                        End If
                        pickedFace = faceUtils.matchFacefromGElemAndPoint(TryCast(geoObj, GeometryInstance).GetSymbolGeometry, pickedRef.GlobalPoint, retMaterial, retdoc, retFaceid)
                    Else
                        Dim pickedElem As Element = myGetElement(pickedRef.ElementId, Nothing)
                        Dim pickedWall As Wall = TryCast(pickedElem, Wall)
                        ' For walls, faces of each wall solid whose direction matches the picked
                        ' face's normal, sampled at UV (0.5,0.5), are collected with their
                        ' materials, so the caller also gets the wall's other faces pointing the
                        ' same way.
                        If pickedWall IsNot Nothing Then
                            Dim intersectFilter As New ElementIntersectsElementFilter(pickedElem)
                            Dim splitCol As New Collection
                            associatedSplitFaces = New List(Of Face)
                            associatedSplitMaterials = New List(Of Material)
                            Dim wallGeo As GeometryElement = pickedWall.Geometry(New Options With {.ComputeReferences = True, .IncludeNonVisibleObjects = False})
                            For Each wallObj As GeometryObject In wallGeo
                                Dim wallSolid As Solid = TryCast(wallObj, Solid)
                                If wallSolid IsNot Nothing Then
                                    Dim solidFaces As List(Of Face) = faceUtils.matchAllFacesfromSolidandFaceDirection(wallSolid, pickedFace.ComputeNormal(New UV(0.5, 0.5)))
                                    associatedSplitFaces.AddRange(solidFaces)
                                    For Each splitFace As Face In solidFaces
                                        Dim splitMat As Material = Nothing
                                        myFaceMaterial(splitFace, pickedWall, splitMat)
                                        ' Faces with no material add nothing, so
                                        ' associatedSplitMaterials can be shorter than
                                        ' associatedSplitFaces and their indexes need not line up.
                                        If splitMat IsNot Nothing Then associatedSplitMaterials.Add(splitMat)
                                    Next
                                End If
                            Next
                        End If
                    End If

                    Dim faceMatIds As New List(Of ElementId)
                    ' A face split into regions can carry several materials. Each region
                    ' contributes its painted material if painted, otherwise the one
                    ' myFaceMaterial reports, and duplicate ids are dropped. For example, two
                    ' regions with the same paint plus one unpainted region give two entries.
                    If pickedFace.HasRegions Then
                        For i As Integer = 0 To pickedFace.GetRegions.Count - 1
                            If retdoc.IsPainted(e.Id, pickedFace.GetRegions(i)) Then
                                Dim paintId = retdoc.GetElement(retdoc.GetPaintedMaterial(e.Id, pickedFace.GetRegions(i))).Id
                                If Not faceMatIds.Contains(paintId) Then faceMatIds.Add(paintId)
                            Else
                                Dim regionMat As Material = Nothing
                                Dim paintId = myFaceMaterial(pickedFace.GetRegions(i), e, regionMat)
                                If Not faceMatIds.Contains(paintId) Then faceMatIds.Add(paintId)
                            End If
                        Next
                        Dim faceMats As New List(Of Material)
                        For Each matId As ElementId In faceMatIds
                            faceMats.Add(doc.GetElement(matId))
                        Next
                        retMaterial = faceMats
                    ElseIf retdoc.IsPainted(e.Id, pickedFace) Then
                        retMaterial.Add(retdoc.GetElement(retdoc.GetPaintedMaterial(e.Id, pickedFace)))
                    Else
                        retMaterial.Add(retdoc.GetElement(pickedFace.MaterialElementId))
                    End If

                    ' Building the id string can throw for some geometry; the catch turns that
                    ' into a prompt to pick again instead of failing the command.
                    Try
                        If retFaceid IsNot Nothing Then retFaceid = faceUtils.getFaceIDstringUsingElementPickedFace_and_PickedReference(retElement, pickedFace, pickedRef)
                        Return pickedFace
                    Catch ex As Exception
                        MsgBox("Unable to process this type of item. Make sure to select a face.")
                        Continue While
                    End Try
                End If

                ' For linked picks, the element id inside the link is read from the ':'-separated
                ' stable representation. It is normally the third-from-last token, or the last
                ' token when that one is "0". With exactly seven tokens the fourth-from-last is
                ' used, overriding both. With five tokens, pos starts at 2 and moves to 4 if token
                ' 2 is "0".
                Dim path() As String = pickedRef.ConvertToStableRepresentation(doc).Split(":")
                Dim pos As Integer = path.Length - 3

                If path(pos) = "0" Then pos = path.Length - 1
                Dim bound As Integer = path.GetUpperBound(0)
                If bound.Equals(6) Then pos = path.Length - 4
                Dim idText As String = path(pos)

                Dim id As Integer
                ' A token that is not a number leaves id at 0.
                Int32.TryParse(idText, id)

                Dim TypeE As Type = e.GetType
                ' The runtime type must be exactly one of these three; derived types such as
                ' FamilyInstance go to the Else branch and are handled like host picks.
                If GetType(RevitLinkType) = TypeE OrElse GetType(RevitLinkInstance) = TypeE OrElse GetType(Instance) = TypeE Then
                    For Each nestDoc As Document In linkeddocs
                        ' A link is matched to a document when the element's name contains that
                        ' document's title. The first matching instance either returns a face or
                        ' asks for another pick.
                        If e.Name.Contains(nestDoc.Title) Then
                            Dim linkInst = TryCast(e, Instance)
                            If linkInst IsNot Nothing Then
                                ' The pick point is moved into the link's own coordinates, because
                                ' the faces read from the linked document are in those
                                ' coordinates.
                                pickPt = linkInst.GetTransform.Inverse.OfPoint(pickPt)
                                Dim nestElement = nestDoc.GetElement(New ElementId(id))
                                If nestElement Is Nothing Then
                                    MsgBox("Unable to handle this type of item")
                                    Continue While
                                Else
                                    retElement = nestElement
                                    retdoc = nestDoc
                                    'For linked nest elements where we are selecting the nested element and then face, the face might not know anything about material and openings for proper id generation
                                    Dim opt As New Options
                                    opt.ComputeReferences = True
                                    Dim geo2 = nestElement.Geometry(opt)
                                    Dim nestedOutSideElem As Element = Nothing
                                    ' When the nested element has no geometry, the element named
                                    ' by LinkedElementId in the linked document is tried instead,
                                    ' and the face id is then built from that outer element's id.
                                    If geo2 Is Nothing Then
                                        'this element might be a layered type nested element without geometry, we need to search higher up on the chain for geometry and openinga and material information
                                        nestedOutSideElem = retdoc.GetElement(pickedRef.LinkedElementId)
                                        geo2 = nestedOutSideElem.Geometry(opt)
                                        If geo2 Is Nothing Then
                                            'this is a fringe case where the code did not return a viable element
                                            unhandled = True
                                            MsgBox("Unable to handle this type of item. Make sure to pick an entire wall face.")
                                            Continue While
                                        End If
                                    End If
                                    Dim idString As String = ""
                                    Dim f = faceUtils.matchFacefromGElemAndPoint(geo2, pickPt, retMaterial, retdoc, idString)
                                    If nestedOutSideElem Is Nothing Then
                                        retFaceid = faceUtils.buildIDstring(retElement.Id, idString, retdoc)
                                    Else
                                        retFaceid = faceUtils.buildIDstring(nestedOutSideElem.Id, idString, retdoc)
                                    End If
                                    If f IsNot Nothing Then
                                        Return f
                                    Else
                                        MsgBox("Unable to pick a face for this nested item type: " & retElement.GetType.ToString)
                                        Continue While
                                    End If
                                End If
                            End If

                        End If
                    Next

                    ' Reached when no linked document title matches the picked element's name, or
                    ' none of the matches is an Instance.
                    Exit While
                Else
                    ' Picks inside links on elements that are not link types are handled like host
                    ' picks, but without the reference-type check or the wall face collection of
                    ' the first branch.
                    retElement = e
                    retdoc = doc
                    Dim myface As Face = TryCast(e.GetGeometryObjectFromReference(pickedRef), Face)
                    If myface Is Nothing Then

                        Dim go As GeometryObject = e.GetGeometryObjectFromReference(pickedRef)
                        If go Is Nothing Then
                            MsgBox("No item found. Try again.")
                            Continue While
                        Else
                            myface = faceUtils.matchFacefromGElemAndPoint(TryCast(go, GeometryInstance).GetSymbolGeometry, pickedRef.GlobalPoint, retMaterial, retdoc, retFaceid)
                        End If
                    End If

                    Dim matList As New List(Of ElementId)
                    If retMaterial Is Nothing Then retMaterial = New List(Of Autodesk.Revit.DB.Material)

                    If myface.HasRegions Then
                        For i As Integer = 0 To myface.GetRegions.Count - 1
                            If retdoc.IsPainted(e.Id, myface.GetRegions(i)) Then
                                Dim paintId = retdoc.GetElement(retdoc.GetPaintedMaterial(e.Id, myface.GetRegions(i))).Id
                                If Not matList.Contains(paintId) Then matList.Add(paintId)
                            Else
                                ' Unpainted regions here use the region's own MaterialElementId,
                                ' unlike the first branch, which asks myFaceMaterial.
                                Dim paintId = myface.GetRegions(i).MaterialElementId
                                If Not matList.Contains(paintId) Then matList.Add(paintId)
                            End If
                        Next
                        Dim retmatlist As New List(Of Material)
                        For Each matel As ElementId In matList
                            retmatlist.Add(doc.GetElement(matel))
                        Next
                        retMaterial = retmatlist
                    Else
                        If retdoc.IsPainted(e.Id, myface) Then
                            retMaterial.Add(retdoc.GetElement(retdoc.GetPaintedMaterial(e.Id, myface)))
                        Else
                            retMaterial.Add(retdoc.GetElement(myface.MaterialElementId))
                        End If
                    End If

                    Try
                        ' As in the first branch, the id string is built only when the caller
                        ' passed a non-Nothing retFaceid.
                        If retFaceid IsNot Nothing Then retFaceid = faceUtils.getFaceIDstringUsingElementPickedFace_and_PickedReference(retElement, myface, pickedRef)
                        Return myface
                    Catch ex As Exception
                        MsgBox("Unable to process this type of item. Make sure to select a face.")
                        Continue While
                    End Try
                End If
            End If
        End While
        ' Reached only through Exit While, after a link pick that could not be matched to a linked
        ' document.
        Return Nothing
    End Function

End Class
