' Plain stand-in for the host's extensible storage (Autodesk.Revit.DB.ExtensibleStorage), written from the
' plug-in's calls, which only read it. An element's entity of a schema lives in the element's property bag,
' so it is saved and rolled back with the element: "es.<schema guid>.<field>" holds a field's value and
' "es.<schema guid>.<field>[<key>]" one entry of a map field. In a model file line:
'   ExtensibleStorage.DataStorage  id=9  x.es.a1e672e5-ac88-4933-a019-f9068402cfa7.Name:s=My setup
' A schema is known (Schema.Lookup) while an open document stores entities of it; its fields are those stored.
Namespace Autodesk.Revit.DB.ExtensibleStorage

    Public Class Schema
        Public ReadOnly Property GUID As Guid

        Private Sub New(guid As Guid)
            Me.GUID = guid
        End Sub

        Friend ReadOnly Property Prefix As String
            Get
                Return "es." & GUID.ToString("D") & "."
            End Get
        End Property

        ' What an element's bag stores of this schema, by field key (the bag key without the prefix).
        Friend Function Stored(e As Element) As IEnumerable(Of KeyValuePair(Of String, Object))
            Return e.Bag.Where(Function(kv) kv.Key.StartsWith(Prefix, StringComparison.OrdinalIgnoreCase)).
                Select(Function(kv) New KeyValuePair(Of String, Object)(kv.Key.Substring(Prefix.Length), kv.Value))
        End Function

        Private Function StoredKeys() As IEnumerable(Of String)
            Dim app = ApplicationServices.Application.Current
            If app Is Nothing Then Return Enumerable.Empty(Of String)()
            Return app.DocumentList.SelectMany(Function(d) d.Elements).SelectMany(Function(e) Stored(e).Select(Function(kv) kv.Key))
        End Function

        Public Shared Function Lookup(guid As Guid) As Schema
            Dim s As New Schema(guid)
            Return If(s.StoredKeys().Any(), s, Nothing)
        End Function

        Public Function GetField(fieldName As String) As Field
            Return If(StoredKeys().Any(Function(k) k = fieldName OrElse k.StartsWith(fieldName & "[")), New Field(fieldName), Nothing)
        End Function
    End Class

    Public Class Field
        Public ReadOnly Property FieldName As String

        Friend Sub New(fieldName As String)
            Me.FieldName = fieldName
        End Sub
    End Class

    Public Class Entity
        Private ReadOnly element As Element
        Private ReadOnly schema As Schema

        Friend Sub New(element As Element, schema As Schema)
            Me.element = element
            Me.schema = schema
        End Sub

        ' Valid when the element stores anything of the schema.
        Public Function IsValid() As Boolean
            Return schema IsNot Nothing AndAlso schema.Stored(element).Any()
        End Function

        ' A field's value; a map field (IDictionary(Of String, String)) gathers its entries. A field the entity lacks throws.
        Public Function [Get](Of T)(fieldName As String) As T
            Dim stored = schema.Stored(element).ToList()
            If GetType(T).IsAssignableFrom(GetType(Dictionary(Of String, String))) Then
                Dim map As New Dictionary(Of String, String)
                Dim head = fieldName & "["
                For Each kv In stored.Where(Function(x) x.Key.StartsWith(head) AndAlso x.Key.EndsWith("]"))
                    map(kv.Key.Substring(head.Length, kv.Key.Length - head.Length - 1)) = CStr(kv.Value)
                Next
                Return DirectCast(CObj(map), T)
            End If
            If Not stored.Any(Function(kv) kv.Key = fieldName) Then Throw New Exceptions.InvalidOperationException("The entity has no field " & fieldName & ".")
            Dim v = stored.First(Function(kv) kv.Key = fieldName).Value
            If v Is Nothing OrElse TypeOf v Is T Then Return DirectCast(v, T)
            Return DirectCast(Convert.ChangeType(v, GetType(T), CultureInfo.InvariantCulture), T)
        End Function
    End Class

    Partial Public Class DataStorage : Inherits Element
        Friend Sub New()
        End Sub
    End Class

End Namespace

Namespace Autodesk.Revit.DB
    Partial Public Class Element
        Public Function GetEntity(schema As ExtensibleStorage.Schema) As ExtensibleStorage.Entity
            Return New ExtensibleStorage.Entity(Me, schema)
        End Function
    End Class
End Namespace
