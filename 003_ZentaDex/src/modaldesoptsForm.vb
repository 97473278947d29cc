' Provides a Revit command that opens the design options form, plus the request object and
' external-event handler that carry the form's requests into Revit's API context. A request is one
' carriage-return separated string stored with desoptsRequest.make. The handler reads it with Take
' and then either deletes the listed views or calls listOverrideDesignOptions to list, override,
' hide or restore design option elements view by view. Command.WakeUpdesoptsform runs at the end
' of every handler run. listOverrideDesignOptions reads the current document through MYactiveDoc
' and MYactiveUIDoc and returns a '{'/'}' delimited table. The classes after the handler are thin
' commands that call visibilityForm.setVis with fixed indexes or run a view-name test.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes

<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
Public Class modaldesoptsForm
    Implements IExternalCommand

    ''' <summary>
    ''' Any exception raised while opening the form is reported through message and returned as
    ''' Result.Failed instead of escaping to Revit.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData,
                            ByRef message As String,
                            ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()

        Try
            Command.showdesoptsform(commandData.Application)
            Return Result.Succeeded
        Catch ex As Exception
            message = ex.Message
            Return Result.Failed
        End Try
    End Function
End Class

''' <summary>
''' Holds the single pending request string that the handler reads.
''' </summary>
Public Class desoptsRequest
    Private m_desoptsRequest As String = "mystring"
    Public Function Take() As String
        ' Interlocked.Exchange writes the same value back, so Take returns the current request
        ' without clearing it; calling Take twice returns the same text.
        Return System.Threading.Interlocked.Exchange(m_desoptsRequest, m_desoptsRequest)
    End Function

    ''' <summary>
    ''' Replaces the stored request, so the next Take returns this string.
    ''' </summary>
    Public Sub make(ByVal desoptsRequest As String)
        m_desoptsRequest = desoptsRequest
        System.Threading.Interlocked.Exchange(m_desoptsRequest, m_desoptsRequest)
    End Sub
End Class

Public Class desoptsRequestHandler
    Implements Autodesk.Revit.UI.IExternalEventHandler
    ''' <summary>
    ''' Each handler owns one request object, exposed through the property below.
    ''' </summary>
    Private m_desoptsRequest As desoptsRequest = New desoptsRequest()
    Public ReadOnly Property desoptsRequest() As desoptsRequest
        Get
            Return m_desoptsRequest
        End Get
    End Property
    ''' <summary>
    ''' Shared so the document, UI document and application of the last request stay reachable after
    ''' Execute returns; Execute reassigns them on every request.
    ''' </summary>
    Public Shared mdoc As Autodesk.Revit.UI.UIDocument
    Public Shared doc As Autodesk.Revit.DB.Document
    Public Shared commandData As ExternalCommandData
    Public Shared uiapp As UIApplication
    Public Sub Execute(ByVal app As Autodesk.Revit.UI.UIApplication) _
    Implements Autodesk.Revit.UI.IExternalEventHandler.Execute
        Utils.myDocInit(app)
        Try
            doc = MYactiveDoc.doc
            mdoc = MYactiveUIDoc.uidoc
            uiapp = app
            ' Lines are split on Chr(13) alone. If an expected line is missing, the indexed reads
            ' below throw, and the Finally block still wakes the form.
            Dim requestLines As String() = desoptsRequest.Take().Split(Chr(13))
            If requestLines(0).Contains("Delete") Then
                Dim errs As String = ""
                Dim failwaring As Boolean = False
                Dim parts As String() = Utils.stringToSingleArray(requestLines(1), "{")
                Utils.transStart("Delete Views", False)
                For i = 0 To parts.GetUpperBound(0)
                    ' Blank entries produced by the split are skipped, so a trailing separator
                    ' does no harm.
                    If Not String.IsNullOrWhiteSpace(parts(i)) Then
                        ' Ids that no longer resolve give Nothing and are passed over.
                        Dim deletview As View = MYactiveDoc.doc.GetElement(New ElementId(CInt(parts(i))))
                        If Not deletview Is Nothing Then
                            ' A view is deleted when more than one UI view is open or when it is
                            ' not the active view. Deleting the active view while it is the only
                            ' open view is refused, and the message box appears at most once per
                            ' request however many such views are listed.
                            If MYactiveUIDoc.uidoc.GetOpenUIViews.Count > 1 Or Not deletview.Id.IntegerValue = MYactiveDoc.doc.ActiveView.Id.IntegerValue Then
                                ' Each deleted view adds a 'name{type}' row, matching the '{'
                                ' field separator, the '}' row separator and the two-column header
                                ' passed to the log box below.
                                errs &= String.Concat(deletview.Name, "{", deletview.ViewType.ToString, "}")
                                MYactiveDoc.doc.Delete(deletview.Id)
                            Else
                                If Not failwaring Then
                                    MsgBox("Unable to delete the last open view.")
                                End If
                                failwaring = True
                            End If
                        End If
                    End If
                Next
                ' All deletions share one transaction, which is closed before the summary is
                ' shown.
                Utils.transStop(False, False, False)
                Utils.advancedErrorlogbox(errs, "Deleted Views", "OK", "{", "}", "View Name{View Type",
                                          False, "MANAGE DESIGN OPTIONS", False, 1, 0, 0, Nothing, False, True, Nothing,
                                          True, True, True, "", False, False, Nothing, False, Nothing, False)
                ' Exit Sub inside Try still runs the Finally block, so the form is woken after a
                ' delete request too.
                Exit Sub
            End If

            ' Flag fields read below are 1 currentView, 2 ignorePrimary, 3 hideMain and 4
            ' removeOvers; each must convert with CBool.
            Dim parts0 As String() = requestLines(0).Split("{"c)
            Dim overlist As List(Of OverrideGraphicSettings) = desOptsForm.simpleStringToOgs(Utils.stringToArray(requestLines(2), False, "}", "{", -1, -1))
            Dim views As String(,)
            ' With currentView set, a one-row table is built whose sixth field (index 5) is the
            ' active view id. All later code reads column 5, so only that view is targeted.
            If CBool(parts0(1)) Then
                views = Utils.stringToArray("Opset{Option{VName{Vtype{-1{" & MYactiveDoc.doc.ActiveView.Id.ToString & "{255:255:255",
                                            False, vbNewLine, "{", -1, -1)
            Else
                views = Utils.stringToArray(requestLines(1), False, "}", "{", -1, -1)
            End If
            ' Override mode is always on here and clearOverride and dummyRun are always False, so
            ' this call changes the document inside the transaction the function opens.
            Dim s As String(,) = listOverrideDesignOptions(True, "{", "}", True, overlist, False,
                                                        CBool(parts0(1)), CBool(parts0(2)), CBool(parts0(3)), False, views, CBool(parts0(4)))
            ' After processing, the view in the first table row is opened; an empty table skips
            ' this step.
            If views.GetUpperBound(0) > -1 Then
                Utils.openView(New ElementId(CInt(views(0, 5))), MYactiveUIDoc.uidoc, "", False)
            End If
        Finally
            ' Runs whether the branch succeeded, exited early or threw, so the waiting form is
            ' always woken.
            Command.WakeUpdesoptsform()
        End Try
    End Sub
    Public Function GetName() As String _
    Implements Autodesk.Revit.UI.IExternalEventHandler.GetName
        Return "ZentaDex desoptsForm request Handler"
    End Function

    ''' <summary>
    ''' For each eligible view, and for each design option with elements in that view, adds one row
    ''' of seven fields. The fields are option set name, option name, view name, view type, option
    ''' id, view id and the cut foreground pattern colour of that option's override. dummyRun only
    ''' lists and never changes the document. removeOvers resets overrides and unhides elements
    ''' instead of applying overrides and hiding.
    ''' </summary>
    Public Shared Function listOverrideDesignOptions(Optional ByVal asStringArray As Boolean = False,
                                                     Optional ByVal fieldSplitChar As String = "{",
                                                     Optional ByVal rowSplitChar As String = "}",
                                                     Optional ByVal overrideInView As Boolean = False,
                                                     Optional ByVal overRideGraphSet As List(Of OverrideGraphicSettings) = Nothing,
                                                     Optional ByVal clearOverride As Boolean = False,
                                                     Optional ByVal currentView As Boolean = False,
                                                     Optional ByVal ignorePrimary As Boolean = False,
                                                     Optional hideMain As Boolean = False,
                                                     Optional dummyRun As Boolean = False,
                                                     Optional views As String(,) = Nothing,
                                                     Optional removeOvers As Boolean = False) As Object
        Utils.setActiveDoc()
        ' The list is sorted by key, and an option's position in it is its index into
        ' overRideGraphSet.
        Dim designOptionsList As SortedList(Of String, DesignOption) = Utils.getDesignOptionsAsSortedList(":")
        Dim itemCount As Integer = designOptionsList.Count
        ' With no design options, no transaction is started and callers get Nothing rather than an
        ' empty table.
        If itemCount = 0 Then Return Nothing

        ' A missing or short override list is replaced entirely by a generated one, so every
        ' option index below has an entry. A list at least as long as the option count is used as
        ' given.
        If overRideGraphSet Is Nothing OrElse overRideGraphSet.Count < itemCount Then
            Dim c As Integer() = Utils.getDesignOptionsCount
            overRideGraphSet = desOptsForm.newCreateOverrideGraphicsSet(c(0), c(1))
        End If

        Dim s As String = ""

        Dim SelViewFilter As New Autodesk.Revit.DB.ElementClassFilter(GetType(Autodesk.Revit.DB.View))
        ' By default every View element in the document is a candidate; a supplied views table
        ' narrows this below.
        Dim SelViewFilterS As IList(Of ElementId) =
            (New Autodesk.Revit.DB.FilteredElementCollector(MYactiveDoc.doc)).WherePasses(SelViewFilter).ToElementIds

        Dim designOptionFilter As Autodesk.Revit.DB.ElementClassFilter =
                        New Autodesk.Revit.DB.ElementClassFilter(GetType(Autodesk.Revit.DB.DesignOption))

        Dim designOptionCollector As Autodesk.Revit.DB.FilteredElementCollector =
                        New Autodesk.Revit.DB.FilteredElementCollector(MYactiveDoc.doc)

        Dim designOptionCollectorList As List(Of Autodesk.Revit.DB.Element) =
                           designOptionCollector.WherePasses(designOptionFilter).ToElements()

        Dim designOptionCollectorIdList As List(Of ElementId) =
                         designOptionCollector.WherePasses(designOptionFilter).ToElementIds()

        ' The transaction opens only for a real override run, while the closing call at the end
        ' runs on every non-dummy run.
        If overrideInView And dummyRun = False Then
            Utils.transStart("OverrideGraphics", False)
        End If
        ' Column 5 of each table row is a view id, and duplicates are dropped by comparing ids.
        ' For example, rows with ids 101, 101 and 205 give the candidates 101 and 205, in that
        ' order.
        If views IsNot Nothing Then
            SelViewFilterS = New List(Of ElementId)
            For i = 0 To views.GetUpperBound(0)
                Dim checkid = New ElementId(CInt(views(i, 5)))
                Dim exists As Boolean = False
                For Each intel0 As ElementId In SelViewFilterS
                    If intel0.Compare(checkid) = 0 Then
                        exists = True : Exit For
                    End If
                Next
                If Not exists Then
                    SelViewFilterS.Add(checkid)
                End If
            Next

        End If


        Dim errors As String = ""
        ' Every candidate id must resolve to a view, because tView is used without a Nothing
        ' check.
        For Each ElemId In SelViewFilterS
            Dim viewSet As ElementId = ElemId
            ' With currentView set, the active view replaces every candidate. The loop exits after
            ' the first view that is processed or that fails the workset check.
            If currentView Then viewSet = MYactiveUIDoc.uidoc.ActiveView.Id
            Dim tView As View = MYactiveDoc.doc.GetElement(viewSet)
            ' Sheet, Detail, Internal and Legend view types are passed over, as are templates and
            ' views that cannot be printed.
            If Not tView.ViewType.Equals(ViewType.DrawingSheet) Then
                If Not tView.ViewType.Equals(ViewType.Detail) Then
                    If Not tView.ViewType.Equals(ViewType.Internal) Then
                        If Not tView.ViewType.Equals(ViewType.Legend) Then
                            If tView.IsTemplate Or Not tView.CanBePrinted Then Continue For
                            ' A name containing either separator would break the row and field
                            ' split of the returned table, so such views are left out.
                            If tView.Name.Contains(fieldSplitChar) Or tView.Name.Contains(rowSplitChar) Then Continue For  'skip these views
                            If Not Utils.getWSIsEditable(tView.WorksetId, Nothing) Then
                                ' Each row uses '[' between fields and ends with ']', matching the
                                ' log box separators and its three-column header of error, view
                                ' and owner.
                                errors &= "View is not editable. Cannot Override settings.[" & tView.Name & "[" & Utils.getWSOwnerbyId(tView.WorksetId, Nothing) & "]"
                                If currentView = False Then Continue For
                                Exit For
                            End If
                            ' In VB, And binds tighter than Or, so this branch runs when hideMain
                            ' is set together with either a real override run or removeOvers.
                            If hideMain And overrideInView And dummyRun = False Or hideMain And removeOvers = True Then
                                Dim hides As New List(Of ElementId)
                                ' Reveal-hidden mode is switched on only for the restore pass and
                                ' is switched off again before elements are unhidden.
                                If removeOvers Then tView.EnableRevealHiddenMode()
                                Dim allels As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc, viewSet).WhereElementIsNotElementType.ToElements
                                If Not removeOvers Then
                                    For Each abc In allels
                                        ' Only elements outside any design option are hidden, so
                                        ' option elements stay visible with their overrides.
                                        ' Elements that cannot be hidden in this view are left out
                                        ' of the list.
                                        If abc.DesignOption Is Nothing Then
                                            If abc.CanBeHidden(tView) Then hides.Add(abc.Id)
                                        End If
                                    Next
                                Else
                                    For Each abc In allels
                                        If abc.DesignOption Is Nothing Then
                                            If abc.IsHidden(tView) Then hides.Add(abc.Id)
                                        End If
                                    Next
                                End If
                                If removeOvers Then tView.DisableTemporaryViewMode(TemporaryViewMode.RevealHiddenElements)

                                ' Empty lists are skipped, so HideElements and UnhideElements are
                                ' called only with at least one id.
                                If hides.Count > 0 Then
                                    If Not removeOvers Then
                                        tView.HideElements(hides)
                                    Else
                                        tView.UnhideElements(hides)
                                    End If
                                End If

                            End If
                            ' i tracks each option's position in designOptionsList and advances
                            ' even for skipped primary options. For example, with options A, B and
                            ' C, B primary and ignorePrimary set, A uses override 0 and C uses
                            ' override 2.
                            Dim i As Integer = 0
                            For Each designOption As Autodesk.Revit.DB.DesignOption In designOptionsList.Values()
                                ' Primary options are skipped only when ignorePrimary is set.
                                If Not designOption.IsPrimary Or Not ignorePrimary Then
                                    ' The collector is limited to elements in this view, so an
                                    ' option with no such elements adds no row.
                                    Dim carvedoutelements As New FilteredElementCollector(MYactiveDoc.doc, viewSet)
                                    Dim doFilter As New ElementDesignOptionFilter(designOption.Id)
                                    If carvedoutelements.WherePasses(doFilter).Count > 0 Then
                                        ' The first field is the name of the element referenced by
                                        ' the option's OPTION_SET_ID parameter.
                                        Dim phaseName As String = MYactiveDoc.doc.GetElement(designOption.Parameter(BuiltInParameter.OPTION_SET_ID).AsElementId).Name
                                        s &= phaseName & fieldSplitChar _
                                            & designOption.Name & fieldSplitChar _
                                            & tView.Name & fieldSplitChar _
                                            & tView.ViewType.ToString & fieldSplitChar _
                                            & designOption.Id.IntegerValue.ToString & fieldSplitChar _
                                            & tView.Id.IntegerValue.ToString
                                        ' On a real override run, each element of the option gets
                                        ' that option's settings. With removeOvers, a new
                                        ' OverrideGraphicSettings is applied instead, resetting
                                        ' the element's overrides in this view.
                                        If overrideInView AndAlso dummyRun = False Then
                                            If removeOvers = False Then
                                                For Each elemmy As ElementId In carvedoutelements.WherePasses(doFilter).ToElementIds
                                                    tView.SetElementOverrides(elemmy, overRideGraphSet.Item(i))
                                                Next
                                            Else
                                                Dim ogs As New OverrideGraphicSettings
                                                For Each elemmy As ElementId In carvedoutelements.WherePasses(doFilter).ToElementIds
                                                    tView.SetElementOverrides(elemmy, ogs)
                                                Next
                                            End If
                                        End If
                                        ' The colour field is added on dummy runs too, so a
                                        ' listing shows the colour an override would use.
                                        s &= fieldSplitChar & Utils.revitColor2String(overRideGraphSet.Item(i).CutForegroundPatternColor, ":")
                                        s &= rowSplitChar
                                    End If
                                End If
                                i += 1
                            Next
                            If currentView = True Then Exit For
                        End If
                    End If
                End If
            End If
        Next

        ' Workset errors from all views are shown together after the loop.
        Utils.advancedErrorlogbox(errors, "Workset editting errors", "OK", "[", "]", "Error[View[User",
                                  False, "MANAGE DESIGN OPTIONS", False, 1, 0, 0, Nothing, False, True, Nothing,
                                  True, True, True, "", False, False, Nothing, False, Nothing, False)
        If dummyRun = False Then Utils.transStop(False, False, False)
        ' With asStringArray, the rows become a two-dimensional table split on the same
        ' separators. Otherwise the raw delimited string is returned, which is empty when no row
        ' matched.
        If asStringArray Then Return Utils.stringToArray(s, False, rowSplitChar, fieldSplitChar, -1, -1) Else Return s

    End Function
End Class

''' <summary>
''' Each of v0 to v9 initialises the document context and passes its own fixed index, 0 to 9, to
''' visibilityForm.setVis.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class v0
    Implements Autodesk.Revit.UI.IExternalCommand


    Public Shared commandData As ExternalCommandData

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData,
                            ByRef message As String,
                            ByVal elements As Autodesk.Revit.DB.ElementSet) _
                            As Autodesk.Revit.UI.Result _
                            Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Utils.myDocInit(commandData)
        visibilityForm.setVis(0)
    End Function
