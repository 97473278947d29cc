' Plain stand-in for the host API's families and their instances (Family, FamilySymbol, Instance, FamilyInstance,
' AnnotationSymbol, Mullion, Group, GroupType, GenericForm, FreeFormElement, DesignOption, ImportInstance,
' FamilyElementVisibility), written from the plug-in's calls. What each keeps, in its model-file line:
'   Family         x.familycategory (category id), x.placement (FamilyPlacementType number), x.inplace, x.editable,
'                  x.ownerfamily (the family of a family document), x.path (the file it was loaded from), x.famdoc (the
'                  family document's model-file text, from which EditFamily opens it), x.instparams (its instance
'                  parameters, "<name> TAB <storage number> TAB <shared guid or -> TAB <value>" a line)
'   FamilySymbol   cat (the family's category), host (its family, so that deleting a family deletes its types), x.active
'   FamilyInstance type (its symbol), host, level, ownerview (view-based), loc (point and rotation, or a line),
'                  x.room / x.fromroom / x.toroom / x.space (as the model holds them; without x.fromroom / x.toroom
'                  the rooms on either side of it), x.super (the instance it is
'                  nested in), x.handflipped, x.facingflipped, x.mirrored (X reversed)
'   GenericForm    x.subcategory, x.solid (0: a void), x.coarse / x.medium / x.fine (0: hidden at that detail level)
'   DesignOption x.primary; ImportInstance x.linked
'   Element        x.designoption (the design option it belongs to)
'   Group members  x.group (the group's id, as Element.GroupId reads it); a group's type is its type
' An instance's hand direction is X and its facing direction Y turned by its rotation (flips reverse them); a
' line-based instance's hand direction runs along its line.
Namespace Autodesk.Revit.DB

    Partial Public Class Instance
        ' The instance's placement: its point and rotation about Z (a line-based one: its line's start).
        Public Overridable Function GetTransform() As Transform
            Dim lp = TryCast(LocationValue, LocationPoint), lc = TryCast(LocationValue, LocationCurve)
            If lp IsNot Nothing Then
                Dim t = Transform.CreateRotation(XYZ.BasisZ, lp.Rotation)
                t.Origin = lp.Point
                Return t
            End If
            If lc IsNot Nothing Then
                Dim a = lc.Curve.GetEndPoint(0), d = (lc.Curve.GetEndPoint(1) - a).Normalize()
                Dim t = Transform.Identity
                t.Origin = a
                t.BasisX = d
                t.BasisY = XYZ.BasisZ.CrossProduct(d)
                Return t
            End If
            Return Transform.Identity
        End Function

        ' Locations are model coordinates, nested instances' too: the total transform is the instance's own.
        Public Function GetTotalTransform() As Transform
            Return GetTransform()
        End Function
    End Class

    Partial Public Class FamilyInstance
        Public Property Symbol As FamilySymbol
            Get
                Return TryCast(Doc?.GetElement(TypeId), FamilySymbol)
            End Get
            Set(value As FamilySymbol)
                ChangeTypeId(value.Id)
            End Set
        End Property

        ' An instance is named after its type.
        Public Overrides Property Name As String
            Get
                Dim s = Symbol
                Return If(s Is Nothing, ElementName, s.Name)
            End Get
            Set(value As String)
                ElementName = value
            End Set
        End Property

        Public ReadOnly Property Host As Element
            Get
                Return Doc?.GetElement(HostId)
            End Get
        End Property

        Public ReadOnly Property SuperComponent As Element
            Get
                Return Doc?.GetElement(GetProp(Of ElementId)("super", ElementId.InvalidElementId))
            End Get
        End Property

        Public Function GetSubComponentIds() As ICollection(Of ElementId)
            Return Doc.Elements.Where(Function(e) Id.Equals(e.GetProp("super"))).Select(Function(e) e.Id).ToList()
        End Function

        Private Function Held(Of T As Element)(key As String) As T
            Return TryCast(Doc?.GetElement(GetProp(Of ElementId)(key, ElementId.InvalidElementId)), T)
        End Function

        ' Where the model holds no from or to room: the room a foot beyond the host wall's face, behind the instance's
        ' facing direction (from) or ahead of it (to).
        Private Function RoomOnSide(key As String, side As Integer) As Architecture.Room
            If Bag.ContainsKey(key) Then Return Held(Of Architecture.Room)(key)
            Dim lp = TryCast(LocationValue, LocationPoint)
            If lp Is Nothing OrElse Doc Is Nothing Then Return Nothing
            Dim w = TryCast(Host, Wall)
            Return Doc.GetRoomAtPoint(lp.Point + FacingOrientation.Multiply(side * (1 + If(w Is Nothing, 0.0, w.Width / 2))))
        End Function

        ' Rooms and spaces as the model holds them (the same in every phase).
        Public ReadOnly Property Room As Architecture.Room
            Get
                Return Held(Of Architecture.Room)("room")
            End Get
        End Property

        Public ReadOnly Property Room(phase As Phase) As Architecture.Room
            Get
                Return Room
            End Get
        End Property

        Public ReadOnly Property FromRoom As Architecture.Room
            Get
                Return RoomOnSide("fromroom", -1)
            End Get
        End Property

        Public ReadOnly Property FromRoom(phase As Phase) As Architecture.Room
            Get
                Return FromRoom
            End Get
        End Property

        Public ReadOnly Property ToRoom As Architecture.Room
            Get
                Return RoomOnSide("toroom", 1)
            End Get
        End Property

        Public ReadOnly Property ToRoom(phase As Phase) As Architecture.Room
            Get
                Return ToRoom
            End Get
        End Property

        Public ReadOnly Property Space As Mechanical.Space
            Get
                Return Held(Of Mechanical.Space)("space")
            End Get
        End Property

        Public ReadOnly Property Space(phase As Phase) As Mechanical.Space
            Get
                Return Space
            End Get
        End Property

        Public ReadOnly Property HandFlipped As Boolean
            Get
                Return GetProp(Of Boolean)("handflipped", False)
            End Get
        End Property

        Public ReadOnly Property FacingFlipped As Boolean
            Get
                Return GetProp(Of Boolean)("facingflipped", False)
            End Get
        End Property

        Public ReadOnly Property Mirrored As Boolean
            Get
                Return GetProp(Of Boolean)("mirrored", False)
            End Get
        End Property

        ' A mirrored instance's X runs the other way.
        Public Overrides Function GetTransform() As Transform
            Dim t = MyBase.GetTransform()
            If Mirrored Then t.BasisX = t.BasisX.Negate()
            Return t
        End Function

        Public ReadOnly Property HandOrientation As XYZ
            Get
                Dim v = GetTransform().BasisX
                Return If(HandFlipped, v.Negate(), v)
            End Get
        End Property

        Public ReadOnly Property FacingOrientation As XYZ
            Get
                Dim v = GetTransform().BasisY
                Return If(FacingFlipped, v.Negate(), v)
            End Get
        End Property

        ' Materials that the instance's and its type's parameters name; or the one painted on it (Document.Paint).
        Public Function GetMaterialIds(returnPaintMaterials As Boolean) As ICollection(Of ElementId)
            Dim ids As New List(Of ElementId)
            If returnPaintMaterials Then
                If Doc.IsPainted(Id, Nothing) Then ids.Add(Doc.GetPaintedMaterial(Id, Nothing))
                Return ids
            End If
            For Each e In {DirectCast(Me, Element), Symbol}
                If e Is Nothing Then Continue For
                For Each p In e.Params
                    Dim id = TryCast(p.CurrentValue, ElementId)
                    If id IsNot Nothing AndAlso TypeOf Doc.GetElement(id) Is Material AndAlso Not ids.Contains(id) Then ids.Add(id)
                Next
            Next
            Return ids
        End Function

        Friend Overrides Function BoundParameter(bip As BuiltInParameter) As Parameter
            If bip = BuiltInParameter.ELEM_FAMILY_PARAM Then
                Return MakeBound(bip, StorageType.ElementId, Function() If(Symbol?.Family?.Id, ElementId.InvalidElementId), Nothing)
            End If
            ' A point-placed instance's height above its level is its point's.
            Dim lp = TryCast(LocationValue, LocationPoint)
            If bip = BuiltInParameter.INSTANCE_FREE_HOST_OFFSET_PARAM AndAlso lp IsNot Nothing Then
                Dim baseZ = If(TryCast(Doc.GetElement(LevelIdValue), Level)?.Elevation, 0.0)
                Return MakeBound(bip, StorageType.Double, Function() lp.Point.Z - baseZ,
                                 Function(v)
                                     lp.Point = New XYZ(lp.Point.X, lp.Point.Y, baseZ + CDbl(v))
                                     Return True
                                 End Function)
            End If
            Return MyBase.BoundParameter(bip)
        End Function
    End Class

    Partial Public Class AnnotationSymbol
        ' Its leaders, kept in its bag by number ("leader.<n>.end", "leader.<n>.elbow"), as many as were added.
        Public Sub addLeader()
            SetProp("leaders", GetProp(Of Integer)("leaders", 0) + 1)
        End Sub

        Public Function GetLeaders() As IList(Of Leader)
            Return Enumerable.Range(0, GetProp(Of Integer)("leaders", 0)).Select(Function(i) New Leader(Me, "leader." & i)).ToList()
        End Function
    End Class

    Partial Public Class Mullion
        Public ReadOnly Property LocationCurve As Curve
            Get
                Dim lc = TryCast(LocationValue, LocationCurve)
                Return If(lc Is Nothing, Nothing, lc.Curve)
            End Get
        End Property

        Public Property MullionType As MullionType
            Get
                Return TryCast(Doc?.GetElement(TypeId), MullionType)
            End Get
            Set(value As MullionType)
                ChangeTypeId(value.Id)
            End Set
        End Property
    End Class

    Partial Public Class Family
        Public Property FamilyCategory As Category
            Get
                Return If(Doc Is Nothing, Nothing, Doc.Settings.Categories.ById(FamilyCategoryId))
            End Get
            Set(value As Category)
                SetProp("familycategory", If(value Is Nothing, Nothing, value.Id))
            End Set
        End Property

        Public ReadOnly Property FamilyCategoryId As ElementId
            Get
                Return GetProp(Of ElementId)("familycategory", ElementId.InvalidElementId)
            End Get
        End Property

        Public ReadOnly Property FamilyPlacementType As FamilyPlacementType
            Get
                Return CType(GetProp(Of Integer)("placement", FamilyPlacementType.WorkPlaneBased), FamilyPlacementType)
            End Get
        End Property

        Public ReadOnly Property IsInPlace As Boolean
            Get
                Return GetProp(Of Boolean)("inplace", False)
            End Get
        End Property

        Public ReadOnly Property IsEditable As Boolean
            Get
                Return GetProp(Of Boolean)("editable", True)
            End Get
        End Property

        Public ReadOnly Property IsOwnerFamily As Boolean
            Get
                Return GetProp(Of Boolean)("ownerfamily", False)
            End Get
        End Property

        Friend Function SymbolList() As List(Of FamilySymbol)
            Return Doc.Elements.OfType(Of FamilySymbol)().Where(Function(s) s.HostId = Id).ToList()
        End Function

        Public Function GetFamilySymbolIds() As ISet(Of ElementId)
            Return New HashSet(Of ElementId)(SymbolList().Select(Function(s) s.Id))
        End Function

        Public ReadOnly Property Symbols As List(Of ElementId)
            Get
                Return SymbolList().Select(Function(s) s.Id).ToList()
            End Get
        End Property
    End Class

    Partial Public Class FamilySymbol
        Public ReadOnly Property Family As Family
            Get
                Return TryCast(Doc?.GetElement(HostId), Family)
            End Get
        End Property

        Public Overrides ReadOnly Property FamilyName As String
            Get
                Dim f = Family
                Return If(f Is Nothing, MyBase.FamilyName, f.Name)
            End Get
        End Property

        ' Active once activated or placed.
        Public ReadOnly Property IsActive As Boolean
            Get
                Return GetProp(Of Boolean)("active", False) OrElse Doc.Elements.Any(Function(e) TypeOf e Is FamilyInstance AndAlso e.TypeId = Id)
            End Get
        End Property

        Public Sub Activate()
            SetProp("active", True)
        End Sub

        Friend Overrides Function BoundParameter(bip As BuiltInParameter) As Parameter
            Select Case bip
                Case BuiltInParameter.ELEM_FAMILY_PARAM
                    Return MakeBound(bip, StorageType.ElementId, Function() HostId, Nothing)
                Case BuiltInParameter.SYMBOL_FAMILY_NAME_PARAM
                    Return MakeBound(bip, StorageType.String, Function() FamilyName, Nothing)
            End Select
            Return MyBase.BoundParameter(bip)
        End Function
    End Class

    Partial Public Class Group
        ' A group is named after its type.
        Public Overrides Property Name As String
            Get
                Dim t = GroupType
                Return If(t Is Nothing, ElementName, t.Name)
            End Get
            Set(value As String)
                ElementName = value
            End Set
        End Property

        Public ReadOnly Property GroupType As GroupType
            Get
                Return TryCast(Doc?.GetElement(TypeId), GroupType)
            End Get
        End Property

        Public Function GetMemberIds() As IList(Of ElementId)
            Return Doc.Elements.Where(Function(e) e.GroupId = Id).Select(Function(e) e.Id).ToList()
        End Function

        ' The group type an attached detail group belongs to, empty for any other group (a stored value names it).
        Friend Overrides Function BoundParameter(bip As BuiltInParameter) As Parameter
            If bip = BuiltInParameter.GROUP_ATTACHED_PARENT_NAME Then Return MakeBound(bip, StorageType.String, Function() ParamOr(bip, ""), Nothing)
            Return MyBase.BoundParameter(bip)
        End Function

        ' The members stay, freed of the group, which is deleted.
        Public Function UngroupMembers() As ICollection(Of ElementId)
            Dim ids = GetMemberIds()
            For Each m In ids
                Doc.GetElement(m).SetProp("group", Nothing)
            Next
            Doc.Delete(Id)
            Return ids
        End Function
    End Class

    Partial Public Class GroupType
        ' A group type's name is refused when another group type of its kind has it, as the host does.
        Public Overrides Property Name As String
            Get
                Return MyBase.Name
            End Get
            Set(value As String)
                If Doc IsNot Nothing AndAlso Doc.Elements.OfType(Of GroupType)().Any(Function(t) t IsNot Me AndAlso t.FamilyName = FamilyName AndAlso t.Name = value) Then
                    Throw New Autodesk.Revit.Exceptions.ArgumentException("The name is in use: " & value)
                End If
                MyBase.Name = value
            End Set
        End Property

        Public ReadOnly Property Groups As ElementSet
            Get
                Dim s As New ElementSet()
                For Each g In Doc.Elements.OfType(Of Group)().Where(Function(x) x.TypeId = Id)
                    s.Insert(g)
                Next
                Return s
            End Get
        End Property

        Public ReadOnly Property CanBeCopied As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property FamilyName As String
            Get
                Return GetProp(Of String)("family", If(CategoryId = New ElementId(BuiltInCategory.OST_IOSDetailGroups), "Detail Group", "Model Group"))
            End Get
        End Property
    End Class

    Partial Public Class GenericForm
        Public Property Subcategory As Category
            Get
                Return If(Doc Is Nothing, Nothing, Doc.Settings.Categories.ById(GetProp(Of ElementId)("subcategory", ElementId.InvalidElementId)))
            End Get
            Set(value As Category)
                SetProp("subcategory", If(value Is Nothing, Nothing, value.Id))
            End Set
        End Property

        ' Every form has its material (none, stored when first asked for).
        Friend Overrides Function BoundParameter(bip As BuiltInParameter) As Parameter
            If bip = BuiltInParameter.MATERIAL_ID_PARAM Then Return SetParameter(bip, StorageType.ElementId, ElementId.InvalidElementId)
            Return MyBase.BoundParameter(bip)
        End Function

        ' A form is solid unless the model file marks it a void (x.solid=0).
        Public ReadOnly Property IsSolid As Boolean
            Get
                Return GetProp(Of Boolean)("solid", True)
            End Get
        End Property

        ' A form is shown in the model (not view-specific), at the detail levels that its bag does not turn off.
        Public Function GetVisibility() As FamilyElementVisibility
            Return New FamilyElementVisibility(CType(1, FamilyElementVisibilityType)) With {
                .IsShownInCoarse = GetProp(Of Boolean)("coarse", True),
                .IsShownInMedium = GetProp(Of Boolean)("medium", True),
                .IsShownInFine = GetProp(Of Boolean)("fine", True)}
        End Function
    End Class

    Partial Public Class FreeFormElement
        ' A form of the solid in a family document, in the family's category.
        Public Shared Function Create(document As Document, geometry As Solid) As FreeFormElement
            Dim f As New FreeFormElement()
            f.Doc = document
            Dim owner = document.OwnerFamily
            If owner IsNot Nothing Then f.CategoryId = owner.FamilyCategoryId
            Return document.AddElement(f)
        End Function
    End Class

    Partial Public Class FamilyElementVisibility
        Public ReadOnly Property VisibilityType As FamilyElementVisibilityType
        Public Property IsShownInCoarse As Boolean = True
        Public Property IsShownInMedium As Boolean = True
        Public Property IsShownInFine As Boolean = True

        Public Sub New(type As FamilyElementVisibilityType)
            VisibilityType = type
        End Sub
    End Class

    Partial Public Class Element
        ' The design option that the element belongs to, as the model holds it (x.designoption).
        Public ReadOnly Property DesignOption As DesignOption
            Get
                Return TryCast(Doc?.GetElement(GetProp(Of ElementId)("designoption", ElementId.InvalidElementId)), DesignOption)
            End Get
        End Property
    End Class

    Partial Public Class DesignOption
        Public ReadOnly Property IsPrimary As Boolean
            Get
                Return GetProp(Of Boolean)("primary", False)
            End Get
        End Property
    End Class

    Partial Public Class ImportInstance
        Public ReadOnly Property IsLinked As Boolean
            Get
                Return GetProp(Of Boolean)("linked", False)
            End Get
        End Property
    End Class

End Namespace
