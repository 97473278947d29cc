Imports Autodesk.Revit
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture

''' <summary>
''' With manual transaction mode, the command opens and closes every transaction itself.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual), Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class dims

    ''' <summary>
    ''' These shared fields are set by the entry subs before any dimensioning; the other methods
    ''' read them.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared dimSettings As myDimsClass
    Public Shared dimType As DimensionType 'Set in getDimSEttings


    ''' <summary>
    ''' Selects the reference pattern built in getWallFacesAsReferences.
    ''' </summary>
    Public Enum wallFaces
        SideFaces = 0
        CoreFaces = 1
        CoreCentre = 2
        Item2 = 3
        OverallCentre = 4
        AllFaces = 5
    End Enum

    Enum lineAngle
        Horizontal = 0
        Vertical = 1
        Free = 2
    End Enum

    '---------------------------------
    '-----------Functions-------------
    '---------------------------------
#Region "Functions"

    ''' <summary>
    ''' Collects planar faces parallel to normal from instance symbol geometry and from plain
    ''' solids. A face already listed under the same transform is skipped.
    ''' </summary>
    Private Shared Function getElementFacesofDirection(ByVal e As Element, ByVal normal As XYZ, ByVal opt As Options) As List(Of myMultiFace)
        Dim rtnList As New List(Of myMultiFace)


        Dim geomElem As GeometryElement = e.Geometry(opt)

        'to get faces, we need to iterate the geometry elements to find solids.
        For Each geoObject As GeometryObject In geomElem
            Dim instance As GeometryInstance = TryCast(geoObject, GeometryInstance)
            If instance IsNot Nothing Then
                Dim geomObjs As List(Of GeometryObject) = instance.GetSymbolGeometry().ToList()
                For Each geometricObj As GeometryObject In geomObjs
                    'We can check if the face is horizontal by comparing its normal and the work plane normal,
                    'here we use the Z axis. Get all of the faces that are horizontal and return them all.
                    Dim faces As List(Of Face) = getGeometryObjectFacesofSpecificDirection(geometricObj, instance.Transform.OfVector(normal))
                    If faces IsNot Nothing Then
                        For Each fnew In faces
                            Dim mFace As New myMultiFace
                            mFace.ReferenceFace = fnew
                            ' The instance transform is stored with each face so its symbol-space
                            ' coordinates can be related to the model.
                            mFace.Transform = instance.Transform
                            If Not ExtensionsModule.myMultiFacesListContainsTransFace(rtnList, mFace) Then rtnList.Add(mFace)
                        Next
                    End If
                Next geometricObj
            Else
                Dim solid As Solid = TryCast(geoObject, Solid)
                If solid IsNot Nothing Then

                    For Each fnew As Face In solid.Faces
                        Dim pFace As PlanarFace = TryCast(fnew, PlanarFace)
                        Debug.Assert(pFace IsNot Nothing, "expected planar wall faces")
                        If pFace IsNot Nothing Then
                            If XYZMath.IsParallel(normal, pFace.FaceNormal) Then
                                Dim mFace As New myMultiFace
                                mFace.ReferenceFace = fnew
                                mFace.Transform = Transform.Identity
                                If Not ExtensionsModule.myMultiFacesListContainsTransFace(rtnList, mFace) Then rtnList.Add(mFace)
                            End If
                        End If
                    Next
                End If


            End If
        Next geoObject

        Return rtnList
    End Function

    ''' <summary>
    ''' Returns Nothing when geo is not a Solid, so callers must check. Non-planar faces are
    ''' skipped; the Assert only fires in debug builds.
    ''' </summary>
    Private Shared Function getGeometryObjectFacesofSpecificDirection(ByVal geo As GeometryObject, ByVal normal As XYZ) As List(Of Face)
        Dim solid As Solid = TryCast(geo, Solid)
        If solid IsNot Nothing Then
            Dim rtnList As New List(Of Face)

            For Each fnew As Face In solid.Faces
                Dim pFace As PlanarFace = TryCast(fnew, PlanarFace)
                Debug.Assert(pFace IsNot Nothing, "expected planar wall faces")
                If pFace IsNot Nothing Then
                    If XYZMath.IsParallel(normal, pFace.FaceNormal) Then
                        If Not ExtensionsModule.myFacesListContains(rtnList, fnew, Nothing) Then rtnList.Add(fnew)
                    End If
                End If
            Next
            Return rtnList
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing for curtain walls. Otherwise returns the materials of every layer from the
    ''' first core layer to the last, both included.
    ''' </summary>
    Private Shared Function getWallStructuralLayerMaterials(ByVal w As Wall) As List(Of ElementId)
        Dim rtnList As New List(Of ElementId)
        Dim wt As WallType = CType(myGetElement(w.GetTypeId, w.Document), WallType)
        If wt.Kind = WallKind.Curtain Then Return Nothing 'return nothing for curtain wall as structural previously returned notnothing

        Dim wallCompStructure As CompoundStructure = wt.GetCompoundStructure()
        Dim wallStructLayers As List(Of CompoundStructureLayer) = wallCompStructure.GetLayers()

        Dim firstCoreIndx As Integer = wallCompStructure.GetFirstCoreLayerIndex()
        Dim lastCoreIndx As Integer = wallCompStructure.GetLastCoreLayerIndex()

        For i As Integer = firstCoreIndx To lastCoreIndx
            rtnList.Add(wallStructLayers(i).MaterialId)
        Next
        Return rtnList

    End Function

    ''' <summary>
    ''' Returns references of free Line geometry whose direction matches normal. When allWallFaces
    ''' is set or the wall is a curtain wall, IncludeNonVisibleObjects is set on the caller's
    ''' Options object, and it stays set after return.
    ''' </summary>
    Public Shared Function getAllCurtainWallReferencesOfDirection(ByVal e As Element, ByVal normal As XYZ, ByVal opt As Options, Optional allWallFaces As Boolean = False) As List(Of Reference)
        Dim rtnList As New List(Of Reference)

        Dim wAll As Wall = CType(e, Wall)
        Dim wt As WallType = CType(myGetElement(wAll.GetTypeId, e.Document), WallType)
        Dim wCurveLine As Line = wallcurveline(wAll)
        Dim ep0 As XYZ = wCurveLine.GetEndPoint(0)
        Dim ep1 As XYZ = wCurveLine.GetEndPoint(1)


        If allWallFaces Or wt.Kind = WallKind.Curtain Then
            opt.IncludeNonVisibleObjects = True 'needed for curtain walls - but low lines are visible so this should be not do if allwall option used?
        End If

        Dim myWallLines As New List(Of Line)
        Dim lineList As New List(Of Line)
        Dim geomElem As GeometryElement = e.Geometry(opt)

        For Each geoObject As GeometryObject In geomElem

            ' Types are compared by full type name, so only objects whose runtime type is exactly
            ' Line or Solid are handled.
            Dim stype As String = geoObject.GetType.ToString
            If stype = GetType(Line).ToString Then
                Dim line As Line = TryCast(geoObject, Line)

                If line IsNot Nothing Then
                    lineList.Add(line)
                    If nearlyequals(line.Direction, normal, 0.001, False, True) Then
                        If Not myContainsLine(myWallLines, line) Then
                            myWallLines.Add(line)
                        End If
                    End If
                End If
            ElseIf stype = GetType(Solid).ToString Then


                Dim solid As Solid = TryCast(geoObject, Solid)
                If solid IsNot Nothing Then
                    For Each fnew As Face In solid.Faces
                        Dim pFace As PlanarFace = TryCast(fnew, PlanarFace)
                        Dim mat As Material = myGetElement(fnew.MaterialElementId)
                        If pFace IsNot Nothing Then
                            If XYZMath.IsParallel(normal, pFace.FaceNormal) Then
                            End If
                        End If
                    Next
                End If
            End If
        Next geoObject

        ' Every collected line is drawn as a model line in its own "Lines" transaction, so calling
        ' this function changes the document.
        Utils.transStart("Lines")
        For Each l As Autodesk.Revit.DB.Line In lineList
            Utils.modelLineatPoint(l.GetEndPoint(0), l.Direction.Multiply(10))
        Next
        Utils.transStop()


        'Gather all parallel curves - from myWallLines
        For Each l As Autodesk.Revit.DB.Line In myWallLines
            rtnList.Add(l.Reference)
        Next
        Return rtnList

    End Function

    ''' <summary>
    ''' Collects the planar faces of a wall that are parallel to normal. Like the curtain wall
    ''' function, it may set IncludeNonVisibleObjects on the caller's Options. The ByRef start and
    ''' end outputs are only written when an outer pair of faces is found.
    ''' </summary>
    Private Shared Function getAllWallFacesOfDirection(ByVal e As Element, ByVal normal As XYZ, ByVal opt As Options, Optional ByRef startf As Boolean = False, Optional ByRef endF As Boolean = False, Optional ByRef startFace As Face = Nothing, Optional ByRef endFace As Face = Nothing, Optional allWallFaces As Boolean = False) As List(Of Face)
        Dim rtnList As New List(Of Face)
        Dim wAll As Wall = CType(e, Wall)
        Dim wt As WallType = CType(myGetElement(wAll.GetTypeId, e.Document), WallType)
        Dim wCurveLine As Line = wallcurveline(wAll)
        Dim ep0 As XYZ = wCurveLine.GetEndPoint(0)
        Dim ep1 As XYZ = wCurveLine.GetEndPoint(1)


        If allWallFaces Or wt.Kind = WallKind.Curtain Then
            opt.IncludeNonVisibleObjects = True 'needed for curtain walls - but low lines are visible so this should be not do if allwall option used?
        End If

        Dim geomElem As GeometryElement = e.Geometry(opt)

        For Each geoObject As GeometryObject In geomElem

            Dim solid As Solid = TryCast(geoObject, Solid)
            If solid IsNot Nothing Then
                For Each fnew As Face In solid.Faces
                    Dim pFace As PlanarFace = TryCast(fnew, PlanarFace)
                    Dim mat As Material = myGetElement(fnew.MaterialElementId)
                    If pFace IsNot Nothing Then
                        If XYZMath.IsParallel(normal, pFace.FaceNormal) Then
                            rtnList.Add(fnew)
                        End If
                    End If
                Next
            End If


        Next geoObject
        Debug.Print(startf.ToString & " : " & endF)
        ' getEndFacesofParallelFaces returns the list unchanged when it holds two or fewer faces.
        ' So exactly two faces become start and end as they are. With one face or none, the ByRef
        ' flags keep the values passed in.
        Dim sortedFaces As List(Of Face) = getEndFacesofParallelFaces(rtnList)
        If sortedFaces.Count = 2 Then
            startf = True
            startFace = sortedFaces(0)
            endF = True
            endFace = sortedFaces(1)
        End If

        ' With allWallFaces every parallel face is returned, for example each layer boundary.
        ' Otherwise a wall with more than two parallel faces gives only its two outermost faces.
        If Not allWallFaces And rtnList.Count > 2 Then
            rtnList = sortedFaces
        End If
        Return rtnList

    End Function

    ''' <summary>
    ''' multi and fromviews are always False here. So when not trapped the name is "tmp3d-" plus the
    ''' Windows user name, and no number suffix is ever added.
    ''' </summary>
    Public Shared Function bldTempViewName(Optional ByVal fromView As View = Nothing, Optional trapped As Boolean = False) As String
        'If trapped - then the methods will delete the view and do not need to be saved. if false, we need a copy and the rename is disabled
        'if trapped is false and RenameEnabled is true then the rename form will be called.

        'Rename will be called unless skip renamne is set - then if rename enable is set false - it will still be skipped.
        'Rename enabled is set in dialog box after first use. skip for the first

        Dim multi As Boolean = False
        Dim fromviews As Boolean = False
        Dim rtn As String = ""
        Dim vname As String = ""

        If fromView IsNot Nothing Then vname = fromView.Name
        ' Braces are removed because Revit does not allow them in view names.
        vname = vname.Replace("{", "")
        vname = vname.Replace("}", "")

        If Not trapped Then

            rtn = "tmp3d-" & Environment.UserName

            If fromView IsNot Nothing And fromviews Then
                rtn = vname & "-3D-FromView"
            Else
                Dim n As Integer = 1
                If multi Then
                    While getViewByName(rtn & "-" & padNum(n, 2)) IsNot Nothing
                        n = n + 1
                    End While
                    rtn &= "-" & padNum(n, 2)
                End If
            End If
        End If

        '** this part generates a new name if the view has already been used.
        'this will trap for when the multi view names are used and the 3dview is being savaed/renameEnabled.
        'if trapped - the view is exported/deleted - no savve or renameu so no need to dupllicate names.
        Dim vname00 As String = rtn
        Dim n2 As Integer = 1
        If chkViewExists_Delete(vname00) Then

            If multi Then
                While chkViewExists_Delete(vname00 & " " & n2)
                    n2 = n2 + 1
                End While
                rtn = vname00 & " " & n2
            End If
        End If

        Return rtn


    End Function

    ''' <summary>
    ''' Builds one chained dimension from wall faces, grid lines and optional extra references. Null
    ''' faces are skipped. Each face is placed by the bottom edge of the face, each grid by its grid
    ''' line. Returns Nothing when fewer than two references remain or creation throws; both cases
    ''' are logged.
    ''' </summary>
    Public Shared Function CreateDimensionElement(ByVal view As View,
                                            ByVal line As Line, ByVal faces As List(Of Face),
                                             ByVal grids As List(Of Grid), ByVal dimType As DimensionType, Optional extraRef As ReferenceArray = Nothing, Optional ByVal offsetSmallDims As Boolean = False, Optional ByVal minimumOffsetDimsUp As Boolean = False, Optional ByVal leaders As Boolean = True) As Dimension
        Dim doc As Document = view.Document
        CreateDimensionElement = Nothing


        Dim ra As New ReferenceArray
        Dim sr As New List(Of mySortedRefArray)
        For faceidx As Integer = 0 To faces.Count - 1
            If faces(faceidx) IsNot Nothing Then
                ra.Append(faces(faceidx).Reference)

                Debug.Print(faces(faceidx).Reference.ElementId.ToString)

                Dim facepts = Utils.getListFacePoints(faces(faceidx))

                ' Grab the faces bottom (or top)
                Dim vCurve As Curve = faceUtils.bottomEdgeofFaceAsCurve(faces(faceidx))


                Dim refcurve As New mySortedRefArray
                refcurve.Curve = vCurve 'This can be used to create the dim
                refcurve.Reference = faces(faceidx).Reference

                sr.Add(refcurve)

            End If
        Next

        Dim myOpt3d As New Autodesk.Revit.DB.Options
        myOpt3d.ComputeReferences = True
        myOpt3d.IncludeNonVisibleObjects = True 'for low wall lines
        myOpt3d.View = view

        For grididx As Integer = 0 To grids.Count - 1
            Dim vCurve As Autodesk.Revit.DB.Line = faceUtils.GetGridLine(grids(grididx))
            If vCurve IsNot Nothing Then
                ra.Append(vCurve.Reference)
                Dim refcurve As New mySortedRefArray
                refcurve.Curve = vCurve
                refcurve.Reference = vCurve.Reference
                sr.Add(refcurve)
            End If
        Next

        ' This replaces ra with a new array built only from sr, so a reference reaches the
        ' dimension only if it was also added to sr. References are sorted by distance from the
        ' start of the line. A second reference at exactly the same distance is dropped, because
        ' the SortedList key must be unique.
        ra = sortReferenceArray(sr, line)


        ' Extra references are appended after the sort, so they keep the caller's order and are
        ' never removed as duplicates.
        If extraRef IsNot Nothing Then
            For Each r As Reference In extraRef
                ra.Append(r)
            Next
        End If

        Try 'Fails as CheckReferenceArrayInputVisibility cannot be validated.
            If ra.Size < 2 Then
                writeLog("Dimension creation failed: Rerence Array is less than 2 items", "", False,,,, Command.debugAr)
                CreateDimensionElement = Nothing
                Exit Function
            Else
                Dim t3 As New Transaction(view.Document, "Add dimension")
                ' The transaction is started only when no transaction is already open. The
                ' HasStarted check before Commit mirrors this, so an outer transaction is never
                ' committed from here.
                If view.Document.IsModifiable = False Then t3.Start()
                Dim newDim As Dimension = doc.Create.NewDimension(view, line, ra)
                'to get rid of overlapping dimensions - supposed to happen automatically....
                newDim = myRemoveZeroSegments(newDim)
                Try
                    ' If the type change fails, the failure is logged and the dimension keeps the
                    ' type it was created with.
                    If dimType IsNot Nothing Then newDim.ChangeTypeId(dimType.Id)
                Catch ex As Exception
                    writeLog("Dimension TypeID assignment failed")
                End Try
                If offsetSmallDims Then dimTextFit.offsetdimtext(newDim, minimumOffsetDimsUp, leaders)
                If t3.HasStarted = True Then t3.Commit()

                CreateDimensionElement = newDim
            End If
        Catch ex As Exception
            writeLog("Dimension creation failed:" & ex.Message & vbCrLf & ex.StackTrace, "", False,,,, Command.debugAr)
        End Try

    End Function
    ''' <summary>
    ''' Checks the inputs first and collects every problem into one logged message. A null view, a
    ''' null line, or fewer than two references returns Nothing before the document is touched. The
    ''' dimension type is passed to NewDimension when given, so the later ChangeTypeId normally has
    ''' nothing left to change.
    ''' </summary>
    Public Shared Function CreateDimensionElement(ByVal view As View, ByVal line As Line, ByVal ra As ReferenceArray, dimType As DimensionType, offsetSmallDim As Boolean, minimumOffsetDimsUp As Boolean, Optional ByRef wasOffset As Boolean = False) As Dimension
        Dim errMess As String = ""

        '1 check main groups
        If view Is Nothing Then errMess &= "Dimension Creation - View is nothing"
        If line Is Nothing Then errMess &= "Dimension Creation - Line is nothing"
        If ra Is Nothing OrElse ra.Size < 2 Then errMess &= "Dimension Creation - Reference Array is nothing"
        If Not String.IsNullOrWhiteSpace(errMess) Then
            writeLog(errMess)
            Return Nothing
        End If

        Try
            Dim doc As Document = view.Document
            ' Closes whatever transaction is running so the new dimension gets its own "Add
            ' Dimension" transaction.
            transStop()
            transStart("Add Dimension")
            Dim newDim As Dimension = Nothing
            If dimType IsNot Nothing Then
                newDim = doc.Create.NewDimension(view, line, ra, dimType)
            Else
                newDim = doc.Create.NewDimension(view, line, ra)
            End If

            If ra.Size = 2 Then 'check if same dimension has already been applied to this reference.
                If newDim.Value.HasValue Then
                    Dim dimVal As Double = newDim.Value.Value
                    transStop()
                    If newDim Is Nothing OrElse Not myNearlyEquals(newDim.Value.Value, dimVal, 0.01) Then
                        Return newDim
                    End If
                End If
            End If


            transStart("RemoveZero Segs")
            newDim = myRemoveZeroSegments(newDim)
            transStop()
            transStart("Change TypeID")

            Try
                If dimType IsNot Nothing AndAlso newDim.GetTypeId.IntegerValue <> dimType.Id.IntegerValue Then
                    newDim.ChangeTypeId(dimType.Id)
                End If
            Catch ex As Exception
                writeLog("Dimension TypeID assignment failed")
            End Try
            transStop()

            If offsetSmallDim Then
                Try
                    ' wasOffset is True only when offsetdimtext reports at least one moved text.
                    ' If the offset throws, the dimension is still returned without offsets.
                    wasOffset = dimTextFit.offsetdimtext(newDim, minimumOffsetDimsUp, True) > 0
                Catch ex As Exception
                    Return newDim
                End Try
            End If

            Return newDim
        Catch ex As Exception
            writeLog("Dimension creation failed:" & ex.Message & vbCrLf & ex.StackTrace)
            transStop()
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Builds one chained dimension along dimLoc across walls, grids, extra faces and levels. The
    ''' measuring direction is BasisZ for vertical dimensions. Otherwise it is the normal of the
    ''' first straight element curve, or the view direction when there is none. Any element that is
    ''' neither on a curve nor a grid stops the command with a message.
    ''' </summary>
    Public Shared Function dimAcrossWallsandGrid(ByVal v As View, ByVal elements As List(Of Element), ByVal dimLoc As Line, ByVal Optional extraMultiFaces As List(Of myMultiFace) = Nothing, Optional ByVal verticalDim As Boolean = False, Optional ByVal levels As List(Of Level) = Nothing, Optional allWallLayers As Boolean = True, Optional ByVal offsetSmallDims As Boolean = False, Optional ByVal minimumOffsetDimsUp As Boolean = False, Optional ByVal leaders As Boolean = True, Optional coreFaces As Boolean = False) As Dimension
        Dim doc As Document = v.Document

        '---get levels and dimline
        Dim dimdirection As XYZ

        Dim totalcount As Integer = 0
        If elements IsNot Nothing Then totalcount = totalcount + elements.Count
        If extraMultiFaces IsNot Nothing Then totalcount = totalcount + extraMultiFaces.Count
        If levels IsNot Nothing Then totalcount = totalcount + levels.Count

        ' The count is taken before any filtering, so a non-zero total does not promise at least
        ' two references.
        If totalcount = 0 Then
            MsgBox("No walls/grids/families/Levels found.")
            Return Nothing
        End If

        Dim i As Integer = 0
        If verticalDim Then
            dimdirection = XYZ.BasisZ
        Else
            'find the location line to align the dim with - grid
            While True
                ' When verticalDim is False, elements must not be Nothing here.
                If i > elements.Count - 1 Then
                    'intialize to view direction
                    dimdirection = v.ViewDirection
                    Exit While
                End If

                Dim myEle = elements(i)
                Dim c As Curve = Nothing

                Dim lCurve As LocationCurve = TryCast(myEle.Location, LocationCurve)
                If lCurve Is Nothing Then
                    Dim g As Grid = TryCast(myEle, Grid)
                    If g IsNot Nothing Then
                        c = g.Curve
                    Else
                        MsgBox("Unable to handle item: " & myEle.GetType.ToString)
                        Return Nothing
                    End If
                Else
                    c = lCurve.Curve
                End If

                Dim cL As Line = TryCast(c, Line)
                If cL IsNot Nothing Then
                    'orthogonal of first line lotion is the dim location
                    dimdirection = XYZMath.Normal(cL)
                    Exit While
                End If
                i += 1
            End While
        End If

        Dim myOpt3d As Options = MYactiveApp.app.Create.NewGeometryOptions()
        myOpt3d.ComputeReferences = True
        ' Fine is used when all layers are wanted, Coarse otherwise; the level of detail sets
        ' which faces the wall geometry offers.
        If allWallLayers Then
            myOpt3d.DetailLevel = ViewDetailLevel.Fine
        Else
            myOpt3d.DetailLevel = ViewDetailLevel.Coarse
        End If
        Dim facemultilist As New List(Of myMultiFace)
        Dim gridlist As New List(Of Grid)
        Dim structrefslist As New List(Of Reference)

        For Each e As Element In elements
            Dim w As Wall = TryCast(e, Wall)
            If w IsNot Nothing Then
                If Not coreFaces Then
                    Dim sRef1 As Face = Nothing
                    Dim sRef2 As Face = Nothing
                    Dim wallFaceList As List(Of Face) = getAllWallFacesOfDirection(e, dimdirection, myOpt3d, False, False, sRef1, sRef2, allWallLayers)
                    For Each fnew As Face In wallFaceList
                        Dim mFace As New myMultiFace
                        mFace.ReferenceFace = fnew
                        mFace.Transform = Transform.Identity
                        If Not ExtensionsModule.myMultiFacesListContainsTransFace(facemultilist, mFace) Then facemultilist.Add(mFace)
                    Next
                Else
                    ' Core references come from temporary dimensions that are created and deleted,
                    ' so this branch edits the document.
                    Dim wstruct As List(Of Reference) = getWallFacesAsReferences(w, wallFaces.CoreFaces)
                    For Each r As Autodesk.Revit.DB.Reference In wstruct
                        structrefslist.Add(r)
                    Next
                End If

            End If
            Dim g As Grid = TryCast(e, Grid)
            If g IsNot Nothing Then
                gridlist.Add(g)
            End If

        Next


        If extraMultiFaces IsNot Nothing Then
            For Each c As myMultiFace In extraMultiFaces
                If Not ExtensionsModule.myMultiFacesListContainsTransFace(facemultilist, c) Then
                    facemultilist.Add(c)
                End If
            Next
        End If

        'Levels are maped to XOY which may have a different cooridinate system to the hight line used in xiew

        Dim refArray As ReferenceArray = Nothing
        ' A level plane is added unless a collected face already has a horizontal edge at the
        ' level's ProjectElevation (tolerance 1e-8). This avoids two references at the same
        ' height. GoTo skipLevel moves on to the next level.
        If levels IsNot Nothing Then
            If levels.Count > 0 Then If refArray Is Nothing Then refArray = New ReferenceArray
            For Each l As Level In levels
                Debug.Print(l.Elevation.ToString)
                Debug.Print(l.ProjectElevation.ToString)
                For Each f As myMultiFace In facemultilist
                    Dim hFace As Line = faceUtils.getHorizontalFaceEdge(f)
                    If nearlyequals(hFace.GetEndPoint(0).Z, l.ProjectElevation, accuracy:=0.00000001) Then GoTo skipLevel
                Next

                refArray.Append(l.GetPlaneReference())