End Class

<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class v1
    Implements Autodesk.Revit.UI.IExternalCommand


    Public Shared commandData As ExternalCommandData

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData,
                            ByRef message As String,
                            ByVal elements As Autodesk.Revit.DB.ElementSet) _
                            As Autodesk.Revit.UI.Result _
                            Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Utils.myDocInit(commandData)
        visibilityForm.setVis(1)
    End Function
End Class

<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class v2
    Implements Autodesk.Revit.UI.IExternalCommand


    Public Shared commandData As ExternalCommandData

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData,
                            ByRef message As String,
                            ByVal elements As Autodesk.Revit.DB.ElementSet) _
                            As Autodesk.Revit.UI.Result _
                            Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Utils.myDocInit(commandData)
        visibilityForm.setVis(2)
    End Function
End Class

<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class v3
    Implements Autodesk.Revit.UI.IExternalCommand


    Public Shared commandData As ExternalCommandData

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData,
                            ByRef message As String,
                            ByVal elements As Autodesk.Revit.DB.ElementSet) _
                            As Autodesk.Revit.UI.Result _
                            Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Utils.myDocInit(commandData)
        visibilityForm.setVis(3)
    End Function
End Class

<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class v4
    Implements Autodesk.Revit.UI.IExternalCommand


    Public Shared commandData As ExternalCommandData

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData,
                            ByRef message As String,
                            ByVal elements As Autodesk.Revit.DB.ElementSet) _
                            As Autodesk.Revit.UI.Result _
                            Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Utils.myDocInit(commandData)
        visibilityForm.setVis(4)
    End Function
