' Plain stand-in for the host API's parameters (Parameter, ParameterSet, ParameterMap, Definition, InternalDefinition,
' StorageType), written from the plug-in's calls.
' A Parameter belongs to one element and keeps its value (String, Integer, Double or ElementId, after its
' StorageType) in memory; the model file saves it (see ModelFile.vb). Definitions are kept once per document
' (Document.GetDefinition), so that one parameter name or built-in parameter has one Definition object.
' A "bound" parameter (Friend Getter/Setter) mirrors an element property instead of storing a value; such
' parameters are answered by Element.Parameter(BuiltInParameter) only and are not saved.
Namespace Autodesk.Revit.DB

    Public Enum StorageType
        None
        [Integer]
        [Double]
        [String]
        ElementId
    End Enum

    Public MustInherit Class Definition
        Public Property Name As String
        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Partial Public Class InternalDefinition : Inherits Definition
        Public ReadOnly Property BuiltInParameter As BuiltInParameter
        Friend SharedGuid As Guid   ' Guid.Empty unless the parameter is shared
        Friend Doc As Document
        Private _id As ElementId

        Friend Sub New(doc As Document, name As String, bip As BuiltInParameter, sharedGuid As Guid)
            MyBase.New(name)
            Me.Doc = doc
            BuiltInParameter = bip
            Me.SharedGuid = sharedGuid
        End Sub

        ' Built-in parameters use their enum value; other definitions get a document id on first use.
        Public ReadOnly Property Id As ElementId
            Get
                If _id Is Nothing Then _id = If(BuiltInParameter <> BuiltInParameter.INVALID, New ElementId(BuiltInParameter), New ElementId(Doc.NewId()))
                Return _id
            End Get
        End Property

        Friend Function HasId(id As ElementId) As Boolean
            Return _id IsNot Nothing AndAlso _id = id
        End Function
    End Class

    Partial Public Class Parameter
        Implements IDisposable

        Public ReadOnly Property Element As Element
        Public ReadOnly Property Definition As Definition
        Public ReadOnly Property StorageType As StorageType
        Friend ReadOnlyFlag As Boolean
        Friend Value As Object
        Friend Getter As Func(Of Object)
        Friend Setter As Func(Of Object, Boolean)

        Friend Sub New(owner As Element, definition As InternalDefinition, storage As StorageType, value As Object, isReadOnly As Boolean)
            Element = owner
            Me.Definition = definition
            StorageType = storage
            Me.Value = value
            ReadOnlyFlag = isReadOnly
        End Sub

        Friend ReadOnly Property Def As InternalDefinition
            Get
                Return DirectCast(Definition, InternalDefinition)
            End Get
        End Property

        Friend ReadOnly Property CurrentValue As Object
            Get
                Return If(Getter IsNot Nothing, Getter(), Value)
            End Get
        End Property

        Public ReadOnly Property Id As ElementId
            Get
                Return Def.Id
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean
            Get
                Return ReadOnlyFlag OrElse (Getter IsNot Nothing AndAlso Setter Is Nothing)
            End Get
        End Property

        Public ReadOnly Property UserModifiable As Boolean
            Get
                Return Not IsReadOnly
            End Get
        End Property

        Public ReadOnly Property IsShared As Boolean
            Get
                Return Def.SharedGuid <> Guid.Empty
            End Get
        End Property

        Public ReadOnly Property GUID As Guid
            Get
                Return Def.SharedGuid
            End Get
        End Property

        Public ReadOnly Property HasValue As Boolean
            Get
                Return CurrentValue IsNot Nothing
            End Get
        End Property

        Public Function AsString() As String
            Return TryCast(CurrentValue, String)
        End Function

        Public Function AsInteger() As Integer
            Dim v = CurrentValue
            Return If(TypeOf v Is Integer, CInt(v), 0)
        End Function

        Public Function AsDouble() As Double
            Dim v = CurrentValue
            Return If(TypeOf v Is Double, CDbl(v), 0.0)
        End Function

        Public Function AsElementId() As ElementId
            Return If(TryCast(CurrentValue, ElementId), ElementId.InvalidElementId)
        End Function

        ' The value as text: numbers as they are, an element id as the name of its element.
        Public Function AsValueString() As String
            Dim v = CurrentValue
            If v Is Nothing Then Return Nothing
            If TypeOf v Is ElementId Then
                Dim e = Element.Document.GetElement(DirectCast(v, ElementId))
                Return If(e Is Nothing, Nothing, e.Name)
            End If
            If TypeOf v Is Double Then Return CDbl(v).ToString(Globalization.CultureInfo.InvariantCulture)
            Return v.ToString()
        End Function

        Public Function SetValueString(text As String) As Boolean
            Dim d As Double, n As Integer
            Select Case StorageType
                Case StorageType.String : Return [Set](text)
                Case StorageType.Integer : Return Integer.TryParse(text, n) AndAlso [Set](n)
                Case StorageType.Double
                    Return Double.TryParse(text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) AndAlso [Set](d)
            End Select
            Return False
        End Function

        Public Function [Set](value As String) As Boolean
            Return Store(StorageType.String, value)
        End Function

        Public Function [Set](value As Integer) As Boolean
            If StorageType = StorageType.Double Then Return Store(StorageType.Double, CDbl(value))
            Return Store(StorageType.Integer, value)
        End Function

        Public Function [Set](value As Double) As Boolean
            Return Store(StorageType.Double, value)
        End Function

        Public Function [Set](value As ElementId) As Boolean
            Return Store(StorageType.ElementId, value)
        End Function

        Private Function Store(kind As StorageType, v As Object) As Boolean
            If kind <> StorageType OrElse IsReadOnly Then Return False
            If Setter IsNot Nothing Then Return Setter(v)
            Value = v
            Return True
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ParameterSet : Inherits ItemSet(Of Parameter)
        Public Function ForwardIterator() As ParameterSetIterator
            Return New ParameterSetIterator(Items)
        End Function
    End Class

    ' Parameters by name (the first of each name).
    Public Class ParameterMap : Inherits ItemMap(Of Parameter)
    End Class

End Namespace
