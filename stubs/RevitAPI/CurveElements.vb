' Plain stand-in for the host API's line elements (CurveElement, ModelCurve, ModelLine, DetailCurve, DetailLine,
' SymbolicCurve, CurveByPoints, ModelCurveArray) and Document.Create.NewDetailCurve/NewModelCurve, written from the
' plug-in's calls. The curve is the element's location curve; its line style (a GraphicsStyle element, also its
' subcategory; by default the style with the line's category) and sketch plane are kept in the bag ("linestyle",
' "sketchplane"). Detail lines belong to their view.
Namespace Autodesk.Revit.DB

    Partial Public Class CurveElement
        Public Property GeometryCurve As Curve
            Get
                Return ReferencedCurve()
            End Get
            Set(value As Curve)
                LocationValue = New LocationCurve(value)
            End Set
        End Property

        ' Unless set, the graphics style of the line's category.
        Public Property LineStyle As Element
            Get
                Dim id = GetProp(Of ElementId)("linestyle", Nothing)
                If id Is Nothing Then Return Doc.Elements.OfType(Of GraphicsStyle)().FirstOrDefault(Function(g) g.CategoryId = CategoryId)
                Return Doc.GetElement(id)
            End Get
            Set(value As Element)
                SetProp("linestyle", If(value Is Nothing, Nothing, value.Id))
            End Set
        End Property

        Public Property Subcategory As GraphicsStyle
            Get
                Return TryCast(LineStyle, GraphicsStyle)
            End Get
            Set(value As GraphicsStyle)
                LineStyle = value
            End Set
        End Property

        ' The styles a line can take: the document's graphics styles.
        Public Function GetLineStyleIds() As ICollection(Of ElementId)
            Return Doc.Elements.OfType(Of GraphicsStyle)().Select(Function(g) g.Id).ToList()
        End Function
    End Class

    Partial Public Class ModelCurve
        Public ReadOnly Property SketchPlane As SketchPlane
            Get
                Return TryCast(Doc.GetElement(GetProp(Of ElementId)("sketchplane", ElementId.InvalidElementId)), SketchPlane)
            End Get
        End Property

        Public Sub SetSketchPlaneAndCurve(sketchPlane As SketchPlane, curve As Curve)
            SetProp("sketchplane", sketchPlane.Id)
            GeometryCurve = curve
        End Sub
    End Class

    ' Visibility settings belong to family documents, which hold none here.
    Partial Public Class SymbolicCurve
        Public Function GetVisibility() As FamilyElementVisibility
            Return Nothing
        End Function
    End Class

    Partial Public Class ModelCurveArray : Inherits ItemSet(Of ModelCurve)
    End Class

End Namespace

Namespace Autodesk.Revit.Creation
    Partial Public Class DocumentCreation
        ' A detail line for a line, a detail curve for other curves, in the view.
        Public Function NewDetailCurve(view As DB.View, geometryCurve As DB.Curve) As DB.DetailCurve
            Dim c As DB.DetailCurve = If(TypeOf geometryCurve Is DB.Line, New DB.DetailLine(), New DB.DetailCurve())
            c.CategoryId = New DB.ElementId(DB.BuiltInCategory.OST_Lines)
            c.OwnerViewIdValue = view.Id
            c.LocationValue = New DB.LocationCurve(geometryCurve)
            Return Doc.AddElement(c)
        End Function

        ' A model line for a line, a model curve for other curves, on the sketch plane.
        Public Function NewModelCurve(geometryCurve As DB.Curve, sketchPlane As DB.SketchPlane) As DB.ModelCurve
            Dim c As DB.ModelCurve = If(TypeOf geometryCurve Is DB.Line, New DB.ModelLine(), New DB.ModelCurve())
            c.CategoryId = New DB.ElementId(DB.BuiltInCategory.OST_Lines)
            c.LocationValue = New DB.LocationCurve(geometryCurve)
            Doc.AddElement(c)
            If sketchPlane IsNot Nothing Then c.SetProp("sketchplane", sketchPlane.Id)
            Return c
        End Function
    End Class
End Namespace
