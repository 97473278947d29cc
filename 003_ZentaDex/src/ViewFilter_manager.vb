' Lists every view filter in the open Revit project, shows how many views and view templates use
' each one, and acts on the filters the user picks. Execute stores the shared application and
' document fields, runs the license check and then Main. Main gathers the filters and scans every
' view through getfilters, which reports each view's filters and the template that controls them.
' The counts are kept in one elementIDCounter per filter. Main fills a dialog grid with them and
' loops on that dialog to open views, list templates, compare settings or delete filters,
' reloading everything after a delete.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB


<Transaction(TransactionMode.Manual), Journaling(JournalingMode.NoCommandData)>
Public Class viewFilterManager
    Implements IExternalCommand
    ''' <summary>
    ''' Shared so that Main and getfilters, which are Shared and take no document argument, can
    ''' reach the active document; Execute must set it before calling Main.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        app = commandData.Application.Application
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        ' The shared fields and the document setup are filled in before Main runs, because Main
        ' and its helpers read them rather than taking parameters.
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        Main()
        transStop(True, False, False)
        Return Result.Succeeded
    End Function
    ''' <summary>
    ''' The outer loop exists only so that a delete can jump back to reloadFilters and rebuild the
    ''' filter list and counts from scratch. Every other path leaves through Exit While, so the
    ''' function then returns the Boolean default, False. It also returns False when the project has
    ''' no filters.
    ''' </summary>
    Public Shared Function Main() As Boolean
reloadFilters:
        While True 'this is a throwaway loop that ends when a form needs to be hidden to export to excel or change something
            Dim filters As List(Of Element) = getAllParameterFilterElement(Nothing, Nothing)

            If IsNothing(filters) = True OrElse filters.Count = 0 Then
                MsgBox("There are no filters in this project.")
                Return False
            End If

            ' One counter per filter, with its ID, name and element copied in, so that the view
            ' scan below only has to append view IDs to the matching entry.
            Dim idList As List(Of elementIDCounter) = New List(Of elementIDCounter)
            For Each f As Element In filters
                If TryCast(f, ParameterFilterElement).Name.Contains("uit") Then
                    Debug.Print("hi")
                End If
                Dim ec As elementIDCounter = New elementIDCounter
                ec.ID = f.Id
                ec.Name = f.Name
                ec.Element = f
                idList.Add(ec)
            Next
            ' This collects every View element, including view templates. Views that cannot carry
            ' filters are dropped later, because getfilters returns Nothing for them.
            Dim Views As List(Of Element) = New FilteredElementCollector(mdoc.Document).OfClass(GetType(View)).ToElements()
            Dim i As Integer = 0
            Dim impacted As List(Of elementIDCounter) = New List(Of elementIDCounter)
            For Each v As View In Views
                ' The scan stops as soon as authCounter returns False, and views not yet visited
                ' are then left out of every count.
                If authCounter(3, 20, i) = False Then
                    Exit For
                End If
                Dim tempOut As ElementId
                Dim filtersFound As List(Of ElementId) = getfilters(v, tempOut)
                If filtersFound Is Nothing OrElse filtersFound.Count = 0 Then
                    Continue For
                End If
                ' getfilters leaves tempOut as InvalidElementId, whose IntegerValue is -1, unless
                ' a template controls the filters. In that case the view's filters are its own.
                ' Template views also take this branch, but the IsTemplate check keeps them out of
                ' the lists.
                If tempOut.IntegerValue = -1 Then 'no template controls this view
                    For Each a As ElementId In filtersFound
                        For Each k As elementIDCounter In idList
                            If k.ID.Equals(a) = True Then
                                If v.IsTemplate = False Then
                                    k.ViewsWithoutTemplate.Add(v.Id)
                                End If
                            End If
                        Next
                    Next
                Else
                    ' Here the filters come from a template, so a non-template view is counted
                    ' under ViewsWithTemplate. The template itself is recorded once per filter,
                    ' and the Contains check stops many views sharing one template from adding it
                    ' again.
                    For Each a As ElementId In filtersFound
                        For Each k As elementIDCounter In idList
                            If k.ID.Equals(a) = True Then
                                If v.IsTemplate = False Then
                                    k.ViewsWithTemplate.Add(v.Id)
                                End If
                                If k.TemplateViews.Contains(tempOut) = False Then
                                    k.TemplateViews.Add(tempOut)
                                End If
                            End If
                        Next
                    Next
                End If
            Next
            ' Each filter becomes one record whose fields are separated by "{" and which ends with
            ' "}", the same separators passed to stringToArray below. For example, filter 12345
            ' named Walls with 1 template, 2 templated views and 3 untemplated views gives
            ' "12345{Walls{1{2{3{5}". Column 0 is therefore the filter ID, which the selection
            ' code reads back.
            Dim s As String = ""
            For Each i1 As elementIDCounter In idList
                s = s & i1.ID.IntegerValue & "{" & i1.Name & "{" & i1.TemplateViews.Count & "{" & i1.ViewsWithTemplate.Count & "{" & i1.ViewsWithoutTemplate.Count & "{" & i1.AffectedViews & "}"
            Next
            Dim frm As viewFilterManagerForm = New viewFilterManagerForm()

            Dim out As String(,) = stringToArray(s, False, "}", "{", -1, -1)
            formControls.dataGridViewStuffer(out, frm.dgv, False, 64, True, Nothing, True, False, False, False, Nothing, True) ' default, no tooltip
            dgAddFilters.addFilters(frm.dgv, out, False, True, 0, True)

            ' ********CONTEXT MENU SETUP***********
            Dim purgeActions As String(,) = stringToArray("Open Views{OV}Open Template Views{OTV}Open All Views{OAV}List Template Views{LTV}Compare Settings{SS}Delete Filters{DF}Select All{SelectAll}Select None{SelectNone}Export to Excel{ExportToExcel", False, "}", "{", -1, -1)
            Dim cms As dynamicCMS = New dynamicCMS(purgeActions, "cmsPurge", True, True)
            cms.DataGridView = frm.dgv
            cms.Form = frm
            frm.dgv.ContextMenuStrip = cms.cmsPub
            ' Each OK from the dialog, whether from a button or a menu item, runs one action and
            ' then shows the same form again, unless that action exits or reloads.
            While frm.ShowDialog = Windows.Forms.DialogResult.OK
                Dim cmsResult As String = cms.Result
                ' The result is cleared so that a stale menu choice cannot trigger an action again
                ' after a later button press.
                cms.Result = Nothing
                'opening views
                If IsNothing(cmsResult) = False Then
                    ' These three menu codes run no action here; the dialog is just shown again.
                    Select Case cmsResult
                        Case "SelectAll"
                            Continue While
                        Case "SelectNone"
                            Continue While
                        Case "ExportToExcel"
                            Continue While
                    End Select
                End If
                Dim selectedElementIds As List(Of ElementId) = New List(Of ElementId)
                For Each r As DataGridViewRow In frm.dgv.SelectedRows
                    ' Column 0 holds the filter ID as text, so it is parsed back into an
                    ' ElementId. A non-numeric cell would make CInt throw.
                    Dim _txt As String = r.Cells(0).Value
                    Dim id As ElementId = New ElementId(CInt(_txt))
                    selectedElementIds.Add(id)
                Next
                Dim selfilters As List(Of elementIDCounter) = New List(Of elementIDCounter)
                For Each eid As ElementId In selectedElementIds
                    For Each e As elementIDCounter In idList
                        If e.ID.IntegerValue = eid.IntegerValue Then
                            selfilters.Add(e)
                        End If
                    Next
                Next
                Dim sb As String = ""
                ' The action is chosen either by the control that had focus when the dialog
                ' closed, normally the button pressed, or by the menu code. Select Case True runs
                ' only the first case that matches.
                Dim actionName As String = frm.ActiveControl.Name
                Select Case True
                    Case actionName = frm.cmdOpenViews.Name Or cmsResult = "OV"
                        For Each sf1 As elementIDCounter In selfilters
                            For Each ei As ElementId In sf1.ViewsWithoutTemplate
                                openView(ei, Nothing, sb, False)
                            Next
                        Next
                    ' This opens the non-template views whose filters come from a template. It
                    ' does not open the templates themselves.
                    Case actionName = frm.cmdOpenTemplateViews.Name Or cmsResult = "OTV"
                        For Each sf As elementIDCounter In selfilters
                            For Each ei As ElementId In sf.ViewsWithTemplate
                                openView(ei, Nothing, sb, False)
                            Next
                        Next
                    Case actionName = frm.cmdOpenAllViews.Name Or cmsResult = "OAV"
                        For Each sff As elementIDCounter In selfilters
                            For Each ei As ElementId In sff.ViewsWithoutTemplate
                                openView(ei, Nothing, sb, False)
                            Next
                        Next
                        For Each sff As elementIDCounter In selfilters
                            For Each ei As ElementId In sff.ViewsWithTemplate
                                openView(ei, Nothing, sb, False)
                            Next
                        Next
                    ' The template names are joined with "}" and shown in a log box. Exit While
                    ' then leaves the dialog loop, so Main ends after the form is disposed.
                    Case actionName = frm.cmdListTemplates.Name Or cmsResult = "LTV" 'list template
                        s = ""
                        For Each sf2 As elementIDCounter In selfilters
                            For Each eid1 As ElementId In sf2.TemplateViews
                                s = s & myGetElement(eid1, Nothing).Name & "}"
                            Next
                        Next
                        advancedErrorlogbox(s, "View Templates Using Filter", "OK", "{", "}", "View Template", False, Nothing, False, 1.0, 0, 0, "No view templates use this filter", False, True, Nothing, True, True, True, "vfpTemplates", False, True, Nothing, False, Nothing, False)
                        Exit While
                    ' The comparison is given the views that own the filters directly plus the
                    ' templates, not the views controlled by those templates.
                    Case actionName = frm.cmdCompareSettings.Name Or cmsResult = "SS"
                        Dim elements As List(Of Element) = New List(Of Element)
                        For Each e1 As elementIDCounter In selfilters
                            For Each ei As ElementId In e1.ViewsWithoutTemplate
                                elements.Add(myGetElement(ei, Nothing))
                            Next
                            For Each ei As ElementId In e1.TemplateViews
                                elements.Add(myGetElement(ei, Nothing))
                            Next
                        Next
                        viewFilters.viewExport(elements, selectedElementIds)
                        Continue While
                    Case actionName = frm.cmdDelete.Name Or cmsResult = "DF"
                        ' All deletions share one transaction. Each delete sits in its own Try, so
                        ' one failure is logged as FAILED Deletion and the remaining filters are
                        ' still tried. The name is read before the delete because the element is
                        ' gone afterwards.
                        transStart("Delete Filters", False)
                        s = ""
                        For Each fd As ElementId In selectedElementIds
                            Try
                                s = s & "Deleted{" & myName(myGetElement(fd, Nothing)) & "}"

                                MYactiveDoc.doc.Delete(myIDtoIDList(fd))
                            Catch ex As Exception
                                s = s & "FAILED Deletion{" & myName(myGetElement(fd, Nothing)) & "}"
                            End Try
                        Next
                        transStop(True, False, False)
                        advancedErrorlogbox(s, "Deletion Log", "OK", "{", "}", "Process{Filter Name", False, "VIEW FILTER MANAGER", False, 1.0, 0, 0, "Nothing Deleted", False, True, Nothing, True, True, True, "", False, True, Nothing, False, Nothing, False)
                        ' The form is disposed and control jumps back to the top, because the
                        ' counts and grid rows for the deleted filters are no longer valid.
                        frm.Dispose()
                        GoTo reloadFilters
                End Select
                ' The open-view actions end here. sb is passed to each openView call and is then
                ' shown as the results log before the dialog reappears.
                advancedErrorlogbox(sb, "Results", "OK", "{", "}", "Action{View Name{View Type Name", False, Nothing, False, 1.0, 0, 0, Nothing, False, True, Nothing, True, True, True, "vfpLog", False, True, Nothing, False, Nothing, False)
            End While
            frm.Dispose()
            Exit While
        End While
    End Function
    ''' <summary>
    ''' Returns the filter IDs applied to cView, or Nothing when the view has none, cannot carry
    ''' filters (GetFilters throws) or has "{" in its name. templateViewControllingFilters is set to
    ''' the view's template only when that template controls the filter setting; otherwise it stays
    ''' InvalidElementId.
    ''' </summary>
    Public Shared Function getfilters(cView As View, Optional ByRef templateViewControllingFilters As ElementId = Nothing) As List(Of ElementId)
        templateViewControllingFilters = ElementId.InvalidElementId
        If cView.Name.Contains("{") Then
            Return Nothing
        End If
        Dim filters As List(Of ElementId)

        Try
            filters = cView.GetFilters
        Catch ex As Exception
            Return Nothing
        End Try

        If filters.Count = 0 Then
            Return Nothing
        End If

        Dim viewisControlledByTemplate As Boolean = False
        ' A view with no template owns its filters outright.
        If cView.ViewTemplateId.Equals(ElementId.InvalidElementId) Then
            Return filters
        Else
            viewisControlledByTemplate = True
        End If
        Dim templateView As View = myGetElement(cView.ViewTemplateId, Nothing)
        ' Parameters listed as non-controlled are ones the template leaves to the view. If
        ' VIS_GRAPHICS_FILTERS is among them, the filters belong to the view even though it has a
        ' template.
        For Each eid As ElementId In templateView.GetNonControlledTemplateParameterIds()
            If "VIS_GRAPHICS_FILTERS" = getBuiltInParameterName(eid.IntegerValue) Then 'control is checked off
                viewisControlledByTemplate = False
                Return filters
            End If
        Next
        templateViewControllingFilters = cView.ViewTemplateId
        Return filters
    End Function
End Class
''' <summary>
''' Per-filter tally built by Main. It holds the filter's identity, the templates that control it,
''' and the non-template views split by whether their filters come from a template.
''' </summary>
Public Class elementIDCounter
    Private m_ID As ElementId
    ''' <summary>
    ''' All three lists start empty, so Main can call Add on them without null checks.
    ''' </summary>
    Private m_Templates As List(Of ElementId) = New List(Of ElementId)
    Private m_ViewsWithoutTemplate As List(Of ElementId) = New List(Of ElementId)
    Private m_ViewsWithTemplate As List(Of ElementId) = New List(Of ElementId)
    Private m_Element As Element
    Private m_Name As String
    ''' <summary>
    ''' The number of non-template views the filter reaches, counted directly or through a template;
    ''' templates themselves are not counted. For example, 2 templated views and 3 untemplated views
    ''' give 5.
    ''' </summary>
    ReadOnly Property AffectedViews As Integer
        Get
            Return m_ViewsWithoutTemplate.Count + m_ViewsWithTemplate.Count
        End Get
    End Property
    Property ID As ElementId
        Get
            Return m_ID
        End Get
        Set(value As ElementId)
            m_ID = value
        End Set
    End Property
    Property Name As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
        End Set
    End Property
    Property Element As Element
        Get
            Return m_Element
        End Get
        Set(value As Element)
            m_Element = value
        End Set
    End Property
    Property TemplateViews As List(Of ElementId)
        Get
            Return m_Templates
        End Get
        Set(value As List(Of ElementId))
            m_Templates = value
        End Set
    End Property
    Property ViewsWithTemplate As List(Of ElementId)
        Get
            Return m_ViewsWithTemplate
        End Get
        Set(value As List(Of ElementId))
            m_ViewsWithTemplate = value
        End Set
    End Property
    Property ViewsWithoutTemplate As List(Of ElementId)
        Get
            Return m_ViewsWithoutTemplate
        End Get
        Set(value As List(Of ElementId))
            m_ViewsWithoutTemplate = value
        End Set
    End Property

End Class
