' Builds Revit legend views that show one sample of every type in a chosen category, each paired
' with a text note filled from formatted parameter values, and can later refresh those notes in
' place. Execute switches the shared parameter file around a call to main, which loops on
' ARScheduleForm until it is cancelled; each pass sets the parameter format, edits the filter,
' calls update, or generates the legend. Generation treats the elements of a template legend view
' as a prototype, copies it once per type, resizes and optionally dimensions each copy, and
' measures it with getBBofElementSet. It then lays the measurements out in rows or columns across
' pages with arrayItemsToPages or arrayItemsToPagesVertical and copies each staged item into
' numbered page views. The shared fmtPars table set by the parameter step feeds every later
' getFormattedParValue call, and the instance fields pDimStyle, pLineStyle and pOffset set in main
' are read by getrefs when dimensions are drawn.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.UI

''' <summary>
''' Manual transaction mode lets the command open and commit its own transactions through
''' Utils.transStart and Utils.transStop, and group them under a TransactionGroup in main.
''' </summary>
<Transaction(TransactionMode.Manual), Journaling(JournalingMode.UsingCommandData)>
Public Class ARSchedule : Implements IExternalCommand

    ''' <summary>
    ''' Set at the start of Execute; main and update use it for regeneration and for the
    ''' TransactionGroup, so it must be assigned before either runs, and being Shared it keeps its
    ''' value between runs in one session.
    ''' </summary>
    Public Shared mdoc As UIDocument
    ''' <summary>
    ''' Set by Execute; main uses its Create factory for the geometry options that expose the curves
    ''' of legend components when per-item dimensions are drawn.
    ''' </summary>
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData

    ''' <summary>
    ''' Parameter format table filled by the cmdParSet branch of main through Utils.getFormattedPars
    ''' and passed to every Utils.getFormattedParValue call; it stays Nothing until that step runs,
    ''' and being Shared it survives between runs of the command in the same session.
    ''' </summary>
    Public Shared fmtPars(,) As String = Nothing

    Public Shared lvals As New SortedList(Of String, myLegendClass) 'holds the count value for the type

    ''' <summary>
    ''' Receives the parameter list derived from fmtPars through Utils.array2LegendParList each time
    ''' the parameter step runs.
    ''' </summary>
    Public Shared currentLeg As New myLegendClass
    Dim allPars As String = ""
    ''' <summary>
    ''' Dimension type, line style and dimension offset chosen on the form; they are instance fields
    ''' because getrefs, an instance method, reads them when it calls createDim, so main must set
    ''' them before any dimension is drawn.
    ''' </summary>
    Private pDimStyle As Autodesk.Revit.DB.DimensionType
    Private pLineStyle As Autodesk.Revit.DB.GraphicsStyle
    Private pOffset As Double

    Public Shared parStart As Integer = 20

    ''' <summary>
    ''' Stores the application and document handles, initialises the shared helpers through
    ''' Utils.myDocInit and calls timedLicenseCheck.regularCheckLicense before anything changes the
    ''' model; the result is always Succeeded, because errors are reported to the user inside main
    ''' rather than returned.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute

        app = commandData.Application.Application
        Dim doc As Autodesk.Revit.DB.Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        Utils.myDocInit(commandData)
        Call timedLicenseCheck.regularCheckLicense()

        ' Command.suspendUpdater is raised for the whole run and cleared in the Finally block, so
        ' the flag cannot stay set if main throws.
        Command.suspendUpdater = True

        Try
            ' Utils.setSharedParameterFileToZentaDex is called twice with different flags before
            ' main and once more with its first flag True in the Finally block, so that last call
            ' runs whether or not main succeeds.
            Call Utils.setSharedParameterFileToZentaDex(False, True, False)
            Call Utils.setSharedParameterFileToZentaDex(False, False, False)
            Call main()
        Finally
            Call Utils.setSharedParameterFileToZentaDex(True, False, False)
            Command.suspendUpdater = False
        End Try
        ' Closes any transaction still open after main returns; main leaves through Exit Sub only
        ' when the form is cancelled or after an abort in the sizing loop, and the abort path has
        ' already rolled back.
        Call Utils.transStop(True, False, False)
        Return Result.Succeeded

    End Function
    ''' <summary>
    ''' Turns off temporary hide/isolate and worksharing display on the view; both callers run it
    ''' just before they query or change hidden elements, and a Nothing view is ignored.
    ''' </summary>
    Function exitTempViewMode(v As View)
        With v
            If Not v Is Nothing Then
                If v.IsInTemporaryViewMode(TemporaryViewMode.TemporaryHideIsolate) Then v.DisableTemporaryViewMode(TemporaryViewMode.TemporaryHideIsolate)
                If v.IsInTemporaryViewMode(TemporaryViewMode.WorksharingDisplay) Then v.DisableTemporaryViewMode(TemporaryViewMode.WorksharingDisplay)
            End If
        End With
    End Function
    ''' <summary>
    ''' Refreshes the text notes of legend pages that already exist without redoing their layout:
    ''' the formatted text is recomputed for every type in the category and written into the note
    ''' nearest to each legend component's expected note position. Returns False on early stops, and
    ''' afterwards lists the types that were not found as a component on any page.
    ''' </summary>
    Function update(vtName As String, legcatName As String, filterRule As String, wrapText As Boolean)
        Dim errStr As String = ""
        Dim legCat As Autodesk.Revit.DB.BuiltInCategory
        Dim legItemsAll As IList(Of Autodesk.Revit.DB.Element)
        Dim v As Autodesk.Revit.DB.View
        Dim hidSet As Autodesk.Revit.DB.ElementSet
        Dim closestNote As Autodesk.Revit.DB.TextNote

        Try
            ' The category's integer id is cast to BuiltInCategory; any exception while resolving
            ' the name is reported and ends the update before the model is touched.
            legCat = Utils.getCat(legcatName, "", Nothing, BuiltInCategory.INVALID).Id.IntegerValue
        Catch ex As Exception

            MsgBox("Unable to use this legend type " & myWrap(legcatName, """", False, False), MsgBoxStyle.OkOnly)
            Return False
        End Try

        ' The True flag makes getInstancesbyBuiltInCategory test filterRule against each instance
        ' rather than its type, the same filtering main applies when generating.
        legItemsAll = getInstancesbyBuiltInCategory(legCat, filterRule, True)

        If legItemsAll.Count = 0 Then MsgBox("No items for category " & legCat.ToString & " found.", MsgBoxStyle.OkOnly) : Return False

        v = Utils.getViewByName(vtName, Nothing, ViewType.Legend, False, True)

        ' Revit does not allow the active view to change while a transaction is open, so the open
        ' transaction is closed here and a new ARLegend transaction is started after the view is
        ' activated.
        Call Utils.transStop(True, False, False)

        If v Is Nothing Then MsgBox("Unable to get view to update " & Utils.wrap(vtName, False, False, ",")) : Exit Function

        MYactiveUIDoc.uidoc.ActiveView = v
        Call Utils.transStart("ARLegend", False)

        ' Another user's workset ownership stops the update; nothing has been changed yet, so the
        ' open transaction is simply closed.
        If Not Utils.getWSIsEditable(v.WorksetId, Nothing) Then
            MsgBox("View is not available to be editted. Current owner is " & Utils.getWSOwnerbyId(v.WorksetId, Nothing))
            Call Utils.transStop(True, False, False)
            Return False
        End If

        Call exitTempViewMode(v)
        ' After generation the prototype stays hidden in each page view, so its hidden elements
        ' provide the reference layout; an empty set stops the update because nothing can be
        ' measured.
        hidSet = getHiddenItemsinView(v, False) 'gets all non-visible items in view

        If hidSet.Size <= 0 Then MsgBox("Unable to find hidden template items. Routine Aborted.") : Return False

        ' modelObjBBminXminY ends as the lowest X and Y over the hidden legend components' boxes,
        ' and modelTextMidPt as a text note's coordinate relative to that corner; since the inner
        ' loop reruns for each component, the last text note in hidSet is measured against the
        ' minimum reached after the last component. Example: corner (2, 1) and a note at (2.5,
        ' 0.4) give an offset of (0.5, -0.6).
        Dim modelObjBBminXminY As XYZ = Nothing
        Dim modelTextMidPt As XYZ = Nothing
        For Each el As Autodesk.Revit.DB.Element In hidSet
            If Not el.Category Is Nothing Then
                Try
                    Select Case el.Category.Name
                        Case "Legend Components"
                            Dim bb As Autodesk.Revit.DB.BoundingBoxXYZ = el.BoundingBox(v)
                            If modelObjBBminXminY Is Nothing Then
                                modelObjBBminXminY = bb.Min
                            Else
                                modelObjBBminXminY = New XYZ(Math.Min(modelObjBBminXminY.X, bb.Min.X), Math.Min(modelObjBBminXminY.Y, bb.Min.Y), 0)
                            End If
                            For Each el3 As Autodesk.Revit.DB.Element In hidSet

                                Try
                                    Select Case el3.Category.Name
                                        Case "Text Notes"
                                            modelTextMidPt = DirectCast(el3, Autodesk.Revit.DB.TextNote).Coord.Subtract(modelObjBBminXminY)
                                    End Select
                                Catch ex As Exception

                                End Try
                            Next

                    End Select
                Catch ex As Exception

                End Try
            End If
        Next
        ' legSet ends with one type id per distinct type to show; the page loop removes each id it
        ' finds on a page, so the ids left over are the ones reported as needing placement.
        Dim legSet As New List(Of ElementId)
        Dim typesToCopy As New List(Of ElementId)

        ' Whether the first element is a FamilyInstance chooses the branch: loadable families are
        ' grouped by symbol, other categories such as walls by their element type id.
        Dim firstItem As Autodesk.Revit.DB.FamilyInstance = TryCast(legItemsAll.First, Autodesk.Revit.DB.FamilyInstance)
        Dim parVal As String = ""
        Dim sortList As New SortedList(Of String, myLegendSortClass)

        If Not firstItem Is Nothing Then
            Dim itemCount = 0

            For Each el As Autodesk.Revit.DB.FamilyInstance In legItemsAll
                Try
                    If Not legSet.Contains(el.Symbol.Id) Then
                        ' Only top-level instances of non in-place families count; instances
                        ' reporting a Width or Height parameter go to typesToCopy and are logged
                        ' as skipped instead of being added.
                        If el.Symbol.Family.IsInPlace = False And el.SuperComponent Is Nothing Then

                            If Utils.chkParExists(el, "Width") Or Utils.chkParExists(el, "Height") Then
                                typesToCopy.Add(el.Id)
                                errStr &= "Skipped:" & el.Symbol.Family.Name & ", " & el.Name & ". Item is curtain wall door or window."
                            Else
                                legSet.Add(el.Symbol.Id)
                                itemCount += 1

                                errStr &= "Adding " & el.Symbol.Id.ToString & ":" & el.Symbol.Family.Name & ", " & el.Name
                            End If
                        Else
                            errStr &= "Skipped:" & el.Symbol.Family.Name & ", " & el.Name & ". Item is inplace."
                        End If
                    End If
                Catch ex As Exception
                    errStr &= ex.Message
                End Try

            Next


            ' itemCount counts only added types, so a category whose instances were all skipped
            ' ends here with a rollback.
            If itemCount = 0 Then MsgBox("Inplace families cannot be processed") : Call Utils.transRollBack(True) : Return False

            errStr &= "Placing " & legSet.Count & " legend family items."

            ' The progress form steps once per distinct type while note texts are gathered and is
            ' closed before any page is edited.
            Dim progressBar1 As New ProgressForm
            progressBar1.HelpButton = True
            progressBar1.pBar.Minimum = 0
            progressBar1.pBar.Maximum = legSet.Count
            progressBar1.pBar.Step = 1
            Call myBringToFront(progressBar1)
            progressBar1.label.Text = "Gathering Information"
            progressBar1.Text = "Gathering Parameter Values"
            progressBar1.Show()

            ' Each type's note text is built once by Utils.getFormattedParValue from the shared
            ' fmtPars table, with the current filter string passed along.
            For Each el As Autodesk.Revit.DB.ElementId In legSet
                Dim item As Autodesk.Revit.DB.FamilySymbol = MYactiveDoc.doc.GetElement(el)
                progressBar1.pBar.PerformStep()
                progressBar1.label.Text = "Gathering information for " & item.Name
                parVal = Utils.getFormattedParValue(item, fmtPars, "", filterRule)

                Dim lsort As New myLegendSortClass
                lsort.ID = el
                lsort.textValue = parVal
                ' Keys are the type id text, the same form the page loop derives from each
                ' component's LEGEND_COMPONENT parameter.
                If Not sortList.ContainsKey(el.ToString) Then sortList.Add(el.ToString, lsort)
            Next
            progressBar1.Close()
        Else
            ' System-type branch: each element's type id is collected once and FamilyInstances are
            ' skipped, since this branch runs only when the first element was not one.
            For i As Integer = 0 To legItemsAll.Count - 1
                Try
                    Dim legEl As Autodesk.Revit.DB.ElementId = legItemsAll(i).Id
                    Dim el1 As Autodesk.Revit.DB.Element = MYactiveDoc.doc.GetElement(legEl)

                    legEl = el1.GetTypeId

                    If TypeOf (el1) Is Autodesk.Revit.DB.FamilyInstance Then Continue For

                    If Not legSet.Contains(legEl) Then
                        legSet.Add(legEl)
                    End If
                Catch ex As Exception
                    errStr &= ex.Message
                End Try

            Next
            For Each el As Autodesk.Revit.DB.ElementId In legSet

                Dim elItem As Autodesk.Revit.DB.Element = MYactiveDoc.doc.GetElement(el)
                parVal = Utils.getFormattedParValue(elItem, fmtPars, "", filterRule)
                Dim lsort As New myLegendSortClass
                lsort.ID = el
                lsort.textValue = parVal

                sortList.Add(el.ToString, lsort)


            Next
        End If

        ' Visits the views Utils.getViewsByName returns for vtName; main names its later pages
        ' vtName followed by the page number, and each view is refreshed in its own transaction.
        For Each viewO1 As View In Utils.getViewsByName(vtName, Nothing, ViewType.Undefined, True)
            ' A collector scoped to a view returns the elements visible in it; an empty view ends
            ' the whole update with a message.
            Dim lNotes As IList(Of Element) = (New FilteredElementCollector(MYactiveDoc.doc, viewO1.Id).WhereElementIsNotElementType).ToElements

            If lNotes.Count = 0 Then MsgBox("No items to update.") : Exit Function
            Utils.transStart("Updating " & viewO1.Name, False)
            For Each el As Autodesk.Revit.DB.Element In lNotes
                If Not el.IsHidden(viewO1) Then

                    If Not el.Category Is Nothing Then
                        Select Case el.Category.Name
                            Case "Legend Components"
                                Dim bb As Autodesk.Revit.DB.BoundingBoxXYZ = el.BoundingBox(viewO1)
                                Dim localModelTextMidPt As XYZ = bb.Min.Add(modelTextMidPt) 'where it should be

                                ' Picks the visible text note whose offset from this component's
                                ' box minimum is closest to the reference offset from the
                                ' template; 999999 is the starting distance and a match within
                                ' 0.001 ends the search early. Example: reference (0.5, -0.6) and
                                ' a note exactly at that offset give distance 0 and stop the loop.
                                Dim minD As Double = 999999
                                Dim tn As Autodesk.Revit.DB.TextNote = Nothing
                                For Each el3 As Autodesk.Revit.DB.Element In lNotes
                                    If Not el3.IsHidden(viewO1) Then

                                        Try
                                            Select Case el3.Category.Name
                                                Case "Text Notes"
                                                    tn = el3
                                                    Dim posDelta As Double = XYZMath.FindDistance(DirectCast(tn, Autodesk.Revit.DB.TextNote).Coord.Subtract(el.BoundingBox(viewO1).Min), modelTextMidPt, False)
                                                    If posDelta < minD Then
                                                        minD = posDelta
                                                        closestNote = tn
                                                    End If
                                                    If Math.Abs(posDelta) < 0.001 Then Exit For
                                            End Select
                                        Catch ex As Exception

                                        End Try
                                    End If
                                Next

                                ' LEGEND_COMPONENT holds the type this component displays;
                                ' removing it from legSet marks that type as placed, and its id
                                ' text is the sortList key.
                                Dim fmID As Autodesk.Revit.DB.ElementId = el.Parameter(BuiltInParameter.LEGEND_COMPONENT).AsElementId
                                Dim fmID2 As String = fmID.ToString
                                If legSet.Contains(fmID) Then legSet.Remove(fmID)
                                If sortList.ContainsKey(fmID2) Then
                                    Dim par4 = sortList(fmID2)
                                    ' The note's width is read before the text changes and, when
                                    ' wrapping is on, written back afterwards so the note keeps
                                    ' the width it had before the new text was assigned.
                                    Dim w0 As Double = closestNote.Width
                                    Debug.Print("Pre: " & w0)


                                    Dim newVal As String = sortList(fmID2).textValue
                                    closestNote.Text = newVal

                                    If wrapText Then
                                        closestNote.Width = w0

                                    End If
                                Else
                                    ' Components that show a type outside the current filtered set
                                    ' get a fixed placeholder text instead.
                                    closestNote.Text = "Item not in use"
                                End If

                        End Select
                    End If

                End If
            Next
            ' Regenerate runs before the transaction is committed so the new note texts are laid
            ' out in the view.
            Call zoomFitView(viewO1)
            mdoc.Document.Regenerate()
            Call Utils.transStop(True, False, False)
        Next

        ' Types still in legSet never appeared as a component on any page; each is listed with {
        ' between fields for Utils.advancedErrorlogbox, whose header names the three fields
        ' Message, Family and Type.
        If legSet.Count > 0 Then
            Dim mf As String = ""
            Dim fi As Autodesk.Revit.DB.Element

            For Each mf2 As Autodesk.Revit.DB.ElementId In legSet
                fi = mf2.myGetElement(Nothing)
                mf &= "Requires placement{" & fi.myGetFamilyName("NotSet", False) & "{" & fi.Name & "}"
            Next
            Dim caption As String = "Missing Items requiring rectification"
            Call Utils.advancedErrorlogbox(mf, caption, "OK", "{", "}", "Message{Family{Type", False, "ARLEGEND", False, 2.0, 2, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
        End If
    End Function

    ''' <summary>
    ''' Collects the parameter names available on a list of elements for the filter dialog. The
    ''' check-box options are stored on ImportExportAnything before tableParVals runs, categories
    ''' are de-duplicated by name so each is passed once, and the result is de-duplicated and
    ''' optionally narrowed by the user through Utils.parsSelect.
    ''' </summary>
    Public Shared Function getPars(el As List(Of Autodesk.Revit.DB.Element), Optional pickPars As Boolean = False, Optional cbType As Boolean = True, Optional cbhost As Boolean = True, Optional cbhostType As Boolean = True, Optional cbroom As Boolean = True, Optional cbCommonPars As Boolean = False)
        ImportExportAnything.cbHost = cbhost
        ImportExportAnything.cbHostType = cbhostType
        ImportExportAnything.cbType = cbType
        ImportExportAnything.cbCommon = cbCommonPars
        ImportExportAnything.cbRoom = cbroom
        Dim id As String = ""
        Dim res As String()
        Dim cList As New List(Of Autodesk.Revit.DB.Category)
        Dim cSL As New SortedList(Of String, Autodesk.Revit.DB.Category)

        For Each e As Autodesk.Revit.DB.Element In el
            If Not e.Category Is Nothing Then
                If Not cSL.ContainsKey(e.Category.Name) Then
                    cList.Add(e.Category)
                    cSL.Add(e.Category.Name, e.Category)
                End If
            End If
        Next

        ' When the first call returns Nothing the same call is repeated with its final flag True;
        ' res is then checked for Nothing below and a Nothing result ends with a message.
        res = ImportExportAnything.tableParVals(cList, False, True, False, Nothing, True, Nothing, True, False, ":", cbCommonPars, Nothing, False, el, id, False, False, False, False)

        If res Is Nothing Then
            Call ImportExportAnything.tableParVals(cList, False, True, False, Nothing, True, Nothing, True, False, ":", cbCommonPars, Nothing, False, el, id, False, False, False, True)
        End If

        If el Is Nothing Then MsgBox("There are no items matching your selected category(s) in this project.") : Return Nothing
        If el.Count = 0 Then MsgBox("There are no items matching your selected category(s) in this project.") : Return Nothing

        If res Is Nothing Then MsgBox("Unable to find parameters. Sorry") : Return Nothing
        res = Utils.checkForDuplicates(res)

        Dim cat As Integer = 0
        Dim keepFirst As Boolean = True
        ' cat is passed to Utils.parsSelect together with keepFirst when the user is asked to pick
        ' parameters, so the selection list knows what its first entry is.
        If res(0) = "UniqueID" Then cat = 1 'first par is UniqueID
        If res(0) = "Category" Then cat = 3 'in this case no elements are empty means none are in links

        If pickPars = True Then
            res = Utils.parsSelect(res, keepFirst, cat, False, "|", "impExp")
        End If
        Return res
    End Function

    ''' <summary>
    ''' Runs the dialog loop behind the ReName label: every branch except cancel and a sizing abort
    ''' jumps back there, so the form reopens after each setting change, update, error or finished
    ''' legend. A generation run works inside one TransactionGroup that is assimilated at the end
    ''' and on most error paths, so the many inner transactions collapse into a single undo step.
    ''' </summary>
    Public Sub main()


        Dim form1 As New ARScheduleForm


        Dim typeCat As Autodesk.Revit.DB.BuiltInCategory
        Dim legendList As IList(Of Autodesk.Revit.DB.Element)
        Dim myview As Autodesk.Revit.DB.View
        Dim firstInstance As Autodesk.Revit.DB.Element
        Dim firstInstType As Autodesk.Revit.DB.Element
        Dim sillht As Double


        If Not form1.IsDisposed Then
            Dim xXstart As Double
            Dim yYstart As Double
            Dim xgap As Double
            Dim ygap As Double
            Dim pageWidth As Double
            Dim pageHeight As Double
            Dim typeName_known As String
            Dim viewTemplateName As String
            Dim legendCategoryName As String
            Dim dimPerItem As Boolean
            Dim swapxy As Boolean
            Dim onGrid As Boolean
            Dim sortPar As String
            Dim errStr As String = ""
            Dim wrapText As Boolean = True
            Dim ipar As Integer = 0

            ' Only warns; the form still opens so the user can choose another template view.
            If Utils.getViewByName(form1.comboViewTemplate.Text, Nothing, ViewType.Legend, False, False) Is Nothing Then
                MsgBox("There is no Legend view named " & form1.comboViewTemplate.Text & ". Please create this or select an alternative Legend Template.")
            End If

' ReName is the loop head; ShowDialog is called on the same form instance each time, so field
' values carry over from one pass to the next.
ReName:     If System.Windows.Forms.DialogResult.OK = form1.ShowDialog() Then

                Utils.Abort = False
                ' Validation failures reopen the form without touching the model.
                If verifyFields(form1) = False Then GoTo ReName

                ' The button that closed the dialog is read from ActiveControl: cmdUpd refreshes
                ' existing pages, cmdParSet and cmdFilterSet edit settings, and any other OK
                ' generates the legend.
                If form1.ActiveControl.Equals(form1.cmdUpd) Then
                    Call update(form1.comboViewTemplate.Text, form1.comboLegType.Text, form1.tbFilter.Text, form1.cbWrapText.Checked)
                    GoTo ReName
                End If


                ' IndexOf gives -1 for text not in the list, which the +1 turns into 0.
                Dim typeIndex = form1.comboLegTemplateName.Items.IndexOf(form1.comboLegTemplateName.Text) + 1
                If typeIndex = -1 Then typeIndex = 0

                ' An empty combo text falls back to the selected item before the category is
                ' resolved.
                If form1.comboLegType.Text = "" Then form1.comboLegType.Text = form1.comboLegType.SelectedItem
                Try
                    typeCat = Utils.getCat(form1.comboLegType.Text, "", Nothing, BuiltInCategory.INVALID).Id.IntegerValue
                Catch ex As Exception

                    MsgBox("Unable to use legend type " & form1.comboLegType.Text)
                    GoTo ReName
                End Try

                ' The unfiltered instance list serves the settings branches; the generate branch
                ' re-queries with the filter below.
                legendList = getInstancesbyBuiltInCategory(typeCat, "", False) 'get first instance of type

                If legendList.Count = 0 Then MsgBox("No items for category " & typeCat.ToString & " found.") : GoTo ReName

                If form1.ActiveControl.Equals(form1.cmdParSet) Then

                    'Process Parameters and set tbparam set
                    firstInstType = getFirstFamilyTypebyBuiltInCategory(typeCat)
                    Dim legPars As String = ""

                    ' fmtPars is built from the first element type of the category, with extraPars
                    ' offered alongside its own parameters; legPars comes back filled with the
                    ' display text shown in tbPars and its tooltip, and currentLeg receives the
                    ' derived list.
                    If Not firstInstType Is Nothing Then
                        fmtPars = Utils.getFormattedPars(firstInstType, legPars, fmtPars, extraPars, True)
                        currentLeg.parametersS = Utils.array2LegendParList(fmtPars)
                    Else
                        MsgBox("No items of type " & typeCat.ToString)
                        GoTo ReName
                    End If

                    form1.tbPars.Text = legPars
                    form1.ToolTip1.SetToolTip(form1.tbPars, legPars)
                    If typeIndex < 0 Then typeIndex = 0

                    GoTo ReName


                ElseIf form1.ActiveControl.Equals(form1.cmdFilterSet) Then
                    ' The filter dialog is offered the parameters of the category's instances plus
                    ' the fixed names from extraPars; an unchanged filter just reopens the form.
                    Dim passPars() As String = getPars(legendList)
                    passPars = Utils.combineArrays(passPars, extraPars, True)
                    Dim f As New filterForm(passPars, form1.tbFilter.Text, False)
                    If f.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        If form1.tbFilter.Text = filterForm.pubFilter Then GoTo ReName
                        form1.tbFilter.Text = filterForm.pubFilter

                    End If
                    GoTo ReName

                Else

                    ' With a filter, instances are tested one by one; an empty result restores the
                    ' unfiltered list and reopens the form so the filter can be corrected.
                    If Not String.IsNullOrWhiteSpace(form1.tbFilter.Text) Then legendList = getInstancesbyBuiltInCategory(typeCat, form1.tbFilter.Text, True)

                    If legendList.Count = 0 Then MsgBox("No items found for category and filter combination." & myRepeat(vbCrLf, 2) & "Category: " & typeCat.ToString & ", Filter: " & form1.tbFilter.Text) : legendList = getInstancesbyBuiltInCategory(typeCat, "", False) : GoTo ReName 'get first instance of type

                End If

                sillht = Val(5) / 2

                ' This transaction covers the value conversions and view checks below and is
                ' closed before the template view is activated.
                Call Utils.transStart("ARLegend", False)

                ' Grid steps are converted from project units to internal units and passed through
                ' Utils.stripQuote; they act as minimum cell sizes in the layout when onGrid is
                ' checked.
                xXstart = Utils.stripQuote(Utils.unitsProjtoNative(form1.tbX.Text, Nothing))
                yYstart = Utils.stripQuote(Utils.unitsProjtoNative(form1.tbY.Text, Nothing))
                pageWidth = Utils.unitsProjtoNative(form1.tbPageWidth.Text, Nothing)
                pageHeight = Utils.unitsProjtoNative(form1.tbPageHeight.Text, Nothing)
                ' Unreadable gap values roll back the open transaction and reopen the form.
                Try

                    xgap = Utils.stripQuote(Utils.unitsProjtoNative(form1.tbXGap.Text, Nothing))
                    ygap = Utils.stripQuote(Utils.unitsProjtoNative(form1.tbYGap.Text, Nothing))
                Catch ex As Exception
                    MsgBox("Enter valid xGap and yGap values")
                    Call Utils.transRollBack(True)

                    GoTo ReName
                End Try
                typeName_known = Utils.stripQuote(form1.comboSS.Text)
                viewTemplateName = form1.comboViewTemplate.Text
                legendCategoryName = form1.comboLegType.Text
                pDimStyle = getDimStyle(form1.comboDStyle.Text)
                pLineStyle = getLineStyle(form1.comboLStyle.Text)


                ' pOffset, pDimStyle and pLineStyle are stored in instance fields for getrefs and
                ' createDim.
                pOffset = Utils.unitsProjtoNative(form1.tbDimOffset.Text, Nothing)
                dimPerItem = form1.cbDim.Checked
                swapxy = form1.cbSwapXY.Checked
                onGrid = form1.cbOnGrid.Checked
                ' With onGrid off the grid steps become 0, which turns snapping off because the
                ' layout functions snap only when minX or minY is above 0.
                If onGrid = False Then xXstart = 0 : yYstart = 0
                sortPar = form1.comboSortPar.Text

                wrapText = form1.cbWrapText.Checked


            Else
                ' Cancel is one of only two ways out of the loop; the other is an abort during the
                ' sizing pass.
                form1.Dispose()
                Exit Sub
            End If

            ' The template legend view must exist and its workset must be editable; a failure
            ' closes the transaction and reopens the form.
            myview = Utils.getViewByName(form1.comboViewTemplate.Text, Nothing, ViewType.Legend, False, True)  'to display text note
            If myview Is Nothing Then
                MsgBox("Unable to get view " & Utils.wrap(form1.comboViewTemplate.Text, False, False, ","))
                Call Utils.transStop(True, False, False)
                GoTo ReName
            End If

            If Not Utils.getWSIsEditable(myview.WorksetId, Nothing) Then
                MsgBox("View is not available to be editted. Current owner is " & Utils.getWSOwnerbyId(myview.WorksetId, Nothing))
                Call Utils.transStop(True, False, False)
                GoTo ReName
            End If
            Call Utils.transStop(True, False, False)
            ' The view is activated only after the transaction has closed, since the active view
            ' cannot change inside a transaction.
            MYactiveUIDoc.uidoc.ActiveView = myview

            ' From here on all generation transactions run inside this group; the error paths
            ' below roll back the open transaction and call Assimilate before reopening the form.
            Dim actTrans As New Autodesk.Revit.DB.TransactionGroup(mdoc.Document, "ARLegend")
            actTrans.Start()
            Dim toDelSet As Autodesk.Revit.DB.ElementSet


            Call Utils.transStart("ARLegend-Template Activated", False)

            Call exitTempViewMode(myview)
            ' Hidden items mean the view still holds output from an earlier run, which hides the
            ' prototype at its end: Yes deletes the visible output and unhides the prototype,
            ' returning it as toDelSet; No rolls back and reopens the form.
            If chkHiddenItemsinView(myview) = True Then
                If MsgBox("There are hidden items in this view. Do you wish to regenerate this template?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    Call deleteVisibleItemsfromView(myview, False)

                    toDelSet = getHiddenItemsinView(myview, True)
                Else
                    Call Utils.transRollBack(True)
                    actTrans.Assimilate()
                    GoTo ReName
                End If
            Else
                If myview Is Nothing Then
                    MsgBox("Unable to get view " & Utils.wrap(form1.comboViewTemplate.Text, False, False, ","))
                    Utils.transRollBack(True)
                    actTrans.Assimilate()
                    GoTo ReName
                End If
                MYactiveUIDoc.uidoc.ActiveView = myview

                ' Without hidden items every visible element of the view becomes the prototype,
                ' which needs at least a legend component and a text note, so fewer than two
                ' elements stops here.
                Dim items As IList(Of Element) = (New FilteredElementCollector(MYactiveDoc.doc, myview.Id).WhereElementIsNotElementType).ToElements()

                If items.Count < 2 Then 'should be at least 2

                    If items.Count = 1 Then
                        MsgBox("You must have both a model item (door, window, ...) and a sample text item. Please rectify and try again.")
                    Else
                        MsgBox("You must have a model item (door, window, ...) and a sample text item. Please place items and try again.")
                    End If

                    Utils.transRollBack(True)
                    actTrans.Assimilate()
                    GoTo ReName
                End If

                Dim hidSet As Autodesk.Revit.DB.ElementSet = New ElementSet

                For Each i As Autodesk.Revit.DB.Element In items
                    hidSet.Insert(i)
                Next
                toDelSet = hidSet
            End If


            Dim typesToCopy As New List(Of ElementId)
            Dim legendSet As New List(Of ElementId)
            ' The first element decides the branch the same way as in update.
            firstInstance = legendList.First
            Dim firstInstance2 As Autodesk.Revit.DB.FamilyInstance = TryCast(firstInstance, Autodesk.Revit.DB.FamilyInstance)

            Dim parVal As String = ""
            Dim sortlist As New SortedList(Of String, myLegendSortClass)

            sortPar = form1.comboSortPar.Text


            If Not firstInstance2 Is Nothing Then
                Dim itemCount2 = 0
                For Each el As Autodesk.Revit.DB.FamilyInstance In legendList
                    Try
                        If Not legendSet.Contains(el.Symbol.Id) Then
                            ' Same selection rules as in update: in-place families, nested
                            ' components and instances reporting Width or Height are skipped, and
                            ' each decision is logged in errStr.
                            If el.Symbol.Family.IsInPlace = False And el.SuperComponent Is Nothing Then

                                If Utils.chkParExists(el, "Width") Or Utils.chkParExists(el, "Height") Then
                                    typesToCopy.Add(el.Id)
                                    errStr &= "Skipped:" & el.Symbol.Family.Name & ", " & el.Name & vbCrLf & vbTab & ". Item is variable width/height or curtain wall door/window." & vbCrLf
                                Else
                                    legendSet.Add(el.Symbol.Id)
                                    itemCount2 += 1
                                    errStr &= "Adding " & el.Symbol.Id.ToString & ":" & el.Symbol.Family.Name & ", " & el.Name & vbCrLf
                                End If
                            Else
                                errStr &= "Skipped:" & el.Symbol.Family.Name & ", " & el.Name & vbCrLf & vbTab & ". Item is inplace family." & vbCrLf
                            End If
                        End If
                    Catch ex As Exception
                        errStr &= ex.Message & vbCrLf
                    End Try
                Next

                ' When nothing qualifies the message includes errStr, so the user sees each
                ' skipped family and its reason.
                If itemCount2 = 0 Then MsgBox("No scheduleable families have been found." & myRepeat(vbCrLf, 2) & "Inplace, Variable Width/Height, and Curtain Wall Doors/Windows cannot be processed" & myRepeat(vbCrLf, 2) & errStr) : Call Utils.transRollBack(True) : actTrans.Assimilate() : GoTo ReName

                Dim progressBar1 As New ProgressForm
                progressBar1.HelpButton = True
                progressBar1.pBar.Minimum = 0
                progressBar1.pBar.Maximum = legendSet.Count
                progressBar1.pBar.Step = 1
                Call myBringToFront(progressBar1)
                progressBar1.label.Text = "Gathering Information"
                progressBar1.Text = "Gathering Parameter Values"
                progressBar1.Show()

                For Each el As Autodesk.Revit.DB.ElementId In legendSet

                    Dim item As Autodesk.Revit.DB.FamilySymbol = MYactiveDoc.doc.GetElement(el)
                    progressBar1.pBar.PerformStep()
                    progressBar1.label.Text = "Gathering information for " & item.Name
                    parVal = Utils.getFormattedParValue(item, fmtPars, "", form1.tbFilter.Text)


                    ' The sort key is the sortPar value with its first number replaced by
                    ' Utils.padNum(st2, 10), so numbers of different digit counts sit at a fixed
                    ' width when the SortedList compares keys as text; a value without a number
                    ' stays as read.
                    Dim sortLstr As String = Utils.GetSetParVal(item, sortPar, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                    Dim st2 As String = Utils.findFirstNum(sortLstr, 1)
                    If Not st2 Is Nothing Then
                        sortLstr = sortLstr.Replace(st2, Utils.padNum(st2, 10))
                    End If

                    Dim lsort As New myLegendSortClass
                    lsort.ID = el
                    lsort.textValue = parVal
                    lsort.SortName = sortLstr


                    ' Type name and id are appended to the sort text so two types with the same
                    ' sort value still get separate entries; sortlist order is the order in which
                    ' items are sized and placed.
                    If Not sortlist.ContainsKey(sortLstr & item.Name & el.ToString) Then sortlist.Add(sortLstr & item.Name & el.ToString, lsort)
                    ' DoEvents keeps the progress form responsive; Utils.Abort is tested right
                    ' after, and an abort rolls back, assimilates and reopens the form.
                    System.Windows.Forms.Application.DoEvents()

                    If Utils.Abort = True Then progressBar1.Close() : Utils.transRollBack(True) : actTrans.Assimilate() : GoTo ReName
                Next
                progressBar1.Close()
            Else

                ' Non-family branch: type ids are collected once each, FamilyInstances are skipped
                ' and curtain wall types are left out.
                For i As Integer = 0 To legendList.Count - 1
                    Try
                        Dim legEl As Autodesk.Revit.DB.ElementId = legendList.Item(i).Id
                        Dim lEl As Autodesk.Revit.DB.Element = MYactiveDoc.doc.GetElement(legEl)

                        legEl = lEl.GetTypeId
                        Dim le As Autodesk.Revit.DB.ElementType = MYactiveDoc.doc.GetElement(legEl)


                        If TypeOf (lEl) Is Autodesk.Revit.DB.FamilyInstance Then Continue For

                        If Not legendSet.Contains(legEl) Then
                            Dim wallT As Autodesk.Revit.DB.WallType = TryCast(le, Autodesk.Revit.DB.WallType)
                            If Not wallT Is Nothing Then
                                If wallT.Kind.Equals(Autodesk.Revit.DB.WallKind.Curtain) Then Continue For
                            End If
                            legendSet.Add(legEl)
                        End If


                    Catch ex As Exception
                        errStr &= ex.Message
                    End Try
                Next

                For Each el As Autodesk.Revit.DB.ElementId In legendSet
                    Dim ip As Integer = parStart

                    Dim elItem As Autodesk.Revit.DB.Element = MYactiveDoc.doc.GetElement(el)
                    parVal = Utils.getFormattedParValue(elItem, fmtPars, "", form1.tbFilter.Text)

                    Dim sortLstr As String = Utils.GetSetParVal(elItem, sortPar, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

                    Dim st2 As String = Utils.findFirstNum(sortLstr, 1)
                    If Not st2 Is Nothing Then sortLstr = sortLstr.Replace(st2, Utils.padNum(st2, 10))

                    Dim lsort As New myLegendSortClass
                    lsort.ID = el
                    lsort.textValue = parVal
                    lsort.SortName = sortLstr
                    ' Keys stay unique because legendSet holds each type id once and the id is
                    ' part of the key.
                    sortlist.Add(sortLstr & elItem.Name & el.ToString, lsort)

                Next
            End If
            ' An empty sortlist means no type survived the selection; errStr shows why.
            If sortlist.Count = 0 Then MsgBox("No scheduleable types have been found." & myRepeat(vbCrLf, 2) & errStr) : Call Utils.transRollBack(True) : actTrans.Assimilate() : GoTo ReName

            ' ipos3 and itemCount are reloaded from the layout result in the placement loop; ipos4
            ' counts filled text notes and is reported at the end.
            Dim ipos3 As Integer = 0 'count items placed in a row
            Dim itemCount As Integer = 0
            Dim pageNum As Integer = 0
            Dim ipos4 As Integer = 0 'count text notes filled
            Dim minD As Double = 0

            Dim translation As XYZ
            ' modelObBB is the top-left corner (min X, max Y) of the first legend component in the
            ' prototype; moving the whole prototype by its negation puts that corner at the
            ' origin, so every copy and layout offset is measured from the same point. Example: a
            ' box from (3, 1) to (5, 4) gives (3, 4) and the prototype moves by (-3, -4).
            Dim modelObBB As XYZ
            For Each el As Autodesk.Revit.DB.Element In toDelSet
                If Not el.Category Is Nothing Then
                    Select Case el.Category.Name
                        Case "Legend Components"
                            Dim bb As Autodesk.Revit.DB.BoundingBoxXYZ = el.BoundingBox(myview)
                            modelObBB = New XYZ(bb.Min.X, bb.Max.Y, 0)
                            Exit For
                    End Select
                End If
            Next

            ' A prototype without a legend component cannot be measured, so generation stops here.
            If modelObBB Is Nothing Then MsgBox("You must have a model item (door, window, ...) and a sample text item. Please place items and try again.") : Call Utils.transRollBack(True) : actTrans.Assimilate() : GoTo ReName

            If Not modelObBB.Equals(XYZ.Zero) Then
                For Each el As Autodesk.Revit.DB.Element In toDelSet
                    If Not el.Category Is Nothing Then
                        el.Location.Move(modelObBB.Negate)
                    End If
                Next
                ' The move is committed and a new transaction started so the bounding boxes read
                ' next reflect the moved prototype.
                Call Utils.transStop(False, False, False)
                Call Utils.transStart("ARLegend-Template Activated", False)

            End If

            ' elevMin takes the box minimum of an elevation-view component (name containing
            ' (Elevation), midPt the box centre of the other components, and minD the X distance
            ' from a text note to a component's box minimum; with several components or notes the
            ' last pair visited wins. minD later keeps each note at the same horizontal offset
            ' from its component.
            Dim elevMin As XYZ
            Dim midPt As XYZ
            For Each el As Autodesk.Revit.DB.Element In toDelSet
                If Not el.Category Is Nothing Then
                    Try
                        Select Case el.Category.Name
                            Case "Legend Components"
                                If el.Name.Contains("(Elevation") Then
                                    elevMin = el.BoundingBox(myview).Min
                                Else
                                    midPt = XYZMath.FindMidPoint(el.BoundingBox(myview).Min, el.BoundingBox(myview).Max)

                                End If
                                For Each el3 As Autodesk.Revit.DB.Element In toDelSet

                                    Try
                                        Select Case el3.Category.Name
                                            Case "Text Notes"
                                                minD = DirectCast(el3, Autodesk.Revit.DB.TextNote).Coord.X - el.BoundingBox(myview).Min.X
                                        End Select
                                    Catch ex As Exception

                                    End Try
                                Next


                        End Select
                    Catch ex As Exception

                    End Try
                End If
            Next


            Dim progressBar3 As New ProgressForm
            progressBar3.HelpButton = True
            progressBar3.pBar.Minimum = 0

            progressBar3.pBar.Maximum = sortlist.Count
            progressBar3.pBar.Step = 1
            Call myBringToFront(progressBar3)
            progressBar3.Text = "Determining size of Legend Items"
            progressBar3.label.Text = "Processing" & sortlist.ElementAt(0).Value.SortName
            progressBar3.Show()

            Dim curOffset As Double = 0
            ' tFormat starts at the elevation component's minimum and is the Y line on which each
            ' resized elevation's bottom is aligned; without an elevation component the elevation
            ' pass finds nothing to move.
            Dim tFormat As XYZ = elevMin
            Dim startIdx As Integer = 0

            Dim ParValText As String
            Dim ParValID As ElementId
            ' Sizing runs in its own transaction: each type gets a staged copy of the prototype
            ' that is resized, dimensioned and measured, and the staged copies are deleted once
            ' their final copies exist.
            Call Utils.transStop(False, False, False)
            Call Utils.transStart("ARLegend - Size Items", False)

            ' smlArr has one row per sorted item holding the six measurements from
            ' getBBofElementSet, widened later by the layout functions; allSet keeps each staged
            ' copy under the same row index.
            Dim smlArr As String(,) = New String(sortlist.Count - 1, 5) {}
            Dim allSet As New SortedList(Of Integer, Autodesk.Revit.DB.ElementSet)
            For i As Integer = startIdx To sortlist.Count - 1

                progressBar3.pBar.PerformStep()
                ipar = i
                ParValText = sortlist.ElementAt(ipar).Value.SortName
                progressBar3.label.Text = "Processing " & ParValText 'compare current to past and look for change
                System.Windows.Forms.Application.DoEvents()
                If Utils.Abort = True Then progressBar3.Close() : Utils.transRollBack(True) : actTrans.Assimilate() : GoTo ReName
                ParValText = sortlist.ElementAt(ipar).Value.textValue
                ParValID = sortlist.ElementAt(ipar).Value.ID
                Dim itemOffsett = itemCount * yYstart
                If yYstart = 0 Then itemOffsett = curOffset

                Dim floorElevationOffset As Double = 0

                ' Loadable types give fs2 and wall types give wd; the other stays Nothing, and the
                ' dimension code takes its values from whichever is set.
                Dim fs2 As Autodesk.Revit.DB.FamilySymbol = TryCast(MYactiveDoc.doc.GetElement(ParValID), Autodesk.Revit.DB.FamilySymbol)
                ' familySillHeights returns text with the first matching instance's sill height,
                ' converted here to Double; a type with no placed instances raises an exception
                ' and the offset stays 0.
                If fs2 IsNot Nothing And form1.cbDim.Checked = True Then
                    Try
                        floorElevationOffset = familySillHeights(fs2, True)
                    Catch ex As Exception
                        floorElevationOffset = 0
                    End Try
                End If
                Dim wd As Autodesk.Revit.DB.WallType = TryCast(MYactiveDoc.doc.GetElement(ParValID), Autodesk.Revit.DB.WallType)

                ' Copies the prototype in place with zero shift, leaving the prototype untouched
                ' for the next type.
                Dim Set1 As Autodesk.Revit.DB.ElementSet = copyElementSet(toDelSet, 0, 0)

                ipos3 += 1 'count items placed in a row

                ' locX1 and width1 carry the elevation component's centre X and width into the
                ' second pass; -999 marks that no elevation component was found.
                Dim locX1 As Double = 0
                Dim width1 As Double = -999
                For Each el2 As Autodesk.Revit.DB.Element In Set1
                    Try
                        If el2.Category Is Nothing Then Continue For

                        Select Case el2.Category.Name
                            Case "Legend Components"
                                ' The elevation component is switched to this type and regenerated
                                ' so its box has the new size, then moved right by half its width
                                ' minus half the grid X step, and vertically so its bottom sits on
                                ' tFormat.Y raised by the sill offset in internal units. Example:
                                ' width 3, grid step 4 and a bottom 0.5 below tFormat.Y with no
                                ' sill move it by (-0.5, 0.5).
                                If el2.Name.Contains("(Elevation") Then
                                    el2.Parameter(BuiltInParameter.LEGEND_COMPONENT).Set(ParValID)
                                    Debug.Print(ParValID.myGetElement(Nothing).Name)

                                    mdoc.Document.Regenerate()

                                    Dim bbXminusbbXmin = el2.BoundingBox(myview).Max.X - el2.BoundingBox(myview).Min.X
                                    el2.Location.Move(New XYZ(bbXminusbbXmin / 2 - xXstart / 2, tFormat.Y - el2.BoundingBox(myview).Min.Y + CDbl(Utils.unitsProjtoNative(CStr(floorElevationOffset), Nothing)), 0))
                                    locX1 = (el2.BoundingBox(myview).Max.X + el2.BoundingBox(myview).Min.X) / 2
                                    width1 = bbXminusbbXmin
                                End If
                        End Select
                    Catch ex As Exception

                    End Try
                Next


                ' Second pass: every component gets the type; non-elevation views are centred on
                ' locX1 and, when an elevation was found, their LEGEND_COMPONENT_LENGTH takes the
                ' elevation's width so plan and elevation line up. translation keeps the last
                ' component's box minimum for placing the text note.
                For Each el2 As Autodesk.Revit.DB.Element In Set1
                    Try
                        If el2.Category Is Nothing Then Continue For

                        Select Case el2.Category.Name
                            Case "Legend Components"
                                el2.Parameter(BuiltInParameter.LEGEND_COMPONENT).Set(ParValID)
                                Debug.Print(ParValID.myGetElement(Nothing).Name)
                                mdoc.Document.Regenerate()
                                Dim compMaxX = el2.BoundingBox(myview).Max.X
                                Dim minX = el2.BoundingBox(myview).Min.X
                                If Not el2.Name.Contains("(Elevation") Then

                                    Dim centerme = (el2.BoundingBox(myview).Max.X - el2.BoundingBox(myview).Min.X) / 2
                                    el2.Location.Move(New XYZ(locX1 - centerme, 0, 0))

                                    If Not width1 = -999 Then el2.Parameter(BuiltInParameter.LEGEND_COMPONENT_LENGTH).Set(width1)

                                End If

                                translation = el2.BoundingBox(myview).Min
                        End Select
                    Catch ex As Exception

                    End Try
                Next


                ' Third pass: with dimPerItem checked, helper detail curves are drawn from the
                ' component's view geometry plus its four box edges, getrefs looks for parallel
                ' helpers spaced by the wanted size and dimensions them, and the helpers are
                ' deleted again; the dimensions collect in subElements.
                Dim subElements As Autodesk.Revit.DB.ElementSet = New ElementSet
                For Each el2 As Autodesk.Revit.DB.Element In Set1
                    Try
                        If el2.Category Is Nothing Then Continue For

                        Select Case el2.Category.Name
                            Case "Legend Components"
                                el2.Parameter(BuiltInParameter.LEGEND_COMPONENT).Set(ParValID)

                                mdoc.Document.Regenerate()
                                If dimPerItem = True Then
                                    Dim negElSet As New Autodesk.Revit.DB.ElementSet
                                    Dim geomOpt As Autodesk.Revit.DB.Options = app.Create.NewGeometryOptions()

                                    ' References and the view setting are requested on the
                                    ' geometry options; only curves inside GeometryInstance symbol
                                    ' geometry are used, moved into place by the instance
                                    ' transform, and zero-length curves are skipped.
                                    geomOpt.ComputeReferences = True
                                    geomOpt.IncludeNonVisibleObjects = True
                                    geomOpt.View = myview
                                    Dim geomObj As Autodesk.Revit.DB.GeometryElement = el2.Geometry(geomOpt)
                                    For Each geomInst As Object In geomObj
                                        Dim geomInst2 As Autodesk.Revit.DB.GeometryInstance = TryCast(geomInst, Autodesk.Revit.DB.GeometryInstance)
                                        If Not geomInst2 Is Nothing Then
                                            For Each insObj As Autodesk.Revit.DB.GeometryObject In geomInst2.SymbolGeometry
                                                Try
                                                    Dim insCurve As Autodesk.Revit.DB.Curve = TryCast(insObj, Autodesk.Revit.DB.Curve)
                                                    If Not insCurve Is Nothing Then
                                                        If insCurve.Length = 0 Then Continue For

                                                        insCurve = insCurve.CreateTransformed(geomInst2.Transform)

                                                        Dim insDlin1 As Autodesk.Revit.DB.DetailCurve = MYactiveDoc.doc.Create.NewDetailCurve(myview, insCurve)
                                                        negElSet.Insert(insDlin1)
                                                    End If
                                                Catch ex As Exception
                                                End Try
                                            Next
                                        End If

                                    Next
                                    ' The four box edges add helper lines at the overall extents
                                    ' alongside the family's own curves.
                                    Dim bbMinMax = el2.BoundingBox(myview)

                                    Dim bbMin1 As New XYZ(bbMinMax.Min.X, bbMinMax.Min.Y, 0)
                                    Dim bbMax1 As New XYZ(bbMinMax.Max.X, bbMinMax.Min.Y, 0)
                                    Dim bbMin2 As New XYZ(bbMinMax.Min.X, bbMinMax.Max.Y, 0)
                                    Dim bbMax2 As New XYZ(bbMinMax.Max.X, bbMinMax.Max.Y, 0)
                                    Dim bbLine1 As DetailCurve = ARcreateDetailLine(bbMin1, bbMax1)
                                    negElSet.Insert(bbLine1)

                                    Dim bbLine2 As DetailCurve = ARcreateDetailLine(bbMin2, bbMax2)
                                    negElSet.Insert(bbLine2)

                                    Dim bbLine3 As DetailCurve = ARcreateDetailLine(bbMin1, bbMin2)
                                    negElSet.Insert(bbLine3)

                                    Dim bbLine4 As DetailCurve = ARcreateDetailLine(bbMax1, bbMax2)
                                    negElSet.Insert(bbLine4)

                                    ' lineLength2 is the box width; when a type has both a width
                                    ' and a length or depth, the value closer to that box width is
                                    ' dimensioned. Example: box width 3, Width 2.9 and Length 1
                                    ' differ by 0.1 and 2.0, so Width is used.
                                    Dim lineLength2 As Double = XYZMath.FindDistance(bbMin1, bbMax1, False)
                                    Dim hasWidth As Boolean
                                    Dim hasLength As Boolean
                                    Dim widthVal As Double
                                    Dim dimR As Double
                                    ' Family types read Width, then Length, falling back to Depth;
                                    ' wall types read only Width and never a length. With neither
                                    ' value defDim becomes 0.
                                    If Not fs2 Is Nothing Then
                                        hasWidth = Utils.chkParExists(fs2, "Width")
                                        If hasWidth Then
                                            widthVal = Utils.GetSetParVal(fs2, "Width", "NotSet", False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)
                                        End If
                                        hasLength = Utils.chkParExists(fs2, "Length")
                                        If hasLength Then
                                            dimR = Utils.GetSetParVal(fs2, "Length", "NotSet", False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)
                                        End If
                                        If Not hasLength Then
                                            hasLength = Utils.chkParExists(fs2, "Depth")
                                            If hasLength Then
                                                dimR = Utils.GetSetParVal(fs2, "Depth", "NotSet", False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)
                                            End If
                                        End If
                                    Else
                                        hasWidth = Utils.chkParExists(wd, "Width")
                                        If hasWidth Then
                                            widthVal = Utils.GetSetParVal(wd, "Width", "NotSet", False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)
                                        End If
                                        hasLength = False
                                    End If
                                    Dim defDim As String
                                    If hasWidth And hasLength Then

                                        Dim diffx As Double = Math.Abs(widthVal - lineLength2)
                                        Dim diffy As Double = Math.Abs(dimR - lineLength2)
                                        If diffx < diffy Then
                                            defDim = widthVal.ToString
                                        Else
                                            defDim = dimR.ToString

                                        End If
                                    ElseIf hasWidth And Not hasLength Then
                                        defDim = widthVal.ToString
                                    ElseIf Not hasWidth And hasLength Then
                                        defDim = dimR.ToString
                                    Else
                                        defDim = CStr(0)
                                    End If

                                    ' Elevation components get the horizontal dimension at defDim
                                    ' and a vertical one at the type's Height including the sill
                                    ' offset; if getrefs finds no helper pair at that height, a
                                    ' line is drawn at Height above the box bottom and the search
                                    ' is repeated.
                                    If el2.Name.Contains("(Elevation") Then
                                        If hasWidth Or hasLength Then
                                            Call addElementSets(subElements, getrefs(negElSet, CDbl(defDim), bbMin2, 0, 0, False, Nothing))
                                        End If

                                        Dim yw As String = Utils.GetSetParVal(fs2, "Height", "NotSet", False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)

                                        If yw <> "" Then
                                            Dim refSet1 As ElementSet = getrefs(negElSet, CDbl(yw), bbMin2, CDbl(Utils.unitsProjtoNative(CStr(floorElevationOffset), Nothing)), bbMax1.X - bbMin1.X, False, Nothing)
                                            If refSet1 Is Nothing Then
                                                Dim p3 As XYZ = New XYZ(bbMinMax.Min.X, bbMinMax.Min.Y + CDbl(yw), 0)
                                                Dim p4 As XYZ = New XYZ(bbMinMax.Max.X, bbMinMax.Min.Y + CDbl(yw), 0)
                                                Dim bbLine10 As DetailCurve = ARcreateDetailLine(p3, p4)
                                                negElSet.Insert(bbLine10)

                                                Call addElementSets(subElements, getrefs(negElSet, CDbl(yw), bbMin2, CDbl(Utils.unitsProjtoNative(CStr(floorElevationOffset), Nothing)), bbMax1.X - bbMin1.X, False, Nothing))
                                            Else
                                                Call addElementSets(subElements, refSet1)
                                            End If
                                        End If
                                    Else
                                        ' Other views: the component and its helper curves move
                                        ' together so their centre lands on locX1, then the width
                                        ' is dimensioned with the wall's layer widths as extra
                                        ' lines and the length separately.
                                        Dim mp2 As XYZ = myMidPoint(el2.BoundingBox(myview))
                                        Dim trp As XYZ = New XYZ(locX1, mp2.Y, mp2.Z)
                                        Dim tp2 As XYZ = trp.Subtract(mp2)

                                        ElementTransformUtils.MoveElement(el2.Document, el2.Id, tp2)

                                        ElementTransformUtils.MoveElements(el2.Document, Utils.elementSetasIDset2014(negElSet), tp2)
                                        If hasWidth Then
                                            addElementSets(subElements, getrefs(negElSet, widthVal, bbMin2, 0, 0, False, getWallLayerWidths(wd, True)))

                                        End If
                                        If hasLength Then
                                            addElementSets(subElements, getrefs(negElSet, dimR, bbMin2, 0, 0, False, Nothing))
                                        End If

                                    End If
                                    ' createDim draws its own tick curves, so deleting the helpers
                                    ' leaves the dimensions intact.
                                    If negElSet.Size > 0 Then

                                        Call MYactiveDoc.doc.Delete(Utils.elementSetasIDset2014(negElSet))
                                    End If
                                End If


                            ' The text note moves horizontally so it sits minD to the right of the
                            ' last component's box minimum held in translation, then receives the
                            ' formatted text with trailing whitespace removed; when wrapping is on
                            ' its current width is written back to itself before the text is set.
                            Case "Text Notes"

                                Dim td As TextNote = el2
                                td.Location.Move(New XYZ(translation.X - td.Coord.X + minD, 0, 0))
                                If wrapText = True Then
                                    td.Width = td.Width
                                End If

                                td.Text = ParValText.TrimEnd()
                                td.Document.Regenerate()
                                ipos4 += 1

                        End Select
                    Catch ex As Exception

                    End Try
                    ' DoEvents runs once per element so the progress form stays responsive during
                    ' the slow regenerations.
                    System.Windows.Forms.Application.DoEvents()
                Next
                ' Dimensions join the staged copy so they are measured and copied with it.
                Call addElementSets(Set1, subElements)

                MYactiveDoc.doc.Regenerate()


                ' Measures the finished copy; row i of smlArr receives width, height and the four
                ' extents relative to the component corner, and curOffset accumulates heights.
                Dim lsz As Double() = getBBofElementSet(Set1, myview, wrapText)

                ' allSet shares index i with sortlist and smlArr, which the placement loop relies
                ' on.
                allSet.Add(i, Set1)

                Try
                    For j1 As Integer = 0 To lsz.GetUpperBound(0)

                        smlArr(i, j1) = lsz(j1)
                    Next

                    curOffset += lsz(1)
                Catch ex As Exception

                End Try

                ' An abort here leaves the sub instead of reopening the form, after rolling back
                ' and assimilating the group.
                If Utils.Abort = True Then progressBar3.Close() : Utils.transRollBack(True) : actTrans.Assimilate() : Exit Sub

            Next

            Call Utils.transStop(True, False, False)


            Call Utils.transStart("ARLegend - Create", False)

            If onGrid = False Then xXstart = 0 : yYstart = 0

            ' swapxy chooses the column-first layout; otherwise rows with one item per group are
            ' used, and the grid steps become minX and minY in both cases.
            If swapxy = True Then

                smlArr = arrayItemsToPagesVertical(smlArr, pageWidth, pageHeight, xgap, ygap, xXstart, yYstart, onGrid)
            Else
                smlArr = arrayItemsToPages(smlArr, pageWidth, pageHeight, xgap, ygap, 1, xXstart, yYstart, onGrid)
            End If

            Dim lpos As Integer = 0
            progressBar3.pBar.Value = 0
            progressBar3.Text = "Placing Legend Items"

            ' Placement follows smlArr row order and detects page changes from column 7; page 0
            ' stays in the template view itself because lpos starts at 0, and each later page gets
            ' a view named after the template plus the page number.
            For i As Integer = 0 To smlArr.GetUpperBound(0)
                progressBar3.pBar.PerformStep()
                ' Columns 5 and 4 from the layout load ipos3 and itemCount, column 7 gives the
                ' page, and sortlist.ElementAt(i) gives the text and type for the same row.
                ipos3 = smlArr(i, 5)
                itemCount = smlArr(i, 4)
                pageNum = smlArr(i, 7)
                ipar = i
                ParValText = sortlist.ElementAt(ipar).Value.SortName
                progressBar3.label.Text = "Processing " & ParValText
                System.Windows.Forms.Application.DoEvents()
                If Utils.Abort = True Then progressBar3.Close() : Utils.transRollBack(True) : actTrans.Assimilate() : GoTo ReName
                ParValText = sortlist.ElementAt(ipar).Value.textValue
                ParValID = sortlist.ElementAt(ipar).Value.ID
                If lpos <> pageNum Then
                    itemCount = 0 : ipos3 = 0 : lpos = pageNum
                    Dim loc2 As XYZ = Nothing

                    If Not midPt Is Nothing Then

                        loc2 = New XYZ(midPt.X, midPt.Y, 0)
                    End If

                    If Not elevMin Is Nothing Then

                        tFormat = New XYZ(elevMin.X, elevMin.Y, 0)
                    End If

                    zoomFitView(myview)

                    ' Before each page switch the prototype is hidden in the active view, and a
                    ' page view is duplicated with detailing from the current view when the named
                    ' page is not found.
                    If Not Utils.chkViewExists_Delete(viewTemplateName & pageNum.ToString, False, Nothing, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing) Then
                        If toDelSet.Size > 0 Then
                            mdoc.Document.ActiveView.HideElements(Utils.elementSetasIDset2014(toDelSet))
                        End If
                        Dim newView As View = CType(MYactiveDoc.doc.GetElement(myview.Duplicate(ViewDuplicateOption.WithDetailing)), View)
                        newView.Name = viewTemplateName & pageNum.ToString
                        myview = newView
                    ElseIf toDelSet.Size > 0 Then
                        mdoc.Document.ActiveView.HideElements(Utils.elementSetasIDset2014(toDelSet))
                    End If

                    ' The transaction closes before the active view changes to the page view.
                    Call Utils.transStop(True, False, False)

                    myview = Utils.getViewByName(viewTemplateName & pageNum.ToString, Nothing, ViewType.Legend, False, True)
                    If myview Is Nothing Then MsgBox("Unable to get view " & Utils.wrap(form1.comboViewTemplate.Text, False, False, ",")) : GoTo ReName

                    MYactiveUIDoc.uidoc.ActiveView = myview

                    Call Utils.transStart("ARLegend - Page: " & viewTemplateName & pageNum.ToString, False)
                    ' A duplicated or reused page view still holds earlier content and the hidden
                    ' prototype, so its visible items are deleted and its hidden items unhidden
                    ' and deleted before placing.
                    deleteVisibleItemsfromView(myview, False)
                    Dim delSet As Autodesk.Revit.DB.ElementSet = getHiddenItemsinView(myview, True)
                    If delSet.Size > 0 Then
                        Debug.Print(myview.Document.Delete(Utils.elementSetasIDset2014(delSet)).Count)
                    End If

                End If

                ' Copies the staged item shifted by the X and Y offsets from layout columns 2 and
                ' 3.
                Dim xy = copyElementSet(allSet.Item(i), smlArr(i, 2), smlArr(i, 3))
            Next

            ' The staged sizing copies are deleted once every final copy exists.
            For Each e As Autodesk.Revit.DB.ElementSet In allSet.Values
                MYactiveDoc.doc.Delete(Utils.elementSetasIDset2014(e))
            Next
            progressBar3.Close()


            If toDelSet.Size > 0 Then
                mdoc.Document.ActiveView.HideElements(Utils.elementSetasIDset2014(toDelSet))
            End If
            zoomFitView(myview)

            mdoc.Document.Regenerate()

            Call Utils.writelog(errStr, "", False, False, False, False, False, False)

            ' Page views numbered above the last page used are left over from an earlier, longer
            ' run and are offered for deletion. Example: with pages up to 2, views ending in 3 and
            ' 4 are listed.
            Dim viewList As IList(Of Autodesk.Revit.DB.View) = Utils.getViewsByName(viewTemplateName, Nothing, ViewType.Legend, True)

            Dim delViewIdList As New List(Of Autodesk.Revit.DB.ElementId)
            Dim delViewList As String = ""
            For Each v As Autodesk.Revit.DB.View In viewList
                Dim viewNum As String = v.Name.Replace(viewTemplateName, "")
                If Not String.IsNullOrWhiteSpace(viewNum) Then
                    If Utils.IsNumber(viewNum) AndAlso CInt(viewNum) > pageNum Then
                        delViewIdList.Add(v.Id)
                        delViewList &= v.Name & vbCrLf
                    End If
                End If
            Next

            If delViewIdList.Count > 0 Then
                If MsgBoxResult.Yes = MsgBox("There are template views that are no longer required. Delete?" & myRepeat(vbCrLf, 2) & "Views:" & vbCrLf & delViewList, MsgBoxStyle.YesNo) Then
                    MYactiveDoc.doc.Delete(delViewIdList)
                End If
            End If
            ' The suggested spacing uses widths (column 0) plus the X gap in row layout and
            ' heights (column 1) plus the Y gap in column layout; getMaxValueOfXPercentOfValues
            ' drops outliers before the gap is added.
            Dim columnPosInd = 0
            Dim retOffset As Double = xgap
            If swapxy = True Then
                columnPosInd = 1
                retOffset = ygap
            End If

            zoomFitView(myview)
            Call Utils.transStop(True, False, False)
            ' Assimilate merges the group's transactions into one undo step before the report is
            ' shown.
            actTrans.Assimilate()


            Dim maxx As Double = 0
            Dim maximumDistance As Double = getMaxValueOfXPercentOfValues(smlArr, columnPosInd, 0.85, maxx)
            Dim maxText As String = Utils.unitsNativetoProjDisplay(maximumDistance + retOffset, Nothing, 2)
            If Not myContainsQuotes(maxText) Then maxText = myRound(maxText, 2)
            Call Utils.advancedErrorlogbox("Placed " & ipos4 & " legend items." & vbCrLf & vbCrLf & "Optimal grid spacing is: " & maxText & myRepeat(vbCrLf, 2) & errStr, "ARLegend Log", "OK", "{", vbCrLf, "Info", False, Nothing, False, 1.0, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, True, Nothing, False, Nothing, False)
            ' The suggested spacing, in project display units, goes to the clipboard so it can be
            ' pasted into the grid fields.
            System.Windows.Forms.Clipboard.SetText(maxText)

            GoTo ReName
        End If
    End Sub

    ''' <summary>
    ''' Returns the widths of the wall type's compound layers in layer order, for createDim's extra
    ''' lines; Nothing when the wall type is Nothing or has exactly one layer, so createDim then
    ''' draws a plain two-reference dimension.
    ''' </summary>
    Public Shared Function getWallLayerWidths(wallType As Autodesk.Revit.DB.WallType, Optional returnNullifNoLayers As Boolean = True) As List(Of Double)
        If wallType Is Nothing Then Return Nothing
        Dim dubL = New List(Of Double)
        For i2 As Integer = 0 To wallType.GetCompoundStructure.GetLayers.Count - 1
            dubL.Add(wallType.GetCompoundStructure.GetLayerWidth(i2))
        Next
        If dubL.Count = 1 Then Return Nothing
        Return dubL

    End Function

    ''' <summary>
    ''' Returns a spacing that covers most items while ignoring outliers. It is the max of all
    ''' values, unless that max is 20% or more above the max of the values at or under the tuned
    ''' threshold. The result is 8 when the array is Nothing, when any value in column col cannot be
    ''' read as Double, or when the list is empty.
    ''' </summary>
    Public Shared Function getMaxValueOfXPercentOfValues(vals As String(,), col As Integer, Optional percentageRequired As Double = 0.85, Optional ByRef retAverage As Double = 0) As Double
        Dim vlist As New List(Of Double)
        If vals Is Nothing Then Return 8

        For i As Integer = 0 To vals.GetUpperBound(0)
            Try
                vlist.Add(CType(vals(i, col), Double))
            Catch
                Return 8
            End Try

        Next
        ' Fewer than three values skip the statistics and return the largest, or 8 when there are
        ' none; retAverage is only set when there are three or more.
        If vlist.Count < 3 Then
            Try
                Return vlist.Max

            Catch
                Return 8
            End Try
        End If
        Dim avg = vlist.Average

        retAverage = avg

        ' The spread is the population standard deviation, the mean of squares minus the squared
        ' mean, clamped at 0 against rounding below zero.
        Dim sumOfSquaresOfDifferencesLCL As Double = 0
        For Each val As Double In vlist
            sumOfSquaresOfDifferencesLCL += (val) * (val)

        Next
        Dim averageOfSumOfSquaresOfDifferences As Double = sumOfSquaresOfDifferencesLCL / vlist.Count
        Dim stdev As Double = Math.Sqrt(Math.Max(0, averageOfSumOfSquaresOfDifferences - avg * avg))
        Dim iNum As Double = 1

        Dim iPass As Integer = 0
        ' iNum first grows in whole steps until at least percentageRequired of the values lie
        ' below avg + iNum*stdev, then shrinks by 0.1 while more than that share still do; each
        ' loop stops after 11 steps. Example: nine 2s and one 20 give avg 3.8 and stdev 5.4; with
        ' 0.85 the first loop does not run, and the second shrinks iNum from 1 to about -0.1
        ' because nine values stay below every threshold tried.
        Do While vlist.FindAll(Function(a As Double) a < avg + stdev * iNum).Count < (vlist.Count * percentageRequired)
            iNum += 1.0  'increase the # of stdevs until the right % is found
            iPass += 1
            If iPass > 10 Then Exit Do
        Loop
        iPass = 0
        Do While vlist.FindAll(Function(a As Double) a < avg + stdev * iNum).Count > (vlist.Count * percentageRequired)
            iNum -= 0.1  'decrease the # of stdevs until the right % is found
            iPass += 1
            If iPass > 10 Then Exit Do
        Loop

        'Logic for evaluation: if there is a small difference 0.2...10%, then adjust, if there 
        'is a difference greater than 0.2, then assume outlier
        Dim ls2 As List(Of Double) = vlist.FindAll(Function(a As Double) a <= avg + stdev * (iNum + 0.1))
        ' ls2 holds the values up to a tenth of a deviation above the final threshold; continuing
        ' the example, ls2 is the nine 2s and (20 - 2) / 20 = 0.9, so 2 is returned instead of 20.
        ' When every value is 0 the ratio is NaN, the test fails and ls2's maximum, 0, is
        ' returned.
        Dim max2 As Double = 0
        Try
            max2 = vlist.Max
        Catch ex As Exception
            Return 8
        End Try

        Try

            If (max2 - ls2.Max) / max2 < 0.2 Then Return max2
        Catch
            Return 8
        End Try

        Try

            If ls2.Count > 0 Then Return ls2.Max

        Catch
            Return 8
        End Try


        Try
            Return vlist.Max
        Catch
            Return 8
        End Try


    End Function


    ''' <summary>
    ''' Looks ahead from startI over the items that fit on one row of pageWidth and returns the
    ''' lowest bottom extent in ret(0) and the highest top extent in ret(1), from oriOffset columns
    ''' 2 and 3; both start at 0, so ret(0) is at most 0 and ret(1) at least 0. arrayItemsToPages
    ''' calls it when a row closes to test whether the next row fits on the page.
    ''' </summary>
    Public Shared Function getNextRowHeightAboveAndBelow(startI As Integer, vals As String(,), oriOffset As Double(,), pageWidth As Double, xItemGap As Double, yItemGap As Double, itemGrouping As Integer, Optional minX As Double = 0, Optional minY As Double = 0, Optional onGrid As Boolean = True) As Double()
        Dim ret As Double() = New Double(1) {}

        Dim prevColW = 0.0R

        Dim maxRowAbove = 0.0R
        Dim minRowBelow = 0.0R
        For i As Integer = startI To vals.GetUpperBound(0) - (itemGrouping - 1) Step itemGrouping
            Dim maxRowWidth As Double = 0.0R
            Dim maxRowHeight2 = 0.0R
            For c As Integer = i To i + itemGrouping - 1
                ' Row width uses item widths from vals column 0 plus the next item's column 8,
                ' snapped to multiples of minX when on grid in the same way as the caller.
                maxRowWidth += vals(c, 0) + xItemGap
                If c < vals.GetUpperBound(0) Then
                    maxRowWidth += vals(c + 1, 8)
                End If


                If onGrid And minX > 0 Then
                    If maxRowWidth < minX * itemGrouping Then
                        maxRowWidth = minX * itemGrouping
                    End If
                    If maxRowWidth > minX * itemGrouping And onGrid Then
                        Dim multiplier As Integer = itemGrouping + 1
                        Do While maxRowWidth > minX * multiplier
                            multiplier += 1
                        Loop
                        maxRowWidth = minX * multiplier
                    End If
                End If

                ' Extents are folded in before the width test, so an item that overflows the row
                ' is already included when the function returns.
                maxRowAbove = Math.Max(maxRowAbove, oriOffset(c, 3))
                minRowBelow = Math.Min(minRowBelow, oriOffset(c, 2))

                If vals(c, 1) + yItemGap > maxRowHeight2 Then maxRowHeight2 = vals(c, 1) + yItemGap
                If minY > 0 Then
                    If maxRowHeight2 < minY Then maxRowHeight2 = minY
                End If

            Next 'next row item

            If prevColW + maxRowWidth > pageWidth Then

                Debug.Print(startI & ":" & i & ":" & maxRowAbove)

                ret(1) = maxRowAbove
                ret(0) = minRowBelow
                Return ret

            End If
            prevColW += maxRowWidth
            For c As Integer = i To i + itemGrouping - 1
                maxRowAbove = Math.Max(maxRowAbove, oriOffset(c, 3))
                minRowBelow = Math.Min(minRowBelow, oriOffset(c, 2))
            Next
        Next

        Debug.Print(startI & ":" & vals.GetUpperBound(0) & ":" & maxRowAbove)

        ret(1) = maxRowAbove
        ret(0) = minRowBelow
        Return ret

    End Function

    ''' <summary>
    ''' Column counterpart of the row look-ahead: from startI it walks down one column of pageHeight
    ''' and returns the smallest left extent (oriOffset column 0) in ret(0) and the largest right
    ''' extent (column 1) in ret(1), which arrayItemsToPagesVertical uses to test whether the next
    ''' column fits the page width.
    ''' </summary>
    Public Shared Function getNextColumnWidthLeftandRight(startI As Integer, vals As String(,), oriOffset As Double(,), pageHeight As Double, xItemGap As Double, yItemGap As Double,
                                                      Optional minX As Double = 0, Optional minY As Double = 0, Optional onGrid As Boolean = True) As Double()

        Dim ret As Double() = New Double(1) {}

        Dim prevColW = oriOffset(startI, 2)
        Dim maxColumnWidth = 0.0R
        Dim minColumnWidth = 0.0R
        For i As Integer = startI To vals.GetUpperBound(0)
            Dim itemOffsety As Double = 0.0R
            Dim maxColumnWidth2 As Double = 0.0R
            Dim itemWidth As Double = 0.0R
            Dim itemLeft As Double = 0.0R

            itemOffsety = oriOffset(i, 3)

            maxColumnWidth2 = oriOffset(i, 2)
            itemWidth = oriOffset(i, 1)
            itemLeft = oriOffset(i, 0)


            ' Each step is the item's depth below its reference plus the larger of the next item's
            ' depth and yItemGap, snapped on grid to minY or to a multiple of at least 2. Example:
            ' minY 1 turns 0.5 into 1 and 1.3 into 2.
            Dim textheight = -maxColumnWidth2

            If i < vals.GetUpperBound(0) Then
                textheight += Math.Max(-oriOffset(i + 1, 2), yItemGap)
                If onGrid And minY > 0 Then
                    If textheight < minY Then
                        textheight = minY
                    End If
                    If textheight > minY And onGrid Then
                        Dim multiplier As Integer = 2
                        Do While textheight > minY * multiplier
                            multiplier += 1
                        Loop
                        textheight = minY * multiplier
                    End If
                End If

            End If

            ' The column ends when this item would pass below -pageHeight; extents are updated
            ' only after this test, so the overflowing item is not included.
            If prevColW - textheight + maxColumnWidth2 < -pageHeight Then
                ret(1) = maxColumnWidth

                ret(0) = minColumnWidth

                Return ret
            End If

            ' The running Y written to column 3 is overwritten by arrayItemsToPagesVertical when
            ' it reaches these rows.
            vals(i, 3) = prevColW 'offsetY
            prevColW += textheight
            minColumnWidth = Math.Min(minColumnWidth, itemLeft)
            maxColumnWidth = Math.Max(maxColumnWidth, itemWidth)

        Next
        Debug.Print(startI & ":" & vals.GetUpperBound(0) & ":" & maxColumnWidth)
        ret(1) = maxColumnWidth

        ret(0) = minColumnWidth

        Return ret
    End Function

    ''' <summary>
    ''' Returns the tallest row height, item height plus yItemGap and at least minY, over the items
    ''' of the next row from startI, using the same width accumulation and grid snapping as the
    ''' other row functions; heights are folded in only after the fit test, so the group that
    ''' overflows pageWidth is not counted.
    ''' </summary>
    Public Shared Function getNextRowHeight(startI As Integer, vals As String(,), pageWidth As Double, xItemGap As Double, yItemGap As Double, itemGrouping As Integer, Optional minX As Double = 0, Optional minY As Double = 0, Optional onGrid As Boolean = True) As Double
        Dim prevColW = 0.0R
        Dim maxRowHeight = 0.0R

        For i As Integer = startI To vals.GetUpperBound(0) - (itemGrouping - 1) Step itemGrouping
            If minY <> 0 Then
                If minY > maxRowHeight Then maxRowHeight = minY
            End If
            Dim maxRowWidth As Double = 0.0R
            Dim maxRowHeight2 = 0.0R
            For c As Integer = i To i + itemGrouping - 1
                maxRowWidth += vals(c, 0) + xItemGap
                If c < vals.GetUpperBound(0) Then
                    maxRowWidth += vals(c + 1, 8)
                End If
                If onGrid And minX > 0 Then
                    If maxRowWidth < minX * itemGrouping Then
                        maxRowWidth = minX * itemGrouping
                    End If
                    If maxRowWidth > minX * itemGrouping And onGrid Then
                        Dim multiplier As Integer = itemGrouping + 1
                        Do While maxRowWidth > minX * multiplier
                            multiplier += 1
                        Loop
                        maxRowWidth = minX * multiplier
                    End If
                End If

                If vals(c, 1) + yItemGap > maxRowHeight2 Then maxRowHeight2 = vals(c, 1) + yItemGap
                If minY > 0 Then
                    If maxRowHeight2 < minY Then maxRowHeight2 = minY
                End If

            Next

            If prevColW + maxRowWidth > pageWidth Then
                Debug.Print(startI & ":" & i & ":" & maxRowHeight)
                Return maxRowHeight
            End If

            prevColW += maxRowWidth
            For c As Integer = i To i + itemGrouping - 1
                If maxRowHeight2 > maxRowHeight Then maxRowHeight = maxRowHeight2
            Next
        Next
        Debug.Print(startI & ":" & vals.GetUpperBound(0) & ":" & maxRowHeight)
        Return maxRowHeight
    End Function
    ''' <summary>
    ''' Lays measured items out left to right in rows and top to bottom in pages. On entry columns
    ''' 0–5 hold getBBofElementSet's values; the extents in columns 2–5 move into aOriOffset and are
    ''' cleared, and the array is widened to ten columns. On return column 2 is the X offset, 3 the
    ''' Y offset, 4 the row on the page, 5 the position in the row, 6 the row's height span, 7 the
    ''' page and 9 the snapped group width less xItemGap.
    ''' </summary>
    Public Shared Function arrayItemsToPages(vals As String(,), pageWidth As Double, pageHeight As Double, xItemGap As Double, yItemGap As Double, itemGrouping As Integer, Optional minX As Double = 0, Optional minY As Double = 0, Optional onGrid As Boolean = True) As String(,)
        Dim SParam = 0
        Dim iCount2 = 0
        Dim pagenumber As Integer = 0

        'reset app parameters
        ReDim Preserve vals(vals.GetUpperBound(0), 9)
        Dim aOriOffset As Double(,) = New Double(vals.GetUpperBound(0), 3) {}
        For i As Integer = 0 To vals.GetUpperBound(0)
            For j1 As Integer = 0 To 3
                aOriOffset(i, j1) = vals(i, j1 + 2)
                vals(i, j1 + 2) = Nothing
            Next
        Next

        Dim prevColW = 0.0R
        Dim offY = 0.0R
        Dim maxRowHeight = 0.0R
        Dim minRowHeight = 0.0R
        Dim pIndex = 0
        For i As Integer = 0 To vals.GetUpperBound(0) - (itemGrouping - 1) Step itemGrouping
            Dim maxRowWidth As Double = 0.0R

            Dim maxRowHeight2 = 0.0
            Dim minRowHeight2 = 0.0
            For c As Integer = i To i + itemGrouping - 1
                ' Group width is the item's right extent plus the larger of the next item's left
                ' overhang and xItemGap, or xItemGap alone for the last item, then snapped up to a
                ' multiple of minX when on grid. Example: right extent 2.5, overhang 0.2 and gap
                ' 0.5 give 3.0, which with minX 2 becomes 4.
                maxRowWidth += aOriOffset(c, 1)

                ' maxRowHeight2 and minRowHeight2 are the top and bottom extents of the last item
                ' in the group.
                maxRowHeight2 = aOriOffset(c, 3)
                minRowHeight2 = aOriOffset(c, 2)

                If c < vals.GetUpperBound(0) Then
                    maxRowWidth += Math.Max(-aOriOffset(c + 1, 0), xItemGap)
                Else
                    maxRowWidth += xItemGap
                End If
                If onGrid And minX > 0 Then
                    If maxRowWidth < minX * itemGrouping Then
                        maxRowWidth = minX * itemGrouping
                    End If
                    If maxRowWidth > minX * itemGrouping And onGrid Then
                        Dim multiplier As Integer = itemGrouping + 1
                        Do While maxRowWidth > minX * multiplier
                            multiplier += 1
                        Loop
                        maxRowWidth = minX * multiplier
                    End If
                End If
                vals(c, 9) = maxRowWidth - xItemGap
            Next

            ' A group that would pass pageWidth closes the row: offY drops by the row's highest
            ' top, the row's items get that Y and their top-to-bottom span, and the look-ahead
            ' tests whether the next row fits above -pageHeight. If not, a new page starts at offY
            ' 0; otherwise offY drops further by the row's lowest bottom and yItemGap. Example:
            ' top 3, bottom -1 and gap 0.5 from offY 0 place the row at -3 and start the next from
            ' -4.5.
            If prevColW + maxRowWidth > pageWidth Then
                offY -= maxRowHeight
                Debug.Print(SParam & "," & iCount2 & " :: " & offY & ", " & maxRowHeight & ", " & minRowHeight)


                Dim startLoc As Integer = pIndex
                For i5 As Integer = startLoc To i - 1
                    vals(i5, 3) = offY
                    vals(i5, 6) = maxRowHeight - minRowHeight
                Next
                Dim ar = getNextRowHeightAboveAndBelow(i, vals, aOriOffset, pageWidth, xItemGap, yItemGap, itemGrouping, minX, 0, onGrid)


                If offY + minRowHeight - ar(1) + ar(0) < -pageHeight Then
                    pagenumber += 1
                    SParam = 0
                    offY = 0
                Else
                    offY = offY + minRowHeight - yItemGap 'default of yItemGap
                    SParam += 1
                End If

                ' The new row's extents restart from the item that opened it, and its X offsets
                ' restart at 0.
                iCount2 = 0
                prevColW = 0.0
                pIndex = i
                maxRowHeight = maxRowHeight2
                minRowHeight = minRowHeight2
            Else
                For c2 As Integer = i To i + itemGrouping - 1
                    maxRowHeight = Math.Max(maxRowHeight2, maxRowHeight)
                    minRowHeight = Math.Min(minRowHeight2, minRowHeight)
                Next 'next row item
            End If

            ' X offsets accumulate within the row, so the first item of each row gets X 0 and each
            ' later one the snapped widths of those before it.
            For c3 As Integer = i To i + itemGrouping - 1
                vals(c3, 2) = prevColW
                prevColW += maxRowWidth

                vals(c3, 4) = SParam
                vals(c3, 5) = iCount2
                vals(c3, 7) = pagenumber

                iCount2 += 1
            Next


        Next 'next row
        ' The last row never meets a width overflow, so it is closed here the same way.
        offY -= maxRowHeight
        Dim startLoc2 As Integer = pIndex
        For i2 As Integer = startLoc2 To vals.GetUpperBound(0)
            vals(i2, 3) = offY
            vals(i2, 6) = maxRowHeight - minRowHeight
        Next

        Return vals

    End Function
    ''' <summary>
    ''' Column-first counterpart of arrayItemsToPages: items go top to bottom in columns, columns
    ''' left to right, and a new page starts when a column would pass pageWidth. The output columns
    ''' match the row version except that column 4 is the position in the column and 5 the column on
    ''' the page; maxRowHeight and minRowHeight hold the column's right and left extents.
    ''' </summary>
    Public Shared Function arrayItemsToPagesVertical(vals As String(,), pageWidth As Double, pageHeight As Double, xItemGap As Double, yItemGap As Double, Optional minX As Double = 0, Optional minY As Double = 0, Optional onGrid As Boolean = True) As String(,)
        Dim SParam = 0
        Dim iCount2 = 0
        Dim pagenumber As Integer = 0

        'reset app parameters
        ReDim Preserve vals(vals.GetUpperBound(0), 9)
        Dim aOriOffset As Double(,) = New Double(vals.GetUpperBound(0), 3) {}
        For i As Integer = 0 To vals.GetUpperBound(0)
            For j1 As Integer = 0 To 3
                aOriOffset(i, j1) = vals(i, j1 + 2)
                vals(i, j1 + 2) = Nothing
            Next
        Next

        Dim prevColW = 0.0R
        Dim offY = 0.0R
        Dim maxRowHeight = 0.0R
        Dim minRowHeight = 0.0R
        Dim pIndex = 0

        ' firstX1 is the top extent of the column's first item, the headroom above the reference
        ' that the page-height test starts from.
        Dim firstX1 As Double = aOriOffset(0, 3)
        Dim spaceUsedByItemsSinceAboveItem = 0.0
        Dim current_row_height = 0.0

        For i As Integer = 0 To vals.GetUpperBound(0)

            Dim itemHeight As Double = 0.0
            Dim itemOffsetItemBaseToCenter As Double = 0.0
            Dim itemWidth As Double = 0.0
            Dim itemOffsetWToBottomLeft As Double = 0.0
            itemHeight = aOriOffset(i, 3)
            itemOffsetItemBaseToCenter = aOriOffset(i, 2)
            itemWidth = aOriOffset(i, 1)
            itemOffsetWToBottomLeft = aOriOffset(i, 0)

            ' From the second item on, the step is the previous item's depth below its reference
            ' plus yItemGap, seeded at the end of each pass, plus this item's top extent, snapped
            ' on grid to minY or a multiple of at least 2. Example: previous bottom -1, gap 0.5
            ' and top 2 give 3.5, which becomes 4 with minY 2.
            If SParam <> 0 Then
                spaceUsedByItemsSinceAboveItem += itemHeight
            End If

            If onGrid And minY > 0 And SParam <> 0 Then
                If spaceUsedByItemsSinceAboveItem < minY Then
                    spaceUsedByItemsSinceAboveItem = minY
                End If
                If spaceUsedByItemsSinceAboveItem > minY And onGrid Then
                    Dim multiplier As Integer = 2
                    Do While spaceUsedByItemsSinceAboveItem > minY * multiplier
                        multiplier += 1
                    Loop
                    spaceUsedByItemsSinceAboveItem = minY * multiplier
                End If
            End If

            ' The column closes when this item's bottom would fall below -pageHeight, measured
            ' from firstX1.
            If firstX1 + offY - spaceUsedByItemsSinceAboveItem - itemHeight + itemOffsetItemBaseToCenter < -pageHeight Then

                ' prevColW advances by the closed column's left overhang and its items get that X;
                ' the look-ahead supplies the next column's extents, and if the closed column's
                ' right extent, xItemGap and those extents would pass pageWidth a new page starts.
                prevColW += -minRowHeight

                Debug.Print(SParam & "," & iCount2 & " :: " & offY & ", " & maxRowHeight & ", " & minRowHeight)

                Dim startLoc As Integer = pIndex
                For i5 As Integer = startLoc To i - 1
                    vals(i5, 2) = prevColW
                    vals(i5, 6) = maxRowHeight - minRowHeight
                Next


                Dim ar = getNextColumnWidthLeftandRight(i, vals, aOriOffset, pageHeight, xItemGap, yItemGap, minX, 0, onGrid)

                current_row_height = maxRowHeight + xItemGap - ar(0)

                If prevColW + current_row_height + ar(1) > pageWidth Then
                    pagenumber += 1 'column does not fit, start a new page

                    iCount2 = 0
                    prevColW = -ar(0)
                    firstX1 = itemHeight
                Else
                    prevColW += current_row_height
                    firstX1 = Math.Max(firstX1, itemHeight)
                    iCount2 += 1
                End If

                SParam = 0
                offY = 0.0R
                spaceUsedByItemsSinceAboveItem = 0.0

                pIndex = i

                maxRowHeight = itemWidth
                minRowHeight = itemOffsetWToBottomLeft
            Else
                maxRowHeight = Math.Max(itemWidth, maxRowHeight)
                minRowHeight = Math.Min(itemOffsetWToBottomLeft, minRowHeight)
            End If

            ' offY accumulates the steps, so each item's Y is the running total below the column
            ' top; the next step is seeded with this item's depth below its reference plus
            ' yItemGap.
            offY -= spaceUsedByItemsSinceAboveItem
            vals(i, 3) = offY
            spaceUsedByItemsSinceAboveItem = -itemOffsetItemBaseToCenter + yItemGap

            vals(i, 4) = SParam
            vals(i, 5) = iCount2

            vals(i, 7) = pagenumber

            SParam += 1

        Next
        offY -= maxRowHeight

        Dim startLoc2 As Integer = pIndex
        For i5 As Integer = startLoc2 To vals.GetUpperBound(0)
            vals(i5, 2) = prevColW
            vals(i5, 6) = maxRowHeight - minRowHeight
        Next

        Return vals

    End Function
    ''' <summary>
    ''' Maps item indices onto slots keyed page:row:column with four-digit parts, filling down each
    ''' column before moving to the next, so the SortedList orders by page, row, then column.
    ''' Example: cnt 5, cols 2, rows 2 gives indices 0 to 7; page 1 holds 0, 1, 2, 3 at (1,1),
    ''' (2,1), (1,2), (2,2), and page 2 holds 4 and 5 then -1 for 6 and 7.
    ''' </summary>
    Public Shared Function xySwapArray(cnt As Integer, cols As Integer, rows As Integer) As SortedList(Of String, Integer)
        Dim sL As New SortedList(Of String, Integer)

        Dim remainder As Integer = 0
        Math.DivRem(cnt, cols * rows, remainder)

        For i As Integer = 0 To cnt + rows * cols - remainder - 1 ' sets from 0 to count + a page count minus the # of items arranged in a single dimension
            Dim key As String = Format(i, "D3")
            sL.Add(key, i)
        Next

        Dim mVal As Int16 = cols * rows

        Dim p3 As Integer = 1
        Dim sL2 As New SortedList(Of String, Integer)
        For i As Integer = 0 To sL.Count - 1 Step mVal    'i divisible by rows*column
            Dim pcol As Integer = 1
            Dim prow As Integer = 1
            For j As Integer = 0 To mVal - 1
                If i + j > sL.Count - 1 Then Exit For
                If i + j > cnt Then
                    sL2.Add(Format(p3, "D4") & ":" & Format(prow, "D4") & ":" & Format(pcol, "D4"), -1)
                Else
                    sL2.Add(Format(p3, "D4") & ":" & Format(prow, "D4") & ":" & Format(pcol, "D4"), sL.Values(i + j))
                End If
                prow += 1
                If prow > rows Then
                    prow = 1
                    pcol += 1
                End If

            Next

            p3 += 1
        Next

        Return sL2
    End Function

    ''' <summary>
    ''' Checks the form before any model change: a template name, an existing view, a resolvable
    ''' category and five non-empty numeric fields; any exception while converting those fields to
    ''' internal units fails the check.
    ''' </summary>
    Public Shared Function verifyFields(d As ARScheduleForm) As Boolean
        If d.comboLegTemplateName.Text = "" Then MsgBox("Must name template. Please create a NEW name template before proceeding.") : Return False
        If Not Utils.chkViewExists_Delete(d.comboViewTemplate.Text, False, Nothing, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing) Then
            MsgBox("Invalid template view. " & Utils.wrap(d.comboViewTemplate.Text, False, False, ",") & " does not exist.")
            Return False
        End If

        If Utils.getCat(d.comboLegType.Text, "", Nothing, BuiltInCategory.INVALID) Is Nothing Then
            MsgBox("Invalid legend type category " & Utils.wrap(d.comboLegType.Text, False, False, ",") & ".")
            Return False
        End If

        If d.tbX.Text = "" Or d.tbY.Text = "" Or d.tbXGap.Text = "" Or d.tbYGap.Text = "" Or d.tbDimOffset.Text = "" Then MsgBox("Invalid numeric value. Check Spacing and Row, Column and Dimension offset values.") : Return False
        Try

            Dim valuesPositive As Boolean = Utils.unitsProjtoNative(d.tbX.Text, Nothing) > 0 And Utils.unitsProjtoNative(d.tbY.Text, Nothing) > 0 And Utils.unitsProjtoNative(d.tbXGap.Text, Nothing) > 0 And Utils.unitsProjtoNative(d.tbYGap.Text, Nothing) > 0 And Utils.unitsProjtoNative(d.tbDimOffset.Text, Nothing) > 0
        Catch ex As Exception
            MsgBox("Invalid numeric value. Check Spacing and Row, Column and Dimension offset values.")
            Return False
        End Try

        Return True

    End Function


    ''' <summary>
    ''' Measures a staged legend item: the union box of its named, categorised elements and that
    ''' box's extents relative to the lowest X and lowest Y among its legend components. The result
    ''' {width, height, left, right, bottom, top} is the six-column row the layout functions read;
    ''' Nothing input returns Nothing.
    ''' </summary>
    Public Shared Function getBBofElementSet(es As Autodesk.Revit.DB.ElementSet, view As View, wrapText As Boolean) As Double()
        If es Is Nothing Then Return Nothing
        Dim Use As Boolean = True
        Dim cx As Boolean = True
        Dim pxmin As Double
        Dim pymin As Double
        Dim pxmax As Double
        Dim pymax As Double

        Dim xmin As Double = 0

        Dim ymax As Double = 0
        For Each e As Autodesk.Revit.DB.Element In es
            If Not e Is Nothing AndAlso e.IsValidObject() AndAlso e.Name <> "" AndAlso e.Category IsNot Nothing Then
                ' When wrapping is on each text note is widened to its maximum and then set back
                ' to its previous width, and the document regenerated, before any box is read.
                If e.GetType().Equals(GetType(Autodesk.Revit.DB.TextNote)) Then

                    Dim tn As Autodesk.Revit.DB.TextNote = e
                    Dim w2 As Double = tn.Width

                    If wrapText Then
                        Try
                            tn.Width = tn.GetMaximumAllowedWidth

                        Catch ex As Exception

                        End Try
                        Try
                            tn.Width = w2
                        Catch ex As Exception

                        End Try
                    End If

                    tn.Document.Regenerate()
                End If

            End If
        Next


        For Each e As Autodesk.Revit.DB.Element In es
            If e Is Nothing Then Continue For
            If e.IsValidObject() = False Then Continue For
            If e.Name = "" Then Continue For

            If e.Category Is Nothing Then Continue For
            Dim bb As BoundingBoxXYZ = e.BoundingBox(view)
            If bb Is Nothing Then Continue For
            Dim p1 As XYZ = bb.Min
            Dim p2 As XYZ = bb.Max
            Dim height As Double
            If e.GetType().Equals(GetType(Autodesk.Revit.DB.TextNote)) Then

                height = p2.Y - p1.Y

                p1 = New XYZ(p1.X, p2.Y - height, 0)

            End If
            ' Use makes the first qualifying element seed all four limits regardless of their
            ' starting zero values.
            If p1.X < pxmin Or Use = True Then pxmin = p1.X 'if min val
            If p1.Y < pymin Or Use = True Then pymin = p1.Y

            If p2.X > pxmax Or Use = True Then pxmax = p2.X
            If p2.Y > pymax Or Use = True Then pymax = p2.Y

            Use = False
            ' xmin and ymax hold the lowest X and lowest Y over the legend components, the corner
            ' the extents are measured from.
            Select Case e.Category.Name
                Case "Legend Components"
                    If cx = True Then
                        xmin = p1.X
                        ymax = p1.Y
                        cx = False
                    Else
                        If p1.X < xmin Then xmin = p1.X
                        If p1.Y < ymax Then ymax = p1.Y
                    End If

            End Select
        Next
        ' Example: a component box (0, 0)–(3, 5) and a note box (0, -2)–(4, -1) give {4, 7, 0, 4,
        ' -2, 5}.
        getBBofElementSet = {pxmax - pxmin, pymax - pymin, pxmin - xmin, pxmax - xmin, pymin - ymax, pymax - ymax}
    End Function
    ''' <summary>
    ''' Searches the helper detail curves for a pair of parallel curves whose spacing equals v
    ''' within 0.1 percent and dimensions the first pair found, returning its element set; with no
    ''' matching pair it returns Nothing, which main uses to draw an extra line at the wanted
    ''' height.
    ''' </summary>
    Function getrefs(eSet As Autodesk.Revit.DB.ElementSet, v As Double, xy As XYZ, Optional sillHeight As Double = 0.0R, Optional sillLineLength As Double = 0.0R, Optional Below As Boolean = False, Optional extraLines As List(Of Double) = Nothing) As Autodesk.Revit.DB.ElementSet

        Dim es As Autodesk.Revit.DB.ElementSet = eSet
        For Each el As Autodesk.Revit.DB.DetailCurve In eSet
            For Each el2 As Autodesk.Revit.DB.DetailCurve In es
                If Not el2.Equals(el) Then
                    Try
                        Dim p1 As XYZ = XYZMath.FindDirection(el.GeometryCurve.GetEndPoint(0), el.GeometryCurve.GetEndPoint(1))
                        Dim p2 As XYZ = XYZMath.FindDirection(el2.GeometryCurve.GetEndPoint(0), el2.GeometryCurve.GetEndPoint(1))

                        Dim p3 As XYZ = XYZMath.FindDirection(el2.GeometryCurve.GetEndPoint(1), el2.GeometryCurve.GetEndPoint(0))
                        ' Directions are compared as ToString text in both orientations of el2, so
                        ' curves drawn in opposite directions still pair up.
                        If p1.ToString = p2.ToString Or p1.ToString = p3.ToString Then
                            Dim fw1 As Double = p1.DistanceTo(el2.GeometryCurve.GetEndPoint(1))
                            ' fw2 is the plan distance from el's start to el2's segment; a v of 0
                            ' makes the ratio infinite or NaN, so no pair matches.
                            Dim fw2 As Double = XYZMath.DistToSegment(el.GeometryCurve.GetEndPoint(0).X, el.GeometryCurve.GetEndPoint(0).Y, el2.GeometryCurve.GetEndPoint(0).X, el2.GeometryCurve.GetEndPoint(0).Y, el2.GeometryCurve.GetEndPoint(1).X, el2.GeometryCurve.GetEndPoint(1).Y)

                            If Math.Abs(fw2 / v) < 1.0001 And Math.Abs(fw2 / v) > 0.999 Then


                                ' A vertical pair gives a horizontal dimension between their X
                                ' positions at xy.Y; Below flips both the 0.1 tick and the offset.
                                If Math.Abs(p1.Y) = 1 Then

                                    Dim pOffset1 As Double
                                    Dim pOffsetDouble As Double
                                    If Below = False Then
                                        pOffset1 = 0.1
                                        pOffsetDouble = Me.pOffset
                                    Else
                                        pOffset1 = -0.1
                                        pOffsetDouble = -Me.pOffset
                                    End If

                                    Dim p5 As XYZ = New XYZ(el.GeometryCurve.GetEndPoint(0).X, xy.Y, 0)
                                    Dim p51 As XYZ = New XYZ(el.GeometryCurve.GetEndPoint(0).X, xy.Y - pOffset1, 0)
                                    Dim p6 As XYZ = New XYZ(el2.GeometryCurve.GetEndPoint(0).X, xy.Y, 0)
                                    Dim p61 As XYZ = New XYZ(el2.GeometryCurve.GetEndPoint(0).X, xy.Y - pOffset1, 0)

                                    Return createDim(p5, p51, p6, p61, pOffsetDouble, pDimStyle.Name, pLineStyle.Name, extraLines)
                                ElseIf Math.Abs(p1.X) = 1 Then
                                    Dim p5 As XYZ = New XYZ(xy.X, el.GeometryCurve.GetEndPoint(0).Y, 0)
                                    Dim p51 As XYZ = New XYZ(xy.X + 0.1, el.GeometryCurve.GetEndPoint(0).Y, 0)
                                    Dim p6 As XYZ = New XYZ(xy.X, el2.GeometryCurve.GetEndPoint(0).Y, 0)
                                    Dim p61 As XYZ = New XYZ(xy.X + 0.1, el2.GeometryCurve.GetEndPoint(0).Y, 0)
                                    Dim su As Integer = 1
                                    Dim sillline As ElementSet = Nothing
                                    Dim retSet As ElementSet

                                    If Not nearlyequals(sillHeight, 0, 0.00000001) Then
                                        Dim p7 As XYZ = New XYZ(Math.Min(p5.X, p6.X), Math.Min(p5.Y, p6.Y), 0)
                                        Dim p71 As XYZ = New XYZ(p7.X + 0.1, p7.Y, 0)
                                        Dim p8 As XYZ = New XYZ(p7.X, p7.Y - sillHeight, 0)
                                        Dim p81 As XYZ = New XYZ(p7.X + sillLineLength, p71.Y - sillHeight, 0)

                                        If sillHeight < 0 Then su = 2

                                        sillline = createDim(p7, p71, p8, p81, pOffset, pDimStyle.Name, pLineStyle.Name, Nothing)

                                    End If

                                    retSet = createDim(p5, p51, p6, p61, pOffset * su, pDimStyle.Name, pLineStyle.Name, extraLines)
                                    If Not sillline Is Nothing Then
                                        addElementSets(retSet, sillline)

                                    End If
                                    Return retSet

                                Else
                                    Return New ElementSet
                                End If
                            End If
                        End If

                    Catch ex As Exception

                    End Try

                End If
            Next

        Next
    End Function
    ''' <summary>
    ''' Merges esAdd into esMain and reports whether anything was added; a Nothing or empty esAdd
    ''' returns False, and a Nothing esMain is replaced by the esAdd reference itself through ByRef.
    ''' Insert exceptions are ignored per element.
    ''' </summary>
    Public Shared Function addElementSets(ByRef esMain As Autodesk.Revit.DB.ElementSet, esAdd As Autodesk.Revit.DB.ElementSet) As Boolean
        'Add element sets while avoiding error
        If esAdd Is Nothing Then Return False
        If esAdd.Size = 0 Then Return False
        If esMain Is Nothing Then
            esMain = esAdd
            Return True
        End If
        For Each e As Autodesk.Revit.DB.Element In esAdd
            Try
                esMain.Insert(e)
            Catch ex As Exception

            End Try
        Next
        Return True
    End Function
    ''' <summary>
    ''' Draws one dimension between two short tick lines p1–p2 and p3–p4, referencing endpoint 0 of
    ''' each, and returns ticks and dimensions as one set. The ticks must be horizontal or vertical
    ''' and at least 0.0001 long, otherwise Nothing is returned; the dimension line sits off to the
    ''' left of horizontal ticks or off above vertical ones, and a second one at twice that distance
    ''' is made only with extralines.
    ''' </summary>
    Public Shared Function createDim(p1 As XYZ, p2 As XYZ, p3 As XYZ, p4 As XYZ, Optional off As Double = 300, Optional dStyle As String = "", Optional lStyle As String = "", Optional extralines As List(Of Double) = Nothing) As Autodesk.Revit.DB.ElementSet
        Dim returnElement As Autodesk.Revit.DB.Element = Nothing
        Dim app As Autodesk.Revit.ApplicationServices.Application = MYactiveApp.app
        ' Ticks and dimensions go into the document's active view after Utils.setActiveView runs,
        ' so they land in whichever view is active.
        Utils.setActiveView(Nothing, Nothing)
        Dim activeView As View = MYactiveDoc.doc.ActiveView
        If activeView Is Nothing Then
            MsgBox("Unable to get view for dimensioning")
            Return Nothing
        End If
        If XYZMath.FindDistance(p1, p2, False) < 0.0001 Then Return Nothing
        If XYZMath.FindDistance(p3, p4, False) < 0.0001 Then Return Nothing
        Dim l1A As XYZ
        Dim l1B As XYZ
        Dim l2A As XYZ
        Dim l2B As XYZ
        If p1.Y = p2.Y Then
            l1A = New XYZ(Math.Min(p1.X, p2.X) - off, p1.Y, 0)
            l1B = New XYZ(Math.Min(p1.X, p2.X) - off, p3.Y, 0)
            l2A = New XYZ(Math.Min(p1.X, p2.X) - 2 * off, p1.Y, 0)
            l2B = New XYZ(Math.Min(p1.X, p2.X) - 2 * off, p3.Y, 0)
        ElseIf p1.X = p2.X Then
            l1A = New XYZ(p1.X, Math.Max(p1.Y, p2.Y) + off, 0)
            l1B = New XYZ(p3.X, Math.Max(p1.Y, p2.Y) + off, 0)
            l2A = New XYZ(p1.X, Math.Max(p1.Y, p2.Y) + 2 * off, 0)
            l2B = New XYZ(p3.X, Math.Max(p1.Y, p2.Y) + 2 * off, 0)
        Else
            Return Nothing
        End If
        Dim li1 As Line = Line.CreateBound(p1, p2)
        Dim li2 As Line = Line.CreateBound(p3, p4)
        Dim line3 As Line = Line.CreateBound(l1A, l1B)
        Dim line4 As Line = Line.CreateBound(l2A, l2B)
        Dim dCurve1 As Autodesk.Revit.DB.DetailCurve = MYactiveDoc.doc.Create.NewDetailCurve(activeView, li1)
        Dim dCurve2 As Autodesk.Revit.DB.DetailCurve = MYactiveDoc.doc.Create.NewDetailCurve(activeView, li2)

        Dim lsBB As Autodesk.Revit.DB.GraphicsStyle = getLineStyle(lStyle)
        dCurve1.LineStyle = lsBB
        dCurve2.LineStyle = lsBB


        Dim dSet As New Autodesk.Revit.DB.ElementSet
        dSet.Insert(dCurve1)
        Dim dRef1 = New ReferenceArray()
        Dim dRef2 = New ReferenceArray()
        dRef1.Append(dCurve1.GeometryCurve.GetEndPointReference(0))
        dRef2.Append(dCurve1.GeometryCurve.GetEndPointReference(0))
        ' With extralines, copies of the first tick step from p1 toward p3 by the running sum of
        ' the non-zero widths taken last to first, each adding a reference to the first dimension;
        ' the second tick is deleted and the second dimension spans the first tick to the last
        ' copy. Example: widths 0.1, 0.5, 0.1 place copies at 0.1, 0.6 and 0.7, giving a chain
        ' 0.1, 0.5, 0.1 and an overall 0.7.
        If Not extralines Is Nothing Then
            Dim psum As Double = 0
            For i As Integer = extralines.Count - 1 To 0 Step -1
                Dim vd As Double = extralines(i)
                If Not nearlyequals(vd, 0, 0.00000001) Then
                    psum += vd
                    Debug.Print(feetToMM(vd, False))
                    Dim cp As List(Of ElementId) = CType(ElementTransformUtils.CopyElement(MYactiveDoc.doc, dCurve1.Id, p3.Subtract(p1).Normalize.Multiply(psum)), List(Of ElementId))
                    dRef1.Append(TryCast(cp.First.myGetElement(Nothing), Autodesk.Revit.DB.DetailCurve).GeometryCurve.GetEndPointReference(0))
                    dSet.Insert(cp.First.myGetElement(Nothing))
                    returnElement = cp.First.myGetElement(Nothing)
                End If
            Next
            MYactiveDoc.doc.Delete(dCurve2.Id)
            dRef2.Append(TryCast(returnElement, Autodesk.Revit.DB.DetailCurve).GeometryCurve.GetEndPointReference(0))
        Else
            dRef1.Append(dCurve2.GeometryCurve.GetEndPointReference(0))
            dRef2.Append(dCurve2.GeometryCurve.GetEndPointReference(0))

            dSet.Insert(dCurve2)
        End If


        Dim dim1 As Autodesk.Revit.DB.Dimension = MYactiveDoc.doc.Create.NewDimension(activeView, line3, dRef1)
        Dim dimType As Autodesk.Revit.DB.DimensionType = getDimStyle(dStyle)
        dim1.DimensionType = dimType

        dSet.Insert(dim1)

        If Not extralines Is Nothing Then
            Dim dim2 As Autodesk.Revit.DB.Dimension = MYactiveDoc.doc.Create.NewDimension(activeView, line4, dRef2)
            dim2.DimensionType = dimType
            dSet.Insert(dim2)
        End If

        Return dSet
    End Function
    ''' <summary>
    ''' Returns the larger (max True) or smaller of the parameter's value and curVal; a value that
    ''' cannot be read as Double leaves curVal unchanged.
    ''' </summary>
    Public Shared Function chkParMaxMin(f As Autodesk.Revit.DB.FamilySymbol, par As String, curVal As Double, Optional max As Boolean = False) As Double
        Dim autodeskWidth As Double
        Try
            autodeskWidth = CType(Utils.GetSetParVal(f, par, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False), Double)
        Catch ex As Exception

            Return curVal
        End Try
        If max Then
            If autodeskWidth > curVal Then Return autodeskWidth
            Return curVal
        Else
            If autodeskWidth < curVal Then Return autodeskWidth
            Return curVal
        End If

    End Function

    ''' <summary>
    ''' Returns the view-owned elements that can be hidden and are hidden in the view, skipping
    ''' ExtentElem; with unhide True they are also unhidden in one call. main and update use it to
    ''' pick up the hidden prototype and to clear page views.
    ''' </summary>
    Public Shared Function getHiddenItemsinView(view As View, Optional unhide As Boolean = False) As Autodesk.Revit.DB.ElementSet

        Dim collHidden As Autodesk.Revit.DB.FilteredElementCollector = New Autodesk.Revit.DB.FilteredElementCollector(MYactiveDoc.doc)
        Dim f As Autodesk.Revit.DB.ElementOwnerViewFilter = New Autodesk.Revit.DB.ElementOwnerViewFilter(view.Id)
        Dim allList As IList(Of Autodesk.Revit.DB.Element) = collHidden.WherePasses(f).ToElements()
        Dim toDel As ICollection(Of Autodesk.Revit.DB.ElementId) = New List(Of Autodesk.Revit.DB.ElementId)
        For Each e As Autodesk.Revit.DB.Element In allList
            If e.CanBeHidden(view) And Not e.Name = "ExtentElem" AndAlso e.IsHidden(view) Then
                toDel.Add(e.Id)
            End If
        Next
        If unhide = True AndAlso toDel.Count > 0 Then
            view.UnhideElements(toDel)
        End If
        Return Utils.IDsetAsElementSet2014(toDel, Nothing)

    End Function
    ''' <summary>
    ''' Issues the key sequence ZE through Press.Keys.
    ''' </summary>
    Public Shared Function zoomFitView(view As View) As Boolean
        Press.Keys("ZE")

    End Function
    ''' <summary>
    ''' Deletes one by one the view-owned elements that the view-scoped collector returns, keeping
    ''' those named ExtentElem; with hiddenAlso True every owned element is first unhidden and the
    ''' method recurses so hidden ones are deleted too.
    ''' </summary>
    Public Shared Function deleteVisibleItemsfromView(view As View, Optional hiddenAlso As Boolean = False) As Boolean

        If hiddenAlso = False Then
            Dim coll1x As Autodesk.Revit.DB.FilteredElementCollector = New Autodesk.Revit.DB.FilteredElementCollector(view.Document, view.Id)
            Dim f2 As Autodesk.Revit.DB.ElementOwnerViewFilter = New Autodesk.Revit.DB.ElementOwnerViewFilter(view.Id)
            Dim allList1 As ICollection(Of Autodesk.Revit.DB.ElementId) = coll1x.WherePasses(f2).ToElementIds()
            For Each ei As Autodesk.Revit.DB.ElementId In allList1

                Dim tv As Element = view.Document.GetElement(ei)
                If Not tv Is Nothing Then
                    If Not tv.Name Is Nothing Then
                        If tv.Name.Contains("ExtentElem") = False Then view.Document.Delete(ei)

                    End If
                End If
            Next
        Else
            Dim coll1x As Autodesk.Revit.DB.FilteredElementCollector
            coll1x = New Autodesk.Revit.DB.FilteredElementCollector(view.Document)
            Dim f2 As Autodesk.Revit.DB.ElementOwnerViewFilter = New Autodesk.Revit.DB.ElementOwnerViewFilter(view.Id)
            Dim allList1 As ICollection(Of Autodesk.Revit.DB.ElementId) = coll1x.WherePasses(f2).ToElementIds()
            view.UnhideElements(allList1)

            deleteVisibleItemsfromView(view, False)

        End If

    End Function

    ''' <summary>
    ''' True as soon as one view-owned element is hidden, ignoring names containing extent in any
    ''' letter case; main uses it to tell a view holding earlier output from a fresh template.
    ''' </summary>
    Public Shared Function chkHiddenItemsinView(view As View) As Boolean


        Dim f As Autodesk.Revit.DB.ElementOwnerViewFilter = New Autodesk.Revit.DB.ElementOwnerViewFilter(view.Id)
        Dim allList As IList(Of Autodesk.Revit.DB.ElementId) = (New Autodesk.Revit.DB.FilteredElementCollector(view.Document)).WherePasses(f).ToElementIds()

        For i As Integer = 0 To allList.Count - 1

            Dim e As Autodesk.Revit.DB.Element = MYactiveDoc.doc.GetElement(allList(i))

            If e.IsHidden(view) And Not e.Name.ToLower.Contains("extent") Then Return True
        Next

        Return False

    End Function


    ''' <summary>
    ''' Creates a bound detail line in the document's active view.
    ''' </summary>
    Public Shared Function ARcreateDetailLine(p1 As XYZ, p2 As XYZ) As DetailCurve
        Dim dLine As Line = Line.CreateBound(p1, p2)

        Return MYactiveDoc.doc.Create.NewDetailCurve(MYactiveDoc.doc.ActiveView, dLine)
    End Function

    ''' <summary>
    ''' Builds a comma-separated header of the fixed pseudo-fields followed by the parameter list of
    ''' the category's first element type, with double quotes removed; it needs the category to have
    ''' at least one element type.
    ''' </summary>
    Public Shared Function setAllPars(typeCategory As Autodesk.Revit.DB.BuiltInCategory) As String
        Dim rooms As Autodesk.Revit.DB.Element

        rooms = getFirstFamilyTypebyBuiltInCategory(typeCategory)

        Return (Utils.wrap("Family Name", True, False, ",") & Utils.wrap("Type Name", True, False, ",") & Utils.wrap("Count", True, False, ",") & Utils.wrap("Marks", True, False, ",") & Utils.wrap("MarksSpace", True, False, ",") & Utils.wrap("SillHeights", True, False, ",") & Utils.wrap("Layers", True, False, ",") & Utils.ListPars(rooms.Parameters, "", False, True, False, Nothing, ",", False, vbCrLf, False, Nothing, False).ToString()).Replace(Chr(34), "")

    End Function
    ''' <summary>
    ''' Fixed names passed with the real parameters to Utils.getFormattedPars and appended to the
    ''' filter dialog's list.
    ''' </summary>
    Public Shared Function extraPars() As String()
        Return {"Family Name", "Type Name", "Count", "Marks", "MarksSpace", "SillHeights", "Layers", "Width", "Length"}
    End Function
    ''' <summary>
    ''' Collects the Mark of each instance of this exact type that passes filterRule, joined with /,
    ''' and returns them ordered by Utils.sortListNumeric with the slashes trimmed from both ends;
    ''' with filterRule Nothing no instance passes the outer check, so no marks are gathered.
    ''' </summary>
    Public Shared Function familyMarks(fs As Autodesk.Revit.DB.FamilySymbol, Optional filterRule As String = Nothing) As String
        Dim familyFilter As Autodesk.Revit.DB.ElementClassFilter = New Autodesk.Revit.DB.ElementClassFilter(GetType(Autodesk.Revit.DB.FamilyInstance))
        Dim fc As Autodesk.Revit.DB.FilteredElementCollector = New Autodesk.Revit.DB.FilteredElementCollector(MYactiveDoc.doc)
        fc.WherePasses(familyFilter)
        ' The name test matches on the type name alone and can include same-named types of other
        ' families; the family comparison below narrows it.
        Dim elements1 As IEnumerable(Of Autodesk.Revit.DB.Element) = From elem In fc Where elem.Name = fs.Name Select elem
        Dim ipos As Integer = 0
        Dim marks As String
        For Each listItem In elements1 'get the non-element type
            Dim item As Autodesk.Revit.DB.FamilyInstance = listItem
            If Not filterRule Is Nothing Then
                If ImportExportFormatted.complexRule(item, filterRule, Nothing) Then
                    If item.Symbol.Name = fs.Name And fs.Family.Name = item.Symbol.Family.Name Then
                        marks &= Utils.GetSetParVal(item, "Mark", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        ipos += 1
                        marks &= "/"
                    End If
                End If
            End If
        Next
        Return trimEnd(Utils.sortListNumeric(marks, "/", ",", False, ":", 1).Trim.TrimStart("/"c), "/").TrimEnd()
    End Function

    ''' <summary>
    ''' Wall and other host types match instances by type id, so no name comparison is needed; each
    ''' instance's Mark is followed by /.
    ''' </summary>
    Public Shared Function familyMarks(fs As Autodesk.Revit.DB.HostObjAttributes, Optional filterRule As String = Nothing) As String
        Dim familyFilter As Autodesk.Revit.DB.ElementClassFilter = New Autodesk.Revit.DB.ElementClassFilter(GetType(Autodesk.Revit.DB.HostObject))
        Dim fc As Autodesk.Revit.DB.FilteredElementCollector = New Autodesk.Revit.DB.FilteredElementCollector(MYactiveDoc.doc)
        fc.WherePasses(familyFilter)
        Dim elements1 As IEnumerable(Of Autodesk.Revit.DB.Element) = From elem In fc Where elem.GetTypeId = fs.Id Select elem

        Dim marks As String

        For Each item As Autodesk.Revit.DB.HostObject In elements1 'get the non-element type
            If ImportExportFormatted.complexRule(item, filterRule, Nothing) Then

                marks &= Utils.GetSetParVal(item, "Mark", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False) & "/"
            End If
        Next
        Return trimEnd(Utils.sortListNumeric(marks, "/", ",", False, ":", 1).Trim.TrimStart("/"c), "/")
    End Function
    ''' <summary>
    ''' Gathers the first number of each matching instance's Sill Height, separated by /; with First
    ''' True it returns the single value when there is one instance or the first of several,
    ''' otherwise all values through Utils.sortList. When no instance matches row stays Nothing, and
    ''' with First True the Split raises, which main catches and treats as 0.
    ''' </summary>
    Public Shared Function familySillHeights(fs As Autodesk.Revit.DB.FamilySymbol, Optional First As Boolean = False) As String
        Dim familyFilter As Autodesk.Revit.DB.ElementClassFilter = New Autodesk.Revit.DB.ElementClassFilter(GetType(Autodesk.Revit.DB.FamilyInstance))
        Dim fc As Autodesk.Revit.DB.FilteredElementCollector = New Autodesk.Revit.DB.FilteredElementCollector(MYactiveDoc.doc)
        fc.WherePasses(familyFilter)
        Dim count As Integer = 0
        Dim elements2 As IEnumerable(Of Autodesk.Revit.DB.Element) = From elem In fc Where elem.Name = fs.Name Select elem

        Dim parVal As String
        Dim row As String

        For Each item As Autodesk.Revit.DB.FamilyInstance In elements2
            If item.Symbol.Name = fs.Name And fs.Family.Name = item.Symbol.Family.Name Then
                parVal = Utils.GetSetParVal(item, "Sill Height", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                row &= Utils.findFirstNum(parVal, 1) & "/"
                count += 1

            End If
        Next
        If First = True Then
            If count = 1 Then
                Return trimEnd(row, "/")
            Else
                Return row.Split("/"c)(0).Trim
            End If
        End If
        Return Utils.sortList(row, "/", False, ":")
    End Function

    ''' <summary>
    ''' Counts placed instances of this exact type, all of them when filterStr is empty, otherwise
    ''' only those passing ImportExportFormatted.complexRule.
    ''' </summary>
    Public Shared Function familyCount(fs As Autodesk.Revit.DB.FamilySymbol, filterStr As String) As Integer ' new version during bim asbuilt
        Dim familyFilter As Autodesk.Revit.DB.ElementClassFilter = New Autodesk.Revit.DB.ElementClassFilter(GetType(Autodesk.Revit.DB.FamilyInstance))
        Dim fc As Autodesk.Revit.DB.FilteredElementCollector = New Autodesk.Revit.DB.FilteredElementCollector(MYactiveDoc.doc)
        fc.WherePasses(familyFilter)
        Dim count = 0
        Dim elements2 As IEnumerable(Of Autodesk.Revit.DB.Element) = From elem In fc Where elem.Name = fs.Name Select elem
        For Each e As Element In elements2

            Dim item As Autodesk.Revit.DB.FamilyInstance = e
            If item.Symbol.Name = fs.Name And fs.Family.Name = item.Symbol.Family.Name Then

                If String.IsNullOrEmpty(filterStr) Then
                    count += 1
                ElseIf ImportExportFormatted.complexRule(e, filterStr, Nothing) Then
                    count += 1

                End If
            End If
        Next
        Return count
    End Function

    ''' <summary>
    ''' Host-type version: instances are matched by type id, with the same empty-filter rule.
    ''' </summary>
    Public Shared Function familyCount(fs As Autodesk.Revit.DB.HostObjAttributes, filterStr As String) As Integer ' new version during bim asbuilt
        Dim familyFilter As Autodesk.Revit.DB.ElementClassFilter = New Autodesk.Revit.DB.ElementClassFilter(GetType(Autodesk.Revit.DB.HostObject))
        Dim fc As Autodesk.Revit.DB.FilteredElementCollector = New Autodesk.Revit.DB.FilteredElementCollector(MYactiveDoc.doc)
        fc.WherePasses(familyFilter)

        Dim count = 0
        Dim elements2 As IEnumerable(Of Autodesk.Revit.DB.Element) = From elem In fc Where elem.GetTypeId = fs.Id Select elem
        For Each e As Element In elements2
            If String.IsNullOrEmpty(filterStr) Then
                count += 1
            ElseIf ImportExportFormatted.complexRule(e, filterStr, Nothing) Then
                count += 1

            End If
        Next

        Return count
    End Function

    ''' <summary>
    ''' Duplicates a set by grouping it, placing a second instance of the group type shifted by
    ''' shiftX and shiftY and ungrouping both, then returns the ungrouped copies; the source
    ''' elements stay where they were. An empty set returns Nothing. main calls it with zero shift
    ''' to stage a copy and with layout offsets to place final items.
    ''' </summary>
    Public Shared Function copyElementSet(ss As Autodesk.Revit.DB.ElementSet, Optional shiftX As Double = 10, Optional shiftY As Double = 10) As ElementSet
        If ss.Size = 0 Then Return Nothing

        Dim eg As Autodesk.Revit.DB.Group = MYactiveDoc.doc.Create.NewGroup(Utils.elementSetasIDset2014(ss))
        Dim loc As XYZ = DirectCast(eg.Location, LocationPoint).Point

        Dim p2 As New XYZ(loc.X + shiftX, loc.Y + shiftY, loc.Z)

        Dim group2 As Autodesk.Revit.DB.Group = MYactiveDoc.doc.Create.PlaceGroup(p2, eg.GroupType)
        eg.UngroupMembers()

        Dim eset As Autodesk.Revit.DB.ElementSet = Utils.IDsetAsElementSet2014(group2.UngroupMembers(), Nothing)
        ' Deleting the group type after both groups are ungrouped leaves only loose elements
        ' behind.
        MYactiveDoc.doc.Delete(eg.GroupType.Id)

        Return eset
    End Function

    ''' <summary>
    ''' Returns the category's non-type elements, optionally filtered: with filterElement True the
    ''' rule is tested on each instance and ids already seen are skipped; with it False the rule is
    ''' tested on each instance's type, eid stays InvalidElementId, and every element is evaluated.
    ''' </summary>
    Public Shared Function getInstancesbyBuiltInCategory(builtInCat As Autodesk.Revit.DB.BuiltInCategory, filterRule As String, Optional filterElement As Boolean = False) As IList(Of Autodesk.Revit.DB.Element)
        Dim familyFilter As Autodesk.Revit.DB.ElementCategoryFilter = New Autodesk.Revit.DB.ElementCategoryFilter(builtInCat)

        Dim collector As Autodesk.Revit.DB.FilteredElementCollector = New Autodesk.Revit.DB.FilteredElementCollector(MYactiveDoc.doc)
        If String.IsNullOrWhiteSpace(filterRule) Then
            Return collector.WherePasses(familyFilter).WhereElementIsNotElementType.ToElements()
        Else
            Dim l1 As List(Of Autodesk.Revit.DB.Element) = collector.WherePasses(familyFilter).WhereElementIsNotElementType.ToElements
            Dim l2 As New List(Of Autodesk.Revit.DB.Element)
            Dim l3 As New List(Of Autodesk.Revit.DB.ElementId)
            Dim comparer As New elementIDComparer
            For Each i As Autodesk.Revit.DB.Element In l1

                Dim eid As Autodesk.Revit.DB.ElementId = Autodesk.Revit.DB.ElementId.InvalidElementId
                If filterElement Then
                    eid = i.Id
                End If

                If l3.Contains(eid, comparer) Then
                    l3.Add(eid)
                Else
                    If filterElement Then
                        If ImportExportFormatted.complexRule(i, filterRule, Nothing) Then
                            l3.Add(eid)
                            l2.Add(i)
                        End If
                    Else
                        If ImportExportFormatted.complexRule(i.GetTypeId.myGetElement(Nothing), filterRule, Nothing) Then
                            l3.Add(i.Id)
                            l2.Add(i)
                        End If
                    End If
                End If
            Next
            Return l2
        End If
    End Function

    ''' <summary>
    ''' First on an empty collection throws, which is turned into Nothing.
    ''' </summary>
    Public Shared Function getFirstInstancebyBuiltInCategory(builtInCat As Autodesk.Revit.DB.BuiltInCategory) As Autodesk.Revit.DB.Element
        Try
            Dim familyFilter As Autodesk.Revit.DB.ElementCategoryFilter = New Autodesk.Revit.DB.ElementCategoryFilter(builtInCat)
            Dim collector As Autodesk.Revit.DB.FilteredElementCollector = New Autodesk.Revit.DB.FilteredElementCollector(MYactiveDoc.doc)

            Return collector.WherePasses(familyFilter).WhereElementIsNotElementType.ToElements().First
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Same as the instance version but over element types; Nothing when the category has none.
    ''' </summary>
    Public Shared Function getFirstFamilyTypebyBuiltInCategory(builtInCat As Autodesk.Revit.DB.BuiltInCategory) As Autodesk.Revit.DB.Element
        Try
            Dim familyFilter As Autodesk.Revit.DB.ElementCategoryFilter = New Autodesk.Revit.DB.ElementCategoryFilter(builtInCat)
            Dim collector As Autodesk.Revit.DB.FilteredElementCollector = New Autodesk.Revit.DB.FilteredElementCollector(MYactiveDoc.doc)
            Return collector.WherePasses(familyFilter).WhereElementIsElementType.ToElements().First
        Catch ex As Exception
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Splits impList on the first character of splitchar, clears the list unless NoClear, and adds
    ''' each non-blank trimmed piece; a Nothing list returns False without touching the view.
    ''' </summary>
    Public Shared Function ListViewStufferA(impList As String, ByRef lView As System.Windows.Forms.ListView, Optional NoClear As Boolean = False, Optional splitchar As String = vbCr, Optional lBound As Integer = 1) As Boolean
        If impList Is Nothing Then Return False
        Dim ar() As String = impList.Split(CChar(splitchar))
        If NoClear = False Then lView.Items.Clear()
        If Not ar Is Nothing Then
            Dim iMax = UBound(ar, 1)
            For i As Integer = 0 To iMax
                Try
                    If ar(i).Trim() <> "" Then lView.Items.Add(ar(i).Trim())
                Catch ex As Exception
                End Try
            Next
        End If
    End Function

    ''' <summary>
    ''' Removes from lv1 every item whose text equals any item text in lv2; lv1 is walked backwards
    ''' so removals do not shift indices still to be visited.
    ''' </summary>
    Public Shared Function delFromList(ByRef lv1 As System.Windows.Forms.ListView, ByRef lv2 As System.Windows.Forms.ListView)
        For i2 As Integer = 0 To lv2.Items.Count - 1
            For i1 As Integer = lv1.Items.Count - 1 To 0 Step -1
                Try
                    If lv1.Items(i1).Text = lv2.Items(i2).Text Then lv1.Items(i1).Remove()
                Catch ex As Exception
                End Try
            Next
        Next
    End Function
    ''' <summary>
    ''' Moves the selected items of lv1, or all of them when All is True, to lv2: their texts are
    ''' appended to lv2, then every lv1 item whose text appears in lv2 is removed, including items
    ''' matching entries lv2 already had.
    ''' </summary>
    Public Shared Function list1tolist2(ByRef lv1 As System.Windows.Forms.ListView, ByRef lv2 As System.Windows.Forms.ListView, Optional All As Boolean = False)

        If All = True Then
            For i2 As Integer = 0 To lv1.Items.Count - 1
                lv1.Items(i2).Selected = True
            Next

        End If
        For i2 As Integer = 0 To lv1.SelectedItems.Count - 1
            lv2.Items.Add(lv1.SelectedItems(i2).Text)
        Next
        For i2 As Integer = 0 To lv2.Items.Count - 1
            For i1 As Integer = lv1.Items.Count - 1 To 0 Step -1
                Try
                    If lv1.Items(i1).Text = lv2.Items(i2).Text Then lv1.Items(i1).Remove()
                Catch ex As Exception
                End Try
            Next
        Next
    End Function
    ''' <summary>
    ''' Finds a dimension type by name ignoring letter case and falls back to the first
    ''' DimensionType the collector returns, so an unknown style name still yields a usable type.
    ''' </summary>
    Public Shared Function getDimStyle(dsName As String) As Autodesk.Revit.DB.DimensionType
        Dim filter2 As ElementClassFilter = New Autodesk.Revit.DB.ElementClassFilter(GetType(Autodesk.Revit.DB.DimensionType))
        Dim collector As FilteredElementCollector = New Autodesk.Revit.DB.FilteredElementCollector(MYactiveDoc.doc)
        Dim elements1 As IList(Of Autodesk.Revit.DB.Element) = (collector.WherePasses(filter2).ToElements())
        Dim elements2 As List(Of Autodesk.Revit.DB.Element) = New List(Of Autodesk.Revit.DB.Element)
        For n As Integer = 0 To elements1.Count - 1
            Dim dimType As Autodesk.Revit.DB.DimensionType = elements1(n)
            If dimType.Name.ToLower = dsName.ToLower Then Return dimType
        Next
        Return TryCast(elements1(0), Autodesk.Revit.DB.DimensionType)
    End Function
    ''' <summary>
    ''' Lists every GraphicsStyle element in the document, in collector order.
    ''' </summary>
    Public Shared Function getAllGraphicsStyles() As List(Of Autodesk.Revit.DB.GraphicsStyle)
        Dim filter2 As ElementClassFilter = New Autodesk.Revit.DB.ElementClassFilter(GetType(Autodesk.Revit.DB.GraphicsStyle))
        Dim collector As FilteredElementCollector = New Autodesk.Revit.DB.FilteredElementCollector(MYactiveDoc.doc)
        Dim elements1 As IList(Of Autodesk.Revit.DB.Element) = (collector.WherePasses(filter2).ToElements())
        Dim elements2 As New List(Of Autodesk.Revit.DB.GraphicsStyle)
        For n As Integer = 0 To elements1.Count - 1
            Dim dgraphicStyle As Autodesk.Revit.DB.GraphicsStyle = elements1(n)
            elements2.Add(dgraphicStyle)
        Next
        Return elements2
    End Function
    ''' <summary>
    ''' Exact, case-sensitive name match among all graphics styles, falling back to the first one
    ''' returned; createDim applies the result to its tick curves.
    ''' </summary>
    Public Shared Function getLineStyle(lsName As String) As Autodesk.Revit.DB.GraphicsStyle
        Dim filter2 As ElementClassFilter = New Autodesk.Revit.DB.ElementClassFilter(GetType(Autodesk.Revit.DB.GraphicsStyle))
        Dim collector As FilteredElementCollector = New Autodesk.Revit.DB.FilteredElementCollector(MYactiveDoc.doc)
        Dim elements1 As IList(Of Autodesk.Revit.DB.Element) = (collector.WherePasses(filter2).ToElements())

        For n As Integer = 0 To elements1.Count - 1
            Dim dimType As Autodesk.Revit.DB.GraphicsStyle = elements1(n)

            If dimType.Name = lsName Then Return dimType
        Next
        Return TryCast(elements1(0), Autodesk.Revit.DB.GraphicsStyle)

    End Function

End Class
