' Carries a quick-select request string from the form to Revit's API context and acts on it there.
' A caller stores the string with QSRequest.make through the handler's qsRequest property and then
' raises the external event. Revit then calls Execute, which refreshes the shared document fields,
' parses the string into a two-row array and passes it to RunMain. RunMain either closes the form
' or selects the listed elements plus their nested family components, then optionally opens owner
' views, saves a selection filter and opens 3D views with phase or workset adjusted. Execute wakes
' the form afterwards even when RunMain throws.
Imports System.Windows.Forms
Imports System.Threading
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports System.IO

Public Class QSRequest
    ''' <summary>
    ''' Until make is called, Take returns this initial string.
    ''' </summary>
    Private m_QSRequest As String = "mystring"

    Public Function Take() As String
        ' Exchanging the field with its own value returns the current string and leaves it in
        ' place, so repeated Take calls return the same request.
        Return Interlocked.Exchange(m_QSRequest, m_QSRequest)
    End Function

    Public Sub make(QSRequest As String)
        ' Stores the request that the next Execute reads through Take.
        m_QSRequest = QSRequest
        Interlocked.Exchange(m_QSRequest, m_QSRequest)
    End Sub
End Class
'IExternalEventHandler interface. Get called when the external event is raised
Public Class QSRequestHandler
    Implements IExternalEventHandler
    ''' <summary>
    ''' These fields are Shared, so every handler instance sees the values written by the most
    ''' recent Execute.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared doc As Document
    Public Shared commandData As ExternalCommandData

    Public Shared favFile As String
    Public Const splitChar As String = "{"
    Public Shared ignoreCase As Boolean
    Public Shared uiapp As UIApplication
    ''' <summary>
    ''' Each handler owns one request holder, exposed through qsRequest so the caller can fill it
    ''' before raising the event.
    ''' </summary>
    Private m_QSRequest As New ZentaDex.QSRequest

    Public ReadOnly Property qsRequest() As QSRequest
        Get
            Return m_QSRequest
        End Get
    End Property

    Public Sub Execute(app As UIApplication) Implements IExternalEventHandler.Execute
        ' Must run before MYactiveDoc and MYactiveUIDoc are read below.
        Utils.myDocInit(app)
        Try
            doc = MYactiveDoc.doc
            mdoc = MYactiveUIDoc.uidoc
            uiapp = app
            ' Row 0 holds the command and its flags, and row 1 holds element id numbers, e.g.
            ' vals(0,*) = Select, false, True, False, Phase and vals(1,*) = 12, 34.
            Dim vals As String(,) = Utils.stringToArray(qsRequest.Take, False, "}", "{", -1, -1)
            RunMain(vals)
        Finally
            ' In a Finally block, so the form is woken even if parsing or RunMain throws.
            Command.WakeUpQSform()

        End Try
    End Sub
    Public Function GetName() As String Implements IExternalEventHandler.GetName
        Return "ZentaDex QuickSelect request Handler"
    End Function
    Sub RunMain(vals(,) As String)
        If vals Is Nothing Then Exit Sub
        ' Commands other than "4" and "Select" fall through and do nothing.
        Select Case vals(0, 0)
            Case "4"
                Command.killQSform()
            Case "Select"
                Dim selectedItems As New List(Of ElementId)
                ' An upper bound of 0 on the first dimension means only the header row exists, so
                ' there are no ids to select.
                If vals.GetUpperBound(0) = 0 Then MsgBox("No items found") : Exit Sub
                For j = 0 To vals.GetUpperBound(1)
                    Dim s As String = vals(1, j)
                    ' Blank cells are skipped; CInt throws on non-numeric text, which leaves
                    ' RunMain before anything is selected.
                    If String.IsNullOrWhiteSpace(s) Then Continue For
                    selectedItems.Add(New ElementId(CInt(s)))
                Next
                Dim selectedItemsAndSubComponentItems As New List(Of ElementId)
                For Each itm In selectedItems
                    ' Each id is kept even when it cannot be resolved to an element; only
                    ' resolvable family instances are expanded. E.g. ids 12, 12, 34 where 34 has
                    ' nested instance 56 give 12, 34, 56.
                    If Not selectedItemsAndSubComponentItems.Contains(itm) Then selectedItemsAndSubComponentItems.Add(itm)
                    Dim elc As Element = myGetElement(itm, Nothing)
                    If elc Is Nothing Then Continue For
                    Dim fams = TryCast(elc, FamilyInstance)
                    If fams Is Nothing Then Continue For
                    Dim SubComponentList As List(Of ElementId) = fams.GetSubComponentIds   'Gets the ElementIds of nested family instances.
                    If SubComponentList IsNot Nothing Then
                        For Each subcomp In SubComponentList
                            If Not selectedItemsAndSubComponentItems.Contains(subcomp) Then selectedItemsAndSubComponentItems.Add(subcomp)
                        Next
                    End If
                Next
                selectedItems = selectedItemsAndSubComponentItems
                Utils.selectElementSet(selectedItems)
                MsgBox("Selected " & selectedItems.Count & " items")
                ' Holds elements with no owner view, the only ones later used for 3D zooming.
                Dim no3DitemsNEW As New List(Of ElementId)

                'List for the ViewSpecificItem the Views
                Dim ViewSpeccificItem As New List(Of ElementId)
                ' Elements that cannot be resolved go into neither list, and several elements in
                ' one view each add that view's id again.
                For Each SelectedItem In selectedItems
                    If myGetElement(SelectedItem, Nothing) IsNot Nothing Then
                        Dim Iditem = myGetElement(SelectedItem, Nothing).OwnerViewId
                        If Not Iditem.Equals(ElementId.InvalidElementId) Then
                            ViewSpeccificItem.Add(Iditem)
                        Else
                            no3DitemsNEW.Add(SelectedItem)
                        End If
                    End If

                Next

                ' AndAlso stops evaluation early, so the question is only shown when view-specific
                ' items exist and flag (0,1) is not "true" in any letter case.
                If ViewSpeccificItem.Count > 0 AndAlso vals(0, 1).ToLower <> "true" AndAlso MsgBoxResult.Yes = MsgBox("Some items are view specific. Open these views if they are not open?", vbYesNo) Then
                    For Each El In ViewSpeccificItem
                        Dim mess As String = ""
                        Utils.openView(El, Nothing, mess, False)
                    Next
                End If
                ' Unlike flag (0,1), this and flag (0,3) must match "True" exactly.
                If vals(0, 2) = "True" Then
                    'Save to filter = true
                    Dim vname As String = ""
                    Dim selFilter As SelectionFilterElement = Nothing
                    Do
                        Dim res As DialogResult
                        vname = Utils.getUserInput("SelectionFilterName", "Selection Set Name", vname, res, False, 0, 10)
                        If res.Equals(DialogResult.OK) Then
                            selFilter = Nothing
                            ' Names are matched without regard to case. Declining the overwrite
                            ' loops back with the typed name prefilled; cancelling the dialog
                            ' leaves RunMain, skipping the 3D step too.
                            If selFilterExists(vname, False, selFilter) Then
                                If MsgBoxResult.Yes = MsgBox("Overwrite Existing Filter " & myWrap(vname, """", False, False), vbYesNo) Then
                                    Exit Do
                                End If
                            Else
                                Utils.transStart("Save Filter", False)
                                selFilter = SelectionFilterElement.Create(MYactiveDoc.doc, vname)
                                Exit Do
                            End If

                        Else
                            Exit Sub
                        End If
                    Loop
                    Utils.transStart("Save Filter", False)
                    ' SetElementIds replaces the filter's members with the expanded selection, so
                    ' an overwritten filter loses its earlier contents.
                    selFilter.SetElementIds(selectedItems)
                    Utils.transStop(True, False, False)
                End If

                If vals(0, 3) = "True" Then
                    If no3DitemsNEW.Count > 0 Then
                        ' After this loop AnyView3D holds only the cast of the last returned view.
                        Dim zoomviews As List(Of Autodesk.Revit.DB.View) = Utils.zoomToElementsNew(no3DitemsNEW)
                        Dim AnyView3D As View3D = Nothing
                        If zoomviews.Count > 0 Then
                            For Each vw In zoomviews
                                AnyView3D = TryCast(vw, View3D)
                                If Not AnyView3D Is Nothing Then
                                    Try
                                        myClearTemplate(AnyView3D)
                                        Dim mess As String = ""
                                        Utils.openView(AnyView3D.Id, Nothing, mess, True)
                                    Catch ex As Exception
                                        ' Errors are logged per view so one failing view does not
                                        ' stop the others from opening.
                                        Utils.writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, True, False)
                                    End Try
                                End If
                            Next


                        End If
                        ' The mode arrives as the name of a selModes value, so it must match the
                        ' enum name's spelling.
                        Select Case vals(0, 4)
                            Case modelessQuickSelectForm.selModes.Phase.ToString
                                Try
                                    Dim FirstElement As Element = myGetElement(no3DitemsNEW.First, Nothing)
                                    If FirstElement IsNot Nothing Then

                                        ' The phase returned by myPhase for the first zoomed
                                        ' element is then passed with the view; the changed flag
                                        ' reports whether the view was altered.
                                        Dim namedPH As Phase = myPhase(FirstElement, Nothing, False)
                                        Dim changed As Boolean = False
                                        myPhase(AnyView3D, namedPH, changed)
                                        If changed Then
                                            MsgBox("Phase of view changed to " & namedPH.Name & ". You may need to consider other phasing changes to view to ensure all items are visible.")
                                        End If
                                    End If
                                Catch ex As Exception
                                    Utils.writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, True, False)
                                    MsgBox("Phase of view could not be changed: " & ex.Message)
                                End Try
                            Case modelessQuickSelectForm.selModes.Workset.ToString
                                ' Only the workset of the first zoomed element is checked and made
                                ' visible.
                                If Not AnyView3D Is Nothing AndAlso Not AnyView3D.IsWorksetVisible(myGetElement(no3DitemsNEW.First, Nothing).WorksetId) Then
                                    Dim t As New Transaction(AnyView3D.Document, "Change Workset Visibility")
                                    ' A transaction is started only when none is already open, and
                                    ' committed only if started here.
                                    If Not AnyView3D.Document.IsModifiable Then
                                        t.Start()
                                    End If
                                    Try
                                        Dim wsname As String = Utils.getWSNamebyId(myGetElement(no3DitemsNEW.First, Nothing).WorksetId, Nothing)
                                        AnyView3D.SetWorksetVisibility(myGetElement(no3DitemsNEW.First, Nothing).WorksetId, WorksetVisibility.Visible)
                                        MsgBox("Visibility of Workset " & wsname & " changed. Other changes to workset visibility may be required to reveal all selected elements.")
                                    Catch ex As Exception
                                        Utils.writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, True, False)
                                        MsgBox("Visibility of Workset could not be changed: " & ex.Message)
                                    End Try
                                    If t.HasStarted Then t.Commit()
                                End If
                        End Select

                    Else
                        MsgBox("No items are applicable for opening in 3D")
                    End If
                End If


        End Select
    End Sub
    'returns true if it exists and returns the filter. Deletes it if Delete is set
    Private Function selFilterExists(vname As String, Optional ByVal Delete As Boolean = False, Optional ByRef retFilter As SelectionFilterElement = Nothing) As Boolean
        Dim ccc As Document = MYactiveDoc.doc
        ' Names are compared after ToLower, so "Set A" and "set a" match; only the first match is
        ' used.
        Dim fec = (From el As Element In New FilteredElementCollector(ccc).OfClass(GetType(SelectionFilterElement)) Where el.Name.ToLower = vname.ToLower).ToList()
        If fec.Count = 0 Then Return False
        If Delete = False Then
            retFilter = fec.Item(0)
            Return True
        ElseIf Delete = True Then
            Try
                Utils.transStart("DeleteFilter", False)
                ccc.Delete(fec(0).Id)
                Utils.transStop(True, False, False)
                ' A successful delete returns False because the filter no longer exists; a failed
                ' delete returns True with the filter.
                Return False
            Catch ex As Exception
                Utils.transStop(True, False, False)
                retFilter = fec.Item(0)
                Return True
            End Try
        End If
    End Function
End Class
