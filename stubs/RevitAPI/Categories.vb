' Plain stand-in for the host API's category settings (Category members, CategorySet iterators, GraphicsStyle),
' written from the plug-in's calls. A category keeps its material, line color, line weights and line patterns in its
' bag (saved on the model file's Category lines): "material" (id), "color" (a Color), "weight.Projection"/"weight.Cut",
' "pattern.Projection"/"pattern.Cut" (ids); "type" (CategoryType), "cuttable" (Boolean) override what the category's
' name implies. Whether a category is shown in a view is the view's (View.SetCategoryHidden).
' A category's graphics styles are GraphicsStyle elements (bag "cat" and "styletype"), made with its subcategories or
' when first asked for.
Namespace Autodesk.Revit.DB

    Partial Public Class Category
        Private Shared ReadOnly AnnotationNames As String() = {"Callouts", "CropBoundary", "Dimensions", "Elev", "ElevationMarks",
            "GenericAnnotation", "Grids", "Keynote", "Levels", "ReferenceViewer", "ReferenceViewerSheet", "Sections", "TextNotes",
            "TitleBlocks", "Viewers"}
        Private Shared ReadOnly CuttableNames As String() = {"Casework", "Ceilings", "Columns", "CurtainWallMullions",
            "CurtainWallPanels", "Doors", "Floors", "GenericModel", "Mass", "Parts", "Ramps", "Roofs", "Site", "Stairs",
            "StructuralColumns", "StructuralFoundation", "StructuralFraming", "Topography", "Walls", "Windows"}

        ' The built-in category this one is, or is a subcategory of, by its name without "OST_".
        Private ReadOnly Property BaseName As String
            Get
                Dim c = If(Parent, Me)
                Return If(c.IsBuiltIn, c.BuiltInCategory.ToString().Substring(4), "")
            End Get
        End Property

        Public ReadOnly Property CategoryType As CategoryType
            Get
                If TypeOf Bag.GetValueOrNothing("type") Is Integer Then Return CType(Bag("type"), CategoryType)
                If Parent IsNot Nothing Then Return Parent.CategoryType
                If Not IsBuiltIn Then Return CategoryType.Model
                Return If(BaseName.EndsWith("Tags") OrElse AnnotationNames.Contains(BaseName), CategoryType.Annotation, CategoryType.Model)
            End Get
        End Property

        Public ReadOnly Property IsCuttable As Boolean
            Get
                If TypeOf Bag.GetValueOrNothing("cuttable") Is Boolean Then Return CBool(Bag("cuttable"))
                Return CuttableNames.Contains(BaseName)
            End Get
        End Property

        Public ReadOnly Property HasMaterialQuantities As Boolean
            Get
                Return IsCuttable
            End Get
        End Property

        Public ReadOnly Property IsTagCategory As Boolean
            Get
                Return BaseName.EndsWith("Tags") AndAlso Parent Is Nothing
            End Get
        End Property

        Public ReadOnly Property AllowsBoundParameters As Boolean
            Get
                Return Parent Is Nothing
            End Get
        End Property

        Public ReadOnly Property CanAddSubcategory As Boolean
            Get
                Return Parent Is Nothing
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The view argument is ignored here, so every category whose type is not Invalid answers
        ''' True; in the host, the answer depends on the view that is passed.
        ''' </summary>
        Public Function AllowsVisibilityControl(view As View) As Boolean
            Return CategoryType <> CategoryType.Invalid
        End Function

        Public Property Visible(view As View) As Boolean
            Get
                Return Not view.CategoryHidden(Id)
            End Get
            Set(value As Boolean)
                view.SetCategoryHidden(Id, Not value)
            End Set
        End Property

        Public Property Material As Material
            Get
                Return TryCast(Doc.GetElement(TryCast(Bag.GetValueOrNothing("material"), ElementId)), Material)
            End Get
            Set(value As Material)
                SetBag("material", If(value Is Nothing, Nothing, value.Id))
            End Set
        End Property

        Public Property LineColor As Color
            Get
                Return Bag.ColorIn("color")
            End Get
            Set(value As Color)
                SetBag("color", value)
            End Set
        End Property

        Public Function GetLineWeight(styleType As GraphicsStyleType) As Integer?
            Dim v = Bag.GetValueOrNothing("weight." & styleType.ToString())
            If TypeOf v Is Integer Then Return CInt(v)
            If styleType = GraphicsStyleType.Cut AndAlso Not IsCuttable Then Return Nothing
            Return 1
        End Function

        Public Sub SetLineWeight(lineWeight As Integer, styleType As GraphicsStyleType)
            If lineWeight < 1 OrElse lineWeight > 16 Then Throw New ArgumentOutOfRangeException(NameOf(lineWeight))
            SetBag("weight." & styleType.ToString(), lineWeight)
        End Sub

        ' The solid pattern unless another is set.
        Public Function GetLinePatternId(styleType As GraphicsStyleType) As ElementId
            Return If(TryCast(Bag.GetValueOrNothing("pattern." & styleType.ToString()), ElementId), LinePatternElement.GetSolidPatternId())
        End Function

        Public Sub SetLinePatternId(linePatternId As ElementId, styleType As GraphicsStyleType)
            SetBag("pattern." & styleType.ToString(), If(linePatternId = LinePatternElement.GetSolidPatternId(), Nothing, linePatternId))
        End Sub

        ''' <summary>
        ''' Unlike the host, where this only reads, a category with no style of this type gets a new
        ''' GraphicsStyle element here on first request, so calling it adds an element to the
        ''' document.
        ''' </summary>
        Public Function GetGraphicsStyle(styleType As GraphicsStyleType) As GraphicsStyle
            Dim gs = Doc.Elements.OfType(Of GraphicsStyle)().FirstOrDefault(Function(g) g.GetProp(Of ElementId)("cat", Nothing) = Id AndAlso
                                                                               g.GraphicsStyleType = styleType)
            If gs Is Nothing Then
                gs = Doc.AddElement(New GraphicsStyle() With {.ElementName = Name})
                gs.SetProp("cat", Id)
                gs.SetProp("styletype", CInt(styleType))
            End If
            Return gs
        End Function

        Private Sub SetBag(key As String, value As Object)
            If value Is Nothing Then Bag.Remove(key) Else Bag(key) = value
        End Sub

        Public Shared Function GetCategory(document As Document, builtInCategory As BuiltInCategory) As Category
            Return document.Settings.Categories.ById(New ElementId(builtInCategory))
        End Function

        Public Shared Function GetCategory(document As Document, categoryId As ElementId) As Category
            Return document.Settings.Categories.ById(categoryId)
        End Function

        ' A family type parameter's data type names its category (see SharedParameters.vb).
        Public Shared Function IsBuiltInCategory(typeId As ForgeTypeId) As Boolean
            Return GetBuiltInCategory(typeId) <> BuiltInCategory.INVALID
        End Function

        Public Shared Function GetBuiltInCategory(typeId As ForgeTypeId) As BuiltInCategory
            Dim bic As BuiltInCategory
            If TypeIdKind(typeId) = "autodesk.revit.category.family" AndAlso [Enum].TryParse(IdName(typeId), bic) Then Return bic
            Return BuiltInCategory.INVALID
        End Function
    End Class

    Friend Module DictionaryValues
        <Runtime.CompilerServices.Extension>
        Friend Function GetValueOrNothing(bag As Dictionary(Of String, Object), key As String) As Object
            Dim v As Object = Nothing
            bag.TryGetValue(key, v)
            Return v
        End Function

        ' A colour kept in a bag, as a copy; black where none is kept.
        <Runtime.CompilerServices.Extension>
        Friend Function ColorIn(bag As Dictionary(Of String, Object), key As String) As Color
            Dim c = TryCast(bag.GetValueOrNothing(key), Color)
            Return If(c Is Nothing, New Color(0, 0, 0), New Color(c.Red, c.Green, c.Blue))
        End Function
    End Module

    Partial Public Class CategorySet
        Public Function ForwardIterator() As CategorySetIterator
            Return New CategorySetIterator(Items)
        End Function
    End Class

    ' The projection or cut style of a category (a line style is that of a subcategory of Lines).
    Partial Public Class GraphicsStyle
        Public ReadOnly Property GraphicsStyleType As GraphicsStyleType
            Get
                Return CType(GetProp(Of Integer)("styletype", 0), GraphicsStyleType)
            End Get
        End Property

        Public ReadOnly Property GraphicsStyleCategory As Category
            Get
                Return Category.GetCategory(Doc, GetProp(Of ElementId)("cat", ElementId.InvalidElementId))
            End Get
        End Property
    End Class

End Namespace
