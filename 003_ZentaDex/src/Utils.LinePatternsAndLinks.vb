Imports System.Runtime.InteropServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports Autodesk.Revit.UI.Selection
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports ZentaDex.Utils
Imports System.ComponentModel
Imports FMOD
Imports ZentaDex.DirectShapeHelper
Partial Public Class Utils


    ''' <summary>
    ''' Get the levels in a project. Building storey levels are included/excluded
    ''' </summary>
    ''' <param name="name">Level name 0r nothing returns all</param>
    ''' <param name="buildingStoreyOnly">Only include building storey levels</param>
    ''' <param name="projectElevations">Sort by ProjectElevation rather than Elevation</param>
    ''' <returns>SortedList of levels documentation elevation</returns>
    Public Shared Function getLevels(Optional name As String = Nothing, Optional doc As Document = Nothing, Optional wild As Boolean = False, Optional buildingStoreyOnly As Boolean = False,
                                   Optional projectElevations As Boolean = False) As SortedList(Of Double, Level)
        If doc Is Nothing Then doc = MYactiveDoc.doc
        ' The name is lowered before myCompare, while level.Name is passed as it stands.
        If name IsNot Nothing Then name = name.ToLower

        Dim collector As New FilteredElementCollector(doc)
        Dim elements = collector.OfClass(GetType(Level)).ToElements()

        Dim level As Level
        Dim levels As New SortedList(Of Double, Level)
        For Each element In elements
            level = TryCast(element, Level)

            ' When buildingStoreyOnly is False, every level passes whatever its parameter value.
            If Not buildingStoreyOnly OrElse level.Parameter(BuiltInParameter.LEVEL_IS_BUILDING_STORY).AsInteger <> 0 Then ' 1 or 2 are the normal for true
                If myCompare(level.Name, name, wild) Then
                    If Not projectElevations Then
                        ' The SortedList allows one level per key. The first level found at an
                        ' elevation is kept, and any later one is reported and left out. Keys come
                        ' back in ascending order.
                        If Not levels.ContainsKey(level.Elevation) Then
                            levels.Add(level.Elevation, TryCast(element, Level))
                        Else
                            MsgBox("You have multiple definitions for the Elevation of " & level.Elevation & myRepeat(vbCrLf, 2) &
                                   "Name: " & levels(level.Elevation).Name & vbNewLine &
                                   "Name: " & level.Name & myRepeat(vbCrLf, 2) &
                                   "This may cause incorrect processing. Consider using LEVEL DELETE in ZentaDex.")
                        End If
                    Else
                        If Not levels.ContainsKey(level.ProjectElevation) Then
                            levels.Add(level.ProjectElevation, TryCast(element, Level))
                        Else
                            MsgBox("You have multiple definitions for the Project Elevation of " & level.ProjectElevation & myRepeat(vbCrLf, 2) &
                                   "Name: " & levels(level.ProjectElevation).Name & vbNewLine &
                                   "Name: " & level.Name & myRepeat(vbCrLf, 2) &
                                   "This may cause incorrect processing. Consider using LEVEL DELETE in ZentaDex.")
                        End If
                    End If
                End If
            End If
        Next


        Return levels
    End Function

    Public Shared Function getLevelByProjectRL(rl As Double, Optional doc As Document = Nothing, Optional ByRef nearMatch As Boolean = False) As Level
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim collector As New FilteredElementCollector(doc)
        Dim elements = collector.OfClass(GetType(Level)).ToElements()
        Dim returnLevel As Level
        returnLevel = Nothing
        Dim smallestDiff As Double = Double.MaxValue
        For Each element In elements
            Dim level = TryCast(element, Level)
            Dim lvlRL As Double = level.ProjectElevation
            ' A strict less-than keeps the first level collected when two are equally close. rl
            ' must be in the same internal units as ProjectElevation.
            If Math.Abs(lvlRL - rl) < smallestDiff Then
                smallestDiff = Math.Abs(lvlRL - rl)
                returnLevel = level
            End If
        Next

        ' nearMatch is only ever set to True, never reset, so the caller must start it at False.
        ' With no levels, smallestDiff stays at Double.MaxValue, so nearMatch is set and Nothing
        ' is returned.
        If Not nearlyequals(smallestDiff, 0, 1E-08) Then
            nearMatch = True
        End If
        Return returnLevel
    End Function


    ''' <summary>
    ''' Returns the library paths.
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function getLibPaths() As String()
        ' The array is sized from the same GetLibraryPaths count that the loop below walks.
        Dim AnsLib(MYactiveApp.app.GetLibraryPaths.Count - 1) As String
        Dim i As Integer = 0
        For Each v In MYactiveApp.app.GetLibraryPaths.Values
            ' Trailing backslashes are removed. For example, "Lib\Doors\" becomes "Lib\Doors".
            AnsLib(i) = v.trimEnd("\")
            i += 1
        Next
        Return AnsLib
    End Function

    Public Shared Function getLinePatternElementByExactName(ByVal vName As String, ByVal doc As Document, Optional ByRef SolidID As ElementId = Nothing) As LinePatternElement
        ' SolidID is set for "solid" whatever the search below returns.
        If vName.ToLower.Equals("solid") Then
            SolidID = New ElementId(-3000010)
        End If
        Dim lpeFilter = New ElementClassFilter(GetType(LinePatternElement))
        Dim lpeCollector = New FilteredElementCollector(doc)
        lpeCollector.WherePasses(lpeFilter)
        Dim LinePatternList As ICollection(Of Element) = lpeCollector.ToElements()
        Dim lpe As LinePatternElement
        ' A name with leading or trailing whitespace is rejected with a message before any search.
        ' The match below is exact and case-sensitive.
        If vName <> vName.Trim() Then
            MsgBox(wrap(vName, False, False, ",") & "has whitespace at its start or end. You will need to correct his manually.")
            getLinePatternElementByExactName = Nothing
            Exit Function
        End If
        For Each lpe In LinePatternList
            ' Every pattern name scanned is written to the log, up to the one that matches.
            writelog(wrap(lpe.Name, False, False, ","), "", False, False, False, False, False, False)
            If lpe.Name.Equals(vName) Then
                getLinePatternElementByExactName = lpe
                Exit Function
            End If
        Next
        getLinePatternElementByExactName = Nothing
        Exit Function
    End Function
    Public Shared Function getLinePatternElementByID(ByVal lpID As ElementId, ByVal doc As Document) As LinePatternElement
        Dim lpeFilter = New ElementClassFilter(GetType(LinePatternElement))
        Dim lpeCollector = New FilteredElementCollector(doc)
        lpeCollector.WherePasses(lpeFilter)
        Dim LinePatternList As ICollection(Of Element) = lpeCollector.ToElements()
        Dim lpe As LinePatternElement
        For Each lpe In LinePatternList
            ' Ids are compared by IntegerValue, so an Id from another ElementId instance still
            ' matches.
            If lpe.Id.IntegerValue = lpID.IntegerValue Then
                getLinePatternElementByID = lpe
                Exit Function
            End If
        Next
        getLinePatternElementByID = Nothing
        Exit Function
    End Function

    Public Shared Function getLinePatternElementByName(ByVal vName As String, ByVal doc As Document, Optional ByRef SolidID As ElementId = Nothing, Optional create As Boolean = False) As LinePatternElement
        ' A blank name or any casing of "solid" is searched as "Solid", and SolidID is set either
        ' way.
        If String.IsNullOrWhiteSpace(vName) OrElse vName.ToLower.Equals("solid") Then
            vName = "Solid"
            SolidID = New ElementId(-3000010)
        End If
        Dim lpeFilter = New ElementClassFilter(GetType(LinePatternElement))
        Dim lpeCollector = New FilteredElementCollector(doc)
        lpeCollector.WherePasses(lpeFilter)
        Dim LinePatternList As ICollection(Of Element) = lpeCollector.ToElements()
        Dim lpe As LinePatternElement
        Dim l As LinePattern = Nothing
        For Each lpe In LinePatternList
            If l Is Nothing Then
                l = lpe.GetLinePattern
            End If
            ' Matching ignores case, and the first match in collector order is returned.
            If lpe.Name.ToLower.Equals(vName.ToLower) Then
                getLinePatternElementByName = lpe
                Exit Function
            End If
        Next
        ' Blank names were turned into "Solid" above, so only a real, non-solid name can create a
        ' pattern.
        If create AndAlso Not vName.ToLower.Equals("solid") AndAlso Not String.IsNullOrWhiteSpace(vName) Then
            Dim solidLpe As ElementId = LinePatternElement.GetSolidPatternId
            Dim lp = LinePatternElement.GetLinePattern(doc, solidLpe)
            ' A SubTransaction can only start inside an open Transaction on doc, so the caller
            ' must already have one running.
            Dim st As New SubTransaction(doc)
            st.Start()
            Dim nlp = New LinePattern(vName)
            ' Lengths are in Revit internal feet, so each dash and gap is 0.01 ft, about 3 mm. One
            ' dash-plus-gap repeat is 0.02 ft.
            Dim seg1 = New LinePatternSegment(LinePatternSegmentType.Dash, 0.01)
            Dim seg2 = New LinePatternSegment(LinePatternSegmentType.Space, 0.01)
            Dim segs = New List(Of LinePatternSegment)
            segs.Add(seg1)
            segs.Add(seg2)
            nlp.SetSegments(segs)
            Dim lpenew = LinePatternElement.Create(doc, nlp)
            lpenew.Name = vName
            st.Commit()
            Return lpenew
        End If
        getLinePatternElementByName = Nothing
    End Function

    Public Shared Function getLinePatternElements(ByVal doc As Document) As List(Of LinePatternElement)
        Dim lpeFilter = New ElementClassFilter(GetType(LinePatternElement))
        Dim lpeCollector = New FilteredElementCollector(doc)
        lpeCollector.WherePasses(lpeFilter)
        Dim LinePatternList As ICollection(Of Element) = lpeCollector.ToElements()
        Dim lpe As LinePatternElement
        Dim ans As New List(Of LinePatternElement)
        For Each lpe In LinePatternList
            ans.Add(lpe)
        Next
        getLinePatternElements = ans
        Exit Function
    End Function


    ''' <summary>
    ''' Get the line style from the name.
    ''' </summary>
    ''' <param name="lsName">Name of the line style or one of the following:
    ''' <HideCrop>: returns Nothing and sets noCrop to true.
    ''' </param>
    ''' <param name="doc">If not specified then the active document is used.</param>
    ''' <param name="noCrop">Pass through variable so callling code can manipulate <HideCrop>.</param>
    ''' <returns>Returns the line style element.</returns>
    Public Shared Function getLineStyle(lsName As String, Optional doc As Document = Nothing, Optional ByRef noCrop As Boolean = False) As GraphicsStyle
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim lsFilter = New ElementClassFilter(GetType(GraphicsStyle))
        Dim lsCollector = New FilteredElementCollector(doc) 'could add "hosted"
        ' Matching is exact and case-sensitive. If several styles share the name, the first one
        ' collected is returned.
        Dim col = lsCollector.WherePasses(lsFilter).Where(Function(element) element.Name.Equals(lsName))
        If col.Count > 0 Then
            Return TryCast(col.First, GraphicsStyle)
        Else
            ' "<HideCrop>" is only checked when no style has that exact name, so a real style with
            ' that name wins. noCrop is never set back to False.
            If lsName = "<HideCrop>" Then
                noCrop = True
            End If
            Return Nothing

        End If
    End Function

    ''' <summary>
    ''' Get the line styles in a project.
    ''' </summary>
    ''' <param name="lsName">line style name 0r nothing returns all</param>
    ''' <param name="localDoc">Document to search in, if Nothing then use active doc.</param>
    ''' <param name="categoryType">Category type for accepting the line style.</param>
    ''' <param name="wild">Use wild card matching.</param>
    ''' <param name="allStyles">Return all the line styles, regardless of lsName.</param>
    ''' <returns>List of line styles</returns>
    Public Shared Function getLineStyles(lsName As String, Optional localDoc As Document = Nothing, Optional wild As Boolean = False, Optional allStyles As Boolean = False, Optional categoryType As CategoryType = CategoryType.AnalyticalModel) As List(Of GraphicsStyle)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Dim lsFilter = New ElementClassFilter(GetType(GraphicsStyle))
        Dim lsCollector = New FilteredElementCollector(localDoc) 'could add "hosted"
        Dim ls As IList(Of Element) = lsCollector.WherePasses(lsFilter).
                                                   ToElements()
        Dim lineStyleList As New List(Of GraphicsStyle)
        If allStyles Then
            For i = 0 To ls.Count - 1
                Dim lst As GraphicsStyle = CType(ls(i), GraphicsStyle)
                ' CategoryType.Invalid accepts every style. Any other type drops styles with no
                ' GraphicsStyleCategory.
                If categoryType = CategoryType.Invalid OrElse
                    lst.GraphicsStyleCategory IsNot Nothing AndAlso lst.GraphicsStyleCategory.CategoryType = categoryType Then
                    lineStyleList.Add(lst)
                End If
            Next
        Else
            ' categoryType applies only when allStyles is True. Name matching here ignores it.
            For i = 0 To ls.Count - 1
                Dim lst As GraphicsStyle = CType(ls(i), GraphicsStyle)
                If Not wild Then
                    If lst.Name = lsName Then
                        lineStyleList.Add(lst)
                    End If
                Else
                    ' Wild matching is a case-insensitive substring test. For example, "dash"
                    ' matches "Hidden Dashed".
                    If lst.Name.ToLower.Contains(lsName.ToLower) Then
                        lineStyleList.Add(lst)
                    End If
                End If
            Next
        End If

        Return lineStyleList
    End Function


    ''' <summary>
    ''' Returns the linked instances in the <paramref name="_document"/> parameter from the docName project.
    ''' </summary>
    ''' <param name="_document">The project to search in.</param>
    ''' <param name="docName">The file path for the project to find.</param>
    ''' <returns>Returns the instances from the _document parameter for the docName project.</returns>
    Public Shared Function GetLinkedDocuments(_document As Document, Optional docName As String = "") As IEnumerable(Of Document)
        Dim revitlinks As List(Of RevitLinkType)

        Dim A360active As Boolean = False
        Dim linkfiles = GetLinkedFileReferences(_document, revitlinks, A360active)

        Dim docsKeys = MYactiveApp.app.Documents
        ' revitlinks was filled by the call above, counting only .rvt link types. If there are at
        ' least as many of those as open documents other than the host, every linked document open
        ' in the application is used. Otherwise the paths come from the file references below.
        If revitlinks.Count >= docsKeys.Size - 1 Then
            Dim result As New List(Of Document)
            For Each arev As Document In docsKeys
                If Not String.IsNullOrWhiteSpace(docName) Then
                    ' In this branch docName must equal the full path exactly. In the path branch
                    ' below, a substring of the path is enough.
                    If arev.IsLinked AndAlso arev.PathName.Equals(docName) Then
                        result.Add(arev)
                    End If
                Else
                    If arev.IsLinked Then result.Add(arev)
                End If
            Next

            Return result.AsEnumerable
        ElseIf A360active Then
            MsgBox("When using A360 projects you must not have any other projects or families open.")
            Return New List(Of Document)
        End If
        '256 throws an exception so we cannot get the file name/path to reload..
        'so we file all file references and extract the paths
        Dim path As String
        Dim mypaths As New List(Of String)
        ' A reference whose path cannot be converted is logged and skipped, so the rest can still
        ' be matched.
        For Each link In linkfiles
            Try
                path = ModelPathUtils.ConvertModelPathToUserVisiblePath(link.GetAbsolutePath)
                If String.IsNullOrWhiteSpace(docName) Then
                    mypaths.Add(path)
                ElseIf path.Contains(docName) Then
                    mypaths.Add(path)
                End If
            Catch ex As Exception
                writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, True, False)
            End Try
        Next

        Dim result2 As New List(Of Document)
        ' Only documents already open in the application can be returned. Their PathName must
        ' equal a collected path exactly.
        For Each d As Document In _document.Application.Documents
            If mypaths.Contains(d.PathName) Then
                result2.Add(d)
            End If
        Next
        Return result2.AsEnumerable()
    End Function

    ''' <summary>
    ''' Returns the linked file reference in the <paramref name="_document"/> parameter.
    ''' </summary>
    ''' <param name="_document">The project to search for external documents.</param>
    ''' <param name="revitlinks">List to put the external documents into.</param>
    ''' <param name="A360active">True if a A360 project is detected.</param>
    ''' <returns>Returns the linked file reference in the  _document parameter.</returns>
    Public Shared Function GetLinkedFileReferences(_document As Document, Optional ByRef revitlinks As List(Of RevitLinkType) = Nothing,
                                                   Optional ByRef A360active As Boolean = False) As IEnumerable(Of ExternalFileReference)
        Dim allRevitlinks = New FilteredElementCollector(_document)
        Dim classfilter As New ElementClassFilter(GetType(RevitLinkInstance))
        Dim thisRevitlinks = allRevitlinks.WherePasses(classfilter).ToElementIds
        revitlinks = New List(Of RevitLinkType)
        Dim result As New List(Of ExternalFileReference)
        Try
            Dim elemrevitlinks = New FilteredElementCollector(_document).OfClass(GetType(RevitLinkInstance)).ToElements
            For Each revitlink As RevitLinkInstance In elemrevitlinks
                Dim linkelem = TryCast(revitlink, RevitLinkInstance)
                If linkelem IsNot Nothing Then
                    Dim rl As RevitLinkType = CType(_document.GetElement(linkelem.GetTypeId), RevitLinkType)
                    ' Only link types whose browser text contains ".rvt" are added to revitlinks,
                    ' once per type Id.
                    If rl.Parameter(BuiltInParameter.LINK_TEXT_IN_PROJECT_BROWSER).AsString.ToLower.Contains(".rvt") Then
                        For Each addedlink In revitlinks
                            If addedlink.Id.IntegerValue = rl.Id.IntegerValue Then GoTo skip
                        Next
                        revitlinks.Add(rl)
                    End If
