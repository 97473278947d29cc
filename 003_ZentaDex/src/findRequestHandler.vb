' Handles requests from a find form through Revit's external event mechanism, so that document
' changes run where the API allows them. Execute takes the pending request text, splits it into a
' table whose first row names the action, and then saves favourites, deletes the listed elements,
' places or selects them, or closes the form. processItem does the work for one element id: it
' resolves the element, then deletes it, navigates to it, or starts placing a similar item,
' depending on its kind and category. The shared find functions search the active document by
' class and append rows shaped "label{kind{id" to the caller's list. Those rows carry the id that
' later reaches processItem. The shared fields doc, mdoc and ignoreCase are common state: Execute
' and processItem overwrite doc and mdoc, and compareStrings reads ignoreCase.
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture

Public Class findRequestHandler
    Implements IExternalEventHandler
    ''' <summary>
    ''' Shared UI document. It is set at the start of Execute and replaced by processItem whenever
    ''' processItem is given a UIDocument, so it follows the last document that was processed.
    ''' </summary>
    Public Shared mdoc As UIDocument
    ''' <summary>
    ''' Shared document, replaced together with mdoc. The delete path, getsetMat in
    ''' findHostObjectTypes, ArTypeCollector and the floor creation in AddHostObject all read this
    ''' field rather than MYactiveDoc.doc.
    ''' </summary>
    Public Shared doc As Document
    Public Shared commandData As ExternalCommandData
    Public Shared favFile As String
    ''' <summary>
    ''' The "{" character separates fields in the result rows that the find functions build and in
    ''' the log text that processItem returns.
    ''' </summary>
    Public Const splitChar = "{"
    ''' <summary>
    ''' Read by compareStrings and passed on to findParValue. When it is set, findViews,
    ''' findFamsInstance, findHostObjectTypes and findHostObjects also lower-case the search text
    ''' before they compare.
    ''' </summary>
    Public Shared ignoreCase As Boolean
    ' The value of the latest request to run in the next Idling event
    Dim m_findRequest As findRequest
    Public Sub New()
        ' Create the request instance for this handler
        m_findRequest = New findRequest()
    End Sub
    ''' <summary>
    ''' Access property for the latest request to run in the next Idling event
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property findRequest() As findRequest
        Get
            ' Returns the single instance created in the constructor. Execute reads the pending
            ' request from it through Take.
            Return m_findRequest
        End Get
    End Property
    ''' <summary>
    ''' Runs when Revit raises the external event. It reads the request, turns it into a table of
    ''' fields, and performs the action named in row 0, column 0. Whatever the outcome, the Finally
    ''' block then wakes the find form.
    ''' </summary>
    Public Sub Execute(ByVal app As UIApplication) Implements IExternalEventHandler.Execute
        ' Called before MYactiveDoc and MYactiveUIDoc are read below.
        myDocInit(app)
        Try
            doc = MYactiveDoc.doc
            mdoc = MYactiveUIDoc.uidoc
            Dim indata As String()
            ' Splits the request into rows and columns using "}" and "{". Row 0 is a header:
            ' column 0 holds the action and column 1 holds a flag. Rows 1 and after each describe
            ' one item, and column 2 of each item row holds the element id text.
            Dim flds As String(,) = stringToArray(Me.findRequest.Take, False, "}", "{", -1, -1)
            ' The header flag becomes keepData. Only DoubleClick uses it, passing it to
            ' processItem as selectMode.
            Dim keepData As Boolean = flds(0, 1)
            Select Case flds(0, 0)
                Case "Favourites"
                    ' x is the index of the last row, so there are x item rows after the header. y
                    ' is the index of the last column.
                    Dim x As Integer = flds.GetUpperBound(0)
                    Dim y As Integer = flds.GetUpperBound(1)
                    ' Makes room for one output line per item row. When the request has only a
                    ' header, x is 0, the array is empty, and the loop below does nothing.
                    ReDim indata(x - 1)
                    For i = 1 To x
                        Dim AA As String = ""
                        For j = 0 To y
                            ' Joins every column of the row with "|" and leaves a trailing "|".
                            AA &= flds(i, j) & "|"
                        Next
                        ' Removes the trailing separator. For example, the columns "A", "B" and
                        ' "C" give "A|B|C|", which is cut to "A|B|C".
                        indata(i - 1) = Left(AA, AA.Length - 1)
                    Next
                    ' Writes the favourite lines to the file that favfilename names for the active
                    ' document.
                    Utils.textFileWrite(favfilename(MYactiveDoc.doc), indata, True, True, False, False)

                Case "Delete"
                    Dim DeleteLog As String = ""
                    ' The group wraps the separate Transaction that processItem opens for each
                    ' deleted element. The group is committed only after every row has been
                    ' handled.
                    Dim tg As New TransactionGroup(MYactiveDoc.doc, "Delete Items")
                    tg.Start()

                    For i = 1 To flds.GetUpperBound(0)
                        ' Passes delete = True and the id text from column 2. Each call returns a
                        ' log fragment such as "Deleted{name}", and the fragments are concatenated
                        ' for the log box.
                        DeleteLog &= processItem(flds(i, 2), MYactiveUIDoc.uidoc, True)
                    Next
                    tg.Commit()
                    ' Shows the accumulated deletion log, using "{" and "}" as the separators in
                    ' the log text.
                    advancedErrorlogbox(DeleteLog, "Deletion log", "OK", "{", "}", "Inf {Inf 2{Inf 3", False, Nothing, False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
                Case "DoubleClick"
                    Dim PlacementLog As String = ""
                    For i = 1 To flds.GetUpperBound(0)
                        ' When keepData is True, a Family is opened instead of being swapped for a
                        ' picked type, and views or elements are navigated to instead of being
                        ' placed.
                        PlacementLog &= processItem(flds(i, 2), MYactiveUIDoc.uidoc, False, keepData)
                    Next
                    advancedErrorlogbox(PlacementLog, "Placement log", "OK", "{", "}", "Inf {Inf 2{Inf 3", False, Nothing, False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
                Case "Cancel"
                    ' The Cancel action only closes the form. The Finally block below still runs
                    ' afterwards.
                    Command.killFindform()
            End Select
        Finally
            'The Finally block always runs, even when a Return occurs inside the Try block,
            'so the find form is always woken up.
            Command.WakeUpfindform()
        End Try
    End Sub

    ''' <summary>
    ''' Revit uses this text to identify the handler.
    ''' </summary>
    Public Function GetName() As String Implements IExternalEventHandler.GetName
        Return "ZentaDex FindForm request Handler"
    End Function

    ''' <summary>
    ''' Delegates matching to dgAddFilters.compareVals and passes the shared ignoreCase flag as the
    ''' third argument. The actual matching rule is defined in compareVals.
    ''' </summary>
    Public Shared Function compareStrings(ByVal findin As String, ByVal find As String) As Boolean
        If ignoreCase Then
            Return dgAddFilters.compareVals(findin, find, True)
        Else
            Return dgAddFilters.compareVals(findin, find, False)
        End If
    End Function
    ''' <summary>
    ''' Resolves the id text, then takes one path. With delete set, it deletes the element in its
    ''' own transaction. Otherwise it either places a similar item or type, or navigates to or
    ''' selects the element. It returns log text: an empty string means success or nothing to
    ''' report, and other text describes the outcome.
    ''' </summary>
    Public Shared Function processItem(ByVal eid As String, Optional ByVal LocalMDoc As UIDocument = Nothing, Optional ByVal delete As Boolean = False, Optional ByVal selectMode As Boolean = False) As String
        Dim log As String = ""
        ' Redirects the shared doc and mdoc to the supplied document. LocalMDoc is also used
        ' directly below, so when it is Nothing the GetElement call throws and the caught message
        ' is returned.
        If LocalMDoc IsNot Nothing Then
            doc = LocalMDoc.Document
            mdoc = LocalMDoc
        End If
        Dim didFail As Boolean = False
        ' Quotes are stripped from the id text, and only the first id that myStringToFirstID finds
        ' in it is used to look up the element.
        Dim ele2ID As ElementId = myStringToFirstID(stripQuote(eid), didFail)
        Dim idList As List(Of ElementId) = myStringToIDList(stripQuote(eid))
        Dim ele2 As Autodesk.Revit.DB.Element
        Try
            ' GetElement gives Nothing for an id that no longer exists. That case is reported by
            ' the delete path below.
            ele2 = LocalMDoc.Document.GetElement(ele2ID)
        Catch ex As Exception
            ' Log entries put the item text before "{" and the detail after it, ending with "}".
            log &= "Failed setting element ID {" & ex.Message & "}"
            Return log
        End Try

        If delete Then
            If ele2 Is Nothing Then
                ' An id whose element is gone yields a failure entry that uses the raw id text,
                ' because no name is available.
                log &= "FAILED Deletion: " & eid & "{Element no longer exists}"
                Return log
            End If
            ' Each deletion has its own transaction. In the Delete action this transaction sits
            ' inside Execute's TransactionGroup.
            Dim trans As New Autodesk.Revit.DB.Transaction(MYactiveDoc.doc, "Delete")
            trans.Start()

            ' The name is read before the delete because the element cannot be queried once it has
            ' been removed.
            Dim eleName As String = ele2.Name
            Try
                Dim idList2 As List(Of Autodesk.Revit.DB.ElementId) = doc.Delete(ele2ID).ToList
                trans.Commit()
                ' transStop runs only after a successful commit.
                transStop()
                log &= "Deleted{" & eleName & "}"
                Return log
            Catch ex As Exception
                ' The transaction is committed in the failure path too, so it is not left started
                ' when the method returns.
                trans.Commit()
                log &= "FAILED Deletion: " & eleName & "{" & ex.Message & "}"
                Return log
            End Try
        End If

        'Check for Family or Family Type (preferring type)
        Try
            ' When not in select mode, a Family is replaced by one of its types. The type names
            ' are listed one per line in a pick list, and the first type whose name equals the
            ' choice becomes ele2. A cancelled pick (Nothing) ends the call with an empty log. Any
            ' exception leaves ele2 unchanged.
            If Not selectMode Then
                If ele2.GetType.Name = "Family" Then
                    Dim fam As Autodesk.Revit.DB.Family = ele2
                    Dim famTypString As String = ""
                    For Each fs As FamilySymbol In getFamilySymbolSet(fam)
                        famTypString &= fs.Name & vbCrLf
                    Next
                    Dim fsName As String = mypickList(famTypString)
                    If fsName Is Nothing Then
                        Return log
                    Else
                        For Each fs As FamilySymbol In getFamilySymbolSet(fam)
                            If fs.Name = fsName Then
                                ele2 = fs
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        ' Exactly one of these casts can succeed. Both feed the selectMode value computed next.
        Dim fams As FamilyInstance = TryCast(ele2, FamilyInstance)
        Dim hObj As HostObject = TryCast(ele2, HostObject)
        ' selectMode is reassigned here. The value passed in only decides, above, whether a Family
        ' is swapped for a picked type. From here on it is True only for family instances, host
        ' objects, and families kept in select mode.
        selectMode = (fams IsNot Nothing) Or (hObj IsNot Nothing) Or (selectMode And TypeOf ele2 Is Autodesk.Revit.DB.Family)
        ' Elements with a category, and Families in select mode, take this branch. Uncategorized
        ' elements outside select mode fall to the type-placement branch. Anything else gets the
        ' "Unable to select" message.
        If ele2.Category IsNot Nothing Or (selectMode And ele2.GetType.ToString.ToLower.Equals("autodesk.revit.db.family")) Then
            If Not selectMode Then
                ' The category's display name text chooses the action, so each Case string must
                ' equal the name that Revit reports.
                Select Case ele2.Category.Name
                    Case "Rooms"
                        Dim r1 As Room = ele2
                        ' A room whose Perimeter is 0 is treated as unplaced and gets a message
                        ' instead of a zoom.
                        If r1.Perimeter = 0 Then
                            Return "Room has not yet been placed."
                        Else
                            zoomToElementsNew(New List(Of ElementId) From {ele2.Id})
                        End If
                    Case "Text Notes"
                        Dim tn2 As TextNote = ele2
                        ' Exit Function returns the implicit function value, which is Nothing
                        ' here. The callers' &= adds Nothing as an empty string.
                        If ele2.OwnerViewId Is Nothing Then
                            Exit Function
                        Else

                            ' Makes the note's owner view active, then looks for the matching
                            ' UIView among the open views, because zooming is a UIView operation.
                            Dim v As View = MYactiveDoc.doc.GetElement(ele2.OwnerViewId)
                            LocalMDoc.ActiveView = v
                            Dim views As List(Of UIView) = LocalMDoc.GetOpenUIViews
                            Dim uiVSave As UIView = Nothing
                            For Each item As UIView In views
                                If item.ViewId = v.Id Then
                                    uiVSave = item
                                    Exit For
                                End If
                            Next
                            Dim bb As BoundingBoxXYZ = ele2.get_BoundingBox(v)
                            ' The bounding box is taken in the owner view and flattened to Z = 0.
                            ' growBox then adjusts the two corners before the rectangle is zoomed
                            ' to.
                            Dim p1 As New XYZ(bb.Min.X, bb.Min.Y, 0)
                            Dim p2 As New XYZ(bb.Max.X, bb.Max.Y, 0)
                            growBox(p1, p2)
                            uiVSave.ZoomAndCenterRectangle(p1, p2)
                            ' The selection is cleared first and then set to just this note,
                            ' before the view is refreshed.
                            LocalMDoc.Selection.SetElementIds(New List(Of ElementId))
                            LocalMDoc.Selection.SetElementIds(elementAsElementIDCollection(ele2))
                            LocalMDoc.RefreshActiveView()
                        End If

                    Case "Walls"

                        ' The element's name is passed to AddWall, which looks for a wall type
                        ' with exactly that name.
                        AddWall(ele2.Name, LocalMDoc)
                        Return ""
                    Case "Views", "Sheets"
                        Try
                            ' Assigning ActiveView switches Revit to this view or sheet. A failure
                            ' is swallowed and reported as success with an empty string.
                            LocalMDoc.ActiveView = ele2
                            Dim v2 As View = TryCast(ele2, View)
                            If v2 IsNot Nothing Then
                                myZoomFit(v2)
                                Return ""
                            End If
                            Return ""
                        Catch ex As Exception
                            Return ""
                        End Try
                    Case "Ceilings", "Floors", "Roofs"
                        ' This point is reached only when ele2 is neither a FamilyInstance nor a
                        ' HostObject, because those set selectMode. Here ele2 is therefore
                        ' normally a type, such as a floor or roof type, and is handed to
                        ' AddHostObject.
                        AddHostObject(ele2)
                        Return ""
                    Case "Detail Items"
                        Try
                            ' A placeable family type is posted for placement. Posting only queues
                            ' the placement command, and Revit starts it after this external event
                            ' returns.
                            If TypeOf ele2 Is FamilySymbol Then
                                If LocalMDoc.CanPlaceElementType(ele2) Then
                                    LocalMDoc.PostRequestForElementTypePlacement(ele2)
                                    Return ""
                                Else
                                    Return "Unable to place this type of element on the active view"
                                End If
                            ElseIf TypeOf ele2 Is FamilyInstance Then
                                Dim fami As FamilyInstance = ele2
                                Dim fs As FamilySymbol = fami.Symbol
                                If LocalMDoc.CanPlaceElementType(fs) Then
                                    LocalMDoc.PostRequestForElementTypePlacement(fs)
                                    Return ""
                                Else
                                    Return "Unable to place this type of element on the active view"
                                End If
                            Else
                                ' Other detail items, such as filled region types, go to
                                ' AddFillRegion. If ele2 cannot convert to its parameter type, the
                                ' exception is swallowed by the empty Catch, and the method falls
                                ' through to return the log.
                                AddFillRegion(ele2)
                                Return ""
                            End If
                        Catch ex As Exception

                        End Try

                    ' Categories without a case use the same type rules. Other elements are
                    ' selected on their own, and the "CS" key sequence is sent, which the failure
                    ' text ties to creating a similar item.
                    Case Else

                        Try
                            If TypeOf ele2 Is FamilySymbol Then
                                If LocalMDoc.CanPlaceElementType(ele2) Then
                                    LocalMDoc.PostRequestForElementTypePlacement(ele2)
                                    Return ""
                                Else
                                    Return "Unable to place this type of element on the active view"
                                End If
                            ElseIf TypeOf ele2 Is FamilyInstance Then
                                Dim fami As FamilyInstance = ele2
                                Dim fs As FamilySymbol = fami.Symbol
                                If LocalMDoc.CanPlaceElementType(fs) Then
                                    LocalMDoc.PostRequestForElementTypePlacement(fs)
                                    Return ""
                                Else
                                    Return "Unable to place this type of element on the active view"
                                End If
                            Else

                                LocalMDoc.Selection.SetElementIds(New List(Of ElementId))
                                LocalMDoc.Selection.SetElementIds(elementAsElementIDCollection(ele2))
                                ' An empty selection after SetElementIds means the element could
                                ' not be selected, so the "create similar" step is skipped and
                                ' reported.
                                If LocalMDoc.Selection.GetElementIds.Count > 0 Then
                                    Press.Keys("CS")
                                    Return ""
                                Else
                                    Return "Unable to create similar item{" & wrapA(ele2.Category.Name) & "}"
                                End If
                            End If
                        Catch ex As Exception
                            Return "Operation failed for{" & ele2.Category.Name & "{" & ex.Message & "}Check that you would normally be able to place this item in this view"
                        End Try
                End Select
            Else
                ' In select mode, a Family is opened for editing through openFamily rather than
                ' placed.
                Dim fam As Autodesk.Revit.DB.Family = TryCast(ele2, Autodesk.Revit.DB.Family)
                If fam IsNot Nothing Then
                    openFamily(fam)
                Else
                    Select Case ele2.Category.Name
                        ' Views and sheets are simply made active. Any failure is reported as an
                        ' empty string.
                        Case "Views", "Sheets"
                            Try
                                LocalMDoc.ActiveView = ele2
                                Return ""
                            Catch ex As Exception
                                Return ""
                            End Try
                        Case Else
                            ' setActiveView runs first. Elements owned by a view, such as
                            ' annotations, then open their owner view, and model elements are
                            ' zoomed to using every id parsed from eid.
                            setActiveView()
                            Dim idlist2 As List(Of ElementId) = myStringToIDList(eid)
                            If Not ele2.OwnerViewId.Equals(Autodesk.Revit.DB.ElementId.InvalidElementId) Then
                                openView(ele2.OwnerViewId)
                            Else
                                zoomToElementsNew(idlist2)
                            End If
                    End Select
                End If
            End If
            'Check for Type&Place
        ElseIf Not selectMode Then
            ' Uncategorized elements are placed through their element type. A type is used as it
            ' is, and an instance is resolved to its type through GetTypeId.
            Dim elt As ElementType = TryCast(ele2, ElementType)
            If elt Is Nothing Then
                elt = LocalMDoc.Document.GetElement(ele2.GetTypeId())
            End If
            Try
                If LocalMDoc.CanPlaceElementType(elt) Then
                    LocalMDoc.PostRequestForElementTypePlacement(elt)
                    Return ""
                Else
                    Return "Unable to place this type of element on the active view"

                End If
            Catch ex As Exception
                ' If the first attempt throws, the type is resolved again through GetTypeId and
                ' placement is retried. A second failure returns a message naming the element's
                ' class.
                Try
                    elt = LocalMDoc.Document.GetElement(ele2.GetTypeId())
                    If LocalMDoc.CanPlaceElementType(elt) Then
                        LocalMDoc.PostRequestForElementTypePlacement(elt)
                        Return ""
                    Else
                        Return "Unable to place this type of element on the active view"
                    End If
                Catch extwo As Exception
                    Return "Unable to handle items of{" & ele2.GetType.Name & "{at this time}"
                End Try
            End Try
        Else
            ' Select mode cannot act on uncategorized elements other than Families, so the class
            ' name is reported instead.
            Return "Unable to select items of {" & ele2.GetType.Name & "{at this time}"
        End If
        Return log
    End Function

    ''' <summary>
    ''' Searches every View. Sheets match on their number or name, and other views match on their
    ''' name, excluding drafting views and marking templates. Rows are "text{ViewType{id". With
    ''' incPars, a parameter-value match adds a second row, so one view can appear twice. The
    ''' function returns mlist when it found anything and Nothing otherwise, but mlist is changed in
    ''' place either way.
    ''' </summary>
    Public Shared Function findViews(ByVal vName As String, ByRef mlist As List(Of String), ByVal incPars As Boolean, Optional ByVal specPar As String = "")
        Dim filter As ElementClassFilter = New ElementClassFilter(GetType(View))
        Dim collect As FilteredElementCollector = New FilteredElementCollector(MYactiveDoc.doc)
        collect.WherePasses(filter)
        Dim collection As ICollection(Of Autodesk.Revit.DB.Element) = collect.ToElements()
        Dim countFound As Integer = 0
        If ignoreCase Then
            vName = vName.ToLower
        End If
        For Each ele In collection
            Dim v = TryCast(ele, View)
            ' From here on, an error in any statement moves to the next statement instead of
            ' ending the search, so a failing view does not stop the loop.
            On Error Resume Next
            If TypeOf v Is ViewSheet Then
                Dim vS As ViewSheet = v
                ' A sheet's row starts "number - name", so the sheet number appears in the result
                ' text.
                If compareStrings(vS.SheetNumber, vName) Or compareStrings(vS.Name, vName) Then
                    mlist.Add(vS.SheetNumber & " - " & vS.Name & "{" & v.ViewType.ToString & "{" & vS.Id.ToString)
                    countFound += 1
                End If
            Else
                ' Drafting views are excluded from name matches here, but they can still be listed
                ' through the parameter search below.
                If compareStrings(v.Name, vName) And v.ViewType <> ViewType.DraftingView Then
                    If Not v.IsTemplate Then
                        mlist.Add(v.Name & "{" & v.ViewType.ToString & "{" & v.Id.ToString)
                    Else
                        mlist.Add(v.Name & "{Template:" & v.ViewType.ToString & "{" & v.Id.ToString)
                    End If
                    countFound += 1
                End If
            End If
            If incPars Then
                Dim val As String = findParValue(v.Parameters, vName, ignoreCase, specPar, v)
                If Not String.IsNullOrWhiteSpace(val) Then
                    Dim item As String = v.Name & "{" & v.ViewType.ToString & ":Param Value Match - " & val & "{" & v.Id.ToString
                    mlist.Add(item)
                    countFound += 1
                End If
            End If
        Next
        If countFound > 0 Then
            Return mlist
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' The SpatialElement filter also returns non-room spatial elements, and the TryCast below
    ''' keeps only Room objects. Rooms match on name or number. With incPars, a parameter match adds
    ''' a separate row, so one room can be listed twice. The function returns mlist when something
    ''' was found and Nothing otherwise.
    ''' </summary>
    Public Shared Function findRooms(ByVal vName As String, ByRef mlist As List(Of String), Optional ByVal incPars As Boolean = False, Optional ByVal specPar As String = "")
        Dim filter As ElementClassFilter = New ElementClassFilter(GetType(SpatialElement))
        Dim collect As FilteredElementCollector = New FilteredElementCollector(MYactiveDoc.doc)
        collect.WherePasses(filter)
        Dim collection As ICollection(Of Autodesk.Revit.DB.Element) = collect.ToElements()
        Dim countFound As Integer = 0
        Dim r1 As Room = Nothing
        For Each element In collection
            r1 = TryCast(element, Room)
            If r1 Is Nothing Then

            Else
                Dim vName1 As String = element.Name
                If compareStrings(vName1, vName) Or compareStrings(r1.Number, vName) Then
                    ' Rows are "name{Room{id", and the id is the part that processItem later
                    ' resolves.
                    mlist.Add(r1.Name & "{Room{" & r1.Id.ToString)
                    countFound += 1
                End If
                If incPars Then
                    If incPars Then
                        Dim val As String = findParValue(r1.Parameters, vName, ignoreCase, specPar, r1)
                        If Not String.IsNullOrWhiteSpace(val) Then
                            Dim item As String = r1.Name & "{Room:Param Value Match - " & val & "{" & r1.Id.ToString
                            mlist.Add(item)
                            countFound += 1
                        End If
                    End If
                End If
            End If
        Next
        If countFound > 0 Then
            Return mlist
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' A single OR filter gathers text notes and dimensions together, and the collection is then
    ''' walked twice: once for notes and once for dimensions. Notes match on their text. The
    ''' parameter search runs only for notes whose text did not match.
    ''' </summary>
    Public Shared Function findNotes(ByVal vName As String, ByRef mlist As List(Of String), Optional ByVal incPars As Boolean = False)
        Dim filterN As ElementClassFilter = New ElementClassFilter(GetType(TextNote))
        Dim filterD As ElementClassFilter = New ElementClassFilter(GetType(Dimension))
        Dim filters As LogicalOrFilter = New LogicalOrFilter(filterN, filterD)
        Dim collect As FilteredElementCollector = New FilteredElementCollector(MYactiveDoc.doc)
        collect.WherePasses(filters)
        Dim collection As ICollection(Of Autodesk.Revit.DB.Element) = collect.ToElements()
        Dim countFound As Integer = 0
        Dim t As TextNote = Nothing
        For Each element In collection
            t = TryCast(element, TextNote)
            If t Is Nothing Then

            Else
                If compareStrings(t.Text, vName) Then
                    mlist.Add(t.Text & "{Text Note{" & t.Id.ToString)
                    countFound += 1
                ElseIf incPars Then
                    If incPars Then
                        Dim val As String = findParValue(t.Parameters, vName, ignoreCase, "", Nothing)
                        If Not String.IsNullOrWhiteSpace(val) Then
                            Dim item As String = t.Name & "{Text Note:Param Value Match - " & val & "{" & t.Id.ToString
                            mlist.Add(item)
                            countFound += 1
                        End If
                    End If
                End If
            End If
        Next
        Dim d As Dimension = Nothing
        Dim dList As SortedList(Of String, Dimension) = New SortedList(Of String, Dimension)
        For Each element In collection
            d = TryCast(element, Dimension)
            If d Is Nothing Then

            Else
                ' Dimensions match on the name of their type, not on their displayed value.
                Dim name As String = MYactiveDoc.doc.GetElement(d.GetTypeId).Name
                ' dList is keyed by type id, so only the first matching dimension of each type is
                ' listed by name. For example, with two dimensions of one matching type, the first
                ' is listed, and the second goes on to the parameter search when incPars is set.
                If compareStrings(name, vName) AndAlso Not dList.ContainsKey(d.GetTypeId.ToString) Then
                    dList.Add(d.GetTypeId.ToString, d)
                    mlist.Add(name & "{Dimension{" & d.Id.ToString)
                    countFound += 1
                ElseIf incPars Then
                    Dim val As String = findParValue(d.Parameters, vName, ignoreCase, "", Nothing)
                    If Not String.IsNullOrWhiteSpace(val) Then
                        Dim item As String = name & "{Dimension:Param Value Match - " & val & "{" & d.Id.ToString
                        mlist.Add(item)
                        countFound += 1
                    End If
                End If
            End If
        Next
        If countFound > 0 Then
            Return mlist
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Collects every FamilyInstance and keeps at most one result per "Family:Type" pair in a
    ''' SortedList, so the first instance of each pair wins. Afterwards the list is emitted in key
    ''' order. The results reach the caller only through mlist, because the function has no Return
    ''' statement.
    ''' </summary>
    Public Shared Function findFamsInstance(ByVal vName As String, ByRef mlist As List(Of String), Optional ByVal ParName As String = "", Optional ByVal incPars As Boolean = False, Optional ByVal specPar As String = "")
        Dim fams As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).OfClass(GetType(FamilyInstance)).ToElements
        If ignoreCase Then
            vName = vName.ToLower
        End If
        Dim fam2 As FamilyInstance
        Dim sl As New SortedList
        Dim doParam As Boolean = Not String.IsNullOrEmpty(ParName)
        Dim form As New ProgressForm
        form.HelpButton = True
        form.pBar.Minimum = 0
        form.pBar.Maximum = fams.Count
        form.pBar.Step = 1
        myBringToFront(form)
        form.label.Text = "Searching Family Instances"
        form.Text = "Gathering Parameter Values"

        Try
            If fams.Count > 0 Then
                Dim ct As Integer = 0
                ' The progress form is shown only for large searches: more than 2000 instances, or
                ' more than 1000 when incPars is set. For example, 1500 instances show the form
                ' only when incPars is set.
                Dim opt As Boolean = (incPars And (fams.Count > 1000)) Or (fams.Count > 2000)
                If opt Then
                    form.Show()
                End If
                For Each fam In fams
                    fam2 = fam
                    If opt Then
                        form.pBar.PerformStep()
                        If ct > 0 Then
                            form.Text = "Gathering Parameter Values - Found " & ct & " items"
                        End If
                        ' DoEvents lets the progress form process input, which is how the Abort
                        ' flag can change during the loop. Setting Abort jumps straight to the
                        ' cleanup.
                        System.Windows.Forms.Application.DoEvents()
                        If Abort Then
                            GoTo jmp2
                        End If
                    End If
                    ' A match on the instance or family name records the pair and skips the
                    ' parameter checks through Continue For. A pair that is already recorded falls
                    ' through, but the checks below skip duplicate pairs too.
                    If compareStrings(fam.Name, vName) OrElse compareStrings(fam2.Symbol.Family.Name, vName) Then
                        Dim item As String = fam2.Symbol.Family.Name & ":" & fam.Name
                        If Not sl.Contains(item) Then
                            sl.Add(item, (item & ":" & fam.Id.ToString))
                            ct += 1
                            Continue For
                        End If
                    End If
                    If doParam Then
                        ' Only parameters with the name given in ParName are checked. The first
                        ' non-empty value that matches records the pair.
                        Dim fparams As List(Of Parameter) = fam.GetParameters(ParName)
                        For Each p1 As Parameter In fparams
                            Dim s As String = myParVal(p1)
                            If Not String.IsNullOrEmpty(s) Then
                                If compareStrings(s, vName) Then
                                    Dim item As String = fam2.Symbol.Family.Name & ":" & fam.Name
                                    If Not sl.Contains(item) Then
                                        sl.Add(item, (item & vbCrLf & "Parameter Value - " & p1.Definition.Name & "=" & s & ":" & fam.Id.ToString))
                                        ct += 1
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If
                    If incPars Then
                        ' Checks every parameter, not only ParName. For each instance, only the
                        ' first value that adds a new pair is recorded.
                        For Each p1 As Parameter In fam.Parameters
                            Dim s As String = myParVal(p1)
                            If Not String.IsNullOrEmpty(s) Then
                                If compareStrings(s, vName) Then
                                    Dim item As String = fam2.Symbol.Family.Name & ":" & fam.Name
                                    If Not sl.Contains(item) Then
                                        sl.Add(item, (item & vbCrLf & "Parameter Value - " & p1.Definition.Name & "=" & s & ":" & fam.Id.ToString))
                                        ct += 1
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
            ' An error is shown, and the code still continues to the cleanup, so any pairs already
            ' found are returned.
            MsgBox(ex.Message & ex.StackTrace)
        End Try
