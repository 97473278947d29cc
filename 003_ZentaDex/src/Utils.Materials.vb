' Shared helpers on the partial Utils class that look up materials, categories, phases, parameter
' names, tag families and model text types in a Revit document, and wrap two small dialogs. Most
' lookups fall back to MYactiveDoc.doc when no document is passed, so they act on whatever
' document that shared holder points to at call time. Name matching varies by method: some use
' exact case-sensitive equality, some lower-case equality, some substring or VB Like patterns.
' getNumberParsMulti builds on getNumberPars to merge numeric parameter names from an element and
' from related elements, using prefixes to tell the sources apart. getPhaseMatchingLinkedDoc works
' through several fallbacks to find a main-document phase for an element that may come from a
' linked file.
Imports System.Collections.ObjectModel
Imports System.Drawing.Imaging
Imports System.Windows.Documents

Imports Autodesk.Revit
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports Autodesk.Revit.UI.Selection

Imports Microsoft.VisualBasic.CompilerServices

Imports ZentaDex.ExtensionsModule

Partial Public Class Utils

    ''' <summary>
    ''' Collects the distinct endpoints of every edge in every edge loop, passing 0.001 to
    ''' myContains as the tolerance so a shared corner is kept once. For example, a square face has
    ''' four edges and eight endpoints, and four points are returned. A null face returns Nothing
    ''' rather than an empty list.
    ''' </summary>
    Public Shared Function getListFacePoints(f As Autodesk.Revit.DB.Face) As List(Of XYZ)
        If f Is Nothing Then
            Debug.Print("No face")
            Return Nothing
        Else
            Dim pList As New List(Of XYZ)
            For Each eloops As EdgeArray In f.EdgeLoops
                For Each ed As Edge In eloops
                    ' The Try wraps each edge on its own, so a failing edge is skipped and the
                    ' loops go on. It is logged only when Command.debugAr is set.
                    Try
                        Dim curv = ed.AsCurve
                        If curv IsNot Nothing Then
                            Debug.Print(strXYZ(curv.GetEndPoint(0), False, ",", False) & " : " & strXYZ(curv.GetEndPoint(1), False, ",", False))
                            If Not myContains(pList, curv.GetEndPoint(0), 0.001) Then
                                pList.Add(curv.GetEndPoint(0))
                            End If
                            If Not myContains(pList, curv.GetEndPoint(1), 0.001) Then
                                pList.Add(curv.GetEndPoint(1))
                            End If
                        End If
                    Catch ex As Exception
                        If Command.debugAr Then
                            writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, False, False)
                        End If
                    End Try
                Next
            Next
            Return pList
        End If

    End Function
    ''' <summary>
    ''' Reverse lookup: returns the key at the position of the value equal to libName. The map is
    ''' loaded from "assetlibrary_base" on first use. If no value matches, the input name is
    ''' returned unchanged.
    ''' </summary>
    Public Shared Function getMappedAssetName(libName As String) As String
        If libraryAssetMap Is Nothing Then
            initLibraryAssetNameMap("assetlibrary_base", False)
        End If
        Dim i = libraryAssetMap.IndexOfValue(libName)
        If i > -1 Then
            Return libraryAssetMap.ElementAt(i).Key
        Else
            Return libName
        End If
    End Function
    Public Shared Function getMatbyID(id As ElementId, Optional localDoc As Document = Nothing) As Material

        ' TryCast makes the result Nothing when the id resolves to an element that is not a
        ' Material.
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Return TryCast(localDoc.GetElement(id), Material)

    End Function
    Public Shared Function getMatbyName(name As String, Optional localDoc As Document = Nothing) As Material

        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        ' An empty or null name returns Nothing before any materials are scanned.
        If String.IsNullOrEmpty(name) Then
            Return Nothing
        End If
        ' The comparison is whole-name and case-insensitive. The first material in getAllMats
        ' order that matches wins.
        name = name.ToLower
        Dim mats = getAllMats(localDoc)
        For Each m In mats
            If m.Name.ToLower.Equals(name) Then
                Return m
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the name of the material held by the first parameter called "Material" whose id
    ''' resolves. Any exception, such as an id that resolves to nothing, is swallowed and the scan
    ''' moves on. If nothing is found, the literal text "Null" is returned, not Nothing.
    ''' </summary>
    Public Shared Function getMatName(ByRef doc As Document, pSet As ParameterSet) As String
        For Each p As Parameter In pSet
            If p.Definition.Name = "Material" Then
                Try
                    Dim mat As Material = doc.GetElement(p.AsElementId)
                    Return mat.Name
                Catch ex As Exception

                End Try
            End If
        Next
        Return "Null"
    End Function
    Public Shared Function getMatNamebyID(id As ElementId, Optional localDoc As Document = Nothing) As String

        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        ' Any element's name is returned, not only a material's. An unresolved id gives an empty
        ' string.
        Dim mat = localDoc.GetElement(id)
        If mat IsNot Nothing Then
            Return mat.Name
        Else
            Return ""
        End If


    End Function
    Public Shared Function getMatNamebyIDFam(id As ElementId, Optional localDoc As Document = Nothing) As String


        If localDoc Is Nothing Then localDoc = MYactiveFam.famDoc

        ' An id of -1 is the invalid element id, which this method reports as "ByCategory".
        If id.IntegerValue = -1 Then
            Return "ByCategory"
        Else
            Try
                Return localDoc.GetElement(id).Name
            Catch ex As Exception
                ' If the first lookup throws, the lookup is retried inside a transaction started
                ' by transStart. Finally closes that transaction whether the retry returns or
                ' throws.
                transStart("GetMaterial", False)
                Try
                    Return localDoc.GetElement(id).Name
                Finally
                    transStop(False, False, False)
                End Try
            End Try
        End If

    End Function
    ''' <summary>
    ''' Matches the material name exactly and case-sensitively within the supplied list. The value
    ''' comes from GetSetParVal, and an empty string is returned when no material has that name.
    ''' </summary>
    Public Shared Function getMatPar(MatName As String, MatSet As List(Of Material), parName As String) As String
        For Each mat In MatSet
            If mat.Name = MatName Then
                Return GetSetParVal(mat, parName, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
            End If
        Next
        Return ""
    End Function
    ''' <summary>
    ''' parName may list several parameters separated by splitChar. Each value is appended followed
    ''' by splitChar, and the trailing separator is trimmed at the end. For example, "Name,
    ''' Description" on a material named Brick with Description "Red" gives "Brick,Red". An entry
    ''' equal to "name" after trimming, in any case, takes the material's Name.
    ''' </summary>
    Public Shared Function getMatParameter(mat As Material, Optional parName As String = "Description", Optional splitChar As String = ",") As String
        If mat Is Nothing Then Return Nothing

        ' This one-slot array holds parName as is when it contains no separator, so the loop below
        ' handles both cases.
        Dim par As String() = New String(0) {}
        Dim parcont As String
        If parName.Contains(splitChar) Then
            par = parName.Split(splitChar)
        Else
            par(0) = parName
        End If
        For Each p In par
            If p.Trim.ToLower.Equals("name") Then
                ' parcont starts as Nothing, which VB's & treats as an empty string on the first
                ' pass.
                parcont = parcont & mat.Name & splitChar
            Else
                parcont = parcont & mat.myParameter(p.Trim).AsString & splitChar
            End If
        Next

        Return trimEnd(parcont, splitChar)
    End Function
    ''' <summary>
    ''' Only the first material whose name equals mName exactly, case-sensitively, is used. If none
    ''' matches, a "Parameter Not found: " message is returned in place of a value.
    ''' </summary>
    Public Shared Function getMatParameter(mName As String, Optional parName As String = "Description", Optional localDoc As Document = Nothing) As String
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Dim mcomments As String = "Parameter Not found: " & parName
        For Each m In getAllMats(localDoc)
            Dim name As String = m.Name
            If mName = name Then
                If parName.ToLower = "name" Then
                    Return m.Name
                End If

                mcomments = m.myParameter(parName).AsString
                Return mcomments
            End If
        Next

        Return mcomments
    End Function
    Public Shared Function getMatsbyName(name As String, Optional localDoc As Document = Nothing) As List(Of Material)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        ' Matches by case-insensitive substring, so an empty name matches every material.
        name = name.ToLower
        Dim res As New List(Of Material)
        Dim mats = getAllMats(localDoc)
        For Each m In mats
            If m.Name.ToLower.Contains(name) Then
                res.Add(m)
            End If
        Next
        Return res
    End Function
    ''' <summary>
    ''' Searches only the active document, matching the type name exactly and case-sensitively.
    ''' </summary>
    Public Shared Function getModelTextTypebyName(typeName As String) As ModelTextType
        Dim dd As Document = MYactiveDoc.doc
        Dim mdTxtTypeList = New FilteredElementCollector(dd) _
                .OfClass(GetType(ModelTextType)) _
                .WhereElementIsElementType() _
                .ToElements()
        If mdTxtTypeList.Count = 0 Then
            Return Nothing
        End If

        For Each mdTxtType In mdTxtTypeList
            If mdTxtType.Name = typeName Then
                Return mdTxtType
            End If
        Next
        Return Nothing

    End Function
    Public Shared Function getMultiCats(catName As String, Optional subcat As String = "", Optional localDoc As Document = Nothing) As List(Of Category)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        Dim setting As Settings = localDoc.Settings
        Dim res As New List(Of Category)
        ' Both names are lower-cased and used as VB Like patterns, so wildcards such as * work;
        ' for example "wall*" matches "walls".
        catName = catName.ToLower
        subcat = subcat.ToLower
        Try
            For Each cat As Category In setting.Categories
                If cat.Name.ToLower Like catName Then
                    ' A blank subcat returns the matching top-level categories. Otherwise only the
                    ' matching subcategories are returned, without their parent categories.
                    If String.IsNullOrWhiteSpace(subcat) Then
                        res.Add(cat)
                    Else
                        If cat.SubCategories.Size > 0 Then
                            For Each scat As Category In cat.SubCategories
                                If scat.Name.ToLower Like subcat Then res.Add(scat)
                            Next
                        End If
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
        Return res
    End Function
    Public Shared Function getMultiCatTagFamilies(Optional localdoc As Document = Nothing) As List(Of FamilySymbol)
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        Dim types As List(Of Element) = (New FilteredElementCollector(localdoc)).OfCategory(BuiltInCategory.OST_MultiCategoryTags).WhereElementIsElementType().ToElements().ToList()
        Dim cTypes As New List(Of FamilySymbol)
        ' Each element type in the multi-category tag category is added to the list through an
        ' implicit conversion to FamilySymbol.
        For Each t As ElementType In types
            cTypes.Add(t)
        Next
        Return cTypes
    End Function
    Public Shared Function getMultiCatTagFamily(mcName As String, Optional localdoc As Document = Nothing) As FamilySymbol
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        Dim types As List(Of Element) = (New FilteredElementCollector(localdoc)).OfCategory(BuiltInCategory.OST_MultiCategoryTags).WhereElementIsElementType().ToElements().ToList()
        Dim cTypes As New List(Of FamilySymbol)
        For Each t As FamilySymbol In types
            ' The first type whose name equals mcName exactly, case-sensitively, is returned.
            If t.Name.Equals(mcName) Then Return t
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Collects the names of Double parameters, and of Integer parameters whose data type is not
    ''' text. Each name gets the prefix and is added only once.
    ''' </summary>
    Public Shared Function getNumberPars(ByRef elem As Element, Optional prefix As String = "") As List(Of String)
        Dim res As New List(Of String)

        For Each p As Parameter In elem.Parameters
            If p.StorageType.Equals(StorageType.Double) Or (p.StorageType.Equals(StorageType.Integer) And Not p.Definition.GetDataType.Equals(SpecTypeId.String.Text)) Then
                If Not res.Contains(prefix & p.Definition.Name) Then
                    res.Add(prefix & p.Definition.Name)
                End If
            End If
        Next

        ' These three names are added without the prefix, so every call, prefixed or not,
        ' contributes them if they are absent.
        If Not res.Contains("Cost") Then
            res.Add("Cost")
        End If
        If Not res.Contains("Count") Then
            res.Add("Count")
        End If
        If Not res.Contains("Type:Cost") Then
            res.Add("Type:Cost")
        End If
        Return res
    End Function
    Public Shared Function getNumberParsMulti(ByRef e As Element) As List(Of String)

        ' The element's own names come first with no prefix. Names from related elements follow,
        ' marked "hosttype:", "type:", "host:", "room:" or "project:".
        Dim res As List(Of String) = getNumberPars(e, "")
        Dim prefix As String = "hosttype:"
        Dim fi As FamilyInstance = TryCast(e, FamilyInstance)

        ' The host and host-type sections run only for top-level family instances, because of the
        ' SuperComponent check. The host's type is fetched from the host's own document.
        If fi IsNot Nothing AndAlso (fi.Host IsNot Nothing And fi.SuperComponent Is Nothing) Then
            Dim hostType As Element = fi.Host.Document.GetElement(fi.Host.GetTypeId)
            If hostType IsNot Nothing Then
                myAddList(res, getNumberPars(hostType, prefix))
            End If
        End If
        prefix = "type:"
        ' In-place families are excluded from the "type:" section.
        If fi IsNot Nothing AndAlso (fi.Symbol IsNot Nothing And fi.SuperComponent Is Nothing And Not fi.Symbol.Family.IsInPlace) Then
            Dim sym As Element = fi.Symbol
            myAddList(res, getNumberPars(sym, prefix))
        End If
        prefix = "host:"
        If fi IsNot Nothing AndAlso (fi.Host IsNot Nothing And fi.SuperComponent Is Nothing) Then
            myAddList(res, getNumberPars(fi.Host, prefix))
        End If
        prefix = "room:"
        If fi IsNot Nothing Then
            Dim r As Autodesk.Revit.DB.Architecture.Room = fi.myGetRoom(roomType.Room, False, True)
            If r IsNot Nothing Then
                myAddList(res, getNumberPars(r, prefix))
            End If

        End If
        prefix = "project:"
        ' Project information always comes from the active document, whatever document e belongs
        ' to. Elements that are not family instances get only their own names and these.
        Dim pi = GetProjectInfoElem(MYactiveDoc.doc, MYactiveApp.app)
        If pi IsNot Nothing Then
            myAddList(res, getNumberPars(pi, prefix))
        End If
        Return res


    End Function
    ''' <summary>
    ''' Resutls are 2-Regen -1 - Open Main views-, 1 -Launch Excel-, [Cancel]
    ''' </summary>
    Public Shared Function getOpenRegenResponse(Optional includeRegenCmd As Boolean = True, Optional includeExcelOpenCmd As Boolean = False) As Integer
        ' Shows the dialog modally, with the Excel and Regen buttons hidden when not requested.
        ' The answer is read from the shared openRegenForm.result after the form has been
        ' disposed.
        Using form As New openRegenForm
            If includeExcelOpenCmd = False Then
                form.cmdExcel.Visible = False
            End If
            If includeRegenCmd = False Then
                form.cmdRegen.Visible = False
            End If
            form.ShowDialog()
        End Using
        Return openRegenForm.result
    End Function

    Public Shared Function getopenviews(Optional doc As Document = Nothing, Optional ByRef activeView As View = Nothing, Optional ByRef activeAsUIView As UIView = Nothing) As List(Of UIView)
        Dim uidoc As Autodesk.Revit.UI.UIDocument = MYactiveUIDoc.uidoc
        ' When a document is given, a new UIDocument is built for it. Otherwise both the UI
        ' document and the document come from the active holders.
        If doc IsNot Nothing Then
            uidoc = New UIDocument(doc)
        Else
            doc = MYactiveDoc.doc
        End If

        activeView = doc.ActiveView
        If uidoc.GetOpenUIViews IsNot Nothing Then

            ' Sets the ByRef activeAsUIView to the open view whose id matches the document's
            ' active view. If none matches, it is left as passed in.
            For Each uiv As UIView In uidoc.GetOpenUIViews

                If uiv.ViewId = activeView.Id Then
                    activeAsUIView = uiv
                    Exit For
                End If
            Next
            Return uidoc.GetOpenUIViews
        Else
            Return Nothing
        End If
    End Function
    Public Shared Function getOverwriteMergeResponse(Optional update As Boolean = False) As overwriteMergeForm.overwritemerge

        Dim form As New overwriteMergeForm

        ' With update set, the append button reads "Update". The choice is read from the shared
        ' overwriteMergeForm.result.
        If update Then
            form.cmdAppend.Text = "Update"
        End If

        form.ShowDialog()
        Return overwriteMergeForm.result

    End Function
    Public Shared Function getParameterGUID(pName As String, Optional gname As String = "") As Guid


        ' Searches the shared parameter file currently open in the application. Nothing converts
        ' to Guid.Empty when the file is missing or no parameter matches.
        Dim spFile As DefinitionFile = MYactiveUIDoc.uidoc.Document.Application.OpenSharedParameterFile
        If spFile Is Nothing Then Return Nothing
        For Each group As DefinitionGroup In spFile.Groups
            ' VB's And binds tighter than Or, so this reads as: either gname is non-empty and
            ' equals the group name ignoring case, or gname is empty and every group is searched.
            If gname <> "" And LCase(group.Name) = LCase(gname) Or gname = "" Then
                For Each def As ExternalDefinition In group.Definitions
                    If def.Name.ToLower = pName.ToLower Then
                        Return def.GUID
                    End If
                Next
            End If
        Next

        Return Nothing

    End Function
    Public Shared Function getParTypeForge(parType As String) As ForgeTypeId
        Return getBuiltInParameterTypeForge(parType)
    End Function
    ''' <summary>
    ''' Returns the first phase whose name contains vName, ignoring case, so "new" matches "New
    ''' Construction". An empty vName makes InStr return 1, which matches the first phase.
    ''' </summary>
    Public Shared Function getPhaseByName(vName As String, doc As Document) As Phase
        Dim filter As New ElementClassFilter(GetType(Phase))
        Dim collector As New FilteredElementCollector(doc)

        collector.WherePasses(filter)

        Dim collection As ICollection(Of Element) = collector.ToElements()

        For Each e As Element In collection
            If InStr(e.Name.ToLower, vName.ToLower) > 0 Then
                Return e
            End If
        Next
        Return Nothing
    End Function
    Public Shared Function getPhaseMatchingLinkedDoc(e As Element, mainDoc As Document) As Phase
        ' Documents are compared by PathName. When e belongs to mainDoc, its own phase is returned
        ' directly.
        If e.Document.PathName = mainDoc.PathName Then
            Return e.myPhase(Nothing, False)
        Else
            Dim p As Phase = e.myPhase(Nothing, False)
            ' For an element with no phase, the active view's phase is used, or else the last
            ' phase getAllPhases returns.
            If p Is Nothing Then
                Dim v As View = mainDoc.ActiveView
                If v IsNot Nothing Then
                    Return v.myPhase(Nothing, False)
                Else
                    Return getAllPhases(mainDoc).Last
                End If
            Else
                ' First fallback: a main-document phase whose name contains the linked phase's
                ' name.
                Dim mainP As Phase = getPhaseByName(p.Name, mainDoc)
                If mainP IsNot Nothing Then
                    Return mainP
                Else
                    Dim rvtlinks As List(Of RevitLinkType)
                    ' rvtlinks is expected to be filled by GetLinkedFileReferences. The check
                    ' below covers it staying Nothing or empty.
                    GetLinkedFileReferences(mainDoc, rvtlinks, False)
                    If rvtlinks IsNot Nothing AndAlso rvtlinks.Count <> 0 Then
                        Dim t As String = e.Document.Title
                        Dim curLink As RevitLinkType = Nothing
                        For Each c As RevitLinkType In rvtlinks
                            ' Picks the first link type whose name starts with the linked
                            ' document's title; a title of "Site" matches "Site.rvt".
                            If c.Name.ToString.IndexOf(t) = 0 Then
                                curLink = c
                                Exit For
                            End If
                        Next
                        If curLink IsNot Nothing Then

                            Dim phMap As IDictionary(Of ElementId, ElementId) = curLink.GetPhaseMap()
                            If phMap IsNot Nothing AndAlso phMap.Count <> 0 Then

                                Dim id As ElementId = e.myPhase(Nothing, False).Id
                                Dim matchedID As ElementId = Nothing
                                ' Finds a map entry whose value is the element's phase id and
                                ' takes its key as the main-document phase. With no Exit For, the
                                ' last matching entry wins.
                                For Each x As KeyValuePair(Of ElementId, ElementId) In phMap
                                    If x.Value.IntegerValue = id.IntegerValue Then
                                        matchedID = x.Key
                                    End If
                                Next
                                Dim v As Phase = matchedID.myGetElement(mainDoc)
                                If v IsNot Nothing Then
                                    Return v
                                End If
                            End If
                        End If
                    End If
                End If
                ' If the name and phase-map matches fail, the active view's phase is used, unless
                ' the view is a sheet. If that view has no phase, the element's own phase is
                ' returned.
                Dim av As View = mainDoc.ActiveView
                If av IsNot Nothing Then
                    If Not av.ViewType.Equals(ViewType.DrawingSheet) Then
                        Dim x = av.myPhase(Nothing, False)
                        If x Is Nothing Then
                            Return e.myPhase(Nothing, False)
                        Else
                            Return x

                        End If
                    End If
                End If

                ' The final fallback is the last phase in the order getAllPhases returns.
                Return getAllPhases(mainDoc).Last
            End If
        End If
    End Function
    Public Shared Function getPhaseNameByID(eid As ElementId, doc As Document) As String
        Dim filter As New ElementClassFilter(GetType(Phase))
        Dim collector As New FilteredElementCollector(doc)

        collector.WherePasses(filter)

        Dim collection As ICollection(Of Element) = collector.ToElements()

        ' Compares each phase's id with eid and returns that phase's name. Nothing is returned
        ' when no phase has the id.
        For Each e As Phase In collection

            If e.Id = eid Then
                Return e.Name
            End If
        Next
        Return Nothing
    End Function

End Class
