' Plain stand-in for the host API's parameter elements (ParameterElement, SharedParameterElement, GlobalParameter,
' GlobalParametersManager) and parameter values (*ParameterValue), written from the plug-in's calls. The elements keep
' their data in the bag: "guid" (shared parameter), "value", "formula", "reporting", "dimensions" (labeled dimension
' ids) and "affected" (element ids) for a global parameter; their definition is the document's definition of their name.
Namespace Autodesk.Revit.DB

    Partial Public Class ParameterElement
        Public Function GetDefinition() As InternalDefinition
            Dim g = GetProp(Of String)("guid", Nothing)
            Return Doc.GetDefinition(Name, If(g Is Nothing, Guid.Empty, Guid.Parse(g)))
        End Function
    End Class

    Partial Public Class SharedParameterElement
        Public ReadOnly Property GuidValue As Guid
            Get
                Return Guid.Parse(GetProp(Of String)("guid", Guid.Empty.ToString()))
            End Get
        End Property
    End Class

    Partial Public Class ParameterValue
    End Class

    Partial Public Class DoubleParameterValue
        Public Property Value As Double

        ''' <summary>
        ''' Friend here, so the plug-in cannot build a value of its own, unlike the host API, whose
        ''' DoubleParameterValue, IntegerParameterValue, StringParameterValue and
        ''' ElementIdParameterValue have public constructors.
        ''' </summary>
        Friend Sub New(value As Double)
            Me.Value = value
        End Sub
    End Class

    Partial Public Class IntegerParameterValue
        Public Property Value As Integer

        Friend Sub New(value As Integer)
            Me.Value = value
        End Sub
    End Class

    Partial Public Class StringParameterValue
        Public Property Value As String = ""

        Friend Sub New(value As String)
            Me.Value = value
        End Sub
    End Class

    Partial Public Class ElementIdParameterValue
        Public Property Value As ElementId = ElementId.InvalidElementId

        Friend Sub New(value As ElementId)
            Me.Value = value
        End Sub
    End Class

    Partial Public Class GlobalParameter
        Public ReadOnly Property IsDrivenByFormula As Boolean
            Get
                Return GetFormula() <> ""
            End Get
        End Property

        Public Function GetFormula() As String
            Return GetProp(Of String)("formula", "")
        End Function

        Public ReadOnly Property IsReporting As Boolean
            Get
                Return GetProp(Of Boolean)("reporting", False)
            End Get
        End Property

        Public ReadOnly Property IsDrivenByDimension As Boolean
            Get
                Return IsReporting AndAlso GetLabeledDimensions().Count > 0
            End Get
        End Property

        Public Function GetLabeledDimensions() As ISet(Of ElementId)
            Return New HashSet(Of ElementId)(IdList("dimensions"))
        End Function

        Public Function GetAffectedElements() As ISet(Of ElementId)
            Return New HashSet(Of ElementId)(IdList("affected"))
        End Function

        ' The stored value, else the empty value of the definition's kind.
        Public Function GetValue() As ParameterValue
            Dim v = GetProp("value")
            If v Is Nothing Then
                Select Case Document.StorageOf(GetDefinition().GetDataType())
                    Case StorageType.Double : v = 0.0
                    Case StorageType.Integer : v = 0
                    Case StorageType.ElementId : v = ElementId.InvalidElementId
                    Case Else : v = ""
                End Select
            End If
            If TypeOf v Is Double Then Return New DoubleParameterValue(CDbl(v))
            If TypeOf v Is Integer Then Return New IntegerParameterValue(CInt(v))
            If TypeOf v Is ElementId Then Return New ElementIdParameterValue(DirectCast(v, ElementId))
            Return New StringParameterValue(v.ToString())
        End Function
    End Class

    Partial Public NotInheritable Class GlobalParametersManager
        ' Projects have global parameters, families do not.
        Public Shared Function AreGlobalParametersAllowed(document As Document) As Boolean
            Return Not document.IsFamilyDocument
        End Function

        Public Shared Function GetAllGlobalParameters(document As Document) As ISet(Of ElementId)
            Return New HashSet(Of ElementId)(document.Elements.OfType(Of GlobalParameter)().Select(Function(g) g.Id))
        End Function

        Public Shared Function FindByName(document As Document, name As String) As ElementId
            Dim g = document.Elements.OfType(Of GlobalParameter)().FirstOrDefault(Function(x) x.Name = name)
            Return If(g Is Nothing, ElementId.InvalidElementId, g.Id)
        End Function
    End Class

End Namespace
