' Plain stand-in for the host's legend components (category Legend Components), written from the plug-in's calls. The
' host's API has no class of its own for them (they are plain elements); here they are the stand-in's LegendComponent,
' a model-file line of that class:
'   LegendComponent  cat=OST_LegendComponents  ownerview=<legend view>  loc=P x y 0  x.component:e=<family type>
'                    x.view:s=<"Floor Plan" or "Elevation: Front">  x.length:d=<host length>
' LEGEND_COMPONENT is the family type shown, LEGEND_COMPONENT_LENGTH the host length. A component shows its type's
' geometry, the type's saved box (x.bbmin/x.bbmax on the type's line, in the family's coordinates): in plan its X and
' Y, in elevation its X and Z, as an outline at the component's point; in plan a host length above 0 stretches the
' outline along X to that length about its middle. Its name is "<family>: <type> (<view>)".
Namespace Autodesk.Revit.DB

    Friend Class LegendComponent : Inherits Element

        Private ReadOnly Property Symbol As FamilySymbol
            Get
                Return TryCast(Doc?.GetElement(GetProp(Of ElementId)("component", ElementId.InvalidElementId)), FamilySymbol)
            End Get
        End Property

        Private ReadOnly Property ViewName As String
            Get
                Return GetProp(Of String)("view", "Floor Plan")
            End Get
        End Property

        Public Overrides Property Name As String
            Get
                Dim s = Symbol
                Return If(s Is Nothing, ElementName, s.FamilyName & ": " & s.Name) & " (" & ViewName & ")"
            End Get
            Set(value As String)
                ElementName = value
            End Set
        End Property

        Friend Overrides Function BoundParameter(bip As BuiltInParameter) As Parameter
            Select Case bip
                Case BuiltInParameter.LEGEND_COMPONENT
                    Return MakeBound(bip, StorageType.ElementId, Function() GetProp(Of ElementId)("component", ElementId.InvalidElementId),
                                     Function(v)
                                         If Not TypeOf Doc.GetElement(DirectCast(v, ElementId)) Is FamilySymbol Then Return False
                                         SetProp("component", v)
                                         Return True
                                     End Function)
                Case BuiltInParameter.LEGEND_COMPONENT_LENGTH
                    Return MakeBound(bip, StorageType.Double, Function() GetProp(Of Double)("length", 0.0),
                                     Function(v)
                                         SetProp("length", v)
                                         Return True
                                     End Function)
            End Select
            Return MyBase.BoundParameter(bip)
        End Function

        ' The outline of the type as the view shows it, placed at the component's point.
        Friend Overrides Function GeometryObjects(refs As Boolean) As List(Of GeometryObject)
            Dim out As New List(Of GeometryObject)
            Dim s = Symbol, lp = TryCast(LocationValue, LocationPoint)
            Dim mn = TryCast(s?.GetProp("bbmin"), XYZ), mx = TryCast(s?.GetProp("bbmax"), XYZ)
            If mn Is Nothing OrElse mx Is Nothing OrElse lp Is Nothing Then Return out
            Dim elevation = ViewName.StartsWith("Elevation")
            Dim x0 = mn.X, x1 = mx.X, y0 = If(elevation, mn.Z, mn.Y), y1 = If(elevation, mx.Z, mx.Y)
            Dim length = GetProp(Of Double)("length", 0.0)
            If Not elevation AndAlso length > 0 Then
                Dim mid = (x0 + x1) / 2
                x0 = mid - length / 2 : x1 = mid + length / 2
            End If
            Dim corners = {New XYZ(x0, y0, 0), New XYZ(x1, y0, 0), New XYZ(x1, y1, 0), New XYZ(x0, y1, 0)}
            Dim outline As New GeometryElement()
            For i = 0 To 3
                outline.Objects.Add(Line.CreateBound(corners(i), corners((i + 1) Mod 4)))
            Next
            out.Add(New GeometryInstance(outline, Transform.CreateTranslation(lp.Point).Multiply(Transform.CreateRotation(XYZ.BasisZ, lp.Rotation))))
            Return out
        End Function
    End Class

End Namespace
