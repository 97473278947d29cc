' Deletes categories, parameter bindings and unused elevation markers from a Revit document,
' removes matching entries between WinForms list controls, and copies views with their display
' settings, either within one document or into another. The parameter routines work on
' MYactiveDoc.doc, and deleteUnusedElevationMarkers falls back to it when no document is passed.
' deleteCategory and deleteUnusedElevationMarkers start their own Transaction only when the
' document is not already modifiable, so they can also run inside a caller's transaction.
' duplicateFamilyViews chooses how to create the copy from the view type, then passes source and
' copy to duplicateViewDisplayModel and duplicateCatVis to carry the display model and category
' visibility across.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.Attributes
Imports ZentaDex.ExtensionsModule
Imports Autodesk.Revit.UI.Events


Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Reflection




Partial Public Class Utils

    ''' <summary>
    ''' Maps a short program key to an executable path or command. Only "excel" and "acad" give a
    ''' value; "word" and any other key return Nothing.
    ''' </summary>
    Shared Function defProgPath(ByVal Program As String) As String
        If Program = "excel" Then
            ' Reads the default value of the Excel .xlsx open-command key. Registry.GetValue
            ' returns "Not Here" when the key exists but has no such value, and Nothing when the
            ' key itself is missing. The result is the full command string, which can include
            ' arguments, rather than a bare path.
            Return CStr(Registry.GetValue("HKEY_CLASSES_ROOT\Excel.xlsx\shell\Open\command", "",
                "Not Here"))
        ElseIf Program = "word" Then
            Return Nothing
        ElseIf Program = "acad" Then
            Return "C:\Program Files\Common Files\Autodesk Shared\AcShellEx\AcLauncher.exe"
        Else
            Return Nothing
        End If
    End Function
    Shared Function deg2rad(ByVal Value As Double) As Double
        ' Degrees to radians, for example 180 gives π and 90 gives about 1.5708.
        deg2rad = Value * Math.PI / 180
    End Function
    ''' <summary>
    ''' Looks up a category (or a subcategory when subCat is given) by name and deletes it, showing
    ''' a message box with the outcome. Returns True only when Delete did not throw. A failed lookup
    ''' or a failed delete leaves the function's default value, False.
    ''' </summary>
    Shared Function deleteCategory(ByVal catName As String, ByVal subCat As String, ByVal localDoc As Autodesk.Revit.DB.Document) As Boolean

        Dim settings As Autodesk.Revit.DB.Settings = localDoc.Settings
        Dim oCat As Autodesk.Revit.DB.Category

        Try
            ' An empty subCat selects the top-level category; otherwise the subcategory is looked
            ' up under catName, so both names must exist.
            If subCat = "" Then
                oCat = settings.Categories.Item(catName)
            Else
                oCat = settings.Categories.Item(catName).SubCategories.Item(subCat)
            End If
        Catch ex As Exception
            deleteCategory = False
            Exit Function
        End Try

        Dim tr As New Autodesk.Revit.DB.Transaction(localDoc, "Delete Cat")
        ' A transaction is started only when the document is not already inside one. The
        ' HasStarted check further down then commits only what this method opened.
        If localDoc.IsModifiable = False Then tr.Start()

        Try
            Dim deleteCatList As New List(Of Autodesk.Revit.DB.ElementId)
            ' Document.Delete takes a collection of ids, so the single category id is wrapped in a
            ' list.
            deleteCatList.Add(oCat.Id)

            localDoc.Delete(deleteCatList)
            deleteCategory = True
            MsgBox("Delete successful")

        Catch ex As Exception
            MsgBox("Delete FAILED" & vbCrLf & ex.Message)
        End Try

        ' Commits even when the delete threw, because the exception was already caught and
        ' reported above.
        If tr.HasStarted Then tr.Commit()
    End Function
    ''' <summary>
    ''' Removes the definition's binding from the active document and, for an InternalDefinition,
    ''' also deletes the parameter element itself. The return value is the result of the binding
    ''' removal, or False for a null definition.
    ''' </summary>
    Shared Function deleteParameterV1(ByVal def As Definition) As Boolean
        Dim bindingmap As BindingMap = MYactiveDoc.doc.ParameterBindings
        If Not def Is Nothing Then
            deleteParameterV1 = MYactiveDoc.doc.ParameterBindings.Remove(def)

            Dim binternal As InternalDefinition = TryCast(def, InternalDefinition)
            If binternal IsNot Nothing Then
                Dim delList As List(Of ElementId) = MYactiveDoc.doc.Delete(binternal.Id)
                ' The debug message appears only when Command.debugAr is set and Delete reported
                ' no deleted elements.
                If Command.debugAr = True Then
                    If delList.Count < 1 Then
                        MsgBox("Deletion of parameter failed")
                    End If
                End If
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Removes a parameter in one of two modes. With fullDelete, the binding is removed and the
    ''' parameter element is deleted. Without it, the parameter element is kept and only the
    ''' dependent elements that a full delete would remove are deleted. Returns False for a null or
    ''' non-internal definition.
    ''' </summary>
    Shared Function deleteParameter(ByVal def As Definition, Optional ByVal fullDelete As Boolean = False) As Boolean
        Dim bindingmap As BindingMap = MYactiveDoc.doc.ParameterBindings
        If Not def Is Nothing Then
            Dim binternal As InternalDefinition = TryCast(def, InternalDefinition)
            Dim retval As Boolean = False
            If binternal IsNot Nothing Then
                If Not fullDelete Then  'Do not full delete, but remove all instances of the parameter from the model
                    Dim stx As SubTransaction
                    ' The sub-transaction serves as a trial run. Deleting the parameter inside it
                    ' reports every element that a full delete would take, and rolling it back
                    ' restores them all.
                    stx = New SubTransaction(MYactiveDoc.doc)
                    stx.Start()
                    Dim delList As List(Of ElementId) = MYactiveDoc.doc.Delete(binternal.Id)  '' <- this is a a fuil deletion. Parameter will be completely removed
                    stx.RollBack()
                    Dim shrdList As List(Of ElementId)
                    ' The loop starts at index 1, so the first id in the reported list is not
                    ' deleted. retval turns True as soon as any of the remaining deletes removes
                    ' at least one element.
                    For ii As Integer = 1 To delList.Count - 1
                        shrdList = MYactiveDoc.doc.Delete(delList(ii))
                        If shrdList.Count >= 1 Then retval = True
                    Next
                Else                    'fulldelete = True; Delete the parameter from all instances, AND from the definitions

                    ' In full-delete mode, retval reflects only whether the binding was removed,
                    ' not whether the element delete succeeded.
                    retval = MYactiveDoc.doc.ParameterBindings.Remove(def)
                    Dim delList As List(Of ElementId) = MYactiveDoc.doc.Delete(binternal.Id)
                    If Command.debugAr = True Then
                        ' In debug mode, two or more deleted ids means the delete removed more
                        ' than the parameter element alone.
                        If delList.Count >= 2 Then MsgBox("DEBUG MESSAGE: A parameter delete may caused an issue. Perhaps it is shared.")
                    End If
                End If
            End If
            Return retval

        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Finds the first bound definition whose name matches parname exactly (case-sensitive) and
    ''' removes its binding. The parameter element itself is not deleted. Returns True once a match
    ''' is found, False when no binding has that name.
    ''' </summary>
    Shared Function deleteParameter(ByVal parname As String) As Boolean
        Dim bindingmap As BindingMap = MYactiveDoc.doc.ParameterBindings
        Dim iter As DefinitionBindingMapIterator = bindingmap.ForwardIterator
        Dim currdefinitionBinding As DefinitionBinding
        iter.Reset()
        Dim defToRemove As Definition = Nothing
        While iter.MoveNext
            ' Keys are checked for Nothing before their Name is read, so such entries in the map
            ' are skipped.
            If Not iter.Key Is Nothing Then
                If iter.Key.Name = parname Then
                    defToRemove = iter.Key
                    Exit While
                End If
            End If
        End While
        If Not defToRemove Is Nothing Then
            Dim bRemoveSuccess As Boolean = bindingmap.Remove(defToRemove)
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Searches every ElevationMarker in the view's document for the one hosting view v. It returns
    ''' that marker and writes the slot index (0 to 3) to retIdx. retViewCnt is overwritten for
    ''' every marker visited, so when Nothing is returned it holds the last marker's view count and
    ''' retIdx is left unchanged.
    ''' </summary>
    Shared Function getElevationMarker(v As Autodesk.Revit.DB.View, ByRef retIdx As Integer, ByRef retViewCnt As Integer) As ElevationMarker
        Dim doc As Document = v.Document
        Dim elemIterator As FilteredElementIterator
        Dim elemFilter As ElementFilter = New ElementClassFilter(GetType(ElevationMarker))


        elemIterator = (New FilteredElementCollector(doc)).WherePasses(elemFilter).GetElementIterator
        elemIterator.Reset()
        elemIterator.Reset()
        Dim thisElev As ElevationMarker = Nothing
        Dim currentElemID As ElementId
        Dim ElemIDs As New List(Of ElementId)
        Dim bHasParams As Boolean
        Do While elemIterator.MoveNext
            thisElev = TryCast(elemIterator.Current, ElevationMarker)
            If thisElev IsNot Nothing Then
                retViewCnt = thisElev.CurrentViewCount
                For ii = 0 To 3
                    ' Ids are compared by IntegerValue, so the match is by element number, not by
                    ' object reference.
                    If thisElev.GetViewId(ii).IntegerValue = v.Id.IntegerValue Then
                        retIdx = ii
                        Return thisElev
                    End If
                Next
            End If
        Loop
        Return Nothing
    End Function

    ''' <summary>
    ''' Collects markers without elevations first and deletes them afterward in one Delete call, so
    ''' the collector is never iterated while the model changes.
    ''' </summary>
    Shared Function deleteUnusedElevationMarkers(Optional ByVal doc As Document = Nothing, Optional ByVal silent As Boolean = False) As Integer
        ''Name: deleteUnusedElevationMarkers
        ''Purpose: Iterates through the document and deletes any elevation marker document element that is unnused by a view.
        ''Inputs: doc--The document to iterate. If null or empty uses current
        ''        silent--does not put up prompts to the user, just deletes it
        ''Return value: number of deleted elevation markers

        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim elemFilter As ElementFilter = New ElementClassFilter(GetType(ElevationMarker))
        Dim elemIterator As FilteredElementIterator = (New FilteredElementCollector(doc)).WherePasses(elemFilter).GetElementIterator
        elemIterator.Reset()
        elemIterator.Reset()
        Dim thisElev As ElevationMarker
        Dim ElemIDs As New List(Of ElementId)
        Do While elemIterator.MoveNext
            thisElev = TryCast(elemIterator.Current, ElevationMarker)
            If thisElev IsNot Nothing Then
                If Not thisElev.HasElevations Then
                    ElemIDs.Add(thisElev.Id)
                End If
            End If
        Loop


        If ElemIDs.Count > 0 Then
            ' The value 6 is MsgBoxResult.Yes, so silent mode behaves as if the user had answered
            ' Yes.
            Dim markerDelete As Integer = 6
            If Not silent Then
                markerDelete = VB.MsgBox("There are elevation markers with no assigned views. Delete these?", MsgBoxStyle.YesNo)
            End If

            If markerDelete = 6 Then
                ' The transaction-needed flag is captured once, so the Start and Commit calls stay
                ' paired even if IsModifiable changes between them.
                Dim transactionNeeded As Boolean = Not doc.IsModifiable
                Dim tr As Transaction = New Transaction(doc, "Delete Unused Elevation Markers")
                If transactionNeeded Then tr.Start()
                Dim delList As ICollection(Of ElementId) = doc.Delete(ElemIDs)
                If transactionNeeded Then tr.Commit()

                If delList.Count > 0 And Not silent Then
                    MsgBox("Deleted " & delList.Count & " unused elevation markers")
                End If
                ' The count is what Delete reports, which can include dependent elements removed
                ' with the markers. It can therefore differ from the number of markers found.
                Return delList.Count
            End If
        End If
        Return 0
    End Function
    ''' <summary>
    ''' For each string in lv2, removes the first matching entry from lv1. Duplicates in lv1 lose
    ''' only one copy per occurrence in lv2. An item that is not a String would fail the For Each
    ''' conversion.
    ''' </summary>
    Shared Function delFromList(ByRef lv1 As ListBox, ByRef lv2 As ListBox)
        'Name: delFromList
        'Purpose: Inputs two listboxes and deletes items 1 listbox from the 2nd.
        'Inputs: lv1--listbox to delete from
        '        lv2--listbox whose items will be deleted from ls1
        'Return value: none

        For Each item As String In lv2.Items
            If lv1.Items.Contains(item) Then
                ' Contains checks the exact object, and FindStringExact then locates the index to
                ' remove.
                Dim idx As Integer = lv1.FindStringExact(item)
                lv1.Items.RemoveAt(idx)
            End If
        Next
    End Function


    ''' <summary>
    ''' Removes from lv1 every item whose Text equals the Text of any item in lv2, so duplicates in
    ''' lv1 are all removed. The comparison is ordinal and case-sensitive, through String equality.
    ''' </summary>
    Shared Function delFromList(ByRef lv1 As ListView, ByRef lv2 As ListView)
        'Name: delFromList
        'Purpose: Inputs two listviews of the detail) and deletes items 1 listview from the 2nd.
        'Inputs: lv1--listview to delete from
        '        lv2--listview whose items will be deleted from ls1
        'Return value: none

        For ii As Integer = 0 To lv2.Items.Count - 1
            For jj As Integer = lv1.Items.Count - 1 To 0 Step -1
                ' The scan runs from the end, so a removal never shifts an unchecked item. Failures
                ' from indexing are swallowed to keep the scan going.
                Try
                    If lv1.Items(jj).Text = lv2.Items(ii).Text Then
                        lv1.Items(jj).Remove()
                    End If
                Catch ex As Exception

                End Try
            Next
        Next
    End Function
    ''' <summary>
    ''' Copies visibility for every category returned by getAllBuiltinCats for v1's document. Each
    ''' category is looked up again by name (parent and subcategory names for subcategories) in both
    ''' views' documents, so categories are paired by name, not by id. Categories missing on either
    ''' side, or not controllable in that view, are skipped.
    ''' </summary>
    Shared Function duplicateCatVis(ByRef v1 As View, ByRef v2 As View)
        'Name: duplicateCatVis
        'Purpose: Duplicates the category visibility from one view/Doc to another. Strictly for viewports in the same document.
        '         for dynamoification, track back to the DuplicateCatVis method in Extras
        'Inputs: v1--view to source category visibility settings
        '        v2--view for which the visibilities will be changed
        'Return value: none

        Dim catlist As CategorySet = getAllBuiltinCats(True, v1.Document)
        For Each clist As Category In catlist
            Dim cat1 As Category
            If clist.Parent Is Nothing Then
                cat1 = getCat(clist.Name, "", v1.Document)
            Else
                cat1 = getCat(clist.Parent.Name, clist.Name, v1.Document)
            End If
            If Not cat1 Is Nothing Then
                If cat1.AllowsVisibilityControl(v1) Then
                    Dim vis1 As Boolean = cat1.Visible(v1)
                    ' The target category is resolved in v2's document, so this name lookup is
                    ' what allows copying between views in different documents.
                    Dim cat2 As Category = If(clist.Parent Is Nothing, getCat(clist.Name, "", v2.Document), getCat(clist.Parent.Name, clist.Name, v2.Document))
                    If cat2 IsNot Nothing Then
                        If cat2.AllowsVisibilityControl(v2) Then
                            cat2.Visible(v2) = vis1
                        End If
                    End If
                End If
            End If
        Next
    End Function

    Shared Function duplicateFamilyViews(ByVal frmView As View, Optional ByVal toDocument As Document = Nothing, Optional ByVal vdo As ViewDuplicateOption = ViewDuplicateOption.WithDetailing, Optional ByVal trimFromSourceViewName As String = Nothing) As View
        'Name: duplicateFamilyViews
        'Purpose: Duplicates a family view to a new document and sets it the detail level and display style
        'Inputs: frmView--view to duplicate (v1)
        '        doc--document to duplicate the view to. If not given assumed current document
        '        vdo--duplicate view option (withdetailing by default)
        '        trimFromSourceView
        'Return value: v2--pointer to the newly created vie----------------------------------------------------------

        Dim vName As String = (frmView.Name)

        If trimFromSourceViewName = Nothing OrElse Not frmView.Name.toLower.Contains(trimFromSourceViewName.ToLower) Then
            'Do nothing
        Else
            vName = myReplace(frmView.Name, trimFromSourceViewName, "", True)
        End If

        ' Views are treated as being in the same document when no target is given or the
        ' target is the source document. A plain Duplicate is then enough.
        If toDocument Is Nothing OrElse frmView.Document.Equals(toDocument) Then

            ' Duplicate with the chosen ViewDuplicateOption creates the copy directly in the
            ' source document. A failed rename, for example because the name is taken, is ignored
            ' and the copy keeps its default name.
            Dim newID As ElementId = frmView.Duplicate(vdo)

            Try
                myGetElement(newID).Name = vName
            Catch ex As Exception

            End Try

            Return myGetElement(newID, frmView.Document)

        Else
            Dim thisvType As Autodesk.Revit.DB.ViewType = frmView.ViewType
            Select Case thisvType
                Case Is = ViewType.Elevation
                    Dim fev_R2 As ViewSection = TryCast(frmView, ViewSection)
                    Dim v As View = getViewByName(vName, toDocument, ViewType.Elevation)
                    Dim viewDir As XYZ = frmView.ViewDirection
                    If Not v Is Nothing Then
                        Try
                            ' A delete failure is ignored here. The IsValidObject check below
                            ' tells whether the old view is gone or still present.
                            toDocument.Delete(v.Id)
                        Catch ex As Exception

                        End Try
                    End If

                    Dim fev_R2Copy As ViewSection
                    If toDocument.IsFamilyDocument Then
                        ' When there was no old view, or it was deleted, a family document cannot
                        ' create a section directly, so an existing elevation is cloned instead. A
                        ' surviving old view is reused as the target.
                        If v Is Nothing OrElse Not v.IsValidObject Then


                            Dim allViews As List(Of View) = getViewsByName("", toDocument, ViewType.Elevation, True)
                            Dim orientMatch As ViewSection = Nothing
                            If allViews.Count = 0 Then
                                MsgBox("Unable to find any elevation views in your family to use for cloning. Aborted")
                                Return Nothing
                            End If

                            'Find an existing view which has the same view dir as our most current one.
                            For Each vx As View In allViews

                                ' An elevation facing the same ViewDirection is preferred so the
                                ' clone looks the same way as the source. Otherwise the first
                                ' elevation is used.
                                If vx.ViewDirection.nearlyEquals(viewDir) Then
                                    orientMatch = vx
                                    Exit For
                                End If
                            Next

                            If orientMatch Is Nothing Then
                                orientMatch = TryCast(allViews.First, ViewSection)
                            End If

                            Try
                                fev_R2Copy = myGetElement(orientMatch.Duplicate(ViewDuplicateOption.WithDetailing), toDocument)
                                fev_R2Copy.Name = vName
                            Catch ex As Exception
                                ' A failure is passed on only when no copy exists. A rename
                                ' failure after a successful duplicate leaves the copy under its
                                ' default name.
                                If fev_R2Copy Is Nothing Then Throw
                            End Try
                        Else
                            fev_R2Copy = CType(v, ViewSection)
                        End If
                    Else
                        ' Project documents get a new section whose view family type shares the
                        ' source view type's name, placed with the source crop box.
                        Dim vft As List(Of ViewFamilyType) = getviewfamilytypes(ViewFamily.Section, toDocument, myGetElement(frmView.GetTypeId, frmView.Document).Name)
                        fev_R2Copy = Autodesk.Revit.DB.ViewSection.CreateSection(toDocument, vft.First().Id, frmView.CropBox)
                    End If

                    ' These settings are copied regardless of how the copy was obtained, including
                    ' a reused same-named view.
                    fev_R2Copy.DetailLevel = fev_R2.DetailLevel
                    fev_R2Copy.DisplayStyle = fev_R2.DisplayStyle
                    fev_R2Copy.SetSketchyLines(fev_R2.GetSketchyLines)
                    fev_R2Copy.Scale = fev_R2.Scale
                    duplicateViewDisplayModel(fev_R2, fev_R2Copy)
                    duplicateCatVis(fev_R2, fev_R2Copy)
                    Return fev_R2Copy


                Case Is = ViewType.FloorPlan
                    Dim fevplan As ViewPlan = TryCast(frmView, ViewPlan)
                    Dim v As View = getViewByName(vName, toDocument, ViewType.FloorPlan)
                    If Not v Is Nothing Then toDocument.Delete(v.Id)
                    ' Levels come back keyed by a Double in a SortedList, so Values.First is the
                    ' level with the smallest key. Project floor plans are created on that level.
                    Dim viewLevels As SortedList(Of Double, Level) = getLevels(Nothing, toDocument, False, False)
                    Dim fevplanCopy As ViewPlan
                    If toDocument.IsFamilyDocument Then
                        Dim allViews As List(Of View) = getViewsByName(Nothing, toDocument, ViewType.FloorPlan, True)
                        ' Family documents cannot create plans on a level this way, so the first
                        ' existing floor plan is duplicated with detailing and then renamed.
                        fevplanCopy = myGetElement(allViews.First.Duplicate(ViewDuplicateOption.WithDetailing))
                    Else
                        Dim vft As List(Of ViewFamilyType) = getviewfamilytypes(ViewFamily.FloorPlan, toDocument, myGetElement(frmView.GetTypeId, frmView.Document).Name)
                        fevplanCopy = ViewPlan.Create(toDocument, vft.First.Id, viewLevels.Values.First.Id)
                    End If
                    Try
                        fevplanCopy.Name = vName
                    Catch ex As Exception

                    End Try

                    fevplanCopy.DetailLevel = fevplan.DetailLevel
                    fevplanCopy.DisplayStyle = fevplan.DisplayStyle
                    fevplanCopy.SetSketchyLines(fevplan.GetSketchyLines)
                    fevplanCopy.Scale = fevplan.Scale
                    duplicateViewDisplayModel(fevplan, fevplanCopy)
                    duplicateCatVis(fevplan, fevplanCopy)

                    Return fevplanCopy
                Case Is = ViewType.ThreeD
                    Dim vft As List(Of ViewFamilyType) = getviewfamilytypes(ViewFamily.ThreeDimensional, toDocument, myGetElement(frmView.GetTypeId, frmView.Document).Name)
                    Dim fev3d As View3D = TryCast(frmView, View3D)
                    ' The name lookup uses ViewType.Undefined for 3D views, unlike the typed
                    ' lookups in the other cases.
                    Dim v As View = getViewByName(vName, toDocument, ViewType.Undefined)
                    Dim fev3dcopy As View3D
                    If Not v Is Nothing AndAlso v.IsValidObject Then
                        Try
                            toDocument.Delete(v.Id)
                            fev3dcopy = View3D.CreateIsometric(toDocument, vft.First.Id)
                            Try
                                fev3dcopy.Name = vName
                            Catch ex2 As Exception
                                'Do nothing
                            End Try
                        Catch ex As Exception
                            ' If deleting the old view fails, the existing same-named view is
                            ' returned instead. A creation failure after the delete is passed on.
                            If Not v.IsValidObject Then Throw
                            ' Falling back to the existing view keeps a usable result when the
                            ' delete fails. Settings are still copied onto it below.
                            fev3dcopy = v
                        End Try
                    Else
                        'Create the new view
                        fev3dcopy = View3D.CreateIsometric(toDocument, vft.First.Id)
                        Try
                            fev3dcopy.Name = vName
                        Catch ex2 As Exception
                            'Do nothing
                        End Try

                    End If
                    Try
                        ' The copy is created isometric, so it is switched only when the source is
                        ' perspective.
                        If fev3d.IsPerspective Then
                            fev3dcopy.ToggleToPerspective()
                        End If
                        fev3dcopy.SetSketchyLines(frmView.GetSketchyLines)
                        duplicateViewDisplayModel(fev3d, fev3dcopy)
                        fev3dcopy.SetRenderingSettings(fev3d.GetRenderingSettings)
                        fev3dcopy.SetOrientation(fev3d.GetOrientation)
                        fev3dcopy.DetailLevel = fev3d.DetailLevel
                        fev3dcopy.DisplayStyle = fev3d.DisplayStyle
                        duplicateCatVis(fev3d, fev3dcopy)
                        Return fev3dcopy
                    Catch ex As Exception
                        ' A failure while copying settings returns the partly configured copy
                        ' instead of throwing, so callers can get a view that differs from the
                        ' source.
                        Return fev3dcopy
                    End Try

                Case Else

                    Dim thisView As View = frmView

                    Dim fevCopy As View = getViewByName(vName, toDocument, thisView.ViewType)
                    If Not fevCopy Is Nothing Then toDocument.Delete(fevCopy.Id)

                    Dim fevNew As View
                    If toDocument.IsFamilyDocument Then
                        ' For family documents, any other view type is produced by duplicating the
                        ' first floor plan, so the result is a floor plan that only takes on the
                        ' source's name and display settings.
                        fevNew = myGetElement(getViewsByName(Nothing, toDocument, ViewType.FloorPlan, True).First.Duplicate(ViewDuplicateOption.WithDetailing))
                    Else
                        ' Project documents have no creation route for other view types, so
                        ' nothing is created.
                        MsgBox("This view type is not handled by the view duplication routine.")
                        Return Nothing
                    End If
                    Try
                        fevNew.Name = vName
                    Catch ex As Exception

                    End Try

                    fevNew.DetailLevel = thisView.DetailLevel
                    fevNew.DisplayStyle = thisView.DisplayStyle
                    fevNew.SetSketchyLines(thisView.GetSketchyLines)
                    fevNew.Scale = thisView.Scale

                    duplicateViewDisplayModel(thisView, fevNew)
                    duplicateCatVis(thisView, fevNew)

                    Return fevNew

            End Select

        End If
    End Function
    ''' <summary>
    ''' Copies the display model of v1 to v2, with the silhouette edge style replaced by the first
    ''' line style that getLineStyles returns from v2's document. Replacing the style is needed
    ''' because a style id from v1's document would not be valid in another document. If
    ''' getLineStyles returns an empty list, First throws.
    ''' </summary>
    Shared Function duplicateViewDisplayModel(ByRef v1 As View, ByRef v2 As View)
        Dim vdm As ViewDisplayModel = v1.GetViewDisplayModel
        Dim vdm1 As ViewDisplayModel = v1.GetViewDisplayModel
        Dim eid As ElementId = getLineStyles("", v2.Document, True, True, CategoryType.AnalyticalModel).First.Id
        vdm1.SilhouetteEdgesGStyleId = eid
        v2.SetViewDisplayModel(vdm1)
    End Function


End Class
