' Plain stand-in for the host API's schedules (ViewSchedule, ScheduleDefinition, ScheduleField, ScheduleFieldId,
' SchedulableField, ScheduleFilter, ScheduleSortGroupField, ScheduleSheetInstance, TableCellStyle,
' ViewScheduleExportOptions), written from the plug-in's calls.
' A schedule keeps its definition in its property bag, so that the model file and transactions keep it:
'   category (s: BuiltInCategory name or id), keyschedule (b), keyparameter (s), revisionschedule (b)
'   fields (s: the field ids in order, space separated), nextfield (i)
'   field.<id>.param (s: BuiltInParameter name, or the id of a parameter element), field.<id>.type (i),
'     .heading (s), .name (s: a field without a parameter), .hidden (b), .gridwidth (d), .sheetwidth (d),
'     .orientation (i), .align (i), .display (i), .percentby (i), .percentof (i), .totalbyassembly (b)
'   filters (i), filter.<n>.field (i), filter.<n>.type (i), filter.<n>.value (d, s, i or e)
'   sorts (i), sort.<n>.field (i), sort.<n>.order (i), sort.<n>.blank/.footer/.count/.title/.header (b)
'   segments (i: 1 when not split), segment.<n>.height (d)
' A field whose parameter element is deleted leaves the schedule. The rows are the model elements of the
' schedule's category that pass its filters (Equal), in the order of its sort fields.
' A sheet instance is owned by its sheet and hosted by its schedule (deleting either deletes it); its point
' is its location; its bag holds segment (i: -1 for the whole schedule) and rotation (i).
Namespace Autodesk.Revit.DB

    Partial Public Class ViewSchedule
        Public ReadOnly Property Definition As ScheduleDefinition
            Get
                Return New ScheduleDefinition(Me)
            End Get
        End Property

        Public ReadOnly Property IsTitleblockRevisionSchedule As Boolean
            Get
                Return GetProp(Of Boolean)("revisionschedule", False)
            End Get
        End Property

        Public ReadOnly Property KeyScheduleParameterName As String
            Get
                Return GetProp(Of String)("keyparameter", "")
            End Get
        End Property

        ' ---- segments ----

        Public ReadOnly Property IsSplit As Boolean
            Get
                Return GetSegmentCount() > 1
            End Get
        End Property

        Public Function GetSegmentCount() As Integer
            Return GetProp(Of Integer)("segments", 1)
        End Function

        ' Placements of the whole schedule then show its first segment.
        Public Sub Split(segmentCount As Integer)
            If segmentCount < 2 Then Throw New ArgumentException("A schedule is split into two segments or more.")
            For n = 0 To GetSegmentCount() - 1
                SetProp("segment." & n & ".height", Nothing)
            Next
            SetProp("segments", segmentCount)
            For Each s In Instances()
                If s.SegmentIndex < 0 Then s.SetProp("segment", 0)
            Next
        End Sub

        ' Removes a segment with its placements; the segments after it move up. One segment left is no split.
        Public Sub DeleteSegment(segmentIndex As Integer)
            Dim count = GetSegmentCount()
            If count < 2 OrElse segmentIndex < 0 OrElse segmentIndex >= count Then Throw New ArgumentOutOfRangeException(NameOf(segmentIndex))
            Doc.Delete(Instances().Where(Function(s) s.SegmentIndex = segmentIndex).Select(Function(s) s.Id).ToList())
            For n = segmentIndex To count - 2
                SetProp("segment." & n & ".height", GetProp("segment." & (n + 1) & ".height"))
            Next
            SetProp("segment." & (count - 1) & ".height", Nothing)
            For Each s In Instances()
                If s.SegmentIndex > segmentIndex Then s.SetProp("segment", s.SegmentIndex - 1)
                If count = 2 Then s.SetProp("segment", Nothing)
            Next
            SetProp("segments", If(count = 2, Nothing, CObj(count - 1)))
            If count = 2 Then SetProp("segment.0.height", Nothing)
        End Sub

        Public Function GetSegmentHeight(segmentIndex As Integer) As Double
            Return GetProp(Of Double)("segment." & segmentIndex & ".height", 0.0)
        End Function

        Public Sub SetSegmentHeight(segmentIndex As Integer, height As Double)
            SetProp("segment." & segmentIndex & ".height", height)
        End Sub

        ' The placements of a segment, or of the whole schedule for -1.
        Public Function GetScheduleInstances(segmentIndex As Integer) As IList(Of ElementId)
            Return Instances().Where(Function(s) segmentIndex = -1 OrElse s.SegmentIndex = segmentIndex).Select(Function(s) s.Id).ToList()
        End Function

        Private Function Instances() As List(Of ScheduleSheetInstance)
            Return Doc.Elements.OfType(Of ScheduleSheetInstance)().Where(Function(s) s.HostId = Id).ToList()
        End Function

        ' ---- export ----

        ' Writes the title (if asked), the headings of the shown fields and one line a row, each cell in quotes.
        Public Sub Export(folder As String, name As String, options As ViewScheduleExportOptions)
            Dim def = Definition
            Dim fields = def.Fields().Where(Function(f) Not f.IsHidden).ToList()
            Dim cells = Function(values As IEnumerable(Of String)) String.Join(options.FieldDelimiter, values.Select(Function(v) """" & If(v, "").Replace("""", """""") & """"))
            Dim lines As New List(Of String)
            If options.Title Then lines.Add(cells({Me.Name}))
            lines.Add(cells(fields.Select(Function(f) f.ColumnHeading)))
            For Each e In def.Rows()
                lines.Add(cells(fields.Select(Function(f) f.Text(e))))
            Next
            IO.File.WriteAllLines(IO.Path.Combine(folder, name), lines)
        End Sub
    End Class

    Partial Public Class ViewScheduleExportOptions
        Public Property FieldDelimiter As String = vbTab
        Public Property Title As Boolean = True
    End Class

    Partial Public Class ScheduleDefinition
        Friend ReadOnly Schedule As ViewSchedule

        Friend Sub New(schedule As ViewSchedule)
            Me.Schedule = schedule
        End Sub

        Public ReadOnly Property CategoryId As ElementId
            Get
                Return IdOfText(Schedule.GetProp(Of String)("category", ""), True)
            End Get
        End Property

        Public ReadOnly Property IsKeySchedule As Boolean
            Get
                Return Schedule.GetProp(Of Boolean)("keyschedule", False)
            End Get
        End Property

        ' ---- fields ----

        Friend Function Fields() As List(Of ScheduleField)
            Dim ids = Schedule.GetProp(Of String)("fields", "").Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            Return ids.Select(Function(t) New ScheduleField(Schedule, Integer.Parse(t, CultureInfo.InvariantCulture))).Where(Function(f) f.Exists).ToList()
        End Function

        Public Function GetFieldCount() As Integer
            Return Fields().Count
        End Function

        Public Function GetField(index As Integer) As ScheduleField
            Return Fields()(index)
        End Function

        Public Function GetField(fieldId As ScheduleFieldId) As ScheduleField
            Return Fields().First(Function(f) f.FieldId.Value = fieldId.Value)
        End Function

        Public Function GetFieldId(index As Integer) As ScheduleFieldId
            Return GetField(index).FieldId
        End Function

        Public Function GetFieldIndex(fieldId As ScheduleFieldId) As Integer
            Return Fields().FindIndex(Function(f) f.FieldId.Value = fieldId.Value)
        End Function

        Public Function InsertField(field As SchedulableField, index As Integer) As ScheduleField
            Dim list = Fields()
            If index < 0 OrElse index > list.Count Then Throw New ArgumentOutOfRangeException(NameOf(index))
            Dim id = Schedule.GetProp(Of Integer)("nextfield", 1)
            Schedule.SetProp("nextfield", id + 1)
            Schedule.SetProp("field." & id & ".param", TextOfId(field.ParameterId))
            Schedule.SetProp("field." & id & ".type", CInt(field.FieldType))
            Dim f As New ScheduleField(Schedule, id)
            list.Insert(index, f)
            Schedule.SetProp("fields", String.Join(" ", list.Select(Function(x) x.FieldId.Value)))
            Return f
        End Function

        ' The parameters that the elements of the schedule's category hold.
        Public Function GetSchedulableFields() As IList(Of SchedulableField)
            Dim ids As New List(Of ElementId)
            For Each e In Elements()
                For Each p In e.Params
                    Dim id = If(p.Def.BuiltInParameter <> BuiltInParameter.INVALID, New ElementId(p.Def.BuiltInParameter), ParameterElementId(p.Definition.Name))
                    If id <> ElementId.InvalidElementId AndAlso Not ids.Contains(id) Then ids.Add(id)
                Next
            Next
            ' In this stub every schedulable field comes back with the Instance field type. Revit
            ' also offers fields of other field types, such as element-type parameters and Count.
            Return ids.Select(Function(id) New SchedulableField(ScheduleFieldType.Instance, id)).ToList()
        End Function

        Private Function ParameterElementId(name As String) As ElementId
            Dim pe = Schedule.Doc.Elements.FirstOrDefault(Function(e) e.Name = name AndAlso (TypeOf e Is ParameterElement OrElse TypeOf e Is SharedParameterElement))
            Return If(pe Is Nothing, ElementId.InvalidElementId, pe.Id)
        End Function

        ' ---- filters and sort/group fields (kept as copies, as they are handed out) ----

        Public Function GetFilters() As IList(Of ScheduleFilter)
            Dim list As New List(Of ScheduleFilter)
            For n = 0 To Schedule.GetProp(Of Integer)("filters", 0) - 1
                Dim k = "filter." & n & "."
                list.Add(New ScheduleFilter(New ScheduleFieldId(Schedule.GetProp(Of Integer)(k & "field", 0)),
                                            CType(Schedule.GetProp(Of Integer)(k & "type", 0), ScheduleFilterType), Schedule.GetProp(k & "value")))
            Next
            Return list
        End Function

        Public Sub AddFilter(filter As ScheduleFilter)
            InsertFilter(filter, GetFilters().Count)
        End Sub

        Public Sub InsertFilter(filter As ScheduleFilter, index As Integer)
            Dim list = GetFilters()
            If index < 0 OrElse index > list.Count Then Throw New ArgumentOutOfRangeException(NameOf(index))
            list.Insert(index, filter)
            For n = 0 To list.Count - 1
                Dim k = "filter." & n & "."
                Schedule.SetProp(k & "field", list(n).FieldId.Value)
                Schedule.SetProp(k & "type", CInt(list(n).FilterType))
                Schedule.SetProp(k & "value", list(n).Value)
            Next
            Schedule.SetProp("filters", list.Count)
        End Sub

        Public Function GetSortGroupFields() As IList(Of ScheduleSortGroupField)
            Dim list As New List(Of ScheduleSortGroupField)
            For n = 0 To Schedule.GetProp(Of Integer)("sorts", 0) - 1
                Dim k = "sort." & n & "."
                list.Add(New ScheduleSortGroupField(New ScheduleFieldId(Schedule.GetProp(Of Integer)(k & "field", 0)),
                                                    CType(Schedule.GetProp(Of Integer)(k & "order", 0), ScheduleSortOrder)) With {
                    .ShowBlankLine = Schedule.GetProp(Of Boolean)(k & "blank", False), .ShowFooter = Schedule.GetProp(Of Boolean)(k & "footer", False),
                    .ShowFooterCount = Schedule.GetProp(Of Boolean)(k & "count", False), .ShowFooterTitle = Schedule.GetProp(Of Boolean)(k & "title", False),
                    .ShowHeader = Schedule.GetProp(Of Boolean)(k & "header", False)})
            Next
            Return list
        End Function

        Public Sub AddSortGroupField(field As ScheduleSortGroupField)
            InsertSortGroupField(field, GetSortGroupFields().Count)
        End Sub

        Public Sub InsertSortGroupField(field As ScheduleSortGroupField, index As Integer)
            Dim list = GetSortGroupFields()
            If index < 0 OrElse index > list.Count Then Throw New ArgumentOutOfRangeException(NameOf(index))
            list.Insert(index, field)
            For n = 0 To list.Count - 1
                Dim k = "sort." & n & ".", s = list(n)
                Schedule.SetProp(k & "field", s.FieldId.Value)
                Schedule.SetProp(k & "order", CInt(s.SortOrder))
                Schedule.SetProp(k & "blank", If(s.ShowBlankLine, CObj(True), Nothing))
                Schedule.SetProp(k & "footer", If(s.ShowFooter, CObj(True), Nothing))
                Schedule.SetProp(k & "count", If(s.ShowFooterCount, CObj(True), Nothing))
                Schedule.SetProp(k & "title", If(s.ShowFooterTitle, CObj(True), Nothing))
                Schedule.SetProp(k & "header", If(s.ShowHeader, CObj(True), Nothing))
            Next
            Schedule.SetProp("sorts", list.Count)
        End Sub

        ' ---- rows ----

        Private Function Elements() As IEnumerable(Of Element)
            Dim cat = CategoryId
            Return Schedule.Doc.Elements.Where(Function(e) e.CategoryId = cat AndAlso Not TypeOf e Is ElementType)
        End Function

        Friend Function Rows() As List(Of Element)
            Dim fields = Me.Fields()
            Dim filters = GetFilters()
            ' FilterType is never read here, so every filter acts as an Equal test in this stub.
            ' Revit applies each filter's own type, such as greater than, contains or has value.
            Dim found = Elements().Where(Function(e) filters.All(Function(f) f.Passes(fields.FirstOrDefault(Function(x) x.FieldId.Value = f.FieldId.Value), e))).ToList()
            Dim sorts = GetSortGroupFields()
            found.Sort(Function(a, b)
                          For Each s In sorts
                              Dim f = fields.FirstOrDefault(Function(x) x.FieldId.Value = s.FieldId.Value)
                              If f Is Nothing Then Continue For
                              Dim c = CompareValues(f.Value(a), f.Value(b))
                              If c <> 0 Then Return If(s.SortOrder = ScheduleSortOrder.Descending, -c, c)
                          Next
                          Return a.Id.CompareTo(b.Id)
                      End Function)
            Return found
        End Function

        Private Shared Function CompareValues(a As Object, b As Object) As Integer
            If TypeOf a Is Double OrElse TypeOf a Is Integer Then
                If TypeOf b Is Double OrElse TypeOf b Is Integer Then Return CDbl(a).CompareTo(CDbl(b))
            End If
            Return String.Compare(If(a, "").ToString(), If(b, "").ToString(), StringComparison.CurrentCulture)
        End Function

        ' A category or parameter id as saved: the built-in name, or the number.
        Friend Shared Function TextOfId(id As ElementId) As String
            If id.IntegerValue < -1 AndAlso [Enum].IsDefined(GetType(BuiltInParameter), id.IntegerValue) Then Return CType(id.IntegerValue, BuiltInParameter).ToString()
            Return id.IntegerValue.ToString(CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function IdOfText(text As String, category As Boolean) As ElementId
            Dim n As Integer
            If text = "" Then Return ElementId.InvalidElementId
            If Integer.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, n) Then Return New ElementId(n)
            Return New ElementId(CInt([Enum].Parse(If(category, GetType(BuiltInCategory), GetType(BuiltInParameter)), text)))
        End Function
    End Class

    Partial Public Class ScheduleFieldId
        Friend ReadOnly Value As Integer

        Friend Sub New(value As Integer)
            Me.Value = value
        End Sub
    End Class

    ' A field of a schedule, read and written in the schedule's bag.
    Partial Public Class ScheduleField
        Friend ReadOnly Schedule As ViewSchedule
        Public ReadOnly Property FieldId As ScheduleFieldId

        Friend Sub New(schedule As ViewSchedule, id As Integer)
            Me.Schedule = schedule
            FieldId = New ScheduleFieldId(id)
        End Sub

        Private Function Key(name As String) As String
            Return "field." & FieldId.Value & "." & name
        End Function

        Private Function Prop(Of T)(name As String, fallback As T) As T
            Return Schedule.GetProp(Of T)(Key(name), fallback)
        End Function

        ' Gone when its parameter element has been deleted.
        Friend ReadOnly Property Exists As Boolean
            Get
                Dim id = ParameterId
                Return id.IntegerValue <= 0 OrElse Schedule.Doc.GetElement(id) IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property Definition As ScheduleDefinition
            Get
                Return Schedule.Definition
            End Get
        End Property

        Public ReadOnly Property ParameterId As ElementId
            Get
                Return ScheduleDefinition.IdOfText(Prop(Of String)("param", ""), False)
            End Get
        End Property

        Public ReadOnly Property FieldType As ScheduleFieldType
            Get
                Return CType(Prop(Of Integer)("type", 0), ScheduleFieldType)
            End Get
        End Property

        ' The parameter's name (a built-in parameter's, or the parameter element's), else the saved name.
        Public Function GetName() As String
            Dim id = ParameterId
            If id.IntegerValue < -1 Then Return Schedule.Doc.GetDefinition(CType(id.IntegerValue, BuiltInParameter)).Name
            Dim pe = If(id.IntegerValue > 0, Schedule.Doc.GetElement(id), Nothing)
            Return If(pe IsNot Nothing, pe.Name, Prop(Of String)("name", ""))
        End Function

        Public Function GetSchedulableField() As SchedulableField
            Return New SchedulableField(FieldType, ParameterId)
        End Function

        Public Property ColumnHeading As String
            Get
                Return Prop(Of String)("heading", GetName())
            End Get
            Set(value As String)
                Schedule.SetProp(Key("heading"), value)
            End Set
        End Property

        Public Property IsHidden As Boolean
            Get
                Return Prop(Of Boolean)("hidden", False)
            End Get
            Set(value As Boolean)
                Schedule.SetProp(Key("hidden"), value)
            End Set
        End Property

        Public Property GridColumnWidth As Double
            Get
                Return Prop(Of Double)("gridwidth", 0.0)
            End Get
            Set(value As Double)
                Schedule.SetProp(Key("gridwidth"), value)
            End Set
        End Property

        Public Property SheetColumnWidth As Double
            Get
                Return Prop(Of Double)("sheetwidth", 0.0)
            End Get
            Set(value As Double)
                Schedule.SetProp(Key("sheetwidth"), value)
            End Set
        End Property

        Public Property HeadingOrientation As ScheduleHeadingOrientation
            Get
                Return CType(Prop(Of Integer)("orientation", 0), ScheduleHeadingOrientation)
            End Get
            Set(value As ScheduleHeadingOrientation)
                Schedule.SetProp(Key("orientation"), CInt(value))
            End Set
        End Property

        Public Property HorizontalAlignment As ScheduleHorizontalAlignment
            Get
                Return CType(Prop(Of Integer)("align", 0), ScheduleHorizontalAlignment)
            End Get
            Set(value As ScheduleHorizontalAlignment)
                Schedule.SetProp(Key("align"), CInt(value))
            End Set
        End Property

        Public Property DisplayType As ScheduleFieldDisplayType
            Get
                Return CType(Prop(Of Integer)("display", 0), ScheduleFieldDisplayType)
            End Get
            Set(value As ScheduleFieldDisplayType)
                Schedule.SetProp(Key("display"), CInt(value))
            End Set
        End Property

        Public Property PercentageBy As ScheduleFieldId
            Get
                Dim v = Schedule.GetProp(Key("percentby"))
                Return If(v Is Nothing, Nothing, New ScheduleFieldId(CInt(v)))
            End Get
            Set(value As ScheduleFieldId)
                Schedule.SetProp(Key("percentby"), If(value Is Nothing, Nothing, CObj(value.Value)))
            End Set
        End Property

        Public Property PercentageOf As ScheduleFieldId
            Get
                Dim v = Schedule.GetProp(Key("percentof"))
                Return If(v Is Nothing, Nothing, New ScheduleFieldId(CInt(v)))
            End Get
            Set(value As ScheduleFieldId)
                Schedule.SetProp(Key("percentof"), If(value Is Nothing, Nothing, CObj(value.Value)))
            End Set
        End Property

        ' Assemblies are not modelled: no field totals by assembly type.
        Public ReadOnly Property CanTotalByAssemblyType As Boolean
            Get
                Return False
            End Get
        End Property

        Public Property TotalByAssemblyType As Boolean
            Get
                Return Prop(Of Boolean)("totalbyassembly", False)
            End Get
            Set(value As Boolean)
                Schedule.SetProp(Key("totalbyassembly"), value)
            End Set
        End Property

        ' The field follows the project's units and the schedule's style: it has no format or style of its own.
        Public Function GetFormatOptions() As FormatOptions
            ' This stub returns null. Revit returns a FormatOptions object for the field, whose
            ' UseDefault reports whether it follows the project units.
            Return Nothing
        End Function

        ''' <summary>
        ''' This stub discards the options, so GetFormatOptions still gives null afterwards. Revit
        ''' stores them on the field.
        ''' </summary>
        Public Sub SetFormatOptions(options As FormatOptions)
        End Sub

        Public Function GetStyle() As TableCellStyle
            ' This stub gives a fresh default TableCellStyle on each call. Revit reports the style
            ' stored for the field.
            Return New TableCellStyle()
        End Function

        ''' <summary>
        ''' This stub discards the style, so GetStyle never reflects it. Revit applies it to the
        ''' field.
        ''' </summary>
        Public Sub SetStyle(style As TableCellStyle)
        End Sub

        ' The element's parameter for this field (on the element, else on its type).
        Friend Function ParameterOf(e As Element) As Parameter
            Dim id = ParameterId, p As Parameter = Nothing
            For Each x In {e, e.Document.GetElement(e.GetTypeId())}
                If x Is Nothing Then Continue For
                If id.IntegerValue < -1 Then
                    p = x.Parameter(CType(id.IntegerValue, BuiltInParameter))
                ElseIf id.IntegerValue > 0 Then
                    p = x.LookupParameter(GetName())
                End If
                If p IsNot Nothing Then Return p
            Next
            Return Nothing
        End Function

        Friend Function Value(e As Element) As Object
            Dim p = ParameterOf(e)
            Return If(p Is Nothing, Nothing, p.CurrentValue)
        End Function

        Friend Function Text(e As Element) As String
            Dim p = ParameterOf(e)
            If p Is Nothing Then Return ""
            Return If(p.StorageType = StorageType.String, p.AsString(), p.AsValueString())
        End Function
    End Class

    Partial Public Class SchedulableField
        Public Property FieldType As ScheduleFieldType
        Public Property ParameterId As ElementId = ElementId.InvalidElementId

        Public Sub New()
        End Sub

        Friend Sub New(fieldType As ScheduleFieldType, parameterId As ElementId)
            Me.FieldType = fieldType
            Me.ParameterId = parameterId
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim o = TryCast(obj, SchedulableField)
            Return o IsNot Nothing AndAlso o.FieldType = FieldType AndAlso o.ParameterId = ParameterId
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return ParameterId.IntegerValue
        End Function
    End Class

    Partial Public Class ScheduleFilter
        Public ReadOnly Property FieldId As ScheduleFieldId
        Public ReadOnly Property FilterType As ScheduleFilterType
        Friend ReadOnly Value As Object

        Friend Sub New(fieldId As ScheduleFieldId, filterType As ScheduleFilterType, value As Object)
            Me.FieldId = fieldId
            Me.FilterType = filterType
            Me.Value = value
        End Sub

        Public Sub New(fieldId As ScheduleFieldId, filterType As ScheduleFilterType)
            Me.New(fieldId, filterType, CObj(Nothing))
        End Sub

        Public Sub New(fieldId As ScheduleFieldId, filterType As ScheduleFilterType, value As Double)
            Me.New(fieldId, filterType, CObj(value))
        End Sub

        Public Sub New(fieldId As ScheduleFieldId, filterType As ScheduleFilterType, value As String)
            Me.New(fieldId, filterType, CObj(value))
        End Sub

        Public Sub New(fieldId As ScheduleFieldId, filterType As ScheduleFilterType, value As Integer)
            Me.New(fieldId, filterType, CObj(value))
        End Sub

        Public Sub New(fieldId As ScheduleFieldId, filterType As ScheduleFilterType, value As ElementId)
            Me.New(fieldId, filterType, CObj(value))
        End Sub

        Public ReadOnly Property IsDoubleValue As Boolean
            Get
                Return TypeOf Value Is Double
            End Get
        End Property

        Public ReadOnly Property IsStringValue As Boolean
            Get
                Return TypeOf Value Is String
            End Get
        End Property

        Public ReadOnly Property IsIntegerValue As Boolean
            Get
                Return TypeOf Value Is Integer
            End Get
        End Property

        Public ReadOnly Property IsElementIdValue As Boolean
            Get
                Return TypeOf Value Is ElementId
            End Get
        End Property

        Public Function GetDoubleValue() As Double
            Return CDbl(Value)
        End Function

        Public Function GetStringValue() As String
            Return CStr(Value)
        End Function

        Public Function GetIntegerValue() As Integer
            Return CInt(Value)
        End Function

        Public Function GetElementIdValue() As ElementId
            Return DirectCast(Value, ElementId)
        End Function

        ' Equal: the element's value of the field is the filter's value (a filter on a missing field passes).
        Friend Function Passes(field As ScheduleField, e As Element) As Boolean
            If field Is Nothing Then Return True
            Dim v = field.Value(e)
            If TypeOf Value Is Double AndAlso (TypeOf v Is Double OrElse TypeOf v Is Integer) Then Return Math.Abs(CDbl(v) - CDbl(Value)) < 0.000000001
            If TypeOf Value Is String Then Return field.Text(e) = CStr(Value)
            Return Equals(v, Value)
        End Function
    End Class

    Partial Public Class ScheduleSortGroupField
        Public ReadOnly Property FieldId As ScheduleFieldId
        Public Property SortOrder As ScheduleSortOrder
        Public Property ShowBlankLine As Boolean
        Public Property ShowFooter As Boolean
        Public Property ShowFooterCount As Boolean
        Public Property ShowFooterTitle As Boolean
        Public Property ShowHeader As Boolean

        Public Sub New(fieldId As ScheduleFieldId, sortOrder As ScheduleSortOrder)
            Me.FieldId = fieldId
            Me.SortOrder = sortOrder
        End Sub
    End Class

    Partial Public Class ScheduleSheetInstance
        Public Shared Function Create(document As Document, viewSheetId As ElementId, scheduleId As ElementId, origin As XYZ) As ScheduleSheetInstance
            Return Create(document, viewSheetId, scheduleId, origin, -1)
        End Function

        Public Shared Function Create(document As Document, viewSheetId As ElementId, scheduleId As ElementId, origin As XYZ, segmentIndex As Integer) As ScheduleSheetInstance
            Dim schedule = TryCast(document.GetElement(scheduleId), ViewSchedule)
            If schedule Is Nothing OrElse Not TypeOf document.GetElement(viewSheetId) Is ViewSheet Then Throw New ArgumentException("A schedule is placed on a sheet.")
            If origin Is Nothing Then Throw New ArgumentNullException(NameOf(origin))
            If segmentIndex >= schedule.GetSegmentCount() OrElse (segmentIndex >= 0 AndAlso Not schedule.IsSplit) Then Throw New ArgumentOutOfRangeException(NameOf(segmentIndex))
            Dim s As New ScheduleSheetInstance() With {.ElementName = schedule.Name, .OwnerViewIdValue = viewSheetId, .HostId = scheduleId,
                                                      .LocationValue = New LocationPoint(origin, 0)}
            If segmentIndex >= 0 Then s.SetProp("segment", segmentIndex)
            Return document.AddElement(s)
        End Function

        Public ReadOnly Property ScheduleId As ElementId
            Get
                Return HostId
            End Get
        End Property

        Public ReadOnly Property SegmentIndex As Integer
            Get
                Return GetProp(Of Integer)("segment", -1)
            End Get
        End Property

        Public Property Point As XYZ
            Get
                Dim lp = TryCast(LocationValue, LocationPoint)
                Return If(lp Is Nothing, Nothing, lp.Point)
            End Get
            Set(value As XYZ)
                LocationValue = New LocationPoint(value, 0)
            End Set
        End Property

        Public Property Rotation As ViewportRotation
            Get
                Return CType(GetProp(Of Integer)("rotation", 0), ViewportRotation)
            End Get
            Set(value As ViewportRotation)
                SetProp("rotation", CInt(value))
            End Set
        End Property

        Public ReadOnly Property IsTitleblockRevisionSchedule As Boolean
            Get
                Dim s = TryCast(Doc.GetElement(HostId), ViewSchedule)
                Return s IsNot Nothing AndAlso s.IsTitleblockRevisionSchedule
            End Get
        End Property
    End Class

End Namespace
