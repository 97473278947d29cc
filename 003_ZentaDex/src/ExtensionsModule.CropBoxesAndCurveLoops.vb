' Helpers for a Revit add-in in four groups: comparing and copying material structural and thermal
' assets, reading and adjusting view crop boxes and annotation crop offsets, comparing depth
' cueing settings, and offsetting, checking, rotating and sampling curve loops. Most curve loop
' helpers first split the loop into a curve list with faceUtils.curveloopAscurveList.
' curveloopGrow offsets a loop, validates the result with myCheckGrowOK, and may call itself again
' with smaller offsets. Of the annotation crop helpers, only myZeroAnnotationCrop opens its own
' transaction, so callers of the others must already hold one.
Option Explicit On

Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Linq
Imports System.Security.Cryptography
Imports Autodesk.Revit

Partial Module ExtensionsModule

    ''' <summary>
    ''' An invalid id short-circuits to Nothing; any other id must resolve through myGetElement to
    ''' an AppearanceAssetElement, or the CType cast throws.
    ''' </summary>
    Public Function myGetRenderingAsset(eID As ElementId, Optional doc As Document = Nothing) As Visual.Asset
        If eID.Equals(ElementId.InvalidElementId) Then Return Nothing

        myGetRenderingAsset = CType(myGetElement(eID, doc), AppearanceAssetElement).GetRenderingAsset
    End Function

    ''' <summary>
    ''' Two missing materials count as equal and one missing material as different. Otherwise the
    ''' asset objects are compared first, then the parameters of their PropertySetElements; retMes
    ''' is handed through to the parameter comparison.
    ''' </summary>
    Public Function myMaterialStruturalAssetCompare(mat1 As Material, mat2 As Material, Optional ByRef retMes As String = vbNullString) As Boolean
        If mat1 Is Nothing And mat2 Is Nothing Then Return True
        If mat1 Is Nothing Then Return False
        If mat2 Is Nothing Then Return False

        Dim str1 As PropertySetElement = mat1.Document.GetElement(mat1.StructuralAssetId)
        Dim struct1 As StructuralAsset = Nothing
        If str1 IsNot Nothing Then struct1 = str1.GetStructuralAsset

        Dim str2 As PropertySetElement = mat2.Document.GetElement(mat2.StructuralAssetId)
        Dim struct2 As StructuralAsset = Nothing
        If str2 IsNot Nothing Then struct2 = str2.GetStructuralAsset

        ' This runs before the null checks on str1 and str2, so myCompareTo must itself cope with
        ' one or both assets being Nothing.
        If Not myCompareTo(struct1, struct2) Then Return False
        If str1 Is Nothing And str2 Is Nothing Then Return True
        If str1 Is Nothing Then Return False
        If str2 Is Nothing Then Return False
        If Not Utils.compareParameterSets(str1.Parameters, str2.Parameters, retMes, True, True) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Follows the same steps as the structural comparison, but reads ThermalAssetId and
    ''' GetThermalAsset.
    ''' </summary>
    Public Function myMaterialThermalAssetCompare(mat1 As Material, mat2 As Material, Optional ByRef retMes As String = vbNullString) As Boolean
        If mat1 Is Nothing And mat2 Is Nothing Then Return True
        If mat1 Is Nothing Then Return False
        If mat2 Is Nothing Then Return False

        Dim str1 As PropertySetElement = mat1.Document.GetElement(mat1.ThermalAssetId)
        Dim struct1 As ThermalAsset = Nothing
        If str1 IsNot Nothing Then struct1 = str1.GetThermalAsset

        Dim str2 As PropertySetElement = mat2.Document.GetElement(mat2.ThermalAssetId)
        Dim struct2 As ThermalAsset = Nothing
        If str2 IsNot Nothing Then struct2 = str2.GetThermalAsset

        If Not myCompareTo(struct1, struct2) Then Return False
        If str1 Is Nothing And str2 Is Nothing Then Return True
        If str1 Is Nothing Then Return False
        If str2 Is Nothing Then Return False
        ' The last argument is False here, where the structural comparison passes True.
        If Not Utils.compareParameterSets(str1.Parameters, str2.Parameters, retMes, True, False) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Copies values from assFrom into ass in place and returns ass. If ass is Nothing, the assFrom
    ''' object itself is returned rather than a copy.
    ''' </summary>
    Public Function myStructAssetCopyFrom(ByVal ass As StructuralAsset, ByVal assFrom As StructuralAsset) As StructuralAsset
        If ass Is Nothing And assFrom Is Nothing Then Return ass
        If ass Is Nothing Then Return assFrom
        If assFrom Is Nothing Then Return ass

        Dim v = assFrom
        ass.Behavior = v.Behavior
        ' The concrete, metal and wood groups are chosen by the target's class, not the source's,
        ' so only the fields that belong to the target's class are written.
        If ass.StructuralAssetClass.Equals(StructuralAssetClass.Concrete) Then
            ass.ConcreteBendingReinforcement = v.ConcreteBendingReinforcement
            ass.ConcreteCompression = v.ConcreteCompression
            ass.ConcreteShearReinforcement = v.ConcreteShearReinforcement
            ass.ConcreteShearStrengthReduction = v.ConcreteShearStrengthReduction
        End If
        ' Any setter that throws is ignored, and that property keeps the target's earlier value.
        Try
            ass.Density = v.Density
        Catch excpt As Exception
        End Try
        ass.Lightweight = v.Lightweight
        If ass.StructuralAssetClass.Equals(StructuralAssetClass.Metal) Then
            ass.MetalReductionFactor = v.MetalReductionFactor
            ass.MetalResistanceCalculationStrength = v.MetalResistanceCalculationStrength
            ass.MinimumTensileStrength = v.MinimumTensileStrength
            ass.MinimumYieldStress = v.MinimumYieldStress
        End If
        Try
            ass.PoissonRatio = v.PoissonRatio
        Catch excpt As Exception
        End Try
        Try
            ass.ShearModulus = v.ShearModulus
        Catch excpt As Exception
        End Try
        ass.SubClass = v.SubClass
        Try
            ass.ThermalExpansionCoefficient = v.ThermalExpansionCoefficient
        Catch excpt As Exception
        End Try
        If ass.StructuralAssetClass.Equals(StructuralAssetClass.Wood) Then
            ass.WoodBendingStrength = v.WoodBendingStrength
            ass.WoodGrade = v.WoodGrade
            ass.WoodParallelCompressionStrength = v.WoodParallelCompressionStrength
            ass.WoodParallelShearStrength = v.WoodParallelShearStrength
            ass.WoodPerpendicularCompressionStrength = v.WoodPerpendicularCompressionStrength
            ass.WoodPerpendicularShearStrength = v.WoodPerpendicularShearStrength
            ass.WoodSpecies = v.WoodSpecies
        End If
        Try
            ass.YoungModulus = v.YoungModulus
        Catch excpt As Exception
        End Try

        v = Nothing
        Return ass
    End Function

    ''' <summary>
    ''' Averages the crop box Min and Max, giving the centre in the crop box's own coordinates, not
    ''' model coordinates.
    ''' </summary>
    Public Function CropBoxMidPoint(ByVal v As ViewSection) As XYZ
        Return (v.CropBox.Max.Add(v.CropBox.Min)) / 2
    End Function
    ''' <summary>
    ''' Height is the Y extent and width is the X extent, both measured in the crop box's local
    ''' frame.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function CropBoxHeight(ByVal v As ViewSection) As Double
        Return Math.Abs(v.CropBox.Max.Y - v.CropBox.Min.Y)
    End Function
    <System.Runtime.CompilerServices.Extension()> Public Function CropBoxWidth(ByVal v As ViewSection) As Double
        Return Math.Abs(v.CropBox.Max.X - v.CropBox.Min.X)
    End Function
    ''' <summary>
    ''' Returns True when the target view ends up with a crop box within 0.001 of the source's.
    ''' </summary>
    Public Function mycopyElevSectCropBox(v As View, vs As View) As Boolean
        vs.CropBox = v.CropBox
        ' If the first assignment does not match, the box is retried with its depth mirrored. For
        ' example, Min.Z = -10 and Max.Z = 0 become Min.Z = 0 and Max.Z = 10, while X and Y are
        ' kept.
        If Not nearlyequals(vs.CropBox, v.CropBox, 0.001) Then
            Dim min As XYZ = v.CropBox.Min
            Dim max As XYZ = v.CropBox.Max
            Dim newmax As XYZ = New XYZ(max.X, max.Y, -min.Z)
            Dim newmin As XYZ = New XYZ(min.X, min.Y, -max.Z)
            Dim newbox As New BoundingBoxXYZ
            newbox.Max = newmax
            newbox.Min = newmin
            newbox.Transform = v.CropBox.Transform
            newbox.Transform.Origin = v.CropBox.Transform.Origin
            vs.CropBox = newbox
            ' The check is still against the original source box, so False means neither the
            ' direct box nor the mirrored one produced a match.
            If Not nearlyequals(vs.CropBox, v.CropBox, 0.001) Then Return False

            Return True
        End If
        Return True
    End Function
    ''' <summary>
    ''' Sets all four annotation crop offsets to one small value. It returns False when the view is
    ''' Nothing, the offset is negative, the crop box is inactive, or the view cannot have an
    ''' annotation crop.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myZeroAnnotationCrop(ByRef v1 As View, Optional cropOffset As Double = 0.0001) As Boolean
        If cropOffset < 0 Then Return False
        ' Zero is replaced by the default 0.0001 rather than rejected.
        If cropOffset = 0 Then cropOffset = 0.0001

        If v1 Is Nothing Then Return False
        If v1.CropBoxActive Then
            Dim shapeMan As ViewCropRegionShapeManager = v1.GetCropRegionShapeManager
            If shapeMan.CanHaveAnnotationCrop Then
                Dim t As New Transaction(v1.Document, "Crop")
                ' A transaction is started only when the document is not already modifiable, so
                ' the function also works inside a caller's open transaction.
                If v1.Document.IsModifiable Then
                Else
                    t.Start()
                End If
                v1.Parameter(BuiltInParameter.VIEWER_ANNOTATION_CROP_ACTIVE).Set(1)
                shapeMan.BottomAnnotationCropOffset = cropOffset
                shapeMan.TopAnnotationCropOffset = cropOffset
                shapeMan.LeftAnnotationCropOffset = cropOffset
                shapeMan.RightAnnotationCropOffset = cropOffset
                ' Commits only a transaction this function started itself; a caller's transaction
                ' is left open.
                If t.HasStarted Then t.Commit()
                Return True
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Exit Function leaves the Boolean result at its default of False, so an inactive crop box or
    ''' a view with no annotation crop returns False.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myEnableAnnotationCrop(ByRef v1 As View) As Boolean
        If v1 Is Nothing Then Return False
        If Not v1.CropBoxActive Then Exit Function
        Dim shapeMan As ViewCropRegionShapeManager = v1.GetCropRegionShapeManager
        If Not shapeMan.CanHaveAnnotationCrop Then Exit Function
        v1.Parameter(BuiltInParameter.VIEWER_ANNOTATION_CROP_ACTIVE).Set(1)
        Return True
    End Function
    <System.Runtime.CompilerServices.Extension()> Public Function myDisableAnnotationCrop(ByRef v1 As View) As Boolean
        If v1 Is Nothing Then Return False
        If Not v1.CropBoxActive Then Exit Function
        Dim shapeMan As ViewCropRegionShapeManager = v1.GetCropRegionShapeManager
        If Not shapeMan.CanHaveAnnotationCrop Then Exit Function
        v1.Parameter(BuiltInParameter.VIEWER_ANNOTATION_CROP_ACTIVE).Set(0)
        Return True
    End Function
    ''' <summary>
    ''' Although it reads offsets, it also switches annotation crop on, so it modifies the view and
    ''' needs an open transaction. When the crop box is inactive or annotation crop is unavailable,
    ''' it returns a freshly constructed cropValues.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function myGetAnnotationCrop(ByRef v1 As View) As cropValues
        myGetAnnotationCrop = New cropValues
        If Not v1.CropBoxActive Then Exit Function
        Dim shapeMan As ViewCropRegionShapeManager = v1.GetCropRegionShapeManager
        If Not shapeMan.CanHaveAnnotationCrop Then Exit Function
        ' Annotation crop is activated before the offsets are read.
        v1.Parameter(BuiltInParameter.VIEWER_ANNOTATION_CROP_ACTIVE).Set(1)

        myGetAnnotationCrop.Bottom = shapeMan.BottomAnnotationCropOffset
        myGetAnnotationCrop.Top = shapeMan.TopAnnotationCropOffset
        myGetAnnotationCrop.Left = shapeMan.LeftAnnotationCropOffset
        myGetAnnotationCrop.Right = shapeMan.RightAnnotationCropOffset

    End Function

    ''' <summary>
    ''' Sets, raises or adds to the annotation crop offsets. A zero argument means "leave this side
    ''' alone" in all modes, except that outside increment mode it is first replaced by a default.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function mySetAnnotationCrop(ByRef v1 As View, Optional left As Double = 0, Optional right As Double = 0, Optional top As Double = 0, Optional bot As Double = 0, Optional atLeast As Boolean = False, Optional increment As Boolean = False, Optional limitMax As Boolean = True) As Boolean
        If v1 Is Nothing Then Return False

        If limitMax Then
            ' The cap scales inversely with the view scale. At scale 100, max = 0.01 * 10 = 0.1.
            Dim max As Double = (1 / v1.Scale) * 10
            left = Math.Min(left, max)
            right = Math.Min(right, max)
            top = Math.Min(top, max)
            bot = Math.Min(bot, max)
        End If

        ' Defaults are applied after the cap, so they can exceed it. At scale 1000, max is 0.01,
        ' yet a zero argument still becomes 0.01042.
        Dim defaultV As Double = 0.01042
        If Not increment Then
            If left = 0 Then left = defaultV
            If right = 0 Then right = defaultV
            If top = 0 Then top = defaultV
            If bot = 0 Then bot = defaultV
        End If

        ' The offsets are clamped and defaulted before this check, but nothing is written unless
        ' the crop box is active and annotation crop is supported.
        If Not v1.CropBoxActive Then Return False

        Dim shapeMan As ViewCropRegionShapeManager = v1.GetCropRegionShapeManager
        If Not shapeMan.CanHaveAnnotationCrop Then Return False
        v1.Parameter(BuiltInParameter.VIEWER_ANNOTATION_CROP_ACTIVE).Set(1)
        ' Increment mode adds each nonzero argument to the current offset; a negative argument
        ' reduces it.
        If increment Then
            If bot <> 0 Then shapeMan.BottomAnnotationCropOffset += bot
            If top <> 0 Then shapeMan.TopAnnotationCropOffset += top
            If left <> 0 Then shapeMan.LeftAnnotationCropOffset += left
            If right <> 0 Then shapeMan.RightAnnotationCropOffset += right
        ElseIf atLeast Then
            If bot <> 0 AndAlso shapeMan.BottomAnnotationCropOffset < bot Then shapeMan.BottomAnnotationCropOffset = bot
            If top <> 0 AndAlso shapeMan.TopAnnotationCropOffset < top Then shapeMan.TopAnnotationCropOffset = top
            If left <> 0 AndAlso shapeMan.LeftAnnotationCropOffset < left Then shapeMan.LeftAnnotationCropOffset = left
            If right <> 0 AndAlso shapeMan.RightAnnotationCropOffset < right Then shapeMan.RightAnnotationCropOffset = right
        Else
            If bot <> 0 Then shapeMan.BottomAnnotationCropOffset = bot
            If top <> 0 Then shapeMan.TopAnnotationCropOffset = top
            If left <> 0 Then shapeMan.LeftAnnotationCropOffset = left
            If right <> 0 Then shapeMan.RightAnnotationCropOffset = right
        End If
        Return True
    End Function

    ''' <summary>
    ''' The enable flag is checked first and returns at once. The three percentage and colour fields
    ''' are all checked and appended to log with "{" as separator.
    ''' </summary>
    Public Function myCompareDepthCueing(dc1 As ViewDisplayDepthCueing, dc2 As ViewDisplayDepthCueing, Optional ByRef log As String = "") As Boolean
        If dc1.IsValidObject And dc2.IsValidObject Then
            ' A mismatch in the enable flag returns False without logging the other fields.
            If dc1.EnableDepthCueing <> dc2.EnableDepthCueing Then
                log &= "Depth Cueing Application Differs" & _
                    "{Enabled{" & dc1.EnableDepthCueing & "{" & dc2.EnableDepthCueing & "}"
                Return False
            End If
            If dc1.EndPercentage <> dc2.EndPercentage Then
                log &= "Depth Cueing{End Percentage Differs" & _
                   "{" & dc1.EndPercentage & "{" & dc2.EndPercentage & "}"
            End If
            If dc1.FadeTo <> dc2.FadeTo Then
                log &= "Depth Cueing{Fade To Differs" & _
                   "{" & dc1.FadeTo & "{" & dc2.FadeTo & "}"
            End If
            If dc1.StartPercentage <> dc2.StartPercentage Then
                log &= "Depth Cueing{Start Percentage Differs" & _
                   "{" & dc1.StartPercentage & "{" & dc2.StartPercentage & "}"
            End If
            ' Success depends on the whole log, including any text the caller passed in, so a
            ' non-blank incoming log makes the result False even when all fields match.
            Return String.IsNullOrWhiteSpace(log)
        ElseIf dc1.IsValidObject Or dc2.IsValidObject Then
            log &= "Depth Cueing{Differs}"
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Offsets each line by one of two distances, chosen by whether its direction is vertical. The
    ''' shrink argument does not affect the result.
    ''' </summary>
    Public Function curveloopGrowEastWest(cl As CurveLoop, offsetEW As Double, Optional offsetNS As Double = 0.1, Optional shrink As Boolean = False, Optional ByRef failed As Boolean = False) As CurveLoop
        curveloopGrowEastWest = Nothing
        failed = False

        If cl Is Nothing Then Exit Function
        Dim clcl As List(Of Curve) = faceUtils.curveloopAscurveList(cl)
        Dim offsetList As New List(Of Double)

        For Each c As Curve In clcl
            ' Every curve in the loop must be a Line, or this cast throws.
            Dim d As XYZ = CType(c, Line).Direction
            ' Lines whose direction nearlyequals the Z axis under these flags take offsetEW; all
            ' other lines take offsetNS. The list order matches the curve order that
            ' CreateViaOffset expects.
            If nearlyequals(d, New XYZ(0, 0, 1), 0.001, False, True, -1) Then
                offsetList.Add(offsetEW)
            Else
                offsetList.Add(offsetNS)
            End If
        Next
        Dim clOut As CurveLoop
        clOut = Autodesk.Revit.DB.CurveLoop.CreateViaOffset(cl, offsetList, cl.GetPlane.Normal)
        Dim l0 As Double = cl.GetExactLength
        Dim l1 As Double = clOut.GetExactLength
        ' Offset direction depends on loop orientation. If the result is shorter than the input,
        ' all offsets are negated and the offset is redone, so the loop ends up grown.
        If l1 < l0 Then
            For i As Integer = 0 To offsetList.Count - 1
                offsetList(i) = -offsetList(i)
            Next
            clOut = Autodesk.Revit.DB.CurveLoop.CreateViaOffset(cl, offsetList, cl.GetPlane.Normal)
        End If


        ' A Nothing result sets failed and returns the input loop unchanged.
        If clOut IsNot Nothing Then
            failed = False
            Return clOut
        Else
            failed = True
            Return cl
        End If

    End Function

    ''' <summary>
    ''' Pairs curves by index and requires equal counts. Pairs of non-lines are skipped, and a line
    ''' paired with a non-line fails.
    ''' </summary>
    Public Function myCheckGrowOK(cl1 As CurveLoop, cl2 As CurveLoop) As Boolean

        Dim cl1c As List(Of Curve) = faceUtils.curveloopAscurveList(cl1)
        Dim cl2c As List(Of Curve) = faceUtils.curveloopAscurveList(cl2)
        If cl1c.Count <> cl2c.Count Then Return False
        For i As Integer = 0 To cl1c.Count - 1
            Dim c1 As Curve = cl1c.Item(i)
            Dim c2 As Curve = cl2c.Item(i)
            Dim l1 As Line = TryCast(c1, Line)
            Dim l2 As Line = TryCast(c2, Line)
            If l1 Is Nothing And l2 Is Nothing Then
                Continue For
            End If
            If l1 Is Nothing Or l2 Is Nothing Then Return False
            ' Matching lines must point the same way; a reversed segment counts as a failed grow.
            If Not nearlyequals(l1.Direction, l2.Direction, 0.001, False, False, -1) Then Return False
            ' The ratio is always taken as longer over shorter. For lengths 2 and 12 it is 6,
            ' which exceeds 5 and fails.
            Dim ratio As Double = l1.Length / l2.Length
            If ratio < 1 Then
                ratio = l2.Length / l1.Length
            End If
            If ratio > 5 Then
                Return False
            End If
        Next

        Return True

    End Function
    ''' <summary>
    ''' Accepts an offset result only if perimeter, area, curve count and myCheckGrowOK all agree it
    ''' moved in the requested direction; otherwise it tries the opposite sign. Exceptions from
    ''' CreateViaOffset are swallowed and fall through to the fallback.
    ''' </summary>
    Public Function curveloopGrow(cl As CurveLoop, offset As Double, Optional shrink As Boolean = False, Optional ByRef failed As Boolean = False, Optional findMinimum As Boolean = False) As CurveLoop
        failed = False
        If cl Is Nothing Then Return Nothing
        Dim clOut As CurveLoop
        Try 'grow one increment
            clOut = Autodesk.Revit.DB.CurveLoop.CreateViaOffset(cl, offset, cl.GetPlane.Normal)

            ' Perimeter and area changes are both used to judge whether the loop grew, because the
            ' sign of the offset depends on loop orientation.
            Dim dif As Double = clOut.GetExactLength - cl.GetExactLength
            Dim difArea As Double = myCurveLoopArea(clOut) - myCurveLoopArea(cl)
            If Not shrink Then
                If dif > 0 And difArea > 0 Then
                    ' A changed curve count means segments were merged or dropped, so that result
                    ' is rejected.
                    If cl.NumberOfCurves <> clOut.NumberOfCurves Then Exit Try
                    Dim growOk = myCheckGrowOK(clOut, cl)

                    If Not growOk Then
                        Exit Try
                    End If

                    Return clOut
                Else ' try shrink in case the creation failed because of short segments

                    ' The negated offset is accepted on perimeter increase alone; its area and
                    ' curve count are not checked.
                    clOut = Autodesk.Revit.DB.CurveLoop.CreateViaOffset(cl, -offset, cl.GetPlane.Normal)
                    dif = clOut.GetExactLength - cl.GetExactLength
                    If dif > 0 Then
                        Dim growOk = myCheckGrowOK(clOut, cl)
                        If Not growOk Then
                            Exit Try
                        End If
                        Return clOut
                    End If
                    Exit Try

                End If
            Else
                'see if grow was really a shrink
                If dif < 0 Then
                    Dim growOk = myCheckGrowOK(clOut, cl)
                    If Not growOk Then
                        Exit Try
                    End If
                    Return clOut
                End If
                ' try shrink in case the creation failed
                clOut = Autodesk.Revit.DB.CurveLoop.CreateViaOffset(cl, -offset, cl.GetPlane.Normal)
                ' In shrink mode a shorter perimeter is enough to accept either sign of offset.
                dif = clOut.GetExactLength - cl.GetExactLength
                If dif < 0 Then
                    Dim growOk = myCheckGrowOK(clOut, cl)
                    If Not growOk Then
                        Exit Try
                    End If
                    Return clOut
                End If
            End If
        Catch ex As Exception
        End Try

        ' The fallback retries with 4/5, 3/5, 2/5 and 1/5 of the offset. For offset 1 that is 0.8,
        ' 0.6, 0.4, then 0.2, and the first success is returned.
        If findMinimum = True Then
            failed = False
            For i As Integer = 4 To 1 Step -1
                Try
                    ' Retries always request growth, even when shrink was asked for. They pass
                    ' findMinimum False, so recursion goes only one level deep.
                    Dim clout1 As CurveLoop = curveloopGrow(cl, offset * i / 5, False, failed, False)
                    If Not failed Then
                        ' A retry that passes but then fails this check returns Nothing with
                        ' failed set, instead of the input loop.
                        Dim growOk = myCheckGrowOK(clout1, cl)
                        If Not growOk Then
                            failed = True
                            Return Nothing
                        End If

                        Return clout1
                    End If
                Catch ex As Exception
                End Try
            Next

            ' When all retries fail, or no fallback was requested, failed is True and the original
            ' loop is returned.
            failed = True
            Return cl
        Else
            failed = True
            Return cl
        End If
    End Function

    ''' <summary>
    ''' Takes each curve's start point, so a closed loop yields each vertex once.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function curveloopPtsasPts(cl As CurveLoop) As List(Of XYZ)
        Dim clcl As List(Of Curve) = faceUtils.curveloopAscurveList(cl)
        Dim loopPts As New List(Of XYZ)

        For Each c As Curve In clcl
            loopPts.Add(c.GetEndPoint(0))
        Next
        Return loopPts
    End Function

    ''' <summary>
    ''' Each curve's points as formatted by faceUtils.listCurvePnts, one curve per CRLF-terminated
    ''' line.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function curveloopPts(cl As CurveLoop) As String
        Dim clcl As List(Of Curve) = faceUtils.curveloopAscurveList(cl)
        Dim loopPtsString As String = ""

        For Each c As Curve In clcl
            loopPtsString &= faceUtils.listCurvePnts(c) & vbCrLf
        Next
        Return loopPtsString
    End Function
    Public Function myOrderToView(ByRef cl As CurveLoop, v As View) As CurveLoop
        Return cl
    End Function


    ''' <summary>
    ''' Rotates the loop in place about an axis along the view direction, through the centre of the
    ''' points' bounding box. The same instance is returned.
    ''' </summary>
    Public Function myRotateCurveLoop(cl As CurveLoop, v As View, Optional radAngle As Double = -10000) As CurveLoop
        ' -10000 is the sentinel for "not given" and becomes π, a half turn.
        If radAngle = -10000 Then radAngle = Math.PI
        Dim clCurves As List(Of Curve) = faceUtils.curveloopAscurveList(cl)
        Dim loopPts As New List(Of XYZ)

        'get all the end points of the curves
        For Each c As Curve In clCurves
            Dim l As Line = TryCast(c, Line)
            If l IsNot Nothing Then
                ' Only end points are gathered, since in a closed loop each start point repeats
                ' the previous curve's end.
                loopPts.Add(l.GetEndPoint(1))
            Else
                Dim pts As List(Of XYZ) = c.Tessellate
                ' Tessellated points are walked backwards down to index 1, skipping index 0, the
                ' start point.
                For i As Integer = pts.Count - 1 To 1 Step -1
                    loopPts.Add(pts.Item(i))
                Next
            End If
        Next

        'get the midpoint of the bbox of all the points
        Dim mp As XYZ = XYZMath.Midpoint(myGetMaxXYZ(loopPts), myGetMinXYZ(loopPts))

        Dim t As Transform = Transform.CreateRotationAtPoint(v.ViewDirection, radAngle, mp)
        cl.Transform(t)
        Return cl
    End Function

    ''' <summary>
    ''' Samples points along each curve and appends them to pts, which is ByRef so points can be
    ''' collected across several loops. At most one point is kept per XY position, the one with the
    ''' lowest Z.
    ''' </summary>
    Public Function myTesselateForSite(cl As CurveLoop, Optional tess As Integer = 1, Optional ByRef pts As List(Of XYZ) = Nothing) As List(Of XYZ)

        If pts Is Nothing Then
            pts = New List(Of XYZ)
        End If
        For Each c As Curve In cl
            Dim ptsc As New List(Of XYZ)
            ' t is the number of tessellation segments. A Line tessellates to two points, so t is
            ' 1.
            Dim t As Integer = c.Tessellate.Count - 1
            Dim who As Integer = 1
            If TypeOf c Is Line Then
                ' Only lines are subdivided further. With tess = 4 a line is sampled at 0, 0.25,
                ' 0.5, 0.75 and 1.
                who = tess
            End If
            For i As Double = 0 To who * t
                Dim percent As Double = i / (who * t)

                ' ComputeDerivatives with True treats percent as a normalized parameter, and
                ' Origin is the point on the curve.
                Dim p = c.ComputeDerivatives(percent, True).Origin
                ' Duplicates are detected on X and Y only, through XyzXYOnlyEqualityComparer.
                If Not pts.Contains(p, New XyzXYOnlyEqualityComparer) Then
                    pts.Add(p)
                Else
                    For p1 As Integer = 0 To pts.Count - 1
                        Dim rp As XYZ = pts.Item(p1)
                        If nearlyequals(rp, p, 0.001, True, False, -1) Then
                            ' The first stored point that nearlyequals matches is replaced in
                            ' place when the new point is lower, so the list order is kept.
                            If p.Z < rp.Z Then
                                pts.RemoveAt(p1)
                                pts.Insert(p1, p)
                                Exit For
                            End If
                        End If
                    Next
                End If
            Next

        Next
        Return pts
    End Function

End Module
