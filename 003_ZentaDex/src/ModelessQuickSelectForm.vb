' A modeless Revit dialog that groups the model's elements by category, level, phase, workset,
' room, space or zone and lets the user drill down through category, family, type, parameter and
' value in a tree, then sends the ids of the checked items to Revit for selection. loadNodes
' builds one top-level item per group value. Expanding an item gathers that group's elements, and
' getAllUsedParameters turns them into pipe-joined keys with their distinct values while filling
' eleLis with element ids per key and value. tv_Expanding then splits those keys into nested items
' whose ids come from getrelatedIDS. cmdSelect combines the checked items' ids by AND or OR and
' passes a command string through the ExternalEvent, and the form disables its controls until
' WakeUp is called. groupMode, useSelection and eleLis are set by loadNodes and must be in place
' before any expansion.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Public Class modelessQuickSelectForm
#Region "Variables"
    ''' <summary>
    ''' Form size recorded when a resize begins; at construction these hold the size at field
    ''' initialisation.
    ''' </summary>
    Public oWidth As Integer = Me.Width 'repositioning
    Public oHeight As Integer = Me.Height 'repositioning

    ''' <summary>
    ''' Maps a full key plus value, such as "Level 1|Doors|Single-Flush|36x84|Mark|D1", to the ids
    ''' of the elements carrying it. It is replaced with an empty list by each grouping branch of
    ''' loadNodes, filled by getAllUsedParameters and scanned by prefix in getrelatedIDS, which
    ''' depends on the keys being sorted.
    ''' </summary>
    Private eleLis As SortedList(Of String, List(Of ElementId)) 'SortedList used in loading the TreeList
    ''' <summary>
    ''' Top-level tree items keyed by group value name (a category, level, phase, workset, room,
    ''' space or zone name); its values are the objects bound to tv.
    ''' </summary>
    Public rootList As New SortedList(Of String, myItem)
    Private expandEvent As Boolean = False
    Private checkEvent As Boolean = False
    ''' <summary>
    ''' True once the user has agreed in loadNodes to restrict the tree to the current Revit
    ''' selection; expansion and parameter gathering then work only on selected elements.
    ''' </summary>
    Private useSelection As Boolean = False
    Private topNode As TreeNode = Nothing

    ''' <summary>
    ''' Holds the mode last matched by getSelMode; getAllUsedParameters and tv_Expanding read it to
    ''' decide how keys are prefixed and how a group's elements are found.
    ''' </summary>
    Private groupMode As selModes = Nothing 'groupmode of the selection
    ''' <summary>
    ''' Member names must equal the texts offered by comboGroup, because getSelMode matches the
    ''' combo text against these names.
    ''' </summary>
    Public Enum selModes
        Category = 1
        CategoryExt = 2
        Level = 3
        Phase = 4
        Workset = 5
        Room = 6
        Space = 7
        Zone = 8
    End Enum
#End Region


    ''' <summary>
    ''' Set by the Expand All menu so that the next tv_Expanding call builds children for every root
    ''' item instead of only the one being opened.
    ''' </summary>
    Private mExpandAll As Boolean = False
    Private mCollapseAll As Boolean = False
    '#### PRIVATE SUB REGION #############################################################
#Region "Private Subs"
#Region "Initialization"

    ''' <summary>
    ''' Rebuilds rootList for the grouping chosen in comboGroup and rebinds tv. Only the top level
    ''' is built here; deeper levels are created lazily in tv_Expanding.
    ''' </summary>
    Public Sub loadNodes()
        eleLis = Nothing
        rootList = New SortedList(Of String, myItem)
        ' When elements are already selected in Revit the user is asked whether to work only on
        ' them; selE and selCatS then hold the selected elements and their distinct categories.
        Dim sels As List(Of ElementId) = Utils.getSelectionElementSet()
        Dim selE As List(Of Element) = New List(Of Element)
        Dim selCatS As List(Of Category) = New List(Of Category)

        useSelection = False
        If sels.Count > 0 Then
            If MsgBox("Filter the current selection set of elements?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                For Each el In sels
                    Dim e As Element = el.myGetElement(Nothing)
                    selE.Add(e)
                    If Not selCatS.myContains(e.Category) Then selCatS.Add(e.Category)
                Next
                useSelection = True
            Else
                ' Declining replaces the selection with an empty list, so selCatS stays empty and
                ' the category branch below falls through to the whole model.
                sels = New List(Of ElementId)
            End If
        End If
        ' getSelMode also stores the result in groupMode, which later expansion depends on.
        Dim selMode As selModes = getSelMode(comboGroup.Text) 'Get the mode before repopulating
        Select Case selMode
            Case selModes.Category, selModes.CategoryExt
                'levels and phases
                Dim rootCatList = New List(Of String)
                ' catAndIds is shared with the rest of the form and is cleared here so that a
                ' reload does not keep categories from the previous grouping.
                catAndIds.Clear()
                'cats on levels
                If selCatS.Count > 0 Then
                    For Each cat In selCatS
                        If cat IsNot Nothing Then
                            ' With a selection, each category's ids are restricted to the selected
                            ' elements.
                            Dim ids As List(Of ElementId) = Utils.getCategoryInstancesASIDsFromSelection(cat, sels)
                            rootCatList.Add(cat.Name)
                            catAndIds.Add(New myCatandIDS With {.Cat = cat, .IDS = ids})
                        End If
                    Next
                Else
                    Dim catList = Utils.getAllUsedCategories(Nothing)
                    For Each cat In catList
                        If cat IsNot Nothing Then
                            ' Without a selection, every used category is listed, but only those
                            ' with at least one instance (in the active view when cbViewSpecific
                            ' is checked) become roots, and a name already listed is not added
                            ' twice.
                            Dim ids As List(Of ElementId) = Utils.getAllofCategoryInstancesASIDs(cat, cbViewSpecific.Checked, Nothing)
                            If ids.Count > 0 AndAlso cat IsNot Nothing Then
                                If (Not rootCatList.Contains(cat.Name)) Then
                                    rootCatList.Add(cat.Name)
                                    catAndIds.Add(New myCatandIDS With {.Cat = cat, .IDS = ids})
                                End If
                            End If
                        End If
                    Next
                End If


                ' catAndIds is ordered with catandIDSsortClass before the roots are built from it.
                catAndIds.Sort(New catandIDSsortClass)

                For Each cc As myCatandIDS In catAndIds
                    Dim c As String = cc.Name
                    If Not String.IsNullOrWhiteSpace(c) Then
                        ' Category roots carry their ids up front, so a root can be selected
                        ' without being expanded. Blank names are skipped and repeated names keep
                        ' the first entry.
                        If Not rootList.ContainsKey(c) Then rootList.Add(c, New myItem(Nothing) With {.Item = c, .Path = c, .elementIDS = cc.IDS})
                    End If
                Next
                ' Each branch resets eleLis to an empty sorted list; getAllUsedParameters adds to
                ' it and requires it to be non-null.
                eleLis = New SortedList(Of String, List(Of ElementId))
            Case selModes.Level
                'get everything
                Dim ls As List(Of String) = New List(Of String)
                Dim levels As SortedList(Of Double, Level) = Nothing
                If useSelection Then
                    ' With a selection, the levels come from the selected elements, including the
                    ' level each element is hosted on.
                    Dim levs = getLevelItemsInElements(selE, True)
                    For Each lev As Autodesk.Revit.DB.Level In levs
                        ls.Add(lev.Name)
                    Next
                Else
                    ' Without a selection, every level in the document is listed in the order
                    ' getLevels returns.
                    levels = Utils.getLevels(Nothing, Nothing, False, False, False)
                    For Each lev As Autodesk.Revit.DB.Level In levels.Values
                        ls.Add(lev.Name)
                    Next


                End If

                For Each l As String In ls
                    rootList.Add(l, New myItem(Nothing) With {.Item = l, .Path = l})
                Next

                eleLis = New SortedList(Of String, List(Of ElementId))
            Case selModes.Phase
                'get everything
                Dim ls As List(Of String) = New List(Of String)
                Dim phaseS As List(Of Autodesk.Revit.DB.Phase)
                If useSelection Then
                    ' The phases of the selected elements, one per name, or otherwise every phase
                    ' element in the document.
                    phaseS = getPhaseItemsinElements(selE)
                Else
                    phaseS = getAllPhases(MYactiveDoc.doc)
                End If

                For Each ph As Autodesk.Revit.DB.Phase In phaseS
                    ls.Add(ph.Name)
                Next


                For Each l As String In ls
                    rootList.Add(l, New myItem(Nothing) With {.Item = l, .Path = l})
                Next

                eleLis = New SortedList(Of String, List(Of ElementId))
            Case selModes.Room
                'get all the room names
                Dim v As Autodesk.Revit.DB.View = Nothing
                ' In view-specific mode the rooms are gathered from the view returned by
                ' Utils.setActiveView.
                If cbViewSpecific.Checked Then v = Utils.setActiveView(Nothing, Nothing)
                Dim rNames As List(Of String) = New List(Of String)
                Dim rooms As List(Of Element) = New List(Of Element)

                If useSelection Then
                    ' With a selection, rooms are taken from selected rooms and from the rooms
                    ' that selected elements report.
                    rooms = getRoomItemsInElements(selE, True).Cast(Of Element).ToList

                Else
                    Dim noTops As Boolean = True
                    Dim topRooms As List(Of Reference) = Nothing
                    rooms = roomData.getrooms(MYactiveDoc.doc, False, v, Nothing, False, noTops, topRooms, False)
                End If
                ' Room names are collected without repeats, so rooms sharing a name end up as one
                ' root.
                For Each rm As Architecture.Room In rooms
                    If Not rNames.Contains(rm.Name) Then rNames.Add(rm.Name)
                Next
                rNames.Sort()

                For Each b As String In rNames
                    rootList.Add(b, New myItem(Nothing) With {.Item = b, .Path = b})
                Next
                eleLis = New SortedList(Of String, List(Of ElementId))
            Case selModes.Space
                'get all the space names
                Dim rNames As List(Of String) = New List(Of String)
                Dim spcS As List(Of Autodesk.Revit.DB.Mechanical.Space)
                If useSelection Then
                    ' Spaces come either from the selection (selected spaces and those that
                    ' selected elements report) or from the whole document.
                    spcS = getSpaceItemsInElements(selE, True)
                Else
                    spcS = getAllSpaces(MYactiveDoc.doc)
                End If
                For Each sp As Autodesk.Revit.DB.Mechanical.Space In spcS
                    rNames.Add(sp.Name)
                Next
                rNames.Sort()

                For Each b As String In rNames
                    rootList.Add(b, New myItem(Nothing) With {.Item = b, .Path = b})
                Next
                eleLis = New SortedList(Of String, List(Of ElementId))
            Case selModes.Zone
                'get all the z names
                Dim rNames As List(Of String) = New List(Of String)
                Dim zones As List(Of Mechanical.Zone)
                If useSelection Then
                    ' Zones come from selected zones and from the zones of the selected elements'
                    ' spaces, or from the zones of every space in the document.
                    zones = getZoneItemsInElements(selE, True)
                Else
                    zones = getAllZones(MYactiveDoc.doc)
                End If
                For Each sp As Mechanical.Zone In zones
                    rNames.Add(sp.Name)
                Next
                rNames.Sort()

                For Each b As String In rNames
                    rootList.Add(b, New myItem(Nothing) With {.Item = b, .Path = b})
                Next
                eleLis = New SortedList(Of String, List(Of ElementId))

            Case selModes.Workset
                Dim ws As List(Of String) = New List(Of String)
                ' Only user worksets are considered; with no worksets found outside selection mode
                ' the load stops before the tree is rebound.
                Dim wst As List(Of Workset) = myGetWorksets(MYactiveDoc.doc, WorksetKind.UserWorkset)
                If Not useSelection Then
                    If wst Is Nothing Then
                        MsgBox("No Worksets found")
                        Exit Sub
                    End If
                    For Each w As Workset In wst
                        ws.Add(w.Name)
                    Next
                Else
                    ' With a selection, only the user worksets that the selected elements sit in
                    ' are listed.
                    For Each w As Workset In getWSItemsinElements(selE)
                        ws.Add(w.Name)
                    Next
                End If
                ws.Sort()
                For Each w As String In ws

                    rootList.Add(w, New myItem(Nothing) With {.Item = w, .Path = w})

                Next
                eleLis = New SortedList(Of String, List(Of ElementId))
        End Select
        Try
            ' The tree is rebound even when rootList is empty, which clears the previous grouping
            ' from view.
            tv.SetObjects(rootList.Values)
            With tv
                ' Root items (no Parent) always report they can expand because their children are
                ' only built when they are first expanded; deeper items expand only when they
                ' already have children or have NoExpand set.
                .CanExpandGetter = Function(x As myItem) (x.NoExpand OrElse x.Parent Is Nothing OrElse (x.SubItems IsNot Nothing AndAlso x.SubItems.Count > 0))
                .ChildrenGetter = Function(x As myItem)
                                      Try
                                          ' An UnauthorizedAccessException while reading children
                                          ' yields an empty list, so the branch shows no children.
                                          Return x.SubItems.Values
                                      Catch ex As UnauthorizedAccessException
                                          Return New List(Of myItem)
                                      End Try
                                  End Function
                .Refresh()
            End With
        Catch ex As Exception
            ' Any error while binding is written to the log instead of being raised to the user.
            Utils.writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, True, False)
        End Try

    End Sub
    ''' <summary>
    ''' Clears isChecked on every descendant of mi, depth first; mi itself is left as it is.
    ''' </summary>
    Public Shared Function uncheckSubItems(mi As myItem)
        If (mi.SubItems IsNot Nothing) Then
            For Each subItem As myItem In mi.SubItems.Values
                subItem.isChecked = False
                If ((subItem.SubItems IsNot Nothing) And subItem.SubItems.Count > 0) Then uncheckSubItems(subItem)
            Next subItem
        End If
    End Function
    ''' <summary>
    ''' Builds the children of a root item the first time it is opened. When called by the tree,
    ''' item is Nothing and the opened row is used, or every root when mExpandAll is set; a caller
    ''' may pass an item directly instead.
    ''' </summary>
    Private Sub tv_Expanding(sender As Object, e As BrightIdeasSoftware.TreeBranchExpandingEventArgs, Optional item As myItem = Nothing, Optional fromCheck As Boolean = False) Handles tv.Expanding
        Dim it As New List(Of myItem)
        Dim paramVals As SortedList(Of String, List(Of String))
        If item IsNot Nothing Then
            it.Add(item)
        Else
            If e.Item IsNot Nothing Then
                If mExpandAll Then
                    For Each mi As myItem In rootList.Values
                        it.Add(mi)
                    Next
                    ' The flag is cleared after one use so later single expansions only build the
                    ' item that was opened.
                    mExpandAll = False
                Else
                    it.Add(e.Item.RowObject)
                End If
            Else
                If mExpandAll Then
                    For Each mi As myItem In rootList.Values
                        it.Add(mi)
                    Next
                    mExpandAll = False
                End If
            End If
        End If
        For Each mi As myItem In it
            ' Items that already have children are not rebuilt, so reopening a branch is cheap and
            ' keeps its check states.
            If mi.SubItems.Count > 0 Then Continue For
            Dim myMode As selModes = getSelMode(comboGroup.Text)
            ' The element gathering below runs only for root items, and its results are stored on
            ' the item (elementIDS and rootParList) for the key-building loop further down.
            If mi.Parent Is Nothing AndAlso (Not mi.ElementIDSareSet Or mi.SubItems.Count = 0) Then
                Dim eles As List(Of Element) = New List(Of Element)
                Dim zeles As List(Of ElementId)
                Dim itemAdded As Boolean = False
                Select Case myMode

                    Case selModes.CategoryExt ' print all the params in reading list
                        ' CategoryExt shows parameters straight under the category. An unknown
                        ' category name ends the whole handler, not just this item.
                        Dim cat As Category = Utils.getCat(mi.Item, "", Nothing, BuiltInCategory.INVALID)
                        If cat Is Nothing Then Exit Sub
                        'get the shared params names
                        If Not useSelection Then
                            eles = Utils.getAllofCategoryInstances(cat, cbViewSpecific.Checked, Nothing, Nothing)
                        Else
                            ' In selection mode the selection is re-read from Revit here and
                            ' filtered to elements of this category.
                            For Each id As ElementId In Utils.getSelectionElementSet()
                                Dim se As Element = id.myGetElement(Nothing)
                                If se IsNot Nothing AndAlso se.Category IsNot Nothing AndAlso se.Category.Id = cat.Id Then eles.Add(se)
                            Next
                        End If

                        zeles = eles.myToIdList
                        mi.elementIDS = zeles


                        ' Only parameters with two or more distinct values get a child item, since
                        ' a parameter whose value is common to every element cannot narrow the
                        ' selection. For example, values {"D1","D2"} give a "Mark" item with two
                        ' value children.
                        paramVals = getAllUsedParameters(eles)
                        itemAdded = False
                        For Each kvp As KeyValuePair(Of String, List(Of String)) In paramVals ' In parameter values in elements
                            If kvp.Value.Count > 1 Then
                                Dim segs As String() = kvp.Key.Split("|")
                                Dim cKey As String = segs(0) 'not used as root item covers it
                                Dim pName As String = segs(1) 'What we're starting with
                                Dim values As List(Of String) = kvp.Value
                                values.Sort()
                                Dim rParam As myItem = mi
                                Dim np As New myItem(Nothing) With {.Item = pName, .Parent = rParam, .Path = rParam.Path & "|" & pName, .isChecked = False}
                                ' The parameter item carries every element of the category; its
                                ' value children get their exact ids later from the generic loop.
                                np.elementIDS = zeles
                                Dim npSubs As New SortedList(Of String, myItem)
                                For Each v In values
                                    If v Is Nothing Then v = ""
                                    'dont add elements more than once
                                    If Not npSubs.ContainsKey(v) Then
                                        Dim npv As New myItem(Nothing) With {.Item = v, .Parent = np, .Path = np.Path & "|" & v, .isChecked = False}
                                        npSubs.Add(v, npv)
                                    End If

                                Next
                                'for cat-param level only
                                np.SubItems = npSubs
                                If Not rParam.SubItems.ContainsKey(pName) Then
                                    rParam.SubItems.Add(pName, np)
                                    itemAdded = True
                                End If
                            End If
                        Next

                        ' The message appears only when elements exist but none of their
                        ' parameters vary.
                        If Not itemAdded And eles.Count > 0 Then MsgBox("All items of category " & mi.Item & " have common values. No expansion is necessary.")

                    Case selModes.Category, selModes.Level, selModes.Phase, selModes.Workset, selModes.Room, selModes.Space, selModes.Zone
                        ' The group value name is taken from the item's root and is used to look
                        ' up the level, phase, room, space, zone or workset to gather elements
                        ' for.
                        Dim catg As myItem = mi.Root()
                        If useSelection Then

                            ' In selection mode each lookup receives the selected elements, so it
                            ' filters them instead of collecting from the document.
                            Dim sels As List(Of Element) = Utils.getSelectionElementSet.myAsElements(MYactiveDoc.doc)
                            Select Case groupMode
                                Case selModes.Category
                                    Dim cat As Category = Utils.getCat(catg.Item, "", Nothing, BuiltInCategory.INVALID)
                                    If cat Is Nothing Then Exit Sub
                                    eles = Utils.getAllofCategoryInstances(cat, cbViewSpecific.Checked, Nothing, sels)
                                Case selModes.Level
                                    ' In view-specific mode the view returned by
                                    ' Utils.setActiveView is passed so only elements in that view
                                    ' are collected.
                                    If cbViewSpecific.Checked Then eles = getAllElementsOnLevel(catg.Item, , Utils.setActiveView(Nothing, Nothing).Id, sels) Else eles = getAllElementsOnLevel(catg.Item, , , sels)
                                Case selModes.Phase
                                    If cbViewSpecific.Checked Then eles = getAllElementsOfPhase(catg.Item, , Utils.setActiveView(Nothing, Nothing).Id, sels) Else eles = getAllElementsOfPhase(catg.Item, , , sels)
                                Case selModes.Room
                                    If cbViewSpecific.Checked Then eles = getAllElementsInRoom(getRoombyName(catg.Item), , Utils.setActiveView(Nothing, Nothing).Id, sels) Else eles = getAllElementsInRoom(getRoombyName(catg.Item), , , sels)
                                Case selModes.Space
                                    If cbViewSpecific.Checked Then eles = getAllElementsInSpace(getSpacebyName(catg.Item), , Utils.setActiveView(Nothing, Nothing).Id, sels) Else eles = getAllElementsInSpace(getSpacebyName(catg.Item), , , sels)
                                Case selModes.Zone
                                    If cbViewSpecific.Checked Then eles = getAllElementsInZone(getZonebyName(catg.Item), , Utils.setActiveView(Nothing, Nothing).Id, sels) Else eles = getAllElementsInZone(getZonebyName(catg.Item), , , sels)
                                Case selModes.Workset
                                    ' The workset is found by name among the user worksets; if
                                    ' none matches, a message is shown and selW stays Nothing for
                                    ' the call below.
                                    Dim wst As List(Of Workset) = myGetWorksets(MYactiveDoc.doc, WorksetKind.UserWorkset)
                                    Dim selW As Workset = Nothing
                                    For Each w As Workset In wst
                                        If w.Name = mi.Item Then
                                            selW = w
                                            Exit For
                                        End If
                                    Next
                                    If selW Is Nothing Then MsgBox("Failed to find workset")
                                    If cbViewSpecific.Checked Then eles = getAllElementsinWorkset(selW, , Utils.setActiveView(Nothing, Nothing).Id, sels) Else eles = getAllElementsinWorkset(selW, , , sels)
                                Case Else
                                    eles = sels
                            End Select
                        Else
                            Select Case groupMode
                                Case selModes.Category
                                    Dim cat As Category = Utils.getCat(catg.Item, "", Nothing, BuiltInCategory.INVALID)
                                    If cat Is Nothing Then Exit Sub
                                    eles = Utils.getAllofCategoryInstances(cat, cbViewSpecific.Checked, Nothing, Nothing)
                                Case selModes.Level
                                    If cbViewSpecific.Checked Then eles = getAllElementsOnLevel(catg.Item, , Utils.setActiveView(Nothing, Nothing).Id) Else eles = getAllElementsOnLevel(catg.Item, )
                                Case selModes.Phase
                                    If cbViewSpecific.Checked Then eles = getAllElementsOfPhase(catg.Item, , Utils.setActiveView(Nothing, Nothing).Id) Else eles = getAllElementsOfPhase(catg.Item, )
                                Case selModes.Room
                                    If cbViewSpecific.Checked Then eles = getAllElementsInRoom(getRoombyName(catg.Item), , Utils.setActiveView(Nothing, Nothing).Id) Else eles = getAllElementsInRoom(getRoombyName(catg.Item), )
                                Case selModes.Space
                                    If cbViewSpecific.Checked Then eles = getAllElementsInSpace(getSpacebyName(catg.Item), , Utils.setActiveView(Nothing, Nothing).Id) Else eles = getAllElementsInSpace(getSpacebyName(catg.Item), )
                                Case selModes.Zone
                                    If cbViewSpecific.Checked Then eles = getAllElementsInZone(getZonebyName(catg.Item), , Utils.setActiveView(Nothing, Nothing).Id) Else eles = getAllElementsInZone(getZonebyName(catg.Item), )
                                Case selModes.Workset
                                    Dim wst As List(Of Workset) = myGetWorksets(MYactiveDoc.doc, WorksetKind.UserWorkset)
                                    Dim selW As Workset = Nothing
                                    For Each w As Workset In wst
                                        If w.Name = catg.Item Then
                                            selW = w
                                            Exit For
                                        End If
                                    Next
                                    If selW Is Nothing Then MsgBox("Failed to find workset")
                                    If cbViewSpecific.Checked Then eles = getAllElementsinWorkset(selW, , Utils.setActiveView(Nothing, Nothing).Id) Else eles = getAllElementsinWorkset(selW, )

                            End Select
                        End If
                End Select

                ' The root item keeps every gathered element id and the parameter map, so it can
                ' be selected as a whole and so the key-building loop below has data even when
                ' called again.
                zeles = eles.myToIdList
                mi.elementIDS = zeles
                ' getAllUsedParameters also fills eleLis, which the getrelatedIDS calls below
                ' read.
                mi.rootParList = getAllUsedParameters(eles)
            End If


            paramVals = mi.rootParList

            ' A progress window is prepared for every pass but only shown when there are more than
            ' 250 keys.
            Dim pProg As New ProgressForm
            pProg.HelpButton = True
            pProg.pBar.Minimum = 0
            pProg.pBar.Maximum = paramVals.Count
            pProg.pBar.Step = 1
            pProg.myBringToFront()
            pProg.label.Text = "Adding ...."
            pProg.Text = "Populating tree"
            Dim n As Integer = 0 : Dim showPBAR As Boolean = paramVals.Count > 250 : If showPBAR Then pProg.Show()
            For Each kvp As KeyValuePair(Of String, List(Of String)) In paramVals ' In parameter values in elements
                n += 1
                If showPBAR Then
                    pProg.pBar.PerformStep()
                    If n > 0 Then pProg.Text = "Populating item " & n
                    ' DoEvents lets the progress window repaint and lets Utils.Abort be set from
                    ' it; when set, the remaining keys are skipped.
                    Application.DoEvents()
                    If Utils.Abort Then Exit For
                End If
                ' A key splits into the group value, then any subgroups (category, family, type),
                ' then the parameter name last. For "Level 1|Doors|Single-Flush|36x84|Mark" the
                ' upper bound is 4, subgroups are indexes 1 to 3 and pName is "Mark".
                Dim segs As String() = kvp.Key.Split("|")
                Dim cKey As String = segs(0) 'not used as root item covers it
                ' A key with a single segment has no parameter name, so its values hang directly
                ' under the last subgroup item.
                Dim pName As String = "" : If segs.GetUpperBound(0) > 0 Then pName = segs.Last
                Dim values As List(Of String) = kvp.Value
                values.Sort()
                Dim rParam As myItem = mi.Root()
                'check for duplicates now.
                For v = 1 To segs.GetUpperBound(0) - 1 'iterate all the subgroups but the first (root) and last (param name)
                    If Not rParam.SubItems.ContainsKey(segs(v)) Then
                        rParam.SubItems.Add(segs(v), New myItem(Nothing) With {.Item = segs(v), .Parent = rParam, .Path = rParam.Path & "|" & segs(v)})
                        rParam = rParam.SubItems.Item(segs(v))
                        ' An item's Path is its parent's path plus "|" plus its name, so it equals
                        ' a prefix of the eleLis keys and getrelatedIDS can find its ids.
                        If Not rParam.ElementIDSareSet Then rParam.elementIDS = getrelatedIDS(rParam.Path)
                    Else
                        rParam = rParam.SubItems.Item(segs(v))
                        If Not rParam.ElementIDSareSet Then rParam.elementIDS = getrelatedIDS(rParam.Path)
                    End If
                Next
                ' For keys below category depth (more than two segments), a parameter with at most
                ' one distinct value gets no item, although its subgroup items were still created
                ' above.
                If kvp.Value.Count <= 1 And segs.GetUpperBound(0) > 1 Then Continue For
                Dim np As myItem = rParam 'base value
                If Not String.IsNullOrWhiteSpace(pName) Then
                    If Not rParam.SubItems.ContainsKey(pName) Then
                        'add a param item and add child values to it.
                        np = New myItem(Nothing) With {.Item = pName, .Parent = rParam, .Path = rParam.Path & "|" & pName, .isChecked = False}
                        ' The parameter item collects the ids of every value under it by prefix
                        ' match on its path.
                        np.elementIDS = getrelatedIDS(np.Path)
                        rParam.SubItems.Add(pName, np)
                    End If
                    np = rParam.SubItems.Item(pName)
                End If
                If Not np.ElementIDSareSet Then np.elementIDS = getrelatedIDS(np.Path)
                ' Value items are rebuilt into a fresh sorted list, reusing any existing item of
                ' the same name so its check state survives. Null values become an empty key.
                Dim npSubs As New SortedList(Of String, myItem)
                For Each v In values
                    If v Is Nothing Then v = ""

                    Dim npv As myItem = Nothing
                    If np.SubItems.ContainsKey(v) Then
                        npv = np.SubItems.Item(v)
                    Else
                        npv = New myItem(Nothing) With {.Item = v, .Parent = np, .Path = np.Path & "|" & v, .isChecked = False}
                    End If
                    ' Value items use exact matching so a value such as "D1" does not also pick up
                    ' ids stored under "D10".
                    If Not npv.ElementIDSareSet Then npv.elementIDS = getrelatedIDS(npv.Path, True)
                    If Not npSubs.ContainsKey(v) Then npSubs.Add(v, npv)

                Next
                np.SubItems = npSubs
                ' After the reassignment above np is the item already stored in rParam when one
                ' existed, so this merge walks that item's own children and adds missing ids from
                ' each value into the parameter's list.
                If Not String.IsNullOrWhiteSpace(pName) Then
                    If Not rParam.SubItems.ContainsKey(pName) Then
                        rParam.SubItems.Add(pName, np)
                    Else
                        Dim tnp As myItem = rParam.SubItems.Item(pName)
                        For Each t As myItem In npSubs.Values
                            If Not tnp.SubItems.ContainsKey(t.Item) Then
                                tnp.SubItems.Add(t.Item, t)
                            Else
                                Dim ttnp As myItem = tnp.SubItems.Item(t.Item)
                                If Not ttnp.ElementIDSareSet Then ttnp.elementIDS = getrelatedIDS(ttnp.Path)
                                For Each eid As ElementId In ttnp.elementIDS
                                    If Not tnp.elementIDS.myContainsElementId(eid) Then tnp.elementIDS.Add(eid)
                                Next
                            End If
                        Next
                    End If
                End If
            Next


            ' The abort flag is reset so that the next long operation does not stop at once.
            Utils.Abort = False
            If showPBAR Then pProg.Close()
            ' The expanded root is unchecked after its children are built.
            mi.isChecked = False
        Next

    End Sub
    ''' <summary>
    ''' Keeps the model's isChecked in step with the tree check box. Checking calls checkAbove on
    ''' the item; unchecking clears every descendant, so no checked item remains under an unchecked
    ''' one.
    ''' </summary>
    Private Function checknode(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles tv.ItemChecked
        With e.Item
            Dim thisNode = CType(TryCast(e.Item, BrightIdeasSoftware.OLVListItem).RowObject, myItem)
            Dim isChecked As Boolean = e.Item.Checked
            thisNode.isChecked = isChecked
            If isChecked Then
                thisNode.checkAbove()
            Else
                uncheckSubItems(thisNode)
            End If
            tv.Refresh()
        End With
    End Function

    ' gives IDs which match in both collections
    Private Function matchingIDs(idl1 As List(Of ElementId), idl2 As List(Of ElementId)) As List(Of ElementId)
        ' Returns the ids of idl1 that also occur in idl2, in idl1's order; a Nothing list on
        ' either side gives an empty result. For {1,2,3} and {2,3,4} the result is {2,3}.
        Dim idL As List(Of ElementId) = New List(Of ElementId)
        If idl1 Is Nothing Or idl2 Is Nothing Then Return idL
        For Each i In idl1
            If idl2.myContainsElementId(i) Then idL.Add(i)
        Next
        Return idL
    End Function

    ''' <summary>
    ''' Settings are saved and the active document refreshed before building the request.
    ''' </summary>
    Private Sub cmdSelect_Click(sender As Object, e As EventArgs) Handles cmdSelect.Click

        Utils.setActiveDoc()
        setvars(True)
        Dim str As String = ""
        Dim thisitem As myItem
        Dim itemColl As System.Collections.ArrayList = tv.CheckedObjects
        Dim selectIDs As List(Of ElementId) = New List(Of ElementId)
        ' AND mode intersects the id lists of the checked items that report no checked sub-item,
        ' so only elements matching every checked leaf remain; OR mode takes their union without
        ' duplicates.
        If rbAnd.Checked Then
            Dim elementIDs As List(Of ElementId)
            For i As Integer = 0 To itemColl.Count - 1
                thisitem = itemColl.Item(i)
                If Not thisitem.hasCheckedSubItem Then
                    str = str & thisitem.Item & vbCrLf
                    If elementIDs Is Nothing Then
                        ' The first qualifying item seeds the intersection; each later one narrows
                        ' it through matchingIDs, which returns a new list.
                        elementIDs = thisitem.elementIDS
                    Else
                        elementIDs = matchingIDs(thisitem.elementIDS, elementIDs)
                    End If
                End If
            Next
            If elementIDs IsNot Nothing Then selectIDs = elementIDs
        Else
            For Each itm As myItem In itemColl
                If Not itm.hasCheckedSubItem Then
                    str = str & itm.Item & vbCrLf
                    For Each id In itm.elementIDS
                        If Not selectIDs.myContainsElementId(id) Then selectIDs.Add(id)

                    Next
                End If
            Next
        End If

        ' The request is fields joined by "{": the view-specific, save-set and isolate flags and
        ' the group mode, closed by "}", then each valid id followed by "{". For example,
        ' "Select{True{False{False{Category}101{102{".
        Dim com As String = "Select{" & cbViewSpecific.Checked & "{" & cbSaveSet.Checked & "{" & cbIsolate.Checked & "{" & groupMode.ToString & "}"
        For Each id In selectIDs
            If id IsNot Nothing AndAlso Not id.Equals(ElementId.InvalidElementId) Then com = com & id.IntegerValue & "{"
        Next
        QSMakeRequest(com)
    End Sub
    ''' <summary>
    ''' Turns elements into a sorted map from "group|category|family|type|parameter" keys to their
    ''' distinct value strings, and records in eleLis which element ids carry each key and value.
    ''' The group prefix depends on groupMode: CategoryExt uses only "category|parameter".
    ''' </summary>
    Public Function getAllUsedParameters(eles As List(Of Element)) As SortedList(Of String, List(Of String))
        Dim filterByCategory As Boolean = False 'might make an option later
        Dim selectedMode As selModes = groupMode
        Select Case selectedMode
            ' The per-type pre-pass below runs for every grouping except CategoryExt, and only
            ' when the tree is not restricted to a selection.
            Case selModes.Category, selModes.Level, selModes.Phase, selModes.Room, selModes.Workset, selModes.Zone, selModes.Space
                filterByCategory = True
                If useSelection Then filterByCategory = False
        End Select
        Dim keyValPairs As SortedList(Of String, List(Of String)) = New SortedList(Of String, List(Of String))
        If eles Is Nothing Then Return keyValPairs
        If eles.Count = 0 Then Return keyValPairs
        ' Elements that are not family instances are skipped unless they can be hidden in this
        ' view, which drops items such as view-independent settings.
        Dim av As Autodesk.Revit.DB.View = Utils.getFirstView(MYactiveDoc.doc, -1, True, True)
        Dim comp As IEqualityComparer(Of ElementId) = New elementIDComparer
        Dim cc As Integer = eles.Count 'we'll decrement this to get the number of legit elements we can use (excluding family instances).
        Dim n As Integer = 0
        Dim famFlag As Boolean = False
        If filterByCategory Then
            ' This pre-pass covers only the last element in the list; a non-family-instance there
            ' is keyed by category, family and name with its .NET type name as the value, and n
            ' counts it.
            For i As Integer = eles.Count - 1 To eles.Count - 1
                Dim e As Element = eles.Item(i)
                If e.Category Is Nothing Then Continue For
                If Not TypeOf (e) Is FamilyInstance Then
                    Dim combo As String = ""
                    Select Case groupMode
                        Case selModes.Category, selModes.Zone, selModes.Space
                            ' For Category, Zone and Space grouping the key carries category and
                            ' family name; other groupings key on the element name only.
                            combo = e.Category.Name & e.myGetFamilyName("NotSet", famFlag) & "|" & e.myName
                        Case Else
                            combo = e.myName
                    End Select

                    Dim estr As String = e.GetType.ToString
                    Dim typ As String = estr.myGetLastItem(".")
                    If Not keyValPairs.ContainsKey(combo) Then
                        Dim tVals As List(Of String) = New List(Of String) : tVals.Add(typ)
                        keyValPairs.Add(combo, tVals)
                    Else
                        If Not keyValPairs(combo).Contains(typ) Then keyValPairs(combo).Add(typ)
                    End If
                    combo = combo & "|" & typ

                    If Not eleLis.ContainsKey(combo) Then
                        Dim vIDs As List(Of ElementId) = New List(Of ElementId) : vIDs.Add(e.Id)
                        eleLis.Add(combo, vIDs)
                    Else
                        If Not eleLis(combo).Contains(e.Id, comp) Then eleLis(combo).Add(e.Id)
                    End If
                    n += 1
                End If



            Next
        End If
        Dim pProg As New ProgressForm
        pProg.HelpButton = True
        pProg.pBar.Minimum = 0
        pProg.pBar.Maximum = eles.Count
        pProg.pBar.Step = 1
        pProg.myBringToFront()
        pProg.label.Text = "Searching ...."
        pProg.Text = "Gathering Parameter Values"
        Dim i1 As Integer = 0 : Dim showPBAR As Boolean = eles.Count > 250 : If showPBAR Then pProg.Show()
        ' The main loop stops n elements before the end, leaving out the element already handled
        ' by the pre-pass.
        For i As Integer = 0 To eles.Count - (n + 1)
            If showPBAR Then pProg.pBar.PerformStep() : If i1 > 0 Then pProg.Text = "Gathering Parameter Values for item " & i1 : Application.DoEvents() : If Utils.Abort Then Exit For
            i1 += 1
            Dim ei As Element = eles.Item(i)
            If ei.Category Is Nothing Then Continue For
            Dim fi = TryCast(ei, FamilyInstance)
            If fi Is Nothing AndAlso Not ei.CanBeHidden(av) Then Continue For
            Dim cat As String = ei.Category.Name
            Dim famsymb As FamilySymbol = TryCast(ei, FamilySymbol)
            If fi IsNot Nothing Then
                ' Family instances are grouped under their family's category, and their symbol
                ' supplies the family and type name for the key.
                cat = fi.Symbol.Family.FamilyCategory.Name.ToString
                famsymb = fi.Symbol
            End If

            ' Each grouping label falls back to an "Unknown" text when the element has no level,
            ' phase, room, space or zone. Rooms and spaces are only looked up for family
            ' instances.
            Dim levstr As String = "Level Unknown"
            Dim pulev As Autodesk.Revit.DB.Level = ei.LevelId.myGetElement(ei.Document)
            If pulev IsNot Nothing Then levstr = pulev.Name

            Dim phstr As String = "Phase Unknown"
            Dim pPhase As Phase = ei.myPhase(Nothing, False)
            If pPhase IsNot Nothing Then phstr = pPhase.Name
            Dim rmstr As String = "Room Unknown"
            Dim pr As Architecture.Room = Nothing
            If fi IsNot Nothing Then pr = fi.myGetRoom(ExtensionsModule.roomType.Room, True, True)
            If pr IsNot Nothing Then rmstr = pr.Name
            Dim wsstr As String = Utils.getWSNamebyId(ei.WorksetId, ei.Document)
            Dim spstr As String = "Space Unknown"
            Dim ps As Autodesk.Revit.DB.Mechanical.Space = Nothing
            If fi IsNot Nothing Then ps = fi.myGetSpace(Nothing)
            If ps IsNot Nothing Then spstr = ps.Name
            Dim zstr As String = "Zone Unknown"
            ' A space is placed under its own name in Zone grouping; other elements use the zone
            ' of their space.
            If TypeOf ei Is Autodesk.Revit.DB.Mechanical.Space Then
                zstr = ei.myName
            Else
                If ps IsNot Nothing AndAlso ps.Zone IsNot Nothing Then zstr = ps.Zone.Name
            End If

            ' Pass 0 reads instance parameters and pass 1 the type's; the ":Type" suffix keeps an
            ' instance and a type parameter of the same name under separate keys.
            For ty = 0 To 1 'parse element and then type.
                Dim ef As Element = ei
                Dim esymbol As String = ""
                If ty = 1 Then
                    esymbol = ":Type"
                    If fi Is Nothing Then ef = ei.GetTypeId.myGetElement(Nothing) Else ef = fi.Symbol
                End If

                If ef Is Nothing Then Continue For
                'Iterate all the parameters
                For Each p As Parameter In ef.Parameters
                    Dim intdef As InternalDefinition = TryCast(p.Definition, InternalDefinition)
                    If intdef IsNot Nothing Then
                        ' Built-in parameters whose enum name contains "_ID" are left out, and so
                        ' are those containing "CATEGORY" since the category is already part of
                        ' the key.
                        If intdef.BuiltInParameter.ToString.Contains("_ID") Then Continue For
                    End If
                    If intdef Is Nothing OrElse Not intdef.BuiltInParameter.ToString.Contains("CATEGORY") Then 'Don't need category as we got the category bit already
                        Dim ccatt = ""
                        If famsymb IsNot Nothing Then
                            ccatt = cat & "|" & famsymb.FamilyName & "|" & famsymb.Name & "|" & p.Definition.Name & esymbol
                        Else
                            ccatt = cat & "|" & ef.myGetFamilyName("NotSet", famFlag) & "|" & ef.myName & "|" & p.Definition.Name & esymbol
                        End If
                        Select Case groupMode
                            Case selModes.CategoryExt
                                ' CategoryExt replaces the family and type segments with the
                                ' parameter alone, giving two-segment keys such as "Doors|Mark".
                                ccatt = cat & "|" & p.Definition.Name & esymbol
                            Case selModes.Category
                                ccatt = ccatt
                            Case selModes.Level
                                ccatt = levstr & "|" & ccatt
                            Case selModes.Phase
                                ccatt = phstr & "|" & ccatt
                            Case selModes.Room
                                ccatt = rmstr & "|" & ccatt
                                ' In Room grouping, parameters of elements without a room produce
                                ' no entries.
                                If pr Is Nothing Then Continue For
                            Case selModes.Workset
                                ccatt = wsstr & "|" & ccatt
                            Case selModes.Space
                                ccatt = spstr & "|" & ccatt
                            Case selModes.Zone
                                ccatt = zstr & "|" & ccatt
                        End Select

                        ' Collapses empty segments, such as an empty family name, so splitting the
                        ' key yields no blank levels.
                        ccatt = ccatt.Replace("||", "|")

                        Dim cval As String = Utils.GetSetParVal(ef, p, "NotSet", False, Nothing, False, Nothing, False, 2, famFlag, False)
                        ' Blank values are stored as "Null" so they still form a selectable value
                        ' item.
                        If String.IsNullOrWhiteSpace(cval) Then cval = "Null"
                        If Not keyValPairs.ContainsKey(ccatt) Then
                            Dim vals As List(Of String) = New List(Of String) : vals.Add(cval)
                            keyValPairs.Add(ccatt, vals)
                        Else
                            If Not keyValPairs(ccatt).Contains(cval) Then
                                keyValPairs(ccatt).Add(cval)
                            End If
                        End If

                        ' The eleLis key is the parameter key plus the value, and it matches the
                        ' Path of the value item built in tv_Expanding; ids are compared with
                        ' elementIDComparer so each element is listed once.
                        Dim idcatt = ccatt & "|" & cval
                        If Not eleLis.ContainsKey(idcatt) Then
                            Dim vIDs As List(Of ElementId) = New List(Of ElementId)
                            eleLis.Add(idcatt, vIDs)
                        End If
                        If Not eleLis(idcatt).Contains(ei.Id, comp) Then eleLis(idcatt).Add(ei.Id)
                    End If 'intdef is category
                Next p

                ' Text notes get an extra "Text" entry whose value is the note's text, built and
                ' grouped the same way as parameters.
                If TypeOf ef Is TextNote Then
                    Dim ccatt = "" 'Handle other wacky items here
                    If famsymb IsNot Nothing Then
                        ccatt = cat & "|" & famsymb.FamilyName & "|" & famsymb.Name & "|" & "Text" & esymbol
                    Else
                        ccatt = cat & "|" & ef.myGetFamilyName("NotSet", famFlag) & "|" & ef.myName & "|" & "Text" & esymbol
                    End If
                    Select Case groupMode
                        Case selModes.CategoryExt
                            ccatt = cat & "|" & "Text" & esymbol
                        Case selModes.Category
                            ccatt = ccatt
                        Case selModes.Level
                            ccatt = levstr & "|" & ccatt
                        Case selModes.Phase
                            ccatt = phstr & "|" & ccatt
                        Case selModes.Room
                            ccatt = rmstr & "|" & ccatt
                            ' Here Continue For moves to the next pass of the instance/type loop.
                            If pr Is Nothing Then Continue For
                        Case selModes.Workset
                            ccatt = wsstr & "|" & ccatt
                        Case selModes.Space
                            ccatt = spstr & "|" & ccatt
                        Case selModes.Zone
                            ccatt = zstr & "|" & ccatt

                    End Select

                    ccatt = ccatt.Replace("||", "|")

                    Dim cval As String = DirectCast(ef, TextNote).Text
                    If String.IsNullOrWhiteSpace(cval) Then cval = "Null"
                    If Not keyValPairs.ContainsKey(ccatt) Then
                        Dim vals As List(Of String) = New List(Of String) : vals.Add(cval)
                        keyValPairs.Add(ccatt, vals)
                    Else
                        If Not keyValPairs(ccatt).Contains(cval) Then
                            keyValPairs(ccatt).Add(cval)
                        End If
                    End If
                    Dim idcatt = ccatt & "|" & cval
                    If Not eleLis.ContainsKey(idcatt) Then
                        Dim vIDs As List(Of ElementId) = New List(Of ElementId)
                        eleLis.Add(idcatt, vIDs)
                    End If
                    If Not eleLis(idcatt).Contains(ei.Id, comp) Then eleLis(idcatt).Add(ei.Id)
                End If
            Next ty
        Next
        ' The abort flag is cleared so later work is not cancelled by this run.
        Utils.Abort = False
        If showPBAR Then pProg.Close()
        Return keyValPairs

    End Function

    ''' <summary>
    ''' Saves only form placement and the view-specific flag before rebuilding the tree from the
    ''' current model state.
    ''' </summary>
    Private Sub cmdRefresh_Click(sender As Object, e As EventArgs) Handles cmdRefresh.Click
        setvars(True, False)
        loadNodes()
    End Sub

    ''' <summary>
    ''' Matches the text against selModes member names and stores the match in groupMode. With no
    ''' match, groupMode is left unchanged and the function's default, 0, is returned, which matches
    ''' no Select Case branch in loadNodes.
    ''' </summary>
    Private Function getSelMode(str As String) As selModes
        Dim ar As Array = System.Enum.GetValues(GetType(selModes))
        For Each mem In ar
            If mem.ToString = str Then
                groupMode = mem
                Return mem
            End If
        Next
    End Function
    ''' <summary>
    ''' Returns the distinct phases of the given elements, one per name and ordered by name.
    ''' </summary>
    Public Shared Function getPhaseItemsinElements(el As List(Of Element)) As List(Of Phase)
        Dim phS As SortedList(Of String, Phase) = New SortedList(Of String, Phase)
        For Each e As Element In el 'get the phases in document
            Dim ePhase As Phase = e.myPhase(Nothing, False)
            If ePhase IsNot Nothing Then
                If Not phS.ContainsKey(ePhase.Name) Then phS.Add(ePhase.Name, ePhase)
            End If
        Next
        Return phS.Values.ToList
    End Function
    ''' <summary>
    ''' Collects the distinct user worksets that the given elements sit in, ordered by name; other
    ''' workset kinds are ignored.
    ''' </summary>
    Public Shared Function getWSItemsinElements(el As List(Of Element)) As List(Of Workset)
        Dim wsS As SortedList(Of String, Workset) = New SortedList(Of String, Workset)
        For Each e As Element In el 'get the worksets in document
            Dim eWS As Workset = Utils.getWSbyId(e.WorksetId, Nothing)
            If eWS IsNot Nothing Then
                If eWS.Kind = WorksetKind.UserWorkset Then
                    If Not wsS.ContainsKey(eWS.Name) Then wsS.Add(eWS.Name, eWS)
                End If
            End If
        Next
        Return wsS.Values.ToList
    End Function

    ''' <summary>
    ''' Collects zones ordered by name. Selected zones count directly; with extended set, any other
    ''' element contributes the zone of the space it reports.
    ''' </summary>
    Public Shared Function getZoneItemsInElements(el As List(Of Element), Optional extended As Boolean = False) As List(Of Mechanical.Zone)
        Dim zS As SortedList(Of String, Mechanical.Zone) = New SortedList(Of String, Mechanical.Zone)
        If el Is Nothing Then Return zS.Values.ToList
        For Each e As Element In el 'get the zones in document
            Dim eZone As Mechanical.Zone = TryCast(e, Mechanical.Zone)
            If eZone IsNot Nothing Then
                If Not zS.ContainsKey(eZone.Name) Then zS.Add(eZone.Name, eZone)
            Else
                'we currently can't turn a room or Space into a Zone, but will make the zone for the root if a room or space is selected
                If extended Then
                    Dim sSpace As Mechanical.Space = e.myGetSpace(Nothing)
                    If sSpace IsNot Nothing Then
                        eZone = sSpace.Zone
                        If eZone IsNot Nothing Then
                            If Not zS.ContainsKey(eZone.Name) Then zS.Add(eZone.Name, eZone)
                        End If
                    End If
                End If


            End If
        Next
        Return zS.Values.ToList
    End Function
    ''' <summary>
    ''' Collects spaces ordered by name; with extended set, non-space elements contribute the space
    ''' they report.
    ''' </summary>
    Public Shared Function getSpaceItemsInElements(el As List(Of Element), Optional extended As Boolean = False) As List(Of Mechanical.Space)
        Dim sS As SortedList(Of String, Mechanical.Space) = New SortedList(Of String, Mechanical.Space)
        If el Is Nothing Then Return sS.Values.ToList
        For Each e As Element In el 'get the spaces in document
            Dim eSpace As Mechanical.Space = TryCast(e, Mechanical.Space)

            If eSpace IsNot Nothing Then
                If Not sS.ContainsKey(eSpace.Name) Then sS.Add(eSpace.Name, eSpace)
            Else
                If extended Then
                    eSpace = e.myGetSpace(Nothing)
                    If eSpace IsNot Nothing Then
                        If Not sS.ContainsKey(eSpace.Name) Then sS.Add(eSpace.Name, eSpace)
                    End If
                End If
            End If
        Next
        Return sS.Values.ToList
    End Function
    ''' <summary>
    ''' Collects rooms ordered by name, one per name; with extended set, non-room elements
    ''' contribute the room they report.
    ''' </summary>
    Public Shared Function getRoomItemsInElements(el As List(Of Element), Optional extended As Boolean = False) As List(Of Architecture.Room)
        Dim roomNames As List(Of String) = New List(Of String)
        If el Is Nothing Then Return New SortedList(Of String, Architecture.Room)().Values.ToList

        Dim sL As SortedList(Of String, Architecture.Room) = New SortedList(Of String, Architecture.Room)
        For Each e As Element In el 'get the rooms in document
            Dim eroom As Architecture.Room = TryCast(e, Architecture.Room)

            If eroom IsNot Nothing Then
                If Not sL.ContainsKey(eroom.Name) Then sL.Add(eroom.Name, eroom)
            Else
                If extended Then
                    'we're selecting element Rooms as well
                    eroom = e.myGetRoom(ExtensionsModule.roomType.Room, False)
                    If eroom IsNot Nothing Then
                        If Not sL.ContainsKey(eroom.Name) Then sL.Add(eroom.Name, eroom)
                    End If
                End If
            End If
        Next
        Return sL.Values.ToList
    End Function
    ''' <summary>
    ''' Collects levels from selected levels and, with extended set, from each element's LevelId.
    ''' </summary>
    Public Shared Function getLevelItemsInElements(el As List(Of Element), Optional extended As Boolean = False) As List(Of Level)
        Dim levelNames As List(Of String) = New List(Of String)
        If el Is Nothing Then Return New SortedList(Of String, Level)().Values.ToList

        Dim sL As SortedList(Of String, Level) = New SortedList(Of String, Level)
        For Each e As Element In el 'get the levels in document
            Dim eroom As Level = TryCast(e, Level)

            If eroom IsNot Nothing Then
                ' The key combines elevation and name so two levels with the same name at
                ' different elevations stay separate; the list is ordered by this string key.
                If Not sL.ContainsKey(eroom.Elevation & ":" & eroom.Name) Then sL.Add(eroom.Elevation & ":" & eroom.Name, eroom)
            Else
                If extended Then
                    'we're selecting element levels as well
                    Dim elid As ElementId = e.LevelId
                    If elid IsNot Nothing Then
                        If Not elid = ElementId.InvalidElementId Then
                            eroom = elid.myGetElement(Nothing)
                            If eroom IsNot Nothing Then
                                If Not sL.ContainsKey(eroom.Elevation & ":" & eroom.Name) Then sL.Add(eroom.Elevation & ":" & eroom.Name, eroom)
                            End If
                        End If
                    End If
                End If
            End If
        Next
        Return sL.Values.ToList
    End Function
    ''' <summary>
    ''' Derives zones from the document's spaces, one per zone name.
    ''' </summary>
    Public Shared Function getAllZones(doc As Autodesk.Revit.DB.Document) As List(Of Mechanical.Zone)
        Dim sc As List(Of Mechanical.Space) = getAllSpaces(doc)

        Dim collZs As SortedList(Of String, Mechanical.Zone) = New SortedList(Of String, Mechanical.Zone)
        For Each c As Mechanical.Space In sc
            If Not collZs.ContainsKey(c.Zone.Name) Then collZs.Add(c.Zone.Name, c.Zone)
        Next
        Return collZs.Values.ToList
    End Function
    ''' <summary>
    ''' Collects spatial elements and keeps only spaces, dropping rooms and areas.
    ''' </summary>
    Public Shared Function getAllSpaces(doc As Autodesk.Revit.DB.Document) As List(Of Mechanical.Space)
        Dim spaceFilter As New ElementClassFilter(GetType(SpatialElement))
        Dim allsp As IList(Of Element) = New FilteredElementCollector(doc) _
            .WherePasses(spaceFilter) _
            .ToElements()

        Dim collSs As List(Of Mechanical.Space) = New List(Of Mechanical.Space)
        For Each c As SpatialElement In allsp
            If isSpace(c) Then collSs.Add(c)
        Next
        Return collSs
    End Function
    Public Shared Function isSpace(s As SpatialElement) As Boolean
        If s Is Nothing Then Return False
        If TypeOf (s) Is Mechanical.Space Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns every phase element in the document, in collector order.
    ''' </summary>
    Public Shared Function getAllPhases(doc As Autodesk.Revit.DB.Document) As List(Of Phase)
        Dim phaseFilter As New ElementClassFilter(GetType(Phase))
        Dim allph As ICollection(Of Element) = New FilteredElementCollector(doc) _
            .WherePasses(phaseFilter) _
            .ToElements()
        Dim collSs As List(Of Phase) = New List(Of Phase)
        For Each ph As Phase In allph
            collSs.Add(ph)
        Next
        Return collSs
    End Function

#End Region
#End Region
    '############ PUBLIC REGION #############################################
    Sub New(exEvent As ExternalEvent, handler As QSRequestHandler, Optional fillList As String(,) = Nothing)
        InitializeComponent()
        ' The handler and event are stored before loadNodes, and the change handlers are attached
        ' only after it so the first load triggers neither.
        HelpProvider1.HelpNamespace = Command.arHelpFile
        m_QSHandler = handler
        m_QSExEvent = exEvent
        ' Restores form placement and the view-specific flag before the first load reads
        ' cbViewSpecific.
        setvars(False, True)

        loadNodes()
        AddHandler cbViewSpecific.CheckedChanged, AddressOf cbViewSpecific_CheckedChanged
        AddHandler comboGroup.SelectedIndexChanged, AddressOf comboGroup_SelectedIndexChanged


    End Sub
    ''' <summary>
    ''' Returns the elements belonging to the zone, from the given selection or else from the
    ''' document or the active view, with the zone itself appended.
    ''' </summary>
    Public Shared Function getAllElementsInZone(zone As Mechanical.Zone, Optional localDoc As Autodesk.Revit.DB.Document = Nothing, Optional viewID As ElementId = Nothing, Optional seleles As List(Of Element) = Nothing) As List(Of Element)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        ' viewID only acts as a switch: any valid id makes the collector use the view returned by
        ' Utils.setActiveView rather than this id.
        If viewID Is Nothing Then viewID = ElementId.InvalidElementId 'setting to -1 will return all


        Dim famInstances As List(Of Element)
        If seleles IsNot Nothing Then
            famInstances = seleles.Where(Function(e As Element) belongstoZone(e, zone)).ToList()
        Else

            If viewID = ElementId.InvalidElementId Then
                famInstances = New FilteredElementCollector(localDoc) _
                    .WhereElementIsNotElementType _
                    .ToElements.Where(Function(e As Element) belongstoZone(e, zone)).ToList()
            Else
                famInstances = New FilteredElementCollector(localDoc, Utils.setActiveView(Nothing, Nothing).Id) _
                .WhereElementIsNotElementType _
                .ToElements.Where(Function(e As Element) belongstoZone(e, zone)).ToList()
            End If

        End If

        famInstances.Add(zone)
        Return famInstances


    End Function

    ''' <summary>
    ''' A family instance belongs to a zone through the zone of the space it reports; a space
    ''' belongs through its own zone. Other element kinds, and errors while finding a space, give
    ''' False.
    ''' </summary>
    Public Shared Function belongstoZone(e As Element, zn As Autodesk.Revit.DB.Mechanical.Zone) As Boolean
        If e Is Nothing Or zn Is Nothing Then Return False
        Dim fe As FamilyInstance = TryCast(e, FamilyInstance)
        Dim se As Autodesk.Revit.DB.Mechanical.Space = TryCast(e, Mechanical.Space)
        If fe Is Nothing AndAlso se Is Nothing Then Return False
        If fe IsNot Nothing Then
            Try
                Dim es As Autodesk.Revit.DB.Mechanical.Space = fe.myGetSpace(Nothing)
                If es Is Nothing Then Return False
                If es.Zone Is Nothing Then Return False
                Return es.Zone.Id = zn.Id
            Catch ex As Exception
                Return False
            End Try

        ElseIf se IsNot Nothing Then
            Return se.Zone.Id = zn.Id
        End If
        Return False


    End Function

    ''' <summary>
    ''' Returns the non-type elements in the workset using ElementWorksetFilter, or, for a
    ''' selection, the selected elements whose WorksetId matches.
    ''' </summary>
    Public Shared Function getAllElementsinWorkset(ws As Autodesk.Revit.DB.Workset, Optional localDoc As Autodesk.Revit.DB.Document = Nothing, Optional viewID As ElementId = Nothing, Optional seleles As List(Of Element) = Nothing) As List(Of Element)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        If viewID Is Nothing Then viewID = ElementId.InvalidElementId 'setting to -1 will return all

        Dim famInstances As List(Of Element)
        Dim wsFilter As ElementWorksetFilter = New ElementWorksetFilter(ws.Id)

        If seleles IsNot Nothing Then
            famInstances = seleles.Where(Function(e As Element) e.WorksetId = ws.Id).ToList()
        Else
            If viewID = ElementId.InvalidElementId Then
                famInstances = New FilteredElementCollector(localDoc) _
                    .WherePasses(wsFilter) _
                    .WhereElementIsNotElementType _
                    .ToElements
            Else
                famInstances = New FilteredElementCollector(localDoc, Utils.setActiveView(Nothing, Nothing).Id) _
                    .WherePasses(wsFilter) _
                    .WhereElementIsNotElementType _
                    .ToElements
            End If

        End If
        Return famInstances


    End Function

    ''' <summary>
    ''' Returns the family instances that report this space, with the space itself appended so it
    ''' can be selected too.
    ''' </summary>
    Public Shared Function getAllElementsInSpace(space As Autodesk.Revit.DB.Mechanical.Space, Optional localDoc As Autodesk.Revit.DB.Document = Nothing, Optional viewID As ElementId = Nothing, Optional seleles As List(Of Element) = Nothing) As List(Of Element)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        If viewID Is Nothing Then viewID = ElementId.InvalidElementId 'setting to -1 will return all

        Dim famInstances As List(Of Element)
        If seleles IsNot Nothing Then
            famInstances = seleles.Where(Function(e As Element) belongstoSpace(e, space)).ToList()
        Else
            If viewID = ElementId.InvalidElementId Then
                famInstances = New FilteredElementCollector(localDoc) _
                    .WhereElementIsNotElementType _
                    .ToElements.Where(Function(e As Element) belongstoSpace(e, space)).ToList()
            Else
                famInstances = New FilteredElementCollector(localDoc, Utils.setActiveView(Nothing, Nothing).Id) _
                    .WhereElementIsNotElementType _
                    .ToElements.Where(Function(e As Element) belongstoSpace(e, space)).ToList()
            End If
        End If
        famInstances.Add(space)
        Return famInstances


    End Function
    ''' <summary>
    ''' Only family instances can belong; any error while finding the instance's space is treated as
    ''' not belonging.
    ''' </summary>
    Public Shared Function belongstoSpace(e As Element, spc As Autodesk.Revit.DB.Mechanical.Space) As Boolean
        If e Is Nothing Or spc Is Nothing Then Return False
        Dim fe As FamilyInstance = TryCast(e, FamilyInstance)
        If fe Is Nothing Then Return False

        Try
            If fe.myGetSpace(Nothing) Is Nothing Then Return False
            Return fe.myGetSpace(Nothing).Id = spc.Id
        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Finds family instances in a room in three steps: a bounding box test, then an intersection
    ''' test against the room's solid, then the instance's own room. If the room has no bounding box
    ''' the list stays empty apart from the room itself.
    ''' </summary>
    Public Shared Function getAllElementsInRoom(room As Architecture.Room, Optional localDoc As Autodesk.Revit.DB.Document = Nothing, Optional viewID As ElementId = Nothing, Optional selEles As List(Of Element) = Nothing) As List(Of Element)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        If viewID Is Nothing Then viewID = ElementId.InvalidElementId 'setting to -1 will return all
        Dim famInstances As List(Of Element) = New List(Of Element)


        If selEles IsNot Nothing Then
            famInstances = selEles.Where(Function(e As Element) belongstoroom(e, room)).ToList()
        Else
            Dim r_solid As Solid
            Dim fec As FilteredElementCollector

            If viewID = ElementId.InvalidElementId Then
                r_solid = faceUtils.GetSolid(room, Nothing, Nothing, Nothing, False, Nothing)

                fec = New FilteredElementCollector(room.Document)
                fec.OfClass(GetType(FamilyInstance))

                Dim bb As BoundingBoxXYZ = room.BoundingBox(Nothing)
                If bb IsNot Nothing Then
                    fec.WherePasses(New BoundingBoxIntersectsFilter(New Outline(bb.Min, bb.Max)))
                    famInstances = fec.WherePasses(New ElementIntersectsSolidFilter(r_solid)).ToElements().Where(Function(e As Element) belongstoroom(e, room)).ToList()
                End If
            Else
                r_solid = faceUtils.GetSolid(room, Nothing, Nothing, Nothing, False, Nothing)
                fec = New FilteredElementCollector(room.Document, Utils.setActiveView(Nothing, Nothing).Id)
                fec.OfClass(GetType(FamilyInstance))
                Dim bb As BoundingBoxXYZ = room.BoundingBox(Nothing)
                If bb IsNot Nothing Then
                    fec.WherePasses(New BoundingBoxIntersectsFilter(New Outline(bb.Min, bb.Max)))
                    famInstances = fec.WherePasses(New ElementIntersectsSolidFilter(r_solid)).ToElements().Where(Function(e As Element) belongstoroom(e, room)).ToList()
                End If
            End If

        End If
        famInstances.Add(room)
        Return famInstances


    End Function
    ''' <summary>
    ''' Compares the room reported by a family instance with the given room by id; other element
    ''' kinds never belong.
    ''' </summary>
    Public Shared Function belongstoroom(e As Element, r As Architecture.Room) As Boolean
        If e Is Nothing Or r Is Nothing Then Return False
        Dim fe As FamilyInstance = TryCast(e, FamilyInstance)

        If fe Is Nothing Then Return False

        Dim rm As Architecture.Room = fe.myGetRoom(ExtensionsModule.roomType.Room, True, True)
        If rm Is Nothing Then Return False
        Return rm.Id = r.Id

    End Function
    ''' <summary>
    ''' Returns the first zone with the given name, or Nothing.
    ''' </summary>
    Public Shared Function getZonebyName(name As String, Optional localdoc As Document = Nothing) As Mechanical.Zone
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        Dim fiCat As ElementClassFilter = New ElementClassFilter(GetType(Autodesk.Revit.DB.Mechanical.Zone))
        Dim col As IList(Of Element) = New FilteredElementCollector(localdoc).WherePasses(fiCat).ToElements()
        For Each it As Mechanical.Zone In col
            If it.Name = name Then Return it
        Next
        Return Nothing

    End Function
    Public Shared Function getSpacebyName(name As String, Optional localdoc As Document = Nothing) As Mechanical.Space
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        ' Only the first space whose name matches is returned; later spaces with the same name are
        ' ignored.
        Dim found = (New FilteredElementCollector(localdoc).WherePasses(New Mechanical.SpaceFilter).ToElements).Where(Function(element As Element) TryCast(element, Mechanical.Space).Name = name).Select(Function(element As Element) element)
        For Each it As Object In found
            Return TryCast(it, Mechanical.Space)
        Next
        Return Nothing


    End Function
    Public Shared Function getRoombyName(name As String, Optional localdoc As Document = Nothing) As Architecture.Room
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        ' Only the first room whose name matches is returned, so rooms sharing a name resolve to
        ' one of them.
        Dim found = (New FilteredElementCollector(localdoc).WherePasses(New Architecture.RoomFilter).ToElements).Where(Function(element As Element) TryCast(element, Architecture.Room).Name = name).Select(Function(element As Element) element)
        For Each it As Object In found
            Return TryCast(it, Architecture.Room)
        Next
        Return Nothing

    End Function

    ''' <summary>
    ''' Resolves the phase by name, then keeps the non-type elements, or the selected ones, whose
    ''' phase has the same id.
    ''' </summary>
    Public Shared Function getAllElementsOfPhase(phaseName As String, Optional localDoc As Autodesk.Revit.DB.Document = Nothing, Optional viewID As ElementId = Nothing, Optional seleles As List(Of Element) = Nothing) As List(Of Element)

        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Dim ph As Phase = Utils.getPhaseByName(phaseName, localDoc)
        If viewID Is Nothing Then viewID = ElementId.InvalidElementId 'setting to -1 will return all

        Dim famInstances As List(Of Element)
        If seleles IsNot Nothing Then
            famInstances = seleles.Where(Function(e As Element) belongstoPhase(e, ph)).ToList()
        Else
            If viewID = ElementId.InvalidElementId Then
                famInstances = New FilteredElementCollector(localDoc) _
                    .WhereElementIsNotElementType _
                    .ToElements.Where(Function(e As Element) belongstoPhase(e, ph)).ToList()
            Else
                famInstances = New FilteredElementCollector(localDoc, Utils.setActiveView(Nothing, Nothing).Id) _
                .WhereElementIsNotElementType _
                .ToElements.Where(Function(e As Element) belongstoPhase(e, ph)).ToList()
            End If

        End If
        Return famInstances


    End Function
    ''' <summary>
    ''' Compares the phase reported by the element with the given phase by id; an element without a
    ''' phase gives False.
    ''' </summary>
    Public Shared Function belongstoPhase(e As Element, ph As Phase) As Boolean
        If e Is Nothing Or ph Is Nothing Then Return False
        Dim pse As Phase = e.myPhase(Nothing, False)
        If pse Is Nothing Then Return False
        Return pse.Id = ph.Id
    End Function
    ''' <summary>
    ''' Uses the first level getLevels returns for the name, then filters by ElementLevelFilter or,
    ''' for a selection, by matching LevelId.
    ''' </summary>
    Public Shared Function getAllElementsOnLevel(levelName As String, Optional localDoc As Autodesk.Revit.DB.Document = Nothing, Optional viewID As ElementId = Nothing, Optional seleles As List(Of Element) = Nothing) As List(Of Element)
        Dim Level As Autodesk.Revit.DB.Level = Utils.getLevels(levelName, Nothing, False, False, False).Values.First
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        If viewID Is Nothing Then viewID = ElementId.InvalidElementId 'setting to -1 will return all


        Dim levelFilter As ElementLevelFilter = New ElementLevelFilter(Level.Id)
        Dim famInstances As List(Of Element)
        If seleles IsNot Nothing Then
            famInstances = seleles.Where(Function(e As Element) e.LevelId = Level.Id).ToList()
        Else
            If viewID = ElementId.InvalidElementId Then
                famInstances = New FilteredElementCollector(localDoc) _
                    .WherePasses(levelFilter) _
                    .ToElements
            Else
                famInstances = New FilteredElementCollector(localDoc, Utils.setActiveView(Nothing, Nothing).Id) _
                    .WhereElementIsNotElementType _
                    .WherePasses(levelFilter) _
                    .ToElements
            End If

        End If
        Return famInstances

    End Function

    ''' <summary>
    ''' Returns the ids of the non-type elements visible in the given view.
    ''' </summary>
    Public Shared Function getAllElementsInView(view As Autodesk.Revit.DB.View, Optional localDoc As Autodesk.Revit.DB.Document = Nothing) As List(Of ElementId)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Return New FilteredElementCollector(localDoc, view.Id) _
            .WhereElementIsNotElementType.ToElementIds


    End Function
#Region "Uncategorized"
    ''' <summary>
    ''' Reports whether any direct child node is checked; grandchildren are not examined.
    ''' </summary>
    Private Function checkedBelow(tn As TreeNode) As Boolean
        For Each t As TreeNode In tn.Nodes
            If t.Checked Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Reports whether any direct sub-item is checked; deeper items are not examined.
    ''' </summary>
    Private Function checkedBelow(tn As myItem) As Boolean
        For Each t In tn.SubItems.Values
            If t.isChecked Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Collects the element IDs stored in eleLis under keyPrefix itself and under keys below it
    ''' (keyPrefix followed by "|"), or under keys equal to it when exactMatch is set. It starts at
    ''' the first matching index and stops at the first miss after a hit. That early exit relies on
    ''' eleLis being a SortedList, so keys sharing a prefix sit next to each other.
    ''' </summary>
    Private Function getrelatedIDS(keyPrefix As String, Optional exactMatch As Boolean = False) As List(Of ElementId)
        Dim idS As List(Of ElementId) = New List(Of ElementId)
        ' When the prefix already ends in "|" it is matched as given; otherwise "|" is appended so
        ' that "Mark" matches "Mark|D1" but not "Marker|X".
        Dim checkLast As Boolean = (keyPrefix.Last = "|")
        Dim foundLast As Boolean = False
        ' Scanning starts at the first index myFindFirstItemIndex returns for the prefix, and
        ' later entries are only visited until the first key that fails after a hit.
        Dim ind As Integer = eleLis.myFindFirstItemIndex(keyPrefix) 'get the first item in the collection that contains the subString
        For i As Integer = ind To eleLis.Count - 1
            Dim k As String = eleLis.ElementAt(i).Key
            If exactMatch Then
                If k.Equals(keyPrefix) Then
                    foundLast = True
                    For Each e As ElementId In eleLis.ElementAt(i).Value
                        If Not idS.myContainsElementId(e) Then idS.Add(e)
                    Next
                Else
                    If foundLast Then Exit For
                End If
            Else
                If k.Equals(keyPrefix) OrElse k.IndexOf(If(checkLast, keyPrefix, keyPrefix & "|")) = 0 Then
                    foundLast = True
                    For Each e As ElementId In eleLis.ElementAt(i).Value
                        If Not idS.myContainsElementId(e) Then idS.Add(e)
                    Next
                Else
                    If foundLast Then Exit For
                End If
            End If


        Next
        Return idS
    End Function


    Private Sub quickSelectForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        'this should save the user values to as.userinput
        setvars(True)
    End Sub
#End Region
    ''' <summary>
    ''' mode True writes the control values to the stored settings and False reads them back, each
    ''' under the "QuickSelect" section with the default shown. shortLoad limits the exchange to
    ''' form placement and the view-specific flag.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean, Optional shortLoad As Boolean = False)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeAndLoadData, True, False, False, "", False, Nothing)
        Utils.getSetStrVar("QuickSelect", cbViewSpecific.Checked, "ViewSpecific", mode, "false", False, Nothing)
        If Not shortLoad Then
            Utils.getSetStrVar("QuickSelect", tbSetName.Text, "SetName", mode, "TempAR", False, Nothing)
            Utils.getSetStrVar("QuickSelect", rbAnd.Checked, "And", mode, "false", False, Nothing)
            Utils.getSetStrVar("QuickSelect", rbOR.Checked, "Or", mode, "true", False, Nothing)
            Utils.getSetStrVar("QuickSelect", cbSaveSet.Checked, "SaveSet", mode, "false", False, Nothing)
            Utils.getSetStrVar("QuickSelect", cbIsolate.Checked, "Isolate", mode, "false", False, Nothing)
            Utils.getSetStrVar("QuickSelect", comboGroup.Text, "Group", mode, "Category", False, Nothing)
            ' The stored check list is only read when loading.
            If Not mode Then
                Dim checkList As String = ""
                Utils.getSetStrVar("QuickSelect", checkList, "CheckList", mode, "", False, Nothing)
                If Not String.IsNullOrWhiteSpace(checkList) Then Utils.stringToArrayNoTrim(checkList, False, "}", "{", -1, -1)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Walks up the parent chain from nn, expanding each ancestor so that nn becomes visible.
    ''' </summary>
    Private Sub expandNodesAbove(ByRef nn As TreeNode)
        Dim n As TreeNode = nn
        Do
            If n.Parent Is Nothing Then
                Exit Do
            Else
                n.Parent.Expand()
                n = n.Parent
            End If
        Loop
    End Sub

    ''' <summary>
    ''' The handler is detached during the reload so any change made while reloading does not start
    ''' a second reload; the flag is saved before loadNodes reads it.
    ''' </summary>
    Private Sub cbViewSpecific_CheckedChanged(sender As Object, e As EventArgs)
        RemoveHandler cbViewSpecific.CheckedChanged, AddressOf cbViewSpecific_CheckedChanged
        setvars(True, True)
        loadNodes()
        AddHandler cbViewSpecific.CheckedChanged, AddressOf cbViewSpecific_CheckedChanged
    End Sub

    '############ PROTECTED REGION #############################################
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        ' The external event is disposed and both references cleared, then all settings are saved.
        m_QSExEvent.Dispose()
        m_QSExEvent = Nothing
        m_QSHandler = Nothing
        setvars(True) 'save parameters to the userinput file
    End Sub

#Region "QSExtensionBaseCode"
    ''' <summary>
    ''' ExternaEvent instance used to communicate between the modeless dialog and the application.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_QSExEvent As ExternalEvent

    ''' <summary>
    ''' Holder of variables being used to pass data between the modeless dialog and the application.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_QSHandler As QSRequestHandler
    ''' <summary>
    ''' Pass a Request to make to the modeless dialog using the ExternaEvent instance
    ''' </summary>
    ''' <param name="request"></param>
    ''' <remarks></remarks>
    Private Sub QSMakeRequest(ByVal request As String)
        ' Passing data to the application
        m_QSHandler.qsRequest.make(request)

        ' Calling Raise of the ExternalEvent
        m_QSExEvent.Raise()
        ' After raising the event the form disables its controls until WakeUp re-enables them.
        DozeOff()
    End Sub

    ''' <summary>
    ''' Do not allow the user to make a request when other one is being handled.
    ''' </summary>
    ''' <param name="status"></param>
    ''' <remarks></remarks>
    Private Sub QSEnableCommands(ByVal status As Boolean)
        ' Enables or disables every top-level control; when disabling, cmdSelect is turned back on
        ' afterwards.
        For Each ctrl As System.Windows.Forms.Control In Controls
            ctrl.Enabled = status
        Next
        If status = False Then cmdSelect.Enabled = True
    End Sub
#End Region


    Private Sub DozeOff()
        QSEnableCommands(False)
    End Sub
    Public Sub WakeUp()
        QSEnableCommands(True)
    End Sub


    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        ' Settings are saved and a "Cancel" request is sent before Command.killQSform is called.
        setvars(True)
        QSMakeRequest("Cancel")
        Command.killQSform()
    End Sub


    Private Sub FindForm_ResizeBegin(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        'record if the form is being maximised or not so that
        'forms can revert back to their original size
        oWidth = Me.Width
        oHeight = Me.Height
    End Sub

    Private Sub quickSelectForm_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        ' Keeps the tree filling the form with fixed margins and pins both buttons 70 pixels above
        ' the bottom edge. For a 600-pixel-high form with the tree at Y 40, the tree is 480 high.
        tv.Height = Me.Height - tv.Location.Y - 80
        tv.Width = Me.Width - 43
        cmdCancel.Location = New System.Drawing.Point(cmdCancel.Location.X, Me.Height - 70)
        cmdSelect.Location = New System.Drawing.Point(cmdSelect.Location.X, Me.Height - 70)

    End Sub
    Private Sub comboGroup_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' The handler is detached while reloading so a change made during the reload does not
        ' start another one; the chosen grouping is then saved.
        RemoveHandler comboGroup.SelectedIndexChanged, AddressOf comboGroup_SelectedIndexChanged
        loadNodes()
        getSelMode(comboGroup.Text)
        setvars(True)
        AddHandler comboGroup.SelectedIndexChanged, AddressOf comboGroup_SelectedIndexChanged

    End Sub
    Private Sub CMSUncheckAll_Click(sender As Object, e As EventArgs) Handles CMSUncheckAll.Click
        ' Clears isChecked on the checked objects only; the tree is not refreshed here.
        Dim itemColl As System.Collections.ArrayList = tv.CheckedObjects
        For Each i As myItem In itemColl
            i.isChecked = False
        Next
    End Sub

    Private Sub CMSCollapseAll_Click(sender As Object, e As EventArgs) Handles CMSCollapseAll.Click
        ' mCollapseAll is set after collapsing.
        tv.CollapseAll()
        mCollapseAll = True
    End Sub

    Private Sub CMSExpandAll_Click(sender As Object, e As EventArgs) Handles CMSExpandAll.Click
        ' The flag is set around ExpandAll so the first tv_Expanding call builds every root's
        ' children.
        mExpandAll = True
        tv.ExpandAll()
        mExpandAll = False
    End Sub

    Private Sub ExpandBranchToolStripMenuItem_Click(sender As Object, e As EventArgs)
        Dim mObj As Object = tv.SelectedObject
        Dim mItem As myItem = TryCast(mObj, myItem)
        If mItem Is Nothing Then Exit Sub
    End Sub

    ''' <summary>
    ''' Categories with their instance ids, rebuilt by loadNodes for the category groupings and used
    ''' there as the source of the root items.
    ''' </summary>
    Public catAndIds As List(Of myCatandIDS) = New List(Of myCatandIDS)
End Class
