' Plain stand-in for the host API's family editing (Document.FamilyManager, FamilyManager, FamilyParameter,
' FamilyType and their sets), written from the plug-in's calls. A family document keeps its family parameters and
' types in the document's bag, saved on the model file's Document line (so Save/Open and rollback keep them):
'   fp.ids          the parameters' ids, in order      ft.ids      the types' ids, in order
'   fp.<id>.name, .storage (StorageType number), .spec, .group (type id text), .inst, .report (Boolean),
'   .guid (shared parameters), .formula (kept, not evaluated), .assoc (associated element parameters, one
'   "<element id> <parameter key>" a line)
'   ft.<id>.name    ft.<id>.v<parameter id> (the type's value)    ft.current (the current type's id)
' Ids are document ids (Document.NewId). A family without types gets one nameless type when a value is set.
Namespace Autodesk.Revit.DB

    Partial Public Class Document
        Private familyManagerValue As FamilyManager

        ' Only a family document has one.
        Public ReadOnly Property FamilyManager As FamilyManager
            Get
                If Not IsFamily Then Return Nothing
                If familyManagerValue Is Nothing Then familyManagerValue = New FamilyManager(Me)
                familyManagerValue.ReserveIds()
                Return familyManagerValue
            End Get
        End Property
    End Class

    Partial Public Class FamilyManager
        Friend ReadOnly Doc As Document
        Private ReadOnly paramCache As New Dictionary(Of Integer, FamilyParameter)
        Private ReadOnly typeCache As New Dictionary(Of Integer, FamilyType)

        Friend Sub New(doc As Document)
            Me.Doc = doc
        End Sub

        ' ---- the bag ----

        Friend Sub DropKeys(test As Func(Of String, Boolean))
            For Each k In Doc.Bag.Keys.Where(test).ToList()
                Doc.Bag.Remove(k)
            Next
        End Sub

        Friend Function IdList(key As String) As List(Of ElementId)
            Return Doc.IdList(key)
        End Function

        ' Keeps the document's next id above the ids of the parameters and types (a model file gives only the
        ' elements' ids).
        Friend Sub ReserveIds()
            Dim used = IdList("fp.ids").Concat(IdList("ft.ids")).Select(Function(i) i.IntegerValue)
            If used.Any() Then Doc.NextIdValue = Math.Max(Doc.NextIdValue, used.Max() + 1)
        End Sub

        Private Function NewId() As Integer
            ReserveIds()
            Return Doc.NewId()
        End Function

        ' ---- parameters ----

        Public ReadOnly Property Parameters As FamilyParameterSet
            Get
                Dim s As New FamilyParameterSet()
                For Each p In GetParameters()
                    s.Insert(p)
                Next
                Return s
            End Get
        End Property

        Public Function GetParameters() As IList(Of FamilyParameter)
            Return IdList("fp.ids").Select(Function(i) ParameterObject(i.IntegerValue)).ToList()
        End Function

        Friend Function ParameterObject(id As Integer) As FamilyParameter
            Dim p As FamilyParameter = Nothing
            If Not paramCache.TryGetValue(id, p) Then
                p = New FamilyParameter(Me, id)
                paramCache(id) = p
            End If
            Return p
        End Function

        Friend Function Contains(p As FamilyParameter) As Boolean
            Return p IsNot Nothing AndAlso p.Manager Is Me AndAlso IdList("fp.ids").Contains(p.Id)
        End Function

        Public Function Parameter(name As String) As FamilyParameter
            Return GetParameters().FirstOrDefault(Function(p) p.Name = name)
        End Function

        Public Function get_Parameter(name As String) As FamilyParameter
            Return Parameter(name)
        End Function

        ' By a definition: a shared one by its GUID, else by its name.
        Public Function Parameter(definition As Definition) As FamilyParameter
            If definition Is Nothing Then Return Nothing
            If TypeOf definition Is ExternalDefinition Then
                Dim g = DirectCast(definition, ExternalDefinition).GUID
                Return GetParameters().FirstOrDefault(Function(p) p.GUID = g)
            End If
            Return Parameter(definition.Name)
        End Function

        Public Sub MakeInstance(familyParameter As FamilyParameter)
            familyParameter.Data("inst") = True
        End Sub

        Public Sub MakeType(familyParameter As FamilyParameter)
            familyParameter.Data("inst") = False
        End Sub

        ' Alphabetical (the one order there is).
        Public Sub SortParameters(order As ParametersOrder)
            ' The order argument is ignored and parameters are always sorted ascending by name,
            ' unlike Revit, where ParametersOrder.Descending sorts them in reverse.
            ReorderParameters(GetParameters().OrderBy(Function(p) p.Name, StringComparer.CurrentCultureIgnoreCase).ToList())
        End Sub

        ' The new order must hold every parameter of the family once.
        Public Sub ReorderParameters(parameters As IList(Of FamilyParameter))
            Dim ids = IdList("fp.ids")
            Dim order = parameters.Select(Function(p) p.Id).ToList()
            If order.Count <> ids.Count OrElse order.Distinct().Count() <> ids.Count OrElse order.Except(ids).Any() Then
                Throw New ArgumentException("The list does not hold each of the family's parameters once.")
            End If
            Doc.SetProp("fp.ids", order)
        End Sub

        Public Function AddParameter(name As String, groupTypeId As ForgeTypeId, specTypeId As ForgeTypeId, isInstance As Boolean) As FamilyParameter
            Return Add(name, GroupText(groupTypeId), specTypeId, isInstance, Guid.Empty)
        End Function

        Public Function AddParameter(definition As ExternalDefinition, groupTypeId As ForgeTypeId, isInstance As Boolean) As FamilyParameter
            Return Add(definition.Name, GroupText(groupTypeId), definition.GetDataType(), isInstance, definition.GUID)
        End Function

        Public Function AddParameter(definition As ExternalDefinition, parameterGroup As BuiltInParameterGroup, isInstance As Boolean) As FamilyParameter
            Return Add(definition.Name, GroupText(parameterGroup), definition.GetDataType(), isInstance, definition.GUID)
        End Function

        Friend Function Add(name As String, group As String, spec As ForgeTypeId, isInstance As Boolean, sharedGuid As Guid, Optional replacing As FamilyParameter = Nothing) As FamilyParameter
            If String.IsNullOrWhiteSpace(name) Then Throw New ArgumentException("A family parameter needs a name.")
            Dim same = Parameter(name)
            If same IsNot Nothing AndAlso same IsNot replacing Then Throw New ArgumentException("The family already has a parameter named " & name & ".")
            If sharedGuid <> Guid.Empty AndAlso GetParameters().Any(Function(x) x IsNot replacing AndAlso x.GUID = sharedGuid) Then
                Throw New ArgumentException("The family already has the shared parameter " & sharedGuid.ToString() & ".")
            End If
            Dim id = NewId()
            Dim ids = IdList("fp.ids")
            If replacing Is Nothing Then ids.Add(New ElementId(id)) Else ids(ids.IndexOf(replacing.Id)) = New ElementId(id)
            Doc.SetProp("fp.ids", ids)
            Dim p = ParameterObject(id)
            p.Data("name") = name
            p.Data("group") = group
            p.Data("spec") = If(spec Is Nothing, Nothing, spec.TypeId)
            p.Data("storage") = CInt(StorageOfSpec(spec))
            p.Data("inst") = isInstance
            p.Data("guid") = If(sharedGuid = Guid.Empty, Nothing, sharedGuid.ToString())
            Return p
        End Function

        Private Shared Function GroupText(group As ForgeTypeId) As String
            Return If(group Is Nothing, Nothing, group.TypeId)
        End Function

        Private Shared Function GroupText(group As BuiltInParameterGroup) As String
            Return group.ToString()
        End Function

        ' The storage that a spec's values take: text, whole numbers and yes/no, element references, else numbers.
        Friend Shared Function StorageOfSpec(spec As ForgeTypeId) As StorageType
            Dim t = If(spec Is Nothing, "", spec.TypeId)
            If t.StartsWith("autodesk.spec.string") Then Return StorageType.String
            If t.StartsWith("autodesk.spec.int") OrElse t.StartsWith("autodesk.spec.boolean") Then Return StorageType.Integer
            If t.StartsWith("autodesk.spec.reference") OrElse t.StartsWith("autodesk.revit.category") Then Return StorageType.ElementId
            If t = "" Then Return StorageType.None
            Return StorageType.Double
        End Function

        ' Replacing keeps the parameter's place and values under a new parameter; the old one leaves the family.
        Public Function ReplaceParameter(currentParameter As FamilyParameter, definition As ExternalDefinition, parameterGroup As BuiltInParameterGroup, isInstance As Boolean) As FamilyParameter
            Return Replace(currentParameter, definition.Name, GroupText(parameterGroup), If(definition.GetDataType(), currentParameter.Spec), isInstance, definition.GUID)
        End Function

        Public Function ReplaceParameter(currentParameter As FamilyParameter, definition As ExternalDefinition, groupTypeId As ForgeTypeId, isInstance As Boolean) As FamilyParameter
            Return Replace(currentParameter, definition.Name, GroupText(groupTypeId), If(definition.GetDataType(), currentParameter.Spec), isInstance, definition.GUID)
        End Function

        Public Function ReplaceParameter(currentParameter As FamilyParameter, parameterName As String, parameterGroup As BuiltInParameterGroup, isInstance As Boolean) As FamilyParameter
            Return Replace(currentParameter, parameterName, GroupText(parameterGroup), currentParameter.Spec, isInstance, Guid.Empty)
        End Function

        Public Function ReplaceParameter(currentParameter As FamilyParameter, parameterName As String, groupTypeId As ForgeTypeId, isInstance As Boolean) As FamilyParameter
            Return Replace(currentParameter, parameterName, GroupText(groupTypeId), currentParameter.Spec, isInstance, Guid.Empty)
        End Function

        Private Function Replace(old As FamilyParameter, name As String, group As String, spec As ForgeTypeId, isInstance As Boolean, sharedGuid As Guid) As FamilyParameter
            If Not Contains(old) Then Throw New ArgumentException("The parameter is not in this family.")
            Dim p = Add(name, group, spec, isInstance, sharedGuid, old)
            If spec Is Nothing Then p.Data("storage") = old.Data("storage")
            p.Data("formula") = old.Formula
            p.Data("assoc") = old.Data("assoc")
            For Each t In TypeObjects()
                t.Value(p) = t.Value(old)
            Next
            old.Forget()
            Return p
        End Function

        ' A parameter that is no longer in the family (already replaced or removed) is left as it is.
        Public Sub RemoveParameter(familyParameter As FamilyParameter)
            If Not Contains(familyParameter) Then Return
            Dim ids = IdList("fp.ids")
            ids.Remove(familyParameter.Id)
            Doc.SetProp("fp.ids", ids)
            familyParameter.Forget()
        End Sub

        Public Sub RenameParameter(familyParameter As FamilyParameter, name As String)
            Dim same = Parameter(name)
            If same IsNot Nothing AndAlso same IsNot familyParameter Then Throw New ArgumentException("The family already has a parameter named " & name & ".")
            familyParameter.Data("name") = name
        End Sub

        Public Sub SetFormula(familyParameter As FamilyParameter, formula As String)
            ' Any text is stored as the formula without being parsed or checked against the other
            ' parameters, unlike Revit, which throws on a formula it cannot evaluate.
            familyParameter.Data("formula") = If(String.IsNullOrEmpty(formula), Nothing, formula)
        End Sub

        ' Every group may take family parameters here.
        Public Function IsUserAssignableParameterGroup(parameterGroup As BuiltInParameterGroup) As Boolean
            ' True for every group here, unlike Revit, which answers false for groups that cannot
            ' take new family parameters.
            Return True
        End Function

        Public Function IsUserAssignableParameterGroup(groupTypeId As ForgeTypeId) As Boolean
            Return True
        End Function

        ' ---- types and values ----

        Friend Function TypeObjects() As List(Of FamilyType)
            Return IdList("ft.ids").Select(Function(i) TypeObject(i.IntegerValue)).ToList()
        End Function

        Friend Function TypeObject(id As Integer) As FamilyType
            Dim t As FamilyType = Nothing
            If Not typeCache.TryGetValue(id, t) Then
                t = New FamilyType(Me, id)
                typeCache(id) = t
            End If
            Return t
        End Function

        Public ReadOnly Property Types As FamilyTypeSet
            Get
                Dim s As New FamilyTypeSet()
                For Each t In TypeObjects()
                    s.Insert(t)
                Next
                Return s
            End Get
        End Property

        Public Property CurrentType As FamilyType
            Get
                Dim id = TryCast(Doc.GetProp("ft.current"), ElementId)
                If id Is Nothing OrElse Not IdList("ft.ids").Contains(id) Then Return TypeObjects().FirstOrDefault()
                Return TypeObject(id.IntegerValue)
            End Get
            Set(value As FamilyType)
                If value Is Nothing OrElse Not IdList("ft.ids").Contains(New ElementId(value.IdNumber)) Then Throw New ArgumentException("The type is not in this family.")
                Doc.SetProp("ft.current", New ElementId(value.IdNumber))
            End Set
        End Property

        ' A new type starts with the current type's values and becomes the current type.
        Public Function NewType(typeName As String) As FamilyType
            If String.IsNullOrWhiteSpace(typeName) OrElse TypeObjects().Any(Function(x) x.Name = typeName) Then
                Throw New ArgumentException("The family type name is empty or in use: " & typeName)
            End If
            Return AddType(typeName)
        End Function

        Friend Function AddType(typeName As String) As FamilyType
            Dim source = CurrentType
            Dim id = NewId()
            Dim ids = IdList("ft.ids")
            ids.Add(New ElementId(id))
            Doc.SetProp("ft.ids", ids)
            Dim t = TypeObject(id)
            Doc.SetProp(t.Key("name"), typeName)
            If source IsNot Nothing Then
                For Each p In GetParameters()
                    t.Value(p) = source.Value(p)
                Next
            End If
            CurrentType = t
            Return t
        End Function

        ' The type that values are set in; a family without types gets its nameless type.
        Private Function ValueType() As FamilyType
            Return If(CurrentType, AddType(""))
        End Function

        Public Sub [Set](familyParameter As FamilyParameter, value As String)
            Store(familyParameter, value)
        End Sub

        Public Sub [Set](familyParameter As FamilyParameter, value As Double)
            Store(familyParameter, value)
        End Sub

        Public Sub [Set](familyParameter As FamilyParameter, value As Integer)
            Store(familyParameter, value)
        End Sub

        Public Sub [Set](familyParameter As FamilyParameter, value As ElementId)
            Store(familyParameter, value)
        End Sub

        ' A value of another kind than the parameter stores is refused, numbers aside.
        Private Sub Store(p As FamilyParameter, value As Object)
            If Not Contains(p) Then Throw New ArgumentException("The parameter is not in this family.")
            Select Case p.StorageType
                Case StorageType.Double
                    If TypeOf value Is Integer Then value = CDbl(value)
                Case StorageType.Integer
                    If TypeOf value Is Double Then value = CInt(value)
                Case StorageType.None
                    p.Data("storage") = CInt(StorageOfValue(value))
            End Select
            If StorageOfValue(value) <> p.StorageType Then Throw New ArgumentException("The value does not fit the parameter " & p.Name & ".")
            ValueType().Value(p) = value
        End Sub

        Friend Shared Function StorageOfValue(value As Object) As StorageType
            If TypeOf value Is String Then Return StorageType.String
            If TypeOf value Is Integer Then Return StorageType.Integer
            If TypeOf value Is Double Then Return StorageType.Double
            If TypeOf value Is ElementId Then Return StorageType.ElementId
            Return StorageType.None
        End Function

        ' The text is read as the parameter stores it (numbers in the invariant culture, ids as numbers).
        Public Sub SetValueString(familyParameter As FamilyParameter, value As String)
            ' Only a bare number in the invariant culture is accepted, with no unit symbols and no
            ' conversion from display units, unlike Revit, which reads the text in the document's
            ' display units.
            Dim d As Double, n As Integer
            Dim inv = CultureInfo.InvariantCulture
            Select Case familyParameter.StorageType
                Case StorageType.Double
                    If Not Double.TryParse(value, NumberStyles.Float, inv, d) Then Throw New ArgumentException("Not a number: " & value)
                    Store(familyParameter, d)
                Case StorageType.Integer
                    If Not Integer.TryParse(value, NumberStyles.Integer, inv, n) Then Throw New ArgumentException("Not a whole number: " & value)
                    Store(familyParameter, n)
                Case StorageType.ElementId
                    If Not Integer.TryParse(value, NumberStyles.Integer, inv, n) Then Throw New ArgumentException("Not an element id: " & value)
                    Store(familyParameter, New ElementId(n))
                Case Else
                    Store(familyParameter, value)
            End Select
        End Sub

        ' ---- associations of element parameters (in this family document) with family parameters ----

        Public Sub AssociateElementParameterToFamilyParameter(elementParameter As Parameter, familyParameter As FamilyParameter)
            Dim line = AssociationLine(elementParameter)
            For Each p In GetParameters()
                p.Associations = p.Associations.Where(Function(a) a <> line).ToList()
            Next
            If familyParameter IsNot Nothing Then familyParameter.Associations = familyParameter.Associations.Concat({line}).ToList()
        End Sub

        Public Function GetAssociatedFamilyParameter(elementParameter As Parameter) As FamilyParameter
            Dim line = AssociationLine(elementParameter)
            Return GetParameters().FirstOrDefault(Function(p) p.Associations.Contains(line))
        End Function

        Private Shared Function AssociationLine(p As Parameter) As String
            Dim key = If(p.Def.BuiltInParameter <> BuiltInParameter.INVALID, "." & p.Def.BuiltInParameter.ToString(), ":" & p.Definition.Name)
            Return p.Element.Id.ToString() & " " & key
        End Function

        Friend Function AssociatedParameter(line As String) As Parameter
            Dim cut = line.IndexOf(" "c)
            Dim e = Doc.GetElement(New ElementId(Integer.Parse(line.Substring(0, cut), CultureInfo.InvariantCulture)))
            If e Is Nothing Then Return Nothing
            Dim key = line.Substring(cut + 1)
            If key.StartsWith(".") Then Return e.Parameter(DirectCast([Enum].Parse(GetType(BuiltInParameter), key.Substring(1)), BuiltInParameter))
            Return e.LookupParameter(key.Substring(1))
        End Function
    End Class

    Partial Public Class FamilyParameter
        Friend ReadOnly Manager As FamilyManager
        Friend ReadOnly IdNumber As Integer

        Friend Sub New(manager As FamilyManager, id As Integer)
            Me.Manager = manager
            IdNumber = id
        End Sub

        Friend Property Data(key As String) As Object
            Get
                Return Manager.Doc.GetProp("fp." & IdNumber & "." & key)
            End Get
            Set(value As Object)
                Manager.Doc.SetProp("fp." & IdNumber & "." & key, value)
            End Set
        End Property

        ' A parameter that left the family drops its data and its values.
        Friend Sub Forget()
            Manager.DropKeys(Function(k) k.StartsWith("fp." & IdNumber & ".") OrElse (k.StartsWith("ft.") AndAlso k.EndsWith(".v" & IdNumber)))
        End Sub

        Public ReadOnly Property Id As ElementId
            Get
                Return New ElementId(IdNumber)
            End Get
        End Property

        Friend ReadOnly Property Name As String
            Get
                Return If(TryCast(Data("name"), String), "")
            End Get
        End Property

        Friend ReadOnly Property Spec As ForgeTypeId
            Get
                Dim s = TryCast(Data("spec"), String)
                Return If(s Is Nothing, Nothing, New ForgeTypeId(s))
            End Get
        End Property

        ' The group as the caller gave it: a group type id, or a BuiltInParameterGroup name.
        Friend ReadOnly Property GroupText As String
            Get
                Return TryCast(Data("group"), String)
            End Get
        End Property

        ' The family document's definition of the parameter's name.
        Public ReadOnly Property Definition As Definition
            Get
                Return Manager.Doc.GetDefinition(Name, GUID)
            End Get
        End Property

        Public ReadOnly Property StorageType As StorageType
            Get
                Return If(TypeOf Data("storage") Is Integer, CType(CInt(Data("storage")), StorageType), StorageType.None)
            End Get
        End Property

        Public ReadOnly Property IsInstance As Boolean
            Get
                Return TypeOf Data("inst") Is Boolean AndAlso CBool(Data("inst"))
            End Get
        End Property

        Public ReadOnly Property IsReporting As Boolean
            Get
                Return TypeOf Data("report") Is Boolean AndAlso CBool(Data("report"))
            End Get
        End Property

        Public ReadOnly Property GUID As Guid
            Get
                Dim g As Guid
                Return If(Guid.TryParse(TryCast(Data("guid"), String), g), g, Guid.Empty)
            End Get
        End Property

        Public ReadOnly Property IsShared As Boolean
            Get
                Return GUID <> Guid.Empty
            End Get
        End Property

        Public ReadOnly Property Formula As String
            Get
                Return TryCast(Data("formula"), String)
            End Get
        End Property

        Public ReadOnly Property IsDeterminedByFormula As Boolean
            Get
                Return Formula IsNot Nothing
            End Get
        End Property

        ' A value that a formula drives is not set directly.
        Public ReadOnly Property IsReadOnly As Boolean
            Get
                Return IsDeterminedByFormula
            End Get
        End Property

        Public ReadOnly Property UserModifiable As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property CanAssignFormula As Boolean
            Get
                Return Not IsReporting
            End Get
        End Property

        ' The document's display unit for the parameter's spec; an empty unit for a spec without one.
        Public Function GetUnitTypeId() As ForgeTypeId
            Try
                Return Manager.Doc.GetUnits().GetFormatOptions(Definition.GetDataType()).GetUnitTypeId()
            Catch ex As ArgumentException
                Return New ForgeTypeId()
            End Try
        End Function

        Friend Property Associations As List(Of String)
            Get
                Dim s = TryCast(Data("assoc"), String)
                Return If(String.IsNullOrEmpty(s), New List(Of String), s.Split(ControlChars.Lf).ToList())
            End Get
            Set(value As List(Of String))
                Data("assoc") = If(value.Count = 0, Nothing, String.Join(ControlChars.Lf, value))
            End Set
        End Property

        Public ReadOnly Property AssociatedParameters As ParameterSet
            Get
                Dim s As New ParameterSet()
                For Each line In Associations
                    Dim p = Manager.AssociatedParameter(line)
                    If p IsNot Nothing Then s.Insert(p)
                Next
                Return s
            End Get
        End Property
    End Class

    Partial Public Class FamilyType
        Friend ReadOnly Manager As FamilyManager
        Friend ReadOnly IdNumber As Integer

        Friend Sub New(manager As FamilyManager, id As Integer)
            Me.Manager = manager
            IdNumber = id
        End Sub

        Friend Function Key(name As String) As String
            Return "ft." & IdNumber & "." & name
        End Function

        Friend Property Value(p As FamilyParameter) As Object
            Get
                Return Manager.Doc.GetProp(Key("v" & p.IdNumber))
            End Get
            Set(v As Object)
                Manager.Doc.SetProp(Key("v" & p.IdNumber), v)
            End Set
        End Property

        Public ReadOnly Property Name As String
            Get
                Return If(TryCast(Manager.Doc.GetProp(Key("name")), String), "")
            End Get
        End Property

        Public Function HasValue(familyParameter As FamilyParameter) As Boolean
            Return Value(familyParameter) IsNot Nothing
        End Function

        Public Function AsString(familyParameter As FamilyParameter) As String
            Return TryCast(Value(familyParameter), String)
        End Function

        Public Function AsDouble(familyParameter As FamilyParameter) As Double?
            Dim v = Value(familyParameter)
            Return If(TypeOf v Is Double, CDbl(v), CType(Nothing, Double?))
        End Function

        Public Function AsInteger(familyParameter As FamilyParameter) As Integer?
            Dim v = Value(familyParameter)
            Return If(TypeOf v Is Integer, CInt(v), CType(Nothing, Integer?))
        End Function

        Public Function AsElementId(familyParameter As FamilyParameter) As ElementId
            Return TryCast(Value(familyParameter), ElementId)
        End Function

        ' Numbers as they are, an element id as its element's name.
        Public Function AsValueString(familyParameter As FamilyParameter) As String
            ' A double comes back as its raw stored number in the invariant culture, with no unit
            ' formatting or symbol, unlike Revit, which formats it in the document's display
            ' units.
            Dim v = Value(familyParameter)
            If v Is Nothing Then Return Nothing
            If TypeOf v Is ElementId Then
                Dim e = Manager.Doc.GetElement(DirectCast(v, ElementId))
                Return If(e Is Nothing, Nothing, e.Name)
            End If
            If TypeOf v Is Double Then Return CDbl(v).ToString(CultureInfo.InvariantCulture)
            Return v.ToString()
        End Function
    End Class

    Partial Public Class FamilyTypeSet
        Public Function ForwardIterator() As FamilyTypeSetIterator
            Return New FamilyTypeSetIterator(Items)
        End Function
    End Class

End Namespace
