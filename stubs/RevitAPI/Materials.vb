' Plain stand-in for the host API's materials and their assets (Material, PropertySetElement, StructuralAsset,
' ThermalAsset, AppearanceAssetElement, Visual.Asset and its properties, Document.Paint/IsPainted/GetPaintedMaterial,
' Application.GetAssets), written from the plug-in's calls. A material keeps its graphics and asset ids in its bag
' ("color", "transparency", "shininess", "smoothness", "class", "renderappearance", "cutfg"/"cutbg"/"surffg"/"surfbg"
' pattern ids and their "...color" colors, "appearance"/"structural"/"thermal" asset ids). Assets are values: their
' elements keep each property as "asset.<name>" in the bag and hand out copies; setting a copy's values changes the
' element only when it is given back (Create, SetRenderingAsset).
' Painting is kept per element ("paint" = material id in the painted element's bag), whichever face is named.
Namespace Autodesk.Revit.DB

    Partial Public Class Material
        Public Shared Function Create(document As Document, name As String) As ElementId
            If document.Elements.OfType(Of Material)().Any(Function(m) m.Name = name) Then Throw New ArgumentException("A material of this name exists: " & name)
            Dim mat = document.AddElement(New Material() With {.ElementName = name, .CategoryId = New ElementId(BuiltInCategory.OST_Materials)})
            ' With the identity parameters (text) that the plug-in reads and writes by name, empty.
            For Each bip In {BuiltInParameter.ALL_MODEL_MARK, BuiltInParameter.ALL_MODEL_INSTANCE_COMMENTS}
                mat.PutParameter(document.GetDefinition(bip), StorageType.String, "", False)
            Next
            For Each n In {"Description", "Model", "Manufacturer", "Keynote", "URL"}
                mat.PutParameter(document.GetDefinition(n), StorageType.String, "", False)
            Next
            Return mat.Id
        End Function

        Private Function IdProp(key As String) As ElementId
            Return GetProp(Of ElementId)(key, ElementId.InvalidElementId)
        End Function

        Private Sub SetIdProp(key As String, id As ElementId)
            SetProp(key, If(id Is Nothing OrElse id = ElementId.InvalidElementId, Nothing, id))
        End Sub

        Public Property Color As Color
            Get
                Return Bag.ColorIn("color")
            End Get
            Set(value As Color)
                SetProp("color", value)
            End Set
        End Property

        Public Property Transparency As Integer
            Get
                Return GetProp(Of Integer)("transparency", 0)
            End Get
            Set(value As Integer)
                ' Any integer is kept here, while the host accepts only 0 to 100 and throws for
                ' other values.
                SetProp("transparency", value)
            End Set
        End Property

        Public Property Shininess As Integer
            Get
                Return GetProp(Of Integer)("shininess", 0)
            End Get
            Set(value As Integer)
                ' Any integer is kept here, while the host accepts only 0 to 128.
                SetProp("shininess", value)
            End Set
        End Property

        Public Property Smoothness As Integer
            Get
                Return GetProp(Of Integer)("smoothness", 0)
            End Get
            Set(value As Integer)
                ' Any integer is kept here, while the host accepts only 0 to 100.
                SetProp("smoothness", value)
            End Set
        End Property

        Public Property MaterialClass As String
            Get
                Return GetProp(Of String)("class", "")
            End Get
            Set(value As String)
                SetProp("class", value)
            End Set
        End Property

        Public Property UseRenderAppearanceForShading As Boolean
            Get
                Return GetProp(Of Boolean)("renderappearance", False)
            End Get
            Set(value As Boolean)
                SetProp("renderappearance", value)
            End Set
        End Property

        Public Property CutForegroundPatternId As ElementId
            Get
                Return IdProp("cutfg")
            End Get
            Set(value As ElementId)
                SetIdProp("cutfg", value)
            End Set
        End Property

        Public Property CutBackgroundPatternId As ElementId
            Get
                Return IdProp("cutbg")
            End Get
            Set(value As ElementId)
                SetIdProp("cutbg", value)
            End Set
        End Property

        Public Property SurfaceForegroundPatternId As ElementId
            Get
                Return IdProp("surffg")
            End Get
            Set(value As ElementId)
                SetIdProp("surffg", value)
            End Set
        End Property

        Public Property SurfaceBackgroundPatternId As ElementId
            Get
                Return IdProp("surfbg")
            End Get
            Set(value As ElementId)
                SetIdProp("surfbg", value)
            End Set
        End Property

        Public Property CutForegroundPatternColor As Color
            Get
                Return Bag.ColorIn("cutfgcolor")
            End Get
            Set(value As Color)
                SetProp("cutfgcolor", value)
            End Set
        End Property

        Public Property CutBackgroundPatternColor As Color
            Get
                Return Bag.ColorIn("cutbgcolor")
            End Get
            Set(value As Color)
                SetProp("cutbgcolor", value)
            End Set
        End Property

        Public Property SurfaceForegroundPatternColor As Color
            Get
                Return Bag.ColorIn("surffgcolor")
            End Get
            Set(value As Color)
                SetProp("surffgcolor", value)
            End Set
        End Property

        Public Property SurfaceBackgroundPatternColor As Color
            Get
                Return Bag.ColorIn("surfbgcolor")
            End Get
            Set(value As Color)
                SetProp("surfbgcolor", value)
            End Set
        End Property

        Public Property AppearanceAssetId As ElementId
            Get
                Return IdProp("appearance")
            End Get
            Set(value As ElementId)
                SetIdProp("appearance", value)
            End Set
        End Property

        Public Property StructuralAssetId As ElementId
            Get
                Return IdProp("structural")
            End Get
            Set(value As ElementId)
                SetIdProp("structural", value)
            End Set
        End Property

        Public Property ThermalAssetId As ElementId
            Get
                Return IdProp("thermal")
            End Get
            Set(value As ElementId)
                SetIdProp("thermal", value)
            End Set
        End Property

        Public Sub SetMaterialAspectByPropertySet(aspect As MaterialAspect, propertySetId As ElementId)
            If aspect = MaterialAspect.Structural Then StructuralAssetId = propertySetId Else ThermalAssetId = propertySetId
        End Sub
    End Class

    Public Enum StructuralBehavior
        Isotropic
        Orthotropic
        TransverseIsotropic
    End Enum

    Public Enum ThermalMaterialType
        Undefined
        Solid
        Liquid
        Gas
    End Enum

    ' The physical values of a material (a value: PropertySetElement keeps a copy of each property).
    Partial Public Class StructuralAsset
        Public Property Name As String = ""
        Public Property StructuralAssetClass As StructuralAssetClass
        Public Property SubClass As String = ""
        Public Property Behavior As StructuralBehavior
        Public Property Density As Double
        Public Property Lightweight As Boolean
        Public Property PoissonRatio As XYZ = XYZ.Zero
        Public Property ShearModulus As XYZ = XYZ.Zero
        Public Property YoungModulus As XYZ = XYZ.Zero
        Public Property ThermalExpansionCoefficient As XYZ = XYZ.Zero
        Public Property ConcreteBendingReinforcement As Double
        Public Property ConcreteCompression As Double
        Public Property ConcreteShearReinforcement As Double
        Public Property ConcreteShearStrengthReduction As Double
        Public Property MetalReductionFactor As Double
        Public Property MetalResistanceCalculationStrength As Double
        Public Property MinimumTensileStrength As Double
        Public Property MinimumYieldStress As Double
        Public Property WoodBendingStrength As Double
        Public Property WoodGrade As String = ""
        Public Property WoodParallelCompressionStrength As Double
        Public Property WoodParallelShearStrength As Double
        Public Property WoodPerpendicularCompressionStrength As Double
        Public Property WoodPerpendicularShearStrength As Double
        Public Property WoodSpecies As String = ""

        Friend Sub New()
        End Sub
    End Class

    Partial Public Class ThermalAsset
        Public Property Name As String = ""
        Public Property Behavior As StructuralBehavior
        Public Property ThermalMaterialType As ThermalMaterialType
        Public Property Compressibility As Double
        Public Property Density As Double
        Public Property ElectricalResistivity As Double
        Public Property Emissivity As Double
        Public Property GasViscosity As Double
        Public Property LiquidViscosity As Double
        Public Property Permeability As Double
        Public Property Porosity As Double
        Public Property Reflectivity As Double
        Public Property SpecificHeat As Double
        Public Property SpecificHeatOfVaporization As Double
        Public Property ThermalConductivity As Double
        Public Property TransmitsLight As Boolean
        Public Property VaporPressure As Double

        Friend Sub New()
        End Sub
    End Class

    ' Holds a structural or thermal asset ("aspect" = "Structural"/"Thermal"); its name is the asset's name.
    Partial Public Class PropertySetElement
        Public Shared Function Create(document As Document, structuralAsset As StructuralAsset) As PropertySetElement
            Return Make(document, structuralAsset, MaterialAspect.Structural)
        End Function

        Public Shared Function Create(document As Document, thermalAsset As ThermalAsset) As PropertySetElement
            Return Make(document, thermalAsset, MaterialAspect.Thermal)
        End Function

        Private Shared Function Make(document As Document, asset As Object, aspect As MaterialAspect) As PropertySetElement
            Dim e = document.AddElement(New PropertySetElement())
            e.SetProp("aspect", aspect.ToString())
            e.Store(asset)
            Return e
        End Function

        Private Sub Store(asset As Object)
            For Each p In asset.GetType().GetProperties()
                Dim v = p.GetValue(asset)
                If p.Name = "Name" Then Name = CStr(v) : Continue For
                SetProp("asset." & p.Name, If(TypeOf v Is [Enum], CInt(v), v))
            Next
        End Sub

        Private Function Load(Of T)() As T
            Dim asset = DirectCast(Activator.CreateInstance(GetType(T), True), T)
            For Each p In GetType(T).GetProperties()
                Dim v = If(p.Name = "Name", Name, GetProp("asset." & p.Name))
                If v IsNot Nothing Then p.SetValue(asset, If(p.PropertyType.IsEnum, [Enum].ToObject(p.PropertyType, v), v))
            Next
            Return asset
        End Function

        Public Function GetStructuralAsset() As StructuralAsset
            Return If(GetProp(Of String)("aspect", "") = "Structural", Load(Of StructuralAsset)(), Nothing)
        End Function

        Public Function GetThermalAsset() As ThermalAsset
            Return If(GetProp(Of String)("aspect", "") = "Thermal", Load(Of ThermalAsset)(), Nothing)
        End Function
    End Class

    ' The rendering asset of a material; its properties are kept as "asset.<name>", its own name as "assetname".
    Partial Public Class AppearanceAssetElement
        Public Shared Function Create(document As Document, name As String, asset As Visual.Asset) As AppearanceAssetElement
            If GetAppearanceAssetElementByName(document, name) IsNot Nothing Then Throw New ArgumentException("An appearance asset of this name exists: " & name)
            Dim e = document.AddElement(New AppearanceAssetElement() With {.ElementName = name})
            e.SetRenderingAsset(asset)
            Return e
        End Function

        Public Shared Function GetAppearanceAssetElementByName(document As Document, name As String) As AppearanceAssetElement
            Return document.Elements.OfType(Of AppearanceAssetElement)().FirstOrDefault(Function(e) e.Name = name)
        End Function

        Public Function GetRenderingAsset() As Visual.Asset
            Dim a As New Visual.Asset(GetProp(Of String)("assetname", Name), GetProp(Of String)("library", ""))
            For Each kv In Bag.Where(Function(x) x.Key.StartsWith("asset."))
                a.Add(Visual.AssetProperty.Of(kv.Key.Substring(6), kv.Value))
            Next
            Return a
        End Function

        Public Sub SetRenderingAsset(asset As Visual.Asset)
            For Each k In Bag.Keys.Where(Function(x) x.StartsWith("asset.")).ToList()
                Bag.Remove(k)
            Next
            SetProp("assetname", asset.Name)
            SetProp("library", asset.LibraryName)
            ' Only properties with a stored value are kept: booleans, integers, doubles,
            ' three-number arrays and strings. Enumerations, floats, lists, references, nested
            ' assets and the other kinds are dropped here, unlike the host, whose asset keeps them
            ' all.
            For i = 0 To asset.Size - 1
                Dim v = asset.Item(i).StoredValue
                If v IsNot Nothing Then SetProp("asset." & asset.Item(i).Name, v)
            Next
        End Sub
    End Class

    ' A list of numbers, as asset properties hand them out.
    Public Class DoubleArray
        Implements IEnumerable(Of Double)
        Private ReadOnly values As List(Of Double)

        Friend Sub New(values As IEnumerable(Of Double))
            Me.values = values.ToList()
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As Double
            Get
                Return values(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Double) Implements IEnumerable(Of Double).GetEnumerator
            Return values.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return values.GetEnumerator()
        End Function
    End Class

    Partial Public Class Document
        Public Sub Paint(elementId As ElementId, face As Face, materialId As ElementId)
            ' The face is ignored. The material is recorded for the whole element, so painting one
            ' face here counts as painting every face. The host paints only the given face.
            GetElement(elementId).SetProp("paint", materialId)
        End Sub

        Public Function IsPainted(elementId As ElementId, face As Face) As Boolean
            Dim e = GetElement(elementId)
            ' Any face of an element painted once reads as painted here, since the face argument
            ' is ignored.
            Return e IsNot Nothing AndAlso TypeOf e.GetProp("paint") Is ElementId
        End Function

        Public Function GetPaintedMaterial(elementId As ElementId, face As Face) As ElementId
            Dim e = GetElement(elementId)
            ' The same material is returned for every face, whichever face is passed.
            Return If(e Is Nothing, ElementId.InvalidElementId, e.GetProp(Of ElementId)("paint", ElementId.InvalidElementId))
        End Function
    End Class

