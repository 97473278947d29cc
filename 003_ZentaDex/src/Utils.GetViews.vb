' Shared lookup helpers that find views, phase filters, view family types, viewport label types
' and view sheet sets in a Revit document. Each method runs its own FilteredElementCollector scan
' and returns the first match, a list of matches, or Nothing when nothing qualifies. Most take an
' optional document and fall back to MYactiveDoc.doc when it is Nothing, which is the only state
' they share. Name matching differs between methods (case-insensitive or exact, substring or whole
' name), so check each one before swapping one for another. getViewsOfSheetSet is the only method
' that changes the document, by setting the print range.
Imports sysdocs = System.Windows.Forms
Imports Autodesk.Revit.DB.Electrical
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Partial Public Class Utils
    ''' <summary>
    ''' Picks a phase filter in two passes, in collector order. The first pass wants demolished
    ''' elements shown overridden and existing ones shown by category. The second pass accepts any
    ''' filter that shows demolished and existing elements but hides new ones. Returns Nothing if
    ''' neither pass finds one.
    ''' </summary>
    Public Shared Function getPhaseFilterShowCurrentandDemolished(ByVal localDoc As Document) As PhaseFilter
        getPhaseFilterShowCurrentandDemolished = Nothing
        Dim myPhaseFilters As ICollection(Of Element) = New FilteredElementCollector(localDoc).OfClass(GetType(PhaseFilter)).ToElements()
        For Each phaseFilter As PhaseFilter In myPhaseFilters
            If (phaseFilter.GetPhaseStatusPresentation(ElementOnPhaseStatus.Demolished) = PhaseStatusPresentation.ShowOverriden AndAlso phaseFilter.GetPhaseStatusPresentation(ElementOnPhaseStatus.Existing) = PhaseStatusPresentation.ShowByCategory) Then
                Return phaseFilter
            End If
        Next
        ' Reached only when the first pass found no exact match.
        For Each phaseFilter As PhaseFilter In myPhaseFilters
            If (phaseFilter.GetPhaseStatusPresentation(ElementOnPhaseStatus.Demolished) <> PhaseStatusPresentation.DontShow AndAlso phaseFilter.GetPhaseStatusPresentation(ElementOnPhaseStatus.New) = PhaseStatusPresentation.DontShow AndAlso phaseFilter.GetPhaseStatusPresentation(ElementOnPhaseStatus.Existing) <> PhaseStatusPresentation.DontShow) Then

                Return phaseFilter
            End If
        Next
    End Function
    ''' <summary>
    ''' Returns the first non-template, printable view of the given type whose myPhase id equals the
    ''' phase's id, or Nothing. The document is taken from the phase, so no document argument is
    ''' needed.
    ''' </summary>
    Public Shared Function getAnyViewByTypeandPhase(ByVal phs As Autodesk.Revit.DB.Phase, ByVal viewType As ViewType) As View
        getAnyViewByTypeandPhase = Nothing
        Dim localDoc As Document = phs.Document
        Dim myclassfilter As ElementClassFilter = New ElementClassFilter(GetType(View))
        Dim allviews As List(Of Element) = New FilteredElementCollector(localDoc).WherePasses(myclassfilter).ToElements()
        For Each v As View In allviews
            If (Not (v.IsTemplate) AndAlso v.CanBePrinted) Then
                If v.ViewType.Equals(viewType) AndAlso v.myPhase.Id.IntegerValue = phs.Id.IntegerValue Then
                    Return v
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns the first view, in collector order, that passes the checks below, or Nothing. When
    ''' noTemplates is set, templates and views that cannot be printed are skipped. The enum default
    ''' for viewType disables the type check.
    ''' </summary>
    Public Shared Function getViewByName(Optional ByVal vname As String = Nothing,
                                  Optional ByVal localDoc As Document = Nothing,
                                  Optional ByVal viewType As ViewType = Nothing,
                                  Optional ByVal startsWith As Boolean = False,
                                  Optional noTemplates As Boolean = False) As View
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        ' Lowercasing here and on each candidate name makes every name comparison
        ' case-insensitive.
        vname = LCase(vname)
        Dim myclassfilter As ElementClassFilter = New ElementClassFilter(GetType(View))
        Dim collector As FilteredElementCollector = New FilteredElementCollector(localDoc)
        collector.WherePasses(myclassfilter)
        Dim ie As FilteredElementIterator = collector.GetElementIterator
        ie.Reset()
        ie.Reset()
        Dim viewout As View = Nothing
        While ie.MoveNext
            Dim viewCandidate As View = TryCast(ie.Current, View)
            If viewCandidate IsNot Nothing AndAlso
                Not (noTemplates AndAlso (viewCandidate.IsTemplate Or Not (viewCandidate.CanBePrinted))) Then
                ' Despite the flag's name, IndexOf >= 0 matches the text anywhere in the name. For
                ' example, "level 1" matches "Level 10" and "Upper Level 1".
                If startsWith = True Then
                    If LCase(viewCandidate.Name).IndexOf(vname) >= 0 Then
                        If viewType = Nothing Then
                            viewout = viewCandidate
                            Exit While
                        Else
                            If viewCandidate.ViewType = viewType Then
                                viewout = viewCandidate
                                Exit While
                            End If
                        End If
                    End If
                End If
                ' Whole-name match, tried whether or not startsWith is set.
                If LCase(viewCandidate.Name) = vname Or LCase(viewCandidate.Name) = vname Then
                    If viewType = Nothing Then
                        viewout = viewCandidate
                        Exit While
                    Else
                        If viewCandidate.ViewType = viewType Then
                            viewout = viewCandidate
                            Exit While
                        End If
                    End If
                End If
                ' With a blank name, the first candidate of the requested type is returned, so an
                ' empty call yields the first view of that type.
                If String.IsNullOrWhiteSpace(vname) Then
                    If Not (viewCandidate.IsTemplate And noTemplates) Then
                        If Not (Not viewCandidate.CanBePrinted And noTemplates) Then
                            If viewType = Nothing Then
                                viewout = viewCandidate
                                Exit While
                            Else
                                If viewCandidate.ViewType = viewType Then
                                    viewout = viewCandidate
                                    Exit While
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End While
        Return viewout
    End Function
    ''' <summary>
    ''' Gathers views whose lowercased name contains vname, or whose name equals vname when vname is
    ''' blank. It returns the first of these whose type element name equals typeName exactly. The
    ''' type name comparison is case-sensitive.
    ''' </summary>
    Public Shared Function getViewByNameAndTypeName(ByVal vname As String, ByVal typeName As String, Optional ByVal localDoc As Document = Nothing) As View
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        If Not String.IsNullOrWhiteSpace(vname) Then
            vname = LCase(vname)
        End If

        Dim myclassfilter As ElementClassFilter = New ElementClassFilter(GetType(View))
        Dim allfilteredviews = New FilteredElementCollector(localDoc).WherePasses(myclassfilter).Where(
            Function(x) (Not String.IsNullOrWhiteSpace(vname) AndAlso LCase(x.Name).IndexOf(vname) >= 0) OrElse (LCase(x.Name) = vname Or x.Name = vname)
            )

        ' Count enumerates the query once, and the loop below runs it again.
        If allfilteredviews IsNot Nothing AndAlso allfilteredviews.Count > 0 Then
            For Each myview As View In allfilteredviews
                ' myGetElement resolves the view's type id to its element, and the code allows for
                ' that result being Nothing.
                Dim elem As Autodesk.Revit.DB.Element = myview.GetTypeId.myGetElement
                If elem IsNot Nothing AndAlso elem.Name = typeName Then Return myview
            Next
            Return Nothing
        End If

        Return Nothing

    End Function


    ''' <summary>
    ''' Returns all view family types of the given family, or only those whose name contains name.
    ''' That substring test is case-sensitive.
    ''' </summary>
    Public Shared Function getviewfamilytypes(ByVal viewFamily As ViewFamily, Optional ByVal doc As Document = Nothing, Optional ByVal name As String = Nothing, Optional returnFirstifNotFound As Boolean = True) As List(Of ViewFamilyType)
        If doc Is Nothing Then doc = MYactiveDoc.doc

        Dim vfams As List(Of ViewFamilyType) = (From elem In New FilteredElementCollector(doc).OfClass(GetType(ViewFamilyType))
                                                Let vftype = TryCast(elem, ViewFamilyType)
                                                Where vftype IsNot Nothing AndAlso vftype.ViewFamily = viewFamily
                                                Select vftype).ToList
        If name Is Nothing Then Return vfams

        Dim vffamsOut As New List(Of ViewFamilyType)
        For Each v As ViewFamilyType In From vftype In vfams Where (vftype.Name.IndexOf(name) >= 0)
            vffamsOut.Add(v)
        Next
        ' When nothing matches and returnFirstifNotFound is set, the first type of the family is
        ' returned alone. This relies on the family having at least one type, because First throws
        ' on an empty list.
        If vffamsOut.Count = 0 Then If returnFirstifNotFound Then vffamsOut.Add(vfams.First)
        Return vffamsOut
    End Function

    ''' <summary>
    ''' Treats element types that have no category but do have a SYMBOL_LINETYPE_ELEM parameter as
    ''' viewport label types.
    ''' </summary>
    Public Shared Function getViewportLabelFamilies(Optional ByVal localdoc As Document = Nothing) As List(Of ElementType)
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc

        Dim fam As List(Of Element) = (From elem In New FilteredElementCollector(localdoc).WhereElementIsElementType
                                       Where elem.Category Is Nothing).ToList
        Dim vlFams As New List(Of ElementType)
        For Each el As ElementType In fam
            If el.Parameter(BuiltInParameter.SYMBOL_LINETYPE_ELEM) IsNot Nothing Then vlFams.Add(el)
        Next
        Return vlFams
    End Function
    ''' <summary>
    ''' Returns the uncategorized element type whose name equals viewPortName exactly and that has a
    ''' SYMBOL_LINETYPE_ELEM parameter.
    ''' </summary>
    Public Shared Function getViewportLabelFamily(ByVal viewPortName As String, Optional ByVal firstIfNone As Boolean = False, Optional ByVal localDoc As Document = Nothing) As ElementType
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Dim fam As List(Of Element) = (From elem In New FilteredElementCollector(localDoc).WhereElementIsElementType
                                       Where elem.Category Is Nothing).ToList
        Dim firstone = Nothing
        For Each elem As ElementType In fam
            ' firstone is recorded before the parameter check, so with firstIfNone it is the first
            ' uncategorized type, whether or not it has that parameter.
            If firstone Is Nothing Then firstone = elem
            If elem.Name = viewPortName AndAlso elem.Parameter(BuiltInParameter.SYMBOL_LINETYPE_ELEM) IsNot Nothing Then Return elem
        Next

        If firstIfNone Then
            Return firstone
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Unlike getViewByName, this collects every match rather than the first. vname is lowercased
    ''' and trimmed, so " Plan " becomes "plan" and matches "Floor Plan 1".
    ''' </summary>
    Public Shared Function getViewsByName(Optional ByVal vname As String = Nothing,
                                  Optional ByVal localDoc As Document = Nothing,
                                  Optional ByVal viewType As ViewType = Nothing,
                                  Optional ByVal mustBePrintable As Boolean = True) As List(Of View)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        If Not (String.IsNullOrWhiteSpace(vname)) Then vname = LCase(vname).Trim
        Dim myclassfilter As ElementClassFilter = New ElementClassFilter(GetType(View))
        Dim collector As FilteredElementCollector = New FilteredElementCollector(localDoc)
        collector.WherePasses(myclassfilter)
        Dim ie As FilteredElementIterator = collector.GetElementIterator
        ie.Reset()
        ie.Reset()
        Dim viewout As View
        Dim viewsOut As New List(Of View)
        While ie.MoveNext
            viewout = TryCast(ie.Current, View)
            ' With mustBePrintable set, templates and views that cannot be printed are left out.
            If Not (mustBePrintable And (viewout.IsTemplate Or Not (viewout.CanBePrinted))) Then
                If viewout IsNot Nothing Then
                    ' Passing ViewType.Undefined turns off the type filter.
                    If viewout.ViewType.Equals(viewType) Or viewType.Equals(ViewType.Undefined) Then
                        If Not String.IsNullOrWhiteSpace(vname) Then
                            If LCase(viewout.Name).Contains(vname) Then
                                viewsOut.Add(viewout)
                            End If
                        Else
                            viewsOut.Add(viewout)
                        End If

                    End If
                End If
            End If

        End While
        Return viewsOut
    End Function

    ''' <summary>
    ''' "&lt;In-Session&gt;" names the print manager's unsaved in-session set. It is returned only
    ''' while the print range is already Select; otherwise the result is Nothing. Other names are
    ''' compared case-insensitively against saved ViewSheetSet elements.
    ''' </summary>
    Public Shared Function getViewSheetSetByName(ByVal myViewset As String, Optional ByVal localdoc As Document = Nothing) As IViewSheetSet
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        If myViewset.Equals("<In-Session>") Then
            If localdoc.PrintManager.PrintRange = PrintRange.Select Then
                Dim x = localdoc.PrintManager.ViewSheetSetting.InSession
                Return localdoc.PrintManager.ViewSheetSetting.InSession
            End If
            Return Nothing
        End If
        For Each vs As ViewSheetSet In New FilteredElementCollector(localdoc).OfClass(GetType(ViewSheetSet)) _
            .WhereElementIsNotElementType().ToElements()
            If vs.Name.ToLower = myViewset.ToLower Then Return vs
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' For "&lt;In-Session&gt;", the print range is switched to Select so that the in-session set's
    ''' views can be read. This changes the document's print settings.
    ''' </summary>
    Public Shared Function getViewsOfSheetSet(ByVal myViewset As String, Optional ByVal localdoc As Document = Nothing) As ViewSet
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        If myViewset.Equals("<In-Session>") Then
            Dim pm As PrintManager = localdoc.PrintManager
            Dim tr As New Transaction(localdoc, "SelectMod")
            ' A transaction is opened only when the document is not already modifiable, which
            ' means no outer transaction is running. It is committed only if it was started here,
            ' so calls made inside a caller's transaction reuse that transaction.
            If Not localdoc.IsModifiable Then
                tr.Start()
            End If
            pm.PrintRange = PrintRange.Select
            If tr.HasStarted Then
                tr.Commit()
            End If
            Dim vss As ViewSheetSetting = pm.ViewSheetSetting
            Return pm.ViewSheetSetting.InSession.Views
        End If
        For Each vs As ViewSheetSet In New FilteredElementCollector(localdoc).OfClass(GetType(ViewSheetSet)) _
            .WhereElementIsNotElementType().ToElements()
            If vs.Name.ToLower = myViewset.ToLower Then
                ' The views of the saved set are copied into a new ViewSet, and that copy is
                ' returned.
                Dim vsOut As New ViewSet
                For Each v As View In vs.Views
                    vsOut.Insert(v)
                Next
                Return vsOut
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Turns the placed view ids of a sheet into View objects through myGetElement. By default
    ''' legend and schedule views are dropped, and ids that do not resolve to a View are skipped.
    ''' </summary>
    Public Shared Function getViewsonSheets(ByVal vs As ViewSheet, Optional ignoreLegendsAndSchedules As Boolean = True) As List(Of View)
        Dim phvs = vs.GetAllPlacedViews()
        ' Without filtering, every id is added, with no check on its type or on Nothing.
        If Not ignoreLegendsAndSchedules Then
            Dim viewsOfsheet As New List(Of View)
            For Each vid As ElementId In phvs
                viewsOfsheet.Add(vid.myGetElement)
            Next
            Return viewsOfsheet
        End If

        Dim viewsOfsheet2 As New List(Of View)
        For Each vid As ElementId In phvs
            Dim v As View = TryCast(vid.myGetElement, View)
            If v IsNot Nothing Then
                If v.ViewType <> ViewType.Legend AndAlso v.ViewType <> ViewType.Schedule Then
                    viewsOfsheet2.Add(vid.myGetElement)
                End If
            End If
        Next
        Return viewsOfsheet2

    End Function

End Class