skipLevel:
            Next
        End If


        If structrefslist.Count > 0 Then
            If refArray Is Nothing Then refArray = New ReferenceArray
            For Each r As Reference In structrefslist
                refArray.Append(r)
            Next
        End If

        Dim faceList As New List(Of Face)
        For Each f As myMultiFace In facemultilist
            faceList.Add(f.ReferenceFace)
        Next

        '---create dimension
        Utils.transStart("Add Dimension")

        Dim retDim As Dimension = CreateDimensionElement(v, dimLoc, faceList, gridlist, dimType, refArray, offsetSmallDims, minimumOffsetDimsUp, leaders)

        Utils.transStop()

        Return retDim
    End Function

    ''' <summary>
    ''' Asks for a location point, then creates up to three stacked dimensions: the main chain, an
    ''' openings chain if Openings is set, and an overall dimension if OverallDim is set. It returns
    ''' False only for an empty selection. It also returns True after a cancelled pick, in a view
    ''' that is not a plan, or after a failed main dimension.
    ''' </summary>
    Public Shared Function dimAlongWalls(pickedWalls As List(Of Element), Optional doc As Document = Nothing, Optional allWallLayers As Boolean = False, Optional ByVal offsetSmallDims As Boolean = False, Optional ByVal minimumOffsetDimsUp As Boolean = False, Optional ByVal leaders As Boolean = True, Optional coreLayers As Boolean = False) As Boolean

        If pickedWalls Is Nothing OrElse pickedWalls.Count = 0 Then
            MsgBox("No walls selected.")
            Return False
        End If

        If doc Is Nothing Then doc = MYactiveDoc.doc

        ' Separation is converted to internal units and multiplied by the view scale, so stacked
        ' dimensions keep the same gap on paper. Example: a separation of 0.02 internal units at
        ' scale 100 gives 2.0.
        Dim dimDist As Object = unitsProjtoNative(dimSettings.Seperation) * doc.ActiveView.Scale

        Dim lInt As List(Of XYZ) = pick2points("Location for Dimensions", "Pick second point", True)

        If lInt Is Nothing OrElse lInt.Count = 0 Then
            Utils.transStop()
            Return True
        End If

        Dim g2 As ICollection(Of ElementId) = Nothing
        If dimSettings.Grids Then g2 = New FilteredElementCollector(mdoc.Document, mdoc.ActiveView.Id).OfClass(GetType(Grid)).ToElementIds()
        Utils.transStart("Add Dim")
        'Create list of all walls that extend the pick line as well as the ones that make the first dimension
        Dim dimDir As XYZ = Nothing


        'get all intersecting Walls - returning wstart gets confused maybe as the last wall and sets the dimdirec to the wrong orientation
        Dim allwalls As New List(Of Element)
        Dim gridIntersecting As New List(Of Grid)
        Dim dimOrighZpoint As XYZ = Nothing


        ' Every picked element is cast to Wall, which relies on the selection filter used when
        ' picking. Only straight walls parallel to the first straight wall add crossing walls and
        ' grids.
        For Each wall As Wall In pickedWalls
            Dim curve As Curve = CType(wall.Location, LocationCurve).Curve
            If TypeOf curve Is Line Then

                Dim curve2 As Line = TryCast(curve, Line)

                If dimDir Is Nothing Then dimDir = TryCast(curve, Line).Direction
                If nearlyequals(TryCast(curve, Line).Direction, dimDir, 0.001, False, True) Then

                    If dimOrighZpoint Is Nothing Then
                        ' The normal of the first straight wall. Grids are matched against it, so
                        ' only grids running across the walls are considered.
                        dimOrighZpoint = XYZMath.Normal(TryCast(curve, Line))
                    End If
                    'line needed for grid comparison

                    Dim myWalls As New List(Of Element)
                    ' Nothing outside plan views, after its message: the dimension stops there.
                    Dim crossingWalls As List(Of Element) = getIntersectingWalls(wall, myWalls)
                    If crossingWalls Is Nothing Then
                        Utils.transStop()
                        Return True
                    End If
                    For Each wallsNew As Wall In crossingWalls
                        allwalls.Add(wallsNew)
                    Next

                    'Get Parallel Grid - camparing the dimOrigin for the line direction
                    If dimSettings.Grids Then
                        For Each gId As ElementId In g2
                            Dim g As Grid = myGetElement(gId)
                            Dim gc As Curve = g.Curve
                            Dim gcL As Line = TryCast(gc, Line)
                            If dimOrighZpoint Is Nothing Then
                                dimOrighZpoint = gcL.Direction
                            End If
                            'line needed for grid comparison
                            If nearlyequals(gcL.Direction, dimOrighZpoint, 0.001, False, True) Then
                                Dim rtnRes As IntersectionResultArray = Nothing

                                ' Both lines are flattened to Z = 0 so a height difference between
                                ' grid and wall cannot stop them intersecting.
                                Dim l1 As Line = myLineUsingZ(gcL, 0)
                                Dim l2 As Line = myLineUsingZ(curve2, 0)
                                l1.Intersect(l2, rtnRes)
                                If rtnRes IsNot Nothing AndAlso Not rtnRes.IsEmpty Then gridIntersecting.Add(g)
                            End If
                        Next
                    End If
                End If
            End If
        Next


        ' Picked walls come first, then crossing walls. A wall may appear more than once; repeated
        ' faces are filtered out later.
        Dim pickedWallsAndIntersecting As New List(Of Element)

        For Each e As Element In pickedWalls
            pickedWallsAndIntersecting.Add(e)
        Next
        For Each e As Element In allwalls
            pickedWallsAndIntersecting.Add(e)
        Next

        Dim dimDirection As XYZ = Nothing

        Dim allpoints As New List(Of XYZ)
        Dim maxpoint As XYZ = Nothing
        Dim Minpoint As XYZ = Nothing
        Dim dimSectionVector As XYZ = Nothing

        For Each w In pickedWalls
            Dim lCurve As LocationCurve = TryCast(CType(w, Wall).Location, LocationCurve)
            If lCurve IsNot Nothing Then
                Dim line As Line = TryCast(lCurve.Curve, Line)
                If line IsNot Nothing Then
                    allpoints.Add(line.GetEndPoint(0))

                    allpoints.Add(line.GetEndPoint(1))
                    If dimDirection Is Nothing Then dimDirection = line.Direction
                    If dimSectionVector Is Nothing Then dimSectionVector = XYZMath.Normal(line)

                End If
            End If
        Next

        maxpoint = myGetMaxXYZ(allpoints)
        Minpoint = myGetMinXYZ(allpoints)
        Dim myOpt3d As Options = MYactiveApp.app.Create.NewGeometryOptions()
        myOpt3d.ComputeReferences = True
        Dim facemultilist As New List(Of Face)
        Dim sRef1 As Face = Nothing
        Dim sRef2 As Face = Nothing
        Dim startfHori As Boolean = False
        Dim endfHori As Boolean = False
        ' The orientation of the first picked wall, used to tell walls parallel to it from walls
        ' crossing it.
        Dim orient As XYZ = CType(pickedWalls(0), Wall).Orientation

        Dim wallrefs As New List(Of Reference)
        Dim structrefs As New List(Of Reference)
        '----------------------------

        For Each e As Element In pickedWallsAndIntersecting
            Dim w As Wall = CType(e, Wall)
            If Not coreLayers Then
                'get top and bottom of walls
                'list of overall surface faces in dim direction - sorted for start/end facdes. in wall faceList(1 or 0 depending on expected dis direction based on where first pick point was)

                Dim wallFaceList As List(Of Face)
                'Is wall parallel to 1st wall
                Dim allWallLayers1 As Boolean = allWallLayers
                If Not allWallLayers Then
                    If Not nearlyequals(w.Orientation, orient, 0.001, False, False) Then
                        allWallLayers1 = False
                    End If
                End If

                ' allWallLayers1 is passed as allWallFaces: with it each wall gives every face in
                ' dimDirection, else at most its two outer faces.
                wallFaceList = getAllWallFacesOfDirection(w, dimDirection, myOpt3d, False, False, Nothing, Nothing, allWallLayers1) 'should not need to go through all walls (except foe curtain) as we already have the face list that matches the first wall

                For Each fnew As Face In wallFaceList
                    If Not facemultilist.myFacesListContains(fnew, Nothing) Then
                        facemultilist.Add(fnew)
                    End If
                Next


            Else
                'get only core faces of walls crossing the first wall.
                If Not nearlyequals(w.Orientation, orient, 0.001, False, True) Then
                    If nearlyequals(w.Orientation, dimDirection, 0.001, False, True) Then
                        Dim wstruct As List(Of Reference) = getWallFacesAsReferences(w, wallFaces.CoreFaces)
                        For Each r As Autodesk.Revit.DB.Reference In wstruct
                            If Not wallrefs.Contains(r) Then
                                wallrefs.Add(r)
                            Else
                                Debug.Print("match found")
                            End If
                        Next
                    End If
                End If

            End If
        Next

        ' find the matching points on the pick line which will be used as both points of the main dim

        Dim XYZmax As XYZ = Nothing
        If lInt IsNot Nothing Then
            maxpoint = lInt.First
            XYZmax = XYZMath.int3dLines(lInt.First, dimDirection, Minpoint, dimSectionVector, False)

        Else
            XYZmax = XYZMath.int3dLines(maxpoint, dimDirection, Minpoint, dimSectionVector, False)
        End If

        'create single dim on a line through first widnwas then move line out when second dim is created
        Dim XYZMin2 As XYZ = XYZMath.int3dLines(lInt.First, dimSectionVector, allpoints.First, dimDirection, False)
        ' Unit vector from the wall line toward the first pick point. Each later dimension line is
        ' moved along it by dimDist, so the stack grows away from the walls on the picked side.
        Dim line1dir As XYZ = (lInt.First.Subtract(XYZMin2)).Normalize

        Dim mainl As Line = Line.CreateBound(XYZmax, maxpoint)


        '----------------------------------
        'dimension with no openings
        '----- - --- - -- - - - -- - - - - -- -- - - - -

