' Revit external command that copies view-owned detail elements and graphic settings from the
' active view into other views on the same level, or, through a second dialog button, duplicates
' views in bulk. Execute sets up the shared document helpers, runs main and then calls transStop.
' main fills a dupviewspecForm grid. The form's checkboxes decide which element kinds
' deleteItemsinView removes from each target and which kinds the copy step takes from the source.
' Category, element and filter overrides are pushed to each target inside one transaction, with
' filters handled by copyFilterOverrides. Progress is gathered as text where "{" splits columns
' and "}" ends rows, then shown in a log box.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Imports System.ComponentModel
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Linq.Expressions
Imports System.Collections 'for enumeration types!
Imports System.Text.RegularExpressions




''' <summary>
''' Manual transaction mode lets the command open and commit its own transactions through transStart
''' and transStop.
''' </summary>
<TransactionAttribute(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class dupviewspec
    Implements IExternalCommand

    ''' <summary>
    ''' Shared so other code can reach the active UI document; Execute overwrites it on each run.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData

    ''' <summary>
    ''' myDocInit runs before main because main and its helpers read the document through
    ''' MYactiveDoc and MYactiveUIDoc. transStop runs after main whichever path main took.
    ''' Result.Succeeded is returned even when the user cancels the dialog.
    ''' </summary>
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        ' This local app shadows the shared field of the same name, so the shared field is not set
        ' here.
        Dim app As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        Dim Doc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        main()
        transStop(True, False, False)

        Return Result.Succeeded
    End Function

    'delete elements from destination view
    Public Function deleteItemsinView(ByVal v1 As View, ByVal dialog As dupviewspecForm) As Long
        If v1.IsTemplate Then Return 0

        ' Scoping the collector to the view and adding ElementOwnerViewFilter keeps only elements
        ' owned by that view, such as detail lines, text and tags, and leaves out model elements
        ' that are merely visible in it.
        Dim collector1 As New FilteredElementCollector(MYactiveDoc.doc, v1.Id)
        Dim ViewFilter1 As New ElementOwnerViewFilter(v1.Id)
        Dim col1 As IList(Of ElementId) = collector1.WherePasses(ViewFilter1).ToElementIds

        Dim cnt As Integer = 0
        Dim delstring As New System.Collections.Generic.List(Of ElementId)

        For Each id1 As ElementId In col1
            Try
                Dim el As Element
                el = myGetElement(id1, Nothing)
                ' Members of a group are skipped; the group itself is handled as a whole under the
                ' Group case.
                If el.GroupId.Equals(ElementId.InvalidElementId) = False Then Continue For

                ' Select Case on GetType matches the exact runtime type only, so subclasses of
                ' Dimension fall through to Case Else and are caught again by the TypeOf test
                ' below.
                Select Case el.GetType

                    Case GetType(Dimension)
                        If dialog.cbDims.Checked Then GoTo AddEl
                        Continue For
                    Case GetType(IndependentTag)
                        If dialog.cbTags.Checked Then GoTo AddEl
                        Continue For
                    Case GetType(TextNote)
                        If dialog.cbAnn.Checked Then GoTo AddEl
                        Continue For
                    Case GetType(FilledRegion)
                        If dialog.cbFills.Checked Then GoTo AddEl
                        Continue For
                    Case GetType(Autodesk.Revit.DB.Group)
                        If dialog.cbGroups.Checked Then GoTo AddEl
                        Continue For
                    ' Revision clouds are never deleted, whatever the checkboxes say.
                    Case GetType(RevisionCloud)
                        Continue For
                    Case Else
                        ' Types not matched above are sorted by element name: the "ExtentElem"
                        ' element is always kept, and "Plan Region" follows the plan region
                        ' checkbox.
                        Select Case el.Name
                            Case "ExtentElem"
                                Continue For
                            Case "Plan Region"
                                If dialog.cbPlan.Checked Then GoTo AddEl
                                Continue For
                            Case Else
                                If TypeOf el Is DetailCurve Then
                                    If dialog.cbDet.Checked Then GoTo AddEl
                                    Continue For
                                ElseIf TypeOf el Is Dimension Then
                                    If dialog.cbDims.Checked Then GoTo AddEl
                                    Continue For
                                Else
                                    ' An unrecognised element is printed for diagnosis and then
                                    ' goes on to the tag and annotation tests instead of being
                                    ' skipped.
                                    Debug.Print(el.GetType.ToString & " : " & el.Name)
                                End If

                        End Select

                        If TypeOf el Is SpatialElementTag Then
                            If dialog.cbTags.Checked Then GoTo AddEl
                            Continue For
                        End If


                        ' Annotation-category elements are kept when the annotation box is clear.
                        ' Anything that survives every test reaches AddEl and is deleted,
                        ' including view-owned elements of unlisted kinds with no category or a
                        ' non-annotation one.
                        If el.Category IsNot Nothing AndAlso dialog.cbAnn.Checked = False AndAlso el.Category.CategoryType = CategoryType.Annotation Then Continue For


                End Select

' Every accepted branch jumps here with GoTo; an exception while inspecting an element drops only
' that element.
AddEl:
                delstring.Add(el.Id)
                cnt += 1
            Catch ex As Exception
                Debug.Print(ex.Message)
            End Try

        Next

        ' One Delete call after the loop keeps the document unchanged while the ID list is walked;
        ' cnt always equals delstring.Count.
        MYactiveDoc.doc.Delete(delstring)

        Return cnt
    End Function

    ''' <summary>
    ''' Duplicates views the user picks. A view whose name is recognised as holding room data is
    ''' copied once for each other room the user chooses, with the room number and name in its name
    ''' swapped. Any other view is copied a set number of times. Schedules are duplicated plainly
    ''' and all other views as dependents. Command.batchMode is set for the run and cleared at the
    ''' end.
    ''' </summary>
    Public Sub multiCopyViews(Optional doc As Document = Nothing)
        If doc Is Nothing Then doc = MYactiveDoc.doc

        Command.batchMode = True

        Dim selViews As List(Of View) = getAllViews(doc, False, True, False)
        Dim viewList As List(Of View) = selectViews(selViews, "Select Views for Duplication", "Duplicate", False, Nothing, False, Nothing, "default", False)

        Dim resultText As String = ""

        If viewList Is Nothing OrElse viewList.Count <= 0 Then Exit Sub

        ' Rooms are gathered once for all selected views and may come from linked documents, as
        ' the path check below shows.
        Dim roomsdata As List(Of Element) = roomData.getrooms(doc, True, Nothing, Nothing, True, True, Nothing, False)
        Dim rm1 As Architecture.Room = Nothing
        Dim levelspecroom As String = ""

        Dim retVal As Integer = 0
        For Each vp As View In viewList


            resultText &= "Duplicating View{" & vp.Name & "}"


            ' A return of 1 selects the room path. rm1 is read afterwards, so the call must leave
            ' in it the room matched in the view name.
            If vp.myViewNameUsesRoomData(roomsdata, rm1, levelspecroom, True, Nothing) = 1 Then
                Dim matchingrooms As String = ""

                ' Builds the picker rows, one for each room other than rm1, as id{name{number}.
                ' For a room from another document, "[" plus that document's path is inserted
                ' after the id so the room can be found again below. Example: host room 102 named
                ' Lobby with number L2 gives "102{Lobby{L2}".
                For Each rm As Architecture.Room In roomsdata

                    Dim rmlkid As String = ""
                    Dim rmlk As New LinkElementId(rm.Id)
                    If rm.Document.PathName <> vp.Document.PathName Then
                        Dim rmlk1 As ElementId = getRevitLinkInstanceOfElement(rm, vp.Document).Id
                        rmlk = New LinkElementId(rmlk1, rm.Id)
                        rmlkid = "[" & rm.Document.PathName
                    End If
                    If rm.Id.IntegerValue <> rm1.Id.IntegerValue Then
                        matchingrooms &= rm.Id.IntegerValue.ToString & rmlkid & "{" & rm.Name & "{" & rm.Number & "}"
                    End If
                Next

                Dim valList() As String = Nothing

                Dim command5 As dynamicCMS = Nothing
                Dim indRoom As String = advancedErrorlogbox(matchingrooms, "Area Matching Rooms for: " & rm1.Name, "Duplicate", "{", "}", "ID{Room Name{Room Number", True, Nothing,
                                                   True, 1, 0, 0, "No Matching Rooms", False, True, valList, True, True,
                                                   True, "RoomPicker", False, False, command5, False, Nothing, False)
                ' Either returned value ends the whole run, including views later in the list.
                If indRoom = "2" OrElse indRoom = "No Matching Rooms{{" Then Exit Sub

                ' Splits the returned text into rows on "}" and columns on "{", so column 0 holds
                ' the id, or id[path for a linked room.
                Dim varray5(,) As String = stringToArray(indRoom, False, "}", "{", -1, -1)

                ' One transaction covers all copies made for this view.
                transStart("Duplicate Room Views", False)
                For i = 0 To varray5.GetUpperBound(0)
                    Dim rm2 As Architecture.Room = Nothing

                    If Not (varray5(i, 0).Contains("[")) Then
                        rm2 = doc.GetElement(New ElementId(CInt(varray5(i, 0))))
                    Else
                        Dim spl As String() = varray5(i, 0).Split("["c)

                        ' For a linked room, the text after "[" picks the linked document, and the
                        ' part before it is the id inside that document.
                        rm2 = GetLinkedDocuments(vp.Document, spl(1)).First.GetElement(New ElementId(CInt(spl(0))))
                    End If

                    Dim newvp As View = Nothing

                    ' Schedules are duplicated plainly; every other view becomes a dependent of
                    ' vp.
                    If vp.ViewType = ViewType.Schedule Then
                        newvp = vp.Duplicate(ViewDuplicateOption.Duplicate).myGetElement(doc)
                    Else
                        newvp = vp.Duplicate(ViewDuplicateOption.AsDependent).myGetElement(doc)
                    End If


                    ' Example: view "Office 101 Plan" with rm1 number 101 and name Office, and rm2
                    ' number 102 and name Lobby, first becomes "Office 102 Plan" and then "Lobby
                    ' 102 Plan". Replace hits every occurrence, so the same text elsewhere in the
                    ' name changes too.
                    Dim vpnewname As String = vp.Name.Replace(rm1.Number, rm2.Number).Replace(rm1.Parameter(BuiltInParameter.ROOM_NAME).AsString, rm2.Parameter(BuiltInParameter.ROOM_NAME).AsString)

                    ' Renames only when chkViewExists_Delete reports no clash; otherwise the copy
                    ' keeps Revit's generated name and both names are logged.
                    If chkViewExists_Delete(vpnewname, True, Nothing, vp.ViewType, Nothing, False, Nothing, Nothing, Nothing) = False Then
                        newvp.Name = vpnewname
                        resultText &= "Renaming duplicated view to{" & vpnewname & "}"
                    Else
                        resultText &= "Rename FAILED{" & vpnewname & "}"
                        resultText &= "Created View{" & newvp.Name & "}"
                    End If


                Next
                transStop(True, False, False)

            Else

                ' retVal holds the count asked for the first view that takes this branch and is
                ' reused for later views without asking again. While it is still 0, the user is
                ' asked again.
                Dim rslt As DialogResult = DialogResult.Cancel

                If retVal = 0 Then

                    retVal = getUserInput("View Duplicator", "Number of copies", 10, rslt, False, 0, 10)

                Else
                    rslt = Windows.Forms.DialogResult.OK

                End If
                If rslt = Windows.Forms.DialogResult.OK Then

                    transStart("Duplicate View " & vp.Name, False)
                    ' With retVal 0 the loop runs no times, though the transaction still opens and
                    ' closes.
                    For i As Integer = 1 To retVal

                        Dim newvp As View = Nothing

                        If vp.ViewType = ViewType.Schedule Then
                            newvp = vp.Duplicate(ViewDuplicateOption.Duplicate).myGetElement(doc)
                        Else
                            newvp = vp.Duplicate(ViewDuplicateOption.AsDependent).myGetElement(doc)
                        End If

                        resultText &= "Created view{" & newvp.Name & "}"
                    Next
                    transStop(True, False, False)
                End If


            End If

        Next

        ' The log lists every view processed, with "{" separating the action from the view name.
        advancedErrorlogbox(resultText, "Duplication Result", "OK", "{", "}", "Result{View Name", False, Nothing, False, 1, 0, 0, Nothing, False, True, Nothing, True, True,
                           True, "", False, True, Nothing, False, Nothing, False)

        Command.batchMode = False

    End Sub

    ''' <summary>
    ''' Shows the form listing views of the active view's type on its level. It then either hands
    ''' off to multiCopyViews or, for each chosen row, clears, overrides and copies detail items
    ''' from the active view into that view, all in one transaction. Copied element ids are
    ''' collected across all targets and selected at the end.
    ''' </summary>
    Public Sub main()

        Dim thisView As View = setActiveView(Nothing, Nothing)
        Dim dialog As New dupviewspecForm


        Dim selViews As New List(Of View)

        For Each v As View In getAllViewsOfType(thisView.GetType, thisView.ViewType, Nothing, Nothing, False, True, True, Nothing, True)
            ' Only views sharing the active view's level are offered.
            If v.LevelId.Equals(thisView.LevelId) = False Then Continue For
            selViews.Add(v)
        Next

        Dim strFields() As String = New String() {"ID", "Name", "View Type", "View Scale"}
        Dim dg00 As List(Of Element) = selViews.Cast(Of Element).ToList

        ' selViews.Count is converted to Boolean, so the filter setup runs when at least one view
        ' was found.
        If selViews IsNot Nothing AndAlso selViews.Count Then

            Dim cats As New List(Of Category)
            cats.Add(selViews.First.Category)
            Dim filterVals As String() = ImportExportAnything.tableParVals(cats, False, True, False, Nothing, True, Nothing, False, False, ":", True, Nothing, False, dg00.ToList, Nothing, False, False, False, False)
            Dim filterSetup As New dgAddFiltersNew(dialog.dgv, filterVals, strFields, dg00, False, True, 0, False, True, Nothing, True)

        End If

        Dim resultText As String = ""

        If dialog.ShowDialog = Windows.Forms.DialogResult.OK Then

            ' The button that closed the dialog is read through ActiveControl. When it is
            ' cmdMulti, the bulk duplicator runs and nothing else here happens, not even the final
            ' log box.
            If dialog.ActiveControl.Name = dialog.cmdMulti.Name Then
                multiCopyViews()
                Exit Sub
            End If

            Dim showdif As Boolean = dialog.cbCheckDiff.Checked

            Dim selrows As DataGridViewSelectedRowCollection = dialog.dgv.SelectedRows

            Dim selectedViews As New List(Of View)
            For Each selRowObj As DataGridViewRow In selrows
                ' The grid's first column holds the element id as an integer, matching "ID", the
                ' first entry in strFields.
                Dim id1 As Integer = selRowObj.Cells.Item(0).Value
                Dim el As Autodesk.Revit.DB.View = myGetElement(New ElementId(id1), Nothing)
                selectedViews.Add(el)
            Next

            ' A single transaction wraps deletion, overrides and copying for every target, so
            ' deleteItemsinView and CopyElements both run inside it.
            transStart("CopyDetailItems", False)
            resultText &= "Copying detail items / overrides from: " & thisView.Name & "}"



            Dim listIDs As New List(Of ElementId)

            For Each toView As Autodesk.Revit.DB.View In selectedViews

                resultText &= "Processing: " & toView.Name & "}"

                If dialog.cbDel.Checked Then
                    Dim numDel As Long = deleteItemsinView(toView, dialog)
                    If numDel > 0 Then resultText &= "Deleted items count:{" & numDel & "}"
                End If

                If dialog.cbOver.Checked Then

                    resultText &= "Override categories in view:{" & toView.Name & "}"


                    ' Categories come from the source view's document. A category the source view
                    ' cannot override is skipped entirely, visibility included.
                    For Each c1 As Category In allUsedCategories(thisView.Document, CategoryType.Invalid)
                        If thisView.IsCategoryOverridable(c1.Id) = False Then Continue For

                        If c1.AllowsVisibilityControl(thisView) = True Then
                            Try
                                ' Visibility is set only when it differs. A category whose
                                ' visibility cannot be read or set is logged, and processing goes
                                ' on to its overrides.
                                If c1.Visible(toView) <> c1.Visible(thisView) Then
                                    c1.Visible(toView) = c1.Visible(thisView)
                                    Dim reptstatus As String = "Visible"
                                    If c1.Visible(thisView) = False Then reptstatus = "Hidden"
                                    If showdif Then resultText &= "-- Category Visibility for '" & c1.Name & "' changed to{" & reptstatus & "}"
                                End If
                            Catch ex As Exception
                                resultText &= "-- WARNING: Unable to determine / control category visibility{" & c1.Name & "}"
                            End Try

                        End If

                        ' With showdif on, identical overrides are skipped so the log lists only
                        ' real changes; with it off, overrides are written for every category.
                        If showdif Then
                            If myCompareOverrideGraphics(toView.GetCategoryOverrides(c1.Id), thisView.GetCategoryOverrides(c1.Id), True, "", "") = True Then Continue For
                        End If
                        If toView.IsCategoryOverridable(c1.Id) Then
                            toView.SetCategoryOverrides(c1.Id, thisView.GetCategoryOverrides(c1.Id))
                            If showdif Then resultText &= "-- Category Overrides for '" & c1.Name & "' changed.}"
                        End If

                    Next

                    resultText &= "Applying Element Overrides to:{" & toView.Name & "}"

                    ' Each element from getAllElements that has a category is synced, hidden state
                    ' first and then overrides; a failure on one element is printed and skipped.
                    For Each el1 As Element In getAllElements(Nothing, False, False)
                        If Nothing Is el1.Category Then Continue For

                        Try

                            Dim col As New List(Of ElementId)
                            col.Add(el1.Id)
                            If el1.CanBeHidden(thisView) Then
                                ' Hides or unhides only when the two views disagree, following the
                                ' source.
                                If el1.IsHidden(thisView) <> el1.IsHidden(toView) Then
                                    If el1.IsHidden(thisView) Then
                                        toView.HideElements(col)
                                        If showdif Then resultText &= "-- Element '" & el1.Name & "'{Hidden}"
                                    Else
                                        toView.UnhideElements(col)
                                        If showdif Then resultText &= "-- Element '" & el1.Name & "'{Unhidden}"
                                    End If
                                End If
                            End If

                            If showdif Then
                                If myCompareOverrideGraphics(toView.GetElementOverrides(el1.Id), thisView.GetElementOverrides(el1.Id), True, "", "") = True Then Continue For
                            End If
                            toView.SetElementOverrides(el1.Id, thisView.GetElementOverrides(el1.Id))
                            If showdif Then resultText &= "-- Element '" & el1.Name & "'{Overridden}"

                        Catch ex As Exception
                            Debug.Print("failed")
                        End Try

                    Next

                    ' When the delete box is ticked, the target's filters are removed first, so it
                    ' ends with exactly the source's filter set; otherwise the source's filters
                    ' are added to those already present.
                    Dim FSettings As String = copyFilterOverrides(thisView, toView, dialog.cbDel.Checked)
                    If showdif Then resultText &= FSettings


                End If

                ' The copy set is built from the source view with the same kind rules as
                ' deleteItemsinView; delstring here holds elements to copy, not to delete.
                Dim collector1 As New FilteredElementCollector(MYactiveDoc.doc, thisView.Id)
                Dim ViewFilter1 As New ElementOwnerViewFilter(thisView.Id)
                Dim col1 As IList(Of ElementId) = collector1.WherePasses(ViewFilter1).ToElementIds

                Dim cnt As Integer = 0
                Dim delstring As New System.Collections.Generic.List(Of ElementId)

                For Each id1 As ElementId In col1
                    Try
                        Dim el As Element
                        el = myGetElement(id1, Nothing)
                        If el.GroupId.Equals(ElementId.InvalidElementId) = False Then Continue For
                        Select Case el.GetType

                            Case GetType(Dimension)
                                If dialog.cbDims.Checked Then GoTo AddEl
                                Continue For
                            Case GetType(IndependentTag)
                                If dialog.cbTags.Checked Then GoTo AddEl
                                Continue For
                            Case GetType(TextNote)
                                If dialog.cbAnn.Checked Then GoTo AddEl
                                Continue For
                            Case GetType(FilledRegion)
                                If dialog.cbFills.Checked Then GoTo AddEl
                                Continue For
                            Case GetType(Autodesk.Revit.DB.Group)
                                If dialog.cbGroups.Checked Then GoTo AddEl
                                Continue For
                            Case GetType(RevisionCloud)
                                Continue For
                            Case Else
                                Select Case el.Name
                                    Case "ExtentElem"
                                        Continue For
                                    Case "Plan Region"
                                        If dialog.cbPlan.Checked Then GoTo AddEl
                                        Continue For
                                    Case Else
                                        If TypeOf el Is DetailCurve Then
                                            If dialog.cbDet.Checked Then GoTo AddEl
                                            Continue For
                                        ElseIf TypeOf el Is Dimension Then
                                            If dialog.cbDims.Checked Then GoTo AddEl
                                            Continue For
                                        Else
                                            Debug.Print(el.GetType.ToString & " : " & el.Name)
                                        End If

                                End Select

                                If TypeOf el Is SpatialElementTag Then
                                    If dialog.cbTags.Checked Then GoTo AddEl
                                    Continue For
                                End If

                                If el.Category IsNot Nothing AndAlso dialog.cbAnn.Checked = False AndAlso el.Category.CategoryType = CategoryType.Annotation Then Continue For


                        End Select

AddEl:
                        delstring.Add(el.Id)
                        ' With showdif on, each copied element is logged by category name, or by
                        ' element name when it has no category.
                        If showdif = True Then

                            If el.Category IsNot Nothing Then
                                resultText &= "Copying element{" & el.Category.Name & "}"
                            Else
                                resultText &= "Copying element{" & el.Name & "}"
                            End If


                        End If
                        cnt += 1
                    Catch ex As Exception
                        Debug.Print(ex.Message)
                    End Try

                Next


                Try

                    If delstring.Count > 0 Then
                        ' Copies view to view with an identity transform, so items keep their
                        ' positions; the new ids are gathered so they can be selected after
                        ' commit.
                        Dim stuff As IEnumerable(Of ElementId) = ElementTransformUtils.CopyElements(thisView, delstring, toView, Transform.Identity, New CopyPasteOptions)

                        resultText &= "Copied elements count:{" & cnt & "}"
                        listIDs.AddRange(stuff)
                    Else
                        resultText &= "No Elements copied}"
                    End If


                Catch ex As Exception
                    ' A failed copy is logged for this target, and the loop moves on to the next
                    ' target in the same transaction.
                    Debug.Print(ex.Message)
                    resultText &= "Copy FAILED{" & ex.Message & "}"
                End Try
            Next


            transStop(True, False, False)

            ' Views are opened only after the transaction has been committed.
            If dialog.cbOpen.Checked Then
                For Each rw As Autodesk.Revit.DB.Element In selectedViews
                    openView(rw.Id, Nothing, "", False)
                Next
            End If


            ' Only ids from successful copies are in listIDs, so just the added items end up
            ' selected.
            MYactiveUIDoc.uidoc.Selection.SetElementIds(listIDs)

        End If

        ' The log box also appears when the dialog is cancelled, then with empty text.
        advancedErrorlogbox(resultText, "Copy / Override log", "OK", "{", "}", "Info 1{Info 2", False, "DUPLICATE VIEW DETAILS", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False,
                         Nothing, True, Nothing, False)

    End Sub


    ''' <summary>
    ''' Makes v2's view filters match v1's and returns a log text with one "}"-terminated row per
    ''' change. With clearfils, every filter on v2 is removed first. Then v1's missing filters are
    ''' added, and for each v1 filter the overrides and visibility are copied only where they
    ''' differ. Filters must be on v2 before their overrides and visibility can be read or set
    ''' there, which is why adding comes first.
    ''' </summary>
    Public Shared Function copyFilterOverrides(v1 As View, v2 As View, Optional clearfils As Boolean = False) As String

        Dim filters1 As List(Of ElementId) = v1.GetFilters
        Dim filters2 As List(Of ElementId) = v2.GetFilters

        Dim resultText As String = "Processing View Filter Settings}"

        If clearfils Then
            For Each ID1 As ElementId In filters2
                v2.RemoveFilter(ID1)
                resultText &= "-- Removing Filter{" & myGetElement(ID1, Nothing).Name & "}"
            Next
            ' Resetting to empty makes every v1 filter count as missing, so each one is added
            ' back.
            filters2 = New List(Of ElementId)
        End If

        For Each ID1 As ElementId In filters1
            If myContainsElementID(filters2, ID1) = False Then
                v2.AddFilter(ID1)
                resultText &= "-- Adding filter{" & myGetElement(ID1, Nothing).Name & "}"
            End If
        Next

        For Each ID1 As ElementId In filters1

            ' Overrides are skipped when myCompareOverrideGraphics finds the two sets equal, so
            ' only changed filters are written and logged.
            If myCompareOverrideGraphics(v1.GetFilterOverrides(ID1), v2.GetFilterOverrides(ID1), True, "", "") = True Then Continue For
            v2.SetFilterOverrides(ID1, v1.GetFilterOverrides(ID1))
            resultText &= "-- Changing filter settings for{" & myGetElement(ID1, Nothing).Name & "}"
        Next

        For Each ID1 As ElementId In filters1
            ' Visibility is a separate setting from the overrides and is compared and copied on
            ' its own.
            If v1.GetFilterVisibility(ID1) = v2.GetFilterVisibility(ID1) Then Continue For
            v2.SetFilterVisibility(ID1, v1.GetFilterVisibility(ID1))
            resultText &= "-- Changing filter visibility for{" & myGetElement(ID1, Nothing).Name & "}"
        Next

        Return resultText
    End Function

End Class