skip:
                    ' This runs for every instance, duplicates included. A type placed twice adds
                    ' its file reference twice.
                    Dim fileRef As ExternalFileReference = Nothing
                    Try
                        fileRef = rl.GetExternalFileReference
                        If fileRef IsNot Nothing AndAlso fileRef.ExternalFileReferenceType = ExternalFileReferenceType.RevitLink Then result.Add(fileRef)
                    Catch ex As Exception 'the getexternalfileref throws an exception for A360 otherwise dont understand why?
                        A360active = True
                    End Try
                End If
            Next
            Return result
        Catch ex As Exception
            ' After an error the message is shown and the references gathered so far are
            ' returned.
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return result
        End Try

    End Function

    ''' <summary>
    ''' Returns the list of linked instances.
    ''' </summary>
    ''' <param name="_document">The project we are reviewing.</param>
    ''' <param name="v">The view we wish to look for instances. If Nothing then the whole project.</param>
    ''' <param name="matchLink">The project we are interested in (so all other instances are removed. If Nothing then all instances are returned.</param>
    ''' <param name="ignoreMultipleInstances">If True then ignore any instances in the project more than once (and the order of instances in the view is random). If False then return an instance even is another instance is before it.</param>
    ''' <returns>The list of linked instances.</returns>
    Public Shared Function GetLinkedInstances(_document As Document, Optional v As Autodesk.Revit.DB.View = Nothing, Optional matchLink As RevitLinkInstance = Nothing,
                                              Optional ignoreMultipleInstances As Boolean = False) As List(Of RevitLinkInstance)
        Dim allRevitlinks = New FilteredElementCollector(_document)
        If v IsNot Nothing Then
            ' Given a view, only link instances collected for that view are considered.
            allRevitlinks = New FilteredElementCollector(_document, v.Id)
        End If
        Dim classfilter As New ElementClassFilter(GetType(RevitLinkInstance))
        Dim elems As List(Of Element) = allRevitlinks.WherePasses(classfilter).WhereElementIsNotElementType.ToElements
        Try
            Dim thisRevitlinks As New List(Of RevitLinkInstance)
            For Each elem In elems
                Dim link = CType(elem, RevitLinkInstance)
                If matchLink Is Nothing OrElse matchLink.GetTypeId.IntegerValue = link.GetTypeId.IntegerValue Then
                    ' With ignoreMultipleInstances set, an instance is added only when myContains
                    ' does not report it, so the earlier one collected is kept.
                    If Not ignoreMultipleInstances Then
                        thisRevitlinks.Add(link)
                    ElseIf Not myContains(thisRevitlinks, link) Then
                        thisRevitlinks.Add(link)
                    End If
                End If
            Next
            Return thisRevitlinks
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' Returns the list of linked instances.
    ''' </summary>
    ''' <param name="_document">The document to search in.</param>
    ''' <param name="v">The view to search in.</param>
    ''' <param name="linkDoc">The linked document whose instances are returned.</param>
    ''' <returns>Returns the list of linked instances in the document based on the view sent.</returns>
    Public Shared Function GetLinkedInstances(_document As Document, v As Autodesk.Revit.DB.View, linkDoc As Document) As List(Of RevitLinkInstance)
        ' v is required here. Passing Nothing fails before the Try.
        Dim allRevitlinks = New FilteredElementCollector(_document, v.Id)
        Dim classfilter As New ElementClassFilter(GetType(RevitLinkInstance))
        Dim elems As List(Of Element) = allRevitlinks.WherePasses(classfilter).WhereElementIsNotElementType.ToElements
        Try

            Dim thisRevitlinks As New List(Of RevitLinkInstance)
            For Each elem In elems
                Dim link = CType(elem, RevitLinkInstance)
                ' GetLinkDocument has no document for an unloaded link, which is skipped.
                If link.GetLinkDocument IsNot Nothing AndAlso linkDoc.PathName = link.GetLinkDocument.PathName Then
                    thisRevitlinks.Add(link)
                End If
            Next
            Return thisRevitlinks
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        End Try
        Return Nothing
    End Function

End Class