End Class

<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class v5
    Implements Autodesk.Revit.UI.IExternalCommand


    Public Shared commandData As ExternalCommandData

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData,
                            ByRef message As String,
                            ByVal elements As Autodesk.Revit.DB.ElementSet) _
                            As Autodesk.Revit.UI.Result _
                            Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Utils.myDocInit(commandData)
        visibilityForm.setVis(5)
    End Function
End Class

<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class v6
    Implements Autodesk.Revit.UI.IExternalCommand


    Public Shared commandData As ExternalCommandData

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData,
                            ByRef message As String,
                            ByVal elements As Autodesk.Revit.DB.ElementSet) _
                            As Autodesk.Revit.UI.Result _
                            Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Utils.myDocInit(commandData)
        visibilityForm.setVis(6)
    End Function
End Class

<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class v7
    Implements Autodesk.Revit.UI.IExternalCommand


    Public Shared commandData As ExternalCommandData

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData,
                            ByRef message As String,
                            ByVal elements As Autodesk.Revit.DB.ElementSet) _
                            As Autodesk.Revit.UI.Result _
                            Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Utils.myDocInit(commandData)
        visibilityForm.setVis(7)
    End Function
End Class

<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class v8
    Implements Autodesk.Revit.UI.IExternalCommand


    Public Shared commandData As ExternalCommandData

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData,
                            ByRef message As String,
                            ByVal elements As Autodesk.Revit.DB.ElementSet) _
                            As Autodesk.Revit.UI.Result _
                            Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Utils.myDocInit(commandData)
        visibilityForm.setVis(8)
    End Function
