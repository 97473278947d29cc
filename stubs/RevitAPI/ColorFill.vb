' Plain stand-in for the host API's colour fill schemes (ColorFillScheme, ColorFillSchemeEntry), written from the
' plug-in's calls. A scheme is an element of a category that colours that category's elements by one parameter; it
' keeps its settings in its bag: title, category, parameter, byrange, links, format (its number format, when set)
' and entries (each entry's values coded by SettingsText, joined by "|").
' An entry is in use when an element of the scheme's category holds the entry's value in the scheme's parameter.
Namespace Autodesk.Revit.DB

    Partial Public Class ColorFillScheme
        Public Property Title As String
            Get
                Return GetProp(Of String)("title", "")
            End Get
            Set(value As String)
                SetProp("title", value)
            End Set
        End Property

        Public Shadows ReadOnly Property CategoryId As ElementId
            Get
                Return GetProp(Of ElementId)("category", ElementId.InvalidElementId)
            End Get
        End Property

        Public Property ParameterDefinition As ElementId
            Get
                Return GetProp(Of ElementId)("parameter", ElementId.InvalidElementId)
            End Get
            Set(value As ElementId)
                If Not IsValidParameterDefinitionId(value) Then Throw New ArgumentException("The parameter cannot colour this scheme's category.")
                SetProp("parameter", value)
            End Set
        End Property

        Public Property IsByRange As Boolean
            Get
                Return GetProp(Of Boolean)("byrange", False)
            End Get
            Set(value As Boolean)
                If value AndAlso Not CanDefineByRange Then Throw New InvalidOperationException("The scheme's parameter has no ranges.")
                SetProp("byrange", value)
            End Set
        End Property

        Public Property IsLinkedFilesIncluded As Boolean
            Get
                Return GetProp(Of Boolean)("links", False)
            End Get
            Set(value As Boolean)
                SetProp("links", value)
            End Set
        End Property

        Private Function CategoryElements() As IEnumerable(Of Element)
            Return Doc.Elements.Where(Function(e) e.CategoryId = CategoryId AndAlso Not TypeOf e Is ElementType)
        End Function

        Private Function ParameterOf(e As Element, parameterId As ElementId) As Parameter
            Return New ParameterValueProvider(parameterId).Find(e)
        End Function

        ' The parameter's storage type on the category's elements, else that of the entries.
        Public ReadOnly Property StorageType As StorageType
            Get
                Dim p = CategoryElements().Select(Function(e) ParameterOf(e, ParameterDefinition)).FirstOrDefault(Function(x) x IsNot Nothing)
                If p IsNot Nothing Then Return p.StorageType
                Dim entries = GetEntries()
                Return If(entries.Count = 0, StorageType.None, entries(0).StorageType)
            End Get
        End Property

        Public ReadOnly Property CanDefineByRange As Boolean
            Get
                Return StorageType = StorageType.Double OrElse StorageType = StorageType.Integer
            End Get
        End Property

        ' A parameter that the category's elements have; with no elements, any built-in or parameter element.
        Public Function IsValidParameterDefinitionId(parameterDefinitionId As ElementId) As Boolean
            Dim es = CategoryElements().ToList()
            If es.Count > 0 Then Return es.Any(Function(e) ParameterOf(e, parameterDefinitionId) IsNot Nothing)
            Return parameterDefinitionId.IntegerValue < -1 OrElse TypeOf Doc.GetElement(parameterDefinitionId) Is ParameterElement
        End Function

        ' A name that no other scheme of the category has.
        Public Function IsValidSchemeName(name As String) As Boolean
            Return Not String.IsNullOrWhiteSpace(name) AndAlso
                   Not Doc.Elements.OfType(Of ColorFillScheme)().Any(Function(s) s.CategoryId = CategoryId AndAlso s.Name = name)
        End Function

        Public Function Duplicate(name As String) As ElementId
            If Not IsValidSchemeName(name) Then Throw New ArgumentException("The scheme name is not valid: " & name)
            Dim c = CopyOf(Me, Doc)
            c.ElementName = name
            Return c.Id
        End Function

        Public Function GetEntries() As IList(Of ColorFillSchemeEntry)
            Dim t = GetProp(Of String)("entries", "")
            Dim l = If(t = "", New List(Of ColorFillSchemeEntry), t.Split("|"c).Select(Function(x) New ColorFillSchemeEntry(SettingsText.Decode(x))).ToList())
            Dim values = CategoryElements().Select(Function(e) ParameterOf(e, ParameterDefinition)).Where(Function(p) p IsNot Nothing AndAlso p.HasValue).Select(Function(p) p.CurrentValue).ToList()
            For Each en In l
                en.InUse = values.Any(Function(v) Object.Equals(v, en.Value))
            Next
            Return l
        End Function

        Public Sub SetEntries(entries As IList(Of ColorFillSchemeEntry))
            If AreEntriesConsistentWithScheme(entries) <> ExtensibleStorage.EntryAndSchemeConsistency.Consistent Then Throw New ArgumentException("The entries do not suit the scheme.")
            SetProp("entries", If(entries.Count = 0, Nothing, String.Join("|", entries.Select(Function(e) SettingsText.Encode(e.Values)))))
        End Sub

        ' Consistent when every entry has the scheme's storage type; otherwise a value that is not Consistent.
        Public Function AreEntriesConsistentWithScheme(entries As IList(Of ColorFillSchemeEntry)) As ExtensibleStorage.EntryAndSchemeConsistency
            Dim st = StorageType
            If st = StorageType.None OrElse entries.All(Function(e) e.StorageType = st) Then Return ExtensibleStorage.EntryAndSchemeConsistency.Consistent
            Return CType(-1, ExtensibleStorage.EntryAndSchemeConsistency)
        End Function

        ' The number format of the scheme's values: the one set on it (bag "format": its unit, or none while it
        ' follows the project).
        Public Function GetFormatOptions() As FormatOptions
            Dim unit = GetProp(Of String)("format", Nothing)
            Return If(unit Is Nothing, New FormatOptions(), New FormatOptions(New ForgeTypeId(unit)))
        End Function

        Public Function GetParameterFormatOptions(parameterId As ElementId) As FormatOptions
            ' The parameter id is ignored, so every parameter gets the scheme's single stored
            ' format. In the host the answer depends on the parameter asked for.
            Return GetFormatOptions()
        End Function

        Public Sub SetFormatOptions(formatOptions As FormatOptions)
            ' Only the unit's type id is kept. Rounding, symbol and the other settings on the
            ' options are dropped, so GetFormatOptions gives them back at their defaults, while
            ' the host keeps the whole options object.
            SetProp("format", If(formatOptions.UseDefault, Nothing, formatOptions.GetUnitTypeId().TypeId))
        End Sub
    End Class

    Partial Public Class ColorFillSchemeEntry
        Friend Values As New Dictionary(Of String, Object)(StringComparer.Ordinal)
        Friend InUse As Boolean

        Public Sub New(storageType As StorageType)
            Values("storage") = CInt(storageType)
        End Sub

        Friend Sub New(values As Dictionary(Of String, Object))
            Me.Values = values
        End Sub

        Public ReadOnly Property StorageType As StorageType
            Get
                Return CType(SettingsText.Value(Values, "storage", 0), StorageType)
            End Get
        End Property

        Public ReadOnly Property IsInUse As Boolean
            Get
                Return InUse
            End Get
        End Property

        Public Property Caption As String
            Get
                Return SettingsText.Value(Values, "caption", "")
            End Get
            Set(value As String)
                Values("caption") = value
            End Set
        End Property

        Public Property Color As Color
            Get
                Return SettingsText.Value(Values, "color", Color.Invalid)
            End Get
            Set(value As Color)
                Values("color") = value
            End Set
        End Property

        Public Property FillPatternId As ElementId
            Get
                Return SettingsText.Value(Values, "fill", ElementId.InvalidElementId)
            End Get
            Set(value As ElementId)
                Values("fill") = value
            End Set
        End Property

        Public Property IsVisible As Boolean
            Get
                Return SettingsText.Value(Values, "visible", True)
            End Get
            Set(value As Boolean)
                Values("visible") = value
            End Set
        End Property

        ' The entry's value (bag "value"); the getters of the other storage types answer their empty value.
        Friend ReadOnly Property Value As Object
            Get
                Dim v As Object = Nothing
                Values.TryGetValue("value", v)
                Return v
            End Get
        End Property

        Private Sub SetValue(kind As StorageType, v As Object)
            If StorageType <> kind Then Throw New InvalidOperationException("The entry holds " & StorageType.ToString() & " values.")
            Values("value") = v
        End Sub

        Public Function GetDoubleValue() As Double
            ' Reading a double from an entry of another storage type gives 0.0 here, and the other
            ' typed getters likewise give their empty values. The host throws
            ' InvalidOperationException when the entry's storage type does not match the getter.
            Return SettingsText.Value(Values, "value", 0.0)
        End Function

        Public Function GetIntegerValue() As Integer
            Return SettingsText.Value(Values, "value", 0)
        End Function

        Public Function GetElementIdValue() As ElementId
            Return SettingsText.Value(Values, "value", ElementId.InvalidElementId)
        End Function

        Public Function GetStringValue() As String
            Return SettingsText.Value(Values, "value", "")
        End Function

        Public Sub SetDoubleValue(value As Double)
            SetValue(StorageType.Double, value)
        End Sub

        Public Sub SetIntegerValue(value As Integer)
            SetValue(StorageType.Integer, value)
        End Sub

        Public Sub SetElementIdValue(value As ElementId)
            SetValue(StorageType.ElementId, value)
        End Sub

        Public Sub SetStringValue(value As String)
            SetValue(StorageType.String, value)
        End Sub
    End Class

End Namespace
