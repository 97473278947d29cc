' Builds Revit FilteredElementCollector queries, mostly over the active document held in
' MYactiveDoc.doc. Factory functions make a collector over the whole model, a set of element ids,
' or one view. The collection functions take such a collector or make their own, narrow it by
' category, class, family or parameter rule, and turn it into elements with ToElements. Revit
' filter methods narrow the collector they are called on, so a collector passed in should not be
' reused for a different query.
Imports Autodesk.Revit.DB

Public Class collectorsAR
    Private Function sample()
        Dim coll As FilteredElementCollector = collectorElemInModel()
        Dim grdfilter = collectionOfInstancesByType(coll, GetType(Wall))

        Return Nothing
    End Function
    ''' <summary>
    ''' Picks instances, element types, or both in collectionOfBuiltInCategory.
    ''' </summary>
    Enum itemTypes
        Elements
        Types
        Both
    End Enum
    Shared Function collectorElemInModel() As FilteredElementCollector
        ' Each call returns a new collector over the whole active document.
        Return New FilteredElementCollector(MYactiveDoc.doc)
    End Function
    '
    Shared Function collectorElemInCollectionOfIDS(icollectionOfIDs As ICollection(Of ElementId)) As FilteredElementCollector
        ' The collector only searches within the given ids.
        Return New FilteredElementCollector(MYactiveDoc.doc, icollectionOfIDs)
    End Function
    '
    Shared Function collectorElemInView(viewID As ElementId, Optional localDoc As Document = Nothing) As FilteredElementCollector
        ' Without a document, the active one is used; pass another document when the view belongs
        ' to it.
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Return New FilteredElementCollector(localDoc, viewID)
    End Function
    Shared Function collectionOfBuiltInCategory(BuiltinCat As BuiltInCategory, Optional iTypes As itemTypes = itemTypes.Both, Optional coll As FilteredElementCollector = Nothing) As ICollection(Of Element)
        ' With no collector given, the whole model is searched.
        If coll Is Nothing Then coll = collectorElemInModel()
        Select Case iTypes

            Case itemTypes.Elements
                Return coll.OfCategory(BuiltinCat).WhereElementIsNotElementType.ToElements
            Case itemTypes.Types
                Return coll.OfCategory(BuiltinCat).WhereElementIsElementType.ToElements
            ' Both returns element types and instances; any other value returns instances only, the same as Elements.
            Case itemTypes.Both
                Return coll.OfCategory(BuiltinCat).ToElements
            Case Else
                Return coll.OfCategory(BuiltinCat).WhereElementIsNotElementType.ToElements
        End Select
    End Function
    '
    Shared Function collectionOfBuiltInCategoryId(coll As FilteredElementCollector, BuiltinCatID As ElementId) As ICollection(Of Element)
        ' No type or instance split, so both element types and instances come back.
        Return coll.OfCategoryId(BuiltinCatID).ToElements
    End Function
    '
    Shared Function collectionOfInstancesByType(coll As FilteredElementCollector, type As Type, Optional first As Boolean = False) As ICollection(Of Element)
        ' With first True the LINQ First throws when nothing matches; otherwise the result is all
        ' matching instances, possibly empty.
        If first Then Return New Element() {coll.OfClass(type).WhereElementIsNotElementType.First} Else Return coll.OfClass(type).WhereElementIsNotElementType.ToElements
    End Function
    '
    Shared Function collectionOfTypesByType(coll As FilteredElementCollector, type As Type, Optional first As Boolean = False) As ICollection(Of Element)
        ' Same as above for element types, with the same exception on no match.
        If first Then Return New Element() {coll.OfClass(type).WhereElementIsElementType.First} Else Return coll.OfClass(type).WhereElementIsElementType.ToElements
    End Function
    '
    Shared Function collectionOfInstancesByBuiltInCategory(coll As FilteredElementCollector, BuiltinCat As BuiltInCategory, Optional first As Boolean = False) As ICollection(Of Element)
        If first Then Return New Element() {coll.OfCategory(BuiltinCat).WhereElementIsNotElementType.First} Else Return coll.OfCategory(BuiltinCat).WhereElementIsNotElementType.ToElements
    End Function
    '
    Shared Function collectionOfTypesByBuiltInCategory(coll As FilteredElementCollector, BuiltinCat As BuiltInCategory, Optional first As Boolean = False) As ICollection(Of Element)
        If first Then Return New Element() {coll.OfCategory(BuiltinCat).WhereElementIsElementType.First} Else Return coll.OfCategory(BuiltinCat).WhereElementIsElementType.ToElements
    End Function
    '
    Shared Function findItemNamebyID(id As String) As String
        Dim dtList As List(Of Element)
        dtList = New FilteredElementCollector(MYactiveDoc.doc).WhereElementIsElementType.ToElements
        For Each item In dtList
            If item.Id.IntegerValue.ToString.Equals(id) Then Return item.Name
        Next

    End Function
    '
    Shared Function collectionOfAll() As ICollection(Of Element)
        Dim coll As New FilteredElementCollector(MYactiveDoc.doc)
        Dim detailItemCollector As New FilteredElementCollector(MYactiveDoc.doc)
        ' One collector cannot hold types and instances at once, so two are merged, which covers
        ' every element in the document.
        Return coll.WhereElementIsElementType().UnionWith(detailItemCollector.WhereElementIsNotElementType()).ToElements
    End Function
    '
    Shared Function collectionOfAllIDs() As ICollection(Of ElementId)
        Dim coll As New FilteredElementCollector(MYactiveDoc.doc)
        Dim detailItemCollector As New FilteredElementCollector(MYactiveDoc.doc)
        ' Same merge as collectionOfAll, but it returns ids.
        Return coll.WhereElementIsElementType().UnionWith(detailItemCollector.WhereElementIsNotElementType()).ToElementIds
    End Function
    '
    Shared Function collectionOfFamilySymbol(elementId As ElementId) As ICollection(Of Element)
        Dim coll As New FilteredElementCollector(MYactiveDoc.doc)
        ' FamilySymbolFilter takes a family id and passes the symbols (types) of that family.
        Dim catSymFilter As New FamilySymbolFilter(elementId)
        Return coll.WherePasses(catSymFilter).ToElements
    End Function
    '
    Shared Function collectionOfFamilyInstances(familySymbol As FamilySymbol) As ICollection(Of Element)
        Dim coll As New FilteredElementCollector(MYactiveDoc.doc)
        ' Passes only the instances placed from this symbol in the active document.
        Dim familyInstanceFilter As New FamilyInstanceFilter(MYactiveDoc.doc, familySymbol.Id)
        Return coll.WherePasses(familyInstanceFilter).ToElements()
    End Function
    '
    Shared Function collExample1()
        Dim docCollector = New FilteredElementCollector(MYactiveDoc.doc)
        Dim wallTypes = _
            docCollector.OfClass(GetType(WallType)). _
            Where(Function(element) _
                     element.Parameter(BuiltInParameter.WALL_ATTR_WIDTH_PARAM).AsDouble() > 0.5 AndAlso _
                     element.Parameter(BuiltInParameter.FUNCTION_PARAM).AsInteger = 1). _
            Select(Function(element) _
                     element). _
            Cast(Of WallType)()
        Return Nothing
    End Function
    ''' <summary>
    ''' Matches elements whose built-in parameter string contains parValue; the enum is turned into
    ''' a parameter id with New ElementId.
    ''' </summary>
    Shared Function collectionByParameterStringValue(builtinPar As BuiltInParameter, parValue As String) As ICollection(Of Element)
        Dim parValueProvider As ParameterValueProvider = New ParameterValueProvider(New ElementId(builtinPar))
        Dim stringFunction As FilterStringRuleEvaluator = New FilterStringContains()
        Dim ruleValue As FilterRule = New FilterStringRule(parValueProvider, stringFunction, parValue)
        Dim catFilter As ElementParameterFilter = New ElementParameterFilter(ruleValue)


        Dim wallInstances = New FilteredElementCollector(MYactiveDoc.doc).WherePasses(catFilter).ToElements
        Dim invcatFilter As ElementParameterFilter = New ElementParameterFilter(ruleValue)

        ' This filter is built from the same rule, so the result is every element whose parameter
        ' contains parValue.
        Return New FilteredElementCollector(MYactiveDoc.doc).WherePasses(invcatFilter).ToElements
    End Function
    ''' <summary>
    ''' Value is compared in Revit internal units, e.g. feet for lengths.
    ''' </summary>
    Shared Function collectionByParameterGreaterThanValue(builtinPar As BuiltInParameter, ByVal Value As Double, Optional inverted As Boolean = False) As ICollection(Of Element)
        Dim paramValueProvider As ParameterValueProvider = New ParameterValueProvider(New ElementId(builtinPar))
        Dim floatFunction As FilterNumericRuleEvaluator = New FilterNumericGreater()
        Dim ruleValue As Double = Value
        ' Greater-than with a tolerance of 0.000001, so a value of 1.0000005 does not pass when
        ' Value is 1.0.
        Dim paramFilterRule As FilterRule = New FilterDoubleRule(paramValueProvider, floatFunction, ruleValue, 0.000001)
        Dim catFilter As ElementParameterFilter = New ElementParameterFilter(paramFilterRule)
        Dim wallInstances = New FilteredElementCollector(MYactiveDoc.doc).WherePasses(catFilter).ToElements

        ' With inverted True, the filter returns the elements that fail the greater-than rule
        ' instead of those that pass it.
        Dim InvcatFilter As ElementParameterFilter = New ElementParameterFilter(paramFilterRule, inverted)

        Return New FilteredElementCollector(MYactiveDoc.doc).WherePasses(InvcatFilter).ToElements
    End Function
End Class
