' Colours the elements of the active Revit view by the values of one parameter. main reads the
' settings dialog into the shared Pub* fields, then asks which of the view's filters to use, and
' getAllValuesForAParameter gathers every distinct value of that filter's parameter.
' createMultiParameterFilterElementsForView then clones the filter once per value with its own
' colour override, and createLegend draws a swatch and a text note for each clone. In legend-only
' mode, createUserLegend draws a legend for chosen filters without making new ones. The Pub*
' fields must be set by main before either legend routine reads them, and Option Compare Text
' makes this file's string = tests case-insensitive.
Option Compare Text
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.IO
Imports System.Windows

''' <summary>
''' Manual transaction mode means Revit opens no transaction for the command. That is why the
''' routines below call transStart and transStop, or start their own Transaction when the document
''' is not already modifiable.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class parameterValueColoriser
    Implements IExternalCommand
    ''' <summary>
    ''' Set in Execute to the active UI document before main runs.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData

    ''' <summary>
    ''' Text note type named in the dialog. When it is Nothing, both legend builders ask the user to
    ''' pick one. When an existing legend is reused, the type of that legend's first note replaces
    ''' it.
    ''' </summary>
    Public Shared PubTextStyle As TextNoteType
    ''' <summary>
    ''' Simple names each filled region type after its colour, so swatches of the same colour share
    ''' one type. Complex names the type after the filter, so each filter gets its own type.
    ''' </summary>
    Public Shared PubFillPatName As fillPatType

    Public Enum TrueFalseFailed
        ResTrue = 1
        ResFalse = 0
        ResFailed = -1
    End Enum

    Public Enum fillPatType
        Simple
        Complex
    End Enum

    ''' <summary>
    ''' Selects the legend text in createLegend. ValueOnly shows the part of the filter name after
    ''' "{". ValAndParameter puts PubParName and " = " in front of it. Full keeps the whole filter
    ''' name.
    ''' </summary>
    Public Enum legTextType
        ValueOnly = 0
        ValAndParameter = 1
        Full = 2
    End Enum

    Public Shared PubLegendText As legTextType = legTextType.Full

    ''' <summary>
    ''' Edge length of a legend swatch before scaling; createLegend multiplies it by the legend
    ''' view's scale. For example, 0.1 at scale 50 gives a square with 5-unit sides.
    ''' </summary>
    Public Shared PubSwatchSize As Double = 0.1

    ''' <summary>
    ''' Copied from the dialog's create-legend checkbox and read only at the end of
    ''' createMultiParameterFilterElementsForView.
    ''' </summary>
    Public Shared PubCreateLeg As Boolean = True

    ''' <summary>
    ''' Overwritten by getAllValuesForAParameter for every element that has the parameter, so it
    ''' ends with the last definition name read. ValAndParameter legend text uses it.
    ''' </summary>
    Public Shared PubParName As String = ""

    ''' <summary>
    ''' Revit entry point. It stores the UI document, initialises shared document state and checks
    ''' the licence before running main. The final transStop runs after main, whichever way main
    ''' exited.
    ''' </summary>
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim uiapp As UIApplication = commandData.Application
        Dim myapp As Autodesk.Revit.ApplicationServices.Application = uiapp.Application
        Dim mydoc As Document = uiapp.ActiveUIDocument.Document
        'store global variables
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        main()

        transStop(True, False, False)

    End Function
    ''' <summary>
    ''' Legend-only path. It finds a legend view with the name myParFilElement gives, or creates one
    ''' by copying a legend view, and settles the text type. It then hands drawing to
    ''' myParFilElement.createLegend inside its own transStart/transStop and opens the legend.
    ''' dlgMessage builds up "Label{value}" rows ended by "}", which the final advancedErrorlogbox
    ''' call splits with the same delimiters.
    ''' </summary>
    Public Shared Function createUserLegend(parFilView As View, Optional parFils As List(Of ParameterFilterElement) = Nothing)
        Dim dlgMessage As String = ""

        dlgMessage &= "Processing{" & parFilView.Name & "}"
        ' The helper object is built from the view and the chosen filters. Its filter list is
        ' replaced below only when the caller passed a non-empty list.
        Dim parFEle As New myParFilElement(parFilView, parFils)
        dlgMessage &= "Filters{" & parFils.Count & "}"
        If Not parFils Is Nothing AndAlso parFils.Count > 0 Then
            parFEle.ViewFiltersAsParFilElement = parFils
        End If
        Dim legView As View = Nothing
        Dim legViewName As String = parFEle.LegViewName
        dlgMessage &= "Legend View Name{" & legViewName & "}"
        'Get Text Note Type
        Dim txtNT As TextNoteType = PubTextStyle

        If legView Is Nothing Then
            ' A legend is reused only when exactly one legend view has this name. With no match,
            ' or with several, a new one is duplicated.
            Dim legViews As List(Of View) = getViewsByName(legViewName, Nothing, ViewType.Legend, False)
            If legViews.Count = 1 Then
                dlgMessage &= "Using existing legend view}"
                legView = legViews.First
                ' The text type is read from the reused legend's first note before its contents
                ' are deleted on the next line. Swapping the two lines would leave no note to
                ' read.
                txtNT = getAllTextNotesInView(legView).First.TextNoteType
                deleteVisibleItemsfromView(legView)
            Else
                dlgMessage &= "Creating new legend view}"
                ' Asks for legend views of any name to copy from. The message below tells the user
                ' the project needs at least one legend view, because the new legend is made only
                ' by duplicating one.
                legViews = getViewsByName(Nothing, Nothing, ViewType.Legend, True)
                If legViews.Count = 0 Then
                    MsgBox("Unable to create legend view. Project must contain at least one legend view.")
                    Return Nothing
                Else
                    Dim legViewSource As View = legViews.Item(0)
                    ' Opened here because createUserLegend runs before any transStart.
                    ' Duplicating, renaming and clearing the view all need an open transaction.
                    Dim t = New Transaction(parFilView.Document, "Create Legend View")
                    t.Start()
                    legView = legViewSource.Duplicate(ViewDuplicateOption.Duplicate).myGetElement(Nothing)

                    legView.Name = legViewName
                    dlgMessage &= "Setting Legend Scale 1:" & parFilView.Scale & "}"
                    ' The legend takes the source view's scale because swatch sizes are
                    ' PubSwatchSize times this scale.
                    legView.Scale = parFilView.Scale
                    dlgMessage &= "Deleting existing legend items}"
                    deleteVisibleItemsfromView(legView)
                    t.Commit()
                End If
            End If
        End If
        ' Used only when neither the dialog nor a reused legend gave a text type. The user picks
        ' from "Id{Name}" rows. A reply of "2" falls back to the first text note type; any other
        ' reply is parsed, and its first row's first column is taken as the element id.
        If txtNT Is Nothing Then

            Dim ntAll As List(Of TextNoteType) = getTextNoteTypes(legView.Document, Nothing)
            Dim txtDescript As String = ""
            For Each nt In ntAll
                txtDescript &= nt.Id.ToString & "{" & nt.Name & "}"
            Next
            Dim mcmspick As String = advancedErrorlogbox(txtDescript, "Select Legend TextNoteType", "Select", "{", "}", "ID{Text Note Type", True, "PARAMETER VALUE COLOURISER", True, 1, 1, 0, Nothing, False, True, Nothing, True, False, True, "", False, False, Nothing, False, Nothing, False)

            If mcmspick = "2" Then
                txtNT = ntAll.First
                dlgMessage &= "Text Style{" & txtNT.Name & "}"
            Else
                Dim mcmSpickArray(,) As String = stringToArray(mcmspick, False, "}", "{", -1, -1)
                txtNT = MYactiveDoc.doc.GetElement(New ElementId(CInt(mcmSpickArray(0, 0))))
                dlgMessage &= "Text Style{" & txtNT.Name & "}"
            End If
        Else
            dlgMessage &= "Text Style{" & txtNT.Name & "}"
        End If
        Dim swatchWidth As Double = (PubSwatchSize * legView.Scale)
        Dim startInsertPt As New XYZ
        Dim usedColours As New List(Of Color)
        Dim viewFilIds As List(Of ElementId) = parFEle.ViewFilters
        'Create a list of used Colours in the parfilview
        For Each parFilID As ElementId In viewFilIds
            Dim parFil As ParameterFilterElement = parFilID.myGetElement(Nothing)
            Dim UserColour As Color = parFilView.GetFilterOverrides(parFil.Id).SurfaceForegroundPatternColor
            If UserColour.IsValid Then
                usedColours.Add(UserColour)
            End If
        Next
        Dim parFilsSorted As New List(Of ParameterFilterElement)
        For Each parFilID As ElementId In viewFilIds
            Dim parFil As ParameterFilterElement = parFilID.myGetElement(Nothing)
            parFilsSorted.Add(parFil)
        Next
        parFilsSorted.Sort(New elementNameComparer)
        ' Everything myParFilElement.createLegend creates in the legend goes into this one
        ' transaction, which transStop closes before the view is opened.
        transStart("Create Legend", False)
        dlgMessage &= parFEle.createLegend(parFilView, legView, PubSwatchSize, txtNT, PubFillPatName, PubLegendText)

        transStop(True, False, False)
        ' Opened after the commit, so the legend and its swatches exist when it is shown.
        openView(legView.Id, Nothing, "", True)
        advancedErrorlogbox(dlgMessage, "Parameter Value Coloriser", "OK", "{", "}", "Result{Name", False, "PARAMETER VALUE COLOURISER", False, 1, 0, 0, Nothing, False, True, Nothing, True, False, True, "PVCLog2", False, False, Nothing, False, Nothing, False)

    End Function

    ''' <summary>
    ''' Draws one swatch and one text note per filter in parFilEle, in name order, on a legend view
    ''' it finds or creates. The result goes back through the ByRef legView. It is called from
    ''' createMultiParameterFilterElementsForView while main's transaction is open, so, unlike
    ''' createUserLegend, it duplicates and renames the view without starting a transaction.
    ''' </summary>
    Public Shared Function createLegend(name As String, parFilEle As List(Of ElementId), parFilView As View, ByRef legView As View)
        Dim txtNT As TextNoteType = PubTextStyle
        If legView Is Nothing Then
            ' Same lookup as in createUserLegend: reuse the view when exactly one legend view has
            ' this name, otherwise duplicate the first legend view found.
            Dim legViews As List(Of View) = getViewsByName(name, Nothing, ViewType.Legend, False)
            If legViews.Count = 1 Then
                legView = legViews.First
                txtNT = getAllTextNotesInView(legView).First.TextNoteType
                deleteVisibleItemsfromView(legView)
            Else
                legViews = getViewsByName(Nothing, Nothing, ViewType.Legend, True)
                If legViews.Count = 0 Then
                    MsgBox("Unable to create legend view. Project must contain at least one legend view.")
                    Return Nothing
                Else
                    ' Duplicate returns the id of the new view, which is then looked up to set its
                    ' name and scale. All of this relies on the caller's open transaction.
                    Dim legViewSourceID As ElementId = legViews.Item(0).Duplicate(ViewDuplicateOption.Duplicate)
                    legView = legViewSourceID.myGetElement(Nothing)
                    legView.Name = name
                    legView.Scale = parFilView.Scale
                    deleteVisibleItemsfromView(legView)
                End If
            End If
        End If
        ' Same text-type picker as in createUserLegend. A reply of "2" takes the first type; any
        ' other reply is read as "Id{Name}" rows.
        If txtNT Is Nothing Then
            Dim ntAll As List(Of TextNoteType) = getTextNoteTypes(legView.Document, Nothing)
            Dim txtDescript As String = ""

            For Each nt In ntAll
                txtDescript &= nt.Id.ToString & "{" & nt.Name & "}"
            Next

            Dim mcmspick As String = advancedErrorlogbox(txtDescript, "Select Legend TextNoteType", "Select", "{", "}", "ID{Text Note Type", True, "PARAMETER VALUE COLOURISER", True, 1, 1, 0, Nothing, False, True, Nothing, True, False, True, "", False, False, Nothing, False, Nothing, False)
            If mcmspick = "2" Then
                txtNT = ntAll.First
            Else
                Dim mcmSpickArray(,) As String = stringToArray(mcmspick, False, "}", "{", -1, -1)
                txtNT = MYactiveDoc.doc.GetElement(New ElementId(CInt(mcmSpickArray(0, 0))))
            End If
        End If
        ' The swatch is a square whose size depends on the legend scale. With PubSwatchSize 0.1 at
        ' scale 50, each swatch is 5 by 5, its note sits at x 7.5 and y 2.5 from the swatch
        ' corner, and the next row starts 7.5 lower.
        Dim swatchWidth As Double = (PubSwatchSize * legView.Scale)
        Dim swatchHeight As Double = swatchWidth
        Dim startInsertPt As New XYZ
        ' Position in the getPrimaryColor palette. It moves on after every filter and also skips
        ' any palette colour already in usedColours.
        Dim uColrOrder As Integer = 0
        Dim usedColours As New List(Of Color)

        'Create a list of used Colours in the parfilview
        For Each parFilID As ElementId In parFilEle
            Dim parFil As ParameterFilterElement = parFilID.myGetElement(Nothing)
            Dim myoverride As OverrideGraphicSettings = parFilView.GetFilterOverrides(parFil.Id)
            Dim UserColour As Color = myoverride.SurfaceForegroundPatternColor

            If UserColour.IsValid Then
                usedColours.Add(UserColour)
            End If
            Dim UserColour2 As Color = myoverride.SurfaceBackgroundPatternColor
            If UserColour2.IsValid Then
                usedColours.Add(UserColour2)
            End If
        Next

        Dim parFilsSorted As New List(Of ParameterFilterElement)
        For Each parFilID As ElementId In parFilEle
            Dim parFil As ParameterFilterElement = parFilID.myGetElement(Nothing)
            parFilsSorted.Add(parFil)
        Next
        parFilsSorted.Sort(New elementNameComparer)
        For Each parFil As ParameterFilterElement In parFilsSorted
            ' A filter keeps its own foreground colour when that colour is valid. Otherwise the
            ' palette is walked forward past taken colours, compared with myColorComparer. For
            ' example, if palette entries 0 and 1 are already used, entry 2 is chosen.
            Dim useColour As Color = parFilView.GetFilterOverrides(parFil.Id).SurfaceForegroundPatternColor
            If Not useColour.IsValid Then
                useColour = getPrimaryColor(uColrOrder)
                While usedColours.Contains(useColour, New myColorComparer)
                    uColrOrder += 1
                    useColour = getPrimaryColor(uColrOrder)
                End While
            End If
            ' Recorded at once, so a later filter without an override cannot be given the same
            ' palette colour.
            usedColours.Add(useColour)
            Dim CurveLoopList As List(Of CurveLoop) = createCrvLoopList(startInsertPt, swatchWidth, swatchHeight)

            Dim filRegName As String = parFil.Name
            ' In Simple mode a pure red swatch gets the type name "Solid-255-0-0", and every red
            ' swatch reuses that type.
            If PubFillPatName = fillPatType.Simple Then 'type is named for colour
                filRegName = "Solid" & "-" & useColour.Red & "-" & useColour.Green & "-" & useColour.Blue
            End If

            ' createFilledRegionType finds or duplicates the type and sets its colour and solid
            ' pattern. createFilledRegion then places the rectangle in the legend.
            createFilledRegion(createFilledRegionType(filRegName, useColour), legView.Id, CurveLoopList)
            Dim ntText As String = parFil.Name
            Dim parVal As String = ""
            If uColrOrder < 0 Then uColrOrder = 0

            Debug.Print("Counter: " & uColrOrder)
            ' When the filter name contains "{", only the part between the first "{" and the next
            ' one, if any, is kept. For example, "A{B{C" gives "B". A name without "{" is used
            ' whole.
            parVal = parFil.Name
            If parVal.Contains("{") Then
                parVal = parVal.Split("{")(1)
            End If
            ' Full leaves ntText as the whole filter name set above.
            If PubLegendText = legTextType.ValueOnly Then 'text is named for fill pattern value
                ntText = parVal
            ElseIf PubLegendText = legTextType.ValAndParameter Then 'text is named for name of parameter, colon then filpattern names
                ntText = PubParName & " = " & parVal
            End If
            ' The note anchor is 1.5 swatch widths right of the swatch's left edge and half a
            ' swatch up, leaving a gap of half a swatch beside the square.
            Utils.placeNote(ntText, 4, legView, False, startInsertPt.Add(New XYZ(1.5 * swatchWidth, swatchHeight / 2, 0)), "Location for note", txtNT)
            uColrOrder += 1

            ' Rows go downwards, each 1.5 swatch heights below the last, leaving half a swatch of
            ' space between rows.
            startInsertPt = startInsertPt.Add(New XYZ(0, -swatchHeight * 1.5, 0))
        Next
    End Function
    ''' <summary>
    ''' Empties a view of its view-owned elements, such as notes and filled regions, so that a
    ''' legend can be redrawn. It starts its own transaction only when the document is not already
    ''' modifiable, so it works both inside a caller's transaction and on its own.
    ''' </summary>
    Public Shared Function deleteVisibleItemsfromView(view As View, Optional hiddenAlso As Boolean = False) As Boolean
        If Not hiddenAlso Then 'only delete those items visible in the view and not remove all hidden items and re-unhide them
            ' A collector built with the view id returns only elements visible in the view. In
            ' this branch, elements the view has hidden stay in place.
            Dim fec As FilteredElementCollector = New FilteredElementCollector(view.Document, view.Id)
            Dim ElementIsInThisViewFilter As ElementOwnerViewFilter = New ElementOwnerViewFilter(view.Id)
            Dim elsperView As ICollection(Of ElementId) = fec.WherePasses(ElementIsInThisViewFilter).ToElementIds()
            Dim t As Transaction = New Transaction(view.Document, "Delete")
            If Not view.Document.IsModifiable Then t.Start()

            For Each eid As ElementId In elsperView
                Dim el As Element = view.Document.GetElement(eid)
                ' Elements whose name contains "ExtentElem" are kept, and so are elements with no
                ' name or elements that no longer resolve.
                If Not el Is Nothing AndAlso Not el.Name Is Nothing AndAlso Not el.Name.Contains("ExtentElem") Then
                    view.Document.Delete(eid)
                End If
            Next
            If t.HasStarted Then t.Commit()

        Else

            ' A document-wide collector with the owner filter also finds hidden elements owned by
            ' the view. They are unhidden first, and the recursive call then deletes them as
            ' visible elements. Because this transaction has already started, the inner call sees
            ' a modifiable document and starts none of its own.
            Dim fec As FilteredElementCollector = New FilteredElementCollector(view.Document)
            Dim ElementIsInThisViewFilter As ElementOwnerViewFilter = New ElementOwnerViewFilter(view.Id)
            Dim elsperView As ICollection(Of ElementId) = fec.WherePasses(ElementIsInThisViewFilter).ToElementIds()
            Dim t As Transaction = New Transaction(view.Document, "Delete")
            If Not view.Document.IsModifiable Then t.Start()

            view.UnhideElements(elsperView)
            deleteVisibleItemsfromView(view)
            If t.HasStarted Then t.Commit()
        End If
    End Function

    ''' <summary>
    ''' Builds one closed rectangle, counter-clockwise from the given bottom-left corner, at that
    ''' point's Z. For example, (0,0,0) with width and height 5 gives corners (0,0), (5,0), (5,5)
    ''' and (0,5). It is returned as a one-loop list because that is the form FilledRegion.Create
    ''' takes.
    ''' </summary>
    Public Shared Function createCrvLoopList(bottomLeftPt As XYZ, width As Double, height As Double) As List(Of CurveLoop)
        Dim crvArray(3) As XYZ
        crvArray(0) = bottomLeftPt
        crvArray(1) = New XYZ(bottomLeftPt.X + width, bottomLeftPt.Y, bottomLeftPt.Z)
        crvArray(2) = New XYZ(bottomLeftPt.X + width, bottomLeftPt.Y + height, bottomLeftPt.Z)
        crvArray(3) = New XYZ(bottomLeftPt.X, bottomLeftPt.Y + height, bottomLeftPt.Z)
        Dim crvLoop As CurveLoop = CurveLoop.Create(New List(Of Curve) From {
                                                    Line.CreateBound(crvArray(0), crvArray(1)),
                                                   Line.CreateBound(crvArray(1), crvArray(2)),
                                                   Line.CreateBound(crvArray(2), crvArray(3)),
                                                   Line.CreateBound(crvArray(3), crvArray(0))})
        Dim crvLoopList As New List(Of CurveLoop) From {crvLoop}
        Return crvLoopList
    End Function
    ''' <summary>
    ''' Finds a filled region type by name, or duplicates the first one found under that name, then
    ''' gives it the requested colour and the drafting fill pattern named "Solid". It starts no
    ''' transaction, so callers must already have one open. Errors from setting the colour are
    ''' swallowed, and the type keeps its old colour.
    ''' </summary>
    Public Shared Function createFilledRegionType(name As String, colour As Color, Optional localdoc As Document = Nothing) As FilledRegionType
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        Dim frt As FilledRegionType = getFillRegionTypeByName(name, localdoc, False, False, False)
        If frt Is Nothing Then
            frt = getFillRegionTypes(Nothing, Nothing).First.Duplicate(name)
        End If
        Try
            frt.ForegroundPatternColor = colour
        Catch ex As Exception

        End Try
        frt.ForegroundPatternId = getFillPatternElementByName("Solid", localdoc, False, FillPatternTarget.Drafting, False, False).Id
        Return frt
    End Function

    ''' <summary>
    ''' Creates the filled region. It commits its own transaction only when it had to start one, and
    ''' the Using block disposes that transaction on return.
    ''' </summary>
    Public Shared Function createFilledRegion(frt As FilledRegionType, viewID As ElementId, crvLoop As List(Of CurveLoop), Optional localdoc As Document = Nothing) As FilledRegion
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc

        Using t As New Transaction(localdoc, "CreateFillRegion")
            If Not localdoc.IsModifiable Then t.Start()
            Dim fLine As FilledRegion = FilledRegion.Create(localdoc, frt.Id, viewID, crvLoop)
            If t.HasStarted Then t.Commit()
            Return fLine
        End Using
    End Function

    ''' <summary>
    ''' Returns the distinct, sorted values of one parameter across all elements of the given
    ''' categories, optionally including linked documents. Values that are not strings are encoded
    ''' as "raw{display}". For example, an ElementId value 311 shown as "L1" becomes "311{L1}". The
    ''' filter builder later splits such values on "{": the raw part becomes the rule value and the
    ''' display part goes into the filter name.
    ''' </summary>
    Public Shared Function getAllValuesForAParameter(parName As String, parID As ElementId, catIDS As List(Of ElementId), localDoc As Document, includeLinks As Boolean) As List(Of String)
        'might be different var types (string, int, double etc.) so return as string
        Dim valsAndNames As New List(Of String)
        Dim projpar As projParClass
        'Get the targetParValues
        Dim projPars As List(Of projParClass) = parameterRenamer.getProjPars(MYactiveDoc.doc, "{", "}", Nothing, "Project", Nothing)
        For Each item As projParClass In projPars
            System.Diagnostics.Debug.Print(item.Name)
            If item.Name = parName Then
                projpar = item
            End If
        Next

        ' Elements from each linked document are added to the host elements, so their values join
        ' the same list.
        Dim els As List(Of Element) = getAllItemsOfCategory(catIDS, False, False, Nothing, False, Nothing)
        If includeLinks Then
            For Each LinkDoc As Document In GetLinkedDocuments(localDoc, "")
                Dim linkels As List(Of Element) = getAllItemsOfCategory(catIDS, False, False, LinkDoc, False, Nothing)

                For Each el In linkels
                    els.Add(el)
                Next
            Next
        End If
        Dim paramVals As New List(Of String)
        Dim ifParFR As Boolean = False
        ' Only the first element is sampled. If the parameter cannot be read from it, or
        ' chkParExists does not find it by name, ifParFR is set, and every family instance is then
        ' read through its Symbol (its type) instead.
        If els.Count > 0 Then
            Dim sampEl As Element = els.Item(0)
            Dim testPar As Parameter
            If parID.IntegerValue > 0 Then
                testPar = sampEl.Parameter(projpar.Definition)
            Else
                Dim bipar As BuiltInParameter = parID.IntegerValue
                testPar = sampEl.Parameter(bipar)
            End If
            If Not testPar Is Nothing Then
                If Not chkParExists(sampEl, testPar.Definition.Name) Then
                    ifParFR = True
                End If
            Else
                ifParFR = True
            End If
        End If

        For Each el As Element In els
            Dim ifpar As Boolean = True
            Dim par As Parameter
            If parID.IntegerValue > 0 Then
                par = el.Parameter(projpar.Definition)
            Else
                Dim bipar As BuiltInParameter = parID.IntegerValue
                par = el.Parameter(bipar)
            End If
            ' Where the value is read from: with ifParFR set, a family instance is read through
            ' its Symbol. A family instance with a project parameter keeps its instance value. A
            ' family instance with a built-in parameter is read on the instance. Any other element
            ' prefers its type's parameter and, for built-ins, falls back to the instance.
            Dim fi As FamilyInstance = TryCast(el, FamilyInstance)
            If ifParFR AndAlso Not fi Is Nothing Then
                If parID.IntegerValue > 0 Then
                    par = fi.Symbol.Parameter(projpar.Definition)
                Else
                    Dim bipar As BuiltInParameter = parID.IntegerValue
                    par = fi.Symbol.Parameter(bipar)
                End If
            ElseIf Not fi Is Nothing AndAlso parID.IntegerValue > 0 Then
                ' par already holds el.Parameter(projpar.Definition) from the top of the loop (fi is el).
            ElseIf Not fi Is Nothing Then
                Dim bipar As BuiltInParameter = parID.IntegerValue
                par = fi.Parameter(bipar)
                If par Is Nothing Then
                    ' Returning Nothing stops the whole scan, and main then exits without creating
                    ' filters.
                    MsgBox("Unable to handle '" & bipar.ToString & "'.")
                    Return Nothing
                End If
            Else
                Dim typ As ElementType = el.GetTypeId.myGetElement(el.Document)
                If Not typ Is Nothing AndAlso parID.IntegerValue > 0 Then
                    Dim typPar As Parameter = typ.Parameter(projpar.Definition)
                    If typPar IsNot Nothing Then par = typPar
                ElseIf Not typ Is Nothing Then
                    Dim bipar As BuiltInParameter = parID.IntegerValue
                    par = typ.Parameter(bipar)
                    If par Is Nothing Then
                        par = el.Parameter(bipar)
                        If par Is Nothing Then
                            MsgBox("Unable to handle '" & bipar.ToString & "'.")
                            Return Nothing
                        End If
                    End If
                End If

            End If
            If Not par Is Nothing Then
                Dim val As String
                PubParName = par.Definition.Name
                ' Double, ElementId and Integer values become the raw value text, "{", and
                ' AsValueString. String values are stored as they are, so they contain no "{".
                If par.StorageType = StorageType.Double Then

                    val = par.AsDouble.ToString & "{" & par.AsValueString
                ElseIf par.StorageType = StorageType.ElementId Then
                    val = par.AsElementId.IntegerValue.ToString & "{" & par.AsValueString
                ElseIf par.StorageType = StorageType.Integer Then
                    val = par.AsInteger & "{" & par.AsValueString
                ElseIf par.StorageType = StorageType.String Then
                    val = par.AsString
                End If
                ' Empty or whitespace values are skipped, and so are parameters of other storage
                ' types, which leave val as Nothing.
                If Not String.IsNullOrWhiteSpace(val) Then
                    ' Duplicates are removed with List.Contains, which is case-sensitive, so "abc"
                    ' and "ABC" both stay.
                    If Not paramVals.Contains(val) Then paramVals.Add(val)
                    Dim defName As String = par.Definition.Name
                End If
            End If


        Next
        If paramVals.Count = 0 Then
            MsgBox("Unable to find any relevant parameter data.")
            Return Nothing
        Else

            ' This is a text sort, so "10{10}" comes before "9{9}".
            paramVals.Sort()
            Return paramVals
        End If

    End Function

    ''' <summary>
    ''' Command flow. It shows the settings dialog and copies its choices into the shared fields,
    ''' then asks for the view filter. Then it either draws a user legend, or gathers the parameter
    ''' values and creates one coloured filter per value inside a single transStart/transStop, opens
    ''' any legend it made and shows the log.
    ''' </summary>
    Private Sub main()

        Dim av As View = setActiveView(Nothing, Nothing)
        Dim parName As String
        Dim parId As ElementId = Nothing
        Dim parFilter As ParameterFilterElement = Nothing

        Dim setDialog As New parValueColForm

        Dim dlgResult As DialogResult = setDialog.ShowDialog
        If dlgResult = DialogResult.Cancel Then Exit Sub

        Dim legendOnly As Boolean = False

        ' Legend-only mode is chosen when the legend-only button is the dialog's active control at
        ' close.
        If setDialog.ActiveControl.Equals(setDialog.cmdLegOnly) Then
            legendOnly = True
        End If
        If setDialog.rbValue.Checked = True Then
            PubLegendText = legTextType.ValueOnly
        ElseIf setDialog.rbParAndVal.Checked = True Then
            PubLegendText = legTextType.ValAndParameter
        Else
            PubLegendText = legTextType.Full
        End If
        ' Looked up by the name typed or chosen in the combo box. If it resolves to Nothing, the
        ' legend builders ask for a text type later.
        PubTextStyle = getTextNoteTypebyName(setDialog.comboTextStyle.Text)
        ' The swatch size text is passed through unitsProjtoNative before it is stored.
        PubSwatchSize = unitsProjtoNative(setDialog.tbSwatchWidth.Text, Nothing)

        If setDialog.rbSimplePatName.Checked = True Then
            PubFillPatName = fillPatType.Simple
        Else
            PubFillPatName = fillPatType.Complex
        End If
        If setDialog.cbCreateLeg.Checked = True Then
            PubCreateLeg = True
        Else
            PubCreateLeg = False
        End If
        'Get filters of view
        Dim parFils As New List(Of ParameterFilterElement)
        Dim dlgErrorOutput As String
        dlgErrorOutput = getParameterFilterName(av, parId, parFilter, legOnly:=legendOnly, parFilLis:=parFils)
        ' dlgErrorOutput holds the parameter name. In legend-only mode getParameterFilterName
        ' fills parFils but returns Nothing, so there both must be empty to stop; otherwise an
        ' empty name stops.
        If dlgErrorOutput Is Nothing AndAlso (parFils.Count = 0 OrElse Not legendOnly) Then
            MsgBox("Unable to find a View Filter or the Name of the parameter in use. Make sure a view filter is applied to the current view.")
            Exit Sub
        End If

        If legendOnly Then
            createUserLegend(setActiveView(Nothing, Nothing), parFils)
            Exit Sub
        End If
        'Prepare data to create new filters for parameter Values
        Dim parFilClass As myParFilElement = New myParFilElement(setActiveView(Nothing, Nothing), parFils)
        'Create list of ElementIds
        Dim catIDS As List(Of ElementId) = parFils.First.GetCategories
        Dim paramVals As List(Of String) = getAllValuesForAParameter(dlgErrorOutput, parId, catIDS, av.Document, setDialog.cbLinked.Checked)
        If paramVals Is Nothing Then Exit Sub
        paramVals.Sort()
        Dim viewFilterWidthandHeight As Double
        Dim viewFilterXYZ As XYZ
        Dim legView As View = Nothing
        ' This transaction must be open before createMultiParameterFilterElementsForView runs,
        ' because that method and createLegend change the document without starting their own
        ' transaction.
        transStart("Parameter Value Colouriser", False)
        'Create filters based on values of the parameters
        Dim createFilsResult As String = ""
        createFilsResult = createMultiParameterFilterElementsForView(av, paramVals.ToArray, parFilClass.getParameterNamesinUse(parFils.First).First & " = ## - " & parFilClass.getCatsDescription(parFils.First), parFilter, legView)
        transStop(True, False, False)
        ' This check runs after transStop, so "Aborted" only skips opening the legend and showing
        ' the log.
        If createFilsResult = "Aborted" Then Exit Sub
        If Not legView Is Nothing Then
            ' legView is set only when createLegend ran and found or made a legend.
            openView(legView.Id, Nothing, "", False)
        End If
        advancedErrorlogbox(createFilsResult, "Parameter Value Coloriser", "OK", "{", "}", "Result{Name", False, "PARAMETER VALUE COLOURISER", False, 1, 0, 0, Nothing, False, True, Nothing, True, False, True, "PVCLog", False, False, Nothing, False, Nothing, False)
    End Sub

    ''' <summary>
    ''' Clones the chosen filter once per value and works in two passes. The first pass looks for
    ''' filters already named for a value and, where another view uses them, records that view's
    ''' colour so new colours avoid it. The second pass creates or reuses each value's filter, adds
    ''' it to the view with a colour override and collects its id for the legend. Only the first
    ''' rule of the template filter is used.
    ''' </summary>
    Public Shared Function createMultiParameterFilterElementsForView(ByRef av As View, parVals() As String, ruleSuffix As String, parfilterElement As ParameterFilterElement, ByRef legView As View) As String
        Dim dlgMessage As String = ""
        Dim newFilsCreated As New List(Of String) 'use names of filters created not IDs as they may not exist in new versions if view filter has been changed.
        ' One override per value, picked by the value's position in parVals.
        Dim colOverides As List(Of OverrideGraphicSettings) = createOverrideGraphicsSet(parVals.Count, 1)
        Dim allOtherViews As List(Of View) = getAllViews(Nothing, True, False, False)
        Dim alParFils As List(Of ParameterFilterElement) = getAllParameterFilterElements()
        Dim rules As List(Of FilterRule) = parfilterElement.myGetRules(Nothing, Nothing)
        Dim lastview As View = Nothing
        Dim viewsUsedInCLoning As New List(Of ElementId)
        Dim usedCols As New List(Of Color)
        Dim catIDS As List(Of ElementId) = parfilterElement.GetCategories
        Dim parFilClass As New myParFilElement(av, Nothing)
        parFilClass.getCatsDescription(parfilterElement)
        ' Set through ByRef by the view picker when the user chooses the Random Override row.
        Dim ifRandomCols As Boolean = False
        'check if filters exist based on rule

        For Each rule As FilterRule In rules
            Dim valRule As FilterValueRule = TryCast(rule, FilterValueRule)
            If Not valRule Is Nothing Then
                For Each parval As String In parVals
                    Dim filterName As String
                    ' Encoded "raw{display}" values are named by their display part. For example,
                    ' "311{L1}" gives "Mark = L1 - Walls".
                    filterName = ruleSuffix.Replace("##", parval)
                    If parval.Contains("{") Then
                        filterName = ruleSuffix.Replace("##", parval.Split("{").Last)

                    End If
                    Dim pfe As ParameterFilterElement = getParameterFilterElement(filterName, alParFils)
                    'if it does, get OverrideGraphicSettings
                    If Not pfe Is Nothing Then
                        Dim userAbort As Boolean = False
                        ' lastview is passed ByRef, so once a view has been found or chosen, later
                        ' lookups check it first before asking again.
                        Dim og As OverrideGraphicSettings = getParameterFilterElementUsedinAnotherViewOverrideGraphicSettings(pfe.Id, allOtherViews, lastview, ifRandomCols, userAbort)
                        ' Choosing random colours leaves both loops at once. The remaining values
                        ' are not checked, and existing string filters then keep their palette
                        ' overrides.
                        If ifRandomCols Then
                            GoTo RandomCols
                        ElseIf userAbort Then
                            ' Setting the function's name sets its return value. main checks for
                            ' exactly "Aborted".
                            createMultiParameterFilterElementsForView = "Aborted"
                            Exit Function
                        ElseIf Not og Is Nothing AndAlso og.SurfaceForegroundPatternColor.IsValid AndAlso Not usedCols.Contains(og.SurfaceForegroundPatternColor, New myColorComparer) Then
                            usedCols.Add(og.SurfaceForegroundPatternColor)

                        End If
                    End If
                Next
            End If
        Next
RandomCols:
        'Create filter elements per value
        For Each rule As FilterRule In rules
            Dim valRule As FilterValueRule = TryCast(rule, FilterValueRule)
            If valRule Is Nothing Then
                dlgMessage = "This command only supports Value Filter Rules}"
                Return dlgMessage
            End If
            Dim strRule As FilterStringRule = TryCast(valRule, FilterStringRule)
            Dim intRule As FilterIntegerRule = TryCast(valRule, FilterIntegerRule)
            Dim dblRule As FilterDoubleRule = TryCast(valRule, FilterDoubleRule)

            If Not strRule Is Nothing Then
                Dim position As Integer = 0
                For Each parVal As String In parVals
                    Dim filNamesafe As String = myValidViewName(ruleSuffix.Replace("##", parVal), "-", True, True)
                    dlgMessage &= "Processing String Rule{" & filNamesafe & "}"
                    ' The template rule object itself is reused. Its string is set to the current
                    ' value before the filter for that value is built.
                    Dim ruleString As FilterStringRule = strRule
                    ruleString.RuleString = parVal
                    Dim paramFilStrConEle As ElementParameterFilter = New ElementParameterFilter(ruleString)
                    Dim sRules As New List(Of FilterRule)
                    sRules.Add(ruleString)
                    Try

                        Dim pf As ParameterFilterElement = getParameterFilterElement(filNamesafe, alParFils)
                        ' If this value's palette slot has a colour already in use, the scan
                        ' restarts at index 1 and moves upward until it finds an unused colour. It
                        ' stops at the last entry, so the colour can repeat once every entry is
                        ' taken.
                        Dim myOverride As OverrideGraphicSettings = colOverides(position)
                        Dim i As Integer = 0
                        While usedCols.Contains(myOverride.SurfaceForegroundPatternColor, New myColorComparer) And i < colOverides.Count - 1
                            i += 1
                            myOverride = colOverides(i)
                        End While
                        ' The name is recorded before the filter is created or reused. At the end
                        ' these names decide whether the template filter stays on the view.
                        newFilsCreated.Add(filNamesafe)
                        If pf Is Nothing Then
                            dlgMessage &= "Creating new Filter{" & filNamesafe & "}"
                            pf = ParameterFilterElement.Create(av.Document, filNamesafe, parfilterElement.GetCategories, paramFilStrConEle)
                        Else
                            dlgMessage &= "Existing Filter{" & filNamesafe & "}"
                            ' An existing filter takes its colour from another view only when
                            ' random colours were not chosen and that view's foreground colour is
                            ' valid. Otherwise the palette override stays.
                            If Not ifRandomCols Then
                                Dim ogV As OverrideGraphicSettings = getParameterFilterElementUsedinAnotherViewOverrideGraphicSettings(pf.Id, allOtherViews, lastview, False, False)
                                If Not ogV Is Nothing Then
                                    If ogV.SurfaceForegroundPatternColor.IsValid Then myOverride = ogV
                                    dlgMessage &= "Using overrides from view{" & myValidViewName(lastview.Name, "-", True, True) & "}"
                                Else
                                    dlgMessage &= "Using Random Overrides}"
                                End If
                            Else
                                dlgMessage &= "Using Random Overrides}"
                            End If

                        End If
                        ' Ids of every filter applied here. createLegend later draws one legend
                        ' row for each.
                        If Not viewsUsedInCLoning.Contains(pf.Id) Then viewsUsedInCLoning.Add(pf.Id)
                        Try
                            ' Any exception from AddFilter is ignored, and visibility and
                            ' overrides are still applied. The integer and double branches check
                            ' GetFilters first instead.
                            av.AddFilter(pf.Id)
                        Catch ex As Exception

                        End Try
                        av.SetFilterVisibility(pf.Id, True)
                        ' Adding the colour here makes the next value's scan pick a different one.
                        usedCols.Add(myOverride.SurfaceForegroundPatternColor)
                        av.SetFilterOverrides(pf.Id, myOverride)
                        position += 1
                    Catch ex As Exception
                        Debug.Print(ex.Message)
                    End Try

                Next
                Exit For
            ElseIf Not intRule Is Nothing Then
                Dim position As Integer = 0
                Dim ruleInt As FilterIntegerRule = intRule
                For Each parVal As String In parVals
                    ' Integer and ElementId values arrive as "raw{display}". "2{2}" sets RuleValue
                    ' to 2, and the filter is named with the display part.
                    Dim parsplit() As String = parVal.Split("{")

                    Dim filNamesafe As String = ruleSuffix.Replace("##", parsplit(1))
                    dlgMessage &= "Processing Integer Rule{" & filNamesafe & "}"
                    ruleInt.RuleValue = CInt(parsplit(0))
                    Dim paramFilStrConEle As ElementParameterFilter = New ElementParameterFilter(ruleInt)
                    Dim intRules As New List(Of FilterRule)
                    intRules.Add(ruleInt)
                    Try

                        Dim pf As ParameterFilterElement = getParameterFilterElement(filNamesafe, alParFils)
                        Dim myOverride As OverrideGraphicSettings = colOverides(position)
                        Dim i As Integer = 0
                        While usedCols.Contains(myOverride.SurfaceForegroundPatternColor, New myColorComparer) And i < colOverides.Count - 1
                            i += 1
                            myOverride = colOverides(i)
                        End While
                        newFilsCreated.Add(filNamesafe)
                        If pf Is Nothing Then
                            dlgMessage &= "Creating new Filter{" & filNamesafe & "}"
                            pf = ParameterFilterElement.Create(av.Document, filNamesafe, catIDS, paramFilStrConEle)
                        Else
                            dlgMessage &= "Existing Filter{" & filNamesafe & "}"
                            ' Unlike the string branch, existing integer filters always look for
                            ' another view's overrides, even after random colours were chosen.
                            Dim ogV As OverrideGraphicSettings = getParameterFilterElementUsedinAnotherViewOverrideGraphicSettings(pf.Id, allOtherViews, lastview, False, False)
                            If Not ogV Is Nothing Then
                                If ogV.SurfaceForegroundPatternColor.IsValid Then myOverride = ogV
                                dlgMessage &= "Using overrides from view{" & myValidViewName(lastview.Name, "-", True, True) & "}"
                            Else
                                dlgMessage &= "Using Random Overrides}"
                            End If
                        End If
                        If Not viewsUsedInCLoning.Contains(pf.Id) Then viewsUsedInCLoning.Add(pf.Id)
                        If Not av.GetFilters.Contains(pf.Id) Then av.AddFilter(pf.Id)
                        av.SetFilterVisibility(pf.Id, True)
                        usedCols.Add(myOverride.SurfaceForegroundPatternColor)
                        av.SetFilterOverrides(pf.Id, myOverride)
                        position += 1
                    Catch ex As Exception
                        Debug.Print(ex.Message)
                    End Try
                Next
                Exit For
            ElseIf Not dblRule Is Nothing Then
                Dim position As Integer = 0
                For Each parVal As String In parVals
                    Dim parsplit() As String = parVal.Split("{")
                    Dim filNamesafe As String = ruleSuffix.Replace("##", parsplit(1))
                    dlgMessage &= "Processing Double Rule{" & filNamesafe & "}"
                    Dim ruleDbl As FilterDoubleRule = dblRule
                    ' The raw part is the text form of AsDouble, converted back with CDbl.
                    ruleDbl.RuleValue = CDbl(parsplit(0))
                    Dim paramFilStrConEle As ElementParameterFilter = New ElementParameterFilter(ruleDbl)
                    Try
                        Dim pf As ParameterFilterElement = getParameterFilterElement(filNamesafe, alParFils)
                        Dim myOverride As OverrideGraphicSettings = colOverides(position)
                        Dim i As Integer = 0
                        While usedCols.Contains(myOverride.SurfaceForegroundPatternColor, New myColorComparer) And i < colOverides.Count - 1
                            i += 1
                            myOverride = colOverides(i)
                        End While
                        newFilsCreated.Add(filNamesafe)
                        If pf Is Nothing Then

                            dlgMessage &= "Creating new Filter{" & filNamesafe & "}"

                            pf = ParameterFilterElement.Create(av.Document, filNamesafe, catIDS, paramFilStrConEle)

                        Else
                            dlgMessage &= "Existing Filter{" & filNamesafe & "}"
                            Dim ogV As OverrideGraphicSettings = getParameterFilterElementUsedinAnotherViewOverrideGraphicSettings(pf.Id, allOtherViews, lastview, False, False)
                            If Not ogV Is Nothing Then
                                If ogV.SurfaceForegroundPatternColor.IsValid Then myOverride = ogV
                                dlgMessage &= "Using overrides from view{" & myValidViewName(lastview.Name, "-", True, True) & "}"
                            Else
                                dlgMessage &= "Using Random Overrides}"
                            End If

                        End If
                        If Not viewsUsedInCLoning.Contains(pf.Id) Then viewsUsedInCLoning.Add(pf.Id)
                        If Not av.GetFilters.Contains(pf.Id) Then av.AddFilter(pf.Id)
                        av.SetFilterVisibility(pf.Id, True)
                        usedCols.Add(myOverride.SurfaceForegroundPatternColor)
                        av.SetFilterOverrides(pf.Id, myOverride)
                        position += 1
                    Catch ex As Exception
                        Debug.Print(ex.Message)
                    End Try

                Next
                Exit For
            Else
                'needs to have a rule on value

                dlgMessage &= "Rule needs to be a string or integer equality rule.}"
                Return dlgMessage
            End If

        Next
        ' The template filter comes off the view unless one of the generated names equals its
        ' name. Removal errors are ignored.
        If Not newFilsCreated.Contains(parfilterElement.Name) Then
            dlgMessage &= "Removed filter{" & parfilterElement.Name & "}"
            Try
                av.RemoveFilter(parfilterElement.Id)
            Catch ex As Exception

            End Try
        End If
        If PubCreateLeg Then
            ' The legend name replaces "= ## " with "Equals". For example, "Mark = ## - Walls"
            ' gives "Filter Legend-Mark Equals- Walls".
            createLegend("Filter Legend-" & ruleSuffix.Replace("= ## ", "Equals"), viewsUsedInCLoning, av, legView)
        End If
        Return dlgMessage
    End Function


    ''' <summary>
    ''' Lists the view's filters as "Id{Name}" rows for the user. Each picked filter is added to
    ''' parFilLis. Outside legend-only mode, the first pick becomes retParFilterElement, and the
    ''' method returns its parameter's name, or Nothing unless the filter uses exactly one
    ''' parameter. In legend-only mode it only fills the list and returns Nothing.
    ''' </summary>
    Public Shared Function getParameterFilterName(av As View, ByRef parId As ElementId, ByRef retParFilterElement As ParameterFilterElement, ByRef legOnly As Boolean, parFilLis As List(Of ParameterFilterElement)) As String
        'Retrieve the name of the par filter in the view. 
        If av Is Nothing Then Return Nothing

        Dim parFils As List(Of ElementId) = av.GetFilters
        Dim dummy As String = ""
        If parFils.Count = 0 Then Return Nothing

        For Each id In parFils
            Dim parFil As ParameterFilterElement = id.myGetElement(Nothing)
            ' After this loop the ByRef result holds the view's last filter, until a pick below
            ' replaces it.
            retParFilterElement = parFil
            dummy &= parFil.Id.ToString & "{" & parFil.Name & "}"
        Next

        If parFils.Count > 0 Then

            If legOnly = False Then
                Dim mcmspick As String = advancedErrorlogbox(dummy, "Select filter for cloning", "Select", "{", "}", "ID{Filter", True, "PARAMETER VALUE COLOURISER", True, 1, 1, 0, Nothing, False, True, Nothing, True, False, True, "", False, True, Nothing, False, Nothing, False)
                ' A reply of "2" returns Nothing, which main treats as nothing found.
                If mcmspick = "2" Then
                    Return Nothing
                Else
                    Dim mcmSpickArray(,) As String = stringToArray(mcmspick, False, "}", "{", -1, -1)
                    If parFilLis Is Nothing Then parFilLis = New List(Of ParameterFilterElement)
                    For i As Integer = 0 To mcmSpickArray.GetUpperBound(0)
                        parFilLis.Add(MYactiveDoc.doc.GetElement(New ElementId(CInt(mcmSpickArray(i, 0)))))
                    Next
                    retParFilterElement = MYactiveDoc.doc.GetElement(New ElementId(CInt(mcmSpickArray(0, 0))))
                    Dim paramIDs As ISet(Of ElementId) = retParFilterElement.GetElementFilterParameters
                    If paramIDs.Count <> 1 Then Return Nothing
                    parId = paramIDs.First
                    ' A positive id is a parameter element, so its element name is used. Otherwise
                    ' the id is read as a built-in parameter.
                    If parId.IntegerValue > 0 Then
                        Return parId.myGetElement(Nothing).Name
                    Else
                        Return getBuiltInParameterName(paramIDs.First.IntegerValue).ToString
                    End If

                End If
            Else
                Dim mcmspick As String = advancedErrorlogbox(dummy, "Select filters for Legend", "Select", "{", "}", "ID{Filter", True, "PARAMETER VALUE COLOURISER", True, 1, 1, 0, Nothing, False, True, Nothing, True, False, True, "", False, True, Nothing, False, Nothing, False)
                If mcmspick = "2" Then
                    Return Nothing
                Else
                    Dim mcmSpickArray(,) As String = stringToArray(mcmspick, False, "}", "{", -1, -1)
                    If parFilLis Is Nothing Then parFilLis = New List(Of ParameterFilterElement)
                    For i As Integer = 0 To mcmSpickArray.GetUpperBound(0)
                        parFilLis.Add(MYactiveDoc.doc.GetElement(New ElementId(CInt(mcmSpickArray(i, 0)))))
                    Next
                End If
            End If

        End If
    End Function
    ''' <summary>
    ''' Searches every view returned by getAllViews and takes the overrides from the first one whose
    ''' filters include eid. That view comes back through retView.
    ''' </summary>
    Public Shared Function getParameterFilterElementUsedinAnotherViewOverrideGraphicSettings(eid As ElementId, Optional ByRef retView As View = Nothing) As OverrideGraphicSettings
        'Returns the override sgraphic settings of the first find of that parameter Filter Element
        For Each v In getAllViews(Nothing, True, False, False)
            Dim viewFilsInAnotherView As List(Of ElementId) = v.GetFilters
            If viewFilsInAnotherView.Contains(eid) Then
                retView = v
                Return v.GetFilterOverrides(eid)
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Finds the overrides another view uses for the filter. It tries the cached retView first.
    ''' With no candidate views it returns Nothing, and with one it uses that view. With several it
    ''' lets the user choose, either a view or the "-1" row that sets randomCols. A reply of "2"
    ''' sets userAborted. A chosen view comes back through retView.
    ''' </summary>
    Public Shared Function getParameterFilterElementUsedinAnotherViewOverrideGraphicSettings(eid As ElementId, filterViews As List(Of View), Optional ByRef retView As View = Nothing, Optional ByRef randomCols As Boolean = False, Optional ByRef userAborted As Boolean = False) As OverrideGraphicSettings

        'Returns the override sgraphic settings of the first find of that parameter Filter Element
        If Not retView Is Nothing Then
            Dim viewFilsInAnotherView As List(Of ElementId) = retView.GetFilters
            If viewFilsInAnotherView.Contains(eid) Then
                Return retView.GetFilterOverrides(eid)
            End If
        End If
        Dim candidateViews As New List(Of View)
        For Each v In filterViews
            Dim viewFilsInAnotherView As List(Of ElementId) = v.GetFilters
            If viewFilsInAnotherView.Contains(eid) Then
                candidateViews.Add(v)
            End If

        Next
        If candidateViews.Count = 0 Then Return Nothing
        If candidateViews.Count = 1 Then
            retView = candidateViews.Item(0)
            Return retView.GetFilterOverrides(eid)
        End If
        'ask which view to copy overrides from
        Dim templateviews As String = "-1{Random Override{" & "NA}"
        For Each v In candidateViews
            templateviews &= v.Id.IntegerValue & "{" & myValidViewName(v.Name, "-", True, True) & "{" & v.ViewType.ToString & "}"
        Next
        Dim mcmspick As String = advancedErrorlogbox(templateviews, "Select view to use for cloning override settings", "OK", "{", "}", "ID{Name{Type", True, "PARAMETER VALUE COLOURISER", True, 1, 1, 0, Nothing, False, True, Nothing, True, False, True, "", False, True, Nothing, False, Nothing, False)
        If mcmspick = "2" Then
            userAborted = True
            Return Nothing
        Else

            Dim matArray As String(,) = stringToArray(mcmspick, False, "}", "{", -1, -1)
            If matArray(0, 0) = -1 Then
                randomCols = True
                Return Nothing
            Else
                'find the item

                retView = MYactiveDoc.doc.GetElement(New ElementId(CInt(matArray(0, 0))))
                If Not retView Is Nothing Then
                    Return retView.GetFilterOverrides(eid)
                Else
                    Return Nothing
                End If

            End If
        End If

    End Function

    ''' <summary>
    ''' Matches names case-insensitively in a list collected earlier. Filters created after the list
    ''' was collected are not in it.
    ''' </summary>
    Public Shared Function getParameterFilterElement(name As String, pfl As List(Of ParameterFilterElement)) As ParameterFilterElement
        'returns cached ParameterFiltterElement
        For Each pf In pfl
            If pf.Name.ToLower = name.ToLower Then Return pf
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Same case-insensitive match, but collects the document's filter elements on every call.
    ''' </summary>
    Public Shared Function getParameterFilterElement(name As String, Optional localDoc As Document = Nothing) As ParameterFilterElement
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Dim epc As New ElementClassFilter(GetType(ParameterFilterElement))
        Dim pfes As IList(Of Element) = New FilteredElementCollector(localDoc).WhereElementIsNotElementType.WherePasses(epc).ToElements
        For Each pf In pfes
            If pf.Name.ToLower = name.ToLower Then Return pf
        Next
        Return Nothing
    End Function

    Public Shared Function getAllParameterFilterElements(Optional localDoc As Document = Nothing) As List(Of ParameterFilterElement)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Dim epc As New ElementClassFilter(GetType(ParameterFilterElement))
        Dim pfes As IList(Of Element) = New FilteredElementCollector(localDoc).WhereElementIsNotElementType.WherePasses(epc).ToElements
        Dim retList As New List(Of ParameterFilterElement)
        For Each pf In pfes
            retList.Add(pf)
        Next

        Return retList
    End Function
    ''' <summary>
    ''' Only notes visible in the view are returned. localDoc must be the view's own document,
    ''' because the collector is built from both.
    ''' </summary>
    Public Shared Function getAllTextNotesInView(v As View, Optional localDoc As Document = Nothing) As List(Of TextNote)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Dim epc As New ElementClassFilter(GetType(TextNote))
        Dim ntInView As IList(Of Element) = New FilteredElementCollector(localDoc, v.Id).WhereElementIsNotElementType.WherePasses(epc).ToElements
        Dim retList As New List(Of TextNote)
        For Each nt In ntInView
            retList.Add(nt)
        Next
        Return retList
    End Function


End Class
