' Plain stand-in for the host API's FilteredElementCollector and the core element filters, written from
' the plug-in's calls. A collector filters the document's elements for real, each time it is enumerated.
' A collector over a view holds the elements that the view displays (View.Displays); over ids, those elements.
' A new filter class inherits ElementFilter and overrides Passes.
Namespace Autodesk.Revit.DB

    Partial Public Class FilteredElementCollector
        Implements IEnumerable(Of Element)
        Private ReadOnly doc As Document
        Private source As Func(Of IEnumerable(Of Element))
        Private ReadOnly tests As New List(Of Func(Of Element, Boolean))

        Public Sub New(document As Document)
            doc = document
            source = Function() doc.Elements
        End Sub

        Public Sub New(document As Document, viewId As ElementId)
            doc = document
            source = Function()
                         Dim v = TryCast(doc.GetElement(viewId), View)
                         ' The view check runs only when the collector is enumerated, so a bad id
                         ' gets through this constructor; the host's constructor throws
                         ' ArgumentException at once when the id is not a view of the document.
                         If v Is Nothing Then Throw New ArgumentException("The id is not a view of this document.")
                         Return doc.Elements.Where(AddressOf v.Displays)
                     End Function
        End Sub

        Public Sub New(document As Document, elementIds As ICollection(Of ElementId))
            doc = document
            ' An empty id collection is accepted here and simply yields no elements, whereas the
            ' host's constructor throws ArgumentException when the collection is empty.
            Dim ids = New HashSet(Of ElementId)(elementIds)
            source = Function() doc.Elements.Where(Function(e) ids.Contains(e.Id))
        End Sub

        Private Function Where(test As Func(Of Element, Boolean)) As FilteredElementCollector
            tests.Add(test)
            Return Me
        End Function

        Public Function WherePasses(filter As ElementFilter) As FilteredElementCollector
            Return Where(AddressOf filter.PassesFilter)
        End Function

        Public Function OfClass(type As Type) As FilteredElementCollector
            Return WherePasses(New ElementClassFilter(type))
        End Function

        Public Function OfCategory(category As BuiltInCategory) As FilteredElementCollector
            Return WherePasses(New ElementCategoryFilter(category))
        End Function

        Public Function OfCategoryId(categoryId As ElementId) As FilteredElementCollector
            Return WherePasses(New ElementCategoryFilter(categoryId))
        End Function

        Public Function WhereElementIsElementType() As FilteredElementCollector
            Return Where(Function(e) TypeOf e Is ElementType)
        End Function

        Public Function WhereElementIsNotElementType() As FilteredElementCollector
            Return Where(Function(e) Not TypeOf e Is ElementType)
        End Function

        Public Function WhereElementIsViewIndependent() As FilteredElementCollector
            Return Where(Function(e) e.OwnerViewIdValue = ElementId.InvalidElementId)
        End Function

        Public Function Excluding(ids As ICollection(Of ElementId)) As FilteredElementCollector
            Dim skip = New HashSet(Of ElementId)(ids)
            Return Where(Function(e) Not skip.Contains(e.Id))
        End Function

        ' Union with another collector: this one becomes the combined set, fixed at this moment.
        Public Function UnionWith(other As FilteredElementCollector) As FilteredElementCollector
            Dim result = ToElements().Union(other.ToElements()).ToList()
            tests.Clear()
            source = Function() result.Where(Function(e) doc.Contains(e))
            Return Me
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Element) Implements IEnumerable(Of Element).GetEnumerator
            Return Results().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Private Function Results() As IEnumerable(Of Element)
            Return source().ToList().Where(Function(e) tests.All(Function(t) t(e)))
        End Function

        Public Function ToElements() As IList(Of Element)
            Return Results().ToList()
        End Function

        Public Function ToElementIds() As ICollection(Of ElementId)
            Return Results().Select(Function(e) e.Id).ToList()
        End Function

        Public Function FirstElement() As Element
            Return Results().FirstOrDefault()
        End Function

        Public Function FirstElementId() As ElementId
            Dim e = FirstElement()
            Return If(e Is Nothing, ElementId.InvalidElementId, e.Id)
        End Function

        Public Function GetElementIterator() As FilteredElementIterator
            Return New FilteredElementIterator(Results())
        End Function
    End Class

    Public Class FilteredElementIterator : Inherits ItemSetIterator(Of Element)
        Friend Sub New(items As IEnumerable(Of Element))
            MyBase.New(items)
        End Sub
    End Class

    Partial Public MustInherit Class ElementFilter
        Friend ReadOnly Inverted As Boolean

        Friend Sub New(inverted As Boolean)
            Me.Inverted = inverted
        End Sub

        Friend MustOverride Function Passes(e As Element) As Boolean

        Friend Function PassesFilter(element As Element) As Boolean
            Return Passes(element) Xor Inverted
        End Function
    End Class

    ' The element is an instance of the class (or of a class derived from it).
    Partial Public Class ElementClassFilter : Inherits ElementFilter
        Private ReadOnly type As Type
        Public Sub New(type As Type)
            Me.New(type, False)
        End Sub
        Public Sub New(type As Type, inverted As Boolean)
            MyBase.New(inverted)
            Me.type = type
        End Sub
        Friend Overrides Function Passes(e As Element) As Boolean
            ' Any type is accepted and matched with IsInstanceOfType, derived classes included.
            ' The host's ElementClassFilter throws ArgumentException for some Element subclasses
            ' it cannot filter natively, such as Room, which must be collected through
            ' SpatialElement and a category instead.
            Return type.IsInstanceOfType(e)
        End Function
    End Class

    Partial Public Class ElementCategoryFilter : Inherits ElementFilter
        Private ReadOnly categoryId As ElementId
        Public Sub New(category As BuiltInCategory)
            Me.New(New ElementId(category), False)
        End Sub
        Public Sub New(category As BuiltInCategory, inverted As Boolean)
            Me.New(New ElementId(category), inverted)
        End Sub
        Public Sub New(categoryId As ElementId)
            Me.New(categoryId, False)
        End Sub
        Public Sub New(categoryId As ElementId, inverted As Boolean)
            MyBase.New(inverted)
            Me.categoryId = categoryId
        End Sub
        Friend Overrides Function Passes(e As Element) As Boolean
            Return e.CategoryId = categoryId
        End Function
    End Class

    Partial Public Class ElementMulticategoryFilter : Inherits ElementFilter
        Private ReadOnly ids As HashSet(Of Integer)
        Public Sub New(categories As ICollection(Of BuiltInCategory))
            Me.New(categories, False)
        End Sub
        Public Sub New(categories As ICollection(Of BuiltInCategory), inverted As Boolean)
            MyBase.New(inverted)
            ids = New HashSet(Of Integer)(categories.Select(Function(c) CInt(c)))
        End Sub
        Public Sub New(categoryIds As ICollection(Of ElementId))
            Me.New(categoryIds, False)
        End Sub
        Public Sub New(categoryIds As ICollection(Of ElementId), inverted As Boolean)
            MyBase.New(inverted)
            ids = New HashSet(Of Integer)(categoryIds.Select(Function(c) c.IntegerValue))
        End Sub
        Friend Overrides Function Passes(e As Element) As Boolean
            Return ids.Contains(e.CategoryId.IntegerValue)
        End Function
    End Class

    Partial Public Class ElementIsElementTypeFilter : Inherits ElementFilter
        Public Sub New()
            MyBase.New(False)
        End Sub
        Public Sub New(inverted As Boolean)
            MyBase.New(inverted)
        End Sub
        Friend Overrides Function Passes(e As Element) As Boolean
            Return TypeOf e Is ElementType
        End Function
    End Class

    Partial Public Class ElementOwnerViewFilter : Inherits ElementFilter
        Private ReadOnly viewId As ElementId
        Public Sub New(viewId As ElementId)
            Me.New(viewId, False)
        End Sub
        Public Sub New(viewId As ElementId, inverted As Boolean)
            MyBase.New(inverted)
            Me.viewId = viewId
        End Sub
        Friend Overrides Function Passes(e As Element) As Boolean
            Return e.OwnerViewIdValue = viewId
        End Function
    End Class

    Partial Public MustInherit Class ElementLogicalFilter : Inherits ElementFilter
        Friend ReadOnly Filters As List(Of ElementFilter)
        Friend Sub New(filters As IEnumerable(Of ElementFilter))
            MyBase.New(False)
            Me.Filters = filters.ToList()
        End Sub
        Public Function GetFilters() As IList(Of ElementFilter)
            Return New List(Of ElementFilter)(Filters)
        End Function
    End Class

    Partial Public Class LogicalOrFilter : Inherits ElementLogicalFilter
        Public Sub New(filters As IList(Of ElementFilter))
            MyBase.New(filters)
        End Sub
        Public Sub New(filter1 As ElementFilter, filter2 As ElementFilter)
            MyBase.New({filter1, filter2})
        End Sub
        Friend Overrides Function Passes(e As Element) As Boolean
            Return Filters.Any(Function(f) f.PassesFilter(e))
        End Function
    End Class

    Partial Public Class LogicalAndFilter : Inherits ElementLogicalFilter
        Public Sub New(filters As IList(Of ElementFilter))
            MyBase.New(filters)
        End Sub
        Public Sub New(filter1 As ElementFilter, filter2 As ElementFilter)
            MyBase.New({filter1, filter2})
        End Sub
        Friend Overrides Function Passes(e As Element) As Boolean
            Return Filters.All(Function(f) f.PassesFilter(e))
        End Function
    End Class

End Namespace
