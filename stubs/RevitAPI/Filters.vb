' Plain stand-in for the host API's view filters (FilterElement, ParameterFilterElement, SelectionFilterElement), their
' rules (FilterRule and its kinds, ParameterValueProvider, the string and numeric evaluators, ParameterFilterRuleFactory)
' and the element filters that collectors pass elements through, written from the plug-in's calls.
' Rules test an element's parameter for real: an element without the parameter (or with one of another storage type)
' fails a rule, and an inverse rule needs the parameter too. String rules compare ordinally, with case unless asked
' otherwise; a double rule counts values within its epsilon as equal.
' A parameter filter element keeps its categories (bag "categories") and its element filter as text (bag "filter",
' FilterText below); a selection filter keeps its element ids (bag "ids").
Namespace Autodesk.Revit.DB

    ' ---- filter elements ----

    Partial Public Class FilterElement
        ' Whether an element is one that the filter picks out in a view.
        Friend Overridable Function Catches(e As Element) As Boolean
            Return False
        End Function

        Friend Shared Function NewFilter(Of T As FilterElement)(document As Document, name As String, f As T) As T
            If String.IsNullOrEmpty(name) OrElse document.Elements.OfType(Of FilterElement)().Any(Function(x) x.Name = name) Then
                Throw New ArgumentException("The filter name is empty or in use: " & name)
            End If
            f.ElementName = name
            Return document.AddElement(f)
        End Function
    End Class

    Partial Public Class ParameterFilterElement
        Public Shared Function Create(document As Document, name As String, categories As ICollection(Of ElementId)) As ParameterFilterElement
            Dim f = NewFilter(document, name, New ParameterFilterElement())
            f.SetProp("categories", New List(Of ElementId)(categories))
            Return f
        End Function

        Public Shared Function Create(document As Document, name As String, categories As ICollection(Of ElementId), elementFilter As ElementFilter) As ParameterFilterElement
            Dim f = Create(document, name, categories)
            f.SetElementFilter(elementFilter)
            Return f
        End Function

        Public Function GetCategories() As ICollection(Of ElementId)
            Return IdList("categories")
        End Function

        ' A new filter object each time, read from the saved text; Nothing when the filter has none.
        Public Function GetElementFilter() As ElementFilter
            Dim t = GetProp(Of String)("filter", Nothing)
            Return If(t Is Nothing, Nothing, FilterText.Read(t))
        End Function

        Public Function SetElementFilter(elementFilter As ElementFilter) As Boolean
            SetProp("filter", FilterText.Write(elementFilter))
            Return True
        End Function

        Public Function GetElementFilterParameters() As ISet(Of ElementId)
            Dim ids As New HashSet(Of ElementId)
            Dim f = GetElementFilter()
            If f IsNot Nothing Then FilterText.CollectParameters(f, ids)
            Return ids
        End Function

        Friend Overrides Function Catches(e As Element) As Boolean
            If Not GetCategories().Contains(e.CategoryId) Then Return False
            Dim f = GetElementFilter()
            Return f Is Nothing OrElse f.PassesFilter(e)
        End Function
    End Class

    Partial Public Class SelectionFilterElement
        Public Shared Function Create(document As Document, name As String) As SelectionFilterElement
            Return NewFilter(document, name, New SelectionFilterElement())
        End Function

        Public Sub SetElementIds(ids As ICollection(Of ElementId))
            SetProp("ids", If(ids.Count = 0, Nothing, New List(Of ElementId)(ids)))
        End Sub

        Public Function GetElementIds() As ICollection(Of ElementId)
            Return IdList("ids")
        End Function

        Friend Overrides Function Catches(e As Element) As Boolean
            Return GetElementIds().Contains(e.Id)
        End Function
    End Class

    ' ---- rules ----

    Partial Public Class FilterRule
        Friend Overridable Function Evaluate(e As Element) As Boolean
            Return False
        End Function

        ' Whether the element has what the rule tests.
        Friend Overridable Function Applies(e As Element) As Boolean
            Return True
        End Function

        Public Overridable Function GetRuleParameter() As ElementId
            Return ElementId.InvalidElementId
        End Function
    End Class

    ' The parameter that a rule reads: a built-in parameter (negative id) or a parameter element's parameter.
    Partial Public Class ParameterValueProvider
        Friend ReadOnly Parameter As ElementId

        Public Sub New(parameter As ElementId)
            Me.Parameter = parameter
        End Sub

        Friend Function Find(e As Element) As Parameter
            If Parameter.IntegerValue < -1 Then Return e.Parameter(CType(Parameter.IntegerValue, BuiltInParameter))
            Dim pe = e.Doc.GetElement(Parameter)
            Return If(pe Is Nothing, Nothing, e.LookupParameter(pe.Name))
        End Function
    End Class

    Partial Public Class FilterValueRule
        Friend Provider As ParameterValueProvider

        Public Overrides Function GetRuleParameter() As ElementId
            Return Provider.Parameter
        End Function

        Friend Overrides Function Applies(e As Element) As Boolean
            Return Provider.Find(e) IsNot Nothing
        End Function
    End Class

    Partial Public Class FilterStringRule
        Private ReadOnly evaluator As FilterStringRuleEvaluator
        Friend ReadOnly CaseSensitive As Boolean
        Public Property RuleString As String

        Public Sub New(valueProvider As ParameterValueProvider, evaluator As FilterStringRuleEvaluator, ruleString As String)
            Me.New(valueProvider, evaluator, ruleString, True)
        End Sub

        Public Sub New(valueProvider As ParameterValueProvider, evaluator As FilterStringRuleEvaluator, ruleString As String, caseSensitive As Boolean)
            Provider = valueProvider
            Me.evaluator = evaluator
            Me.RuleString = ruleString
            Me.CaseSensitive = caseSensitive
        End Sub

        Public Function GetEvaluator() As FilterStringRuleEvaluator
            Return evaluator
        End Function

        ' Text parameters by their text, others by their value string.
        Friend Overrides Function Evaluate(e As Element) As Boolean
            Dim p = Provider.Find(e)
            If p Is Nothing Then Return False
            Dim text = If(If(p.StorageType = StorageType.String, p.AsString(), p.AsValueString()), "")
            Return evaluator.Test(text, If(RuleString, ""), If(CaseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Partial Public MustInherit Class FilterNumericValueRule
        Friend Evaluator As FilterNumericRuleEvaluator

        Public Function GetEvaluator() As FilterNumericRuleEvaluator
            Return Evaluator
        End Function

        ' The parameter's value against the rule's, as -1, 0 or 1; Nothing when the parameter has no such value.
        Friend MustOverride Function Compare(p As Parameter) As Integer?

        Friend Overrides Function Evaluate(e As Element) As Boolean
            Dim p = Provider.Find(e)
            Dim c = If(p Is Nothing, Nothing, Compare(p))
            Return c.HasValue AndAlso Evaluator.Test(c.Value)
        End Function
    End Class

    Partial Public Class FilterIntegerRule
        Public Property RuleValue As Integer

        Public Sub New(valueProvider As ParameterValueProvider, evaluator As FilterNumericRuleEvaluator, ruleValue As Integer)
            Provider = valueProvider
            Me.Evaluator = evaluator
            Me.RuleValue = ruleValue
        End Sub

        Friend Overrides Function Compare(p As Parameter) As Integer?
            If p.StorageType <> StorageType.Integer OrElse Not p.HasValue Then Return Nothing
            Return p.AsInteger().CompareTo(RuleValue)
        End Function
    End Class

    Partial Public Class FilterDoubleRule
        Public Property RuleValue As Double
        Public Property Epsilon As Double

        Public Sub New(valueProvider As ParameterValueProvider, evaluator As FilterNumericRuleEvaluator, ruleValue As Double, epsilon As Double)
            Provider = valueProvider
            Me.Evaluator = evaluator
            Me.RuleValue = ruleValue
            Me.Epsilon = epsilon
        End Sub

        Friend Overrides Function Compare(p As Parameter) As Integer?
            If Not p.HasValue OrElse (p.StorageType <> StorageType.Double AndAlso p.StorageType <> StorageType.Integer) Then Return Nothing
            Dim d = If(p.StorageType = StorageType.Double, p.AsDouble(), p.AsInteger()) - RuleValue
            Return If(Math.Abs(d) <= Epsilon, 0, Math.Sign(d))
        End Function
    End Class

    Partial Public Class FilterElementIdRule
        Public Property RuleValue As ElementId

        Public Sub New(valueProvider As ParameterValueProvider, evaluator As FilterNumericRuleEvaluator, ruleValue As ElementId)
            Provider = valueProvider
            Me.Evaluator = evaluator
            Me.RuleValue = ruleValue
        End Sub

        Friend Overrides Function Compare(p As Parameter) As Integer?
            If p.StorageType <> StorageType.ElementId Then Return Nothing
            Return p.AsElementId().IntegerValue.CompareTo(RuleValue.IntegerValue)
        End Function
    End Class

    ' Passes what has the inner rule's parameter and fails the inner rule.
    Partial Public Class FilterInverseRule
        Private ReadOnly inner As FilterRule

        Public Sub New(innerRule As FilterRule)
            inner = innerRule
        End Sub

        Public Function GetInnerRule() As FilterRule
            Return inner
        End Function

        Public Overrides Function GetRuleParameter() As ElementId
            Return inner.GetRuleParameter()
        End Function

        Friend Overrides Function Evaluate(e As Element) As Boolean
            Return inner.Applies(e) AndAlso Not inner.Evaluate(e)
        End Function
    End Class

    Partial Public Class FilterCategoryRule
        Private ReadOnly categories As List(Of ElementId)

        Friend Sub New(categories As IEnumerable(Of ElementId))
            Me.categories = categories.ToList()
        End Sub

        Public Function GetCategories() As ICollection(Of ElementId)
            Return New List(Of ElementId)(categories)
        End Function

        Friend Overrides Function Evaluate(e As Element) As Boolean
            Return categories.Contains(e.CategoryId)
        End Function
    End Class

    ' ---- evaluators ----

    Partial Public Class FilterStringRuleEvaluator
        Friend Overridable Function Test(value As String, rule As String, cmp As StringComparison) As Boolean
            Return False
        End Function
    End Class

    Partial Public Class FilterStringEquals
        Friend Overrides Function Test(value As String, rule As String, cmp As StringComparison) As Boolean
            Return String.Equals(value, rule, cmp)
        End Function
    End Class

    Partial Public Class FilterStringContains
        Friend Overrides Function Test(value As String, rule As String, cmp As StringComparison) As Boolean
            Return value.IndexOf(rule, cmp) >= 0
        End Function
    End Class

    Partial Public Class FilterStringBeginsWith
        Friend Overrides Function Test(value As String, rule As String, cmp As StringComparison) As Boolean
            Return value.StartsWith(rule, cmp)
        End Function
    End Class

    Partial Public Class FilterStringEndsWith
        Friend Overrides Function Test(value As String, rule As String, cmp As StringComparison) As Boolean
            Return value.EndsWith(rule, cmp)
        End Function
    End Class

    Partial Public Class FilterStringGreater
        Friend Overrides Function Test(value As String, rule As String, cmp As StringComparison) As Boolean
            Return String.Compare(value, rule, cmp) > 0
        End Function
    End Class

    Partial Public Class FilterStringGreaterOrEqual
        Friend Overrides Function Test(value As String, rule As String, cmp As StringComparison) As Boolean
            Return String.Compare(value, rule, cmp) >= 0
        End Function
    End Class

    Partial Public Class FilterStringLess
        Friend Overrides Function Test(value As String, rule As String, cmp As StringComparison) As Boolean
            Return String.Compare(value, rule, cmp) < 0
        End Function
    End Class

    Partial Public Class FilterStringLessOrEqual
        Friend Overrides Function Test(value As String, rule As String, cmp As StringComparison) As Boolean
            Return String.Compare(value, rule, cmp) <= 0
        End Function
    End Class

    ' Tests the sign of (parameter value - rule value).
    Partial Public Class FilterNumericRuleEvaluator
        Friend Overridable Function Test(sign As Integer) As Boolean
            Return False
        End Function
    End Class

    Partial Public Class FilterNumericEquals
        Friend Overrides Function Test(sign As Integer) As Boolean
            Return sign = 0
        End Function
    End Class

    Partial Public Class FilterNumericGreater
        Friend Overrides Function Test(sign As Integer) As Boolean
            Return sign > 0
        End Function
    End Class

    Partial Public Class FilterNumericGreaterOrEqual
        Friend Overrides Function Test(sign As Integer) As Boolean
            Return sign >= 0
        End Function
    End Class

    Partial Public Class FilterNumericLess
        Friend Overrides Function Test(sign As Integer) As Boolean
            Return sign < 0
        End Function
    End Class

    Partial Public Class FilterNumericLessOrEqual
        Friend Overrides Function Test(sign As Integer) As Boolean
            Return sign <= 0
        End Function
    End Class

    Partial Public NotInheritable Class ParameterFilterRuleFactory
        Public Shared Function CreateNotContainsRule(parameter As ElementId, value As String, caseSensitive As Boolean) As FilterRule
            Return New FilterInverseRule(New FilterStringRule(New ParameterValueProvider(parameter), New FilterStringContains(), value, caseSensitive))
        End Function
    End Class

    ' An element filter of a parameter filter element as text: prefix notation of space-separated tokens, texts
    ' escaped, evaluators by class name:
    '   filter = and|or <n> filter... | param <inverted 0|1> <n> rule...
    '   rule   = str <evaluator> <param id> <case 0|1> <text> | int <evaluator> <param id> <value> | dbl <evaluator> <param id> <value> <epsilon>
    '          | id <evaluator> <param id> <element id> | not rule | cat <n> <category id>...
    Friend Module FilterText
        Friend Function Write(f As ElementFilter) As String
            Dim t As New List(Of String)
            WriteFilter(f, t)
            Return String.Join(" ", t)
        End Function

        Private Sub WriteFilter(f As ElementFilter, t As List(Of String))
            If TypeOf f Is ElementLogicalFilter Then
                Dim fs = DirectCast(f, ElementLogicalFilter).Filters
                t.Add(If(TypeOf f Is LogicalAndFilter, "and", "or")) : t.Add(fs.Count.ToString())
                fs.ForEach(Sub(x) WriteFilter(x, t))
            ElseIf TypeOf f Is ElementParameterFilter Then
                Dim rs = DirectCast(f, ElementParameterFilter).Rules
                t.Add("param") : t.Add(If(f.Inverted, "1", "0")) : t.Add(rs.Count.ToString())
                rs.ForEach(Sub(x) WriteRule(x, t))
            Else
                Throw New NotSupportedException("A filter element holds parameter filters only, not " & f.GetType().Name)
            End If
        End Sub

        Private Sub WriteRule(r As FilterRule, t As List(Of String))
            If TypeOf r Is FilterInverseRule Then
                t.Add("not") : WriteRule(DirectCast(r, FilterInverseRule).GetInnerRule(), t)
            ElseIf TypeOf r Is FilterCategoryRule Then
                Dim cs = DirectCast(r, FilterCategoryRule).GetCategories()
                t.Add("cat") : t.Add(cs.Count.ToString()) : t.AddRange(cs.Select(Function(c) c.ToString()))
            ElseIf TypeOf r Is FilterStringRule Then
                Dim s = DirectCast(r, FilterStringRule)
                t.AddRange({"str", s.GetEvaluator().GetType().Name, s.GetRuleParameter().ToString(), If(s.CaseSensitive, "1", "0"), Uri.EscapeDataString(If(s.RuleString, ""))})
            Else
                Dim n = DirectCast(r, FilterNumericValueRule)
                Dim head = {"", n.Evaluator.GetType().Name, n.GetRuleParameter().ToString()}
                If TypeOf r Is FilterIntegerRule Then
                    head(0) = "int" : t.AddRange(head) : t.Add(DirectCast(r, FilterIntegerRule).RuleValue.ToString(CultureInfo.InvariantCulture))
                ElseIf TypeOf r Is FilterDoubleRule Then
                    Dim d = DirectCast(r, FilterDoubleRule)
                    head(0) = "dbl" : t.AddRange(head) : t.Add(ModelFile.Num(d.RuleValue)) : t.Add(ModelFile.Num(d.Epsilon))
                Else
                    head(0) = "id" : t.AddRange(head) : t.Add(DirectCast(r, FilterElementIdRule).RuleValue.ToString())
                End If
            End If
        End Sub

        Friend Function Read(text As String) As ElementFilter
            Return ReadFilter(New Queue(Of String)(text.Split(" "c)))
        End Function

        Private Function ReadFilter(q As Queue(Of String)) As ElementFilter
            Dim kind = q.Dequeue()
            If kind = "param" Then
                Dim inverted = q.Dequeue() = "1"
                Dim rules = Enumerable.Range(0, Integer.Parse(q.Dequeue())).Select(Function(i) ReadRule(q)).ToList()
                Return New ElementParameterFilter(rules, inverted)
            End If
            Dim fs = Enumerable.Range(0, Integer.Parse(q.Dequeue())).Select(Function(i) ReadFilter(q)).ToList()
            Return If(kind = "and", DirectCast(New LogicalAndFilter(fs), ElementFilter), New LogicalOrFilter(fs))
        End Function

        Private Function ReadRule(q As Queue(Of String)) As FilterRule
            Dim kind = q.Dequeue()
            If kind = "not" Then Return New FilterInverseRule(ReadRule(q))
            If kind = "cat" Then Return New FilterCategoryRule(Enumerable.Range(0, Integer.Parse(q.Dequeue())).Select(Function(i) New ElementId(q.Dequeue())).ToList())
            Dim evaluator = Activator.CreateInstance(Type.GetType("Autodesk.Revit.DB." & q.Dequeue(), True))
            Dim provider As New ParameterValueProvider(New ElementId(q.Dequeue()))
            Select Case kind
                Case "str"
                    Dim cs = q.Dequeue() = "1"
                    Return New FilterStringRule(provider, DirectCast(evaluator, FilterStringRuleEvaluator), Uri.UnescapeDataString(q.Dequeue()), cs)
                Case "int" : Return New FilterIntegerRule(provider, DirectCast(evaluator, FilterNumericRuleEvaluator), Integer.Parse(q.Dequeue(), CultureInfo.InvariantCulture))
                Case "dbl"
                    Dim v = Double.Parse(q.Dequeue(), CultureInfo.InvariantCulture)
                    Return New FilterDoubleRule(provider, DirectCast(evaluator, FilterNumericRuleEvaluator), v, Double.Parse(q.Dequeue(), CultureInfo.InvariantCulture))
                Case Else : Return New FilterElementIdRule(provider, DirectCast(evaluator, FilterNumericRuleEvaluator), New ElementId(q.Dequeue()))
            End Select
        End Function

        Friend Sub CollectParameters(f As ElementFilter, ids As HashSet(Of ElementId))
            If TypeOf f Is ElementLogicalFilter Then
                DirectCast(f, ElementLogicalFilter).Filters.ForEach(Sub(x) CollectParameters(x, ids))
            ElseIf TypeOf f Is ElementParameterFilter Then
                For Each r In DirectCast(f, ElementParameterFilter).Rules
                    Dim p = r.GetRuleParameter()
                    If p <> ElementId.InvalidElementId Then ids.Add(p)
                Next
            End If
        End Sub
    End Module

    ' ---- element filters ----

    ' Passes what passes all its rules.
    Partial Public Class ElementParameterFilter
        Friend Rules As New List(Of FilterRule)

        Public Sub New(rule As FilterRule)
            Me.New(New List(Of FilterRule) From {rule}, False)
        End Sub

        Public Sub New(rule As FilterRule, inverted As Boolean)
            Me.New(New List(Of FilterRule) From {rule}, inverted)
        End Sub

        Public Sub New(rules As IList(Of FilterRule))
            Me.New(rules, False)
        End Sub

        Public Sub New(rules As IList(Of FilterRule), inverted As Boolean)
            MyBase.New(inverted)
            Me.Rules = rules.ToList()
        End Sub

        Public Function GetRules() As IList(Of FilterRule)
            Return New List(Of FilterRule)(Rules)
        End Function

        Friend Overrides Function Passes(e As Element) As Boolean
            Return Rules.All(Function(r) r.Evaluate(e))
        End Function
    End Class

    ' Elements with a bounding box that meets (or lies inside) the outline.
    Partial Public Class BoundingBoxIntersectsFilter
        Private ReadOnly outline As Outline
        Private ReadOnly tolerance As Double

        Public Sub New(outline As Outline)
            Me.New(outline, False)
        End Sub

        Public Sub New(outline As Outline, inverted As Boolean)
            MyBase.New(inverted)
            Me.outline = outline
        End Sub

        Public Sub New(outline As Outline, tolerance As Double)
            Me.New(outline, False)
            Me.tolerance = tolerance
        End Sub

        Friend Overrides Function Passes(e As Element) As Boolean
            Dim b = e.BoundingBox(Nothing)
            Return b IsNot Nothing AndAlso outline.Intersects(New Outline(b.Min, b.Max), tolerance)
        End Function
    End Class

    Partial Public Class BoundingBoxIsInsideFilter
        Private ReadOnly outline As Outline
        Private ReadOnly tolerance As Double

        Public Sub New(outline As Outline)
            Me.New(outline, False)
        End Sub

        Public Sub New(outline As Outline, inverted As Boolean)
            MyBase.New(inverted)
            Me.outline = outline
        End Sub

        Public Sub New(outline As Outline, tolerance As Double)
            Me.New(outline, False)
            Me.tolerance = tolerance
        End Sub

        Friend Overrides Function Passes(e As Element) As Boolean
            Dim b = e.BoundingBox(Nothing)
            Return b IsNot Nothing AndAlso outline.Contains(b.Min, tolerance) AndAlso outline.Contains(b.Max, tolerance)
        End Function
    End Class

    Partial Public Class ElementLevelFilter
        Private ReadOnly levelId As ElementId

        Public Sub New(levelId As ElementId)
            Me.New(levelId, False)
        End Sub

        Public Sub New(levelId As ElementId, inverted As Boolean)
            MyBase.New(inverted)
            Me.levelId = levelId
        End Sub

        Friend Overrides Function Passes(e As Element) As Boolean
            Return e.LevelIdValue = levelId
        End Function
    End Class

    ' Instances of the family type.
    Partial Public Class FamilyInstanceFilter
        Private ReadOnly symbolId As ElementId

        Public Sub New(document As Document, familySymbolId As ElementId)
            MyBase.New(False)
            ' The document argument is ignored here, and the id is not checked. Revit's
            ' constructor checks that the id names a family symbol in that document and throws
            ' ArgumentException when it does not. Here any id is accepted, and a wrong id simply
            ' matches no instance.
            symbolId = familySymbolId
        End Sub

        Friend Overrides Function Passes(e As Element) As Boolean
            Return TypeOf e Is FamilyInstance AndAlso e.TypeId = symbolId
        End Function
    End Class

    ' Types of the family.
    Partial Public Class FamilySymbolFilter
        Private ReadOnly familyId As ElementId

        Public Sub New(familyId As ElementId)
            MyBase.New(False)
            Me.familyId = familyId
        End Sub

        Friend Overrides Function Passes(e As Element) As Boolean
            If Not TypeOf e Is FamilySymbol Then Return False
            Dim f = DirectCast(e, FamilySymbol).Family
            Return f IsNot Nothing AndAlso f.Id = familyId
        End Function
    End Class

    Partial Public Class ElementWorksetFilter
        Private ReadOnly worksetId As WorksetId

        Public Sub New(worksetId As WorksetId)
            Me.New(worksetId, False)
        End Sub

        Public Sub New(worksetId As WorksetId, inverted As Boolean)
            MyBase.New(inverted)
            Me.worksetId = worksetId
        End Sub

        Friend Overrides Function Passes(e As Element) As Boolean
            Return e.WorksetId.IntegerValue = worksetId.IntegerValue
        End Function
    End Class

    ' Elements of the design option; the invalid id stands for the main model.
    Partial Public Class ElementDesignOptionFilter
        Private ReadOnly optionId As ElementId

        Public Sub New(designOptionId As ElementId)
            Me.New(designOptionId, False)
        End Sub

        Public Sub New(designOptionId As ElementId, inverted As Boolean)
            MyBase.New(inverted)
            optionId = designOptionId
        End Sub

        Friend Overrides Function Passes(e As Element) As Boolean
            Dim o = e.DesignOption
            Return If(o Is Nothing, ElementId.InvalidElementId, o.Id) = optionId
        End Function
    End Class

    ' Intersection by bounding boxes: other elements whose box meets the element's (or the solid's) box.
    Partial Public Class ElementIntersectsElementFilter
        Private ReadOnly element As Element

        Public Sub New(element As Element)
            Me.New(element, False)
        End Sub

        Public Sub New(element As Element, inverted As Boolean)
            MyBase.New(inverted)
            Me.element = element
        End Sub

        Friend Overrides Function Passes(e As Element) As Boolean
            Dim a = element.BoundingBox(Nothing), b = e.BoundingBox(Nothing)
            ' Unlike Revit, which tests the two elements' actual solid geometry, this stub passes
            ' any other element whose bounding box overlaps or touches this element's box, even
            ' when the solids themselves never meet; an element without a bounding box never
            ' passes.
            Return e.Id <> element.Id AndAlso a IsNot Nothing AndAlso b IsNot Nothing AndAlso New Outline(a.Min, a.Max).Intersects(New Outline(b.Min, b.Max), 0)
        End Function
    End Class

    Partial Public Class ElementIntersectsSolidFilter
        Private ReadOnly solid As Solid

        Public Sub New(solid As Solid)
            Me.New(solid, False)
        End Sub

        Public Sub New(solid As Solid, inverted As Boolean)
            MyBase.New(inverted)
            Me.solid = solid
        End Sub

        Friend Overrides Function Passes(e As Element) As Boolean
            Dim s = Element.BoxAround({solid}), b = e.BoundingBox(Nothing)
            ' Unlike Revit, which tests the element's solid geometry against the solid itself,
            ' this stub compares only the box around the solid with the element's bounding box, so
            ' elements near a curved or hollow solid can pass without touching it.
            Return s IsNot Nothing AndAlso b IsNot Nothing AndAlso New Outline(s.Min, s.Max).Intersects(New Outline(b.Min, b.Max), 0)
        End Function
    End Class

    Partial Public Class CurveElementFilter
        Private ReadOnly kind As CurveElementType

        Public Sub New(curveElementType As CurveElementType)
            Me.New(curveElementType, False)
        End Sub

        Public Sub New(curveElementType As CurveElementType, inverted As Boolean)
            MyBase.New(inverted)
            kind = curveElementType
        End Sub

        Friend Overrides Function Passes(e As Element) As Boolean
            ' Revit's CurveElementFilter matches each CurveElementType separately, such as
            ' symbolic curves, reference lines or room separation lines. This stub treats every
            ' kind other than ModelCurve as a test for DetailCurve, so asking for SymbolicCurve,
            ' for example, returns detail curves instead of symbolic curves.
            Return If(kind = CurveElementType.ModelCurve, TypeOf e Is ModelCurve, TypeOf e Is DetailCurve)
        End Function
    End Class

    ' What the view shows (see View.Displays).
    Partial Public Class VisibleInViewFilter
        Private ReadOnly doc As Document
        Private ReadOnly viewId As ElementId

        Public Sub New(document As Document, viewId As ElementId)
            Me.New(document, viewId, False)
        End Sub

        Public Sub New(document As Document, viewId As ElementId, inverted As Boolean)
            MyBase.New(inverted)
            doc = document
            Me.viewId = viewId
        End Sub

        Friend Overrides Function Passes(e As Element) As Boolean
            Dim v = TryCast(doc.GetElement(viewId), View)
            Return v IsNot Nothing AndAlso v.Displays(e)
        End Function
    End Class

End Namespace

Namespace Autodesk.Revit.DB.Architecture
    Partial Public Class RoomFilter
        Friend Overrides Function Passes(e As Element) As Boolean
            Return TypeOf e Is Room
        End Function
    End Class
End Namespace

Namespace Autodesk.Revit.DB.Mechanical
    Partial Public Class SpaceFilter
        Friend Overrides Function Passes(e As Element) As Boolean
            Return TypeOf e Is Space
        End Function
    End Class
End Namespace
