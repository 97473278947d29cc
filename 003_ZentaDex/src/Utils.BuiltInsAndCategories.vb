' Lookup helpers that translate between names, integer ids and Revit objects: appearance assets,
' built-in parameters, categories and parameter groups, spec types, design options, elevation
' markers and view crop regions. Most read the current document through MYactiveDoc.doc or the
' application through MYactiveApp.app. Several resolve a name by scanning an enum and comparing
' each member's localized label. Category lookup runs in stages: getCat tries the document's
' category map by name, then scans placed elements, and ends in getCatslow's linear search;
' getCats, getCatsFromListbox and getcatsfromstringlist all pass names through getCat. Asset
' lookups rely on libraryAssetMap, which getAssetsInLibrary builds on first use.
Imports System.IO
Imports System.Windows.Media.Imaging
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.UI

Partial Public Class Utils

    ''' <summary>
    ''' With a name, returns a one-entry list holding the first appearance asset whose internal name
    ''' equals it, or an empty list; the name is first translated through libraryAssetMap when it is
    ''' a key there. Without a name, returns every appearance asset keyed by its mapped display
    ''' name.
    ''' </summary>
    Public Shared Function getAssetsInLibrary(Optional name As String = Nothing) As SortedList(Of String, Visual.Asset)
        ' Builds the shared name map lazily on the first call; later calls reuse it.
        If libraryAssetMap Is Nothing Then initLibraryAssetNameMap("assetlibrary_base", False)
        Dim nameMap As SortedList(Of String, String) = libraryAssetMap
        Dim alist As IList(Of Visual.Asset) = MYactiveApp.app.GetAssets(Visual.AssetType.Appearance)
        Dim libNamecollector As New SortedList(Of String, String)
        For Each a As Visual.Asset In alist
            If libNamecollector.ContainsKey(a.LibraryName) = False Then
                libNamecollector.Add(a.LibraryName, "")
            End If
        Next
        Dim nl As New SortedList(Of String, Visual.Asset)

        If Not String.IsNullOrWhiteSpace(name) Then
            If nameMap.ContainsKey(name) Then
                name = nameMap(name)
            End If
        End If


        For Each a As Visual.Asset In alist
            Dim thename As String = a.Name
            ' In named mode every non-matching asset is skipped, so the loop either returns on the
            ' first match or ends with nl empty.
            If name IsNot Nothing Then
                If name.Equals(thename) Then
                    nl.Add(name, a)
                    Return nl
                End If
                Continue For
            End If
            thename = getMappedAssetName(thename)

            ' Display names can collide; the first asset keeps the plain name and later ones get a
            ' name from myIncrement, repeated until the key is free, so SortedList.Add never sees
            ' a duplicate key.
            If nl.ContainsKey(thename) = False Then nl.Add(thename, a) : Continue For
            thename = myIncrement(thename, 1, True, True)
            While nl.ContainsKey(thename)
                thename = myIncrement(thename, 1, True, True)
            End While
            nl.Add(thename, a)
        Next
        Return nl
    End Function


    ''' <summary>
    ''' Prefers the asset's UIName string property; when that property is missing or just repeats
    ''' the internal name, the name from getMappedAssetName is used instead. Returns an empty string
    ''' for Nothing.
    ''' </summary>
    Public Shared Function getAssetUIName(asset As Visual.Asset) As String
        If asset Is Nothing Then Return ""
        Dim p As Visual.AssetProperty = asset.FindByName("UIName")
        If p Is Nothing Then Return getMappedAssetName(asset.Name)


        Dim name As String = TryCast(p, Visual.AssetPropertyString).Value
        If name.Equals(asset.Name) Then name = getMappedAssetName(asset.Name)
        Return name
    End Function
    ''' <summary>
    ''' Scans every ElevationMarker in the view's document and checks its four slots, 0 through 3; a
    ''' slot that is not available holds a view, and when that view's id equals vs's id the slot
    ''' number goes into index and the marker is returned. Returns Nothing, leaving index untouched,
    ''' when no marker hosts the view.
    ''' </summary>
    Public Shared Function getAssociatedElevationMarker(vs As ViewSection, ByRef index As Integer) As ElevationMarker
        Dim filter As New ElementClassFilter(GetType(ElevationMarker))
        Dim collector As New FilteredElementCollector(vs.Document)
        collector.WherePasses(filter)
        Dim iter As FilteredElementIterator = collector.GetElementIterator
        iter.Reset()
        iter.Reset()
        Dim theIDs As New List(Of ElementId)
        While iter.MoveNext()
            Dim el As ElevationMarker = TryCast(iter.Current, ElevationMarker)
            If el IsNot Nothing Then
                For i As Integer = 0 To 3
                    If Not el.IsAvailableIndex(i) Then
                        If el.GetViewId(i).IntegerValue.Equals(vs.Id.IntegerValue) Then
                            index = i
                            Return el
                        End If
                    End If
                Next
            End If
        End While
        Return Nothing
    End Function
    ''' <summary>
    ''' Looks the id up in the active document; returns Nothing when no element has that id.
    ''' </summary>
    Public Shared Function getBIPnameByID(id As ElementId) As String
        Dim el = MYactiveDoc.doc.GetElement(id)
        If el IsNot Nothing Then Return el.Name
        Return Nothing
    End Function
    ''' <summary>
    ''' Delegates to getFilePreviewIcon with a fixed 64-pixel size.
    ''' </summary>
    Public Shared Function getBitmapFromJPeg(fName As String) As Bitmap
        Return getFilePreviewIcon(fName, 64)
    End Function

    ''' <summary>
    ''' Asks the shell thumbnail helper for an image of the file at the given size; the Using block
    ''' disposes the helper once the image is returned.
    ''' </summary>
    Public Shared Function getBitMapSourceFromFile(path As String, Optional pixels As Integer = 128) As BitmapSource
        Using ft As Cylato.Blog.Common.Ext35.Imaging.ShellFileThumbnail = New Cylato.Blog.Common.Ext35.Imaging.ShellFileThumbnail(path)
            Return ft.ExtractImage(pixels, True, True)
        End Using
    End Function


    ''' <summary>
    ''' Case-insensitive search of every BuiltInParameter value by its localized label; the first
    ''' member whose label matches wins, so a label shared by several members resolves to the
    ''' earliest in enum order. Members whose label lookup throws are skipped. Returns -1 cast to
    ''' the enum when nothing matches.
    ''' </summary>
    Public Shared Function getBuiltInParameter(gName As String) As BuiltInParameter
        Try
            Dim bia() As BuiltInParameter = System.Enum.GetValues(GetType(BuiltInParameter))
            For y As Integer = 0 To bia.GetUpperBound(0)
                Try
                    If LabelUtils.GetLabelFor(bia(y)).ToUpper = gName.ToUpper Then
                        Return bia(y)
                    End If
                Catch ex As Exception
                End Try
            Next
            Return -1
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Positive values are treated as element ids and resolved to that element's name; zero or
    ''' negative values are compared with each BuiltInParameter member and the label of the match is
    ''' returned. For example, 5 reads element 5's name, while -5 succeeds only if some member has
    ''' the value -5.
    ''' </summary>
    Public Shared Function getBuiltInParameterNameByID(intValue As Integer) As String
        Try
            If intValue > 0 Then
                Dim el As Element = myGetElement(New ElementId(intValue), Nothing)
                Return el.Name
            Else
                Dim bia() As BuiltInParameter = System.Enum.GetValues(GetType(BuiltInParameter))
                For y As Integer = 0 To bia.GetUpperBound(0)
                    Try
                        If bia(y) = intValue Then
                            Return LabelUtils.GetLabelFor(bia(y))
                        End If
                    Catch ex As Exception
                    End Try
                Next
                Return -1
            End If
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Only zero or negative input can yield a member; positive input returns -1 after the element
    ''' lookup.
    ''' </summary>
    Public Shared Function getBuiltInParameterByID(intValue As Integer) As BuiltInParameter
        Try
            If intValue > 0 Then
                Dim el As Element = myGetElement(New ElementId(intValue), Nothing)
                Return -1
            Else
                Dim bia() As BuiltInParameter = System.Enum.GetValues(GetType(BuiltInParameter))
                For y As Integer = 0 To bia.GetUpperBound(0)
                    Try
                        If bia(y) = intValue Then
                            Return bia(y)
                        End If
                    Catch ex As Exception
                    End Try
                Next
                Return -1
            End If
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Same split as getBuiltInParameterNameByID, but over BuiltInCategory: positive values read an
    ''' element's name, others return the localized label of the matching category member.
    ''' </summary>
    Public Shared Function getBuiltInCategoryNameByID(intValue As Integer) As String
        Try
            If intValue > 0 Then
                Dim el As Element = myGetElement(New ElementId(intValue), Nothing)
                Return el.Name
            Else
                Dim bia() As BuiltInCategory = System.Enum.GetValues(GetType(BuiltInCategory))
                For y As Integer = 0 To bia.GetUpperBound(0)
                    Try
                        If bia(y) = intValue Then
                            Return LabelUtils.GetLabelFor(bia(y))
                        End If
                    Catch ex As Exception
                    End Try
                Next
                Return -1
            End If
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Returns the localized label; when LabelUtils throws, the value is printed to the debug
    ''' output and the function returns Nothing.
    ''' </summary>
    Public Shared Function getBuiltInParameterCommonName(bpi As BuiltInParameter) As String
        Try
            Return LabelUtils.GetLabelFor(bpi)
        Catch ex As Exception
            Debug.Print(bpi)
        End Try
    End Function
    ''' <summary>
    ''' Two passes, both case-insensitive: first against each group's localized label, then against
    ''' each enum member name, so both the label shown to users and the code name resolve. Returns
    ''' -1 when neither pass matches.
    ''' </summary>
    Public Shared Function getBuiltInParameterGroup(gName As String) As BuiltInParameterGroup
        Dim bia() As BuiltInParameterGroup = System.Enum.GetValues(GetType(BuiltInParameterGroup))
        For y As Integer = 0 To bia.GetUpperBound(0)
            If LabelUtils.GetLabelFor(bia(y)).ToUpper = gName.ToUpper Then
                Return bia(y)
            End If
        Next
        For y As Integer = 0 To bia.GetUpperBound(0)
            If bia(y).ToString.ToUpper = gName.ToUpper Then
                Return bia(y)
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Matches the lower-cased input against each spec's older-style string form, then its catalog
    ''' label; the first spec matching either wins. Unmatched input falls back to the text spec
    ''' rather than failing.
    ''' </summary>
    Public Shared Function getBuiltInParameterTypeForge(pType As String) As ForgeTypeId
        pType = pType.ToLower
        Dim ftypes As List(Of DB.ForgeTypeId) = extensions.myGetAllSpecs()
        For Each ft As DB.ForgeTypeId In ftypes
            If myForgeasOldString(ft).ToLower = pType Then Return ft
            If myGetCatalogLabel(ft).ToLower = pType Then Return ft
        Next
        Return SpecTypeId.String.Text
    End Function
    ''' <summary>
    ''' Returns the enum member name for the integer, or Nothing when no member has that value.
    ''' </summary>
    Public Shared Function getBuiltInParameterName(i As Integer) As String
        Return [Enum].GetName(GetType(BuiltInParameter), i)
    End Function
    ''' <summary>
    ''' Resolves a category or subcategory by name in localDoc, defaulting to the active document.
    ''' The fast path indexes the document's category map by name; a missing top-level category
    ''' jumps straight to getCatslow.
    ''' </summary>
    Public Shared Function getCat(catName As String, Optional subcat As String = "",
                                   Optional localDoc As Document = Nothing, Optional ByRef hiddenBuiltinCat As BuiltInCategory = -1) As Category
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Try
            Dim theCats As Settings = localDoc.Settings
            If subcat = "" Then
                Dim theCat As Category = theCats.Categories(catName)
                If theCat Is Nothing Then
                    GoTo lowCost
                Else
                    Return theCat
                End If
            Else
                ' A missing parent name makes this line throw, which sends control into the catch
                ' block.
                Return theCats.Categories(catName).SubCategories(subcat)
            End If
        Catch ex As Exception
            'Try localdoc
            Dim ec As IEnumerable(Of Element) = (From el As Element In (New FilteredElementCollector(localDoc).WhereElementIsNotElementType().WhereElementIsViewIndependent())
                                               Where (el.Category IsNot Nothing AndAlso el.Category.Name = catName))
            ' When the map lookup throws, the first placed, view-independent instance whose
            ' category name equals catName supplies the category; the category returned is the one
            ' named catName, whatever subcat was asked for.
            If ec.Count > 0 Then Return ec.First.Category
        End Try
lowCost:
        ' Reached by the GoTo, or after the catch finds no matching element.
        Return getCatslow(catName, subcat, localDoc)
    End Function
    ''' <summary>
    ''' Tries the category map indexed by BuiltInCategory, then compares each category's integer id
    ''' with the enum value; returns Nothing when neither finds it.
    ''' </summary>
    Public Shared Function getCatbyID(id As BuiltInCategory, Optional localDoc As Document = Nothing) As Category
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Dim theCats As Settings = localDoc.Settings
        Try
            Return theCats.Categories(id)
        Catch ex As Exception
        End Try
        For Each c As Category In theCats.Categories
            If c.Id.IntegerValue = id Then Return c
        Next
    End Function
    ''' <summary>
    ''' Builds a CategorySet from the Command.myCats list filled by initCategories. inPlace, tagCats
    ''' and modelCats only exclude entries; inclusion needs at least one discipline flag whose
    ''' property the entry has, so with all discipline flags False the set is empty.
    ''' </summary>
    Public Shared Function getCats(Optional modelCats As Boolean = True, Optional tagCats As Boolean = True,
                            Optional inPlace As Boolean = False, Optional Arch As Boolean = False,
                            Optional Struc As Boolean = False, Optional Mech As Boolean = False,
                            Optional Elec As Boolean = False, Optional Pipe As Boolean = False) As CategorySet
        Dim cs As New CategorySet
        initCategories()


        For Each s As myCatClass In Command.myCats
            Dim use As Boolean = False
            If inPlace = False Then If s.isInPlace Then Continue For
            If tagCats = False Then If s.isTag Then Continue For
            ' With modelCats False only tag entries survive, and with both tagCats and modelCats
            ' False nothing does.
            If modelCats = False Then If s.isTag = False Then Continue For
            If Arch Then If s.isArch Then use = True
            If Struc Then If s.isStruct Then use = True
            If Mech Then If s.isMech Then use = True
            If Elec Then If s.isElec Then use = True
            If Pipe Then If s.isPipe Then use = True
            If use Then

                Dim c As Category
                ' Names of the form Parent | Sub are split on the bar and trimmed, e.g. "Walls |
                ' Common Edges" looks up subcategory "Common Edges" under "Walls".
                If s.Name.Contains("|") Then
                    Dim scSplit() As String = s.Name.Split("|")
                    Dim p As String = scSplit(0).Trim
                    Dim sc As String = scSplit(1).Trim
                    c = getCat(p, sc)
                Else
                    c = getCat(s.Name)
                End If
                ' Names that getCat cannot resolve in the active document are dropped without
                ' notice.
                If c IsNot Nothing Then cs.Insert(c)


            End If

        Next
        Return cs
    End Function
    ''' <summary>
    ''' Same filters as getCats, but returns the stored names unresolved, Parent | Sub form
    ''' included. Unlike getCats, inPlace True also selects in-place entries on its own, without a
    ''' discipline flag.
    ''' </summary>
    Public Shared Function getCatsAsStringList(Optional modelCats As Boolean = True, Optional tagCats As Boolean = True,
                            Optional inPlace As Boolean = False, Optional Arch As Boolean = False,
                            Optional Struc As Boolean = False, Optional Mech As Boolean = False,
                            Optional Elec As Boolean = False, Optional Pipe As Boolean = False) As List(Of String)
        Dim cs As New List(Of String)
        initCategories()
        For Each s As myCatClass In Command.myCats
            Dim use As Boolean = False
            If inPlace = False Then If s.isInPlace Then Continue For
            If tagCats = False Then If s.isTag Then Continue For
            If modelCats = False Then If s.isTag = False Then Continue For
            If Arch Then If s.isArch Then use = True
            If Struc Then If s.isStruct Then use = True
            If Mech Then If s.isMech Then use = True
            If Elec Then If s.isElec Then use = True
            If Pipe Then If s.isPipe Then use = True

            If inPlace Then If s.isInPlace Then use = True
            If use Then
                If Not s.Name Is Nothing Then cs.Add(s.Name)
            End If
        Next


        Return cs
    End Function
    ''' <summary>
    ''' Resolves each listbox item, read as a string, as a category name in the active document,
    ''' skipping names that do not resolve.
    ''' </summary>
    Public Shared Function getCatsFromListbox(sl As ListBox) As List(Of Category)
        Dim rl As New List(Of Category)
        For Each s As String In sl.Items
            Dim c As Category = getCat(s)
            If c IsNot Nothing Then rl.Add(c)
        Next
        Return rl
    End Function
    ''' <summary>
    ''' List form of getCatsFromListbox; a Parent | Sub string is not split here, so it is looked up
    ''' as one category name.
    ''' </summary>
    Public Shared Function getcatsfromstringlist(sl As List(Of String)) As List(Of Category)
        Dim rl As New List(Of Category)
        For Each s As String In sl
            Dim c As Category = getCat(s)
            If c IsNot Nothing Then rl.Add(c)
        Next
        Return rl
    End Function
    ''' <summary>
    ''' Linear fallback: compares every category's name exactly and case-sensitively, and on a match
    ''' either returns it or searches its subcategories. Any exception ends the search and returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function getCatslow(catName As String, Optional subcat As String = "",
                                  Optional localDoc As Document = Nothing) As Category
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Dim theCats As Settings = localDoc.Settings
        Try
            For Each c As Category In theCats.Categories
                If c.Name = catName Then
                    If String.IsNullOrWhiteSpace(subcat) Then Return c
                    If c.SubCategories.Size > 0 Then
                        For Each sc As Category In c.SubCategories
                            If sc.Name = subcat Then Return sc
                        Next
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Finds the element that stands for a view's crop region: among the elements
    ''' getAllElementsInView reports, it takes one whose runtime type is exactly Element, whose
    ''' category is Cameras for 3D views or Views otherwise, and whose name equals the view's name.
    ''' </summary>
    Public Shared Function getCropBox(v As View) As Element
        If v Is Nothing Then Return Nothing
        Dim AS3d As Boolean = False
        If TypeOf (v) Is View3D Then AS3d = True
        Dim camera_string As String = "Views"
        If AS3d Then camera_string = "Cameras"
        Dim els As List(Of ElementId) = getAllElementsInView(v, Nothing)
        For Each e As ElementId In els
            Dim el As Element = myGetElement(e, Nothing)
            ' Exact type comparison excludes subclasses, so only plain Element instances are
            ' considered.
            If el.GetType = GetType(Element) Then
                Dim elc As Category = el.Category
                If elc Is Nothing Then Continue For
                If elc.Name = camera_string Then
                    If el.Name = v.Name Then Return el
                End If
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Reads the default value of the extension's key under HKEY_CLASSES_ROOT, adding a leading dot
    ''' when the suffix contains none, e.g. "pdf" becomes ".pdf". Returns Nothing when the key is
    ''' absent.
    ''' </summary>
    Public Shared Function getdefaultfileopenRegistry(suffix As String) As String
        If suffix.Contains(".") = False Then suffix = "." & suffix
        Using openCommand As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(suffix.ToLower)
            If openCommand Is Nothing Then Return Nothing
            Dim subKeys As List(Of String) = openCommand.GetValueNames().ToList
            Return openCommand.GetValue("")
        End Using
    End Function
    ''' <summary>
    ''' Keys each design option as option set name, separator, option name, e.g. "Roof - Option 1"
    ''' with the default separator. The option set comes from the OPTION_SET_ID parameter.
    ''' SortedList.Add throws if two options produce the same key.
    ''' </summary>
    Public Shared Function getDesignOptionsAsSortedList(Optional fieldSplitChar As String = " - ") As SortedList(Of String, DesignOption)
        Dim filter As New ElementClassFilter(GetType(DesignOption))
        Dim cDesignOptions As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).WherePasses(filter).ToElements
        Dim nl As New SortedList(Of String, DesignOption)
        For Each design As DesignOption In cDesignOptions
            Dim parentID As ElementId = design.Parameter(BuiltInParameter.OPTION_SET_ID).AsElementId
            Dim parentElement As Element = MYactiveDoc.doc.GetElement(parentID)
            nl.Add(parentElement.Name & fieldSplitChar & design.Name, design)
        Next
        Return nl
    End Function

    ''' <summary>
    ''' Returns a two-element array: the number of distinct option sets and the largest number of
    ''' options in any one set. For example, set A with 3 options and set B with 2 give {2, 3}.
    ''' </summary>
    Public Shared Function getDesignOptionsCount() As Integer()
        Dim filter As New ElementClassFilter(GetType(DesignOption))
        Dim cDesignOptions As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).WherePasses(filter).ToElements
        Dim nl As New SortedList(Of Integer, Integer)
        Dim highcount As Integer = 0

        For Each design As DesignOption In cDesignOptions
            Dim parentID As ElementId = design.Parameter(BuiltInParameter.OPTION_SET_ID).AsElementId
            Dim parentElement As Element = MYactiveDoc.doc.GetElement(parentID)
            ' Counts are keyed by the option set's integer id, so sets sharing a name are still
            ' counted separately.
            If nl.ContainsKey(parentElement.Id.IntegerValue) Then
                nl(parentElement.Id.IntegerValue) += 1
                If nl(parentElement.Id.IntegerValue) > highcount Then highcount = nl(parentElement.Id.IntegerValue)
            Else
                nl.Add(parentElement.Id.IntegerValue, 1)
                If 1 > highcount Then highcount = 1
            End If
        Next
        Return {nl.Count, highcount}
    End Function

End Class
