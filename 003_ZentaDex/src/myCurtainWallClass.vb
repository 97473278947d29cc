' Wraps one curtain wall, reached through a Revit Reference that may point into a linked model,
' together with the plan and elevation views, viewports and dimensions produced for it on sheets.
' Only the reference is stored. Wall, link instance, transform, curve, level and bounding box are
' looked up again from it on every property read, so they follow later model changes but cost a
' lookup each time. Crop sizes come in model units and in sheet units, the latter divided by view
' scale. Sheet placement values such as rows, sheet indices, Y positions and oversize flags are
' plain properties that callers fill in.
Imports Autodesk.Revit.DB

Public Class myCurtainWallClass
    Public Property PlanHasBeenRotated As Boolean = False
    Public Property ElevationHasBeenRotated As Boolean = False
    Public Property PlanAngle As Double
    Dim mplandims As List(Of Dimension)
    ''' <summary>
    ''' The getter never returns Nothing. With no list assigned it hands back a fresh empty list
    ''' that is not stored, so items added to it are lost unless the list is assigned through the
    ''' setter first.
    ''' </summary>
    Public Property PlanDims As List(Of Dimension)
        Get
            If mplandims IsNot Nothing Then Return mplandims
            Return New List(Of Dimension)
        End Get
        Set(value As List(Of Dimension))
            mplandims = value
        End Set
    End Property
    Dim melevdims As List(Of Dimension)
    ''' <summary>
    ''' Same rule as PlanDims: assign a list before adding to it, or the additions go to a throwaway
    ''' list.
    ''' </summary>
    Public Property ElevDims As List(Of Dimension)
        Get
            If melevdims IsNot Nothing Then Return melevdims
            Return New List(Of Dimension)
        End Get
        Set(value As List(Of Dimension))
            melevdims = value
        End Set
    End Property
    Public ReadOnly Property Demolished As Boolean
        Get
            ' True when the wall has a demolished phase, judged by comparing the integer id with
            ' the invalid element id.
            Return Not Wall.DemolishedPhaseId.IntegerValue = ElementId.InvalidElementId.IntegerValue
        End Get
    End Property
    Public ReadOnly Property LinkLevel As Level
        Get
            ' Resolved in the wall's own document, so for a linked wall this is a level of the
            ' link, not of the host.
            Return myGetElement(Wall.LevelId, Wall.Document)
        End Get
    End Property
    Public ReadOnly Property LinkLevelName As String
        Get
            Return LinkLevel.Name
        End Get
    End Property
    Public ReadOnly Property LinkLevelRL As Double
        Get
            Return LinkLevel.ProjectElevation
        End Get
    End Property
    Public ReadOnly Property LocalRL As Double
        Get
            ' Moves the link level's elevation into host coordinates through the link transform;
            ' with a link raised 2 ft, a level at 10 ft gives 12 ft. With no link the transform is
            ' identity and the value is unchanged.
            Return LinkTrans.OfPoint(New XYZ(0, 0, LinkLevelRL)).Z
        End Get
    End Property
    Public Property Ref As Reference
    Public Property PlanViewPort As Viewport
    Public Property ElevViewPort As Viewport
    Public Property PlanView As ViewPlan
    Public ReadOnly Property hasPlan As Boolean
        Get
            Return PlanView IsNot Nothing
        End Get
    End Property
    Public ReadOnly Property hasElev As Boolean
        Get
            Return ElevView IsNot Nothing
        End Get
    End Property
    Public ReadOnly Property PlanBottomLeftCropOnSheet As XYZ
        Get
            ' Returns Nothing unless both the view and its viewport are set.
            If PlanView Is Nothing Or PlanViewPort Is Nothing Then Return Nothing
            ' Takes the corner with the smallest coordinates of the first crop loop in model
            ' space, then projects it onto the sheet through the viewport.
            Dim bl As XYZ = myGetMinXYZ(curveloopPtsasPts(PlanView.GetCropRegionShapeManager.GetCropShape().First))
            Return copyLegend.projectPointToSheet(PlanViewPort, bl, False)
        End Get
    End Property
    Public ReadOnly Property ElevBottomLeftCropOnSheet As XYZ
        Get
            If ElevView Is Nothing Or ElevViewPort Is Nothing Then Return Nothing
            Dim bl As XYZ = myGetMinXYZ(curveloopPtsasPts(ElevView.GetCropRegionShapeManager.GetCropShape().First))
            Return copyLegend.projectPointToSheet(ElevViewPort, bl, False)
        End Get
    End Property
    Public Property planVPRow As Integer
    Public Property planVPSheet As Integer
    Public Property PlanY As Double
    Public Property elevVPRow As Integer
    Public Property elevVPSheet As Integer
    Public Property ElevY As Double
    Public Property PlanVPWidth As Double
    Public Property PlanVPHeight As Double
    Public ReadOnly Property PlanVPHeightFromOutline As Double
        Get
            ' Prefers the placed viewport's box outline. Without a viewport it falls back to the
            ' view outline. With neither it returns the Double default of 0.
            If PlanViewPort IsNot Nothing Then
                Return myOutLineHeight(PlanViewPort.GetBoxOutline)
            Else
                If PlanView IsNot Nothing Then
                    Return PlanView.Outline.UVHeight
                End If
            End If
        End Get
    End Property
    Public ReadOnly Property PlanVPWidthFromOutline As Double
        Get
            If PlanViewPort IsNot Nothing Then
                Return myOutLineWidth(PlanViewPort.GetBoxOutline)
            Else
                If PlanView IsNot Nothing Then
                    Return PlanView.Outline.UVWidth
                End If
            End If
        End Get
    End Property
    Public ReadOnly Property ElevVPHeightFromOutline As Double
        Get
            If ElevViewPort IsNot Nothing Then
                Return myOutLineHeight(ElevViewPort.GetBoxOutline)
            Else
                If ElevView IsNot Nothing Then
                    Return ElevView.Outline.UVHeight
                End If
            End If
        End Get
    End Property
    Public ReadOnly Property ElevVPWidthFromOutline As Double
        Get
            If ElevViewPort IsNot Nothing Then
                Return myOutLineWidth(ElevViewPort.GetBoxOutline)
            Else
                If ElevView IsNot Nothing Then
                    Return ElevView.Outline.UVWidth
                End If
            End If
        End Get
    End Property
    Public Property PlanVPLblHeight As Double
    Public Property ElevVPWidth As Double
    Public Property ElevVPHeight As Double
    Public Property ElevVPLblHeight As Double
    Public Property PlanVPWidthTooBig As Boolean
    Public Property ElevVPWidthTooBig As Boolean
    Public Property PlanVPHeightTooBig As Boolean
    Public Property ElevVPHeightTooBig As Boolean
    Public ReadOnly Property PlanCropWidth As Double
        Get
            If PlanView IsNot Nothing Then
                Return myViewCropWidth(PlanView, False, False, False)
            Else
                ' Nothing in a Double property gives 0, so callers see 0 when no plan view is set.
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property PlanCropHeight As Double
        Get
            If PlanView IsNot Nothing Then
                Return myViewCropHeight(PlanView, False, False, False)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property PlanCropWidthOnSheet As Double
        Get
            If PlanView IsNot Nothing Then
                ' Converts the model-space crop width to paper size; a 20 ft crop at scale 100 is
                ' 0.2 ft on the sheet.
                Return myViewCropWidth(PlanView, False, False, False) / PlanView.Scale
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property PlanCropHeightOnSheet As Double
        Get
            If PlanView IsNot Nothing Then
                Return myViewCropHeight(PlanView, False, False, False) / PlanView.Scale
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property elevCropWidth As Double
        Get
            If ElevView IsNot Nothing Then
                Return myViewCropWidth(ElevView, False, False, False)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property elevCropHeight As Double
        Get
            If ElevView IsNot Nothing Then
                Return myViewCropHeight(ElevView, False, False, False)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property elevCropWidthOnSheet As Double
        Get
            If ElevView IsNot Nothing Then
                ' Same conversion as the plan, using the elevation view's own scale.
                Return myViewCropWidth(ElevView, False, False, False) / ElevView.Scale
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property elevCropHeightOnSheet As Double
        Get
            If ElevView IsNot Nothing Then
                Return myViewCropHeight(ElevView, False, False, False) / ElevView.Scale
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public Property NewPlanView As ViewPlan
    Public Property ElevView As ViewSection
    Public ReadOnly Property Wall As Wall
        Get
            Dim d As Document = Nothing
            ' Passes an empty document variable with the reference; the element comes back from
            ' myGetElement, and nothing here keeps it between calls.
            Return myGetElement(Ref, d)
        End Get
    End Property
    Public ReadOnly Property LinkInstance As RevitLinkInstance
        Get
            ' Nothing when the reference is in the host model, which LinkTrans turns into the
            ' identity transform.
            Return myGetLinkInstance(Ref)
        End Get
    End Property
    Public ReadOnly Property LinkTrans As Transform
        Get
            If LinkInstance Is Nothing Then
                Return Transform.Identity
            Else
                ' The total transform places the link's geometry into host coordinates; every
                ' "Trans" property and LocalRL rely on it.
                Return LinkInstance.GetTotalTransform
            End If
        End Get
    End Property
    Public ReadOnly Property Mark
        Get
            ' Reads the built-in Mark parameter as text.
            Return Wall.Parameter(BuiltInParameter.ALL_MODEL_MARK).AsString
        End Get
    End Property
    Public ReadOnly Property TransCurve As Curve
        Get
            ' The wall's location curve moved into host coordinates, so it can be compared with
            ' host views.
            Return myWallCurve(Wall).CreateTransformed(LinkTrans)
        End Get
    End Property
    Public ReadOnly Property MarkPadded
        Get
            Wall.Parameter(BuiltInParameter.ALL_MODEL_MARK).AsString
            ' Passes the mark and the width 5 to myPadAllNums; the value is untyped, like Mark.
            Return myPadAllNums(Mark, 5)
        End Get
    End Property
    Public ReadOnly Property TransCurveAsLine As Line
        Get
            ' Passes isArc to myWallCurveAsLine along with the wall, then moves the result into
            ' host coordinates.
            Return myWallCurveAsLine(Wall, 0, isArc).CreateTransformed(LinkTrans)
        End Get
    End Property
    Public ReadOnly Property Arc As Arc
        Get
            ' Nothing for straight walls, because a Line will not cast to Arc.
            Return TryCast(TransCurve, Arc)
        End Get
    End Property
    Public ReadOnly Property isArc As Boolean
        Get
            Return Arc IsNot Nothing
        End Get
    End Property
    Public ReadOnly Property BoundingBox As BoundingBoxXYZ
        Get
            ' Model-space extents in the wall's own document, not moved by the link transform, so
            ' RLTop and RLBottom are link coordinates, unlike LocalRL.
            Return Wall.BoundingBox(Nothing)
        End Get
    End Property
    Public ReadOnly Property RLTop As Double
        Get
            Return BoundingBox.Max.Z
        End Get
    End Property
    Public ReadOnly Property RLBottom As Double
        Get
            Return BoundingBox.Min.Z
        End Get
    End Property
    ''' <summary>
    ''' Stores only the reference; every other value is worked out from it when first read.
    ''' </summary>
    Public Sub New(WallRef As Reference)
        Ref = WallRef
    End Sub
End Class
