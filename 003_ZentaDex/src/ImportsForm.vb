' Lists the import instances of the active Revit document and of its linked documents in a grid,
' and passes the user's chosen action on to Revit through an external event. The constructor first
' restores saved settings through setvars(False), then fills the grid by running the search, and
' only then attaches the filter helper. Each action button builds a request string from a leading
' command number and grid rows, hands it to the handler and raises the event. The form then
' disables its controls, except Search, until WakeUp is called. Settings are saved through
' setvars(True) when the form closes or Cancel is pressed.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.ComponentModel
Imports System.Math
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Type
Imports System.Security
Imports Autodesk.Revit.DB.ElementId


Public Class ImportsForm
    ''' <summary>
    ''' Holds the number (1 to 7) of the last action chosen, the same number that leads its request
    ''' string; being Shared, one value serves every instance of the form.
    ''' </summary>
    Public Shared cMenuItem As Integer
    ''' <summary>
    ''' fWidth and fHeight are a snapshot taken when a resize begins, so ResizeEnd can work out how
    ''' far the form grew or shrank.
    ''' </summary>
    Public fWidth As Integer ' width of the form
    Public fHeight As Integer ' height of the form
    Public colSort As Integer = -1
    ''' <summary>
    ''' Path of the document that was open when the settings were last saved; Shown compares it with
    ''' the current path to decide whether the saved sort and row still apply.
    ''' </summary>
    Public lastdoc As String = ""


    ''' <summary>
    ''' A mode of True stores the form's settings (it is used on close and cancel) and False loads
    ''' them (it is used in the constructor), under the "Imports" key group.
    ''' </summary>
    Public Sub setvars(ByVal mode As Boolean)
        ' The size is captured before getsetForm may change it, and ResizeEnd runs afterwards, so
        ' the controls are shifted by whatever size difference restoring the form produced.
        ImportsForm_ResizeBegin(Nothing, Nothing)
        formControls.getsetForm(Me, mode, formControls.setFormLocationType.resizeAndLoadData, True, False, True, "", False, Nothing)
        ImportsForm_ResizeEnd(Nothing, Nothing)

        getSetStrVar("Imports", tbCopyDir.Text, "ExportDirectory", mode, "c:\", False, Nothing)
        getSetStrVar("Imports", tbList.Text, "ViewList", mode, "", False, Nothing)
        ' The text has the form direction:column:row, defaulting to "Ascending:0:0", and it is
        ' parsed back in ImportsForm_Shown.
        getSetStrVar("Imports", tbSelItem.Text, "Sorting", mode, (SortOrder.Ascending.ToString + ":0:0"), False, Nothing)
        ' Only when saving, the current path is recorded first so that it is stored alongside the
        ' sort state it belongs to.
        If mode Then
            lastdoc = MYactiveDoc.doc.PathName
        End If
        getSetStrVar("Imports", lastdoc, "Lastdoc", mode, MYactiveDoc.doc.PathName, False, Nothing)
        getSetStrVar("Imports", cbSectBox.Checked, "SecBox", mode, True, False, Nothing)

    End Sub

    Private WithEvents tmrDoubleClicks As Timer
    ''' <summary>
    ''' isDblClk marks a double click in progress, firstClickTime is when the pending single click
    ''' happened, and doubleClickInterval is the wait in milliseconds before that click counts as
    ''' single.
    ''' </summary>
    Private isDblClk As Boolean, firstClickTime As DateTime, doubleClickInterval As Integer


    Private m_listimportsHandler As listimportsRequestHandler
    Private m_listimportsExEvent As ExternalEvent


    Public Sub New(ByVal exEvent As ExternalEvent, ByVal handler As listimportsRequestHandler)
        InitializeComponent()


        Me.HelpProvider1.HelpNamespace = Command.arHelpFile

        setvars(False)

        tmrDoubleClicks = New Timer()
        tmrDoubleClicks.Interval = 50
        ' This is the system double-click time in milliseconds, or 1000 if the value or its key is absent.
        ' The 50 ms timer polls until this time has passed.
        doubleClickInterval = Val(If(Registry.CurrentUser.OpenSubKey("Control Panel\Mouse")?.GetValue("DoubleClickSpeed", 1000), 1000))

        m_listimportsHandler = handler
        m_listimportsExEvent = exEvent
        ' The search fills dgImports before myFilters is constructed on it, so the filter helper
        ' is built over the rows of the opened document.
        cmdSearch_Click(Nothing, Nothing) ' Run when form opens.

        myFilters = New dgAddFiltersNew(dgImports, Nothing, False, True, 0, False, Nothing, False)
    End Sub

    ''' <summary>
    ''' The request is only stored and the event raised here; Revit runs the handler later in its
    ''' own API context, and the form stays disabled until WakeUp re-enables it.
    ''' </summary>
    Private Sub listimportsMakeRequest(ByVal request As String)
        m_listimportsHandler.listimportsRequest.Make(request)
        m_listimportsExEvent.Raise()
        DozeOff()
    End Sub

    ''' <summary>
    ''' Only the form's direct child controls are toggled; children inside a container follow their
    ''' container. When disabling, Search is switched back on so a new search is still possible.
    ''' </summary>
    Private Sub listimportsEnableCommands(ByVal status As Boolean)
        For Each button In Me.Controls
            CType(button, Windows.Forms.Control).Enabled = status
        Next
        If status = False Then Me.cmdSearch.Enabled = True
    End Sub

    Private Sub DozeOff()
        listimportsEnableCommands(False)
    End Sub

    ''' <summary>
    ''' Public counterpart of DozeOff that re-enables every top-level control.
    ''' </summary>
    Public Sub WakeUp()
        listimportsEnableCommands(True)
    End Sub

    ''' <summary>
    ''' A single click is acted on only after the double-click time passes with no second click.
    ''' With a 500 ms interval, the check first succeeds on the tick at about 550 ms, and singlec
    ''' then runs once.
    ''' </summary>
    Private Sub tmrDoubleClicks_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrDoubleClicks.Tick
        If Now.Subtract(firstClickTime).TotalMilliseconds > doubleClickInterval Then
            isDblClk = False
            tmrDoubleClicks.Stop()
            Me.singlec()
        End If
    End Sub


    ''' <summary>
    ''' The handler is left empty so that the grid's default data-error dialog is not shown for bad
    ''' cell values.
    ''' </summary>
    Private Sub dgImports_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgImports.DataError

    End Sub

    ''' <summary>
    ''' A first left click records the time and starts the polling timer. A double click stops the
    ''' timer before it can fire, so singlec does not run and only doubleC does.
    ''' </summary>
    Private Sub dgImports_MouseClicks(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles dgImports.MouseDoubleClick, dgImports.MouseClick
        If e.Clicks = 1 And e.Button = MouseButtons.Left Then
            firstClickTime = Now
            tmrDoubleClicks.Start()
        ElseIf e.Clicks = 2 And e.Button = MouseButtons.Left Then
            isDblClk = True
            Me.tmrDoubleClicks.Stop()
            Me.doubleC()
            isDblClk = False
        End If
    End Sub

    Private Sub ImportsForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        setvars(True)
    End Sub

    ''' <summary>
    ''' Sort and selection are restored only when the same document is reopened. For example,
    ''' "Descending:3:5" sorts column 3 descending and selects row 5 if the grid has at least 6
    ''' rows. A saved column of -1 falls back to column 0.
    ''' </summary>
    Private Sub ImportsForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If lastdoc = MYactiveDoc.doc.PathName Then
            Dim stritems As String = tbSelItem.Text
            Dim strArray = stritems.Split(":")
            ' The split must give exactly three parts, upper bound 2; any other text leaves the
            ' grid as it is.
            If strArray.GetUpperBound(0) = 2 Then
                Dim colNum As Integer = strArray(1)
                If (colNum = -1) Then
                    colNum = 0
                End If
                Dim rowIndex As Integer = strArray(2)
                ' InStr returns a position greater than 0 when "descend" appears anywhere, and
                ' that counts as True; any other text sorts ascending.
                If InStr(strArray(0).ToLower, "descend") Then
                    Me.dgImports.Sort(dgImports.Columns(colNum), System.ComponentModel.ListSortDirection.Descending)
                Else
                    Me.dgImports.Sort(dgImports.Columns(colNum), System.ComponentModel.ListSortDirection.Ascending)
                End If
                Me.dgImports.Focus()
                ' All rows are deselected first so the restored row ends up as the only selection.
                If rowIndex > -1 And Me.dgImports.Rows.Count > rowIndex Then
                    For i = 0 To Me.dgImports.Rows.Count - 1
                        Me.dgImports.Rows(i).Selected = False
                    Next
                    Me.dgImports.Rows(rowIndex).Selected = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collects imports from the active document and then from each linked document, with each
    ''' linked name tagged with its document title. It writes them to impfiles.xlsx under
    ''' Command.arSaveTo as CRLF-separated lines of comma-separated fields, then fills tbList and
    ''' the grid.
    ''' </summary>
    Private Sub cmdSearch_Click(sender As Object, ByVal e As EventArgs) Handles cmdSearch.Click

        setActiveDoc()

        Dim listFile As String = Command.arSaveTo & "impfiles" & ".xlsx"
        Dim linkedDocs = GetLinkedDocuments(MYactiveDoc.doc, "") ' Get the linked documents
        Dim output As String = ""

        Dim impArray = getDocImports(MYactiveDoc.doc) ' Preload with main project imports

        ' When the main document has no imports the method stops here, so linked documents are not
        ' examined in that case.
        If impArray Is Nothing Then
            MsgBox("There are no imports in this project.")
            Exit Sub
        End If

        For Each ldoc In linkedDocs
            Dim ldocArray = getDocImports(ldoc, True)
            ' If the first cell of the collected array is blank, the linked document's array
            ' replaces it instead of being combined with it.
            If String.IsNullOrWhiteSpace(impArray(0, 0)) Then
                impArray = ldocArray
            Else
                impArray = combineArrays(impArray, ldocArray, False)
            End If
        Next
        output = arrayToString(impArray, vbCrLf, ",", False, False)

        writelog(output, listFile, False, False, False, False, False, False)

        If Not String.IsNullOrWhiteSpace(output) Then
            tbList.Text = output
            formControls.dataGridViewStuffer(impArray, dgImports, False, 64, False, Nothing, False, False, False, False, Nothing, True)
        Else
            MsgBox("No imports found.")
        End If
    End Sub


    ''' <summary>
    ''' Builds one row of 11 columns per instance found: 0 name, 1 element Id, 2 linked, 3 link
    ''' loaded, 4 hidden flag, 5 workset, 6 owner view Id, 7 placement text, 8 file path, and 9 and
    ''' 10 the two values from getFileSizeandWriteTime. It returns Nothing, after clearing the grid,
    ''' when neither collector finds anything.
    ''' </summary>
    Private Function getDocImports(ByVal localdoc As Document, Optional ByVal includeDocTitle As Boolean = False) As String(,)
        Dim impFamAry(10, 10) As String
        Dim wksetname As String = ""
        Dim ID As String = ""
        Dim loaded As String = ""
        Dim itemName As String = ""
        Dim isLinkLoaded As String = ""
        Dim viewId As String
        Dim location As String = ""
        Dim linked As Boolean
        Dim ownerView As View
        Dim sheetName As String = wrap("", True, False, ",")
        Dim finalExportPath As String = tbCopyDir.Text & "\"

        '---------------------- Check the 2D elements ------------------------
        Dim importInstances As IList(Of Element)
        Dim [Imports] As List(Of Element) = New FilteredElementCollector(localdoc).OfClass(GetType(ImportInstance)).ToElements()


        ' **** find global imports & imports in NON-CAD files ****
        Dim nonCadsPerCat = New ElementCategoryFilter(CType(-2001352, BuiltInCategory))
        ' Only instances of the single category chosen by the filter are kept, not element types.
        importInstances = New FilteredElementCollector(localdoc).WherePasses(nonCadsPerCat).WhereElementIsNotElementType().ToElements()

        If importInstances.Count + [Imports].Count = 0 Then
            dgImports.Rows.Clear()
            Return Nothing
        Else
            ' Rows are sized to the combined count of both collections, indices 0 to count-1, with
            ' column indices 0 to 10.
            ReDim impFamAry(importInstances.Count + [Imports].Count - 1, 10)
            Dim eCount As Integer = 0

            For Each imgInstance As Element In importInstances
                linked = True

                ' The displayed name comes from the instance's type element rather than from the
                ' instance itself.
                itemName = localdoc.GetElement(imgInstance.GetTypeId()).Name ' ACAD files 
                wksetname = getWSNamebyId(imgInstance.WorksetId, localdoc)

                viewId = ""
                ID = imgInstance.Id.ToString
                loaded = "FALSE"
                location = stripQuote(getRevitPath(imgInstance, isLinkLoaded))
                Dim isloaded As Boolean = False
                ' The load state counts as True only when isLinkLoaded reads exactly "Loaded".
                If isLinkLoaded = "Loaded" Then isloaded = True
                Dim fileInfo As String() = getFileSizeandWriteTime(location)

                ' Only instances with no level are recorded, labelled "is global", and their
                ' column 4 stays "FALSE".
                If imgInstance.LevelId.Equals(ElementId.InvalidElementId) Then ' is  2D (global)
                    impFamAry(eCount, 0) = itemName
                    impFamAry(eCount, 1) = ID
                    impFamAry(eCount, 2) = linked
                    impFamAry(eCount, 3) = isloaded
                    impFamAry(eCount, 4) = loaded
                    impFamAry(eCount, 5) = wksetname
                    impFamAry(eCount, 6) = viewId
                    impFamAry(eCount, 7) = "is global"
                    impFamAry(eCount, 8) = location
                    impFamAry(eCount, 9) = fileInfo(0)
                    impFamAry(eCount, 10) = fileInfo(1)
                    ' Appending ":" and the document title marks rows from linked documents;
                    ' miDelete relies on that ":" to keep those rows in the grid.
                    If includeDocTitle Then
                        impFamAry(eCount, 0) = itemName & ":" & localdoc.Title
                    End If
                    eCount += 1
                Else
                    MsgBox("Arrived in strange location")
                End If

            Next

            ' ************** Check OST_imports for in-project objects ****************
            For Each Import In [Imports]
                Dim importInst = CType(Import, ImportInstance)
                linked = importInst.IsLinked
                itemName = localdoc.GetElement(Import.GetTypeId()).Name ' ACAD files 
                wksetname = getWSNamebyId(Import.WorksetId(), localdoc)
                ID = importInst.Id.ToString
                location = getXRefPath(importInst, isLinkLoaded)

                Dim isloaded As Boolean = False

                If isLinkLoaded = "Loaded" Then isloaded = True

                viewId = ""
                loaded = "FALSE"
                Dim fileInfo As String() = getFileSizeandWriteTime(location)

                ' Instances that are not view-specific are labelled "is global"; view-specific
                ' ones get their owner view's details instead.
                If importInst.ViewSpecific = False Then ' is  2D (global)
                        impFamAry(eCount, 0) = itemName
                        impFamAry(eCount, 1) = ID
                        impFamAry(eCount, 2) = linked
                        impFamAry(eCount, 3) = isloaded
                        impFamAry(eCount, 4) = loaded
                        impFamAry(eCount, 5) = wksetname
                        impFamAry(eCount, 6) = viewId
                        impFamAry(eCount, 7) = "is global"
                        impFamAry(eCount, 8) = location
                        impFamAry(eCount, 9) = fileInfo(0)
                        impFamAry(eCount, 10) = fileInfo(1)
                        If includeDocTitle Then
                            impFamAry(eCount, 0) = itemName & ":" & localdoc.Title
                        End If
                        eCount += 1
                    Else    ' get the name of the view the 2d image is in and the instance of the item
                        ownerView = localdoc.GetElement(importInst.OwnerViewId)
                        viewId = ownerView.Id.ToString
                        ' Column 4 starts as the instance's IsHidden text for its view ("True" or
                        ' "False"). It becomes "TRUE" when the instance itself is not hidden but
                        ' its category, looked up by name, is not visible in that view.
                        loaded = importInst.IsHidden(ownerView).ToString
                        If Not importInst.IsHidden(ownerView) And Not getCat(itemName, "", localdoc, BuiltInCategory.INVALID).Visible(ownerView) Then
                            loaded = "TRUE"
                        End If
                        sheetName = GetSetParVal(ownerView, "Sheet Name", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        ' Column 7 ends up like "FloorPlan:Level 1: On Sheet: <name>: count - 2",
                        ' built from the view type, view name, sheet text and instance count.
                        If sheetName <> "" Then
                            sheetName = ": On Sheet: " & wrap(sheetName, False, False, ",")
                        Else
                            sheetName = ": Not On Sheet"
                        End If
                        ' Counts the instances of the same type in this view that are not hidden
                        ' there.
                        Dim insCount = countInstancesOfTypeID(Import.GetTypeId(), ownerView.Id, localdoc)
                        sheetName = sheetName & ": count - " & insCount

                        impFamAry(eCount, 0) = itemName
                        impFamAry(eCount, 1) = ID
                        impFamAry(eCount, 2) = linked
                        impFamAry(eCount, 3) = isloaded
                        impFamAry(eCount, 4) = loaded
                        impFamAry(eCount, 5) = wksetname
                        impFamAry(eCount, 6) = viewId
                        impFamAry(eCount, 7) = ownerView.ViewType.ToString & ":" & ownerView.Name & sheetName
                        impFamAry(eCount, 8) = location
                        impFamAry(eCount, 9) = fileInfo(0)
                        impFamAry(eCount, 10) = fileInfo(1)
                        If includeDocTitle Then
                            impFamAry(eCount, 0) = itemName & ":" & localdoc.Title
                        End If
                        eCount += 1
                    End If
            Next
            Return impFamAry
        End If

    End Function

    ''' <summary>
    ''' Collects the import instances in view vId whose type Id matches TypeId by integer value.
    ''' When vId resolves to a View, only instances not hidden in it are counted: 3 matches with 1
    ''' hidden give 2. Otherwise the raw match count is returned.
    ''' </summary>
    Public Shared Function countInstancesOfTypeID(ByVal TypeId As ElementId, ByVal vId As ElementId, Optional ByVal localdoc As Document = Nothing) As Integer
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc

        Dim myElements As IEnumerable(Of Element) = New FilteredElementCollector(localdoc, vId).WherePasses(New ElementClassFilter(GetType(ImportInstance))).Where(Function(elem) elem.GetTypeId().IntegerValue = TypeId.IntegerValue).Select(Function(elem) elem)
        Dim v As View = TryCast(localdoc.GetElement(vId), View)

        Dim iCount As Integer = 0

        If Not v Is Nothing Then ' remove hidden instances
            For Each xx In myElements
                If Not xx.IsHidden(v) Then iCount = iCount + 1
            Next
            Return iCount
        End If
        Return If(myElements IsNot Nothing, myElements.Count, 0)
    End Function

    ''' <summary>
    ''' Counts matches in the whole document with no visibility check, so hidden instances are
    ''' included.
    ''' </summary>
    Public Shared Function countInstancesOfTypeID(ByVal TypeId As ElementId, Optional ByVal localdoc As Document = Nothing) As Integer
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        Dim myElements As IEnumerable(Of Element) = New FilteredElementCollector(localdoc).WherePasses(New ElementClassFilter(GetType(ImportInstance))).Where(Function(elem) elem.GetTypeId().IntegerValue = TypeId.IntegerValue).Select(Function(elem) elem)
        Return If(myElements IsNot Nothing, myElements.Count, 0)
    End Function

    ''' <summary>
    ''' The dialog opens at the current copy folder, and tbCopyDir changes only when the user
    ''' confirms with OK.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles cmdBrowse.Click
        Dim oBrowser = New FolderBrowserDialog()
        oBrowser.Description = "Which directory do you want to use?"
        oBrowser.SelectedPath = tbCopyDir.Text
        If oBrowser.ShowDialog = DialogResult.OK Then
            Console.WriteLine(oBrowser.SelectedPath)
            tbCopyDir.Text = (oBrowser.SelectedPath)
        End If
    End Sub

    ''' <summary>
    ''' Reads the element Id from column 1 of the first selected row, selects that element in the
    ''' Revit UI and refreshes the view. DoEvents lets the form repaint while Revit updates.
    ''' </summary>
    Private Sub singlec() ' single click event
        If Not dgImports.SelectedRows.Count = 0 Then
            Dim iViewId As String = stripQuote(dgImports.SelectedRows(0).Cells(1).Value)
            Dim elem As Element = MYactiveDoc.doc.GetElement(New ElementId(CInt(iViewId)))
            'check the element exist 
            If elem IsNot Nothing Then
                MYactiveUIDoc.uidoc.Selection.SetElementIds(myIDtoIDList(elem.Id))
                MYactiveUIDoc.uidoc.RefreshActiveView()
                Windows.Forms.Application.DoEvents()
            End If
        End If
    End Sub

    ''' <summary>
    ''' A double click sends the same request as Open View: command 1 plus the section-box checkbox
    ''' state, for example "1{True}" followed by the selected rows.
    ''' </summary>
    Private Sub doubleC() ' double click event
        Dim iViewId As String
        cMenuItem = 1
        cMenuItem = 1
        iViewId = getDataGridSelectedItemsAsString(dgImports, "1{" & cbSectBox.Checked.ToString)

        listimportsMakeRequest(iViewId)
        DialogResult = DialogResult.OK

    End Sub

    Private Sub miOpenView_Click(sender As Object, e As EventArgs) Handles miOpenView.Click, cmdOpenView.Click
        Dim iViewId As String
        cMenuItem = 1
        cMenuItem = 1
        iViewId = getDataGridSelectedItemsAsString(dgImports, "1{" & cbSectBox.Checked.ToString)

        listimportsMakeRequest(iViewId)
        DialogResult = DialogResult.OK
    End Sub

    Private Sub miOpenImport_Click(sender As Object, e As EventArgs) Handles miOpenImport.Click, cmdOpenImport.Click
        Dim importName As String
        cMenuItem = 2
        cMenuItem = 2
        ' The request for command 2 carries no extra options, just "2}" and the selected rows.
        importName = getDataGridSelectedItemsAsString(dgImports, "2")

        listimportsMakeRequest(importName)
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' After sending the delete request, the selected rows whose name has no ":" are removed from
    ''' the grid; rows tagged with a linked document's title stay.
    ''' </summary>
    Private Sub miDelete_Click(sender As Object, ee As EventArgs) Handles miDelete.Click, cmdDelImport.Click
        Dim iName As String
        cMenuItem = 3
        cMenuItem = 3
        iName = getDataGridSelectedItemsAsString(dgImports, "3")

        listimportsMakeRequest(iName)
        formControls.dgvRemoveNonVisibleRowsfromSelectedRows(dgImports)

        For Each row As DataGridViewRow In dgImports.SelectedRows
            If Not myValue(dgImports.Rows(row.Index).Cells(0)).Contains(":") Then dgImports.Rows.RemoveAt(row.Index)
        Next
        DialogResult = DialogResult.OK
    End Sub

    Private Sub miExplore_Click(sender As Object, e As EventArgs) Handles miExplore.Click, cmdExplore.Click
        Dim ispath As String

        cMenuItem = 4
        cMenuItem = 4
        ispath = getDataGridSelectedItemsAsString(dgImports, "4")

        listimportsMakeRequest(ispath)
        DialogResult = DialogResult.OK
    End Sub

    Private Sub miCopyFiles_Click(sender As Object, e As EventArgs) Handles cmdCopy.Click
        Dim ispath As String

        cMenuItem = 5
        cMenuItem = 5
        ' With all set to True, every grid row is sent rather than only the selection, after "5{"
        ' and the target copy folder.
        ispath = getDataGridSelectedItemsAsString(dgImports, "5{" & tbCopyDir.Text, , True)

        listimportsMakeRequest(ispath)
        DialogResult = DialogResult.OK
    End Sub

    Private Sub miOpenExcel_Click(sender As Object, e As EventArgs) Handles cmdOpenExcel.Click
        Dim ispath As String

        cMenuItem = 6
        cMenuItem = 6
        ' Command 6 also sends every grid row, with no extra options.
        ispath = getDataGridSelectedItemsAsString(dgImports, "6", , True)

        listimportsMakeRequest(ispath)
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Settings are saved before the request, so they persist even though the form is then
    ''' dismissed.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        cMenuItem = 7
        cMenuItem = 7
        setvars(True)
        listimportsMakeRequest("7")         ' cancel
        DialogResult = DialogResult.OK
    End Sub


    ''' <summary>
    ''' Applies the size change since ResizeBegin. Growing the form by 100 by 40 moves grp1 down 40,
    ''' moves cmdCancel right 100 and down 40, and makes the grid 100 wider and 40 taller.
    ''' </summary>
    Private Sub ImportsForm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        Dim w As Integer = Width - fWidth
        Dim h As Integer = Height - fHeight

        grp1.Location = New System.Drawing.Point(grp1.Location.X, grp1.Location.Y + h)

        cmdCancel.Location = New System.Drawing.Point(cmdCancel.Location.X + w, cmdCancel.Location.Y + h)

        dgImports.Width = dgImports.Width + w
        dgImports.Height = dgImports.Height + h
    End Sub

    Private Sub ImportsForm_ResizeBegin(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        fWidth = Width
        fHeight = Height
    End Sub

    ''' <summary>
    ''' Double-clicking the folder box passes its text to ArExplorer; the handler is tied to
    ''' MouseDoubleClick despite its name.
    ''' </summary>
    Private Sub tbCopyDir_TextChanged(sender As Object, e As EventArgs) Handles tbCopyDir.MouseDoubleClick
        ArExplorer(tbCopyDir.Text)
    End Sub

    ''' <summary>
    ''' Builds cmd followed by "}", then for each row the value of every column except the last,
    ''' each followed by "{", with "}" closing each row; the trailing "}" is trimmed. The selection
    ''' is first pruned through dgvRemoveNonVisibleRowsfromSelectedRows. With onlyFirst, the
    ''' untrimmed text is returned after the first row. When there are no rows (or no selection),
    ''' the result is Nothing.
    ''' </summary>
    Private Function getDataGridSelectedItemsAsString(ByVal dgv As DataGridView, ByVal cmd As String, Optional ByVal onlyFirst As Boolean = False, Optional ByVal all As Boolean = False) As String
        Dim selected As String = Nothing
        Dim fieldSep As String = "{"
        Dim rowSep As String = "}"
        Dim result As String = cmd & rowSep
        formControls.dgvRemoveNonVisibleRowsfromSelectedRows(dgv)
        If all Then
            If dgv.Rows.Count > 0 Then
                For rowIdx = 0 To dgv.Rows.Count - 1
                    Dim row As DataGridViewRow = dgv.Rows(rowIdx)
                    For colIdx = 0 To dgv.ColumnCount - 2
                        result = result & myValue(row.Cells(colIdx)) & fieldSep
                    Next
                    result &= rowSep
                Next
                selected = ExtensionsModule.trimEnd(result, rowSep)
            End If
        ElseIf dgv.SelectedRows.Count > 0 Then
            For rowIdx = 0 To dgv.SelectedRows.Count - 1
                Dim row As DataGridViewRow = dgv.SelectedRows(rowIdx)
                For colIdx = 0 To dgv.ColumnCount - 2
                    result = result & myValue(row.Cells(colIdx)) & fieldSep
                Next
                result &= rowSep
                If onlyFirst Then
                    Return result
                End If
            Next
            selected = ExtensionsModule.trimEnd(result, rowSep)
        End If
        Return selected
    End Function

    ''' <summary>
    ''' Filter helper over dgImports, created at the end of the constructor once the grid has been
    ''' filled.
    ''' </summary>
    Dim myFilters As dgAddFiltersNew

End Class
