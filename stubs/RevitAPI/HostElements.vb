' Plain stand-in for the host API's host elements (Wall, Floor, RoofBase, FootPrintRoof) and curtain grids
' (CurtainGrid, CurtainGridLine, CurtainCell), written from the plug-in's calls.
' A wall's location curve is its location line; its width is its type's (WallType.Width, else its own
' WALL_ATTR_WIDTH_PARAM), its length (CURVE_ELEM_LENGTH, "Length") its location curve's; the
' bag holds "height" and "offset" (above its curve, see Geometry.Elements.vb), "flipped", "curtain" (a curtain wall
' without grid elements yet), "sketch" (profile sketch id) and "demolished" (phase id). A curtain wall's grid lines, panels and mullions are the elements that it hosts; a grid
' line running level (its ends at one height) is a U line. Floors and roofs keep their outline in the bag
' ("boundary", loops as in Rooms.vb).
Namespace Autodesk.Revit.DB

    Partial Public Class Wall
        ' A wall of the document's first wall type.
        Public Shared Function Create(document As Document, curve As Curve, levelId As ElementId, structural As Boolean) As Wall
            Dim t = document.Elements.OfType(Of WallType)().FirstOrDefault()
            Return Place(document, curve, If(t Is Nothing, ElementId.InvalidElementId, t.Id), levelId, structural)
        End Function

        Public Shared Function Create(document As Document, curve As Curve, wallTypeId As ElementId, levelId As ElementId, height As Double,
                                      offset As Double, flip As Boolean, structural As Boolean) As Wall
            Dim w = Place(document, curve, wallTypeId, levelId, structural)
            w.SetProp("height", height)
            w.SetProp("offset", offset)
            If flip Then w.SetProp("flipped", True)
            Return w
        End Function

        Private Shared Function Place(document As Document, curve As Curve, typeId As ElementId, levelId As ElementId, structural As Boolean) As Wall
            Dim w = document.AddElement(New Wall() With {.CategoryId = New ElementId(BuiltInCategory.OST_Walls), .TypeId = typeId, .LevelIdValue = levelId,
                                        .LocationValue = New LocationCurve(curve)})
            If structural Then w.SetProp("structural", True)
            Return w
        End Function

        Public ReadOnly Property WallType As WallType
            Get
                Return TryCast(Doc.GetElement(TypeId), WallType)
            End Get
        End Property

        Public ReadOnly Property Width As Double
            Get
                Dim t = WallType
                Return If(t IsNot Nothing AndAlso t.Width > 0, t.Width, ParamOr(BuiltInParameter.WALL_ATTR_WIDTH_PARAM, 0.0))
            End Get
        End Property

        Friend Overrides Function BoundParameter(bip As BuiltInParameter) As Parameter
            If bip = BuiltInParameter.WALL_ATTR_WIDTH_PARAM Then Return MakeBound(bip, StorageType.Double, Function() Width, Nothing)
            If bip = BuiltInParameter.CURVE_ELEM_LENGTH Then Return MakeBound(bip, StorageType.Double, Function() DirectCast(LocationValue, LocationCurve).Curve.Length, Nothing)
            Return MyBase.BoundParameter(bip)
        End Function

        Public ReadOnly Property Flipped As Boolean
            Get
                Return GetProp(Of Boolean)("flipped", False)
            End Get
        End Property

        ' The exterior side: to the right of the location line (seen from above, along its direction), the other side
        ' when flipped.
        Public ReadOnly Property Orientation As XYZ
            Get
                Dim c = DirectCast(LocationValue, LocationCurve).Curve
                Dim d = (c.GetEndPoint(1) - c.GetEndPoint(0)).Normalize()
                Dim o = New XYZ(d.Y, -d.X, 0).Normalize()
                Return If(Flipped, o.Negate(), o)
            End Get
        End Property

        Public ReadOnly Property SketchId As ElementId
            Get
                Return GetProp(Of ElementId)("sketch", ElementId.InvalidElementId)
            End Get
        End Property

        Public ReadOnly Property DemolishedPhaseId As ElementId
            Get
                Return GetProp(Of ElementId)("demolished", ElementId.InvalidElementId)
            End Get
        End Property

        Friend ReadOnly Property Hosted As IEnumerable(Of Element)
            Get
                Return Doc.Elements.Where(Function(e) e.HostId = Id)
            End Get
        End Property

        ' Nothing for a wall that is not a curtain wall.
        Public ReadOnly Property CurtainGrid As CurtainGrid
            Get
                If GetProp(Of Boolean)("curtain", False) OrElse Hosted.Any(Function(e) TypeOf e Is CurtainGridLine OrElse TypeOf e Is Panel OrElse TypeOf e Is Mullion) Then
                    Return New CurtainGrid(Me)
                End If
                Return Nothing
            End Get
        End Property

        ' The family instances (doors, windows ...) that the wall hosts, and the walls embedded in it when asked.
        Public Function FindInserts(addRectOpenings As Boolean, includeShadows As Boolean, includeEmbeddedWalls As Boolean, includeSharedEmbeddedInserts As Boolean) As IList(Of ElementId)
            Return Hosted.Where(Function(e) (TypeOf e Is FamilyInstance AndAlso Not TypeOf e Is Panel AndAlso Not TypeOf e Is Mullion) OrElse
                                    (includeEmbeddedWalls AndAlso TypeOf e Is Wall)).Select(Function(e) e.Id).ToList()
        End Function
    End Class

    Partial Public Class CurtainGrid
        Private ReadOnly wall As Wall

        Friend Sub New(wall As Wall)
            Me.wall = wall
        End Sub

        Private Function Ids(Of T As Element)(Optional test As Func(Of T, Boolean) = Nothing) As IList(Of ElementId)
            Return wall.Hosted.OfType(Of T)().Where(Function(e) test Is Nothing OrElse test(e)).Select(Function(e) e.Id).ToList()
        End Function

        Public Function GetPanelIds() As ICollection(Of ElementId)
            Return Ids(Of Panel)()
        End Function

        Public Function GetMullionIds() As ICollection(Of ElementId)
            Return Ids(Of Mullion)()
        End Function

        Public Function GetUGridLineIds() As ICollection(Of ElementId)
            Return Ids(Of CurtainGridLine)(Function(g) g.IsU)
        End Function

        Public Function GetVGridLineIds() As ICollection(Of ElementId)
            Return Ids(Of CurtainGridLine)(Function(g) Not g.IsU)
        End Function

        Public ReadOnly Property NumULines As Integer
            Get
                Return GetUGridLineIds().Count
            End Get
        End Property

        Public ReadOnly Property NumVLines As Integer
            Get
                Return GetVGridLineIds().Count
            End Get
        End Property

        ' One cell between each pair of neighbouring lines both ways.
        Public Function GetCurtainCells() As ICollection(Of CurtainCell)
            Return Enumerable.Range(0, (NumULines + 1) * (NumVLines + 1)).Select(Function(i) New CurtainCell()).ToList()
        End Function
    End Class

    Public Class CurtainCell
        Friend Sub New()
        End Sub
    End Class

    Partial Public Class CurtainGridLine
        Public ReadOnly Property FullCurve As Curve
            Get
                Return DirectCast(LocationValue, LocationCurve).Curve
            End Get
        End Property

        Friend ReadOnly Property IsU As Boolean
            Get
                Dim c = FullCurve
                Return Math.Abs(c.GetEndPoint(0).Z - c.GetEndPoint(1).Z) < XYZ.Tolerance
            End Get
        End Property
    End Class

    Partial Public Class Floor
        Public Shared Function Create(document As Document, profile As IList(Of CurveLoop), floorTypeId As ElementId, levelId As ElementId) As Floor
            Dim f = document.AddElement(New Floor() With {.CategoryId = New ElementId(BuiltInCategory.OST_Floors), .TypeId = floorTypeId, .LevelIdValue = levelId})
            f.SetProp("boundary", Loops.Format(profile))
            Return f
        End Function

        Public ReadOnly Property FloorType As FloorType
            Get
                Return TryCast(Doc.GetElement(TypeId), FloorType)
            End Get
        End Property

        Public ReadOnly Property SlabShapeEditor As SlabShapeEditor
            Get
                Return New SlabShapeEditor(Me)
            End Get
        End Property

        ' Its top: its level's elevation raised by FLOOR_HEIGHTABOVELEVEL_PARAM (without a level, its outline's height).
        Friend Function Top(outlineZ As Double) As Double
            Dim l = TryCast(Doc.GetElement(LevelIdValue), Level)
            Return If(l Is Nothing, outlineZ, l.Elevation + ParamOr(BuiltInParameter.FLOOR_HEIGHTABOVELEVEL_PARAM, 0.0))
        End Function

        ' Every floor has a height above its level (stored as 0 when first asked for) and a thickness.
        Friend Overrides Function BoundParameter(bip As BuiltInParameter) As Parameter
            Select Case bip
                Case BuiltInParameter.FLOOR_HEIGHTABOVELEVEL_PARAM : Return SetParameter(bip, StorageType.Double, 0.0)
                Case BuiltInParameter.FLOOR_ATTR_THICKNESS_PARAM : Return MakeBound(bip, StorageType.Double, Function() Thickness, Nothing)
            End Select
            Return MyBase.BoundParameter(bip)
        End Function
    End Class

    Partial Public Class HostObject
        ' A slab's (floor's, ceiling's, roof's) thickness: its FLOOR_ATTR_THICKNESS_PARAM, else its type's, else its type's
        ' FLOOR_ATTR_DEFAULT_THICKNESS_PARAM.
        Friend ReadOnly Property Thickness As Double
            Get
                Dim t = Doc.GetElement(TypeId)
                Return ParamOr(BuiltInParameter.FLOOR_ATTR_THICKNESS_PARAM, If(t Is Nothing, 0.0, t.ParamOr(BuiltInParameter.FLOOR_ATTR_THICKNESS_PARAM,
                               t.ParamOr(BuiltInParameter.FLOOR_ATTR_DEFAULT_THICKNESS_PARAM, 0.0))))
            End Get
        End Property
    End Class

    Partial Public Class RoofBase
        Public ReadOnly Property RoofType As RoofType
            Get
                Return TryCast(Doc.GetElement(TypeId), RoofType)
            End Get
        End Property
    End Class

End Namespace

Namespace Autodesk.Revit.Creation
    Partial Public Class DocumentCreation
        ' A roof over the footprint on the level; the mapping receives the roof's sketch lines (model lines it hosts).
        Public Function NewFootPrintRoof(footPrint As DB.CurveArray, level As DB.Level, roofType As DB.RoofType,
                                         ByRef footPrintToModelCurvesMapping As DB.ModelCurveArray) As DB.FootPrintRoof
            Dim roof = Doc.AddElement(New DB.FootPrintRoof() With {.CategoryId = New DB.ElementId(DB.BuiltInCategory.OST_Roofs), .TypeId = roofType.Id, .LevelIdValue = level.Id})
            roof.SetProp("boundary", DB.Loops.Format({footPrint}))
            footPrintToModelCurvesMapping = New DB.ModelCurveArray()
            For Each c In footPrint
                Dim line = NewModelCurve(c, Nothing)
                line.HostId = roof.Id
                footPrintToModelCurvesMapping.Insert(line)
            Next
            Return roof
        End Function
    End Class
End Namespace
