' Plain stand-in for the host API's View, Level and Reference, only their core (others add members in their own
' Partial files), written from the plug-in's calls.
Namespace Autodesk.Revit.DB

    Partial Public Class View : Inherits Element
        Friend Sub New()
        End Sub

        ' The elements that belong in this view and are not hidden in it (bag "hidden": list of ids; in reveal-hidden mode
        ' those too): those it owns (its crop region while shown); in a schedule the elements of its rows; and (but in a
        ' legend, a drafting view or a sheet) the model elements (not types, not views, with a category, not the project
        ' information) that it can show: a plan those of its own level and those with none; levels show in elevations,
        ' sections, detail views and 3D views only. What it displays (View.Displays, what a collector over it holds)
        ' leaves out more.
        Friend Function Shows(e As Element) As Boolean
            Dim seen = Not e.IsHidden(Me) OrElse IsInTemporaryViewMode(TemporaryViewMode.RevealHiddenElements)
            If e.OwnerViewIdValue <> ElementId.InvalidElementId Then Return e.OwnerViewIdValue = Id AndAlso seen AndAlso (CropBoxVisible OrElse e.CroppedView Is Nothing)
            If TypeOf Me Is ViewSchedule Then Return e.CategoryId = CType(Me, ViewSchedule).Definition.CategoryId AndAlso CType(Me, ViewSchedule).Definition.Rows().Contains(e)
            If ViewType = ViewType.Legend OrElse ViewType = ViewType.DraftingView OrElse ViewType = ViewType.DrawingSheet Then Return False
            If TypeOf e Is ElementType OrElse TypeOf e Is View OrElse e.CategoryId = ElementId.InvalidElementId Then Return False
            If e.CategoryId = New ElementId(BuiltInCategory.OST_ProjectInformation) Then Return False
            If TypeOf e Is Level AndAlso ViewType <> ViewType.Elevation AndAlso ViewType <> ViewType.Section AndAlso ViewType <> ViewType.Detail AndAlso ViewType <> ViewType.ThreeD Then Return False
            If TypeOf Me Is ViewPlan AndAlso e.LevelIdValue <> ElementId.InvalidElementId AndAlso e.LevelIdValue <> LevelIdValue Then Return False
            Return seen
        End Function
    End Class

    ' A level's elevation is kept in its bag ("elevation"); its project elevation ("projectelevation")
    ' is the same unless the model file gives it.
    Partial Public Class Level : Inherits DatumPlane
        Friend Sub New()
        End Sub

        Public Property Elevation As Double
            Get
                Return GetProp(Of Double)("elevation", 0.0)
            End Get
            Set(value As Double)
                SetProp("elevation", value)
            End Set
        End Property

        Public ReadOnly Property ProjectElevation As Double
            Get
                Return GetProp(Of Double)("projectelevation", Elevation)
            End Get
        End Property
    End Class

    ' A reference to (a part of) an element; others add the geometry side.
    Partial Public Class Reference
        Public ReadOnly Property ElementId As ElementId

        Public Sub New(element As Element)
            Me.New(element.Id)
        End Sub

        Friend Sub New(elementId As ElementId)
            Me.ElementId = elementId
        End Sub
    End Class

End Namespace