#Region "dim blank areas"
        'Try dimensioning around blank areas - ie uip is back wall -doesnt work well if wall has curves in it
        'Does not dim double partitions (core dim is more useful for that)
        Dim dimrefs As New ReferenceArray

        If wallrefs.Count > 0 Then
            For Each lr As Reference In wallrefs
                dimrefs.Append(lr)
            Next
        End If
        If structrefs.Count > 0 Then
            For Each lr As Reference In structrefs
                dimrefs.Append(lr)
            Next
        End If

        Dim newDim0 As Dimension = CreateDimensionElement(doc.ActiveView, mainl, facemultilist, gridIntersecting, dimType, dimrefs, offsetSmallDims, minimumOffsetDimsUp, leaders)
        If newDim0 Is Nothing Then
            MsgBox("Creation of main has failed")
            Utils.transStop()
            Return True
        End If
        'full set of refs do not work - same duplication problems.
        getEndFacesofParallelFaces(facemultilist)
        ' The end references of the main dimension are reused so the openings chain spans the same
        ' extents.
        Dim extremeRefs As List(Of Reference) = mygetExtremeRefs(newDim0)

        '----- - --- - -- - - - -- - - - - -- -- - - - -
        If dimSettings.Openings Then
            mainl = Line.CreateBound(mainl.GetEndPoint(0).Add(line1dir.Multiply(dimDist)), mainl.GetEndPoint(1).Add(line1dir.Multiply(dimDist)))

            Dim vFaceList As New List(Of Face)
            dimrefs.Clear()
            For Each eRef As Reference In extremeRefs
                dimrefs.Append(eRef)
            Next
            For Each w As Wall In pickedWalls

                Dim WallFaceList As List(Of Face) = getAllWallFacesOfDirection(w, dimDirection, myOpt3d, startfHori, endfHori, sRef1, sRef2, True)

                'if core faces we are dimensioning the surface of adjacent 
                If Not coreLayers Then
                    ' In non-core mode both flags are forced True, so the end-face branches below
                    ' never run and every face goes to the last branch.
                    endfHori = True 'show dimensions for tops and bottoms of references
                    startfHori = True
                End If

                For Each fnew As Face In WallFaceList
                    If Not endfHori AndAlso faceUtils.isCurveOnFace(faceUtils.getHorizontalFaceEdge(sRef2), fnew) Then
                        Dim closestFace As Face = getClosestFace(facemultilist, sRef2)
                        If Not vFaceList.myFacesListContains(closestFace, Nothing) Then
                            vFaceList.Add(closestFace)
                        End If
                    ElseIf Not startfHori AndAlso faceUtils.isCurveOnFace(faceUtils.getHorizontalFaceEdge(sRef1), fnew) Then
                        Dim closestFace As Face = getClosestFace(facemultilist, sRef1)
                        If Not vFaceList.myFacesListContains(closestFace, Nothing) Then
                            vFaceList.Add(closestFace)
                        End If
                    Else
                        Debug.Print(fnew.MaterialElementId.IntegerValue)
                        ' In core mode, faces whose bottom edge lies on the line of either end
                        ' face are skipped; the references from the main dimension already give
                        ' those ends.
                        If coreLayers Then
                            Dim ffc As Curve = faceUtils.bottomEdgeofFaceAsCurve(fnew)
                            If myExistsonLine(sRef1, ffc) Or myExistsonLine(sRef2, ffc) Then Continue For
                        End If
                        If Not vFaceList.myFacesListContains(fnew, Nothing) Then
                            If fnew IsNot Nothing Then vFaceList.Add(fnew)
                        End If
                    End If
                Next
            Next

            Dim myNewDim = CreateDimensionElement(doc.ActiveView, mainl, vFaceList, gridIntersecting, dimType, dimrefs, offsetSmallDims, minimumOffsetDimsUp, leaders)

        End If
