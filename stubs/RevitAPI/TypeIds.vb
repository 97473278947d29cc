' Plain stand-in for the host API's type ids (Autodesk.Revit.DB), written from the plug-in's calls: ForgeTypeId is an
' id string, compared by value; SpecTypeId, GroupTypeId, UnitTypeId and SymbolTypeId are named constants, Shared
' ReadOnly properties (the plug-in reads SpecTypeId's nested classes' properties by reflection), each carrying an id
' built from its name in the form of the one id that the plug-in spells out ("autodesk.spec.aec:area-2.0.0").
Namespace Autodesk.Revit.DB

    Partial Public Class ForgeTypeId
        Public ReadOnly Property TypeId As String

        Public Sub New()
            TypeId = ""
        End Sub

        Public Sub New(typeId As String)
            Me.TypeId = If(typeId, "")
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, ForgeTypeId)
            Return other IsNot Nothing AndAlso other.TypeId = TypeId
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return TypeId.GetHashCode()
        End Function

        Public Shared Operator =(a As ForgeTypeId, b As ForgeTypeId) As Boolean
            Return If(a Is Nothing, b Is Nothing, a.Equals(b))
        End Operator

        Public Shared Operator <>(a As ForgeTypeId, b As ForgeTypeId) As Boolean
            Return Not a = b
        End Operator
    End Class

    Partial Public NotInheritable Class SpecTypeId
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Angle As New ForgeTypeId("autodesk.spec.aec:angle-2.0.0")
        Public Shared ReadOnly Property Area As New ForgeTypeId("autodesk.spec.aec:area-2.0.0")
        Public Shared ReadOnly Property Length As New ForgeTypeId("autodesk.spec.aec:length-2.0.0")
        Public Shared ReadOnly Property Mass As New ForgeTypeId("autodesk.spec.aec:mass-2.0.0")
        Public Shared ReadOnly Property Slope As New ForgeTypeId("autodesk.spec.aec:slope-2.0.0")
        Public Shared ReadOnly Property Wattage As New ForgeTypeId("autodesk.spec.aec:wattage-2.0.0")

        Public NotInheritable Class [String]
            Private Sub New()
            End Sub

            Public Shared ReadOnly Property MultilineText As New ForgeTypeId("autodesk.spec.string:multilineText-2.0.0")
            Public Shared ReadOnly Property Text As New ForgeTypeId("autodesk.spec.string:text-2.0.0")
            Public Shared ReadOnly Property Url As New ForgeTypeId("autodesk.spec.string:url-2.0.0")
        End Class

        Public NotInheritable Class Int
            Private Sub New()
            End Sub

            Public Shared ReadOnly Property [Integer] As New ForgeTypeId("autodesk.spec.int:integer-2.0.0")
            Public Shared ReadOnly Property NumberOfPoles As New ForgeTypeId("autodesk.spec.int:numberOfPoles-2.0.0")
        End Class

        Public NotInheritable Class [Boolean]
            Private Sub New()
            End Sub

            Public Shared ReadOnly Property YesNo As New ForgeTypeId("autodesk.spec.boolean:yesNo-2.0.0")
        End Class

        Public NotInheritable Class Reference
            Private Sub New()
            End Sub

            Public Shared ReadOnly Property Image As New ForgeTypeId("autodesk.spec.reference:image-2.0.0")
            Public Shared ReadOnly Property LoadClassification As New ForgeTypeId("autodesk.spec.reference:loadClassification-2.0.0")
            Public Shared ReadOnly Property Material As New ForgeTypeId("autodesk.spec.reference:material-2.0.0")
        End Class
    End Class

    Partial Public NotInheritable Class GroupTypeId
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The host spells group ids with another prefix and a version suffix, so these, made from
        ''' the names, equal only one another.
        ''' </summary>
        Public Shared ReadOnly Property AnalysisResults As New ForgeTypeId("autodesk.group:analysisResults")
        Public Shared ReadOnly Property Constraints As New ForgeTypeId("autodesk.group:constraints")
        Public Shared ReadOnly Property Data As New ForgeTypeId("autodesk.group:data")
        Public Shared ReadOnly Property ElectricalLighting As New ForgeTypeId("autodesk.group:electricalLighting")
        Public Shared ReadOnly Property FireProtection As New ForgeTypeId("autodesk.group:fireProtection")
        Public Shared ReadOnly Property General As New ForgeTypeId("autodesk.group:general")
        Public Shared ReadOnly Property Geometry As New ForgeTypeId("autodesk.group:geometry")
        Public Shared ReadOnly Property GreenBuilding As New ForgeTypeId("autodesk.group:greenBuilding")
        Public Shared ReadOnly Property IdentityData As New ForgeTypeId("autodesk.group:identityData")
        Public Shared ReadOnly Property Materials As New ForgeTypeId("autodesk.group:materials")
        Public Shared ReadOnly Property Plumbing As New ForgeTypeId("autodesk.group:plumbing")
        Public Shared ReadOnly Property Text As New ForgeTypeId("autodesk.group:text")
    End Class

    Partial Public NotInheritable Class UnitTypeId
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The host's unit ids have a longer prefix and end in a version, so these strings match
        ''' only each other and never an id the host hands out.
        ''' </summary>
        Public Shared ReadOnly Property Centimeters As New ForgeTypeId("autodesk.unit:centimeters")
        Public Shared ReadOnly Property Currency As New ForgeTypeId("autodesk.unit:currency")
        Public Shared ReadOnly Property Feet As New ForgeTypeId("autodesk.unit:feet")
        Public Shared ReadOnly Property FeetFractionalInches As New ForgeTypeId("autodesk.unit:feetFractionalInches")
        Public Shared ReadOnly Property Inches As New ForgeTypeId("autodesk.unit:inches")
        Public Shared ReadOnly Property Kilograms As New ForgeTypeId("autodesk.unit:kilograms")
        Public Shared ReadOnly Property Meters As New ForgeTypeId("autodesk.unit:meters")
        Public Shared ReadOnly Property MetersCentimeters As New ForgeTypeId("autodesk.unit:metersCentimeters")
        Public Shared ReadOnly Property Millimeters As New ForgeTypeId("autodesk.unit:millimeters")
        Public Shared ReadOnly Property Tonnes As New ForgeTypeId("autodesk.unit:tonnes")
    End Class

    Partial Public NotInheritable Class SymbolTypeId
        Private Sub New()
        End Sub

        ''' <summary>
        ''' As with the unit ids, the host's symbol ids have another prefix and a version suffix.
        ''' </summary>
        Public Shared ReadOnly Property Ft As New ForgeTypeId("autodesk.symbol:ft")
        Public Shared ReadOnly Property Mm As New ForgeTypeId("autodesk.symbol:mm")
    End Class

End Namespace
