' Revit runs this handler on its API thread to act on requests queued by the modeless imports list
' form. Execute records the active document, UI document and application in shared fields, splits
' the pending request text on "}" and "{" into a two-dimensional string array, and hands it to
' listImports. In that array row 0 carries the menu code and an option, and rows 1 onward carry
' one import each, in the column order of the Excel headers: name, ID, linked, loaded, hidden,
' workset, view ID, view name, file path, size and date. listImports zooms to, opens, deletes,
' copies or exports the listed imports. Its view work goes through sectBoxElements, which frames
' the current selection in a temporary 3D view. The form is woken again after every request,
' including one that throws.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports System.IO

<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.NoCommandData)> _
Public Class listimportsRequestHandler
    Implements IExternalEventHandler
    ''' <summary>
    ''' Shared so the shared helpers below can reach the UI document without an instance; Execute
    ''' and listImports both refresh it before use.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Application
    Public Shared commandData As ExternalCommandData
    ''' <summary>
    ''' Matches the "{" field separator that Execute passes to stringToArray and that the log
    ''' strings below use.
    ''' </summary>
    Public Const fieldSplitChar As String = "{"
    Public Shared doc As Document
    Public Shared uiapp As UIApplication
    ''' <summary>
    ''' Holds the text the form queued; Execute reads it through Take each time the external event
    ''' fires.
    ''' </summary>
    Private m_listimportsRequest As New listimportsRequest

    Public ReadOnly Property listimportsRequest() As listimportsRequest
        Get
            Return m_listimportsRequest
        End Get
    End Property

    ''' <summary>
    ''' Runs inside Revit's API context, so the transactions opened further down are allowed here
    ''' and nowhere else in the form.
    ''' </summary>
    Public Sub Execute(ByVal app As UIApplication) Implements IExternalEventHandler.Execute
        myDocInit(app)
        Try
            doc = MYactiveDoc.doc
            mdoc = MYactiveUIDoc.uidoc
            uiapp = app
            listImports(Utils.stringToArray(listimportsRequest.Take(), False, "}", "{"))
        Finally
            ' In Finally so the form is woken even when listImports returns early or throws.
            Command.WakeUplistimportsform()
        End Try
    End Sub
    Public Function GetName() As String _
            Implements IExternalEventHandler.GetName
        ' Name Revit reports for this external event handler.
        Return "ZentaDex listimportsForm request Handler"
    End Function

    ''' <summary>
    ''' Dispatches on vals(0, 0); vals(0, 1) is an option whose meaning depends on the case, such as
    ''' the keep-section-box flag for case 1 or the target folder for case 5.
    ''' </summary>
    Shared Sub listImports(ByVal vals(,) As String)
        Dim nr As Integer
        setActiveDoc()
        mdoc = MYactiveUIDoc.uidoc
        Dim fn = Command.arSaveTo & "impfiles.xlsx"
        wrap("", True, False, ",")
        ' Code 7 closes the form and does nothing else.
        If vals(0, 0) = "7" Then
            Command.killlistimportsform()
            Return
        End If
        ImportsForm.cMenuItem = vals(0, 0)
        Select Case ImportsForm.cMenuItem
            Case 1
                If vals.GetUpperBound(0) < 1 Then
                    MsgBox("Select an item first")
                    Return
                Else
                    ' Row 0 is the command row, so the items start at row 1.
                    For nr = 1 To vals.GetUpperBound(0)
                        Dim view As Autodesk.Revit.DB.View
                        Dim viewName = stripQuote(vals(nr, 6))
                        Dim eid = stripQuote(vals(nr, 1))
                        ' Clears any earlier selection before this row's element is looked up.
                        mdoc.Selection.SetElementIds(New List(Of ElementId))
                        Dim el As Element
                        Try
                            ' A Return on any failure below ends the whole request, not just this
                            ' row.
                            el = mdoc.Document.GetElement(New ElementId(eid))
                            If el Is Nothing Then
                                ' Import names shown for linked-document items contain ":", which
                                ' is used here to choose the message.
                                If vals(nr, 0).Contains(":") Then
                                    MsgBox("Item is in a linked document. Unable to acquire item.")
                                Else
                                    MsgBox("Unable to locate item.")
                                End If
                                Return
                            End If
                        Catch ex As Exception
                            MsgBox("Item not found. Regenerate list of Imports.")
                            Return
                        End Try
                        ' An empty view column means the item has no owner view, so it is framed
                        ' in the temporary 3D view instead.
                        If viewName = "" Then
                            'an image just opens its file, otherwise show the item in a 3d view
                            If el.GetType.Equals(GetType(ImageType)) Then
                                Dim vb As Object = TryCast(el, ImageType).Path
                                If Process.Start(vb) Is Nothing Then
                                    ' Process.Start returns Nothing when it starts no new process;
                                    ' the file is then shown in Explorer instead.
                                    ArExplorerSelFile(stripQuote(vb), 0)
                                End If
                                Return
                            Else
                                ' sectBoxElements frames whatever is selected, so the element must
                                ' be selected first.
                                mdoc.Selection.SetElementIds(elementAsElementIDCollection(el))
                                view = sectBoxElements()
                                ' Unless the option says "True", the section box is turned off
                                ' again and the temporary view shows the whole model.
                                If Not vals(0, 1).Equals("True") Then
                                    transStart("ZentaDex")
                                    Try
                                        TryCast(view, View3D).IsSectionBoxActive = False
                                    Catch ex As Exception
                                        MsgBox(ex.Message & ex.StackTrace)
                                    End Try
                                    transStop()
                                End If
                                ' Records the view actually used in this row's view column.
                                vals(nr, 6) = view.Id.ToString
                            End If
                        Else
                            ' A 3D owner view is reframed around the element with a section box;
                            ' other view types are just activated.
                            view = getsetViewbyID(viewName)
                            If view.ViewType = ViewType.ThreeD Then
                                mdoc.Selection.SetElementIds(elementAsElementIDCollection(el))
                                view = sectBoxElements()
                            End If
                            If Not view Is Nothing Then
                                mdoc.ActiveView = view
                            End If
                        End If
                        mdoc.Selection.SetElementIds(elementAsElementIDCollection(el))
                        ' Columns 2 and 3 hold the "Is Linked" and "Is Loaded" text, so a linked
                        ' item that is not loaded has nothing to display.
                        If vals(nr, 3) = False And vals(nr, 2) = True Then
                            MsgBox("Item is unloaded. Unable to display.")
                        Else
                            ' Looks up a category from the import name in column 0; when none is
                            ' found, only the element's own hidden state is checked.
                            Dim cat As Category = getCat(vals(nr, 0), "", mdoc.Document)
                            Dim inView As Boolean = True
                            If Not cat Is Nothing Then
                                inView = cat.Visible(view)
                            End If
                            If view.CropBoxActive Then
                                If MsgBoxResult.Yes = MsgBox("The view is cropped and sometimes the item may lie outside the crop box. Uncrop the view?", MsgBoxStyle.YesNo) Then
                                    transStart("Uncrop")
                                    view.CropBoxActive = False
                                    transStop()
                                End If
                            End If
                            ' One Yes unhides the element and, when the category was off, turns
                            ' the category back on, both in one transaction.
                            If el.IsHidden(view) Or inView = False Then
                                If MsgBoxResult.Yes = MsgBox("Item is hidden in view. Unhide", MsgBoxStyle.YesNo) Then
                                    transStart("unhide")
                                    Dim eids As ICollection(Of ElementId) = New List(Of ElementId)
                                    eids.Add(el.Id)
                                    view.UnhideElements(eids)
                                    If inView = False Then
                                        cat.Visible(view) = True
                                    End If
                                    transStop()
                                End If
                            End If
                            mdoc.ShowElements(el)
                        End If
                    Next
                End If
            ' Only the first listed row is used. Code 2 opens the file and code 4 selects it in
            ' Explorer.
            Case 2, 4 ' associated file
                If vals.GetUpperBound(0) < 1 Then
                    MsgBox("Select an item first")
                    Return
                End If
                Dim vs = vals(1, 8)
                ' Paths under five characters are treated as missing; "a.dwg" has exactly five and
                ' passes.
                If vs.Length < 5 Then
                    MsgBox("Item does not have an associated file path.")
                    Exit Sub
                End If
                Dim sfx = getFileSuffix(stripQuote(vs)).ToLower
                If sfx = "dwg" Then
                    If ImportsForm.cMenuItem = 2 Then
                        ' A DWG is opened by starting the program found by defProgPath("acad")
                        ' with the quoted path, rather than through the file association.
                        Shell(defProgPath("acad") & " " & wrap(vs), AppWinStyle.NormalFocus)
                    Else
                        ArExplorerSelFile(stripQuote(vs))
                    End If
                Else
                    If ImportsForm.cMenuItem = 2 Then
                        If Process.Start(vs) Is Nothing Then
                            ArExplorerSelFile(stripQuote(vs))
                        End If
                    Else
                        ArExplorerSelFile(stripQuote(vs))
                    End If
                End If
            Case 3
                ' Every deletion in this case, instances and types alike, happens in this one
                ' transaction.
                Dim t As Transaction = New Transaction(mdoc.Document)
                Dim dmsg = ""
                t.Start("Delete Import")
                Dim elids As New List(Of ElementId)
                For nr = 1 To vals.GetUpperBound(0)
                    stripQuote(vals(nr, 6))
                    Dim eid = stripQuote(vals(nr, 1))
                    Dim el = mdoc.Document.GetElement(New ElementId(eid))
                    If Not el Is Nothing Then
                        ' Collects the type ID even when the instance's workset is not editable
                        ' and the instance stays.
                        Dim et = TryCast(el, Instance).GetTypeId
                        Dim ett = mdoc.Document.GetElement(et)
                        ' Instances on worksets that cannot be edited are skipped silently.
                        If getWSIsEditable(el.WorksetId) Then
                            dmsg &= "Deleted Instance{" & ett.Name & "}"
                            mdoc.Document.Delete(el.Id)
                        End If
                        If Not elids.Contains(et) Then elids.Add(et)
                    End If
                Next
                Dim typeCount As Integer = 0
                For Each ett In elids
                    ' The count runs inside the open transaction, so instances deleted above no
                    ' longer count; a type is removed only when no ImportInstance anywhere in the
                    ' document still uses it.
                    If countInstancesOfTypeID(ett) = 0 Then
                        Dim untyped = mdoc.Document.GetElement(ett)
                        dmsg &= "Deleted Unused Type{" & untyped.Name & "}"
                        mdoc.Document.Delete(ett)
                        typeCount += 1
                    End If
                Next
                t.Commit()
                ' Each log entry is wrapped in "{" and "}", the delimiters passed here.
                advancedErrorlogbox(dmsg, "Deleted Items", "OK", "{", "}", Nothing, , "IMPORTS", False, 2)
                If typeCount > 0 Then
                    MsgBox("Imported Types have been deleted. Please PURGE project to remove additional information.")
                End If
                Return
            Case 5 'copy associated files to new directory
                If Not Directory.Exists(vals(0, 1)) Then
                    MsgBox("Copy to directory does not exist. Reselect and try again.")
                    Return
                End If
                ' Row 0, column 1 carries the folder the user chose on the form.
                Dim div1 = vals(0, 1)
                Dim ab = 0
                Dim umsg = ""
                For nr = 1 To vals.GetUpperBound(0)
                    Dim vs = stripQuote(vals(nr, 8))
                    If File.Exists(vs) Then
                        Dim pp As String = getFileNameOrPath(vs)
                        Dim cp As String = trimEnd(div1, "\") & "\" & pp
                        ' The overwrite question is asked once, at the first existing target file.
                        ' A Yes sets ab, so no later file asks again; any other answer ends the
                        ' request without showing the log.
                        If System.IO.File.Exists(cp) And ab = 0 Then
                            ab = MsgBox("Overwrite files in folder " & wrap(div1), vbYesNo)
                            If ab <> vbYes Then Exit Sub
                        End If
                        Try
                            System.IO.File.Copy(vs, cp, True)
                            ' Each entry has three fields, matching the "Command{File{Result"
                            ' headers of the log.
                            umsg += "Copied{" & vs & "{" & cp & "}"
                        Catch ex As Exception
                            umsg += "Copy Failed{" & vs & "{" & ex.Message & "}"
                        End Try
                    End If
                Next
                advancedErrorlogbox(umsg, "File copy log", "OK", , , "Command{File{Result", , "IMPORTS")
            Case 6 ' write to Excel File for later sorting
                ' Row 0 held the command; here it becomes the header row of the sheet.
                Dim categs = stringToSingleArray("Import Name{ID{Is Linked{Is Loaded{Is Hidden{Workset{ViewID{View Name{File Path{File Size{File Date", "{")
                ' Only as many headers as the array has columns are written: with 9 columns (upper
                ' bound 8), the first 9 of the 11 headers go in.
                For nr = 0 To Math.Min(categs.GetUpperBound(0), vals.GetUpperBound(1))
                    vals(0, nr) = categs(nr)
                Next
                ExcelWrite(fn, vals, , , , , , True, False, True,, False, , ":")
                If System.IO.File.Exists(fn) Then
                    ExcelOpen(fn)
                Else
                    MsgBox(fn & " does not exist.")
                End If

        End Select
    End Sub
    ''' <summary>
    ''' Counts only instances visible in view vId, since the collector is scoped to that view; IDs
    ''' are compared by IntegerValue, not by reference.
    ''' </summary>
    Public Shared Function countInstancesOfTypeID(ByVal TypeId As ElementId, ByVal vId As ElementId) As Integer
        Dim import = New ElementClassFilter(GetType(ImportInstance))
        Dim collector As FilteredElementCollector
        collector = New FilteredElementCollector(MYactiveDoc.doc, vId)
        collector.WherePasses(import)
        Dim fList = From element In collector Where element.GetTypeId.IntegerValue = TypeId.IntegerValue Select element
        Dim v = TryCast(MYactiveDoc.doc.GetElement(vId), View)
        Dim vc As Integer = 0
        If Not v Is Nothing Then
            For Each ie In fList
                If Not ie.IsHidden(v) Then vc += 1
            Next
        End If
        If Not fList Is Nothing Then
            Return fList.Count
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Counts over the whole active document; case 3 uses this to decide whether a type is unused.
    ''' </summary>
    Public Shared Function countInstancesOfTypeID(ByVal TypeId As ElementId) As Integer
        Dim import = New ElementClassFilter(GetType(ImportInstance))
        Dim collector As FilteredElementCollector
        collector = New FilteredElementCollector(MYactiveDoc.doc)
        collector.WherePasses(import)
        Dim fList = From element In collector Where element.GetTypeId.IntegerValue = TypeId.IntegerValue Select element
        If Not fList Is Nothing Then
            Return fList.Count
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Returns Nothing when nothing is selected.
    ''' </summary>
    Public Shared Function sectBoxElements() As Autodesk.Revit.DB.View
        Dim view As Autodesk.Revit.DB.View
        Dim bb As BoundingBoxXYZ

        Dim els As List(Of Autodesk.Revit.DB.ElementId) = mdoc.Selection.GetElementIds
        If els.Count = 0 Then
            Exit Function
        End If
        Dim el As Element
        Dim maxPt As XYZ
        Dim minPt As XYZ
        Dim first = True
        Dim appViewBox = False ' this box uses the view box
        For Each elid As ElementId In els
            el = mdoc.Document.GetElement(elid)
            ' Each element's model box is tried first. The active view's box is the fallback, and
            ' using it sets appViewBox so the box is rebuilt later from the 3D view.
            bb = el.get_BoundingBox(Nothing)
            If bb Is Nothing Then
                bb = el.get_BoundingBox(mdoc.Document.ActiveView)
                appViewBox = True
            End If
            If Not bb Is Nothing Then
                If first Then
                    first = False
                    minPt = bb.Min
                    maxPt = bb.Max
                Else
                    ' Merges this element's box into the running minimum and maximum points.
                    chkMaxMinPts(minPt, maxPt, bb.Min, bb.Max)
                End If
            End If
        Next

        If Not minPt Is Nothing Then growBox(minPt, maxPt)

        Dim tvname = Isolate3d.bldTempViewName
        ' When the temporary view is already active, it is reused and only its section box is
        ' reset.
        If mdoc.ActiveView.Name = tvname Then
            'resets just the 3d view section box
            transStart("ZentaDex")
            ' A box built from view-specific extents is not applied here; the section box is
            ' switched off and rebuilt in the second pass below.
            If appViewBox = False And Not minPt Is Nothing And Not maxPt Is Nothing Then
                Dim BoundBox As New BoundingBoxXYZ()
                BoundBox.Min = minPt
                BoundBox.Max = maxPt
                TryCast(mdoc.ActiveView, View3D).SetSectionBox(BoundBox)
            Else
                Try
                    TryCast(mdoc.ActiveView, View3D).IsSectionBoxActive = False
                Catch ex As Exception
                    Debug.Print(ex.Message)
                End Try
            End If
            transStop()
            view = mdoc.ActiveView
        Else
            ' Otherwise the temporary 3D view is created around the computed points.
            Dim v3d = CreateView3d(tvname, mdoc, minPt, maxPt)
            view = v3d
            If appViewBox = True Then
                transStart("ZentaDex")
                v3d.IsSectionBoxActive = False
                transStop()
            End If

        End If
        ' Second pass: the same union is rebuilt using the 3D view's boxes, then applied as the
        ' active view's section box, or the box is turned off when no extents were found.
        If appViewBox = True Then
            first = True
            For Each elid As ElementId In els
                el = mdoc.Document.GetElement(elid)
                bb = el.get_BoundingBox(Nothing)
                If bb Is Nothing Then
                    bb = el.get_BoundingBox(view)
                End If
                If Not bb Is Nothing Then
                    If first Then
                        first = False
                        minPt = bb.Min
                        maxPt = bb.Max
                    Else
                        chkMaxMinPts(minPt, maxPt, bb.Min, bb.Max)
                    End If
                End If
            Next

            If Not minPt Is Nothing Then growBox(minPt, maxPt)
            transStart("ZentaDex")
            If Not minPt Is Nothing And Not maxPt Is Nothing Then
                Dim BoundBox As New BoundingBoxXYZ()
                BoundBox.Min = minPt
                BoundBox.Max = maxPt
                TryCast(mdoc.ActiveView, View3D).SetSectionBox(BoundBox)
            Else
                TryCast(mdoc.ActiveView, View3D).IsSectionBoxActive = False
            End If
            transStop()
        End If
        Return view
    End Function

End Class
