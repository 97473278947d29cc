' Plain stand-in for the host API's element types and their data (ElementType.Duplicate, HostObjAttributes, WallType,
' FloorType, CompoundStructure, CompoundStructureLayer, DimensionType, FilledRegionType) and the document's MEP,
' structural and energy settings elements, written from the plug-in's calls. Type data lives in the bag: "layers"
' ("function width materialid capflag;..." exterior first), "shell.Exterior"/"shell.Interior" (shell layer counts),
' "kind" (WallKind), "foundation", "styletype", "units" (unit type id),
' "fgcolor"/"bgcolor" (Colors), "fgpattern"/"bgpattern" (ids); a wall type's function is its FUNCTION_PARAM, its width
' its layers' (else its WALL_ATTR_WIDTH_PARAM). A compound structure is a value: the type hands out a
' copy and takes it back with SetCompoundStructure.
Namespace Autodesk.Revit.DB

    Partial Public Class ElementType
        ' A copy of the type with its parameters and data, under a new name.
        Public Overridable Function Duplicate(name As String) As ElementType
            ' The host needs an open transaction to duplicate a type and throws without one; this
            ' copy is made without that check.
            If Doc.Elements.OfType(Of ElementType)().Any(Function(t) t.GetType() Is [GetType]() AndAlso t.FamilyName = FamilyName AndAlso t.Name = name) Then
                Throw New ArgumentException("A type of this name exists: " & name)
            End If
            Dim copy = CopyOf(Me, Doc)
            copy.ElementName = name
            Return DirectCast(copy, ElementType)
        End Function

        ' Previews are images the stand-in does not draw.
        Public Function GetPreviewImage(size As Drawing.Size) As Drawing.Bitmap
            Return Nothing
        End Function
    End Class

    Partial Public Class CompoundStructureLayer
        Public Property Width As Double
        Public Property [Function] As MaterialFunctionAssignment
        Public Property MaterialId As ElementId = ElementId.InvalidElementId
        Public Property LayerCapFlag As Boolean = True
        Public Property LayerId As Integer = -1

        Public Sub New(width As Double, [function] As MaterialFunctionAssignment, materialId As ElementId)
            Me.Width = width
            Me.Function = [function]
            Me.MaterialId = materialId
        End Sub

        Friend Function Copy(id As Integer) As CompoundStructureLayer
            Return New CompoundStructureLayer(Width, [Function], MaterialId) With {.LayerCapFlag = LayerCapFlag, .LayerId = id}
        End Function
    End Class

    ' Layers from the exterior to the interior; the shells are the outer layers on each side, the core lies between.
    Partial Public Class CompoundStructure
        Private layers As New List(Of CompoundStructureLayer)
        Private exteriorShell, interiorShell As Integer

        Public Function GetLayers() As IList(Of CompoundStructureLayer)
            Return layers.Select(Function(l, i) l.Copy(i)).ToList()
        End Function

        Public Sub SetLayers(layers As IList(Of CompoundStructureLayer))
            Me.layers = layers.Select(Function(l, i) l.Copy(i)).ToList()
            exteriorShell = Math.Min(exteriorShell, Me.layers.Count)
            interiorShell = Math.Min(interiorShell, Me.layers.Count - exteriorShell)
        End Sub

        Public Function GetNumberOfShellLayers(shellLayerType As ShellLayerType) As Integer
            Return If(shellLayerType = ShellLayerType.Exterior, exteriorShell, interiorShell)
        End Function

        Public Sub SetNumberOfShellLayers(shellLayerType As ShellLayerType, numLayers As Integer)
            If numLayers < 0 OrElse numLayers > layers.Count Then Throw New ArgumentOutOfRangeException(NameOf(numLayers))
            If shellLayerType = ShellLayerType.Exterior Then exteriorShell = numLayers Else interiorShell = numLayers
        End Sub

        Public Function GetFirstCoreLayerIndex() As Integer
            Return exteriorShell
        End Function

        Public Function GetLastCoreLayerIndex() As Integer
            Return layers.Count - 1 - interiorShell
        End Function

        Public Function IsCoreLayer(layerIdx As Integer) As Boolean
            Return layerIdx >= GetFirstCoreLayerIndex() AndAlso layerIdx <= GetLastCoreLayerIndex()
        End Function

        Public Function GetLayerWidth(layerIdx As Integer) As Double
            Return layers(layerIdx).Width
        End Function

        Public Function GetMaterialId(layerIdx As Integer) As ElementId
            Return layers(layerIdx).MaterialId
        End Function

        Public Function GetWidth() As Double
            Return layers.Sum(Function(l) l.Width)
        End Function

        ' Valid when there are layers, the shells do not overlap, and only membranes are without thickness.
        Public Function IsValid(document As Document, ByRef errMap As IDictionary(Of Integer, CompoundStructureError), ByRef twoLayerErrorsMap As IDictionary(Of Integer, Integer)) As Boolean
            ' The host checks far more and reports distinct error kinds. Here each faulty layer is
            ' filed as InvalidLayerOrder, and so is a fault of the whole structure, under key -1.
            ' twoLayerErrorsMap always comes back empty.
            errMap = New Dictionary(Of Integer, CompoundStructureError)
            twoLayerErrorsMap = New Dictionary(Of Integer, Integer)
            For i = 0 To layers.Count - 1
                Dim l = layers(i)
                If l.Width < 0 OrElse (l.Width = 0 AndAlso l.Function <> MaterialFunctionAssignment.Membrane) Then errMap(i) = CompoundStructureError.InvalidLayerOrder
            Next
            If layers.Count = 0 OrElse exteriorShell + interiorShell > layers.Count Then errMap(-1) = CompoundStructureError.InvalidLayerOrder
            Return errMap.Count = 0
        End Function

        Friend Function Text() As String
            Return String.Join(";", layers.Select(Function(l) CInt(l.Function) & " " & ModelFile.Num(l.Width) & " " & l.MaterialId.IntegerValue & " " & If(l.LayerCapFlag, 1, 0)))
        End Function

        Friend Shared Function Read(text As String, exterior As Integer, interior As Integer) As CompoundStructure
            Dim cs As New CompoundStructure()
            cs.layers = text.Split({";"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) ModelFile.Nums(s)).
                Select(Function(n, i) New CompoundStructureLayer(n(1), CType(CInt(n(0)), MaterialFunctionAssignment), New ElementId(CInt(n(2)))) With {
                    .LayerCapFlag = n(3) <> 0, .LayerId = i}).ToList()
            cs.exteriorShell = exterior
            cs.interiorShell = interior
            Return cs
        End Function
    End Class

    Partial Public Class HostObjAttributes
        ' A copy of the type's layers, or Nothing when it has none (a curtain wall type).
        Public Function GetCompoundStructure() As CompoundStructure
            Dim t = GetProp(Of String)("layers", Nothing)
            If t Is Nothing Then Return Nothing
            Return CompoundStructure.Read(t, GetProp(Of Integer)("shell.Exterior", 0), GetProp(Of Integer)("shell.Interior", 0))
        End Function

        ''' <summary>
        ''' The host rejects an invalid structure, needs an open transaction, and throws
        ''' ArgumentNullException on Nothing. This stores the layers and shell counts unchecked, and
        ''' Nothing fails with a NullReferenceException.
        ''' </summary>
        Public Sub SetCompoundStructure(compoundStructure As CompoundStructure)
            SetProp("layers", compoundStructure.Text())
            SetProp("shell.Exterior", compoundStructure.GetNumberOfShellLayers(ShellLayerType.Exterior))
            SetProp("shell.Interior", compoundStructure.GetNumberOfShellLayers(ShellLayerType.Interior))
        End Sub
    End Class

    Partial Public Class WallType
        Public ReadOnly Property Kind As WallKind
            Get
                Return CType(GetProp(Of Integer)("kind", WallKind.Basic), WallKind)
            End Get
        End Property

        ' Its kind's system family, as the host names it ("Basic Wall", "Curtain Wall", "Stacked Wall").
        Public Overrides ReadOnly Property FamilyName As String
            Get
                Return Kind.ToString() & " Wall"
            End Get
        End Property

        Public Property [Function] As WallFunction
            Get
                Return CType(ParamOr(BuiltInParameter.FUNCTION_PARAM, CInt(WallFunction.Exterior)), WallFunction)
            End Get
            Set(value As WallFunction)
                SetParameter(BuiltInParameter.FUNCTION_PARAM, StorageType.Integer, CInt(value))
            End Set
        End Property

        ' The thickness of its layers, else its stored WALL_ATTR_WIDTH_PARAM.
        Public ReadOnly Property Width As Double
            Get
                Dim cs = GetCompoundStructure()
                Return If(cs IsNot Nothing, cs.GetWidth(), ParamOr(BuiltInParameter.WALL_ATTR_WIDTH_PARAM, 0.0))
            End Get
        End Property

        Friend Overrides Function BoundParameter(bip As BuiltInParameter) As Parameter
            Select Case bip
                Case BuiltInParameter.WALL_ATTR_WIDTH_PARAM : Return MakeBound(bip, StorageType.Double, Function() Width, Nothing)
                Case BuiltInParameter.SYMBOL_FAMILY_NAME_PARAM : Return MakeBound(bip, StorageType.String, Function() FamilyName, Nothing)
                Case BuiltInParameter.STRUCTURAL_MATERIAL_PARAM
                    ' The material of its first core layer of structure, else none.
                    Return MakeBound(bip, StorageType.ElementId, Function()
                                                                     Dim cs = GetCompoundStructure()
                                                                     Dim l = cs?.GetLayers().FirstOrDefault(Function(x) cs.IsCoreLayer(x.LayerId) AndAlso x.Function = MaterialFunctionAssignment.Structure)
                                                                     Return If(l Is Nothing, ElementId.InvalidElementId, l.MaterialId)
                                                                 End Function, Nothing)
                Case BuiltInParameter.FUNCTION_PARAM : Return MakeBound(bip, StorageType.Integer, Function() CInt([Function]), Function(v)
                                                                                                                                       [Function] = CType(v, WallFunction)
                                                                                                                                       Return True
                                                                                                                                   End Function)
            End Select
            Return MyBase.BoundParameter(bip)
        End Function
    End Class

    Partial Public Class FloorType
        Public ReadOnly Property IsFoundationSlab As Boolean
            Get
                Return GetProp(Of Boolean)("foundation", False)
            End Get
        End Property
    End Class

    Partial Public Class DimensionType
        Public ReadOnly Property StyleType As DimensionStyleType
            Get
                Return CType(GetProp(Of Integer)("styletype", DimensionStyleType.Linear), DimensionStyleType)
            End Get
        End Property

        ' The project's units unless the type names its own ("units").
        Public Function GetUnitsFormatOptions() As FormatOptions
            Dim u = GetProp(Of String)("units", Nothing)
            Return If(u Is Nothing, New FormatOptions(), New FormatOptions(New ForgeTypeId(u)))
        End Function
    End Class

    Partial Public Class FilledRegionType
        Public Property ForegroundPatternColor As Color
            Get
                Return Bag.ColorIn("fgcolor")
            End Get
            Set(value As Color)
                SetProp("fgcolor", value)
            End Set
        End Property

        Public Property BackgroundPatternColor As Color
            Get
                Return Bag.ColorIn("bgcolor")
            End Get
            Set(value As Color)
                SetProp("bgcolor", value)
            End Set
        End Property

        Public Property ForegroundPatternId As ElementId
            Get
                Return GetProp(Of ElementId)("fgpattern", ElementId.InvalidElementId)
            End Get
            Set(value As ElementId)
                SetProp("fgpattern", value)
            End Set
        End Property

        Public Property BackgroundPatternId As ElementId
            Get
                Return GetProp(Of ElementId)("bgpattern", ElementId.InvalidElementId)
            End Get
            Set(value As ElementId)
                SetProp("bgpattern", value)
            End Set
        End Property

        ' What the host gives every filled region type: its foreground pattern, shown unless set otherwise, and type
        ' comments, empty unless set.
        Friend Overrides Function BoundParameter(bip As BuiltInParameter) As Parameter
            Select Case bip
                Case BuiltInParameter.FILLED_REGION_FOREGROUND_PATTERN_ID : Return MakeBound(bip, StorageType.ElementId, Function() ForegroundPatternId, Function(v)
                                                                                                                                                          ForegroundPatternId = DirectCast(v, ElementId)
                                                                                                                                                          Return True
                                                                                                                                                      End Function)
                Case BuiltInParameter.FILLED_REGION_FOREGROUND_PATTERN_VISIBLE : Return SetParameter(bip, StorageType.Integer, 1)
                Case BuiltInParameter.ALL_MODEL_TYPE_COMMENTS : Return SetParameter(bip, StorageType.String, "")
            End Select
            Return MyBase.BoundParameter(bip)
        End Function
    End Class

    Partial Public Class TextNoteType
        ' LEADER_LINE_COMPOUND_STYLE, which the host gives every text type: 0 unless set.
        Friend Overrides Function BoundParameter(bip As BuiltInParameter) As Parameter
            If bip = BuiltInParameter.LEADER_LINE_COMPOUND_STYLE Then Return SetParameter(bip, StorageType.Integer, 0)
            Return MyBase.BoundParameter(bip)
        End Function
    End Class

    ' The settings elements each document has one of: the one in the document, else a new one added to it.
    Friend Module SettingsElements
        Friend Function SettingsElement(Of T As Element)(doc As Document) As T
            Dim e = doc.Elements.OfType(Of T)().FirstOrDefault()
            If e Is Nothing Then e = doc.AddElement(DirectCast(Activator.CreateInstance(GetType(T), True), T))
            Return e
        End Function
    End Module

    Partial Public Class EnergyDataSettings
        Public Shared Function GetFromDocument(document As Document) As EnergyDataSettings
            Return SettingsElement(Of EnergyDataSettings)(document)
        End Function
    End Class

End Namespace

Namespace Autodesk.Revit.DB.Mechanical
    Partial Public Class DuctSettings
        Public Shared Function GetDuctSettings(document As Document) As DuctSettings
            Return SettingsElement(Of DuctSettings)(document)
        End Function

        ' No calculation server is registered here.
        Public Function GetPressLossCalculationServerInfo() As MEPCalculationServerInfo
            Return New MEPCalculationServerInfo()
        End Function

        Public Function GetSpecificFittingAngles() As IList(Of Double)
            Return If(TryCast(GetProp("angles"), String), "").Split({" "c}, StringSplitOptions.RemoveEmptyEntries).
                Select(Function(s) Double.Parse(s, CultureInfo.InvariantCulture)).ToList()
        End Function
    End Class

    ''' <summary>
    ''' The host's class describes the calculation server; this one is empty.
    ''' </summary>
    Public Class MEPCalculationServerInfo
    End Class

    ' Duct sizes by shape; the stand-in's documents list none.
    Partial Public Class DuctSizeSettings
        Public Shared Function GetDuctSizeSettings(document As Document) As DuctSizeSettings
            Return SettingsElement(Of DuctSizeSettings)(document)
        End Function

        ''' <summary>
        ''' The host returns the sizes defined for the shape; here it is always Nothing, and
        ''' GetSizeCount below is always 0.
        ''' </summary>
        Default Public ReadOnly Property Item(shape As DuctShape) As DuctSizes
            Get
                Return Nothing
            End Get
        End Property

        Public Function GetSizeCount(shape As DuctShape) As Integer
            Return 0
        End Function

        Public Function GetDuctSizeSettingIterator() As DuctSizeSettingIterator
            ' Always an empty iterator here, where the host's walks the sizes of each shape.
            Return New DuctSizeSettingIterator({})
        End Function
    End Class

    Public Class DuctSizes
        Public Function GetDuctSizeIterator() As IEnumerator(Of Object)
            ' The host's iterator walks the shape's sizes; this enumerator is always empty.
            Return Enumerable.Empty(Of Object)().GetEnumerator()
        End Function
    End Class

    Public Class DuctSizeSettingIterator : Inherits ItemSetIterator(Of KeyValuePair(Of DuctShape, DuctSizes))
        Friend Sub New(items As IEnumerable(Of KeyValuePair(Of DuctShape, DuctSizes)))
            MyBase.New(items)
        End Sub
    End Class
End Namespace

Namespace Autodesk.Revit.DB.Plumbing
    Partial Public Class PipeSettings
        Public Shared Function GetPipeSettings(document As Document) As PipeSettings
            Return SettingsElement(Of PipeSettings)(document)
        End Function
    End Class
End Namespace

Namespace Autodesk.Revit.DB.Electrical
    Partial Public Class ElectricalSetting
        Public Shared Function GetElectricalSettings(document As Document) As ElectricalSetting
            Return SettingsElement(Of ElectricalSetting)(document)
        End Function
    End Class
End Namespace

Namespace Autodesk.Revit.DB.Structure
    Partial Public Class StructuralSettings
        Public Shared Function GetStructuralSettings(document As Document) As StructuralSettings
            Return SettingsElement(Of StructuralSettings)(document)
        End Function
    End Class
End Namespace
