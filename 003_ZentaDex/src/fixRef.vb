Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection

''' <summary>
''' Only NotHidden and ElementHide are ever returned by isItemHiddenInView, so CategoryHide and
''' FilterHide never come out of this class.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class fixRef
    Implements IExternalCommand


    Public Shared mdoc As UIDocument, doc As Document
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Enum hidden
        NotHidden = 0
        ElementHide = 1
        CategoryHide = 2
        FilterHide = 3
    End Enum
    Public Function Execute(commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute

        Dim app As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        doc = mdoc.Document

        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()

        main()

        ' main returns when the user cancels a pick, declines to close sheet views, or starts from
        ' a sheet, so this runs once after all the picks are done.
        transStop(True, False, False)
        Return Result.Succeeded
    End Function
    Private Shared Function closeSheetViews() As Boolean
        'close the sheetviews
        'in 2020 and earlier versions, we allowed the tools to run with sheetviews open
        'but this caused problems if changes were made directly to titleblock content
        'this could take several forms, but when it was a generic annotation family, the fix was to go
        'edit the ref title block. But if you selected that block from another open view, the symbols on the
        'sheet were not updated. You had to close and re-open the sheet view for the content to appear
        'correctly. Hence, we now close all sheet views that are open prior to running zentadex commands
        'the user must agree, or can cancel
        Dim uivs As List(Of UIView) = mdoc.GetOpenUIViews
        ' -9 means the user has not been asked yet. The question is asked at most once, at the
        ' first open sheet view. If no sheet view is open, this returns True without asking.
        Dim answer As Integer = -9
        For Each uiv As UIView In uivs
            If TypeOf myGetElement(uiv.ViewId, Nothing) Is ViewSheet Then
                If answer = -9 Then
                    answer = MsgBox("This command requires all sheet views to be closed. " &
                                    "Close open Sheet views?", MsgBoxStyle.YesNo)
                    If answer <> vbYes Then
                        Return False
                    End If
                End If
                uiv.Close()
            End If
        Next
        Return True
    End Function

    Private Sub main()

        'use a selection filter to limit the selection to a view title symbol
        'Note: there are different expectations if working on a legend, view, or sheet
        'Commands such as elevation editor are likely run from a view or legend. In this case
        'you want to see references to sheets (the rest can be hidden)
        'also want to remove the callout from the current view so there are no duplicates showing
        'when you are working on a currently broken callout.
        'If you are working on a sheet (Move Callout on sheet) then all callout locations should be removed
        'There is no real reason to list sheets if you are working on a sheet
        'A list of references may be generated:
        ' - if a view is selected and the user is viewing that view then the referencing sheets
        '   are found and these are the only references found, others are not hidden.  Any callout symbol not found
        '   in this list can be hidden without warning
        ' - if a view is selected and the user is viewing another view (plan, legend or sheet) then all referencing
        '   sheets AND views are found and listed. Any callout symbol not found in the list can be
        '   hidden in the current view - if the symbol is still hidden if conditions change, it will show up
        '   in a sheets review rather than when viewing the same plan.
        ' - if a view is selected and the user is viewing a sheet (edit viewport on sheet) then all referencing
        '   views are found but only those actually hidden on the current sheet are listed.
        '   all other symbols can be hidden without warning
        'For callout, viewports, legend components
        ' there is only a single reference when actually target is acutal hidden and not colored red
        'If target is actually not hidden, then:
        '  If you have no selection, and locationview is a sheet, then
        '      call it a sheet-sheet call out - (requires intent)
        '  else
        '    If there are selected elements, then
        '       In this case you have selected things on a sheet as opposed to a view
        '       Pick up the list of views you are interested in, not the sheets
        '    else
        '       No selection elements, but you are selecting a symbol in a view (not sheet)
        '       you still just want views.

        If mdoc.ActiveView.ViewType.Equals(ViewType.DrawingSheet) Then
            'you cannot run from a sheet view.  Run from plan, legend, or sheet
            'it is expected that there are no sheetview open when you run the command
            MsgBox("This command cannot be run from a SheetView. No sheet views should be open.")
            ' Leaving here still reaches transStop in Execute.
            Exit Sub
        End If

        If Not closeSheetViews() Then Exit Sub

        'Run IT
        Dim options() As String = New String(100) {}
        Dim count As Integer = 0    'count called in sub procedure below
        Dim all As Boolean = False
        Dim ref As Reference
' This resets options to a single slot before each pick. listViews grows it again as it needs.
find:   ReDim options(0)

        'next need to find out what item is moving
        'set the selection filter to only pick up callout
try2:   mdoc.Selection.SetElementIds(New List(Of ElementId))
        mdoc.RefreshActiveView()
        'Pick an element of type view
        Try
            ' Pressing Escape makes PickObject throw, and that ends the loop. It is the normal way
            ' out of the repeated pick, list and hide cycle.
            ref = mdoc.Selection.PickObject(ObjectType.Element, New ViewSelectionFilter(), "Select a View element")
        Catch ex As Exception
            Return
        End Try

        'get current view information
        'this can be a sheet view for viewports - legend for legend components - view for plan and any other view
        'likely should not run from sheet for a callout although this works just fine.
        If myGetElement(ref.ElementId, Nothing) Is Nothing Then
            Exit Sub
        Else
            'Return the element - elem is the callout on the current view, or the viewport on the current sheet
            'or the legend item. In all cases reh the callout being hidden on the purged plan
            Dim elem As Element = myGetElement(ref.ElementId, Nothing)
            'element could be a viewport - if so then change the element to the specified view
            If elem.Category.Name = "Viewports" Then
                ' A viewport is swapped for the view it shows, looked up through its "View Name"
                ' value. Hiding and the later nudge then act on that view and not on the viewport.
                elem = getViewByName(GetSetParVal(elem, "View Name", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False), Nothing, ViewType.Undefined, False, False)
            End If

relist:
            'listview all the references and hide in view
            'User function to list all views in which item appears
            listViews(elem.Id, options, all)

            'default expects to only be able to hide in the current view
            'if we are working from a sheet value, we can hide in any view
            Dim refForm As fixRefForm = New fixRefForm
            Dim success As Boolean = False

            refForm.lvFind.Items.Clear()

            'user shortcuts to items in options.
            If Not options Is Nothing Then
                refForm.lvFind.Items.Clear()

                ' Slots that listViews never filled do not split into four fields, so the
                ' field-count test below skips them.
                For count = 0 To UBound(options)
                    Dim strval() As String = Split(options(count), ",")
                    'package listview item with 3 subitem

                    If UBound(strval) = 3 Then
                        ' Each row holds four fields: the sheet number and name, the view name,
                        ' the hidden state, and the view UniqueId. The UniqueId goes in the
                        ' zero-width ID column and is read back below as SubItems(3).
                        Dim lvItem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(strval(0).ToString, 0)
                        'has hidden the item or is in a hidden category...or in a filter)
                        lvItem.SubItems.Add(strval(1).ToString)
                        lvItem.SubItems.Add(strval(2).ToString)
                        lvItem.SubItems.Add(strval(3).ToString)
                        refForm.lvFind.Items.AddRange(New System.Windows.Forms.ListViewItem() {lvItem})
                        success = True
                    End If
                Next
            End If

            If Not success Then
                ' Control goes back to picking without showing the form.
                MsgBox("Item does not appear on any sheets. Pick again.")
                refForm.Dispose()
                GoTo try2
            End If

            If refForm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' cmdAll and cmdHide both close the dialog with OK. The control that has focus is
                ' the only way to tell them apart.
                If refForm.ActiveControl.Equals(refForm.cmdAll) Then
                    all = True
                    ' This rebuilds the list with all set and shows a new form.
                    refForm.Dispose()
                    GoTo relist
                End If
            Else
                refForm.Dispose()
                GoTo fin
            End If

            ''****************Do the work here***********************
            'for each sheet item selected

            Dim flag As Boolean = False
            For count = 0 To refForm.lvFind.SelectedItems.Count - 1
                ' SubItems(3) is the UniqueId that listViews wrote, so this finds the target view
                ' by its unique id and not by its name.
                flag = hideInView(stripQuote(refForm.lvFind.SelectedItems.Item(count).SubItems(3).Text), elem) Or flag
            Next count
            refForm.Dispose()

            ' flag is True if any selected row succeeded.
            If flag Then
                'if you successfully unhid
                'Duplicate the view to capture current view format
                'name it temporary. Then move it off plan, run the elevation editor.
                'move it back

                Dim tempView As View = getViewByName(elem.Name, Nothing, ViewType.Undefined, False, False)
                If Not tempView Is Nothing Then

                    Dim viewIDs As List(Of ElementId) = New List(Of ElementId)
                    viewIDs.Add(elem.Id)
                    Dim translater As XYZ = New XYZ(0, 1000, 0)
                    Dim translaterUndo As XYZ = New XYZ(0, -1000, 0)

                    ' The move and the move back cancel out, leaving a net shift of zero. The
                    ' changed element is still enough to make the view's reference label update.
                    ElementTransformUtils.MoveElements(doc, viewIDs, translater)
                    ElementTransformUtils.MoveElements(doc, viewIDs, translaterUndo)
                    'change the discipline to Coordination with the temporary view to force the title mark to update
                    'this works
                    Dim discipline As String = GetSetParVal(tempView, "Discipline", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                    ' Discipline is set to a different value and then back, so it ends unchanged.
                    ' For example, "1" goes to "2" and back to "1", and any other value v goes to
                    ' "1" and back to v.
                    Select Case discipline
                        Case "1"
                            GetSetParVal(tempView, "Discipline", "2", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                            GetSetParVal(tempView, "Discipline", "1", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        Case Else
                            GetSetParVal(tempView, "Discipline", "1", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                            GetSetParVal(tempView, "Discipline", discipline, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                    End Select
                End If

            Else

                'item is hidden but category is not hidden and so not flagged as an error
                'disable autorename on this view.  (Uhhh, just delete the annotion and be done with it?
                'Keep in mind that this was not enabled by colors. The autorename was somehow canceled
                'going to rehide it would produce the same annoyance - so lets see what happens if Just do nothing
                'The error message will appear and the manual process will have to be done for reset
                Try
                Catch ex As Exception
                End Try

            End If

        End If

fin:
        ' Regeneration is manual, so this regenerates explicitly so that the hides and nudges are
        ' visible before the next pick.
        mdoc.Document.Regenerate()
        mdoc.RefreshActiveView()
        GoTo find
    End Sub

    ''' <summary>
    ''' This toggles visibility. A marker already hidden in the target view is unhidden, and
    ''' anything else is hidden. Any exception, such as an unknown id or an element that cannot be
    ''' hidden there, gives False.
    ''' </summary>
    Public Shared Function hideInView(ByVal ViewId As String, elem As Element)
        'hides a specific item in a specific view
        'in a plan view, it hes the value of the item
        'in a sheet view it hides the viewport
        'does not work for a regular family instance though.  The family instance
        'caused a change to the callout name bubble on the sheet
        'hopefully this is solved via prepare for publish as opposed to change here
        'traps errors and returns a boolean value indicating success or failure
        Dim listOfIDs As ICollection(Of ElementId) = New List(Of ElementId)
        listOfIDs.Add(elem.Id)
        Try
            Dim targetView As View = getsetViewbyID(ViewId)
            If elem.IsHidden(targetView) Then
                targetView.UnhideElements(listOfIDs)
            Else
                targetView.HideElements(listOfIDs)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' This fills mlist from index 0 and writes one row per matching view. It only lists section,
    ''' elevation and plan types that have a "Sheet Number" parameter and where the element is not
    ''' hidden, unless all is set.
    ''' </summary>
    Public Shared Function listViews(eId As ElementId, ByRef mlist() As String,
                                      Optional all As Boolean = False)
        'this method is called with a view or legend - one that may actually reference a view
        'The legend could now be viewed. as a view. Same for a callout.These can all referece views.
        'List items placed on sheet. The callout symbol placed on a view/sheet/legend is undeleteable
        'Viewports, legend components, and callout individually identify a view target
        'sectons, elevations, drafting, floor plan, and ceiling plan are views -

        Dim elem As Element = mdoc.Document.GetElement(eId)
        Dim count As Integer   'count items created here
        Dim filter1 As ElementClassFilter = New ElementClassFilter(GetType(View))
        Dim collector As FilteredElementCollector = New _
        FilteredElementCollector(mdoc.Document)

        collector.WherePasses(filter1)
        Dim iterator As FilteredElementIterator = collector.GetElementIterator
        iterator.Reset()
        iterator.Reset()

        While iterator.MoveNext()
            Dim v As View = TryCast(iterator.Current, View)

            If Not v Is Nothing Then
                ' Gets all the minor items in a view
                Select Case v.ViewType
                    Case ViewType.Section,
                         ViewType.CeilingPlan,
                         ViewType.FloorPlan,
                         ViewType.Elevation,
                         ViewType.EngineeringPlan,
                         ViewType.AreaPlan
                        If Not myParameter(v, "Sheet Number") Is Nothing Then

                            'elevation, details, and so on
                            'only list the views placed on a sheet in which the element is not hidden
                            'result is the unique callout locations

                            If all OrElse isItemHiddenInView(elem, v).Equals(hidden.NotHidden) Then

                                ' Unless all is set, only NotHidden views reach this line, so the
                                ' third field is the text of False.
                                mlist(count) = wrap(GetSetParVal(v, "Sheet Number", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False) & " - " & GetSetParVal(v, "Sheet Name", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False), True, False, ",") & wrap(v.Name, True, False, ",") & wrap(CStr(elem.IsHidden(v)), True, False, ",") & wrap(v.UniqueId.ToString, False, False, ",")
                                count = count + 1

                            End If
                            'So, this is a populated sheet and a prepare for publish works on sheets, and we do not want
                            'some intermediatate view to show up as a realingment item
                            'The correct alignment view eventually gets visited.
                            If count > UBound(mlist) - 2 Then
                                ReDim Preserve mlist(UBound(mlist) + 100)
                            End If

                        End If
                End Select
            End If
        End While

    End Function

    ''' <summary>
    ''' Debug.Print is compiled only into debug builds.
    ''' </summary>
    Public Shared Function isItemHiddenInView(e As Element, v As View) As fixRef.hidden
        'Do the check on a stored object - which we set.
        'But in this case we just call this with the two items
        'an item is hidden if it is hidden in the view
        Debug.Print(v.Name)
        ' Not hidden means it shows up as a reference in the view, "hidden" is like anything else hidden
        If e.IsHidden(v) Then
            Return fixRef.hidden.ElementHide
        Else
            Return fixRef.hidden.NotHidden

            'hidden categories are not hidden because you cannot easily unhide primary and subcategories the
            ' same way you can with an individual item. You have to actually go into object styles.
            ' I think the best way to tackle that is just to check all categories used on the view and revert
            ' anything not set to visible individually to a visible state. Remember that subcategories are often always visible, so if
            ' you want that category to show up, you have to make the primary and secondary categories shown
            'In either case, do not force any to show so that knowledge of where the content is hidden
            'is maintained - all that you need to know exists in Revit's native tools
        End If

    End Function

End Class
