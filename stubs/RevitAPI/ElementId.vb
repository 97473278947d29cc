' Plain stand-in for the host API's ElementId and WorksetId, written from the plug-in's calls.
' Element ids in a document are positive and given out by the Document; built-in categories and
' built-in parameters use their (negative) enum values as ids; -1 is InvalidElementId.
Namespace Autodesk.Revit.DB

    ''' <summary>
    ''' Imitates the host's ElementId and WorksetId as wrappers around one integer. Both compare
    ''' equal and hash by that integer. Only ElementId is ordered, and its CompareTo ranks Nothing
    ''' below any id.
    ''' </summary>
    Public Class ElementId
        Implements IEquatable(Of ElementId), IComparable(Of ElementId), IComparable

        Public ReadOnly Property IntegerValue As Integer

        Public Shared ReadOnly Property InvalidElementId As New ElementId(-1)

        Public Sub New(id As Integer)
            IntegerValue = id
        End Sub

        ' The plug-in also passes ids as text (from its tables and forms).
        Public Sub New(id As String)
            ' The public ElementId has no constructor from text. This one accepts invariant
            ' integer text only and throws on anything else.
            IntegerValue = Integer.Parse(id, CultureInfo.InvariantCulture)
        End Sub

        Public Sub New(bic As BuiltInCategory)
            IntegerValue = CInt(bic)
        End Sub

        Public Sub New(bip As BuiltInParameter)
            IntegerValue = CInt(bip)
        End Sub

        Public Overloads Function Equals(other As ElementId) As Boolean Implements IEquatable(Of ElementId).Equals
            Return other IsNot Nothing AndAlso other.IntegerValue = IntegerValue
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Return Equals(TryCast(obj, ElementId))
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return IntegerValue
        End Function

        Public Function Compare(other As ElementId) As Integer
            Return CompareTo(other)
        End Function

        Public Function CompareTo(other As ElementId) As Integer Implements IComparable(Of ElementId).CompareTo
            If other Is Nothing Then Return 1
            Return IntegerValue.CompareTo(other.IntegerValue)
        End Function

        Private Function CompareToObject(obj As Object) As Integer Implements IComparable.CompareTo
            Return CompareTo(TryCast(obj, ElementId))
        End Function

        Public Overrides Function ToString() As String
            Return IntegerValue.ToString()
        End Function

        Public Shared Operator =(a As ElementId, b As ElementId) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            Return a.IntegerValue = b.IntegerValue
        End Operator

        Public Shared Operator <>(a As ElementId, b As ElementId) As Boolean
            Return Not a = b
        End Operator

        Public Shared Operator <(a As ElementId, b As ElementId) As Boolean
            Return a.CompareTo(b) < 0
        End Operator

        Public Shared Operator >(a As ElementId, b As ElementId) As Boolean
            Return a.CompareTo(b) > 0
        End Operator

    End Class

    Public Class WorksetId
        Public ReadOnly Property IntegerValue As Integer
        Public Shared ReadOnly Property InvalidWorksetId As New WorksetId(-1)

        Public Sub New(id As Integer)
            IntegerValue = id
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is WorksetId AndAlso DirectCast(obj, WorksetId).IntegerValue = IntegerValue
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return IntegerValue
        End Function

        Public Overrides Function ToString() As String
            Return IntegerValue.ToString()
        End Function

        Public Shared Operator =(a As WorksetId, b As WorksetId) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            Return a.IntegerValue = b.IntegerValue
        End Operator

        Public Shared Operator <>(a As WorksetId, b As WorksetId) As Boolean
            Return Not a = b
        End Operator
    End Class

End Namespace