#End Region
        '----------------------------------
        'dimensioninclude all walls blank areas
        '----------------------------------
        mainl = Line.CreateBound(mainl.GetEndPoint(0).Add(line1dir.Multiply(dimDist)), mainl.GetEndPoint(1).Add(line1dir.Multiply(dimDist)))
        'the main dim is overall dimentsion of walls incllading blank areas
        If dimSettings.OverallDim And newDim0 IsNot Nothing Then
            Dim ra0 As New ReferenceArray
            ' The overall dimension uses only the first and last references of the main chain.
            ra0.Insert(newDim0.References(0), 0)
            ra0.Append(newDim0.References(newDim0.References.Size - 1))

            Dim newDim00 = CreateDimensionElement(doc.ActiveView, mainl, ra0, dimType, offsetSmallDims, minimumOffsetDimsUp, False)
        End If

        Utils.transStop()
        Return True
    End Function
    Public Shared Function getAllofBuiltInCategory(ByVal category As BuiltInCategory, Optional ByVal v As View = Nothing, Optional types As Boolean = False) As List(Of Element)
        If types = False Then
            If v Is Nothing Then
                Return New FilteredElementCollector(MYactiveDoc.doc).WhereElementIsNotElementType().OfCategory(category).ToElements
            Else
                Return New FilteredElementCollector(MYactiveDoc.doc, v.Id).WhereElementIsNotElementType().OfCategory(category).ToElements
            End If
        Else
            If v Is Nothing Then
                Return New FilteredElementCollector(MYactiveDoc.doc).WhereElementIsElementType().OfCategory(category).ToElements
            Else
                Return New FilteredElementCollector(MYactiveDoc.doc, v.Id).WhereElementIsElementType().OfCategory(category).ToElements
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the face in fl nearest to fClosest, measured along the normal of fClosest's
    ''' horizontal edge. Faces at zero distance, including fClosest itself, are skipped. Faces 999
    ''' or more away are never chosen. Returns Nothing when nothing qualifies.
    ''' </summary>
    Public Shared Function getClosestFace(ByVal fl As List(Of Face), ByVal fClosest As Face) As Face

        Dim mindist As Double = 999

        Dim l1 As Line = faceUtils.getHorizontalFaceEdge(fClosest)
        Dim v As XYZ = XYZMath.Normal(l1)
        If l1 Is Nothing Then Return Nothing
        Dim rtnFace As Face = Nothing

        For Each f As Face In fl

            Dim l2 As Line = faceUtils.getHorizontalFaceEdge(f)
            If l2 IsNot Nothing Then
                Dim int As XYZ = XYZMath.int3dLines(l1.GetEndPoint(0), v, l2.GetEndPoint(0), l1.Direction, True)
                If int IsNot Nothing Then
                    Dim dist As Double = XYZMath.FindDistance(l1.GetEndPoint(0), int, True)
                    If Not nearlyequals(dist, 0, accuracy:=0.00000001) Then
                        If dist < mindist Then
                            mindist = dist
                            rtnFace = f
                        End If
                    End If
                End If
            End If
        Next
        Return rtnFace
    End Function
    ''' <summary>
    ''' Returns the pair of faces whose bottom edges are farthest apart, lower list index first.
    ''' Example: edges at offsets 0, 0.3 and 1.2 return faces 0 and 2. If every distance is zero,
    ''' both entries are the first face.
    ''' </summary>
    Public Shared Function getEndFacesofParallelFaces(ByVal faces As List(Of Face)) As List(Of Face)
        If faces.Count <= 2 Then Return faces

        Dim crvList As New List(Of Curve)

        For Each face In faces
            'crvList will be lower face side for faces list
            crvList.Add(faceUtils.bottomEdgeofFaceAsCurve(face)) 'assume all horizontal faces.
        Next

        'how to account for rotated objects - generally a ll objects with a single face being dimensioned will be on an axis
        'wall reference faces and grids are horizontal/vertical in 3d space.

        'find the crv with the max parallel distance
        Dim mmdist As Double = 0
        Dim idx(1) As Integer
        For i01 As Integer = 0 To crvList.Count - 1
            For i02 As Integer = 1 To crvList.Count - 1
                If i01 <> i02 Then
                    Dim d As Double = XYZMath.DistBetweenParallelLines(crvList(i01), crvList(i02))
                    If d > mmdist Then
                        mmdist = d
                        idx(0) = i01
                        idx(1) = i02
                    End If
                End If
            Next
        Next

        Dim a As New List(Of Face)
        a.Add(faces.ElementAt(idx(0)))
        a.Add(faces.ElementAt(idx(1)))
        Return a
    End Function

    ''' <summary>
    ''' Searches a box centred on the wall at the plan cut plane height. Along the wall it reaches
    ''' half the length plus the wall width each way; across it reaches one wall width each way.
    ''' Example: a wall 10 long and 0.5 wide gives ±5.5 along and ±0.5 across. Only walls in the
    ''' active view whose straight location line meets this wall's line are returned. Outside plan
    ''' views the result is Nothing.
    ''' </summary>
    Public Shared Function getIntersectingWalls(ByVal w As Wall, Optional ByRef endWalls As List(Of Element) = Nothing) As List(Of Element)
        Dim rtnList As New List(Of Wall)
        'get Big line on model path
        '1 create initial big line
        Dim wl As LocationCurve = w.Location
        Dim wc As Curve = wl.Curve
        Dim wline As Line = TryCast(wc, Line)
        Dim offset As Double = w.Width


        If wline IsNot Nothing Then

            Dim l1 As XYZ = wline.GetEndPoint(0)
            Dim l2 As XYZ = wline.GetEndPoint(1)
            Dim planView As ViewPlan = TryCast(setActiveView(), ViewPlan)
            If planView Is Nothing Then
                MsgBox("Get Interesecting walls only works in plan views.")
                Return Nothing
            End If

            Dim z As Double = myGetPlanCutPlane(planView, planviewplane:=PlanViewPlane.CutPlane)

            'to convert lines to account for elovattion level
            l1 = mySetZ(l1, z)
            l2 = mySetZ(l2, z)

            Dim wvec2d As XYZ = wline.Direction
            Dim wVec As XYZ = wvec2d
            Dim mevec2d As XYZ = wvec2d

            ' Flips vectors that point along a negative axis so p1 lands on the low side and p2 on
            ' the high side for walls on an axis.
            If nearlyequals(mevec2d, XYZ.BasisX.Negate, 0.001, False, False) Or nearlyequals(mevec2d, XYZ.BasisY.Negate, 0.001, False, False) Or nearlyequals(mevec2d, XYZ.BasisZ.Negate, 0.001, False, False) Then
                mevec2d = mevec2d.Negate
            End If

            'Wall Orientation - create line in z..line offset to wall orientation
            Dim wOr As XYZ = XYZMath.Normal(wline)

            If nearlyequals(wOr, XYZ.BasisX.Negate, 0.001, False, False) Or nearlyequals(wOr, XYZ.BasisY.Negate, 0.001, False, False) Or nearlyequals(wOr, XYZ.BasisZ.Negate, 0.001, False, False) Then
                wOr = wOr.Negate
            End If

            Dim lineMidPoint As XYZ = XYZMath.FindMidPoint(l1, l2)
            Dim p1 As XYZ = lineMidPoint.Subtract(mevec2d.Multiply(wline.Length / 2 + offset)).Subtract(wOr.Multiply(offset))
            Dim p2 As XYZ = lineMidPoint.Add(mevec2d.Multiply(wline.Length / 2 + offset)).Add(wOr.Multiply(offset))
            Dim bbox As Outline = pointsAsOutline(p1, p2)

            '2 Create current Ideal Outline and search for walls" that intersect with it. only check list of walls as will be equal or smaller than element list

            Dim fBbox As New BoundingBoxIntersectsFilter(bbox)
            Dim wallAndFamilies As IList(Of Element) = New FilteredElementCollector(mdoc.Document, mdoc.ActiveView.Id).WherePasses(fBbox).OfClass(GetType(Wall)).ToElements()
            Dim rtnElements As New List(Of Element)

            For Each newW As Wall In wallAndFamilies
                If Not newW.Id.Equals(w.Id) Then
                    Dim nlc As LocationCurve = TryCast(newW.Location, LocationCurve)
                    If nlc IsNot Nothing Then
                        Dim nwc As Curve = nlc.Curve
                        Dim nwline As Line = TryCast(nwc, Line)
                        If nwline IsNot Nothing Then
                            Dim inters As IntersectionResultArray = Nothing
                            nwline.Intersect(wline, inters)
                            If (inters Is Nothing) = False AndAlso inters.IsEmpty = False Then
                                rtnElements.Add(newW)
                                For Each inte As IntersectionResult In inters
                                    Debug.Print(Utils.strXYZ(printpt(inte.XYZPoint), False, ",", False))
                                Next
                            End If
                        Else
                            Debug.Print("Curve is not a line.")
                        End If
                    End If
                End If
            Next

            Return rtnElements
        End If

    End Function


    ''' <summary>
    ''' Builds references by parsing strings of the form uniqueId:-9999:N. N is picked by faceType.
    ''' A Nothing wall returns an empty list, and AllFaces has no case, so it also returns an empty
    ''' list.
    ''' </summary>
    Public Shared Function getWallFacesAsReferences(ByVal w As Wall, ByVal faceType As wallFaces) As List(Of Reference)
        If w Is Nothing Then Return New List(Of Reference)
        Dim doc As Document = w.Document
        Dim uniqueId As String = w.UniqueId
        Dim sRefstr As String = ""
        Dim structrefslist As New List(Of Reference)

        '----
        'https://help.autodesk.com/view/RVT/2024/ENU/?guid=GUID-C71F5432-40AA-449E-A374-3CDBA6D14BF5

        Select Case faceType


            Case wallFaces.Item2 'refType "2", 3 first inside face; second out
                'please note the wall sub cateogires are ignored.
                'refType "2", 3 first inside face; second out
                sRefstr = String.Format("{0}:{1}:{2}", uniqueId, -9999, 2) 'ref type 3 is top horizaontal? - top is showing as reftype2
                Dim wstruct As Reference = Autodesk.Revit.DB.Reference.ParseFromStableRepresentation(doc, sRefstr)
                structrefslist.Add(wstruct)

            Case wallFaces.SideFaces

                'please note the wall sub cateogires are ignored.
                'refType "2", 3 first inside face; second out
                sRefstr = String.Format("{0}:{1}:{2}", uniqueId, -9999, 5) 'ref type 3 is top horizaontal? - top is showing as reftype2
                Dim wstruct As Reference = Autodesk.Revit.DB.Reference.ParseFromStableRepresentation(doc, sRefstr)
                structrefslist.Add(wstruct)
                sRefstr = String.Format("{0}:{1}:{2}", uniqueId, -9999, 6) 'ref type 3 is top horizaontal? - top is showing as reftype2
                Dim wstruct1 As Reference = Autodesk.Revit.DB.Reference.ParseFromStableRepresentation(doc, sRefstr)
                structrefslist.Add(wstruct1)

            Case wallFaces.CoreCentre


                'please note the wall sub cateogires are ignored.
                'refType "2", 3 first inside face; second out
                sRefstr = String.Format("{0}:{1}:{2}", uniqueId, -9999, 4) 'ref type 3 is top horizaontal? - top is showing as reftype2
                Dim wstruct As Reference = Autodesk.Revit.DB.Reference.ParseFromStableRepresentation(doc, sRefstr)
                structrefslist.Add(wstruct)


            ' Tries consecutive reference index pairs (2,3), (3,4) … (20,21). Each pair is
            ' measured with a temporary dimension drawn perpendicular to the wall at its start
            ' point, and that dimension is deleted straight away. The loop stops at the first pair
            ' whose measured value equals the core thickness within 0.0001, leaving that pair in
            ' the list.
            Case wallFaces.CoreFaces
                Dim wCoreThickness As Double = myWallCoreThickness(w)
                'sort the face pair by closer to the first point on the curve
                Dim wCurve As Line = myWallCurveAsLine(w)

                Dim pickpt As XYZ = wCurve.GetEndPoint(0)
                'rotate line 90 degrees and perpendicular at point
                Dim wCo As Line = Line.CreateUnbound(pickpt, XYZMath.Normal(wCurve))

                'caycle foe some reason the core faces may be jjst the wall side faces in families and in walls on some collaborations.
                For refint As Integer = 2 To 20
                    structrefslist.Clear()

                    sRefstr = String.Format("{0}:{1}:{2}", uniqueId, -9999, refint)
                    Dim wstruct1 As Reference = Autodesk.Revit.DB.Reference.ParseFromStableRepresentation(doc, sRefstr)
                    structrefslist.Add(wstruct1)

                    sRefstr = String.Format("{0}:{1}:{2}", uniqueId, -9999, refint + 1)
                    Dim wstruct2 As Reference = Autodesk.Revit.DB.Reference.ParseFromStableRepresentation(doc, sRefstr)
                    structrefslist.Add(wstruct2)
                    'have tpo creat a refarray for ean aligned dim so the core areas can be measured
                    Dim refa As New ReferenceArray
                    For Each wstruct As Reference In structrefslist
                        refa.Append(wstruct)
                    Next

                    ' This overload calls transStop before it starts and again after the type
                    ' change, so any transaction the caller has open is closed here. Code after
                    ' this call cannot rely on an outer transaction still running.
                    Dim nDim As Dimension = dims.CreateDimensionElement(setActiveView, wCo, refa, dimType, False, False, False)

                    'Nodim assumes that the reference fails due to incorrect value.
                    If nDim IsNot Nothing Then
                        Dim dimval As Double = nDim.Value.Value
                        Dim t As New Transaction(w.Document, "Delete tmp dim")
                        ' After the temporary dimension is created this document is usually not
                        ' modifiable, so the delete gets its own transaction.
                        If w.Document.IsModifiable = False Then t.Start()
                        w.Document.Delete(nDim.Id)

                        If t.HasStarted = True Then t.Commit()
                        If nearlyequals(dimval, wCoreThickness, accuracy:=0.0001) Then
                            Exit For
                        Else
                            structrefslist.Clear()
                        End If
                    End If
                Next


            Case wallFaces.OverallCentre

                sRefstr = String.Format("{0}:{1}:{2}", uniqueId, -9999, 1) 'ref type 3 is top horizaontal? - top is showing as reftype2
                Dim wstruct As Reference = Autodesk.Revit.DB.Reference.ParseFromStableRepresentation(doc, sRefstr)
                structrefslist.Add(wstruct)

        End Select

        Return structrefslist
    End Function

    ''' <summary>
    ''' v must be a View3D, otherwise the CType throws. A ray is cast from p1 toward p2, and hits
    ''' farther away than the p1–p2 distance are ignored. Walls match on exact runtime type.
    ''' Families are added only when includeFamilies is set, and families must then not be Nothing.
    ''' Families facing along the ray are left out.
    ''' </summary>
    Public Shared Function getWallsandFamiliesBetweenPoints(v As View, p1 As XYZ, p2 As XYZ, Optional includeFamilies As Boolean = False, Optional ByRef families As List(Of FamilyInstance) = Nothing) As List(Of ElementId)

        Dim elementFinder As New Autodesk.Revit.DB.ReferenceIntersector(CType(v, View3D))
        Dim rayLine As Line = Line.CreateBound(p1, p2)
        Dim references As IList(Of ReferenceWithContext) = elementFinder.Find(p1, rayLine.Direction) 'passed as copy

        Dim pLength As Double = Math.Abs(XYZMath.FindDistance(p1, p2, False))

        Dim rtnids As New List(Of ElementId)
        For n As Integer = 0 To references.Count - 1
            Dim ref As ReferenceWithContext = references(n)
            Dim r As Reference = ref.GetReference()
            Debug.Print(r.ElementId.ToString)
            'get elements as reference if the walls being dimensioned orient 
            If ref.Proximity <= pLength Then
                Dim e As Element = MYactiveDoc.doc.GetElement(r.ElementId)
                If e.GetType.Equals(GetType(Wall)) Then
                    If Not rtnids.Contains(e.Id) Then rtnids.Add(e.Id)
                Else
                    If includeFamilies Then
                        If e.GetType.Equals(GetType(FamilyInstance)) Then
                            Dim f As FamilyInstance = e
                            Dim myreftring As String = Utils.strXYZ(f.FacingOrientation, False, ",", True)
                            If Not nearlyequals(f.FacingOrientation, rayLine.Direction, 0.001, False, False) Then
                                If Not myContainsFamily(families, e) Then
                                    families.Add(e)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
        Return rtnids
    End Function

    Public Shared Function getWallsandFamiliesinView(v As View) As List(Of ElementId)
        'this gets walls and families but theses need to the first 80% following pick ratio.

        Dim rtnList As List(Of ElementId) = New FilteredElementCollector(v.Document, v.Id).OfClass(GetType(Wall)).WhereElementIsNotElementType().ToElementIds

        Dim faminstids As List(Of ElementId) = New FilteredElementCollector(v.Document, v.Id).OfClass(GetType(FamilyInstance)).WhereElementIsNotElementType().ToElementIds

        For Each fid As ElementId In faminstids
            rtnList.Add(fid)
        Next

        Return rtnList

    End Function

    ''' <summary>
    ''' Returns Nothing when the user presses Esc, which ends the calling loop.
    ''' </summary>
    Public Shared Function pickWalls(Optional ByVal mes1 As String = "Select elements") As List(Of Reference)
        'add something in here to filter out trap with render appearance. The wall sketch
        'try custom filter to manually trap the elements - string with element ids? to filter out

        Dim wallRef As IList(Of Reference) = Nothing
        Try
            wallRef = mdoc.Selection.PickObjects(ObjectType.Element, New WallSelectionFilter(), mes1)
        Catch ex As Autodesk.Revit.Exceptions.OperationCanceledException
            Return Nothing
        End Try

        Return wallRef
    End Function

    ''' <summary>
    ''' Sorts by distance from the start of l to each curve, smallest first, and keeps one reference
    ''' per distance. Example: distances 2.0, 0.5 and 2.0 give the 0.5 reference, then the first 2.0
    ''' one.
    ''' </summary>
    Public Shared Function sortReferenceArray(ByVal ra As List(Of mySortedRefArray), ByVal l As Line) As ReferenceArray
        Dim pt As XYZ = l.GetEndPoint(0)
        Dim msort As New SortedList(Of Double, Reference)

        For Each mys As mySortedRefArray In ra
            Dim wD As Double = XYZMath.DistToSegment(pt, TryCast(mys.Curve, Line))
            If Not msort.ContainsKey(wD) Then
                msort.Add(wD, mys.Reference)
            End If
        Next

        Dim rtn As New ReferenceArray
        For Each r As Reference In msort.Values
            rtn.Append(r)
        Next
        Return rtn
    End Function

    ''' <summary>
    ''' Returns av itself when it is already 3D. A section gives a 3D view with a rotated box, and a
    ''' plan gives a 3D view boxed by its crop box and view range. Any other view type gets a
    ''' message and Nothing.
    ''' </summary>
    Public Shared Function viewAs3d(Optional ByVal av As View = Nothing, Optional ByVal activate As Boolean = False, Optional ByVal showAll As Boolean = False) As View3D

        If mdoc Is Nothing Then mdoc = MYactiveUIDoc.uidoc
        If av Is Nothing Then av = mdoc.ActiveView
        If av.ViewType.Equals(ViewType.ThreeD) Then Return CType(av, View3D)

        'Create section from view plan is using 3d as datum 
        'create section view from plan view
        If av.GetType.ToString = "Autodesk.Revit.DB.ViewSection" Then
            'set origin at center of plan view

            Dim sectionOrig As ViewSection = TryCast(av, ViewSection)
            'create 3d view using boundary of view plan and center in same direction but always mirrored
            Dim bbox2 As New BoundingBoxXYZ

            Dim myviewleft As XYZ = sectionOrig.RightDirection
            'create 3d view using boundary of view plan and center in same direction but always flipped

            Dim ptA As XYZ = New XYZ(sectionOrig.CropBox.Min.X, 0, sectionOrig.CropBox.Min.Y) 'change to zero for 3d view? - try origin 0  
            Dim ptB As XYZ = New XYZ(sectionOrig.CropBox.Max.X, sectionOrig.CropBox.Min.Z * -1, sectionOrig.CropBox.Max.Y)

            bbox2.Min = ptA
            bbox2.Max = ptB

            'rotate bbox 180 
            Dim transform As Transform = Transform.Identity

            Dim ptMid As XYZ = sectionOrig.Origin.Subtract(sectionOrig.Origin.Subtract(myviewleft.Multiply(av.CropBox.Max.X)))
            Dim vangle As Double = XYZMath.vectorToAngle(ptMid, False, False, False)

            'This now works but confused with X and Y (Y being reversed rotates the XY direction - first Y working no rotation.
            transform = Transform.CreateRotationAtPoint(New XYZ(0, 0, 1), deg2rad(vangle), New XYZ())
            transform.Origin = sectionOrig.Origin  'cannot parse origin
            bbox2.Transform = transform

            Dim result As View3D = Utils.CreateView3d(bldTempViewName(av), MYactiveUIDoc.uidoc, activate:=activate, exBB:=bbox2)

            If showAll Then
                Utils.transStart("ZentaDex")
                result.mySetViewTemplateToNothing()
                myRevealAllCats(result)
            End If
            Return result

        End If


        Dim av2 As ViewPlan = TryCast(av, ViewPlan)
        If av2 Is Nothing Then
            MsgBox("Unable to convert views of type: " & wrap(av.GetType.ToString) & " to 3d")
            Return Nothing
        End If



        Dim vr As PlanViewRange = av2.GetViewRange()
        Dim levId As ElementId = vr.GetLevelId(PlanViewPlane.TopClipPlane)
        Dim vrTop As Double = vr.GetOffset(PlanViewPlane.TopClipPlane)
        ' A level id of -1 is not a real level, so the offset is used as an absolute height.
        ' Otherwise the offset is added to the level height. Example: a level at 10 with offset 8
        ' gives 18.
        If levId.IntegerValue > 0 Then
            Dim lev As Level = TryCast(mdoc.Document.GetElement(levId), Level)
            If lev IsNot Nothing Then vrTop = lev.ProjectElevation + vrTop
        End If

        Dim vrBot As Double = vr.GetOffset(PlanViewPlane.BottomClipPlane)
        levId = vr.GetLevelId(PlanViewPlane.BottomClipPlane)

        ' based on the level and offset to the level shoudl be based on the classic datum which is set on setup base project point. 

        If levId.IntegerValue > 0 Then
            Dim lev As Level = TryCast(mdoc.Document.GetElement(levId), Level)
            If lev IsNot Nothing Then vrBot = lev.ProjectElevation + vrBot

        End If

        'create 3d view using boundary of view plan and center in same direction
        ' no longer flipped in X.
        Dim bbox As New BoundingBoxXYZ

        Dim ptmin As XYZ = Nothing 'this was min depth  - cosistently low with new base control
        Dim ptmax As XYZ = Nothing

        'Try New logic based on crop box equivalent as 3d view does not have view range
        Dim vrc As BoundingBoxXYZ = av.CropBox
        Dim t As Transform = vrc.Transform

        Dim ptBot As XYZ = New XYZ(0, 0, vrBot)
        ' If the top is below the bottom, the top is put 20 above the level returned by
        ' getSetLevel. The next line keeps at least 10 between them. Example: bottom 3 and top 3
        ' give top 13.
        If vrTop < vrBot Then vrTop = getSetLevel("", mdoc.Document, False, False, True, False, False).ProjectElevation + 20
        If vrTop - vrBot <= 0 Then vrTop = vrBot + 10 'small buffer if for some reason the two are the same.
        Dim ptTop As XYZ = New XYZ(0, 0, vrTop)

        ' Heights are mapped through the inverse crop transform, because the box corners are in
        ' the crop box's own frame.
        ptmin = New XYZ(vrc.Min.X, vrc.Min.Y, t.Inverse.OfPoint(ptBot).Z)
        ptmax = New XYZ(vrc.Max.X, vrc.Max.Y, t.Inverse.OfPoint(ptTop).Z)

        bbox.Max = ptmax
        bbox.Min = ptmin
        bbox.Transform = vrc.Transform 'this transform moves the mirroring point to the origion of the view plan transform - ie to the project point datum.

        ' With the crop box turned off, no box is passed when creating the 3D view.
        If Not av.CropBoxActive Then bbox = Nothing
        Dim flip As New XYZ(1, 1, -1)


        ' Renaming is suppressed while the temporary view is made, then set back to the user's
        ' rename setting.
        Command.skipViewRename = True
        Dim av3d As View3D = Utils.CreateView3d(bldTempViewName(av), MYactiveUIDoc.uidoc, activate:=activate, exBB:=bbox)
        Command.skipViewRename = Command.viewRenameEnabled

        ' Ceiling plans are seen from below, so the 3D view is reoriented to look up at the same
        ' box.
        If av.ViewType.Equals(ViewType.CeilingPlan) Then

            Dim vo As ViewOrientation3D = av3d.GetOrientation
            Dim ep As XYZ = vo.EyePosition
            Dim mpt2 As XYZ = XYZMath.FindMidPoint(ptmax, ptmin)
            Dim zdist As Double = ep.Z - mpt2.Z

            ' The eye is mirrored below the box midpoint. Example: midpoint Z 5 and eye Z 25 give
            ' a new eye Z of -15.
            Dim newEp As New XYZ(ep.X, ep.Y, mpt2.Z - zdist)

            ' ViewOrientation3D takes eye, up, then forward, and up must be perpendicular to
            ' forward: (-1,-1,2)·(1,1,1) = -1-1+2 = 0. Forward has a positive Z, so the view looks
            ' upward.
            Dim newvo As New ViewOrientation3D(newEp, New XYZ(-1, -1, 2).Normalize, New XYZ(1, 1, 1).Normalize)


            transStart("Below3d")
            av3d.SetOrientation(newvo)
            transStop(False, False)

        End If

        If showAll Then
            transStart("ZentaDex")
            av3d.mySetViewTemplateToNothing()
            myRevealAllCats(av3d)
            transStop()
        End If
        'add settings to set Annotation alignment to true

        Return av3d

    End Function

#End Region

    '---------------------------------
    '-----------Sub-routines-------------
    '---------------------------------
#Region "Sub-routines"

    ''' <summary>
    ''' Runs until the user cancels the pick. Each pass is wrapped in a TransactionGroup that is
    ''' assimilated, so one pass is one undo step.
    ''' </summary>
    Public Shared Sub mainDimAcrossWallsPlan(ByVal uidoc As UIDocument)
        mdoc = uidoc
        dimSettings = dimSettingsForm.getDimData
        ' First throws when no linear dimension style matches the chosen style.
        dimType = Utils.getDimStyles(DimensionStyleType.Linear,, dimSettings.DimStyle).First 'get first chossen dim sjtyle

        'Check if view is elevation or section - if, so, select wall and then ....
        'view direction is cross product of section direction and vertical
        Dim v As View = mdoc.Document.ActiveView
        Dim vp As ViewPlan = TryCast(v, ViewPlan)
        Dim cutPlaneHeight As Double = myGetPlanCutPlane(vp, planviewplane:=PlanViewPlane.CutPlane)

        Dim skp As Plane = Nothing
        Dim SketchPlane As Double = mySketchPlane(v, skp)
        Dim mydist As Double = unitsProjtoNative(dimSettings.Seperation) * v.Scale

        Do
            '---Get Pick line
            'daisychain dims should not be on hyperlinked elements - needs to return to original point before each leap.
            Dim myMainPickLine As List(Of XYZ) = pick2points("Pick first point", "Pick second point", False)

            If myMainPickLine Is Nothing Then Exit Sub

            Dim t As New TransactionGroup(uidoc.Document, "Dimension Across Walls")
            t.Start()
            transStart("Add Dimension")

            Dim vd = v.ViewDirection
            ' In views looking along Z both picks are moved to the cut plane height, so the ray
            ' passes through the walls as cut.
            If nearlyequals(vd, XYZ.BasisZ, 0.001, False, True) Then 'force all vertical = to the plane height
                For i As Integer = 0 To 1
                    myMainPickLine(i) = mySetZ(myMainPickLine(i), cutPlaneHeight)
                Next
            End If
            Dim mline As Line = Line.CreateBound(myMainPickLine(0), myMainPickLine(1))
            Dim ang As Double = XYZMath.vectorToAngle(mline.Direction, True, False, False)
            Dim la As lineAngle = lineAngle.Free
            ' Within 5° of vertical or horizontal the line is snapped, otherwise it stays free.
            ' Example: 3° is horizontal, 92° is vertical, 45° is free.
            If ang > 85 And ang < 95 Then
                la = lineAngle.Vertical
            ElseIf ang > 175 Or ang < 5 Then
                la = lineAngle.Horizontal
            End If

            '**************************************
            'Current Line for section X,Y coordinats
            'XYZs on view plane only - orient to view not the direcion of the pick
            Dim lstartPoint As XYZ = myMainPickLine(0)
            Dim lEndPoint As XYZ = myMainPickLine(1)
            Dim IntEndPoint As XYZ = lEndPoint 'has to change direction sort of
            If la.Equals(lineAngle.Horizontal) Then
                ' Snaps the end point onto the view's horizontal line through the start point.
                IntEndPoint = XYZMath.int3dLines(lstartPoint, v.RightDirection, lEndPoint, v.UpDirection, False)
            ElseIf la.Equals(lineAngle.Vertical) Then
                IntEndPoint = XYZMath.int3dLines(lstartPoint, v.UpDirection, lEndPoint, v.RightDirection, False)
            End If

            'create diminsion line
            mline = Line.CreateBound(lstartPoint, IntEndPoint)
            Dim dimSectionVector As XYZ = XYZMath.Normal(mline)

            If Not nearlyequals(dimSectionVector, XYZ.BasisX.Negate, 0.001, False, False) Then
                If Not nearlyequals(dimSectionVector, XYZ.BasisY.Negate, 0.001, False, False) Then
                    If Not nearlyequals(dimSectionVector, XYZ.BasisZ.Negate, 0.001, False, False) Then
                        GoTo nf1
                    End If
                End If
            End If
            'flipping nt once negate once
            dimSectionVector = dimSectionVector.Negate

nf1:         'This is ok here as being sorted later on.
            dimSectionVector = dimSectionVector.Multiply(mydist)
            '--Get all walls and families in 20% of a direction

            Dim view3D As View3D = viewAs3d(v, False, False)
            Dim elements As IList(Of ElementId) = getWallsandFamiliesBetweenPoints(view3D, lstartPoint, IntEndPoint, False, Nothing)
            dimSectionVector = Nothing
            Dim wallList As New List(Of Element)
            Dim dimDirection As XYZ = Nothing
            ' Families are not requested, so every id is a wall. Only walls parallel to the first
            ' straight wall hit are kept.
            For Each e As ElementId In elements

                Dim w As Wall = CType(myGetElement(e), Wall)
                Dim wLine As Curve = CType(w.Location, LocationCurve).Curve
                Dim line As Line = TryCast(wLine, Line)
                If TypeOf wLine Is Line Then

                    If dimDirection Is Nothing Then
                        dimDirection = line.Direction
                        dimSectionVector = XYZMath.vectorNormal(dimDirection)
                    End If

                    If nearlyequals(line.Direction, dimDirection, 0.001, False, True) Then
                        wallList.Add(w)
                    End If
                End If
            Next

            If dimSettings.Grids Then
                Dim ip As XYZ = IntEndPoint
                If Not la.Equals(lineAngle.Free) AndAlso dimDirection IsNot Nothing Then ip = IntEndPoint.Add(dimDirection) 'offset to one slice in the axis direction
                Dim wOut As Outline = pointsAsOutline(lstartPoint, ip)
                Dim fBbox As New BoundingBoxIntersectsFilter(wOut)

                Dim gridElemCol As ICollection(Of ElementId) = New FilteredElementCollector(v.Document, v.Id).OfClass(GetType(Grid)).ToElementIds()

                For Each id As ElementId In gridElemCol
                    Dim g As Grid = CType(myGetElement(id), Grid)
                    Dim gc As Curve = g.Curve
                    Dim gcL As Line = TryCast(gc, Line)
                    If dimDirection Is Nothing Then
                        dimDirection = gcL.Direction
                        dimSectionVector = XYZMath.vectorNormal(dimDirection)
                    End If

                    ' Grids parallel to the walls that cross the flattened pick line join
                    ' wallList. dimAcrossWallsandGrid later separates them with TryCast.
                    If nearlyequals(gcL.Direction, dimDirection, 0.001, False, True) Then
                        Dim rtnRes As IntersectionResultArray = Nothing

                        Dim l1 As Line = myLineUsingZ(gcL, 0)
                        Dim l2 As Line = myLineUsingZ(mline, 0)
                        l1.Intersect(l2, rtnRes)
                        If rtnRes IsNot Nothing AndAlso Not rtnRes.IsEmpty Then wallList.Add(g)
                    End If
                Next
            End If

            ' When nothing is found, the transaction is closed and the group still assimilated, so
            ' the loop continues cleanly.
            If dimDirection Is Nothing OrElse dimSectionVector Is Nothing Then
                MsgBox("Nothing found to dimension")
                transStop()
                t.Assimilate()
            Else

                'DIMDIRECTION IS CLOSEST MATCH OF CATED LVL TO DATUM 
                'dimDistance IS SCALED VALUE
                '---------------------------MIN/MAX Bounding Lines Below-----------------------
                '-------------------------------------------------------------------------
                'to calculate the dimension line as X and Y line from winOOW TO WINDOW
                'The ditcion line shoudl be a projection of the walls that make up the entier line using the minimum X and Max 
                'only consider walll that are within the 20% zone in each direction.



                'find the matching points on the pick line which will be used as both points of the main dim

                Dim XYZMinY As XYZ = XYZMath.int3dLines(lstartPoint, dimSectionVector, IntEndPoint, dimDirection, False)

                mline = Line.CreateBound(lstartPoint, XYZMinY)


                '-------------------------------------------------------------------------
                '---------------------------MIN/MAX Bounding Lines Above-----------------------


                dimAcrossWallsandGrid(v, wallList, mline, Nothing, False, Nothing, dimSettings.AllWallLayers, dimSettings.OffsetSmallDimensions, dimSettings.minimumOffsetUp, dimSettings.Leaders, dimSettings.CoreFaces)
                transStop()
                t.Assimilate()
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Loops until the pick is cancelled. Each pass is one assimilated TransactionGroup.
    ''' </summary>
    Public Shared Sub mainDimAlongWalls(ByVal uidoc As UIDocument)

        mdoc = uidoc
        dimSettings = dimSettingsForm.getDimData
        dimType = Utils.getDimStyles(DimensionStyleType.Linear,, dimSettings.DimStyle).First 'get first chossen dim sjtyle

        Do
            Dim pickedWalls As List(Of Reference) = pickWalls("Select elements")
            If pickedWalls Is Nothing Then Exit Sub

            Dim tg As New TransactionGroup(uidoc.Document, "Dimension Along Walls")
            tg.Start()
            transStart("Add Dim")

            Dim el As New List(Of Element)
            For Each r As Reference In pickedWalls
                el.Add(myGetElement(r.ElementId))
            Next

            dimAlongWalls(el, , dimSettings.AllWallLayers, dimSettings.OffsetSmallDimensions, dimSettings.minimumOffsetUp, dimSettings.Leaders, dimSettings.CoreFaces)

            transStop()
            tg.Assimilate()
        Loop


    End Sub

#End Region
End Class
