' Plain stand-in: the host's model file is replaced by this plain text format, written and read by the
' stand-in alone (Application.OpenDocumentFile, Document.Save/SaveAs). It is also how transactions take
' and restore snapshots, so whatever an element keeps must be in its line.
'
' MODEL FILE FORMAT (UTF-8 text, one record a line, fields separated by TABs, each field key=value;
' empty lines and lines starting with # are skipped; in keys and values \t \n \r \\ stand for tab,
' line feed, return and backslash, and \e in keys for '=')
'   Document  title=Model  family=1  activeview=<id>  x.<key>:<t>=<value> ...
'   Category  id=<BuiltInCategory name or id>  name=<name>  parent=<BuiltInCategory name or id>  x.<key>:<t>=...
'       (built-in categories always exist: a line only renames one or adds bag values; a line with a
'        parent and a numeric id adds a subcategory, one with a numeric id alone a category of its own, as an import's)
'   <class>   id=<n>  name=<text>  cat=<BuiltInCategory name or id>  type=<id>  level=<id>  host=<id>
'             ownerview=<id>  loc=<location>  uid=<text>  sel=1  x.<key>:<t>=<value> ...
'             p.<BuiltInParameter>[@<display name>]:<t>[!]=<value>  p:<name>[#<shared guid>]:<t>[!]=<value>
'       (a built-in parameter without a display name takes the one of BuiltInNames in BuiltIn.vb, else its member name)
'   <class> is the element's class in this assembly, relative to Autodesk.Revit.DB (Wall,
'       Architecture.Room, ...), created through its parameterless constructor.
'   <t> value types: s String, i Integer, d Double, e ElementId (number); bag values also b Boolean (1/0),
'       x XYZ ("x y z"), c Color ("red green blue", each 0 to 255), E list of ElementIds (space separated).
'       '!' marks a read-only parameter.
'   <location>: P x y z [rotation] for a point; C <curve class> <numbers> for a curve (C Line x1 y1 z1 x2 y2 z2).
'   sel=1 puts the element into the selection that UIDocument.Selection answers with.
'   Numbers are written with the invariant culture. Missing fields keep their defaults (ids: -1).
' Example:
'   Document	title=Demo	activeview=3
'   Level	id=2	name=Level 1	cat=OST_Levels	x.elevation:d=0
'   Wall	id=5	name=Basic Wall	cat=OST_Walls	type=4	level=2	loc=C Line 0 0 0 10 0 0	sel=1	p:Comments:s=north

Namespace Autodesk.Revit.DB

    Friend Module ModelFile
        Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
        Private Const DbNs As String = "Autodesk.Revit.DB."

        ' ---- whole files ----

        Friend Function Read(path As String, app As ApplicationServices.Application) As Document
            Dim doc As New Document(app)
            doc.PathNameValue = IO.Path.GetFullPath(path)
            doc.TitleValue = IO.Path.GetFileNameWithoutExtension(path)
            Dim n = 0
            For Each line In IO.File.ReadAllLines(path, Encoding.UTF8)
                n += 1
                If line.Trim() = "" OrElse line.StartsWith("#") Then Continue For
                Try
                    ReadRecord(doc, line)
                Catch ex As Exception When Not TypeOf ex Is FormatException
                    Throw New FormatException(path & " line " & n & ": " & ex.Message, ex)
                End Try
            Next
            Return doc
        End Function

        Friend Sub Write(doc As Document, path As String)
            Dim lines As New List(Of String) From {DocumentLine(doc)}
            lines.AddRange(CategoryLines(doc))
            For Each e In doc.Elements
                lines.Add(ElementLine(e) & If(doc.SelectedIds.Contains(e.Id), vbTab & "sel=1", ""))
            Next
            IO.File.WriteAllLines(path, lines, New UTF8Encoding(False))
        End Sub

        Private Sub ReadRecord(doc As Document, line As String)
            Dim parts = line.Split(ControlChars.Tab)
            Dim fields = ParseFields(parts)
            Select Case parts(0)
                Case "Document" : LoadDocument(doc, fields)
                Case "Category" : LoadCategory(doc, fields)
                Case Else
                    Dim t = Type.GetType(DbNs & parts(0), False)
                    If t Is Nothing Then t = Type.GetType(parts(0), False)
                    If t Is Nothing OrElse Not GetType(Element).IsAssignableFrom(t) Then Throw New FormatException("unknown element class " & parts(0))
                    Dim e = DirectCast(Activator.CreateInstance(t, True), Element)
                    e.Doc = doc
                    LoadElement(e, fields)
                    doc.AddElement(e)
                    If Field(fields, "sel") = "1" Then doc.SelectedIds.Add(e.Id)
            End Select
        End Sub

        ' ---- records ----

        Friend Function DocumentLine(doc As Document) As String
            Dim sb As New StringBuilder("Document")
            Add(sb, "title", doc.TitleValue)
            If doc.IsFamily Then Add(sb, "family", "1")
            If doc.ActiveViewId <> ElementId.InvalidElementId Then Add(sb, "activeview", doc.ActiveViewId.ToString())
            AddBag(sb, doc.Bag)
            Return sb.ToString()
        End Function

        Friend Sub LoadDocument(doc As Document, f As Dictionary(Of String, String))
            If f.ContainsKey("title") Then doc.TitleValue = f("title")
            doc.IsFamily = Field(f, "family") = "1"
            doc.ActiveViewId = IdField(f, "activeview")
            doc.Bag = ReadBag(f)
        End Sub

        Private Function CategoryLines(doc As Document) As IEnumerable(Of String)
            Dim lines As New List(Of String)
            For Each c In doc.Settings.Categories.All.OrderBy(Function(x) If(x.IsBuiltIn, Integer.MinValue, x.Id.IntegerValue))
                If c.IsBuiltIn AndAlso c.Bag.Count = 0 AndAlso (c.Parent IsNot Nothing OrElse c.Name = Category.DefaultName(c.BuiltInCategory)) Then Continue For
                Dim sb As New StringBuilder("Category")
                Add(sb, "id", CategoryText(c.Id))
                Add(sb, "name", c.Name)
                If c.Parent IsNot Nothing Then Add(sb, "parent", CategoryText(c.Parent.Id))
                AddBag(sb, c.Bag)
                lines.Add(sb.ToString())
            Next
            Return lines
        End Function

        Private Sub LoadCategory(doc As Document, f As Dictionary(Of String, String))
            Dim cats = doc.Settings.Categories
            Dim id = CategoryId(Field(f, "id"))
            Dim c = cats.ById(id)
            If c Is Nothing Then
                Dim parent = If(f.ContainsKey("parent"), cats.ById(CategoryId(f("parent"))), Nothing)
                c = New Category(doc, id, Field(f, "name"), parent)
                cats.Add(c)
                doc.NextIdValue = Math.Max(doc.NextIdValue, id.IntegerValue + 1)
            ElseIf f.ContainsKey("name") Then
                cats.Rename(c, f("name"))
            End If
            c.Bag = ReadBag(f)
        End Sub

        Friend Function ElementLine(e As Element) As String
            Dim sb As New StringBuilder(ClassName(e.GetType()))
            Add(sb, "id", e.IdValue.ToString())
            Add(sb, "name", e.ElementName)
            If e.CategoryId <> ElementId.InvalidElementId Then Add(sb, "cat", CategoryText(e.CategoryId))
            AddId(sb, "type", e.TypeId)
            AddId(sb, "level", e.LevelIdValue)
            AddId(sb, "host", e.HostId)
            AddId(sb, "ownerview", e.OwnerViewIdValue)
            If e.LocationValue IsNot Nothing Then Add(sb, "loc", LocationText(e.LocationValue))
            If e.UniqueIdValue IsNot Nothing Then Add(sb, "uid", e.UniqueIdValue)
            AddBag(sb, e.Bag)
            For Each p In e.Params
                Dim d = p.Def
                Dim key = If(d.BuiltInParameter <> BuiltInParameter.INVALID,
                             "p." & d.BuiltInParameter.ToString() & If(d.Name <> BuiltInNames.DisplayName(d.BuiltInParameter), "@" & d.Name, ""),
                             "p:" & d.Name & If(d.SharedGuid <> Guid.Empty, "#" & d.SharedGuid.ToString(), ""))
                Dim t As String = Nothing, text As String = Nothing
                EncodeValue(p.Value, t, text)
                If t Is Nothing Then t = TypeCode(p.StorageType)
                Add(sb, key & ":" & t & If(p.ReadOnlyFlag, "!", ""), text)
            Next
            Return sb.ToString()
        End Function

        ' Fills an element from its fields, reusing its Parameter objects where the definition is the same.
        Friend Sub LoadElement(e As Element, f As Dictionary(Of String, String))
            Dim doc = e.Doc
            e.IdValue = IdField(f, "id")
            e.ElementName = Field(f, "name")
            e.CategoryId = If(f.ContainsKey("cat"), CategoryId(f("cat")), ElementId.InvalidElementId)
            e.TypeId = IdField(f, "type")
            e.LevelIdValue = IdField(f, "level")
            e.HostId = IdField(f, "host")
            e.OwnerViewIdValue = IdField(f, "ownerview")
            e.LocationValue = If(f.ContainsKey("loc"), ParseLocation(f("loc")), Nothing)
            e.UniqueIdValue = If(f.ContainsKey("uid"), f("uid"), Nothing)
            e.Bag = ReadBag(f)
            Dim old = e.Params
            e.Params = New List(Of Parameter)
            For Each kv In f
                If Not kv.Key.StartsWith("p.") AndAlso Not kv.Key.StartsWith("p:") Then Continue For
                Dim cut = kv.Key.LastIndexOf(":"c)
                Dim t = kv.Key.Substring(cut + 1)
                Dim ro = t.EndsWith("!")
                t = t.TrimEnd("!"c)
                Dim def As InternalDefinition
                Dim head = kv.Key.Substring(2, cut - 2)
                If kv.Key.StartsWith("p.") Then
                    Dim at = head.IndexOf("@"c)
                    Dim bip = DirectCast([Enum].Parse(GetType(BuiltInParameter), If(at < 0, head, head.Substring(0, at))), BuiltInParameter)
                    def = doc.GetDefinition(bip, If(at < 0, Nothing, head.Substring(at + 1)))
                Else
                    Dim hash = head.LastIndexOf("#"c)
                    Dim g As Guid
                    If hash > 0 AndAlso Guid.TryParse(head.Substring(hash + 1), g) Then head = head.Substring(0, hash) Else g = Guid.Empty
                    def = doc.GetDefinition(head, g)
                End If
                Dim v = DecodeValue(t, kv.Value)
                Dim storage = StorageOf(t)
                Dim p = old.FirstOrDefault(Function(x) x.Definition Is def AndAlso x.StorageType = storage)
                If p Is Nothing Then
                    p = New Parameter(e, def, storage, v, ro)
                Else
                    p.Value = v
                    p.ReadOnlyFlag = ro
                End If
                e.Params.Add(p)
            Next
        End Sub

        ' ---- fields ----

        Friend Function ParseFields(parts As String()) As Dictionary(Of String, String)
            Dim f As New Dictionary(Of String, String)(StringComparer.Ordinal)
            For i = 1 To parts.Length - 1
                Dim eq = parts(i).IndexOf("="c)
                If eq < 0 Then Throw New FormatException("field without '=': " & parts(i))
                f(Unescape(parts(i).Substring(0, eq))) = Unescape(parts(i).Substring(eq + 1))
            Next
            Return f
        End Function

        Private Function Field(f As Dictionary(Of String, String), key As String) As String
            Dim v As String = Nothing
            Return If(f.TryGetValue(key, v), v, "")
        End Function

        Private Function IdField(f As Dictionary(Of String, String), key As String) As ElementId
            Dim v As String = Nothing
            Return If(f.TryGetValue(key, v), New ElementId(Integer.Parse(v, Inv)), ElementId.InvalidElementId)
        End Function

        Private Sub Add(sb As StringBuilder, key As String, value As String)
            sb.Append(ControlChars.Tab).Append(Escape(key).Replace("=", "\e")).Append("="c).Append(Escape(value))
        End Sub

        Private Sub AddId(sb As StringBuilder, key As String, id As ElementId)
            If id IsNot Nothing AndAlso id <> ElementId.InvalidElementId Then Add(sb, key, id.ToString())
        End Sub

        Private Function Escape(s As String) As String
            Return If(s, "").Replace("\", "\\").Replace(vbTab, "\t").Replace(vbLf, "\n").Replace(vbCr, "\r")
        End Function

        Private Function Unescape(s As String) As String
            If Not s.Contains("\") Then Return s
            Dim sb As New StringBuilder()
            Dim i = 0
            While i < s.Length
                If s(i) = "\"c AndAlso i + 1 < s.Length Then
                    i += 1
                    Select Case s(i)
                        Case "t"c : sb.Append(vbTab)
                        Case "n"c : sb.Append(vbLf)
                        Case "r"c : sb.Append(vbCr)
                        Case "e"c : sb.Append("="c)
                        Case Else : sb.Append(s(i))
                    End Select
                Else
                    sb.Append(s(i))
                End If
                i += 1
            End While
            Return sb.ToString()
        End Function

        Private Function ClassName(t As Type) As String
            Return If(t.FullName.StartsWith(DbNs), t.FullName.Substring(DbNs.Length), t.FullName)
        End Function

        Private Function CategoryText(id As ElementId) As String
            Return If(id.IntegerValue < -1 AndAlso [Enum].IsDefined(GetType(BuiltInCategory), id.IntegerValue),
                      CType(id.IntegerValue, BuiltInCategory).ToString(), id.ToString())
        End Function

        Private Function CategoryId(text As String) As ElementId
            Dim n As Integer
            If Integer.TryParse(text, NumberStyles.Integer, Inv, n) Then Return New ElementId(n)
            Return New ElementId(DirectCast([Enum].Parse(GetType(BuiltInCategory), text), BuiltInCategory))
        End Function

        ' ---- typed values (parameters and bags) ----

        Private Function TypeCode(s As StorageType) As String
            Select Case s
                Case StorageType.Integer : Return "i"
                Case StorageType.Double : Return "d"
                Case StorageType.ElementId : Return "e"
                Case Else : Return "s"
            End Select
        End Function

        Private Function StorageOf(t As String) As StorageType
            Select Case t
                Case "i" : Return StorageType.Integer
                Case "d" : Return StorageType.Double
                Case "e" : Return StorageType.ElementId
                Case "s" : Return StorageType.String
                Case Else : Throw New FormatException("unknown parameter type " & t)
            End Select
        End Function

        ' Value -> type code and text; a Nothing value gives no type code (the caller picks it) and an empty text.
        Friend Sub EncodeValue(v As Object, ByRef t As String, ByRef text As String)
            text = ""
            If v Is Nothing Then Return
            If TypeOf v Is String Then
                t = "s" : text = CStr(v)
            ElseIf TypeOf v Is Integer Then
                t = "i" : text = CInt(v).ToString(Inv)
            ElseIf TypeOf v Is Double Then
                t = "d" : text = Num(CDbl(v))
            ElseIf TypeOf v Is Boolean Then
                t = "b" : text = If(CBool(v), "1", "0")
            ElseIf TypeOf v Is ElementId Then
                t = "e" : text = v.ToString()
            ElseIf TypeOf v Is XYZ Then
                Dim p = DirectCast(v, XYZ)
                t = "x" : text = Num(p.X) & " " & Num(p.Y) & " " & Num(p.Z)
            ElseIf TypeOf v Is Color Then
                Dim c = DirectCast(v, Color)
                t = "c" : text = If(c.IsValid, c.Red & " " & c.Green & " " & c.Blue, "")
            ElseIf TypeOf v Is IEnumerable(Of ElementId) Then
                t = "E" : text = String.Join(" ", DirectCast(v, IEnumerable(Of ElementId)))
            Else
                Throw New NotSupportedException("cannot save a value of type " & v.GetType().Name)
            End If
        End Sub

        ' An empty text reads back as no value, except for strings.
        Friend Function DecodeValue(t As String, text As String) As Object
            If text = "" AndAlso t <> "s" Then Return Nothing
            Select Case t
                Case "s" : Return text
                Case "i" : Return Integer.Parse(text, Inv)
                Case "d" : Return Double.Parse(text, Inv)
                Case "b" : Return text = "1"
                Case "e" : Return New ElementId(Integer.Parse(text, Inv))
                Case "x"
                    Dim n = Nums(text)
                    Return New XYZ(n(0), n(1), n(2))
                Case "c"
                    Dim n = Nums(text)
                    Return New Color(CByte(n(0)), CByte(n(1)), CByte(n(2)))
                Case "E" : Return text.Split(" "c).Select(Function(s) New ElementId(Integer.Parse(s, Inv))).ToList()
                Case Else : Throw New FormatException("unknown value type " & t)
            End Select
        End Function

        Private Sub AddBag(sb As StringBuilder, bag As Dictionary(Of String, Object))
            For Each kv In bag
                Dim t As String = Nothing, text As String = Nothing
                EncodeValue(kv.Value, t, text)
                Add(sb, "x." & kv.Key & ":" & t, text)
            Next
        End Sub

        Private Function ReadBag(f As Dictionary(Of String, String)) As Dictionary(Of String, Object)
            Dim bag As New Dictionary(Of String, Object)(StringComparer.Ordinal)
            For Each kv In f
                If Not kv.Key.StartsWith("x.") Then Continue For
                Dim cut = kv.Key.LastIndexOf(":"c)
                bag(kv.Key.Substring(2, cut - 2)) = DecodeValue(kv.Key.Substring(cut + 1), kv.Value)
            Next
            Return bag
        End Function

        Friend Function Num(d As Double) As String
            Return d.ToString("R", Inv)
        End Function

        Friend Function Nums(text As String) As Double()
            Return text.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) Double.Parse(s, Inv)).ToArray()
        End Function

        ' Points as text: "x y z" each, separated by ";".
        Friend Function PointsText(pts As IEnumerable(Of XYZ)) As String
            Return String.Join(";", pts.Select(Function(p) Num(p.X) & " " & Num(p.Y) & " " & Num(p.Z)))
        End Function

        Friend Function Points(text As String) As List(Of XYZ)
            Return text.Split({";"c}, StringSplitOptions.RemoveEmptyEntries).Select(AddressOf Nums).Select(Function(n) New XYZ(n(0), n(1), n(2))).ToList()
        End Function

        ' A curve as text: its class and its numbers ("Line x1 y1 z1 x2 y2 z2").
        Friend Function CurveText(c As Curve) As String
            Return ClassName(c.GetType()) & " " & String.Join(" ", c.Numbers().Select(AddressOf Num))
        End Function

        Friend Function ParseCurve(text As String) As Curve
            Dim parts = text.Trim().Split({" "c}, 2, StringSplitOptions.RemoveEmptyEntries)
            Dim c = DirectCast(Activator.CreateInstance(Type.GetType(DbNs & parts(0), True), True), Curve)
            c.SetNumbers(Nums(parts(1)))
            Return c
        End Function

        ' ---- locations ----

        Private Function LocationText(l As Location) As String
            If TypeOf l Is LocationPoint Then
                Dim lp = DirectCast(l, LocationPoint)
                Return "P " & Num(lp.Point.X) & " " & Num(lp.Point.Y) & " " & Num(lp.Point.Z) & " " & Num(lp.Rotation)
            End If
            Return "C " & CurveText(DirectCast(l, LocationCurve).Curve)
        End Function

        Private Function ParseLocation(text As String) As Location
            If text.StartsWith("C") Then Return New LocationCurve(ParseCurve(text.Substring(1)))
            Dim n = Nums(text.Substring(1))
            Return New LocationPoint(New XYZ(n(0), n(1), n(2)), If(n.Length > 3, n(3), 0.0))
        End Function
    End Module

    Friend Module ElementCopies
        ' A copy of an element (through its model-file line) under a new id in the target document.
        Friend Function CopyOf(e As Element, target As Document) As Element
            Dim c = DirectCast(Activator.CreateInstance(e.GetType(), True), Element)
            c.Doc = target
            ModelFile.LoadElement(c, ModelFile.ParseFields(ModelFile.ElementLine(e).Split(ControlChars.Tab)))
            c.IdValue = ElementId.InvalidElementId
            c.UniqueIdValue = Nothing
            Return target.AddElement(c)
        End Function
    End Module

    ' Snapshots for transactions: every element's line (with the element object), the document line and
    ' the categories; Restore puts the same objects back and re-reads their lines.
    Partial Public Class Document
        Friend Class Snapshot
            Friend Lines As New List(Of KeyValuePair(Of Element, String))
            Friend DocLine As String
            Friend Selected As List(Of ElementId)
            Friend NextId As Integer
            Friend Cats As New List(Of Tuple(Of Category, String, Dictionary(Of String, Object)))
        End Class

        Friend Function TakeSnapshot() As Snapshot
            Dim s As New Snapshot With {.DocLine = ModelFile.DocumentLine(Me), .Selected = New List(Of ElementId)(SelectedIds), .NextId = NextIdValue}
            For Each e In Store.Values
                s.Lines.Add(New KeyValuePair(Of Element, String)(e, ModelFile.ElementLine(e)))
            Next
            For Each c In Settings.Categories.All
                s.Cats.Add(Tuple.Create(c, c.Name, New Dictionary(Of String, Object)(c.Bag)))
            Next
            Return s
        End Function

        Friend Sub Restore(s As Snapshot)
            Store.Clear()
            For Each kv In s.Lines
                ModelFile.LoadElement(kv.Key, ModelFile.ParseFields(kv.Value.Split(ControlChars.Tab)))
                Store(kv.Key.IdValue.IntegerValue) = kv.Key
            Next
            ModelFile.LoadDocument(Me, ModelFile.ParseFields(s.DocLine.Split(ControlChars.Tab)))
            SelectedIds = s.Selected
            NextIdValue = Math.Max(NextIdValue, s.NextId) ' ids handed out (to definitions too) are not handed out again
            Dim cats = Settings.Categories
            cats.Reset(s.Cats.Select(Function(c) c.Item1))
            For Each c In s.Cats
                If c.Item1.Name <> c.Item2 Then cats.Rename(c.Item1, c.Item2)
                c.Item1.Bag = c.Item3
            Next
        End Sub
    End Class

End Namespace
