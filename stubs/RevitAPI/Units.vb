' Plain stand-in for the host API's units, specs and labels (UnitUtils, UnitFormatUtils, SpecUtils, LabelUtils,
' ParameterUtils, NamingUtils, Units, FormatOptions, Document.GetUnits/SetUnits/DisplayUnitSystem), written from the
' plug-in's calls. Internal units are feet, square feet, radians, kilograms and watts; a unit converts by its factor
' (internal units per unit). Type ids are read by their kind ("autodesk.spec...", "autodesk.unit:", "autodesk.group:")
' and name; labels come from those names and from the enum names (PG_IDENTITY_DATA -> "Identity Data").
' A document's display units live in its bag ("units.<spec name>" = unit type id); without them it shows metric.
Namespace Autodesk.Revit.DB

    Friend Module TypeIdNames
        ' The units that this stand-in knows: id, the spec it measures, internal units per unit.
        Friend ReadOnly UnitTable As New Dictionary(Of String, Tuple(Of String, Double)) From {
            {"autodesk.unit:feet", Tuple.Create("length", 1.0)},
            {"autodesk.unit:feetFractionalInches", Tuple.Create("length", 1.0)},
            {"autodesk.unit:inches", Tuple.Create("length", 1 / 12.0)},
            {"autodesk.unit:meters", Tuple.Create("length", 1 / 0.3048)},
            {"autodesk.unit:metersCentimeters", Tuple.Create("length", 1 / 0.3048)},
            {"autodesk.unit:centimeters", Tuple.Create("length", 1 / 30.48)},
            {"autodesk.unit:millimeters", Tuple.Create("length", 1 / 304.8)},
            {"autodesk.unit:squareFeet", Tuple.Create("area", 1.0)},
            {"autodesk.unit:squareMeters", Tuple.Create("area", 1 / 0.09290304)},
            {"autodesk.unit:radians", Tuple.Create("angle", 1.0)},
            {"autodesk.unit:degrees", Tuple.Create("angle", Math.PI / 180)},
            {"autodesk.unit:kilograms", Tuple.Create("mass", 1.0)},
            {"autodesk.unit:tonnes", Tuple.Create("mass", 1000.0)},
            {"autodesk.unit:poundsMass", Tuple.Create("mass", 0.45359237)},
            {"autodesk.unit:percentage", Tuple.Create("slope", 0.01)},
            {"autodesk.unit:watts", Tuple.Create("wattage", 1.0)},
            {"autodesk.unit:currency", Tuple.Create("currency", 1.0)}}

        ' Display units of the two unit systems, by spec name.
        Friend Function DefaultUnit(spec As String, imperial As Boolean) As String
            Select Case spec
                Case "length" : Return If(imperial, "autodesk.unit:feetFractionalInches", "autodesk.unit:millimeters")
                Case "area" : Return If(imperial, "autodesk.unit:squareFeet", "autodesk.unit:squareMeters")
                Case "angle" : Return "autodesk.unit:degrees"
                Case "mass" : Return If(imperial, "autodesk.unit:poundsMass", "autodesk.unit:kilograms")
                Case "slope" : Return "autodesk.unit:percentage"
                Case "wattage" : Return "autodesk.unit:watts"
            End Select
            Return Nothing
        End Function

        ' "autodesk.spec.aec:area-2.0.0" -> "area"; "autodesk.unit:feet" -> "feet".
        Friend Function IdName(fid As ForgeTypeId) As String
            If fid Is Nothing Then Return ""
            Dim s = fid.TypeId
            Dim colon = s.IndexOf(":"c)
            If colon >= 0 Then s = s.Substring(colon + 1)
            Dim dash = s.LastIndexOf("-"c)
            If dash > 0 AndAlso dash + 1 < s.Length AndAlso Char.IsDigit(s(dash + 1)) Then s = s.Substring(0, dash)
            Return s
        End Function

        Friend Function TypeIdKind(fid As ForgeTypeId) As String
            If fid Is Nothing OrElse Not fid.TypeId.Contains(":") Then Return ""
            Return fid.TypeId.Substring(0, fid.TypeId.IndexOf(":"c))
        End Function

        ' "multilineText" -> "Multiline Text", "PG_IDENTITY_DATA" (after the prefix) -> "Identity Data".
        Friend Function LabelWords(name As String) As String
            If name.Contains("_") OrElse name = name.ToUpperInvariant() Then
                Return String.Join(" ", name.Split({"_"c}, StringSplitOptions.RemoveEmptyEntries).
                                   Select(Function(w) w.Substring(0, 1) & w.Substring(1).ToLowerInvariant()))
            End If
            Dim s = Text.RegularExpressions.Regex.Replace(name, "(?<=[a-z0-9])(?=[A-Z])", " ")
            Return Char.ToUpperInvariant(s(0)) & s.Substring(1)
        End Function

        ' "PG_IDENTITY_DATA" -> "identityData", the name of its group type id.
        Friend Function CamelOf(enumName As String) As String
            Dim w = enumName.Split({"_"c}, StringSplitOptions.RemoveEmptyEntries).Skip(1).Select(Function(x) x.ToLowerInvariant()).ToList()
            If w.Count = 0 Then Return enumName.ToLowerInvariant()
            Return w(0) & String.Concat(w.Skip(1).Select(Function(x) Char.ToUpperInvariant(x(0)) & x.Substring(1)))
        End Function

        Friend Function AllSpecs() As List(Of ForgeTypeId)
            Dim l As New List(Of ForgeTypeId)
            For Each t In {GetType(SpecTypeId)}.Concat(GetType(SpecTypeId).GetNestedTypes())
                For Each p In t.GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
                    l.Add(DirectCast(p.GetValue(Nothing), ForgeTypeId))
                Next
            Next
            Return l
        End Function

        Friend Function IsMeasurable(fid As ForgeTypeId) As Boolean
            Return TypeIdKind(fid) = "autodesk.spec.aec"
        End Function

        Friend Function UnitOf(fid As ForgeTypeId) As Tuple(Of String, Double)
            Dim u As Tuple(Of String, Double) = Nothing
            If fid Is Nothing OrElse Not UnitTable.TryGetValue(fid.TypeId, u) Then Throw New ArgumentException("Not a unit: " & If(fid Is Nothing, "", fid.TypeId))
            Return u
        End Function

        Friend Function GroupOf(bpg As BuiltInParameterGroup) As ForgeTypeId
            If bpg = BuiltInParameterGroup.INVALID Then Return New ForgeTypeId()
            Return New ForgeTypeId("autodesk.group:" & CamelOf(bpg.ToString()))
        End Function

        Friend Function GroupOf(fid As ForgeTypeId) As BuiltInParameterGroup
            For Each g As BuiltInParameterGroup In [Enum].GetValues(GetType(BuiltInParameterGroup))
                If GroupOf(g) = fid Then Return g
            Next
            Return BuiltInParameterGroup.INVALID
        End Function

        Friend Function ParameterTypeId(bip As BuiltInParameter) As ForgeTypeId
            Return New ForgeTypeId("autodesk.revit.parameter:" & bip.ToString())
        End Function

        Friend Function CategoryTypeId(bic As BuiltInCategory) As ForgeTypeId
            Return New ForgeTypeId("autodesk.revit.category.family:" & bic.ToString())
        End Function
    End Module

    Partial Public NotInheritable Class UnitUtils
        Public Shared Function Convert(value As Double, fromUnit As ForgeTypeId, toUnit As ForgeTypeId) As Double
            ' Any unit outside UnitTable throws ArgumentException here, even one that Revit
            ' converts.
            Dim a = UnitOf(fromUnit), b = UnitOf(toUnit)
            If a.Item1 <> b.Item1 Then Throw New ArgumentException("The units measure different things.")
            Return value * a.Item2 / b.Item2
        End Function

        Public Shared Function ConvertFromInternalUnits(value As Double, unit As ForgeTypeId) As Double
            Return value / UnitOf(unit).Item2
        End Function

        Public Shared Function ConvertToInternalUnits(value As Double, unit As ForgeTypeId) As Double
            Return value * UnitOf(unit).Item2
        End Function

        Public Shared Function IsUnit(fid As ForgeTypeId) As Boolean
            Return fid IsNot Nothing AndAlso UnitTable.ContainsKey(fid.TypeId)
        End Function

        Public Shared Function IsSymbol(fid As ForgeTypeId) As Boolean
            Return TypeIdKind(fid) = "autodesk.symbol"
        End Function

        Public Shared Function IsMeasurableSpec(fid As ForgeTypeId) As Boolean
            Return IsMeasurable(fid)
        End Function

        Public Shared Function GetAllUnits() As IList(Of ForgeTypeId)
            ' Lists only the seventeen units of UnitTable, far fewer than Revit knows.
            Return UnitTable.Keys.Select(Function(k) New ForgeTypeId(k)).ToList()
        End Function

        Public Shared Function GetAllMeasurableSpecs() As IList(Of ForgeTypeId)
            Return AllSpecs().Where(AddressOf IsMeasurable).ToList()
        End Function

        ' The stand-in sorts its specs into no disciplines.
        Public Shared Function GetAllDisciplines() As IList(Of ForgeTypeId)
            ' Revit itself returns its disciplines here, such as structural and electrical.
            Return New List(Of ForgeTypeId)
        End Function

        ' The upper-case name, as the shared parameter file's DATATYPE column holds it ("AREA", "YESNO").
        Public Shared Function GetTypeCatalogStringForSpec(spec As ForgeTypeId) As String
            If Not TypeIdKind(spec).StartsWith("autodesk.spec") Then Throw New ArgumentException("Not a spec: " & If(spec Is Nothing, "", spec.TypeId))
            Return IdName(spec).ToUpperInvariant()
        End Function

        Public Shared Function GetTypeCatalogStringForUnit(unit As ForgeTypeId) As String
            UnitOf(unit)
            Return Text.RegularExpressions.Regex.Replace(IdName(unit), "(?<=[a-z])(?=[A-Z])", "_").ToUpperInvariant()
        End Function
    End Class

    Partial Public NotInheritable Class SpecUtils
        Public Shared Function GetAllSpecs() As List(Of ForgeTypeId)
            Return AllSpecs()
        End Function
    End Class

    Partial Public NotInheritable Class LabelUtils
        Public Shared Function GetLabelFor(group As BuiltInParameterGroup) As String
            ' Labels are built from the enum names, so they can differ from Revit's own:
            ' PG_GEOMETRY gives Geometry here, where Revit shows Dimensions.
            Return LabelWords(If(group = BuiltInParameterGroup.INVALID, "OTHER", group.ToString().Substring(3)))
        End Function

        Public Shared Function GetLabelFor(bip As BuiltInParameter) As String
            ' ALL_MODEL_INSTANCE_COMMENTS becomes All Model Instance Comments here, where Revit
            ' gives the label its interface shows, Comments.
            Return LabelWords(bip.ToString())
        End Function

        Public Shared Function GetLabelFor(builtInCategory As BuiltInCategory) As String
            Return Category.DefaultName(builtInCategory)
        End Function

        Public Shared Function GetLabelForSpec(spec As ForgeTypeId) As String
            If Not TypeIdKind(spec).StartsWith("autodesk.spec") Then Throw New ArgumentException("Not a spec: " & If(spec Is Nothing, "", spec.TypeId))
            Return If(IdName(spec) = "yesNo", "Yes/No", LabelWords(IdName(spec)))
        End Function

        Public Shared Function GetLabelForUnit(unit As ForgeTypeId) As String
            UnitOf(unit)
            Return LabelWords(IdName(unit))
        End Function

        Public Shared Function GetLabelForSymbol(symbol As ForgeTypeId) As String
            If Not UnitUtils.IsSymbol(symbol) Then Throw New ArgumentException("Not a symbol: " & symbol.TypeId)
            Return IdName(symbol)
        End Function

        Public Shared Function GetLabelForGroup(group As ForgeTypeId) As String
            If TypeIdKind(group) <> "autodesk.group" Then Throw New ArgumentException("Not a group: " & If(group Is Nothing, "", group.TypeId))
            Return LabelWords(IdName(group))
        End Function

        Public Shared Function GetLabelForDiscipline(discipline As ForgeTypeId) As String
            Return LabelWords(IdName(discipline))
        End Function

        Public Shared Function GetLabelForBuiltInParameter(parameter As ForgeTypeId) As String
            If Not ParameterUtils.IsBuiltInParameter(parameter) Then Throw New ArgumentException("Not a built-in parameter: " & parameter.TypeId)
            Return LabelWords(IdName(parameter))
        End Function
    End Class

    Partial Public NotInheritable Class ParameterUtils
        Public Shared Function GetParameterGroupTypeId(group As BuiltInParameterGroup) As ForgeTypeId
            Return GroupOf(group)
        End Function

        Public Shared Function IsBuiltInParameter(fid As ForgeTypeId) As Boolean
            Return TypeIdKind(fid) = "autodesk.revit.parameter" AndAlso [Enum].IsDefined(GetType(BuiltInParameter), IdName(fid))
        End Function

        Public Shared Function IsBuiltInGroup(fid As ForgeTypeId) As Boolean
            Return TypeIdKind(fid) = "autodesk.group" AndAlso GroupOf(fid) <> BuiltInParameterGroup.INVALID
        End Function

        Public Shared Function GetAllBuiltInParameters() As IList(Of ForgeTypeId)
            Return [Enum].GetValues(GetType(BuiltInParameter)).Cast(Of BuiltInParameter)().
                Where(Function(b) b <> BuiltInParameter.INVALID).Select(AddressOf ParameterTypeId).ToList()
        End Function

        Public Shared Function GetAllBuiltInGroups() As IList(Of ForgeTypeId)
            Return [Enum].GetValues(GetType(BuiltInParameterGroup)).Cast(Of BuiltInParameterGroup)().
                Where(Function(g) g <> BuiltInParameterGroup.INVALID).Select(Function(g) GroupOf(g)).ToList()
        End Function
    End Class

    Partial Public NotInheritable Class NamingUtils
        ' Names may not be empty nor hold the characters that the plug-in replaces in view names.
        Public Shared Function IsValidName(name As String) As Boolean
            Return Not String.IsNullOrWhiteSpace(name) AndAlso name.IndexOfAny("\:{}[];<>?`~|".ToCharArray()) < 0
        End Function
    End Class

    ' How values of one spec are shown: a unit and, where given, its symbol.
    Partial Public Class FormatOptions
        Friend UnitValue As ForgeTypeId
        Friend SymbolValue As ForgeTypeId
        Public Property UseDefault As Boolean

        Friend Sub New()
            UseDefault = True
        End Sub

        Public Sub New(unitTypeId As ForgeTypeId)
            UnitValue = unitTypeId
        End Sub

        Public Sub New(unitTypeId As ForgeTypeId, symbolTypeId As ForgeTypeId)
            UnitValue = unitTypeId
            SymbolValue = symbolTypeId
        End Sub

        Public Function GetUnitTypeId() As ForgeTypeId
            Return UnitValue
        End Function

        Public Sub SetUnitTypeId(unitTypeId As ForgeTypeId)
            UnitValue = unitTypeId
            UseDefault = False
        End Sub
    End Class

    ' A set of display units: one FormatOptions per spec, starting from the unit system's defaults.
    Partial Public Class Units
        Friend ReadOnly Options As New Dictionary(Of String, FormatOptions)

        Public Sub New(unitSystem As UnitSystem)
            ' Only six specs get format options, so GetFormatOptions and SetFormatOptions throw
            ' for every other spec, which Revit's Units accepts.
            For Each spec In {"length", "area", "angle", "mass", "slope", "wattage"}
                Options(spec) = New FormatOptions(New ForgeTypeId(DefaultUnit(spec, unitSystem = UnitSystem.Imperial)))
            Next
        End Sub

        Public Function GetFormatOptions(specTypeId As ForgeTypeId) As FormatOptions
            Dim fo As FormatOptions = Nothing
            If Not Options.TryGetValue(IdName(specTypeId), fo) Then Throw New ArgumentException("Not a measurable spec: " & specTypeId.TypeId)
            Return New FormatOptions(fo.UnitValue, fo.SymbolValue)
        End Function

        Public Sub SetFormatOptions(specTypeId As ForgeTypeId, options As FormatOptions)
            If Not Me.Options.ContainsKey(IdName(specTypeId)) Then Throw New ArgumentException("Not a measurable spec: " & specTypeId.TypeId)
            Me.Options(IdName(specTypeId)) = New FormatOptions(options.UnitValue, options.SymbolValue)
        End Sub
    End Class

    Partial Public NotInheritable Class UnitFormatUtils
        ' The value in the display unit, rounded to 1/256 inch for feet and inches (5' 6 1/2"), else to 6 places,
        ' with the symbol when the format options name one.
        Public Shared Function Format(units As Units, specTypeId As ForgeTypeId, value As Double, forEditing As Boolean) As String
            ' The forEditing argument is ignored and the rounding is fixed, while Revit rounds to
            ' the accuracy held in the format options and formats for editing when asked.
            Dim fo = units.GetFormatOptions(specTypeId)
            Dim unit = fo.GetUnitTypeId()
            If unit.TypeId = "autodesk.unit:feetFractionalInches" Then
                Dim sixteenths = CLng(Math.Round(Math.Abs(value) * 12 * 256))
                Dim feet = sixteenths \ (12 * 256), rest = sixteenths Mod (12 * 256)
                Dim inch = rest \ 256, frac = rest Mod 256, den = 256L
                While frac > 0 AndAlso frac Mod 2 = 0
                    frac \= 2 : den \= 2
                End While
                Return If(value < 0, "-", "") & feet & "' " & inch & If(frac > 0, " " & frac & "/" & den, "") & """"
            End If
            Dim shown = Math.Round(UnitUtils.ConvertFromInternalUnits(value, unit), 6).ToString(CultureInfo.CurrentCulture)
            If fo.SymbolValue IsNot Nothing Then shown &= " " & LabelUtils.GetLabelForSymbol(fo.SymbolValue)
            Return shown
        End Function

        ' Reads a number in the display unit (a trailing unit symbol is allowed), or feet and inches (5' 6 1/2").
        Public Shared Function TryParse(units As Units, specTypeId As ForgeTypeId, stringToParse As String, ByRef value As Double) As Boolean
            Dim s = If(stringToParse, "").Trim()
            Dim m = Text.RegularExpressions.Regex.Match(s, "^(-)?\s*(?:(\d+(?:\.\d+)?)\s*')?\s*-?\s*(?:(\d+(?:\.\d+)?)?\s*(?:(\d+)/(\d+))?\s*"")?$")
            If s.Contains("'") OrElse s.EndsWith("""") Then
                If Not m.Success Then Return False
                Dim feet = If(m.Groups(2).Success, Double.Parse(m.Groups(2).Value, CultureInfo.InvariantCulture), 0)
                Dim inch = If(m.Groups(3).Success, Double.Parse(m.Groups(3).Value, CultureInfo.InvariantCulture), 0)
                If m.Groups(4).Success Then inch += Double.Parse(m.Groups(4).Value) / Double.Parse(m.Groups(5).Value)
                value = (feet + inch / 12) * If(m.Groups(1).Success, -1, 1)
                Return True
            End If
            ' A trailing unit symbol is skipped, not read: with millimeters as display unit, "5 m"
            ' parses as 5 mm, that is 5/304.8 ft, where Revit converts from the typed unit.
            Dim num = Text.RegularExpressions.Regex.Match(s, "^[-+]?[0-9.,]+")
            Dim d As Double
            If Not num.Success OrElse Not Double.TryParse(num.Value, NumberStyles.Float, CultureInfo.CurrentCulture, d) Then Return False
            value = UnitUtils.ConvertToInternalUnits(d, units.GetFormatOptions(specTypeId).GetUnitTypeId())
            Return True
        End Function
    End Class

    Partial Public Class Document
        ' The display units: the unit system's defaults, overridden by the bag's "units.<spec>" values.
        Public Function GetUnits() As Units
            Dim u As New Units(UnitSystem.Metric)
            For Each spec In u.Options.Keys.ToList()
                Dim id = TryCast(GetProp("units." & spec), String)
                If id IsNot Nothing Then u.Options(spec) = New FormatOptions(New ForgeTypeId(id))
            Next
            Return u
        End Function

        Public Sub SetUnits(units As Units)
            For Each kv In units.Options
                SetProp("units." & kv.Key, kv.Value.UnitValue.TypeId)
            Next
        End Sub

        ' Imperial when lengths are shown in feet or inches.
        Public ReadOnly Property DisplayUnitSystem As DisplayUnit
            Get
                Dim unit = GetUnits().GetFormatOptions(SpecTypeId.Length).GetUnitTypeId().TypeId
                Return If(unit.Contains("feet") OrElse unit.Contains("inches"), DisplayUnit.IMPERIAL, DisplayUnit.METRIC)
            End Get
        End Property
    End Class

End Namespace
