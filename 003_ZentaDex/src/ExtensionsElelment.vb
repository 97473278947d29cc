' Extension helpers for Revit views, faces and text notes. One helper decides whether a face
' already has a match in a list, comparing horizontal faces by height and other faces by direction
' and distance to a segment, and optionally using a cut line to accept faces that lie outside it.
' Another ensures a view has a sketch plane and opens its own transaction only when the document
' is not already modifiable. Two overloads derive a view midpoint and a view-plane bounding box
' from the crop box or crop shape, and a last helper clamps text note width to the allowed range.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.DB.Structure
Partial Friend Module ExtensionsModule

    Public Enum lineLocation
        Longest = 1
        Front = 2
        Back = 3
    End Enum

    Public Enum roomType
        Room = 0
        FromRoom = 1
        ToRoom = 2
    End Enum

    ''' <summary>
    ''' SubFamily, SuperSubFamily and NormalFamily take the implicit values 0 to 2 after
    ''' SuperFamily, and Unknown is set apart as -1.
    ''' </summary>
    Public Enum superSubFamily
        SuperFamily
        SubFamily
        SuperSubFamily
        NormalFamily
        Unknown = -1
    End Enum


#Disable Warning IDE1006 ' Naming Styles

    <System.Runtime.CompilerServices.Extension()>
    Public Function myMultiFacesListContainsTransFace(fl As List(Of myMultiFace), f As myMultiFace, Optional cutLine As Line = Nothing) As Boolean
