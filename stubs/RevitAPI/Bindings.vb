' Plain stand-in for the host API's parameter bindings (Document.ParameterBindings, BindingMap, InstanceBinding,
' TypeBinding, DefinitionBindingMapIterator, Application.Create.NewCategorySet/NewInstanceBinding/NewTypeBinding),
' written from the plug-in's calls. A binding lives in the document's bag: "bind|<key>" = "instance" or "type",
' "bindcats|<key>" = the category ids (key: see InternalDefinition.Key). Binding a definition gives every element of
' those categories (instances or types) the parameter, with no value yet; rebinding or removing takes it away from
' the elements no longer covered. Binding a shared definition also adds its SharedParameterElement.
' Elements added to the document later get their bound parameters through Document.ApplyBindings.
Namespace Autodesk.Revit.DB

    Partial Public Class ElementBinding
        Public Property Categories As CategorySet

        Friend Sub New(categories As CategorySet)
            Me.Categories = If(categories, New CategorySet())
        End Sub
    End Class

    Partial Public Class InstanceBinding
        Friend Sub New(categories As CategorySet)
            MyBase.New(categories)
        End Sub
    End Class

    Partial Public Class TypeBinding
        Friend Sub New(categories As CategorySet)
            MyBase.New(categories)
        End Sub
    End Class

    Partial Public Class BindingMap
        Private ReadOnly doc As Document

        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub

        ' The document's definition for a definition from anywhere (a shared parameter file, another document).
        Private Function Internal(definition As Definition) As InternalDefinition
            Dim d = TryCast(definition, InternalDefinition)
            If d IsNot Nothing AndAlso d.Doc Is doc Then Return d
            Dim ext = TryCast(definition, ExternalDefinition)
            If d IsNot Nothing AndAlso d.BuiltInParameter <> BuiltInParameter.INVALID Then Return doc.GetDefinition(d.BuiltInParameter)
            Dim own = doc.GetDefinition(definition.Name, If(ext IsNot Nothing, ext.GUID, If(d IsNot Nothing, d.SharedGuid, Guid.Empty)))
            If own.GetData(Of String)("spec", Nothing) Is Nothing Then own.SetData("spec", definition.GetDataType().TypeId)
            If ext IsNot Nothing AndAlso Not ext.Visible Then own.SetData("hidden", True)
            If own.SharedGuid <> Guid.Empty Then own.SetData("guid", own.SharedGuid.ToString())
            Return own
        End Function

        Private Function Find(definition As Definition) As InternalDefinition
            If definition Is Nothing Then Return Nothing
            Return Keys().FirstOrDefault(Function(k) k Is definition OrElse
                (k.Name = definition.Name AndAlso (Not TypeOf definition Is ExternalDefinition OrElse k.SharedGuid = DirectCast(definition, ExternalDefinition).GUID)))
        End Function

        Friend Function Keys() As List(Of InternalDefinition)
            Dim l As New List(Of InternalDefinition)
            For Each k In doc.Bag.Keys.Where(Function(x) x.StartsWith("bind|")).ToList()
                Dim key = k.Substring(5)
                l.Add(If(key.StartsWith("."), doc.GetDefinition(DirectCast([Enum].Parse(GetType(BuiltInParameter), key.Substring(1)), BuiltInParameter)),
                         doc.GetDefinition(key.Substring(1), Guid.Parse(If(TryCast(doc.GetProp("guid|" & key), String), Guid.Empty.ToString())))))
            Next
            Return l
        End Function

        Friend Function BindingOf(d As InternalDefinition) As ElementBinding
            Dim kind = TryCast(doc.GetProp("bind|" & d.Key), String)
            If kind Is Nothing Then Return Nothing
            Dim cats As New CategorySet()
            For Each id In doc.IdList("bindcats|" & d.Key)
                Dim c = doc.Settings.Categories.ById(id)
                If c IsNot Nothing Then cats.Insert(c)
            Next
            Return If(kind = "type", DirectCast(New TypeBinding(cats), ElementBinding), New InstanceBinding(cats))
        End Function

        Public ReadOnly Property Size As Integer
            Get
                Return Keys().Count
            End Get
        End Property

        Public Function Contains(definition As Definition) As Boolean
            Return Find(definition) IsNot Nothing
        End Function

        Default Public ReadOnly Property Item(definition As Definition) As Binding
            Get
                Dim d = Find(definition)
                Return If(d Is Nothing, Nothing, BindingOf(d))
            End Get
        End Property

        Public Function Insert(definition As Definition, binding As Binding, parameterGroup As BuiltInParameterGroup) As Boolean
            ' A null definition gives False here, unlike the host API, whose Insert throws
            ' ArgumentNullException for a null argument.
            If definition Is Nothing OrElse Contains(definition) Then Return False
            Bind(Internal(definition), DirectCast(binding, ElementBinding), parameterGroup)
            Return True
        End Function

        Public Function Insert(definition As Definition, binding As Binding, groupTypeId As ForgeTypeId) As Boolean
            Return Insert(definition, binding, GroupOf(groupTypeId))
        End Function

        ' Replaces the binding of a bound definition (or binds it).
        Public Function ReInsert(definition As Definition, binding As Binding, parameterGroup As BuiltInParameterGroup) As Boolean
            ' A null definition gives False here, unlike the host API, whose ReInsert throws
            ' ArgumentNullException for a null argument.
            If definition Is Nothing Then Return False
            Bind(If(Find(definition), Internal(definition)), DirectCast(binding, ElementBinding), parameterGroup)
            Return True
        End Function

        Public Function ReInsert(definition As Definition, binding As Binding, groupTypeId As ForgeTypeId) As Boolean
            Return ReInsert(definition, binding, GroupOf(groupTypeId))
        End Function

        Public Function Remove(definition As Definition) As Boolean
            ' A null definition reaches Find and gives False here, unlike the host API, whose
            ' Remove throws ArgumentNullException for a null argument.
            Dim d = Find(definition)
            If d Is Nothing Then Return False
            doc.SetProp("bind|" & d.Key, Nothing)
            doc.SetProp("bindcats|" & d.Key, Nothing)
            For Each e In doc.Elements
                e.Params.RemoveAll(Function(p) p.Definition Is d)
            Next
            Return True
        End Function

        Private Sub Bind(d As InternalDefinition, binding As ElementBinding, group As BuiltInParameterGroup)
            doc.SetProp("bind|" & d.Key, If(TypeOf binding Is TypeBinding, "type", "instance"))
            doc.SetProp("bindcats|" & d.Key, binding.Categories.Select(Function(c) c.Id).ToList())
            If group <> BuiltInParameterGroup.INVALID Then d.SetData("group", CInt(group))
            If d.SharedGuid <> Guid.Empty AndAlso Not doc.Elements.OfType(Of SharedParameterElement)().Any(Function(s) s.GuidValue = d.SharedGuid) Then
                Dim spe = doc.AddElement(New SharedParameterElement() With {.ElementName = d.Name})
                spe.SetProp("guid", d.SharedGuid.ToString())
            End If
            For Each e In doc.Elements
                If Not doc.ApplyBinding(e, d, binding) Then e.Params.RemoveAll(Function(p) p.Definition Is d)
            Next
        End Sub

        Public Function ForwardIterator() As DefinitionBindingMapIterator
            Return New DefinitionBindingMapIterator(Me, Keys())
        End Function
    End Class

    Partial Public Class DefinitionBindingMapIterator
        Private ReadOnly map As BindingMap
        Private ReadOnly keys As List(Of InternalDefinition)
        Private index As Integer = -1

        Friend Sub New(map As BindingMap, keys As List(Of InternalDefinition))
            Me.map = map
            Me.keys = keys
        End Sub

        Public Function MoveNext() As Boolean
            index += 1
            Return index < keys.Count
        End Function

        Public Sub Reset()
            index = -1
        End Sub

        Public ReadOnly Property Key As Definition
            Get
                Return keys(index)
            End Get
        End Property

        Public ReadOnly Property Current As Binding
            Get
                Return map.BindingOf(keys(index))
            End Get
        End Property
    End Class

    Partial Public Class Document
        Public ReadOnly Property ParameterBindings As BindingMap
            Get
                Return New BindingMap(Me)
            End Get
        End Property

        ' Gives an element the parameters bound to its category (for elements added after the binding).
        Friend Sub ApplyBindings(e As Element)
            Dim map = ParameterBindings
            For Each d In map.Keys()
                ApplyBinding(e, d, map.BindingOf(d))
            Next
        End Sub

        ' Adds the parameter when the binding covers the element; answers whether it does.
        Friend Function ApplyBinding(e As Element, d As InternalDefinition, binding As ElementBinding) As Boolean
            If e.CategoryId = ElementId.InvalidElementId OrElse (TypeOf e Is ElementType) <> (TypeOf binding Is TypeBinding) Then Return False
            If Not binding.Categories.Any(Function(c) c.Id = e.CategoryId) Then Return False
            If Not e.Params.Any(Function(p) p.Definition Is d) Then e.Params.Add(New Parameter(e, d, StorageOf(d.GetDataType()), Nothing, False))
            Return True
        End Function

        ' How values of a spec are stored.
        Friend Shared Function StorageOf(spec As ForgeTypeId) As StorageType
            Select Case TypeIdKind(spec)
                Case "autodesk.spec.aec" : Return StorageType.Double
                Case "autodesk.spec.int", "autodesk.spec.boolean" : Return StorageType.Integer
                Case "autodesk.spec.reference", "autodesk.revit.category.family" : Return StorageType.ElementId
            End Select
            Return StorageType.String
        End Function
    End Class

End Namespace

Namespace Autodesk.Revit.Creation
    Partial Public Class ApplicationCreation
        Public Function NewCategorySet() As DB.CategorySet
            Return New DB.CategorySet()
        End Function

        Public Function NewInstanceBinding(categorySet As DB.CategorySet) As DB.InstanceBinding
            Return New DB.InstanceBinding(categorySet)
        End Function

        Public Function NewTypeBinding(categorySet As DB.CategorySet) As DB.TypeBinding
            Return New DB.TypeBinding(categorySet)
        End Function
    End Class
End Namespace