End Class

<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class v9
    Implements Autodesk.Revit.UI.IExternalCommand


    Public Shared commandData As ExternalCommandData

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData,
                            ByRef message As String,
                            ByVal elements As Autodesk.Revit.DB.ElementSet) _
                            As Autodesk.Revit.UI.Result _
                            Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Utils.myDocInit(commandData)
        visibilityForm.setVis(9)
    End Function
End Class

''' <summary>
''' Initialises the document context, then runs the parameterised view-name generator once on a
''' fixed view and template.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class viewtest
    Implements Autodesk.Revit.UI.IExternalCommand


    Public Shared commandData As ExternalCommandData

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData,
                            ByRef message As String,
                            ByVal elements As Autodesk.Revit.DB.ElementSet) _
                            As Autodesk.Revit.UI.Result _
                            Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Utils.myDocInit(commandData)
        Dim exportUnits = [Enum].GetValues(GetType(ExportUnit))
        ' Looks up the view named Sheet1 and passes a template whose angle-bracket tokens sit
        ' between literal text.
        Utils.generateParameterisedViewName(Utils.getViewByName("Sheet1", Nothing, ViewType.Undefined, False, False), "mystart<Sheet Number>-[<Current Revision>]-<Sheet Name>myend", False)

    End Function
End Class
