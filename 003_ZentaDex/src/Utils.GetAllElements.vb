' Gathers elements, element ids, categories and views from a Revit document by building
' FilteredElementCollector queries or, for categories, by walking the document's
' Settings.Categories. Most methods take an optional document and fall back to MYactiveDoc.doc.
' Many can narrow a collector to a single view, either one passed in or the one returned by
' setActiveView(Nothing, Nothing). Category queries come in overloads that take a Category or a
' BuiltInCategory, and several let the caller choose between instances and element types. Results
' come back as lists, CategorySets or, in one case, an unexecuted collector that the caller can
' refine further.
Option Explicit On
Imports Autodesk
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.Attributes
Imports System.IO
Imports DocumentFormat.OpenXml.Spreadsheet
Imports System.Windows.Markup
Imports System.Windows.Controls

Imports System.Runtime.InteropServices

Imports System.Linq
Imports System.Management

Imports System.Security.Cryptography
Imports System.Windows
Imports System.ComponentModel

Partial Public Class Utils


    ''' <summary>
    ''' Returns every category from localDoc.Settings.Categories in a new CategorySet, and with
    ''' ListSubCats also each category's subcategories. The Try wraps a whole category, so if an
    ''' insert throws, that category's remaining subcategories are skipped and the loop moves on to
    ''' the next category.
    ''' </summary>
    Public Shared Function getAllBuiltinCats(Optional ListSubCats As Boolean = False, Optional localDoc As Document = Nothing) As CategorySet 'list all builtin categories

        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        Dim cats As Settings = localDoc.Settings
        Dim cat As Category
        Dim catSet As CategorySet
        catSet = localDoc.Application.Create.NewCategorySet

        For Each cat In cats.Categories

            Try
                catSet.Insert(cat)
                If ListSubCats = True Then
                    For Each subcat As Category In cat.SubCategories
                        catSet.Insert(subcat)
                    Next
                End If
            Catch ex As Exception 'throws exceptions on some builtin including internal Cat
            End Try

        Next

        getAllBuiltinCats = catSet

    End Function
    ''' <summary>
    ''' Like getAllBuiltinCats, but keeps only categories whose visibility can be controlled in a
    ''' test view. It can also drop names ending in "dwg", and in a family document it also scans
    ''' the family category's subcategories. It returns Nothing rather than an empty set when no
    ''' test view is found.
    ''' </summary>
    Public Shared Function getAllBuiltinCatsVis(Optional ListSubCats As Boolean = False, Optional localDoc As Document = Nothing, Optional ignoreDWGs As Boolean = False) As CategorySet 'list all builtin categories WHICH HAVE VISIBILITY


        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        Dim cats As Settings = localDoc.Settings

        ' AllowsVisibilityControl needs a view, so one view from getFirstView is the yardstick for
        ' every category, and the result depends on which view that is.
        Dim tstView As View = getFirstView(localDoc, CType(-1, ViewType), False, False)
        If tstView Is Nothing Then Return Nothing

        Dim cat As Category
        Dim catSet As CategorySet
        catSet = localDoc.Application.Create.NewCategorySet

        For Each cat In cats.Categories

            Try
                ' The check ignores case: a category named "Site.DWG" lowers to "site.dwg" and is
                ' skipped, while "DWG Site" is kept.
                If ignoreDWGs = True Then If cat.Name.ToLower.EndsWith("dwg") Then Continue For
                If cat.AllowsVisibilityControl(tstView) = False Then Continue For
                catSet.Insert(cat)
                If ListSubCats = True Then
                    For Each subcat As Category In cat.SubCategories
                        catSet.Insert(subcat)
                    Next
                End If
            Catch ex As Exception 'throws exceptions on some builtin including internal Cat
            End Try

        Next

        ' In a family document, the family's own category adds its subcategories. They pass the
        ' same dwg and visibility tests and are expanded one level further when ListSubCats is
        ' set.
        If localDoc.IsFamilyDocument Then
            Dim subcats As CategoryNameMap = localDoc.OwnerFamily.FamilyCategory.SubCategories
            For Each cat In subcats
                Try
                    If ignoreDWGs = True Then If cat.Name.ToLower.EndsWith("dwg") Then Continue For
                    If cat.AllowsVisibilityControl(tstView) = False Then Continue For
                    catSet.Insert(cat)
                    If ListSubCats = True Then
                        For Each subcat As Category In cat.SubCategories
                            catSet.Insert(subcat)
                        Next
                    End If
                Catch ex As Exception
                End Try
            Next
        End If

        getAllBuiltinCatsVis = catSet

    End Function
    ''' <summary>
    ''' Three-way switch for getallcats2017: ignore whether a category is imported, keep only
    ''' imported ones, or drop imported ones. It is consulted only when a matching catType is given.
    ''' </summary>
    Public Enum includeImportedCategories
        Dont_test_Imported_Categories = 0
        Must_Be_Imported_Category = 1
        Exclude_Imported_Categories = 2
    End Enum
    ''' <summary>
    ''' Builds a category list in one of three modes. With allCategories, it adds every category
    ''' plus its subcategories. Otherwise, a catType of Nothing takes every top-level category.
    ''' Otherwise, only categories of that type are kept, further screened by impCats.
    ''' </summary>
    Public Shared Function getallcats2017(Optional ByVal localDoc As Document = Nothing, Optional ByVal catType As CategoryType = Nothing, Optional impCats As includeImportedCategories = includeImportedCategories.Dont_test_Imported_Categories, Optional ByVal allCategories As Boolean = False) As List(Of Revit.DB.Category) 'return all categories of a certain type including all subcats
        setToMyActiveDocIfNothing(localDoc)
        Dim categories = New List(Of Revit.DB.Category)
        ' Specify the build-in category, get the elements and return them as a list
        For Each cat As Category In localDoc.Settings.Categories
            If allCategories = True Then
                categories.Add(cat)
                ' Subcategories are walked only for categories that report CanAddSubcategory, so
                ' the subcategories of other categories are left out even in allCategories mode.
                If cat.CanAddSubcategory Then
                    If cat.SubCategories IsNot Nothing Then
                        For Each subcat As Category In cat.SubCategories
                            categories.Add(subcat)
                        Next
                    End If
                End If
            Else
                ' Nothing on an enum is its zero value, so this branch runs whenever catType is
                ' zero, whether passed in or left out, and impCats is then not checked.
                If catType = Nothing Then
                    categories.Add(cat)
                ElseIf cat.CategoryType = catType Then 'filer for categorytype
                    If impCats = includeImportedCategories.Dont_test_Imported_Categories Then 'filter for imported
                        categories.Add(cat)
                    ElseIf impCats = includeImportedCategories.Must_Be_Imported_Category Then
                        If cat.isImportedCategory = True Then categories.Add(cat)
                    ElseIf impCats = includeImportedCategories.Exclude_Imported_Categories Then
                        If cat.isImportedCategory = False Then categories.Add(cat)
                    End If
                End If
            End If


        Next


        Return categories
    End Function

    ''' <summary>
    ''' Returns every view whose GetPrimaryViewId is a valid id, copying the results of the LINQ
    ''' query into a list.
    ''' </summary>
    Public Shared Function getAllDependentViews(Optional localDoc As Document = Nothing) As List(Of View)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        Dim eleFilter As New Revit.DB.ElementClassFilter(GetType(View))

        ' The query is lazy and is enumerated only by the loop below. The ElementClassFilter on
        ' View ensures that the TryCast yields a View.
        Dim views = From e As Element
                    In New FilteredElementCollector(localDoc).WherePasses(eleFilter)
                    Where TryCast(e, Revit.DB.View).GetPrimaryViewId <> ElementId.InvalidElementId

        getAllDependentViews = New List(Of View)
        For Each dv As View In views
            getAllDependentViews.Add(dv)
        Next

    End Function
    ''' <summary>
    ''' Overload that starts from one parent view and resolves each id from GetDependentViewIds in
    ''' that view's own document. A Nothing view yields Nothing, not an empty list.
    ''' </summary>
    Public Shared Function getAllDependentViews(v As View) As List(Of View)
        If v Is Nothing Then Return Nothing

        getAllDependentViews = New List(Of View)

        For Each vid As ElementId In v.GetDependentViewIds
            getAllDependentViews.Add(vid.myGetElement(v.Document))
        Next

    End Function
    ''' <summary>
    ''' Returns ids of all non-type elements, either for the whole document or only those the
    ''' collector finds in the view returned by setActiveView(Nothing, Nothing). localDoc picks only
    ''' the document; the view always comes from setActiveView.
    ''' </summary>
    Public Shared Function getAllElementIDS(Optional localDoc As Document = Nothing, Optional ByVal activeViewOnly As Boolean = False) As List(Of ElementId)

        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        If activeViewOnly = False Then
            getAllElementIDS = New FilteredElementCollector(localDoc) _
                         .WhereElementIsNotElementType() _
                         .ToElementIds()
        Else
            getAllElementIDS = New FilteredElementCollector(localDoc, setActiveView(Nothing, Nothing).Id) _
                         .WhereElementIsNotElementType() _
                         .ToElementIds()
        End If

    End Function

    ''' <summary>
    ''' Makes the same whole-document or view choice as getAllElementIDS but returns elements. The
    ''' types flag switches between instances (False) and element types (True), giving four
    ''' collector combinations.
    ''' </summary>
    Public Shared Function getAllElements(Optional localDoc As Document = Nothing, Optional ByVal activeViewOnly As Boolean = False, Optional types As Boolean = False) As List(Of Element)

        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        If types = False Then
            If activeViewOnly = False Then
                getAllElements = New FilteredElementCollector(localDoc) _
                             .WhereElementIsNotElementType() _
                             .ToElements()
            Else
                getAllElements = New FilteredElementCollector(localDoc, setActiveView(Nothing, Nothing).Id) _
                             .WhereElementIsNotElementType() _
                             .ToElements()
            End If
        Else
            If activeViewOnly = False Then
                getAllElements = New FilteredElementCollector(localDoc) _
                             .WhereElementIsElementType() _
                             .ToElements()
            Else
                getAllElements = New FilteredElementCollector(localDoc, setActiveView(Nothing, Nothing).Id) _
                             .WhereElementIsElementType() _
                             .ToElements()
            End If
        End If


    End Function
    ''' <summary>
    ''' Returns ids of all non-type elements the collector finds in view, with view.Id resolved
    ''' against localDoc, which falls back to MYactiveDoc.doc when left out.
    ''' </summary>
    Public Shared Function getAllElementsInView(view As Revit.DB.View, Optional localDoc As Document = Nothing) As List(Of ElementId)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        getAllElementsInView = New FilteredElementCollector(localDoc, view.Id) _
                      .WhereElementIsNotElementType() _
                      .ToElementIds()

    End Function

    ''' <summary>
    ''' Returns an unexecuted collector of instances whose SYMBOL_ID_PARAM equals et.Id, optionally
    ''' limited to view v, so callers can chain more filters before enumerating.
    ''' </summary>
    Public Shared Function GetAllElementsUsingType(doc As Document, et As ElementType, Optional v As View = Nothing) As FilteredElementCollector

        ' Create param object for type ID:
        Const bipET As BuiltInParameter = BuiltInParameter.SYMBOL_ID_PARAM

        ' Filter for element using specific ElementType:
        Dim pp_func As ParameterValueProvider
        Dim f_rule As FilterRule
        Dim ps_evaluator As FilterNumericRuleEvaluator
        Dim param_filter As ElementParameterFilter

        ' The rule reads SYMBOL_ID_PARAM from each element and compares it as an element id using
        ' FilterNumericEquals.
        pp_func = New ParameterValueProvider(New ElementId(bipET))
        ps_evaluator = New FilterNumericEquals()
        f_rule = New FilterElementIdRule(pp_func, _
          ps_evaluator, et.Id)
        param_filter = New ElementParameterFilter(f_rule)

        ' collect elements of given ElementType:
        If v Is Nothing Then
            GetAllElementsUsingType = New FilteredElementCollector(doc) _
          .WhereElementIsNotElementType() _
              .WherePasses(param_filter)
        Else
            GetAllElementsUsingType = New FilteredElementCollector(doc, v.Id) _
              .WhereElementIsNotElementType() _
            .WherePasses(param_filter)
        End If
    End Function

    ''' <summary>
    ''' Returns every element on workset ws as a list of ids. No instance or type filter is applied,
    ''' so element types on that workset are included too.
    ''' </summary>
    Public Shared Function GetAllElementsOfWorkset(doc As Document, ws As Workset) As List(Of ElementId)

        Dim filter As New Revit.DB.ElementWorksetFilter(ws.Id)
        GetAllElementsOfWorkset = New Revit.DB.FilteredElementCollector(doc) _
            .WherePasses(filter) _
            .ToElementIds() _
            .ToList()

    End Function

    ''' <summary>
    ''' Same pattern for a design option: every element whose design option is dOpt, returned as ids
    ''' with types not excluded.
    ''' </summary>
    Public Shared Function GetAllElementsOfDesignOption(doc As Document, dOpt As DesignOption) As List(Of ElementId)

        Dim filter As New Revit.DB.ElementDesignOptionFilter(dOpt.Id)
        GetAllElementsOfDesignOption = New Revit.DB.FilteredElementCollector(doc) _
            .WherePasses(filter) _
            .ToElementIds() _
            .ToList()

    End Function
    ''' <summary>
    ''' Collects family instances from the document or from view v, then narrows them in two passes:
    ''' by family name when matchFam is given, then by built-in category when cat is given.
    ''' </summary>
    Public Shared Function getAllFamilyInstances(doc As Document, Optional v As View = Nothing, Optional matchFam As Family = Nothing, Optional cat As Category = Nothing) As List(Of FamilyInstance)

        Dim eleFilter As New Revit.DB.ElementClassFilter(GetType(FamilyInstance))
        Dim fcol As FilteredElementCollector
        If v IsNot Nothing Then
            fcol = New FilteredElementCollector(doc, v.Id).WherePasses(eleFilter)
        Else
            fcol = New FilteredElementCollector(doc).WherePasses(eleFilter)
        End If
        Dim eles As ICollection(Of Element)
        eles = fcol.ToElements
        Dim elesfam As New List(Of FamilyInstance)
        ' The class filter on FamilyInstance lets each collected element be iterated directly as a
        ' FamilyInstance.
        For Each el As FamilyInstance In eles
            If matchFam Is Nothing Then
                elesfam.Add(el)
            Else
                If el.myGetFamilyName("NotSet", False) = matchFam.Name Then elesfam.Add(el)
            End If
        Next
        If cat IsNot Nothing Then
            Dim elescat As New List(Of FamilyInstance)
            For Each el As FamilyInstance In elesfam
                ' Categories are compared by their built-in category value, so two separate
                ' Category objects for Doors count as a match.
                If el.Category.myCategoryasBuiltinCategory = cat.myCategoryasBuiltinCategory Then elescat.Add(el)
            Next
            Return elescat
        Else
            Return elesfam
        End If

    End Function


    ''' <summary>
    ''' Returns instances of a given class across MYactiveDoc.doc, optionally limited to viewId.
    ''' type goes straight to OfClass, so it must be the System.Type of a Revit element class. The
    ''' document is always MYactiveDoc.doc, with no override.
    ''' </summary>
    Public Shared Function getAllInstancesOfType(type As Object, Optional viewId As ElementId = Nothing) As List(Of Element)
        ' An omitted viewId is Nothing, so this comparison sends the call to the whole-document
        ' collector.
        If viewId = Nothing Then
            getAllInstancesOfType = New FilteredElementCollector(MYactiveDoc.doc) _
                                    .WhereElementIsNotElementType() _
                                    .OfClass(type) _
                                    .ToElements()
        Else
            getAllInstancesOfType = New FilteredElementCollector(MYactiveDoc.doc, viewId) _
                                    .WhereElementIsNotElementType() _
                                    .OfClass(type) _
                                    .ToElements()
        End If

    End Function

    ''' <summary>
    ''' Returns non-type elements in MYactiveDoc.doc whose geometry intersects that of e, as judged
    ''' by ElementIntersectsElementFilter.
    ''' </summary>
    Public Shared Function getAllInstersectingItems(e As Element) As List(Of Element)


        Dim collector = New FilteredElementCollector(MYactiveDoc.doc)
        Dim filter = New ElementIntersectsElementFilter(e)

        getAllInstersectingItems = collector.WhereElementIsNotElementType().WherePasses(filter).ToElements()

    End Function

    ''' <summary>
    ''' Returns instances, or types when Types is set, whose category is in cats. An explicit viewID
    ''' always scopes the collector and overrides activeViewOnly. Otherwise, activeViewOnly picks
    ''' between the whole document and the setActiveView view. An empty cats list returns Nothing.
    ''' </summary>
    Public Shared Function getAllItemsOfCategory(cats As List(Of ElementId), Optional ByVal activeViewOnly As Boolean = False, Optional ByVal Types As Boolean = False, Optional localDoc As Document = Nothing, Optional incLinks As Boolean = False, Optional viewID As ElementId = Nothing) As List(Of Element)
        'incLinks doesnt work

        If cats.Count = 0 Then Return Nothing

        Dim Fcol As FilteredElementCollector

        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        If activeViewOnly = False And viewID Is Nothing Then
            Fcol = New FilteredElementCollector(localDoc)

        ElseIf activeViewOnly = True And viewID Is Nothing Then
            Fcol = New FilteredElementCollector(localDoc, setActiveView(Nothing, Nothing).Id)
        Else
            Fcol = New FilteredElementCollector(localDoc, viewID)
        End If

        If cats.Count = 1 Then
            Dim filter1 = New ElementCategoryFilter(cats(0))
            If Types = True Then
                getAllItemsOfCategory = Fcol.WhereElementIsElementType().WherePasses(filter1).ToElements()
            Else
                getAllItemsOfCategory = Fcol.WhereElementIsNotElementType().WherePasses(filter1).ToElements()
            End If
        Else
            ' Two or more categories are joined into a left-nested chain of LogicalOrFilter. For
            ' ids A, B and C the loop builds Or(Or(A, B), C), and each further id adds one more
            ' level.
            Dim filt1 = New ElementCategoryFilter(cats(0))
            Dim filt2 = New ElementCategoryFilter(cats(1))
            Dim filt As LogicalOrFilter
            filt = New LogicalOrFilter(filt1, filt2)
            For x As Integer = 2 To cats.Count - 1
                filt = New LogicalOrFilter(filt, New ElementCategoryFilter(cats(x)))
            Next
            If Types = True Then
                getAllItemsOfCategory = Fcol.WhereElementIsElementType().WherePasses(filt).ToElements()
            Else
                getAllItemsOfCategory = Fcol.WhereElementIsNotElementType().WherePasses(filt).ToElements()
            End If
        End If

    End Function

    ''' <summary>
    ''' Finds localDoc's materials by the OST_Materials category and converts each collected element
    ''' with TryCast to Material.
    ''' </summary>
    Public Shared Function getAllMats(Optional localDoc As Document = Nothing) As List(Of Material)
        'list all mats in knownDoc

        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Dim mats As List(Of Element) = New FilteredElementCollector(localDoc) _
                                                .OfCategory(BuiltInCategory.OST_Materials) _
                                                .ToElements()

        Dim material As New List(Of Material)
        For Each mat In mats
            material.Add(TryCast(mat, Material))
        Next
        getAllMats = material

    End Function
    ''' <summary>
    ''' Returns the instance ids of cat in MYactiveDoc.doc. A supplied v takes precedence. With no v
    ''' and activeViewOnly set, the setActiveView view is used. With neither, the whole document is
    ''' searched.
    ''' </summary>
    Public Shared Function getAllofCategoryInstancesASIDs(ByVal cat As Category, Optional ByVal activeViewOnly As Boolean = False, Optional ByVal v As View = Nothing) As List(Of ElementId) 'return all instances of a category

        If activeViewOnly = False AndAlso v Is Nothing Then
            getAllofCategoryInstancesASIDs = New FilteredElementCollector(MYactiveDoc.doc) _
                                                    .WhereElementIsNotElementType() _
                                                    .OfCategoryId(cat.Id) _
                                                    .ToElementIds()
        Else
            If v Is Nothing Then
                v = setActiveView(Nothing, Nothing)
            End If
            getAllofCategoryInstancesASIDs = New FilteredElementCollector(MYactiveDoc.doc, v.Id) _
                                                    .WhereElementIsNotElementType() _
                                                    .OfCategoryId(cat.Id) _
                                                    .ToElementIds()
        End If

    End Function
    ''' <summary>
    ''' Element version of getAllofCategoryInstancesASIDs with one more source. When seleles is
    ''' given, only that list is filtered by category id, and activeViewOnly and v are ignored.
    ''' </summary>
    Public Shared Function getAllofCategoryInstances(cat As Category, Optional ByVal activeViewOnly As Boolean = False, Optional ByVal v As View = Nothing, Optional seleles As List(Of Element) = Nothing) As List(Of Element) 'return all instances of a category

        If seleles IsNot Nothing Then
            getAllofCategoryInstances = seleles.Where(Function(a) a.Category.Id = cat.Id).ToList
        ElseIf activeViewOnly = False AndAlso v Is Nothing Then
            getAllofCategoryInstances = New FilteredElementCollector(MYactiveDoc.doc) _
                                                    .WhereElementIsNotElementType() _
                                                    .OfCategoryId(cat.Id) _
                                                    .ToElements()
        Else
            If v Is Nothing Then
                v = setActiveView(Nothing, Nothing)
            End If
            getAllofCategoryInstances = New FilteredElementCollector(MYactiveDoc.doc, v.Id) _
                                                    .WhereElementIsNotElementType() _
                                                    .OfCategoryId(cat.Id) _
                                                    .ToElements()
        End If

    End Function
    ''' <summary>
    ''' Keeps the ids from selIds whose element resolves and has cat's category, comparing integer
    ''' id values. Ids that resolve to Nothing or to elements without a category are dropped, and
    ''' the order of the rest is kept.
    ''' </summary>
    Public Shared Function getCategoryInstancesASIDsFromSelection(ByVal cat As Category, ByVal selIds As List(Of ElementId)) As List(Of ElementId) 'return all instances of a category

        getCategoryInstancesASIDsFromSelection = New List(Of ElementId)
        For Each id In selIds
            Dim e As Element = id.myGetElement(Nothing)
            If e IsNot Nothing AndAlso e.Category IsNot Nothing AndAlso e.Category.Id.IntegerValue = cat.Id.IntegerValue Then
                getCategoryInstancesASIDsFromSelection.Add(id)
            End If
        Next

    End Function
    ''' <summary>
    ''' Overload taking a BuiltInCategory. The selection branch converts each element's category to
    ''' its built-in value before comparing, while the collector branches pass builtinCat straight
    ''' to OfCategory.
    ''' </summary>
    Public Shared Function getAllofCategoryInstances(builtinCat As BuiltInCategory, Optional ByVal activeViewOnly As Boolean = False, Optional ByVal v As View = Nothing, Optional seleles As List(Of Element) = Nothing) As List(Of Element) 'return all instances of a category

        If seleles IsNot Nothing Then
            getAllofCategoryInstances = seleles.Where(Function(a) ExtensionsModule.myCategoryasBuiltinCategory(a.Category) = builtinCat).ToList
        ElseIf activeViewOnly = False AndAlso v Is Nothing Then
            getAllofCategoryInstances = New FilteredElementCollector(MYactiveDoc.doc) _
                                                    .WhereElementIsNotElementType() _
                                                    .OfCategory(builtinCat) _
                                                    .ToElements()
        Else
            If v Is Nothing Then
                v = setActiveView(Nothing, Nothing)
            End If
            getAllofCategoryInstances = New FilteredElementCollector(MYactiveDoc.doc, v.Id) _
                                                    .WhereElementIsNotElementType() _
                                                    .OfCategory(builtinCat) _
                                                    .ToElements()
        End If

    End Function
    ''' <summary>
    ''' Returns the element types of cat, either in localDoc or in the collector scoped to the view
    ''' returned by setActiveView(Nothing, Nothing).
    ''' </summary>
    Public Shared Function getAllofCategoryTypes(ByVal cat As Category, Optional ByVal activeViewOnly As Boolean = False, Optional ByVal localDoc As Document = Nothing) As List(Of Element) 'return all types of a category


        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        If activeViewOnly = False Then
            getAllofCategoryTypes = New FilteredElementCollector(localDoc) _
                                          .WhereElementIsElementType() _
                                          .OfCategoryId(cat.Id) _
                                          .ToElements
        Else
            getAllofCategoryTypes = New FilteredElementCollector(localDoc, setActiveView(Nothing, Nothing).Id) _
                                          .WhereElementIsElementType() _
                                          .OfCategoryId(cat.Id) _
                                          .ToElements
        End If

    End Function

    ''' <summary>
    ''' Unlike getAllInstancesOfType, this returns element types of the given class, not instances,
    ''' from doc or the fallback document.
    ''' </summary>
    Public Shared Function getAllofType(type As Object, Optional doc As Document = Nothing) As List(Of Element)

        If doc Is Nothing Then doc = MYactiveDoc.doc

        getAllofType = New FilteredElementCollector(doc) _
                        .WhereElementIsElementType() _
                        .OfClass(type) _
                        .ToElements()



    End Function

End Class
