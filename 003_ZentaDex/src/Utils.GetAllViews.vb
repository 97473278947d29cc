' Shared Revit query helpers that collect elements from a document with FilteredElementCollector
' and then narrow, de-duplicate or sort them: parameter filters, parameter names, phases, property
' sets, title blocks, categories, views, viewports, materials, appearance assets and area schemes.
' Many methods take an optional document and fall back to MYactiveDoc.doc when it is Nothing, so
' the active document must be set before they are called without one. getAllViewsOfType builds on
' getAllViews, and getAllUsedCategories combines several other Utils lookups. Several methods
' report "nothing found" by returning Nothing rather than an empty list.
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.DB.Architecture
Imports DB = Autodesk.Revit.DB
Imports System.IO
Imports System.IO.Path

Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB.ExternalService
Imports Autodesk.Revit.DB.Visual
Imports Autodesk.Revit.DB.ExtensibleStorage

Imports Autodesk.Revit.DB.Architecture.RoomFilter
Imports System.Collections.Generic
Imports System.Linq
Imports Autodesk.Revit
Imports System.IO.MemoryMappedFiles
Imports Autodesk.Revit.UI.Selection

Partial Public Class Utils

    ''' <summary>
    ''' Returns every ParameterFilterElement in the document, or only those the collector scopes to
    ''' the given view when a view is passed.
    ''' </summary>
    Public Shared Function getAllParameterFilterElement(Optional localDoc As DB.Document = Nothing, Optional view As DB.View = Nothing) As List(Of DB.Element)

        If localDoc Is Nothing Then
            localDoc = MYactiveDoc.doc
        End If


        If view Is Nothing Then
            getAllParameterFilterElement = New FilteredElementCollector(localDoc) _
            .OfClass(GetType(ParameterFilterElement)) _
            .ToElements() '.cast... IList(Of Element)
        Else
            ' Passing view.Id limits the collector to elements in that view's scope rather than
            ' the whole document.
            getAllParameterFilterElement = New FilteredElementCollector(localDoc, view.Id) _
            .OfClass(GetType(ParameterFilterElement)) _
            .ToElements() '.cast... IList(Of Element)
        End If

    End Function
    ''' <summary>
    ''' Returns the first filter whose name equals filterName with a case-sensitive ordinal
    ''' comparison. If nothing matches, the function ends without assigning a result and so returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function getParameterFilterElement(filterName As String, Optional localDoc As DB.Document = Nothing, Optional view As DB.View = Nothing) As DB.Element
        If localDoc Is Nothing Then
            localDoc = MYactiveDoc.doc
        End If


        If view Is Nothing Then
            For Each pfe As DB.Element In New FilteredElementCollector(localDoc) _
                .OfClass(GetType(ParameterFilterElement)) _
                .ToElements() '.cast... IList(Of Element)
                If pfe.Name.Equals(filterName) Then
                    Return pfe
                End If
            Next
        Else
            For Each pfe As DB.Element In New FilteredElementCollector(localDoc, view.Id) _
                .OfClass(GetType(ParameterFilterElement)) _
                .ToElements() '.cast... IList(Of Element)
                If pfe.Name.Equals(filterName) Then
                    Return pfe
                End If
            Next

        End If
    End Function
    ''' <summary>
    ''' Returns each parameter definition name of e once, in the order e.Parameters yields them.
    ''' Repeat names go to dupPars, which is replaced with a new list, so any list the caller passed
    ''' in is discarded. Example: names A, B, A, A give [A, B] and dupPars [A, A]. For a null
    ''' element it returns Nothing and leaves dupPars untouched.
    ''' </summary>
    Public Shared Function getallpars(e As DB.Element, Optional ByRef dupPars As List(Of String) = Nothing) As List(Of String)
        If Not e Is Nothing Then


            dupPars = New List(Of String)
            Dim p As DB.Parameter
            Dim Lp As New List(Of String)
            For Each p In e.Parameters
                If Not Lp.Contains(p.Definition.Name) Then
                    Lp.Add(p.Definition.Name)
                Else
                    dupPars.Add(p.Definition.Name)
                End If
            Next p

            Return Lp
        Else
            Return Nothing

        End If

    End Function
    Public Shared Function getAllPhases(ByVal doc As DB.Document) As List(Of DB.Phase)
        Dim filter = New DB.ElementClassFilter(GetType(Phase))
        Dim Collector = New FilteredElementCollector(doc)
        Collector.WherePasses(filter)
        Dim elements = Collector.ToElements

        Dim phase As DB.Phase
        Dim phases As New List(Of DB.Phase)
        ' Each element can be cast to Phase because the class filter admits only Phase elements.
        For Each phase In elements
            phases.Add(phase)
        Next

        Return phases

    End Function

    Public Shared Function getAllPropertySetElementsInDocument(Optional doc As Document = Nothing) As List(Of PropertySetElement)
        If doc Is Nothing Then
            doc = MYactiveDoc.doc
        End If

        Dim collector As New FilteredElementCollector(doc)
        ' OfClass applies its filter to the collector itself; the list from ToElements is
        ' discarded, and the loop below iterates the already filtered collector.
        collector.OfClass(GetType(PropertySetElement)).ToElements()

        Dim retList As New List(Of PropertySetElement)
        Dim PSE As PropertySetElement
        For Each PSE In collector
            retList.Add(PSE)
        Next PSE
        Return retList
    End Function

    ''' <summary>
    ''' Like getallpars but with no duplicate list. Names are de-duplicated and then sorted with the
    ''' default string comparison.
    ''' </summary>
    Public Shared Function getallSheetpars(e As DB.Element) As List(Of String)
        Dim Lp As New List(Of String)
        For Each p As DB.Parameter In e.Parameters
            Dim pname As String = p.Definition.Name
            If Not Lp.Contains(pname) Then
                Lp.Add(p.Definition.Name)
            End If
        Next p
        Lp.Sort()
        Return Lp
    End Function
    ''' <summary>
    ''' Collects the ids of title block family types. When there are none it shows a message box
    ''' unless silent is True, and it returns Nothing rather than an empty list, so callers must
    ''' test for Nothing.
    ''' </summary>
    Public Shared Function getallTblockFamilies(Optional silent As Boolean = False) As List(Of ElementId)
        Dim focl As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc) _
            .OfClass(GetType(FamilySymbol)) _
            .OfCategory(BuiltInCategory.OST_TitleBlocks) _
            .WhereElementIsElementType() _
            .ToElements()

        Dim tblocks As List(Of ElementId) = New List(Of ElementId)

        For Each FS As FamilySymbol In focl
            If Not FS Is Nothing Then
                tblocks.Add(FS.Id)
            End If
        Next

        If tblocks.Count = 0 Then
            If Not silent Then
                MsgBox("No title blocks in project")
            End If
            Return Nothing
        End If
        Return tblocks
    End Function
    ''' <summary>
    ''' Returns the distinct .NET runtime classes of element types in the active document that have
    ''' no category, ordered by class name with CompareStrings. It returns Nothing when the document
    ''' has no element types at all.
    ''' </summary>
    Public Shared Function getAllTypesofNoCategory() As IEnumerable(Of Type)
        Dim focl As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc) _
            .WhereElementIsElementType() _
            .ToElements()
        Dim tList As IList(Of Type) = New List(Of Type)
        If focl.Count = 0 Then
            Return Nothing
        End If
        Dim typ As Type
        For Each el As Element In focl
            typ = el.GetType
            ' A class is recorded the first time an uncategorised instance of it appears;
            ' instances that have a category are never counted.
            If (Not tList.Contains(typ)) And (el.Category Is Nothing) Then
                tList.Add(typ)
            End If
        Next
        Return tList.OrderBy(Function(a) a.Name, New CompareStrings)

    End Function
    Public Shared Function getAllUsedCategories(Optional localDoc As DB.Document = Nothing) As List(Of DB.Category)
        'This returns a list of all the categories used in the document
        'The method is to get all elements in the document, and look at whether they have a category.
        'If the category has not been added to the list then add it
        If localDoc Is Nothing Then
            localDoc = MYactiveDoc.doc
        End If
        Dim focl As List(Of Element) = getAllElements(localDoc, False, True)
        ' The SortedList is keyed by category id, so the returned list comes out in ascending id
        ' order with one entry per key.
        Dim tList As New SortedList(Of Integer, DB.Category)

        Dim ectly As DB.Category
        For Each el As Element In focl
            ectly = el.Category

            If Not ectly Is Nothing Then
                Dim id As Integer = ectly.Id.IntegerValue
                If Not tList.ContainsKey(id) Then
                    tList.Add(id, ectly)
                End If

            End If
        Next

        ' Rooms, areas, dimensions and text notes get separate checks through
        ' getAllofCategoryInstances and are added keyed by their BuiltInCategory value.
        ' SortedList.Add throws if that key is already present.
        If getAllofCategoryInstances(BuiltInCategory.OST_Rooms, False, Nothing, Nothing).Count > 0 Then
            tList.Add(BuiltInCategory.OST_Rooms, getCatbyID(BuiltInCategory.OST_Rooms, Nothing))
        End If


        If getAllofCategoryInstances(BuiltInCategory.OST_Areas, False, Nothing, Nothing).Count > 0 Then
            tList.Add(BuiltInCategory.OST_Areas, getCatbyID(BuiltInCategory.OST_Areas, Nothing))
        End If

        If getAllofCategoryInstances(BuiltInCategory.OST_Dimensions, False, Nothing, Nothing).Count > 0 Then
            tList.Add(BuiltInCategory.OST_Dimensions, getCatbyID(BuiltInCategory.OST_Dimensions, Nothing))
        End If

        If getAllofCategoryInstances(BuiltInCategory.OST_TextNotes, False, Nothing, Nothing).Count > 0 Then
            tList.Add(BuiltInCategory.OST_TextNotes, getCatbyID(BuiltInCategory.OST_TextNotes, Nothing))
        End If

        Dim models As List(Of Element) = New FilteredElementCollector(localDoc) _
        .OfClass(GetType(ImportInstance)) _
        .ToElements()
        If models.Count > 0 Then


            ' Each import instance's category is keyed by the instance's own element id rather
            ' than by its category id.
            For Each ty As ImportInstance In models
                If Not tList.ContainsKey(ty.Id.IntegerValue) Then
                    tList.Add(ty.Id.IntegerValue, ty.Category)
                End If

            Next

        End If


        Return tList.Values.ToList

    End Function
    ''' <summary>
    ''' Collects views under two rule sets. With includeSchedules, it keeps non-template views that
    ''' are schedules or printable and whose name has no "&lt;". Without it, it keeps printable
    ''' views only. hasFilters then keeps only views with at least one filter applied. excludeSheets
    ''' drops drawing sheets, but only in the non-schedule branch when hasFilters is False.
    ''' </summary>
    Public Shared Function getAllViews(Optional localDoc As DB.Document = Nothing, Optional hasFilters As Boolean = False, Optional includeSchedules As Boolean = False, Optional excludeSheets As Boolean = False) As List(Of DB.View)
        If localDoc Is Nothing Then
            localDoc = MYactiveDoc.doc
        End If
        Dim filter = New ElementClassFilter(GetType(View))
        Dim elements As IList(Of Element) = New FilteredElementCollector(localDoc) _
            .WherePasses(filter) _
            .ToElements()

        Dim views As List(Of View) = New List(Of View)
        Dim view As View

        For Each view In elements
            If includeSchedules Then
                If (Not view.IsTemplate) AndAlso (view.ViewType = ViewType.Schedule OrElse view.CanBePrinted) AndAlso (Not view.Name.Contains("<")) Then
                    If hasFilters Then
                        Dim flist = view.GetFilters()

                        If flist.Count > 0 Then
                            views.Add(view)
                        End If

                    Else
                        views.Add(view)

                    End If


                End If
            Else
                If view.CanBePrinted Then
                    If hasFilters Then
                        Dim flist = view.GetFilters()

                        If flist.Count > 0 Then
                            views.Add(view)
                        End If

                    Else
                        If excludeSheets Then
                            If Not view.ViewType.Equals(ViewType.DrawingSheet) Then
                                views.Add(view)
                            End If
                        Else
                            views.Add(view)
                        End If


                    End If
                End If

            End If
        Next

        Return views
    End Function
    ''' <summary>
    ''' Filters views by class, template status, printability, view direction and name. If obj is
    ''' given, every collected element is cast to View, so obj must be View or a subclass of it.
    ''' Otherwise the method calls getAllViews with Nothing, so printable, non-schedule views of the
    ''' active document are searched.
    ''' </summary>
    Public Shared Function getAllViewsOfType(obj As Type, viewType As ViewType, Optional vName As String = Nothing, Optional localDoc As DB.Document = Nothing, Optional startsWith As Boolean = False, Optional wild As Boolean = True, Optional printableOnly As Boolean = False, Optional viewDir As XYZ = Nothing, Optional noTemplates As Boolean = True) As List(Of View)
        If localDoc Is Nothing Then
            localDoc = MYactiveDoc.doc
        End If
        If Not String.IsNullOrWhiteSpace(vName) Then
            ' Lowercasing and trimming vName here makes all the name tests below case-insensitive.
            ' An empty string is not Nothing, so with wild at its default of True, Contains("")
            ' matches every view.
            vName = LCase(vName).Trim
        End If


        Dim views As New List(Of View)
        Dim retviews As List(Of View)
        If Not obj Is Nothing Then

            Dim collector As New FilteredElementCollector(localDoc)

            Dim filter As ElementClassFilter = Nothing

            filter = New ElementClassFilter(obj)

            collector.WherePasses(filter).ToElements()  'instances are the insertion instances (not types)
            Dim elements As System.Collections.Generic.IList(Of Element)
            elements = collector.ToList
            For Each f As View In collector
                views.Add(f)
            Next
        Else
            views = getAllViews(Nothing, False, False, False)
        End If
        retviews = New List(Of View)
        For Each v As View In views
            If noTemplates Then
                If v.IsTemplate Then Continue For
            End If
            If printableOnly Then
                If Not v.CanBePrinted Then Continue For
            End If
            If Not viewDir Is Nothing Then
                ' Views whose direction does not match viewDir within the 0.001 tolerance passed
                ' to nearlyequals are skipped.
                If Not nearlyequals(v.ViewDirection, viewDir, 0.001, False, True, -1.0) Then
                    Continue For
                End If
            End If


            ' The name tests run as a cascade: prefix match, then substring match, then exact
            ' match. Continue For after each add keeps a view from being added twice. A viewType
            ' of 0 accepts any type. Example: vName "level" with wild True matches a view named
            ' "Level 1 Plan" through Contains.
            If Not vName Is Nothing Then
                If startsWith Then
                    If (LCase(v.Name).IndexOf(vName) = 0) Then
                        If viewType = 0 Then
                            retviews.Add(v)
                            Continue For
                        Else
                            If (v.ViewType = viewType) Then
                                retviews.Add(v)
                                Continue For
                            End If
                        End If
                    End If

                End If

                If wild Then
                    If LCase(v.Name).Contains(vName) Then
                        If viewType = 0 Then
                            retviews.Add(v)
                            Continue For
                        Else
                            If (v.ViewType = viewType) Then
                                retviews.Add(v)
                                Continue For
                            End If
                        End If
                    End If

                End If


                ' The exact-match test runs last, so it needs no Continue For after it.
                If LCase(v.Name) = vName Then
                    If viewType = 0 Then
                        retviews.Add(v)

                    Else
                        If (v.ViewType = viewType) Then
                            retviews.Add(v)

                        End If
                    End If
                End If


            Else
                retviews.Add(v)
            End If

        Next
        Return retviews

    End Function


    ''' <summary>
    ''' Despite its parameter name, view is expected to be a sheet. Only viewports whose SheetId
    ''' equals its id are kept, and with no sheet every viewport in the document is used. Each
    ''' matching viewport is appended to vpl and its view to the result. The two lists line up index
    ''' by index only when vpl starts out empty.
    ''' </summary>
    Public Shared Function getAllViewsOnSheets(Optional ByVal localDoc As DB.Document = Nothing, Optional ByRef vpl As List(Of DB.Viewport) = Nothing, Optional view As DB.View = Nothing) As List(Of View)
        'returns the views on the current (if any) sheet

        If localDoc Is Nothing Then
            localDoc = MYactiveDoc.doc
        End If
        If vpl Is Nothing Then vpl = New List(Of Viewport)


        Dim vpfilter = New ElementClassFilter(GetType(Viewport))
        Dim elements As IList(Of Element) = New FilteredElementCollector(localDoc) _
            .WherePasses(vpfilter) _
            .ToElements()

        Dim views As List(Of View) = New List(Of View)
        Dim viewport As Viewport

        For Each viewport In elements
            If view Is Nothing OrElse viewport.SheetId.Equals(view.Id) Then
                views.Add(myGetElement(viewport.ViewId, localDoc))
                vpl.Add(viewport)
            End If

        Next

        Return views
    End Function

    ''' <summary>
    ''' Returns the first element of the materials category in the active document. First throws
    ''' InvalidOperationException when there are no materials.
    ''' </summary>
    Public Shared Function getAMaterial() As Material
        Return CType(New FilteredElementCollector(MYactiveDoc.doc).OfCategory(BuiltInCategory.OST_Materials).ToElements(), List(Of Element)).First
    End Function
    ''' <summary>
    ''' Finds an appearance asset element by exact name. With one match it returns that match. With
    ''' several, it fills retMultimatch and returns the last one the loop visits. With none, it
    ''' creates a new element from the asset library, which needs an open transaction in doc. If the
    ''' name is not in the library either, the result is Nothing.
    ''' </summary>
    Public Shared Function getAppearanceAssetInDocument(name As String, Optional ByVal doc As Document = Nothing, Optional ByRef count As Integer = 0, Optional ByRef retMultimatch As List(Of AppearanceAssetElement) = Nothing, Optional rescanMaterials As Boolean = True) As AppearanceAssetElement
        If doc Is Nothing Then
            doc = MYactiveDoc.doc
        End If


        Dim collector As New FilteredElementCollector(doc)
        Dim elements As List(Of Element) = CType(collector.OfClass(GetType(AppearanceAssetElement)).ToElements(), List(Of Element))


        ' The query runs over the collector, which OfClass has already limited to
        ' AppearanceAssetElement.
        Dim query As IEnumerable(Of Element) = From element In collector Where element.Name = name Select element

        Dim retVal As AppearanceAssetElement

        Select Case query.Count
            Case 0
                ' The library name map is built lazily on first use, and the first asset found
                ' under the mapped library entry is the one copied into the document.
                If libraryAssetMap Is Nothing Then
                    initLibraryAssetNameMap("assetlibrary_base", False)
                End If
                If libraryAssetMap.ContainsKey(name) Then
                    Dim kvp As KeyValuePair(Of String, Autodesk.Revit.DB.Visual.Asset) = getAssetsInLibrary(libraryAssetMap(name)).First

                    Dim assetLocal As Visual.Asset = kvp.Value

                    retVal = AppearanceAssetElement.Create(doc, name, assetLocal)

                End If
            Case 1

                retVal = query.First
            Case Else
                retMultimatch = New List(Of AppearanceAssetElement)
                retVal = query.First

                ' Because retVal is overwritten on every pass, the last match in collector order
                ' is what gets returned.
                For Each e As Element In query
                    retMultimatch.Add(e)
                    retVal = e
                Next
        End Select

        Return retVal
    End Function

    ''' <summary>
    ''' Matches the scheme name without regard to case. Because the loop does not stop at a match,
    ''' the last matching scheme wins. AllSchemes always receives every scheme in the document, and
    ''' the result is Nothing when no name matches.
    ''' </summary>
    Public Shared Function getAreaScheme(name As String, doc As Document, Optional ByRef AllSchemes As List(Of AreaScheme) = Nothing) As AreaScheme
        Dim elementFilter As ElementFilter = New ElementClassFilter(GetType(AreaScheme))
        Dim collector As New FilteredElementCollector(doc)
        collector.WherePasses(elementFilter)
        Dim elements As ICollection(Of Element) = collector.ToElements()
        Dim result As AreaScheme
        Dim res2 As New List(Of AreaScheme)
        For Each result In elements
            If result.Name.Equals(name, StringComparison.OrdinalIgnoreCase) Then
                getAreaScheme = result
            End If
            res2.Add(result)
        Next
        AllSchemes = res2

    End Function
    ''' <summary>
    ''' Serialises an asset as prefix-led rows of label, fieldSep, value and rowSep, starting with
    ''' its type, name and library name. Each property row is then appended by ReadAssetProperty.
    ''' Example: with the defaults and an empty prefix, the output begins "Type{…}Name{…}Library
    ''' Name{…}". A null asset returns Nothing.
    ''' </summary>
    Public Shared Function getAssetInfo(asset As DB.Visual.Asset, Optional rowSep As String = "}", Optional fieldSep As String = "{", Optional prefix As String = "") As String
        Dim t As String

        If asset Is Nothing Then
            t = prefix
            Return Nothing
        End If

        t = prefix
        Dim myassettype As AssetType = asset.AssetType

        Dim myname As String = asset.Name
        t = t & "Type" & fieldSep & myassettype.ToString & rowSep
        t = t & prefix & "Name" & fieldSep & myname & rowSep
        t = t & prefix & "Library Name" & fieldSep & asset.LibraryName & rowSep
        ' The loop walks property indices 0 to Size-1, so an asset with no properties yields only
        ' the three header rows.
        For yy As Integer = 0 To asset.Size - 1

            Dim jj As AssetProperty = asset.Item(yy)

            t = t & ReadAssetProperty(jj, rowSep, fieldSep, prefix)

        Next
        Return t
    End Function

End Class
