' Collects the elements of a category that lie inside a view's crop region, in the host model and
' optionally in each linked model, narrows them to given rooms, and records a Reference for each
' kept element. The plan and elevation entry points gather the view's link instances through
' visibleInView. They run the crop-box search once for the host document and once per link, then
' append the results into one list. The multi-category variants repeat that per category. The
' ByRef refLis is shared by every call in a chain, so references accumulate across categories and
' links. The plan search builds an outline from the crop shape and the view range, queries a
' FilteredElementCollector, then filters by room, with walls matched through the room boundaries
' gathered by getWallsOfRoom.
Imports System.Reflection.Emit
Imports System.Windows.Forms.LinkLabel
Imports Autodesk.Revit.DB
Imports ZentaDex.tagPointClass
Partial Public Class tagView

    ''' <summary>
    ''' Plan-view entry point: the host is searched first, then each gathered link instance when
    ''' includeLinks is set, passing the link's document and total transform. v goes to a ViewPlan
    ''' parameter, so a view that is not a ViewPlan fails at that call with an invalid cast.
    ''' </summary>
    Public Shared Function updGetCatElementsinPlanView(v As View, rms As List(Of Architecture.Room), Optional cat As Category = Nothing,
                                                    Optional subFams As Boolean = False, Optional includeLinks As Boolean = False,
                                                    Optional ByRef refLis As List(Of Reference) = Nothing,
                                                    Optional familyInstancesOnly As Boolean = False,
                                                    Optional intersectsBB As Boolean = True,
                                                    Optional rmRefLis As List(Of Reference) = Nothing) As List(Of Element)
        ' refLis is ByRef, so creating it here hands the caller a list even when none was passed;
        ' the crop-box search adds to it without a null check.
        If (IsNothing(refLis)) Then refLis = New List(Of Reference)
        Dim ListoflinkInstances As New List(Of RevitLinkInstance)
        Dim doc As Document = v.Document
        ' ListoflinkInstances is filled only through this call; if it stays empty the link loop
        ' below does nothing.
        visibleInView(doc, v, ListoflinkInstances)
        Dim cropelements As List(Of Element) = updElementsInsidePlanCropBox(v, , , cat, refLis, , familyInstancesOnly, subFams, rms, intersectsBB, rmRefLis)
        If includeLinks Then
            Dim linkfams As New List(Of Element)
            For Each li In ListoflinkInstances
                Dim ldoc As Document = li.GetLinkDocument
                Dim t As Transform = li.GetTotalTransform
                ' Each link gets its own document and transform, while the rooms and refLis are
                ' shared, so link results and their link references land beside the host ones.
                Dim lfam As List(Of Element) = updElementsInsidePlanCropBox(v, ldoc, t, cat, refLis, li, familyInstancesOnly, subFams, rms, intersectsBB, rmRefLis)
                linkfams.myAdd(lfam)
            Next
            cropelements.myAdd(linkfams)
        End If
        Return cropelements

    End Function

    'Option to add more categories
    Public Shared Function updGetMultiCatElementsinElevationView(v As View, rms As List(Of Architecture.Room), Optional cat As List(Of Category) = Nothing,
                                                    Optional subFams As Boolean = False, Optional includeLinks As Boolean = False,
                                                    Optional ByRef refLis As List(Of Reference) = Nothing,
                                                    Optional intersectsBB As Boolean = True) As List(Of Element)

        Dim cropelements As New List(Of Element)

        ' cat must not be Nothing despite being Optional, since For Each over Nothing throws. Each
        ' category runs the full single-category search, link pass included, with
        ' familyInstancesOnly forced to False, and refLis keeps growing across categories.
        For Each c In cat
            Dim curcropelements As List(Of Element) = UpdGetCatElementsinElevationView(v, rms, c, subFams, includeLinks, refLis, False, intersectsBB)
            cropelements.myAdd(curcropelements)
        Next
        Return cropelements

    End Function

    ''' <summary>
    ''' Elevation and section counterpart of the plan entry point; its link pass uses the inverse of
    ''' the link instance's transform rather than the total transform used for plans. ListWall2 and
    ''' ListRoom are handed to visibleInView but not read afterwards.
    ''' </summary>
    Public Shared Function UpdGetCatElementsinElevationView(v As View, rms As List(Of Architecture.Room), Optional cat As Category = Nothing,
                                                    Optional subFams As Boolean = False, Optional includeLinks As Boolean = False,
                                                    Optional ByRef refLis As List(Of Reference) = Nothing,
                                                    Optional familyInstancesOnly As Boolean = False,
                                                    Optional intersectsBB As Boolean = True,
                                                    Optional rmRefList As List(Of Reference) = Nothing) As List(Of Element)
        Dim ListoflinkInstances As New List(Of RevitLinkInstance)
        Dim ListWall2 As List(Of Wall)
        Dim ListRoom As List(Of Architecture.Room)
        visibleInView(v.Document, v, ListoflinkInstances, ListWall2, ListRoom)
        Dim cropelements As List(Of Element) = UpdElementsInsideElevationCropBox(v, , , cat, refLis, , familyInstancesOnly, subFams, rms, intersectsBB, rmRefList)
        If includeLinks Then
            Dim linkfams As New List(Of Element)
            For Each li In ListoflinkInstances
                Dim ldoc As Document = li.GetLinkDocument
                Dim t As Transform = li.GetTransform.Inverse
                Dim lfam As List(Of Element) = UpdElementsInsideElevationCropBox(v, ldoc, t, cat, refLis, li, familyInstancesOnly, subFams, rms, intersectsBB, rmRefList)
                linkfams.myAdd(lfam)
            Next
            cropelements.myAdd(linkfams)
        End If
        Return cropelements
    End Function


    Public Shared Function UpdGetMultiCatFamilyInstancesinView(v As View, rms As List(Of Architecture.Room),
                                                               Optional cat As List(Of Category) = Nothing,
                                                               Optional subFams As Boolean = False, Optional includeLinks As Boolean = False,
                                                               Optional ByRef refLis As List(Of Reference) = Nothing, Optional ByVal rmRefLis As List(Of Reference) = Nothing) As List(Of FamilyInstance)
        Dim tmp As New List(Of FamilyInstance)
        ' The branch is chosen by the enum name: any view type whose name contains "plan"
        ' (FloorPlan, CeilingPlan and the like) takes the plan search, and every other type goes
        ' to the elevation search. Both branches ask for family instances only with bounding-box
        ' intersection, and forward rmRefLis so referenced rooms can narrow the result.
        If v.ViewType.ToString.ToLower.Contains("plan") Then
            For Each tempcat In cat
                Dim cropelements As List(Of Element) = updGetCatElementsinPlanView(v, rms, tempcat, subFams, includeLinks, refLis, True, True, rmRefLis)
                ' Only the FamilyInstance elements of each category's result are appended.
                tmp.myAdd(cropelements.myGetFamilyInstances)
            Next
        Else 'and elevstion or section
            For Each tempcat In cat
                Dim cropelements As List(Of Element) = UpdGetCatElementsinElevationView(v, rms, tempcat, subFams, includeLinks, refLis, True, True, rmRefLis)
                tmp.myAdd(cropelements.myGetFamilyInstances)
            Next
        End If

        Return tmp
    End Function

    Public Shared Function UpdGetCatFamilyInstancesinElevationView(v As View, rms As List(Of Architecture.Room), Optional cat As Category = Nothing, Optional subFams As Boolean = False, Optional includeLinks As Boolean = False, Optional ByRef refLis As List(Of Reference) = Nothing) As List(Of FamilyInstance)

        Dim ListoflinkInstances As New List(Of RevitLinkInstance)
        ' subFams decides whether sub-family references are added to refLis; the cast below drops
        ' anything that is not a FamilyInstance.
        Dim cropelements As List(Of Element) = UpdGetCatElementsinElevationView(v, rms, cat, subFams, includeLinks, refLis, False)
        Dim tmp As New List(Of FamilyInstance)
        ' The search ran with familyInstancesOnly False, so the collector returned every element
        ' of the category; TryCast gives Nothing for system elements such as walls, which are
        ' dropped here.
        For Each e In cropelements
            Dim vfi As FamilyInstance = TryCast(e, FamilyInstance)
            If vfi IsNot Nothing Then
                tmp.Add(vfi)
            End If
        Next
        Return tmp
    End Function


    ''set the BB min and max appropriately
    Public Shared Function setBBMinMax(ByRef pmin As XYZ, ByRef pmax As XYZ)
        ' Sorts each axis independently so the Outline built from the pair is not inverted.
        ' Example: pmin (5,0,3) and pmax (1,2,1) become (1,0,1) and (5,2,3).
        Dim pmin1 As New XYZ(Math.Min(pmin.X, pmax.X),
                                Math.Min(pmin.Y, pmax.Y),
                                Math.Min(pmin.Z, pmax.Z))
        Dim pmax1 As New XYZ(Math.Max(pmin.X, pmax.X),
                                Math.Max(pmin.Y, pmax.Y),
                                Math.Max(pmin.Z, pmax.Z))
        pmin = pmin1
        pmax = pmax1
    End Function

    ''get the crop shape boundary as list of XYZ
    Public Shared Function getCropShapePoints(v As View) As List(Of XYZ)
        ''r301 try crop region shape manager
        Dim vcrm As ViewCropRegionShapeManager = v.GetCropRegionShapeManager
        ' Only the first loop of the crop shape is used. When the view has no crop shape, Exit
        ' Function leaves the result Nothing, which updElementsInsidePlanCropBox checks before
        ' use.
        Dim cs As List(Of CurveLoop) = vcrm.GetCropShape
        If cs IsNot Nothing AndAlso cs.Count > 0 Then
            Return vcrm.GetCropShape.First.curveloopPtsasPts
        Else
            Exit Function
        End If
    End Function

    ''get the min and max XYZ of a list of points after transforming each point
    Public Shared Function getMinandMaxPt(pts As List(Of XYZ), t As Transform) As BoundingBoxXYZ
        ' Each point is mapped through t first, and the box is then taken from myGetMinXYZ and
        ' myGetMaxXYZ of the mapped points, so it lies in t's target coordinates.
        Dim newpts As New List(Of XYZ)
        For Each p In pts
            newpts.Add(t.OfPoint(p))
        Next
        Dim minpt As XYZ = myGetMinXYZ(newpts)
        Dim maxpt As XYZ = myGetMaxXYZ(newpts)
        Dim cropbb As New BoundingBoxXYZ
        cropbb.Max = maxpt
        cropbb.Min = minpt
        Return cropbb
    End Function

    ''get all elements that intersect with the crop box of a plan view
    Public Shared Function updElementsInsidePlanCropBox(pView As ViewPlan, Optional doc As Document = Nothing,
                                                      Optional tt As Transform = Nothing, Optional cat As Category = Nothing,
                                                      Optional ByRef refLis As List(Of Reference) = Nothing,
                                                      Optional LinkInst As RevitLinkInstance = Nothing,
                                                      Optional FamInstOnly As Boolean = False, Optional subFams As Boolean = False,
                                                      Optional rms As List(Of Architecture.Room) = Nothing,
                                                      Optional intersectsBB As Boolean = True, Optional ByVal rmRefList As List(Of Reference) = Nothing) As List(Of Element)

        ' Without a document or transform the search runs on the view's own model in its own
        ' coordinates; for a link, the crop points are mapped by the inverse of the supplied
        ' transform into the link's coordinates.
        If IsNothing(doc) Then doc = pView.Document
        If IsNothing(tt) Then tt = Transform.Identity
        ' viewElevation carries two heights: X is used as the top and Y as the bottom of the
        ' vertical range.
        Dim viewElevation As XYZ = pView.myViewPlanTopandBottomRL
        Dim cropBoundary As List(Of XYZ) = getCropShapePoints(pView)
        ' If the crop shape is missing while cropping is active, this default box's Min and Max
        ' are used as they are.
        Dim cropBB As New BoundingBoxXYZ
        ''we need to get min z from the base level
        ''get the crop shape from view
        If Not IsNothing(cropBoundary) Then
            cropBB = getMinandMaxPt(cropBoundary, tt.Inverse)
        End If

        Dim tbb1 As XYZ = New XYZ
        Dim tbb2 As XYZ = New XYZ
        ' With cropping off, the horizontal extent is made huge so nothing is excluded; the Z
        ' values given here are replaced two steps later.
        If (Not pView.CropBoxActive) Then
            'get a very large Boundingbox around the view range
            cropBB = getMinandMaxPt(New List(Of XYZ) From {New XYZ(-8.988465674311579E+307, -8.988465674311579E+307, viewElevation.Y - 1),
                                                           New XYZ(8.988465674311579E+307, -8.988465674311579E+307, viewElevation.Y - 1),
                                                           New XYZ(8.988465674311579E+307, 8.988465674311579E+307, viewElevation.X + 1),
                                                           New XYZ(-8.988465674311579E+307, 8.988465674311579E+307, viewElevation.Y - 1)}, tt)
        End If
        ' Only Z is replaced, so the horizontal extent comes from the crop and the vertical extent
        ' from the view range widened by one unit on each side. Example: top 10 and bottom 0 give
        ' Z from -1 to 11.
        tbb1 = cropBB.Min.mySetZ(viewElevation.Y - 1)
        tbb2 = cropBB.Max.mySetZ(viewElevation.X + 1)

        ' Transformed corners can swap order on an axis, so they are sorted before the Outline is
        ' built.
        setBBMinMax(tbb1, tbb2)
        ''r301
        Dim ank As New Transaction(pView.Document, "Line")

        ' Starting a transaction while the document is already in one throws, so it starts only
        ' when the document is not modifiable, and is committed at once with no changes in
        ' between.
        If Not pView.Document.IsModifiable Then ank.Start()


        If ank.HasStarted Then
            ank.Commit()
        End If

        Dim cropoutline As New Outline(tbb1, tbb2)
        ' cat is used without a null check here, so this search needs a category.
        Dim cropFilter As New ElementCategoryFilter(cat.myCategoryasBuiltinCategory)
        Dim cropcol As New FilteredElementCollector(doc)
        Dim cropelements As New List(Of Element)
        ' BoundingBoxIsInsideFilter keeps only elements whose box lies wholly within the outline;
        ' BoundingBoxIntersectsFilter also keeps those crossing its edge.
        If Not intersectsBB Then
            Dim paBBfilter As New BoundingBoxIsInsideFilter(cropoutline)
            If FamInstOnly Then
                cropelements = cropcol.WherePasses(cropFilter).OfClass(GetType(FamilyInstance)).WherePasses(paBBfilter).ToElements()
            Else
                cropelements = cropcol.WherePasses(cropFilter).WherePasses(paBBfilter).ToElements()
            End If
        Else
            Dim paBBfilter As New BoundingBoxIntersectsFilter(cropoutline)
            If FamInstOnly Then
                cropelements = cropcol.WherePasses(cropFilter).OfClass(GetType(FamilyInstance)).WherePasses(paBBfilter).ToElements()
            Else
                cropelements = cropcol.WherePasses(cropFilter).WherePasses(paBBfilter).ToElements()
            End If
        End If

        ' Family-instance searches and non-wall categories are narrowed by elementsInRooms. Walls
        ' are instead matched against the boundaries of the rooms in rmRefList; when that list is
        ' Nothing or empty, walls stay unfiltered by room.
        If (FamInstOnly) Then
            cropelements = elementsInRooms(cropelements, rms, rmRefList)
        Else
            If myCategoryasBuiltinCategory(cat) = BuiltInCategory.OST_Walls Then
                ''r301
                Dim walls1 As New List(Of Wall)
                Dim FWalls1 As New List(Of FaceWall)
                Dim tempFWallsInRoom As New List(Of Element)

                If Not rmRefList Is Nothing AndAlso rmRefList.Count <> 0 Then
                    For Each r In rmRefList
                        Dim phdoc As Document = Nothing
                        ' Each room comes from its reference, and its link instance is passed so
                        ' getWallsOfRoom accepts a room from a linked model.
                        Dim rme As Architecture.Room = CType(r.myGetElement(phdoc), Architecture.Room)
                        Dim rmLink As RevitLinkInstance = r.myGetLinkInstance
                        getWallsOfRoom(rme, tempFWallsInRoom, walls1, FWalls1, Nothing, False, rmLink)
                    Next
                    ''at this point walls refer to the main document and walls1 and FWalls1 from the rooms can be from a link
                    ''we add the the first block and the second bloack bb filter if they are not present as we assume they will fall in the
                    ''bbfilter anyway
                    Dim newcropelements1 As New List(Of Element)
                    For Each c In cropelements
                        ' A crop element survives only if myContainsElement finds it among the
                        ' boundary walls gathered from all rooms.
                        If myContainsElement(tempFWallsInRoom, c) Then
                            newcropelements1.Add(c)
                        End If
                    Next
                    cropelements = newcropelements1
                End If
            Else
                cropelements = elementsInRooms(cropelements, rms, rmRefList)
            End If
        End If

        ' Every kept element gets one Reference unless it is a sub-family and subFams is off;
        ' elements from a link get a link reference through LinkInst so it is valid in the host
        ' document.
        If LinkInst IsNot Nothing Then
            For Each ccele In cropelements
                If subFams Then
                    Dim rf1 As New Reference(ccele)
                    refLis.Add(rf1.CreateLinkReference(LinkInst))
                ElseIf Not ccele.myIsSubFam Then
                    Dim rf1 As New Reference(ccele)
                    refLis.Add(rf1.CreateLinkReference(LinkInst))
                End If
            Next
        Else
            For Each ccele In cropelements
                If subFams Then
                    refLis.Add(New Reference(ccele))
                ElseIf Not ccele.myIsSubFam Then
                    refLis.Add(New Reference(ccele))
                End If

            Next
        End If
        Return cropelements

    End Function

    ''test function to see all of the wall , faceWall, and room given a room represented as a bounding box
    Public Shared Function getWallsOfRoom(rm As Architecture.Room,
                                          Optional ByRef refEles As List(Of Element) = Nothing,
                                                         Optional ByRef refWalls As List(Of Wall) = Nothing,
                                                         Optional ByRef refFaceWalls As List(Of FaceWall) = Nothing,
                                                         Optional ByRef mwpts As List(Of myRoomWallTagPoint) = Nothing,
                                                         Optional ByVal isElev As Boolean = False,
                                                         Optional ByVal LinkInstance As RevitLinkInstance = Nothing) As List(Of Reference)
        ' A missing room, or a linked room with no link instance, returns Nothing before the ByRef
        ' lists are touched, since its references could not be made valid in the host.
        If rm Is Nothing Then
            Return Nothing
        End If
        If (rm.Document.IsLinked AndAlso LinkInstance Is Nothing) Then
            MsgBox("Bad call to getWallsOfRoom")
            Return Nothing
        End If

        ''create a datastructure to hold objects returned by room's getboundarysegments method
        Dim refListToMain As New List(Of Reference)
        ' Each ByRef list is created only when Nothing and otherwise appended to, never cleared,
        ' which lets callers gather walls over several rooms.
        If refEles Is Nothing Then
            refEles = New List(Of Element)
        End If

        If refWalls Is Nothing Then
            refWalls = New List(Of Wall)
        End If
        If refFaceWalls Is Nothing Then
            refFaceWalls = New List(Of FaceWall)
        End If

        If mwpts Is Nothing Then
            mwpts = New List(Of myRoomWallTagPoint)
        End If
        If rm Is Nothing Then
            Return Nothing
        End If

        ' The room's bounding-box midpoint and its Z are handed to every tag point built below.
        Dim rpz As Double = rm.BoundingBox(Nothing).myMidPoint.Z
        Dim rmMid As XYZ = rm.BoundingBox(Nothing).myMidPoint
        ' Boundaries are taken at wall centrelines without free boundary faces. A wall bounding
        ' several segments is added once per segment, so the output lists can hold repeats.
        For Each seg As IList(Of BoundarySegment) In rm.GetBoundarySegments(New SpatialElementBoundaryOptions With {.SpatialElementBoundaryLocation = SpatialElementBoundaryLocation.Center, .StoreFreeBoundaryFaces = False})
            For Each bs As Autodesk.Revit.DB.BoundarySegment In seg

                ' The segment's element is looked up in the room's own document; when it is a
                ' loaded link instance, the wall is fetched from that link's document by
                ' LinkElementId instead.
                Dim ble As Element = bs.ElementId.myGetElement(rm.Document)
                Dim ble2 As RevitLinkInstance = TryCast(ble, RevitLinkInstance)
                If (ble2 IsNot Nothing AndAlso ble2.GetLinkDocument IsNot Nothing) Then
                    ble = ble2.GetLinkDocument.GetElement(bs.LinkElementId)
                End If
                If (TypeOf ble Is Wall) Then
                    refEles.Add(ble)
                    Dim link1 As ElementId = bs.LinkElementId

                    ' A Nothing ble2 means the wall lives in the room's document, so its reference
                    ' goes through the room's link instance when the room itself is linked.
                    If (ble2 Is Nothing) Then
                        Dim rwtp As New myRoomWallTagPoint(ble, bs, LinkInstance, isElev, rpz, rmMid, rm, Nothing)
                        mwpts.Add(rwtp)
                        If (ble IsNot Nothing) Then
                            refWalls.Add(ble)
                        End If
                        If (Not LinkInstance Is Nothing) Then
                            refListToMain.Add((New Reference(ble)).CreateLinkReference(LinkInstance))
                        Else
                            refListToMain.Add(New Reference(ble))
                        End If
                    Else
                        ''need to be false
                        If (ble IsNot Nothing) Then
                            refWalls.Add(ble)
                            Dim r As New Reference(ble)
                            refListToMain.Add(r.CreateLinkReference(ble2))
                            Dim rwtp As New myRoomWallTagPoint(ble, bs, ble2, isElev, rpz, rmMid, rm, Nothing)
                            mwpts.Add(rwtp)
                        End If
                    End If

                End If
            Next
        Next
        Return refListToMain
    End Function

    Public Shared Function elementsInRooms(eles As List(Of Element), rms As List(Of Architecture.Room), rmrefLis As List(Of Reference)) As List(Of Element)
        ' Nothing or an empty room list means no room constraint, so the input comes back
        ' unchanged; otherwise only elements for which isInRoom holds with rms are kept.
        If eles Is Nothing Or rms Is Nothing Then Return eles
        If rms.Count = 0 Then Return eles

        Dim newcropelements1 As New List(Of Element)
        For Each c In eles
            If isInRoom(c, rms) Then
                newcropelements1.Add(c)
            End If


        Next
        Return newcropelements1
    End Function

End Class