jmp2:
        form.Close()
        ' Closing the form and clearing Abort here means the next search starts without a pending
        ' abort.
        Abort = False
        Try
            For i As Integer = 0 To sl.Count - 1
                ' Each value is "Family:Type:id", or for parameter hits "Family:Type" & CRLF &
                ' "Parameter Value - Name=value:id". The text before the first ":" is the family,
                ' the text after the last ":" is the id, and the rest is the type (with any
                ' parameter text). For example, "Door:900 x 2100:12345" gives
                ' "Door", "900 x 2100" and "12345". Family names must not contain ":" for
                ' these three parts to line up.
                Dim out() As String = CStr(sl.GetByIndex(i)).Split(New Char() {":"c}, 2)
                Dim idPos As Integer = out(1).LastIndexOf(":")
                mlist.Add("Family Instance: " & out(0).Trim & "{Type Name: " & out(1).Substring(0, idPos).Trim & "{" & out(1).Substring(idPos + 1).Trim)
            Next
        Catch ex As Exception
            MsgBox(ex.Message & ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' Maps a lower-case keyword to a category filter. Text notes and filled regions are also
    ''' limited to elements owned by the active view of the shared doc. An unknown keyword shows a
    ''' message and returns the list, which has not been assigned at that point.
    ''' </summary>
    Public Shared Function ArTypeCollector(ByVal tName As String, ByVal eleOnly As Boolean) As IList(Of Autodesk.Revit.DB.Element)
        Dim aList As IList(Of Autodesk.Revit.DB.Element)
        Dim cats As ElementCategoryFilter
        Dim oViews As ElementOwnerViewFilter
        Dim filtered As String = ""
        ' Lower-casing makes the keyword case-insensitive, so "Doors" selects the same filter as
        ' "doors".
        tName = LCase(tName)
        Select Case tName

            Case "doors"
                cats = New ElementCategoryFilter(BuiltInCategory.OST_Doors)
            Case "walls"
                cats = New ElementCategoryFilter(BuiltInCategory.OST_Walls)
            Case "floors"
                cats = New ElementCategoryFilter(BuiltInCategory.OST_Floors)
            Case "textnote"
                cats = New ElementCategoryFilter(BuiltInCategory.OST_TextNotes)
                oViews = New ElementOwnerViewFilter(doc.ActiveView.Id)
                filtered = "textnote"
            Case "celings"
                cats = New ElementCategoryFilter(BuiltInCategory.OST_Ceilings)
            Case "filledregion"
                cats = New ElementCategoryFilter(BuiltInCategory.OST_FilledRegion)
                oViews = New ElementOwnerViewFilter(doc.ActiveView.Id)
                filtered = "filled"
            Case Else
                MsgBox("Unhandled type " & tName)
                Return aList
        End Select
        Dim procFilter As FilteredElementCollector = New FilteredElementCollector(MYactiveDoc.doc)
        ' With eleOnly, element types are excluded, and the owner-view filter is applied when one
        ' was set. Without eleOnly, types and instances of the category are both returned and the
        ' view limit is not used.
        If eleOnly Then
            If oViews IsNot Nothing Then
                aList = procFilter.WherePasses(cats).WherePasses(oViews).WhereElementIsNotElementType.ToElements
            Else
                aList = procFilter.WherePasses(cats).WhereElementIsNotElementType.ToElements
            End If
        Else
            aList = procFilter.WherePasses(cats).ToElements
        End If
        ' The loop walks backwards, so RemoveAt does not shift items that have not been checked
        ' yet.
        For i = aList.Count - 1 To 0 Step -1
            ' An item is removed only when both its name and its class name compare as matches
            ' with the filtered keyword.
            If compareStrings(aList.Item(i).Name, filtered) And compareStrings(aList.Item(i).GetType.Name, filtered) Then
                aList.RemoveAt(i)
            End If
        Next
        Return aList
    End Function
    ''' <summary>
    ''' Scans every FamilySymbol and returns the first one whose type name or family name, after
    ''' wrapA and lower-casing, equals the lower-cased famName. When nothing matches, the implicit
    ''' result is Nothing.
    ''' </summary>
    Public Shared Function setFamSym(ByVal famName As String) As FamilySymbol
        Dim FamSymFilter As ElementClassFilter = New ElementClassFilter(GetType(FamilySymbol))
        Dim collector2 As FilteredElementCollector = New FilteredElementCollector(MYactiveDoc.doc)
        collector2.WherePasses(FamSymFilter)
        Dim collection2 As ICollection(Of Autodesk.Revit.DB.Element) = collector2.ToElements()

        For Each ele2 In collection2
            Dim fs As FamilySymbol = ele2
            Dim pass As String = wrapA(fs.Name.ToLower, False, "{")
            Dim pass2 As String = wrapA(fs.Family.Name.ToLower, False, "{")
            If pass = famName.ToLower Or pass2 = famName.ToLower Then
                Return TryCast(ele2, FamilySymbol)
            End If
        Next
    End Function


    Public Shared Function setWallType(ByVal name As String) As Autodesk.Revit.DB.WallType
        Dim returnWt As Autodesk.Revit.DB.WallType = Nothing
        ' A leading double quote makes the name go through stripQuote. An empty name makes
        ' Chars(0) throw.
        If name.Chars(0) = """"c Then
            name = stripQuote(name)
        End If
        For Each wt As WallType In myGetWallTypes(MYactiveDoc.doc, False)
            ' Uses exact, case-sensitive equality, and returns the first wall type whose name
            ' matches, or Nothing.
            If wt.Name = name Then
                returnWt = wt
                Exit For
            End If
        Next
        Return returnWt
    End Function
    ''' <summary>
    ''' A type matches on its own name or on its family name. Otherwise, with incPars, the type's
    ''' parameters are searched first and then its family's parameters. Rows are
    ''' "Family:Type{Family:category{id", and the results reach the caller only through mlist.
    ''' </summary>
    Public Shared Function findFamilyTypes(ByVal vName As String, ByRef mlist As List(Of String), Optional ByVal incPars As Boolean = False, Optional ByVal specPar As String = "") As String
        Dim collect As FilteredElementCollector = New FilteredElementCollector(MYactiveDoc.doc)
        Dim collection As ICollection(Of Autodesk.Revit.DB.Element) = collect.OfClass(GetType(FamilySymbol)).ToElements()
        Dim countFound As Integer = 0
        For Each ele In collection
            Dim fam2 As FamilySymbol = ele
            If compareStrings(fam2.Name, vName) OrElse (fam2.Family IsNot Nothing AndAlso compareStrings(fam2.Family.Name, vName)) Then
                mlist.Add(fam2.Family.Name & ":" & fam2.Name & "{Family:" & fam2.Family.FamilyCategory.Name & "{" & fam2.Id.ToString)
                countFound += 1
            Else
                If incPars Then
                    Dim val As String = findParValue(fam2.Parameters, vName, ignoreCase, specPar, fam2)
                    If Not String.IsNullOrWhiteSpace(val) Then
                        Dim item As String = fam2.Family.Name & ":" & fam2.Name & "{Family:Param Value Match - " & val & "{" & fam2.Id.ToString
                        mlist.Add(item)
                        countFound += 1
                    Else
                        val = findParValue(fam2.Family.Parameters, vName, ignoreCase, specPar, fam2)
                        If Not String.IsNullOrWhiteSpace(val) Then
                            Dim item As String = fam2.Family.Name & ":" & fam2.Name & "{Family:Param Value Match - " & val & "{" & fam2.Id.ToString
                            mlist.Add(item)
                            countFound += 1
                        End If
                    End If
                End If
            End If

        Next
    End Function
    ''' <summary>
    ''' Returns True when the family's category is in the collection that allCatsBindable returns
    ''' for these arguments.
    ''' </summary>
    Public Shared Function chkLoadableFamily(ByVal fam As Autodesk.Revit.DB.Family) As Boolean
        Dim catSet As CategorySet = MYactiveDoc.doc.Application.Create.NewCategorySet
        If allCatsBindable(False, 3, False).Contains(fam.FamilyCategory) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Lists LineAndTextAttrSymbol types whose name matches. A type in "Detail Items" is labelled
    ''' "Filled Region", and other types show their class name. An uncategorized type gets an empty
    ''' category part, giving rows such as "name{ClassName:{id".
    ''' </summary>
    Public Shared Function findLineAndTextAttrSymbol(ByVal vName As String, ByRef mlist As List(Of String)) As String
        Dim FillTypeFilter As ElementClassFilter = New ElementClassFilter(GetType(LineAndTextAttrSymbol))
        Dim collect As FilteredElementCollector = New FilteredElementCollector(MYactiveDoc.doc)
        collect.WherePasses(FillTypeFilter)
        Dim collection As ICollection(Of Autodesk.Revit.DB.Element) = collect.ToElements()
        Dim ct As Integer = 0

        Dim catName As String
        Dim typename As String
        For Each ele In collection
            Dim et As ElementType = ele
            If compareStrings(et.Name, vName) Then
                If et.Category IsNot Nothing Then
                    catName = et.Category.Name
                Else
                    catName = ""
                End If
                If catName = "Detail Items" Then
                    typename = "Filled Region"
                Else
                    typename = et.GetType.Name
                End If
                mlist.Add(et.Name & "{" & typename & ":" & catName & "{" & et.Id.ToString)
                ct += 1
            End If
        Next
    End Function
    ''' <summary>
    ''' Lists fill pattern elements whose name matches, as "name{Drafting/Model FillPattern{id".
    ''' Results reach the caller only through mlist.
    ''' </summary>
    Public Shared Function findFillPattern(ByVal vName As String, ByRef mlist As List(Of String)) As String
        Dim FillTypeFilter As ElementClassFilter = New ElementClassFilter(GetType(FillPatternElement))
        Dim collect As FilteredElementCollector = New FilteredElementCollector(MYactiveDoc.doc)
        collect.WherePasses(FillTypeFilter)
        Dim collection As ICollection(Of Autodesk.Revit.DB.Element) = collect.ToElements()
        Dim ct As Integer = 0
        For Each ele In collection
            Dim fp As FillPatternElement = ele
            If compareStrings(fp.Name, vName) Then
                mlist.Add(fp.Name & "{Drafting/Model FillPattern{" & fp.Id.ToString)
                ct += 1
            End If
        Next
    End Function
    ''' <summary>
    ''' Searches the same LineAndTextAttrSymbol class as findLineAndTextAttrSymbol. Name matches are
    ''' labelled "Filled Region", and parameter matches are labelled "Annotation".
    ''' </summary>
    Public Shared Function findAnnotationElement(ByVal vName As String, ByRef mlist As List(Of String), Optional ByVal incPars As Boolean = False) As String
        Dim FillTypeFilter As ElementClassFilter = New ElementClassFilter(GetType(LineAndTextAttrSymbol))
        Dim collect As FilteredElementCollector = New FilteredElementCollector(MYactiveDoc.doc)
        collect.WherePasses(FillTypeFilter)
        Dim collection As ICollection(Of Element) = collect.ToElements()
        Dim ct As Integer = 0
        For Each ele In collection
            If compareStrings(ele.Name, vName) Then
                mlist.Add(ele.Name & "{Filled Region{" & ele.Id.ToString)
                ct += 1
            ElseIf incPars Then
                Dim val As String = findParValue(ele.Parameters, vName, ignoreCase, "", Nothing)
                If Not String.IsNullOrWhiteSpace(val) Then
                    Dim item As String = ele.Name & "{Annotation:Param Value Match - " & val & "{" & ele.Id.ToString
                    mlist.Add(item)
                    ct += 1
                End If
            End If

        Next
    End Function

    ''' <summary>
    ''' Searches HostObjAttributes types, such as wall, floor and roof types. The order is: a name
    ''' match, then a parameter match when incPars is set, then, when detailed is set, a scan of the
    ''' materials of the compound structure layers. A hit in an earlier step skips the later ones.
    ''' </summary>
    Public Shared Function findHostObjectTypes(ByVal vName As String, ByRef mlist As List(Of String), Optional ByVal detailed As Boolean = False, Optional ByVal incPars As Boolean = False, Optional ByVal specPar As String = "") As String
        Dim HostFilter As ElementClassFilter = New ElementClassFilter(GetType(HostObjAttributes))
        Dim collect As FilteredElementCollector = New FilteredElementCollector(MYactiveDoc.doc)
        collect.WherePasses(HostFilter)
        Dim collection As ICollection(Of Autodesk.Revit.DB.Element) = collect.ToElements()
        Dim countFound As Integer = 0
        Dim s As String = ""
        Dim i As Integer = 0
        Dim matName As String = ""
        If ignoreCase Then
            vName = vName.ToLower
        End If
        For Each ele In collection
            Dim hostO As HostObjAttributes
            Try
                hostO = TryCast(ele, HostObjAttributes)
                If hostO Is Nothing Then
                    Continue For
                End If
            Catch
                Continue For
            End Try

            Dim tName As String
            ' A base HostObjAttributes is labelled with its category name. A subclass, such as
            ' WallType, is labelled with its class name.
            If hostO.GetType.Name = "HostObjAttributes" Then
                If ele.Category IsNot Nothing Then
                    tName = ele.Category.Name
                Else
                    tName = hostO.GetType.Name
                End If
            Else
                tName = hostO.GetType.Name
            End If
            If compareStrings(ele.Name, vName) Then
                mlist.Add(ele.Name & "{" & tName & ":Name Match{" & ele.Id.ToString)
                countFound += 1
            Else
                If incPars Then
                    Dim val As String = findParValue(ele.Parameters, vName, ignoreCase, specPar, hostO)
                    If Not String.IsNullOrWhiteSpace(val) Then
                        Dim item As String = ele.Name & "{" & tName & ":Param Value Match - " & val & "{" & ele.Id.ToString
                        mlist.Add(item)
                        countFound += 1
                        ' Continue For keeps a parameter hit from also being reported through the
                        ' material scan.
                        Continue For
                    End If
                End If
                If detailed Then
                    Try
                        s = ele.Name & "{" & tName & ":Material Match{" & ele.Id.ToString
                        ' For each layer, a matching material name adds one row and ends the scan.
                        ' Otherwise that material's parameters are searched, and every layer with
                        ' a hit adds its own row. Any exception during the scan is swallowed, and
                        ' the type is skipped.
                        For i = 0 To hostO.GetCompoundStructure.GetLayers.Count - 1
                            matName = getMatNamebyID(hostO.GetCompoundStructure.GetLayers.Item(i).MaterialId)
                            If compareStrings(matName, vName) Then
                                mlist.Add(s)
                                countFound += 1
                                Exit For
                            Else
                                Dim mat As Material = getsetMat(matName, doc, False)
                                Dim val As String = findParValue(mat.Parameters, vName, ignoreCase, specPar, mat)
                                If Not String.IsNullOrWhiteSpace(val) Then
                                    Dim item As String = ele.Name & "{" & tName & ":Material Param Value Match - " & val & "{" & ele.Id.ToString
                                    mlist.Add(item)
                                    countFound += 1
                                End If
                            End If
                        Next
                    Catch ex As Exception
                    End Try
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Searches HostObject instances, such as walls, floors and roofs, by name, and by parameter
    ''' value when incPars is set. The progress form uses the same thresholds as findFamsInstance:
    ''' more than 2000 elements, or more than 1000 with incPars. Abort ends the loop early.
    ''' </summary>
    Public Shared Function findHostObjects(ByVal vName As String, ByRef mlist As List(Of String), Optional ByVal incPars As Boolean = False, Optional ByVal specPar As String = "") As String
        Dim HostFilter As ElementClassFilter = New ElementClassFilter(GetType(HostObject))
        Dim collect As FilteredElementCollector = New FilteredElementCollector(MYactiveDoc.doc)
        collect.WherePasses(HostFilter)
        Dim collection As ICollection(Of Autodesk.Revit.DB.Element) = collect.ToElements()

        Dim countFound As Integer = 0
        If ignoreCase Then
            vName = vName.ToLower
        End If
        Dim form As New ProgressForm
        form.HelpButton = True
        form.pBar.Minimum = 0
        form.pBar.Maximum = collection.Count
        form.pBar.Step = 1
        myBringToFront(form)
        form.label.Text = "Searching Walls / Floors / etc"
        form.Text = "Gathering Parameter Values"
        Dim opt As Boolean = (incPars And (collection.Count > 1000)) Or (collection.Count > 2000)
        If opt Then
            form.Show()
        End If
        For Each ele In collection
            If opt Then
                form.pBar.PerformStep()
                If countFound > 0 Then
                    form.Text = "Gathering Parameter Values - Found " & countFound & " items"
                End If
                System.Windows.Forms.Application.DoEvents()
                If Abort Then
                    GoTo jmp2
                End If
            End If
            Dim hostO As HostObject
            Try
                hostO = TryCast(ele, HostObject)
                If hostO Is Nothing Then
                    Continue For
                End If
            Catch
                Continue For
            End Try
            Dim tName As String
            ' A base HostObject is labelled with its category name. A subclass, such as Wall or
            ' Floor, is labelled with its class name.
            If hostO.GetType.Name = "HostObject" Then
                If ele.Category IsNot Nothing Then
                    tName = ele.Category.Name
                Else
                    tName = hostO.GetType.Name
                End If
            Else
                tName = hostO.GetType.Name
            End If
            If compareStrings(ele.Name, vName) Then

                mlist.Add(ele.Name & "{" & tName & ":Name Match{" & ele.Id.ToString)
                countFound += 1
            ElseIf incPars Then
                Dim val As String = findParValue(ele.Parameters, vName, ignoreCase, specPar, hostO)
                If Not String.IsNullOrWhiteSpace(val) Then
                    Dim item As String = ele.Name & "{" & tName & ":Param Value Match - " & val & "{" & ele.Id.ToString
                    mlist.Add(item)
                    countFound += 1
                End If
            End If
        Next

jmp2:
        form.Close()
        ' Clearing Abort after closing the form means the next search does not stop immediately.
        Abort = False
    End Function
    ''' <summary>
    ''' Returns the name of the element with this id. When the id resolves to nothing, the implicit
    ''' result is Nothing.
    ''' </summary>
    Public Shared Function getMatNamebyID(ByVal id As ElementId) As String
        Dim ele As Element = MYactiveDoc.doc.GetElement(id)
        If Not ele Is Nothing Then
            getMatNamebyID = ele.Name
        End If
    End Function
    ''' <summary>
    ''' Finds the wall type by exact name. When a wall of that type already exists, that wall is
    ''' selected and "CS" is sent. When none exists, a temporary wall is created so there is
    ''' something to select. The method returns False only when no type has the name.
    ''' </summary>
    Public Shared Function AddWall(ByVal wName As String, Optional ByVal mdoc As UIDocument = Nothing) As Boolean
        Dim legalWallType As Autodesk.Revit.DB.WallType = GetFirstWallTypeNamed(MYactiveDoc.doc, wName)
        If legalWallType Is Nothing Then
            ' No wall type was found with that name.
            MsgBox("Unable to process wall instance items")
            Return False

        Else

            Dim legalWall As Autodesk.Revit.DB.Wall = GetFirstWallUsingType(MYactiveDoc.doc, legalWallType)
            If legalWall Is Nothing Then
                ' No wall instance was present using this type, so a temporary one is added

                ' Find the first valid level for creating the wall
                Dim firstLevel As Autodesk.Revit.DB.Level = TryCast(New FilteredElementCollector(MYactiveDoc.doc).OfClass(GetType(Autodesk.Revit.DB.Level)).FirstElement(), Autodesk.Revit.DB.Level)

                ' Variables
                Dim pt2 As XYZ = New XYZ(0, 0, 0)
                ' Together with the origin, this gives a 100-unit line along X. Revit measures
                ' length internally in feet.
                Dim pt2b As XYZ = New XYZ(100, 0, 0)

                Dim tmpLine As Line = Autodesk.Revit.DB.Line.CreateBound(pt2, pt2b)
                Dim trans22 As New Autodesk.Revit.DB.Transaction(MYactiveDoc.doc, "fixviews")
                trans22.Start()
                ' Creates the wall on the first Level that the collector returns, with height 9.0,
                ' no base offset, and neither flipped nor structural. If the document has no
                ' Level, firstLevel is Nothing and this line throws.
                Dim tmpWall As Autodesk.Revit.DB.Wall = Autodesk.Revit.DB.Wall.Create(MYactiveDoc.doc, tmpLine, legalWallType.Id, firstLevel.Id, 9.0, 0.0, False, False)
                trans22.Commit()
                ' The new wall is selected before "CS" and selected again before "DE", and then
                ' "WA" is sent. These three key sequences are sent in that order.
                mdoc.Selection.SetElementIds(elementAsElementIDCollection(tmpWall))
                Press.Keys("CS")
                mdoc.Selection.SetElementIds(elementAsElementIDCollection(tmpWall))
                Press.Keys("DE")
                Press.Keys("WA")
            Else
                mdoc.Selection.SetElementIds(elementAsElementIDCollection(legalWall))
                Press.Keys("CS")
            End If

            Return True

        End If
    End Function
    ''' <summary>
    ''' Algorithm to obtain a wall type of a specific name.
    ''' </summary>
    Private Shared Function GetFirstWallTypeNamed(ByVal doc As Autodesk.Revit.DB.Document, ByVal name As String) As Autodesk.Revit.DB.WallType

        ' ALL_MODEL_TYPE_NAME holds a type's name. FilterStringEquals requires exact equality with
        ' the given name, and FirstElement gives Nothing when no wall type passes.
        Dim provider As New Autodesk.Revit.DB.ParameterValueProvider(New Autodesk.Revit.DB.ElementId(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_TYPE_NAME))
        Dim evaluator As New Autodesk.Revit.DB.FilterStringEquals
        Dim rule As New Autodesk.Revit.DB.FilterStringRule(provider, evaluator, name)

        '--------------------------------------------------------------------------
        'The only parts that change from case to case are:
        ' 1) The class of object you're looking for (e.g. wall type or wall instance).
        ' It is essential that you use the actual type of object you're looking for.
        ' If you use the base class ElementType for the wall type case the filter will 
        ' find the first non-abstract ElementType.
        ' 2) The filter rule, including the name of the thing you're looking for
        '--------------------------------------------------------------------------
        Dim filter As New Autodesk.Revit.DB.ElementParameterFilter(rule)

        ' Apply the filters to the elements in the active document
        Return New FilteredElementCollector(doc).OfClass(GetType(Autodesk.Revit.DB.WallType)).WherePasses(filter).FirstElement

    End Function

    ''' <summary>
    ''' This routine obtains the first wall instance in the document
    ''' that is of a specific wall type.
    ''' </summary>
    Public Shared Function GetFirstWallUsingType(ByVal doc As Autodesk.Revit.DB.Document, ByVal wallType As WallType) As Wall

        ' ELEM_TYPE_PARAM holds an element's type id. The rule matches walls whose type id equals
        ' wallType.Id, and FirstElement gives Nothing when no such wall exists.
        Dim provider As New Autodesk.Revit.DB.ParameterValueProvider(New Autodesk.Revit.DB.ElementId(Autodesk.Revit.DB.BuiltInParameter.ELEM_TYPE_PARAM))
        Dim evaluator As New Autodesk.Revit.DB.FilterNumericEquals
        Dim rule As New Autodesk.Revit.DB.FilterElementIdRule(provider, evaluator, wallType.Id)
        Dim filter As New Autodesk.Revit.DB.ElementParameterFilter(rule)
        GetFirstWallUsingType = New FilteredElementCollector(doc).OfClass(GetType(Autodesk.Revit.DB.Wall)).WherePasses(filter).FirstElement
    End Function

    ''' <summary>
    ''' Selects a filled-region element from the active view and sends "CS". When none is found, it
    ''' shows a message. Both paths return Result.Succeeded.
    ''' </summary>
    Public Shared Function AddFillRegion(ByVal ltObj As LineAndTextAttrSymbol)
        Dim newfilledregion As Element = GetFirstLineAndTextItem(MYactiveDoc.doc, ltObj)

        ' Select the first filled region found in the active view
        If newfilledregion IsNot Nothing Then
            MYactiveUIDoc.uidoc.Selection.SetElementIds(elementAsElementIDCollection(newfilledregion))
            Press.Keys("CS")
        Else
            MsgBox("Unable to create new items of type " & wrapA(ltObj.Category.Name, False, "{"))
        End If

        Return Result.Succeeded
    End Function
    ''' <summary>
    ''' Prefers an existing HostObject whose type name equals hObj.Name, selecting it and sending
    ''' "CS". Without one, it creates a temporary roof or floor from defCurveArray and sends "CS",
    ''' then "DE", then "RF" or "FL". Any other category gets a message. Every path returns
    ''' Result.Succeeded.
    ''' </summary>
    Public Shared Function AddHostObject(ByVal hObj As HostObjAttributes)
        Dim newHostObj As HostObject = GetExiHostObject(MYactiveDoc.doc, hObj.Name)
        If newHostObj IsNot Nothing Then
            MYactiveUIDoc.uidoc.Selection.SetElementIds(elementAsElementIDCollection(newHostObj))
            Press.Keys("CS")
        Else
            'Adding a New host object looks very different than
            'adding a line&filled region
            If hObj IsNot Nothing Then
                Select Case hObj.Category.Name
                    Case "Roofs"

                        Dim modelCrvArray As Autodesk.Revit.DB.ModelCurveArray = New Autodesk.Revit.DB.ModelCurveArray
                        ' Set up the curve array for this instance
                        Dim rca As Autodesk.Revit.DB.CurveArray = defCurveArray(MYactiveDoc.doc)
                        ' When the active view's sketch plane has the same name as the level that
                        ' getSetLevel returns with these flags, the user is asked to choose a
                        ' higher work plane and no roof is created.
                        If MYactiveDoc.doc.ActiveView.SketchPlane.Name = getSetLevel("", MYactiveDoc.doc, False, False, False, True, False).Name Then
                            MsgBox("Workplane set to lowest Level. Reset your workplane to a higher level.")
                            Return Result.Succeeded
                        End If
                        ' Set up the reference level for this instance
                        Dim tx As Autodesk.Revit.DB.Transaction = New Autodesk.Revit.DB.Transaction(MYactiveDoc.doc, "fixviews")
                        tx.Start()
                        ' NewFootPrintRoof uses the curve array as the footprint and hObj as the
                        ' roof type, and fills modelCrvArray with the model curves it creates.
                        Dim footprintRoof As Autodesk.Revit.DB.FootPrintRoof = MYactiveDoc.doc.Create.NewFootPrintRoof(rca, getSetLevel("", MYactiveDoc.doc, False, False, True, False, False), hObj, modelCrvArray)
                        tx.Commit()
                        MYactiveUIDoc.uidoc.Selection.SetElementIds(elementAsElementIDCollection(footprintRoof))
                        Press.Keys("CS")
                        MYactiveUIDoc.uidoc.Selection.SetElementIds(elementAsElementIDCollection(footprintRoof))
                        Press.Keys("DE")
                        Press.Keys("RF")
                    Case "Floors"
                        Dim trans As New Autodesk.Revit.DB.Transaction(MYactiveDoc.doc, "fixviews")
                        trans.Start()
                        ' The floor is built from the same default curve array, converted to the
                        ' curve-loop form that Floor.Create expects, on the level that getSetLevel
                        ' returns with these flags.
                        Dim flo As Floor = Floor.Create(doc, myCrvArrayasCrvLoop(defCurveArray(doc)), hObj.GetTypeId, getSetLevel("", MYactiveDoc.doc, False, True, False, False, False).Id)
                        trans.Commit()
                        MYactiveUIDoc.uidoc.Selection.SetElementIds(elementAsElementIDCollection(flo))
                        Press.Keys("CS")
                        MYactiveUIDoc.uidoc.Selection.SetElementIds(elementAsElementIDCollection(flo))
                        Press.Keys("DE")
                        Press.Keys("FL")
                    Case Else
                        MsgBox("Unable to create NEW items of type " & wrapA(hObj.Category.Name, False, "{"))
                End Select
            End If

        End If

        Return Result.Succeeded
    End Function
    ''' <summary>
    ''' Returns the first LineAndTextAttrSymbol whose type name equals ltName. An empty result shows
    ''' as -1, the integer value of InvalidElementId, in which case the implicit result is Nothing.
    ''' </summary>
    Private Shared Function GetExiLineAndTextAttrSymbol(ByVal doc As Autodesk.Revit.DB.Document, ByVal ltName As String) As LineAndTextAttrSymbol
        Dim provider As New ParameterValueProvider(New ElementId(BuiltInParameter.ALL_MODEL_TYPE_NAME))
        Dim evaluator As New FilterStringEquals
        Dim rule As FilterRule = New FilterStringRule(provider, evaluator, ltName)
        Dim filter As New ElementParameterFilter(rule)
        ' assuming LineAndTextAttrSymbol is a subclass of elementType, we dont need to filter for that
        Dim collector As FilteredElementCollector = _
            New FilteredElementCollector(doc).OfClass(GetType(LineAndTextAttrSymbol)).WherePasses(filter)
        If (collector.FirstElementId.IntegerValue <> -1) Then

            Return TryCast(collector.FirstElement, LineAndTextAttrSymbol)

        End If
    End Function
    ''' <summary>
    ''' Returns the first element of the active view that is named "Detail Filled Region" and whose
    ''' type name equals ltType.Name. Without such an element, it returns the last region visited.
    ''' For example, with regions of types A, B and A, asking for B returns the second region, and
    ''' asking for C returns the third.
    ''' </summary>
    Public Shared Function GetFirstLineAndTextItem(ByVal doc As Autodesk.Revit.DB.Document, ByVal ltType As Autodesk.Revit.DB.LineAndTextAttrSymbol) As Element
        Dim ownerViewFilter = New ElementOwnerViewFilter(doc.ActiveView.Id)

        ' Scoping the collector to the active view and adding the owner-view filter leaves only
        ' elements owned by that view, such as detail items.
        Dim lineAndTextItems As FilteredElementCollector = New FilteredElementCollector(doc, doc.ActiveView.Id).WherePasses(ownerViewFilter)
        GetFirstLineAndTextItem = Nothing
        For Each element As Element In lineAndTextItems
            If element.Name = "Detail Filled Region" Then
                If Not element.GetTypeId Is Nothing Then
                    GetFirstLineAndTextItem = element
                    'If possible, select something that has this type.
                    If doc.GetElement(element.GetTypeId).Name = ltType.Name Then
                        GetFirstLineAndTextItem = element
                        Exit For
                    End If
                End If
                ' Overwrites the result with the region just checked, so the last region visited
                ' is kept when no type name matches.
                GetFirstLineAndTextItem = element

            Else
            End If
        Next
    End Function
    ''' <summary>
    ''' Returns the first HostObject instance whose type name equals hoName, or Nothing. Only the
    ''' name is compared, so types of different categories that share a name can match.
    ''' </summary>
    Private Shared Function GetExiHostObject(doc As Autodesk.Revit.DB.Document, ByVal hoName As String) As HostObject
        Dim paramId As New ElementId(BuiltInParameter.ALL_MODEL_TYPE_NAME)
        Dim provider As New ParameterValueProvider(paramId)
        Dim evaluator As New FilterStringEquals
        Dim rule As FilterRule = New FilterStringRule(provider, evaluator, hoName)
        Dim filter As New ElementParameterFilter(rule)
        Dim collector As FilteredElementCollector = _
            New FilteredElementCollector(doc).OfClass(GetType(HostObject)).WherePasses(filter)
        If (collector.FirstElementId.IntegerValue <> -1) Then
            Return TryCast(collector.FirstElement, HostObject)
        End If
    End Function
    ''' <summary>
    ''' Returns the first HostObject instance whose type id parameter equals hoType.Id, or Nothing
    ''' when no instance has that type id.
    ''' </summary>
    Public Shared Function GetHostObjectType(ByVal doc As Autodesk.Revit.DB.Document, ByVal hoType As HostObject) As HostObject
        ' Use a filter that searches for instances of that type
        Dim provider As New Autodesk.Revit.DB.ParameterValueProvider(New Autodesk.Revit.DB.ElementId(Autodesk.Revit.DB.BuiltInParameter.ELEM_TYPE_PARAM))
        Dim evaluator As New Autodesk.Revit.DB.FilterNumericEquals
        Dim rule As New Autodesk.Revit.DB.FilterElementIdRule(provider, evaluator, hoType.Id)
        Dim filter As New Autodesk.Revit.DB.ElementParameterFilter(rule)

        Return New FilteredElementCollector(doc).OfClass(GetType(HostObject)).WherePasses(filter).FirstElement
    End Function

End Class
