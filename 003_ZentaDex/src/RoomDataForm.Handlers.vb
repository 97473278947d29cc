' Handles the Room Data Sheet form's buttons, grid and window events against the active Revit
' document. The grid's selected visible rows drive most actions: each row's first cell identifies
' a room, and that room's parameters fill the name patterns typed into the form to find the plan,
' RCP, key plan, elevation, 3D, schedule and sheet views made for it. OpenViews_Click has two
' modes. It either opens the matched views or, when DumpViews_Click calls it, returns the ones not
' yet on a sheet so they can be placed in a row across the active sheet. The form's saved settings
' are written back through setvars when the form closes by the user or with Cancel active.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Partial Public Class RoomDataForm
    Inherits System.Windows.Forms.Form

#Region "Form Support Code"

    ''' <summary>
    ''' Each command button's tooltip shows the text of its paired name box. The text is copied when
    ''' this runs, so later edits to the boxes only appear after another call.
    ''' </summary>
    Private Sub settoolTips()
        ToolTip1.SetToolTip(cmdPlanName, tbPlanName.Text)
        ToolTip1.SetToolTip(cmdPlanShtName, tbPlanShtName.Text)
        ToolTip1.SetToolTip(cmdRCPName, tbRCPName.Text)
        ToolTip1.SetToolTip(cmdRCPShtName, tbRCPShtName.Text)
        ToolTip1.SetToolTip(cmdElevName, tbElevName.Text)
        ToolTip1.SetToolTip(cmdElevOnSht, tbElevShtName.Text)
        ToolTip1.SetToolTip(cmd3DName, tb3DName.Text)
        ToolTip1.SetToolTip(cmdSchedName, tbSchedName.Text)
        ToolTip1.SetToolTip(cmdSheetName, tbSheetName.Text)
    End Sub

    ''' <summary>
    ''' Shared, so it works without a form instance. It defaults to MYactiveDoc.doc when no document
    ''' is passed. It gathers every View element and keeps only those that are both ViewSchedule and
    ''' template views.
    ''' </summary>
    Public Shared Function getScheduleTemplates(Optional localDoc As Document = Nothing) As List(Of ViewSchedule)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Dim eleprms = New FilteredElementCollector(localDoc).OfClass(GetType(View)).ToElements.ToList.Where(Function(sc) TypeOf sc Is ViewSchedule AndAlso CType(sc, View).IsTemplate = True).ToList
        ' A document with no schedule templates gives an empty list.
        If eleprms.Count = 0 Then
            Return New List(Of ViewSchedule)
        Else
            Return eleprms.Cast(Of ViewSchedule).ToList
        End If
    End Function

#End Region

#Region "Form Controls"
    ''' <summary>
    ''' The current template path is split into folder and file name to seed the browse dialog,
    ''' which offers only .docx files. If the dialog returns Nothing, the text box keeps its old
    ''' value.
    ''' </summary>
    Private Sub cmdDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDir.Click

        Dim pth As String = Utils.getFileNameOrPath(tbFile.Text, False, False)
        Dim fle As String = Utils.getFileNameOrPath(tbFile.Text, True, False)
        Dim tempFile As String = Utils.browseForFile(pth, fle, "Template file for Room Data Sheet creation", True, False, "Word Document", "docx", False, Nothing)
        If tempFile IsNot Nothing Then
            Me.tbFile.Text = tempFile
        End If

    End Sub
    Private Sub cmdoutDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOutDir.Click

        ' The folder dialog starts from the current output folder text. A Nothing result leaves
        ' the box unchanged.
        Dim pth As String = tbOutFolder.Text
        Dim rootDir As String = Utils.browseForFolder(pth, "Folder for RDS Output", False)
        If rootDir IsNot Nothing Then
            Me.tbOutFolder.Text = rootDir
        End If

    End Sub
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        ' Chr(34) wraps the path in double quotes so a path containing spaces is passed as a
        ' single argument.
        Utils.openFileInDefApp(Chr(34) & tbFile.Text & Chr(34), False, False)

    End Sub

    Private Sub tbFile_DoubleClick(sender As Object, e As EventArgs) Handles tbFile.MouseDoubleClick
        ' Double-clicking the template box passes its path to Utils.ArExplorerSelFile with 0 as
        ' the second argument.
        Utils.ArExplorerSelFile(tbFile.Text, 0)
    End Sub

    Private Sub tbOutFolder_DoubleClick(sender As Object, e As EventArgs) Handles tbOutFolder.MouseDoubleClick
        ' Double-clicking the output box passes its folder path to Utils.ArExplorer.
        Utils.ArExplorer(tbOutFolder.Text)
    End Sub

    ''' <summary>
    ''' Settings are saved only when Windows reports a user close, or when the Cancel button is the
    ''' active control. Any other close reason skips setvars and just writes a debug line.
    ''' </summary>
    Private Sub RoomDataForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim form1 As RoomDataForm = TryCast(sender, RoomDataForm)
        Dim rbexit As Boolean = False

        If e.CloseReason = CloseReason.UserClosing Then
            rbexit = True
        End If

        If form1 IsNot Nothing Then
            If form1.ActiveControl.Equals(form1.cmdCancel) Then
                rbexit = True
            End If
        End If

        If rbexit = True Then
            ' Before setvars stores the values, the filter handler control is switched off and
            ' hidden rows are removed from the grid's selection.
            dgAddFilters.handlerControl(False)
            formControls.dgvRemoveNonVisibleRowsfromSelectedRows(dgv)

            setvars(True)
            ' Exit Sub keeps the "No save" debug line to the path where nothing was stored.
            Exit Sub
        End If
        Debug.Print("No save of vars done")
    End Sub

    Private Sub RoomDataForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The first resize only records the width and height margins and leaves the grid as it is.
        ' Later resizes recompute the grid size from the form. For example, a form 1000 wide with
        ' a GroupBox2 300 wide gives a grid 1000 − 350 = 650 wide. A form 700 high with the grid's
        ' top at 100 gives a grid 700 − 50 − 100 = 550 high.
        If dgvWidthDiff = 0 Then
            dgvWidthDiff = Me.Width - (Me.GroupBox2.Width + 50)
            dgvHeightDiff = Me.Height - Me.dgv.Height
            Exit Sub
        End If
        Me.dgv.Width = Me.Width - (Me.GroupBox2.Width + 50)
        Me.dgv.Height = (Me.Height - 50) - Me.dgv.Location.Y
    End Sub

    Private Sub RoomDataForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown

    End Sub

    Private Sub SelectAll_Click(sender As Object, e As EventArgs) Handles SelectAll.Click

        ' Hidden rows are actively deselected. Handlers that walk SelectedRows then see only the
        ' rows the current filter shows.
        For Each row As DataGridViewRow In dgv.Rows
            If row.Visible = True Then
                row.Selected = True
            Else
                row.Selected = False
            End If
        Next

    End Sub

    Private Sub SelectNone_Click(sender As Object, e As EventArgs) Handles SelectNone.Click
        dgv.SuspendLayout()
        For Each row As DataGridViewRow In dgv.SelectedRows
            row.Selected = False
        Next
        dgv.ResumeLayout()
    End Sub

    Private Sub DumpViewsWild_Click(sender As Object, e As EventArgs) Handles DumpViewsWild.Click
        ' Runs the dump in room-number mode, where views are found by the room's number and picked
        ' in a dialog instead of matched by the name patterns.
        DumpViews_Click(Nothing, Nothing, True)
    End Sub

    ''' <summary>
    ''' The active view must be a sheet. OpenViews_Click fills allViews through its ByRef argument
    ''' with the views for the selected rooms that are not yet on a sheet. All placements happen
    ''' inside one "Place Views" transaction.
    ''' </summary>
    Private Sub DumpViews_Click(sender As Object, e As EventArgs, Optional byRoomNum As Boolean = False) Handles DumpViews.Click
        Dim sheetView As View = Utils.setActiveView(Nothing, Nothing)

        If TypeOf sheetView Is ViewSheet Then
            ' Start by collecting all view not placed on sheets
            Dim allViews As New List(Of View)
            OpenViews_Click(Nothing, Nothing, True, allViews, byRoomNum)
            If allViews.Count > 0 Then
                ' Set initial offset of viewport, start of the layrabout.
                Utils.transStart("Place Views", False)
                ' Placement starts at the centre of the sheet's bounding box. After each viewport
                ' is created, the point moves right by that viewport's outline width. For example,
                ' a start of X = 1.0 and a first viewport 0.5 wide puts the next one at X = 1.5.
                Dim vpOffset As XYZ = (sheetView.BoundingBox(Nothing).myMidPoint)
                For Each unplacedView As View In allViews
                    ' Views that Revit will not place on this sheet are skipped. They add nothing
                    ' to the offset.
                    If Not Viewport.CanAddViewToSheet(unplacedView.Document, sheetView.Id, unplacedView.Id) Then Continue For
                    ' Determine the width of outline box of current viewport on the given sheet
                    Dim offset As Double = Viewport.Create(unplacedView.Document, sheetView.Id, unplacedView.Id, vpOffset). _
                        GetBoxOutline().myOutLineWidth
                    ' Increment location by width of current viewport
                    vpOffset += New XYZ(offset, 0, 0)
                Next
                ' Closes the transaction opened before the loop, so the views placed in it are
                ' committed together.
                Utils.transStop(True, False, False)
            Else
                MsgBox("No Unplaced Views")
            End If
        Else
                MsgBox("Active View must be a Sheet. Correct and try again.")
        End If
    End Sub

    Private Sub OpenViewsWild_Click(sender As Object, e As EventArgs) Handles OpenViewsWild.Click
        OpenViews_Click(Nothing, Nothing, False, Nothing, True)
    End Sub

    ''' <summary>
    ''' In open mode (toDump False), each matched view is opened. In dump mode, unplaced matches are
    ''' added to allViews instead. Because allViews is ByRef and reassigned below, any list the
    ''' caller passes in is replaced, and the caller receives the new one.
    ''' </summary>
    Private Sub OpenViews_Click(sender As Object, e As EventArgs, Optional toDump As Boolean = False, Optional ByRef allViews As List(Of View) = Nothing, Optional byRoomNum As Boolean = False) Handles OpenViews.Click

        Dim linkDoc As List(Of Document) = Utils.GetLinkedDocuments(MYactiveDoc.doc, "").ToList

        allViews = New List(Of View)

        For Each drow As DataGridViewRow In Me.dgv.SelectedRows
            If drow.Visible Then
                ' The first cell holds a string id, and Document.GetElement(String) looks elements
                ' up by UniqueId. The room is searched for in the host document first.
                Dim Roomid As String = CStr(drow.Cells(0).Value)
                Dim rm As Room = MYactiveDoc.doc.GetElement(Roomid)

                If rm Is Nothing Then
                    ' When the host has no such element, each linked document is tried in order
                    ' and the first match wins. Rooms found nowhere are skipped.
                    For i As Integer = 0 To linkDoc.Count - 1
                        rm = linkDoc.Item(i).GetElement(Roomid)
                        If rm IsNot Nothing Then Exit For
                    Next
                    If rm Is Nothing Then Continue For
                End If

                If byRoomNum = True Then

                    Dim SheetNum As String = rm.Number
                    ' Room-number mode: every view whose name matches the room number, of any view
                    ' type, becomes a candidate.
                    Dim viewsFromName As List(Of View) = Utils.getViewsByName(SheetNum, Nothing, ViewType.Undefined, True)
                    Dim viewsByNum As New List(Of View)
                    ' First we need to check if theres an excisting views
                    If toDump = True Then
                        For Each vw As View In viewsFromName
                            If vw.myIsViewOnSheet(False, Nothing, Nothing, False) = False Then
                                viewsByNum.Add(vw)
                            End If
                        Next
                        viewsFromName = viewsByNum
                    End If

                    Dim selViews As List(Of View)
                    If toDump = True Then
                        selViews = Utils.selectViews(viewsFromName, "Select Views to Dump on Sheet", "Dump Views", False, Nothing, False, Nothing, "default", True)
                    Else
                        selViews = Utils.selectViews(viewsFromName, "Select Views to Open", "Open", False, Nothing, False, Nothing, "default", True)
                    End If


                    If selViews IsNot Nothing AndAlso selViews.Count > 0 Then
                        For Each vw As View In selViews
                            If toDump = False Then
                                Utils.openView(vw.Id, Nothing, "", False) ' This deals with Sheets.
                            Else
                                allViews.Add(vw)
                            End If
                        Next
                    End If
                Else ' Ie is not wild
                    ' Pattern mode: each name box's text is filled from the room's parameters and
                    ' then made a valid view name with "-" as the replacement character. Every
                    ' sheet matching the sheet pattern is handled here.
                    Dim views As List(Of Autodesk.Revit.DB.View) = Utils.getViewsByName(myValidViewName(Utils.generateParameterisedName(rm, Me.tbSheetName.Text, False, False), "-", True, True), Nothing, ViewType.DrawingSheet, True)
                    If views IsNot Nothing AndAlso views.Count > 0 Then
                        For Each vw As View In views
                            If toDump = False Then

                                Utils.openView(vw.Id, Nothing, "", False) ' This deals with Sheets.
                            Else
                                If vw.myIsViewOnSheet(False, Nothing, Nothing, False) = False Then
                                    allViews.Add(vw)
                                End If
                            End If
                        Next
                    End If

                    ' The plan view is matched both by its generated name and by the text of the
                    ' plan template list box.
                    Dim view2 As View = Utils.getViewByNameAndTypeName(myValidViewName(Utils.generateParameterisedName(rm, Me.tbPlanName.Text, False, False), "-", True, True), Me.lbPlanTemplate.Text, Nothing)
                    If view2 IsNot Nothing Then
                        If toDump = False Then
                            Utils.openView(view2.Id, Nothing, "", False)
                        Else
                            If view2.myIsViewOnSheet(False, Nothing, Nothing, False) = False Then
                                allViews.Add(view2)
                            End If
                        End If
                    End If

                    view2 = Utils.getViewByNameAndTypeName(myValidViewName(Utils.generateParameterisedName(rm, Me.tbRCPName.Text, False, False), "-", True, True), Me.lbRCPTemplate.Text.ToString, Nothing)
                    If view2 IsNot Nothing Then
                        If toDump = False Then
                            Utils.openView(view2.Id, Nothing, "", False)
                        Else
                            If view2.myIsViewOnSheet(False, Nothing, Nothing, False) = False Then
                                allViews.Add(view2)
                            End If
                        End If
                    End If

                    ' The key plan reuses the plan name pattern with "-KeyPlan" appended before
                    ' parameter substitution.
                    view2 = Utils.getViewByNameAndTypeName(myValidViewName(Utils.generateParameterisedName(rm, Me.tbPlanName.Text & "-KeyPlan", False, False), "-", True, True), Me.lbKeyTemplate.Text, Nothing)
                    If view2 IsNot Nothing Then
                        If toDump = False Then
                            Utils.openView(view2.Id, Nothing, "", False)
                        Else
                            If view2.myIsViewOnSheet(False, Nothing, Nothing, False) = False Then
                                allViews.Add(view2)
                            End If
                        End If
                    End If

                    ' The generated elevation name has "-" appended before the lookup. Every
                    ' elevation view returned for it is opened or collected.
                    Dim views2 As List(Of View) = Utils.getViewsByName(myValidViewName(Utils.generateParameterisedName(rm, Me.tbElevName.Text, False, False), "-", True, True) & "-", Nothing, ViewType.Elevation, True)
                    For Each view2 In views2
                        If view2 IsNot Nothing Then
                            If toDump = False Then
                                Utils.openView(view2.Id, Nothing, "", False)
                            Else
                                If view2.myIsViewOnSheet(False, Nothing, Nothing, False) = False Then
                                    allViews.Add(view2)
                                End If
                            End If
                        End If
                    Next

                    ' With cbMulti3D off, one 3D view is looked up under the bare pattern name.
                    ' With it on, two lookups run, with "1" and "2" appended to the pattern. For
                    ' example, a pattern "Room3D" gives "Room3D1" and "Room3D2".
                    Dim M3Dnums As Integer = 1
                    If Me.cbMulti3D.Checked = True Then M3Dnums = 2

                    For i As Integer = 1 To M3Dnums
                        Dim ts As String = CStr(i)
                        If M3Dnums = 1 Then ts = ""
                        Dim valviewnme = myValidViewName(Utils.generateParameterisedName(rm, Me.tb3DName.Text & ts, False, False), "-", True, True)
                        view2 = Utils.getViewByNameAndTypeName(valviewnme, Me.lb3DTemplate.Text.ToString, Nothing)
                        ' The second 3D view is looked up against lb3DTemplate2 only when
                        ' cbMulti3DSame is checked. Otherwise both lookups use lb3DTemplate.
                        If i = 2 And Me.cbMulti3DSame.Checked = True Then view2 = Utils.getViewByNameAndTypeName(valviewnme, Me.lb3DTemplate2.Text.ToString, Nothing)
                        If view2 IsNot Nothing Then
                            If toDump = False Then
                                Utils.openView(view2.Id, Nothing, "", False)
                            Else
                                If view2.myIsViewOnSheet(False, Nothing, Nothing, False) = False Then
                                    allViews.Add(view2)
                                End If
                            End If
                        End If
                    Next

                    ' pick up the multiple SchedTemplates and break for iterations
                    Dim TemplateList As New List(Of ViewSchedule)
                    Dim SchedTemplate As String = ""
                    ' The schedule template names are joined with "{", the trailing "{" is
                    ' trimmed, and the string is split back apart. Blank entries are skipped. For
                    ' example, items "A template" and "B template" become "A template{B
                    ' template{", then two names again.
                    For Each slb As String In Me.clbSchedTemplate.Items
                        SchedTemplate &= slb & "{"
                    Next
                    SchedTemplate = trimEnd(SchedTemplate, "{")
                    Dim arvals As String() = SchedTemplate.Split("{"c)
                    For i As Integer = 0 To arvals.GetUpperBound(0)
                        ' A template name that matches no schedule adds Nothing to the list. Those
                        ' entries are passed over in the loop below.
                        If Not String.IsNullOrWhiteSpace(arvals(i)) Then TemplateList.Add( _
                                Utils.getViewByName(arvals(i), MYactiveDoc.doc, ViewType.Schedule, False, False))
                    Next

                    For Each Schedtempl As ViewSchedule In TemplateList
                        If Schedtempl IsNot Nothing Then
                            Dim schedName As String = myValidViewName(Utils.generateParameterisedName(rm, Me.tbSchedName.Text, False, False), "-", True, True)
                            ' A room's schedule is named after its template, with the word
                            ' "template" (any case) replaced by the generated schedule name. For
                            ' example, "Finishes Template" with the name "101-Office" looks for
                            ' "Finishes 101-Office".
                            Dim schedView As ViewSchedule = Utils.getViewByName(myReplaceCaseInsensitive(Schedtempl.Name, "template", schedName), Nothing, ViewType.Schedule, False, False)
                            If schedView IsNot Nothing Then
                                If toDump = False Then
                                    Utils.openView(schedView.Id, Nothing, "", False)
                                Else
                                    If schedView.myIsViewOnSheet(False, Nothing, Nothing, False) = False Then
                                        allViews.Add(schedView)
                                    End If
                                End If
                            End If
                        End If
                    Next

                End If
            End If
        Next

        ' The form's DialogResult is set to Cancel once every selected row has been processed, in
        ' both modes.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub ZoomToRoom_Click(sender As Object, e As EventArgs) Handles ZoomToRoom.Click
        ' Only rooms in the host document are zoomed to. Rows whose id resolves to nothing there
        ' are skipped, with no search of linked documents.
        For Each drow As DataGridViewRow In Me.dgv.SelectedRows
            If drow.Visible Then
                Dim id As String = CStr(drow.Cells(0).Value)
                Dim rm As Room = MYactiveDoc.doc.GetElement(id)
                If rm Is Nothing Then Continue For
                Dim testlist As List(Of ElementId) = rm.Id.myIDtoIDList
                Utils.zoomToElementsNew(testlist)
            End If
        Next
    End Sub

    Private Sub DeleteViewsByRoomNo(sender As Object, e As EventArgs) Handles DeleteRoomsWild.Click
        ' Calls DeleteViews_Click with no sender or event arguments and True as its third
        ' argument.
        DeleteViews_Click(Nothing, Nothing, True)
    End Sub
#End Region
End Class
