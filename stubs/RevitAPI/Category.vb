' Plain stand-in for the host API's categories (Category, Categories, CategoryNameMap, Settings), written
' from the plug-in's calls. Each document has one Category object for every BuiltInCategory value (id =
' the enum value, name from the enum name: OST_GenericModel -> "Generic Model", OST_VolumeOfInterest the host's
' "Scope Boxes", unless the model file names it), the host's own Reference subcategories of rooms and areas, and the
' subcategories that the model file or NewSubcategory adds (positive ids); Document.Delete deletes a subcategory by its id.
' Category data that others add goes into Bag, which the model file saves on "Category" lines.
Namespace Autodesk.Revit.DB

    Partial Public Class Category
        Public ReadOnly Property Id As ElementId
        Friend NameValue As String
        Public ReadOnly Property Parent As Category
        Public ReadOnly Property SubCategories As New CategoryNameMap()
        Friend ReadOnly Doc As Document
        Friend Bag As New Dictionary(Of String, Object)(StringComparer.Ordinal)

        Friend Sub New(doc As Document, id As ElementId, name As String, parent As Category)
            Me.Doc = doc
            Me.Id = id
            NameValue = name
            Me.Parent = parent
            If parent IsNot Nothing Then parent.SubCategories.Insert(name, Me)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return NameValue
            End Get
        End Property

        Friend ReadOnly Property IsBuiltIn As Boolean
            Get
                Return Id.IntegerValue < -1
            End Get
        End Property

        Public ReadOnly Property BuiltInCategory As BuiltInCategory
            Get
                Return If(IsBuiltIn, CType(Id.IntegerValue, BuiltInCategory), BuiltInCategory.INVALID)
            End Get
        End Property

        Friend Shared Function DefaultName(bic As BuiltInCategory) As String
            If bic = BuiltInCategory.OST_VolumeOfInterest Then Return "Scope Boxes"
            Dim s = bic.ToString()
            If s.StartsWith("OST_") Then s = s.Substring(4)
            Return Text.RegularExpressions.Regex.Replace(s, "(?<=[a-z])(?=[A-Z])", " ")
        End Function
    End Class

    ' Categories by name.
    Partial Public Class CategoryNameMap : Inherits ItemMap(Of Category)
    End Class

    ' The document's top-level categories, by name or by BuiltInCategory.
    Partial Public Class Categories : Inherits CategoryNameMap
        Private ReadOnly doc As Document
        Private ReadOnly idMap As New Dictionary(Of Integer, Category)

        Friend Sub New(doc As Document)
            Me.doc = doc
            For Each bic As BuiltInCategory In [Enum].GetValues(GetType(BuiltInCategory))
                If bic = BuiltInCategory.INVALID Then Continue For
                Add(New Category(doc, New ElementId(bic), Category.DefaultName(bic), Nothing))
            Next
            ' The host's own subcategories that the plug-in asks for by name (ids of this stand-in's scheme).
            Add(New Category(doc, New ElementId(-2200001), "Reference", Item(BuiltInCategory.OST_Rooms)))
            Add(New Category(doc, New ElementId(-2200002), "Reference", Item(BuiltInCategory.OST_Areas)))
        End Sub

        Friend Sub Add(c As Category)
            idMap(c.Id.IntegerValue) = c
            If c.Parent Is Nothing Then Insert(c.Name, c)
        End Sub

        Friend ReadOnly Property All As IEnumerable(Of Category)
            Get
                Return idMap.Values
            End Get
        End Property

        Friend Function ById(id As ElementId) As Category
            Dim c As Category = Nothing
            If id IsNot Nothing Then idMap.TryGetValue(id.IntegerValue, c)
            Return c
        End Function

        Default Public Overloads ReadOnly Property Item(bic As BuiltInCategory) As Category
            Get
                Return ById(New ElementId(bic))
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(name As String) As Category
            Get
                Return MyBase.Item(name)
            End Get
        End Property

        Public Function NewSubcategory(parent As Category, name As String) As Category
            If parent.SubCategories.Contains(name) Then Throw New ArgumentException("Subcategory exists: " & name)
            Dim c = New Category(doc, New ElementId(doc.NewId()), name, parent)
            Add(c)
            c.GetGraphicsStyle(GraphicsStyleType.Projection)
            Return c
        End Function

        ' Drops the categories that are not in the list and brings back the deleted ones that are (a transaction's rollback).
        Friend Sub Reset(keep As IEnumerable(Of Category))
            Dim k = New HashSet(Of Category)(keep)
            For Each c In idMap.Values.Where(Function(x) Not k.Contains(x)).ToList()
                Remove(c)
            Next
            For Each c In k.Where(Function(x) Not idMap.ContainsKey(x.Id.IntegerValue))
                Add(c)
                c.Parent.SubCategories.Map(c.Name) = c
            Next
        End Sub

        ' Drops a category (a deleted subcategory).
        Friend Sub Remove(c As Category)
            idMap.Remove(c.Id.IntegerValue)
            If c.Parent Is Nothing Then Map.Remove(c.Name) Else c.Parent.SubCategories.Map.Remove(c.Name)
        End Sub

        ' Renames a category in the name map (the model file may name built-in categories).
        Friend Sub Rename(c As Category, name As String)
            Dim m = If(c.Parent Is Nothing, Map, c.Parent.SubCategories.Map)
            m.Remove(c.Name)
            m(name) = c
            c.NameValue = name
        End Sub
    End Class

    Partial Public Class Settings
        Public ReadOnly Property Categories As Categories
        Friend Sub New(doc As Document)
            Categories = New Categories(doc)
        End Sub
    End Class

End Namespace