#Enable Warning IDE1006 ' Naming Styles
        If fl Is Nothing Then Return False
        If f Is Nothing Then Return False
        ' A face whose normal at UV (0,0) is near +Z counts as horizontal and is matched by height
        ' alone, without the direction test further down.
        If nearlyequals(f.ReferenceFace.ComputeNormal(New UV), XYZ.BasisZ, 0.001, False, True) Then
            Dim ffz = faceUtils.getFaceVector(f).GetEndPoint(0).Z
            If cutLine IsNot Nothing Then
                Dim maxz = Math.Max(cutLine.GetEndPoint(0).Z, cutLine.GetEndPoint(1).Z)
                Dim minz = Math.Min(cutLine.GetEndPoint(0).Z, cutLine.GetEndPoint(1).Z)
                ' A horizontal face outside the cut line's Z span is reported as contained. For
                ' example, with a cut line from Z 0 to 10, a face at Z 12 returns True.
                If ffz > maxz Or ffz < minz Then Return True

            End If
            For Each mmf In fl
                ' Heights within 0.002 are treated as the same level.
                If nearlyequals(faceUtils.getFaceVector(mmf).GetEndPoint(0).Z, ffz, 0.002) Then
                    Return True
                End If
            Next


            Return False
        End If
        Dim fv = faceUtils.getFaceVector(f)
        Dim fv1 = Line.CreateBound(fv.GetEndPoint(0), fv.GetEndPoint(0).Add(XYZMath.vectorNormal(fv.Direction)))

        Dim fvPoint = fv.GetEndPoint(0)

        If cutLine IsNot Nothing Then
            ' The cut line test uses the intersection of the face vector with the cut line,
            ' passing True as its third argument.
            Dim int3d = XYZMath.int3dLines(fv, cutLine, True)
            If int3d IsNot Nothing Then


                Dim lineP1 = Line.CreateBound(int3d, cutLine.GetEndPoint(0))
                Dim lineP2 = Line.CreateBound(int3d, cutLine.GetEndPoint(1))
                ' If the pieces from the intersection to both cut line ends point the same way,
                ' the intersection lies beyond one end. For a cut line (0,0)-(10,0), a hit at
                ' (12,0) gives two -X directions and returns True, while a hit at (5,0) gives -X
                ' and +X and falls through.
                If nearlyequals(lineP1.Direction, lineP2.Direction, 0.001, False, False) Then
                    Return True
                End If
            End If
        End If

        For Each mmf In fl
            Dim mmfC = faceUtils.getFaceVector(mmf)
            ' A list face matches when its vector direction agrees within 0.001 and f's start
            ' point is within 0.002 of that face's segment.
            If nearlyequals(fv.Direction, mmfC.Direction, 0.001, False, True) AndAlso
                nearlyequals(XYZMath.DistToSegment(fvPoint, mmfC), 0, 0.002) Then
                Return True
            End If
        Next
        Return False

    End Function

    '''<summary>
    ''' Retrun a view sketch plane z value
    ''' </summary>
    ''' <param name ="av">The view</param>
    ''' <returns type="Double">z value</returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()>
    Function mySketchPlane(av As View, Optional ByRef viewPlane As Plane = Nothing) As Double
        If av Is Nothing Then Return Nothing
        ' An existing sketch plane is reused, so nothing is created and no transaction is opened.
        If av.SketchPlane IsNot Nothing Then
            viewPlane = av.SketchPlane.GetPlane
            Return av.SketchPlane.GetPlane.Origin.Z
        End If
        'create a sketchplane
        Dim t As New Autodesk.Revit.DB.Transaction(av.Document, "Sketch Plane")
        ' Records whether this method owns the transaction, so it commits or rolls back only a
        ' transaction it started itself.
        Dim isinTransaction As Boolean = False

        ' If the caller already has a transaction open, the sketch plane is created inside that
        ' caller's transaction instead.
        If Not av.Document.IsModifiable Then
            t.Start()
            isinTransaction = True
        End If
        ' The new plane passes through the view origin and faces along the view direction.
        Dim pl = Plane.CreateByNormalAndOrigin(av.ViewDirection, av.Origin)
        Dim sp = SketchPlane.Create(av.Document, pl)
        Try
            av.SketchPlane = sp
        Catch ex As Exception
            ' On failure the transaction started here is rolled back, so it is never left open.
            If isinTransaction Then
                t.RollBack()
            Else
                ' When running in the caller's transaction, the newly created sketch plane is
                ' deleted so it is not left behind.
                av.Document.Delete(sp.Id)
            End If
            ' Nothing converts to 0.0 for a Double return, so callers see zero on failure.
            Return Nothing
        End Try

        If isinTransaction Then
            t.Commit()
        End If
        viewPlane = av.SketchPlane.GetPlane
        Return av.SketchPlane.GetPlane.Origin.Z
    End Function

    '''<summary>
    ''' Get the view plane bounding box and mid point of the view (only align with x,y).
    ''' </summary>
    ''' <param name="v">the view</param>
    ''' <returns type="XYZ">mid point of the view plane, 
    ''' <para type="BoundingBoxXYZ">
    ''' modify the retViewPlaneBB to get the bounding box with only x,y,z coords
    '''</para></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()>
    Public Function myViewMidPtandBB(v As ViewPlan, Optional ByRef log As String = "",
                                  Optional ByRef retViewPlaneBB As BoundingBoxXYZ = Nothing) As XYZ
        If Not v.IsValidObject Then Return Nothing
        Dim viewcrM = v.GetCropRegionShapeManager()
        Dim cropbb = v.CropBox
        ' Both crop box corners are mapped into model coordinates, and the midpoint is their
        ' average. For example, corners (0,0,0) and (10,20,0) with an identity transform give
        ' (5,10,0).
        Dim PMax = cropbb.Transform.OfPoint(cropbb.Min)
        Dim Pmin = cropbb.Transform.OfPoint(cropbb.Max)

        Dim vCenter = (PMax + Pmin) / 2.0
        ' The returned box is built directly from the transformed corners, so under a rotated crop
        ' transform its Min is not guaranteed to be lower in every coordinate.
        retViewPlaneBB = New BoundingBoxXYZ With {.Min = PMax, .Max = Pmin}
        Return vCenter
    End Function




#Disable Warning IDE1006 ' Naming Styles

    <System.Runtime.CompilerServices.Extension()>
    Public Function myViewMidPtandBB(v As ViewSection, Optional ByRef log As String = "",
                                   Optional ByRef retViewPlaneBB As BoundingBoxXYZ = Nothing, Optional eleXtn As Double = 0) As XYZ
#Enable Warning IDE1006 ' Naming Styles


        If Not v.IsValidObject Then Return Nothing
        ' Only section and elevation views are handled. Any other view type is noted in log, with
        ' braces as separators, and the method returns Nothing.
        If (Not v.ViewType.Equals(ViewType.Section) And Not v.ViewType.Equals(ViewType.Elevation)) Then
            log &= v.Name & "{Is not a section / elevation view{Tagging Skipped}"
            Return Nothing
        End If
        Dim viewcrM = v.GetCropRegionShapeManager()
        Dim cropbb = v.CropBox
        Dim cropBBCenter = (cropbb.Max + cropbb.Min) / 2.0

        If viewcrM.CanHaveShape Then
            Dim cropLoop = viewcrM.GetCropShape().FirstOrDefault()
            If cropLoop IsNot Nothing Then
                ' The first crop shape loop replaces the crop box, and its curve bounds give the
                ' centre, the width (from FindDistance between the corners) and the height (the Z
                ' difference).
                cropbb = Utils.curveListasBoundingbox(faceUtils.curveloopAscurveList(cropLoop))
                cropBBCenter = (cropbb.Max + cropbb.Min) / 2.0

                Dim w = XYZMath.FindDistance(cropbb.Max, cropbb.Min, True)
                Dim h = Math.Abs(cropbb.Max.Z - cropbb.Min.Z)
                Dim MidPt = cropBBCenter
                ' Corners are the centre moved half the width along RightDirection and half the
                ' height along UpDirection. With centre (0,0,5), Right X, Up Z, w 10 and h 4, this
                ' gives Pmin (-5,0,3) and PMax (5,0,7).
                Dim Pmin = cropBBCenter.Add(v.RightDirection.Negate.Multiply(w / 2.0)).
                    Add(v.UpDirection.Multiply(-h / 2.0))
                ' A nonzero eleXtn pulls both corners inward along RightDirection and Z. With
                ' eleXtn 1, the example above becomes (-4,0,4) and (4,0,6).
                If eleXtn <> 0 Then
                    Pmin = Pmin.Add(v.RightDirection.Multiply(eleXtn)).
                    Add(XYZ.BasisZ.Multiply(eleXtn))
                End If

                Dim PMax = cropBBCenter.Add(v.RightDirection.Multiply(w / 2.0)).
                    Add(v.UpDirection.Multiply(h / 2.0))
                If eleXtn <> 0 Then
                    PMax = PMax.Add(v.RightDirection.Negate.Multiply(eleXtn).
                        Add(XYZ.BasisZ.Negate.Multiply(eleXtn)))
                End If


                retViewPlaneBB = New BoundingBoxXYZ With {.Min = Pmin, .Max = PMax}
                Dim minBB = New XYZ(retViewPlaneBB.Min.X, retViewPlaneBB.Min.Y, MidPt.Z)
                Dim maxBB = New XYZ(retViewPlaneBB.Max.X, retViewPlaneBB.Max.Y, MidPt.Z)
                ' Corners are flattened to mid height. If min-to-max does not run along
                ' RightDirection, the X and Y of Min and Max are exchanged while their Z values
                ' are kept.
                If Not maxBB.Subtract(minBB).Normalize.IsAlmostEqualTo(v.RightDirection) Then
                    Dim temp = minBB
                    minBB = maxBB
                    maxBB = temp
                    retViewPlaneBB = New BoundingBoxXYZ With {
                        .Min = New XYZ(retViewPlaneBB.Max.X, retViewPlaneBB.Max.Y, retViewPlaneBB.Min.Z),
                        .Max = New XYZ(retViewPlaneBB.Min.X, retViewPlaneBB.Min.Y, retViewPlaneBB.Max.Z)
                        }
                End If

                Return MidPt

            Else
                Debug.Print(v.Name & " has no crop boundary")

                ' Without a crop loop, the point uses the X and Z crop centre and half of Max.Y in
                ' crop coordinates, is mapped to model space, and is then shifted against the view
                ' direction by half of Min.Z.
                Dim defaultMidPt As New XYZ(cropBBCenter.X, cropbb.Max.Y / 2, cropBBCenter.Z)


                Dim Tpoint = v.CropBox.Transform.OfPoint(defaultMidPt) + v.ViewDirection.Negate * cropbb.Min.Z / 2.0
                retViewPlaneBB = getElevSectViewPlaneAsBoundingBox(v)
                Return Tpoint
            End If
        Else
            ' The same fallback applies when the crop region cannot take a shape.
            Dim defaultMidPt As New XYZ(cropBBCenter.X, cropbb.Max.Y / 2, cropBBCenter.Z)

            Dim Tpoint = v.CropBox.Transform.OfPoint(defaultMidPt) + v.ViewDirection.Negate * cropbb.Min.Z / 2.0
            retViewPlaneBB = getElevSectViewPlaneAsBoundingBox(v)
            Return Tpoint
        End If

    End Function

    '''<summary>
    ''' Retrun nor set textnote width (cater for word updated text notes)
    ''' </summary>
    ''' <param name ="tn">The textnote</param>
    ''' <param name="setWidth">The width to be set</param>
    ''' <returns type="Double">The textnote width</returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function myTextNoteWidth(ByRef tn As TextNote, Optional setWidth As Double = -1) As Double
        ' The default -1 is a sentinel meaning "read only": the current width is returned
        ' unchanged.
        If setWidth = -1 Then Return tn.Width
        ' A requested width within 1e-8 of zero returns 0 and leaves the note untouched.
        If nearlyequals(setWidth, 0.0, 0.00000001) Then Return 0.0
        If setWidth <= tn.GetMaximumAllowedWidth And
            setWidth >= tn.GetMinimumAllowedWidth Then
            tn.Width = setWidth
            Return setWidth
        End If

        ' Out-of-range requests are clamped. With allowed widths 0.01 to 2, a request of 3 sets
        ' and returns 2, and a request of 0.001 sets and returns 0.01.
        If setWidth < tn.GetMinimumAllowedWidth Then
            tn.Width = tn.GetMinimumAllowedWidth
            Return tn.Width
        Else
            tn.Width = tn.GetMaximumAllowedWidth
            Return tn.Width
        End If


    End Function


End Module
''' <summary>
''' Holds four independent Double side values, with no checks between them.
''' </summary>
Public Class cropValues
    Public Property Left As Double
    Public Property Right As Double
    Public Property Top As Double
    Public Property Bottom As Double
End Class