End Namespace

Namespace Autodesk.Revit.DB.Visual

    Public Enum AssetPropertyType
        Asset
        [Boolean]
        Double1
        Double2
        Double3
        Double4
        Double44
        Enumeration
        Float
        Float3
        [Integer]
        List
        Longlong
        Reference
        [String]
        Time
        ULonglong
    End Enum

    ' A named value of an asset; the kinds that the model file can keep are made from their stored values.
    Partial Public Class AssetProperty
        Public ReadOnly Property Name As String
        Public ReadOnly Property Type As AssetPropertyType

        Friend Sub New(name As String, type As AssetPropertyType)
            Me.Name = name
            Me.Type = type
        End Sub

        Public Function GetAllConnectedProperties() As IList(Of AssetProperty)
            ' Always empty here, so no connected asset (such as a texture) is ever found. The host
            ' lists the assets attached to the property.
            Return New List(Of AssetProperty)
        End Function

        Friend Overridable ReadOnly Property StoredValue As Object
            Get
                Return Nothing
            End Get
        End Property

        Friend Shared Function [Of](name As String, v As Object) As AssetProperty
            If TypeOf v Is Boolean Then Return New AssetPropertyBoolean(name, CBool(v))
            If TypeOf v Is Integer Then Return New AssetPropertyInteger(name, CInt(v))
            If TypeOf v Is Double Then Return New AssetPropertyDouble(name, CDbl(v))
            If TypeOf v Is XYZ Then Return New AssetPropertyDoubleArray3d(name, DirectCast(v, XYZ))
            Return New AssetPropertyString(name, CStr(v))
        End Function
    End Class

    Partial Public Class Asset : Inherits AssetProperty
        Public ReadOnly Property LibraryName As String
        Private ReadOnly items As New List(Of AssetProperty)

        Friend Sub New(name As String, libraryName As String)
            MyBase.New(name, AssetPropertyType.Asset)
            Me.LibraryName = libraryName
        End Sub

        Public ReadOnly Property AssetType As AssetType
            Get
                ' Fixed at Appearance for every asset here, while the host reports each asset's
                ' own type.
                Return AssetType.Appearance
            End Get
        End Property

        Public ReadOnly Property Size As Integer
            Get
                Return items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As AssetProperty
            Get
                Return items(index)
            End Get
        End Property

        Public Function FindByName(name As String) As AssetProperty
            Return items.FirstOrDefault(Function(p) p.Name = name)
        End Function

        Friend Sub Add(p As AssetProperty)
            items.Add(p)
        End Sub
    End Class

    Partial Public Class AssetPropertyString
        Public ReadOnly Property Value As String

        Friend Sub New(name As String, value As String)
            MyBase.New(name, AssetPropertyType.String)
            Me.Value = value
        End Sub

        Friend Overrides ReadOnly Property StoredValue As Object
            Get
                Return Value
            End Get
        End Property
    End Class

    Public Class AssetPropertyBoolean : Inherits AssetProperty
        Public ReadOnly Property Value As Boolean

        Friend Sub New(name As String, value As Boolean)
            MyBase.New(name, AssetPropertyType.Boolean)
            Me.Value = value
        End Sub

        Friend Overrides ReadOnly Property StoredValue As Object
            Get
                Return Value
            End Get
        End Property
    End Class

    Public Class AssetPropertyInteger : Inherits AssetProperty
        Public ReadOnly Property Value As Integer

        Friend Sub New(name As String, value As Integer)
            MyBase.New(name, AssetPropertyType.Integer)
            Me.Value = value
        End Sub

        Friend Overrides ReadOnly Property StoredValue As Object
            Get
                Return Value
            End Get
        End Property
    End Class

    Public Class AssetPropertyDouble : Inherits AssetProperty
        Public ReadOnly Property Value As Double

        Friend Sub New(name As String, value As Double)
            MyBase.New(name, AssetPropertyType.Double1)
            Me.Value = value
        End Sub

        Friend Overrides ReadOnly Property StoredValue As Object
            Get
                Return Value
            End Get
        End Property
    End Class

    Public Class AssetPropertyDoubleArray3d : Inherits AssetProperty
        Private ReadOnly v As XYZ

        Friend Sub New(name As String, value As XYZ)
            MyBase.New(name, AssetPropertyType.Double3)
            v = value
        End Sub

        Public Function GetValueAsDoubles() As DoubleArray
            Return New DoubleArray({v.X, v.Y, v.Z})
        End Function

        Friend Overrides ReadOnly Property StoredValue As Object
            Get
                Return v
            End Get
        End Property
    End Class

    ' Kinds that the model file cannot keep: the plug-in reads them, nothing here makes them.
    Public Class AssetPropertyDoubleArray2d : Inherits AssetProperty
        Public ReadOnly Property Value As DoubleArray

        Friend Sub New(name As String, value As DoubleArray)
            MyBase.New(name, AssetPropertyType.Double2)
            Me.Value = value
        End Sub
    End Class

    Public Class AssetPropertyDoubleArray4d : Inherits AssetProperty
        Private ReadOnly v As DoubleArray

        Friend Sub New(name As String, value As DoubleArray)
            MyBase.New(name, AssetPropertyType.Double4)
            v = value
        End Sub

        Public Function GetValueAsDoubles() As DoubleArray
            Return v
        End Function
    End Class

    Public Class AssetPropertyDoubleMatrix44 : Inherits AssetProperty
        Public ReadOnly Property Value As DoubleArray

        Friend Sub New(name As String, value As DoubleArray)
            MyBase.New(name, AssetPropertyType.Double44)
            Me.Value = value
        End Sub
    End Class

    Public Class AssetPropertyEnum : Inherits AssetProperty
        Public ReadOnly Property Value As Integer

        Friend Sub New(name As String, value As Integer)
            MyBase.New(name, AssetPropertyType.Enumeration)
            Me.Value = value
        End Sub
    End Class

    Public Class AssetPropertyFloat : Inherits AssetProperty
        Public ReadOnly Property Value As Single

        Friend Sub New(name As String, value As Single)
            MyBase.New(name, AssetPropertyType.Float)
            Me.Value = value
        End Sub
    End Class

    Public Class AssetPropertyFloatArray : Inherits AssetProperty
        Private ReadOnly v As IList(Of Single)

        Friend Sub New(name As String, value As IList(Of Single))
            MyBase.New(name, AssetPropertyType.Float3)
            v = value
        End Sub

        Public Function GetValue() As IList(Of Single)
            Return v
        End Function
    End Class

    Public Class AssetPropertyInt64 : Inherits AssetProperty
        Public ReadOnly Property Value As Long

        Friend Sub New(name As String, value As Long)
            MyBase.New(name, AssetPropertyType.Longlong)
            Me.Value = value
        End Sub
    End Class

    Public Class AssetPropertyUInt64 : Inherits AssetProperty
        Public ReadOnly Property Value As ULong

        Friend Sub New(name As String, value As ULong)
            MyBase.New(name, AssetPropertyType.ULonglong)
            Me.Value = value
        End Sub
    End Class

    Public Class AssetPropertyTime : Inherits AssetProperty
        Public ReadOnly Property Value As Date

        Friend Sub New(name As String, value As Date)
            MyBase.New(name, AssetPropertyType.Time)
            Me.Value = value
        End Sub
    End Class

    Public Class AssetPropertyList : Inherits AssetProperty
        Private ReadOnly v As IList(Of AssetProperty)

        Friend Sub New(name As String, value As IList(Of AssetProperty))
            MyBase.New(name, AssetPropertyType.List)
            v = value
        End Sub

        Public Function GetValue() As IList(Of AssetProperty)
            Return v
        End Function
    End Class

    Public Class AssetPropertyReference : Inherits AssetProperty
        Friend Sub New(name As String)
            MyBase.New(name, AssetPropertyType.Reference)
        End Sub
    End Class

End Namespace

Namespace Autodesk.Revit.ApplicationServices
    Partial Public Class Application
        ' The stand-in has no asset library.
        Public Function GetAssets(assetType As DB.Visual.AssetType) As IList(Of DB.Visual.Asset)
            Return New List(Of DB.Visual.Asset)
        End Function
    End Class
End Namespace
