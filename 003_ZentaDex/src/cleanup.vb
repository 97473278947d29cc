' Two Revit external commands live here. The first shows a CleanupForm and, depending on which
' button closed it, either removes revision clouds from the active view, resets all project
' revisions, or gathers views and sheets using the form's checkboxes and name patterns, lets the
' user pick among them, deletes the picks in one transaction and shows a log. The second offers to
' write every text note's text and id to a file and then open it. Both Execute methods call
' Utils.myDocInit and a license check before the work and Utils.transStop(True) after it. Option
' Compare Text makes the = and Like comparisons below case-insensitive, which matters for the
' view-name patterns.
Option Compare Text
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.UI

#Region "MeasureClass"
''' <summary>
''' Manual transaction mode means Revit opens no transaction for the command, so every change below
''' runs between Utils.transStart and transStop or transRollBack.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class cleanup : Implements IExternalCommand
    ''' <summary>
    ''' Shared so the Shared helpers can reach it; gt only falls back to its uidoc argument while
    ''' this is still Nothing.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Application
    Public Shared commandData As ExternalCommandData

#Region "Beginning Of Command Method"
    ''' <summary>
    ''' Sets mdoc before calling gt, because gt reads mdoc.Document when it collects sheets and
    ''' views.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim app As Application = commandData.Application.Application
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        ' Main Code below here ----------------------------------

        gt()


        '--- Code above here -------------------------------------
        Utils.transStop(True)
        Return Result.Succeeded
    End Function
#End Region

    ''' <summary>
    ''' Asks for confirmation and then, in one transaction, un-issues the first revision, deletes
    ''' every other revision and then every remaining revision cloud. A log box lets the user commit
    ''' the work or roll it back.
    ''' </summary>
    Shared Function resetProject() As Boolean
        If vbYes <> MsgBox("Really clear all Revisions?", MsgBoxStyle.YesNo) Then
            Return False
        End If
        Dim msg As String = ""
        Dim delcnt As Integer = 0
        Dim fcnt As Integer = 0
        Utils.transStart("Revision Cloud Deletion")
        Dim rcList As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).
        OfClass(GetType(Revision)).ToElements()
        ' Assumes the project has at least one revision. Index 0 is only un-issued and never
        ' deleted, so one revision always survives.
        Dim rv As Revision = TryCast(rcList.Item(0), Revision)
        rv.Issued = False
        If rcList.Count <> 1 Then
            ' Starts at 1 so the kept revision at index 0 is skipped.
            For i = 1 To rcList.Count - 1
                rv = rcList.Item(i)
                rv.Issued = False
                ' The description is read before Delete because a deleted element can no longer be
                ' read. The success log uses d, while the failure paths still read rv because the
                ' element may still exist.
                Dim d = rv.Description
                Dim reslt As List(Of ElementId)
                Try
                    reslt = MYactiveDoc.doc.Delete(rv.Id)
                Catch ex As Exception

                    msg = msg + "Failed to delete Revision " & rv.Description & " : " & ex.Message & vbCrLf
                    fcnt += 1
                    Continue For
                End Try

                If reslt Is Nothing Then
                    msg = msg + "Failed to delete Revision " & rv.Description & vbCrLf
                    fcnt += 1
                Else
                    msg += "Deleted Revision: " & d & vbCrLf
                    ' Delete returns the ids of everything it removed, including dependents. A
                    ' revision with 3 clouds returns 4 ids, so the count rises by 4.
                    delcnt += reslt.Count
                End If

            Next
        End If
        ' Collected after the revision deletions, so this only finds clouds that still exist, such
        ' as those on the kept revision.
        Dim ccList As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).
         OfClass(GetType(RevisionCloud)).ToElements()
        If ccList.Count() = 0 Then
            GoTo showLog
        End If
        Dim delview As String
        For Each elm As Element In ccList

            ' The owner view name is read before the cloud is deleted so the failure messages can
            ' still name it.
            delview = MYactiveDoc.doc.GetElement(elm.OwnerViewId).Name
            Dim reslt As List(Of ElementId)
            Try
                reslt = MYactiveDoc.doc.Delete(elm.Id)
            Catch ex As Exception
                msg = msg + "Failed to delete cloud on view " & delview & " of ID: " & elm.Id.IntegerValue.ToString & " : " & ex.Message & vbCrLf
                fcnt += 1
                Continue For
            End Try
            If reslt Is Nothing Then
                msg = msg + "Failed to delete cloud on view " & delview & " of ID: " & elm.Id.IntegerValue.ToString & vbCrLf
                fcnt += 1
            Else
                delcnt += 1
            End If

        Next
showLog:
        Dim s = "Deleted " & delcnt & "  Revision Items" & vbCrLf

        If fcnt > 0 Then s += "Failed to delete " & fcnt & " Revision Items" & vbCrLf

        ' Only a return of "2" rolls the whole transaction back. Any other answer commits the
        ' deletions.
        If "2" = Utils.advancedErrorlogbox(s & msg, "Revision Log", "Apply", ",", vbCrLf, "Description") Then
            Utils.transRollBack()
        Else
            Utils.transStop()
        End If
    End Function

    ''' <summary>
    ''' Deletes every revision cloud in the given views within one transaction. Issued revisions
    ''' referenced by those clouds are set to not issued before their clouds are deleted and are set
    ''' back to issued at the end.
    ''' </summary>
    Shared Function deleteRev(views As List(Of View)) As Boolean
        Dim msg As String = ""
        Dim delcnt As Integer = 0
        Dim fcnt As Integer = 0
        ' Spans all views, while lstRevs is rebuilt for each view, so duplicates are only filtered
        ' within a single view.
        Dim rvLIst As List(Of Revision) = New List(Of Revision)
        Dim thisView As View = Nothing
        Utils.transStart("Revision Cloud Deletion")
        For Each vw As View In views
            If thisView Is Nothing Then thisView = vw
            Dim rcList As List(Of Element) = New FilteredElementCollector(vw.Document, vw.Id).
            OfClass(GetType(RevisionCloud)).ToElements()
            If rcList.Count() = 0 Then Continue For
            Dim lstRevs As List(Of ElementId) = New List(Of ElementId)
            For Each elm As Element In rcList
                Dim revid = CType(elm, RevisionCloud).RevisionId
                Dim revr = CType(vw.Document.GetElement(revid), Revision)
                ' Only issued revisions are toggled. Revisions that were not issued are left as
                ' they are and are not re-issued later.
                If revr.Issued Then
                    If lstRevs.Contains(revid) = False Then
                        lstRevs.Add(revid)
                        rvLIst.Add(revr)
                    End If
                End If
            Next
            For Each rvs In rvLIst
                msg = msg + "Issued set to false: " & rvs.Description & vbCrLf
                rvs.Issued = False
            Next
            For Each elm As Element In rcList
                Dim reslt As List(Of ElementId)
                Try
                    reslt = vw.Document.Delete(elm.Id)
                Catch ex As Exception
                    msg = msg + "Failed to delete cloud " & elm.Id.IntegerValue.ToString & " : " & ex.Message & vbCrLf
                    fcnt += 1
                    Continue For
                End Try
                If reslt Is Nothing Then
                    msg = msg + "Failed to delete cloud " & elm.Id.IntegerValue.ToString & vbCrLf
                    fcnt += 1
                Else
                    delcnt += 1
                End If
            Next
        Next

        ' Re-issuing happens only after every view has been processed, so all the deletions take
        ' place while the revisions are not issued.
        For Each rvs In rvLIst
            msg = msg + "Issued set to true: " & rvs.Description & vbCrLf
            rvs.Issued = True
        Next
        Dim s = "Deleted " & delcnt & "  Revision Clouds" & vbCrLf

        If fcnt > 0 Then s += "Failed to delete " & fcnt & " Revision Clouds" & vbCrLf

        ' As in resetProject, "2" discards everything, including the Issued changes, and any other
        ' answer commits.
        If "2" = Utils.advancedErrorlogbox(s & msg, "Project Revision Reset", "Apply", ",", vbCrLf, "Description") Then
            Utils.transRollBack()
        Else
            Utils.transStop()
        End If
    End Function

    ''' <summary>
    ''' Entry point for view cleanup. selectAll is passed on to Utils.selectViews. Which action runs
    ''' is decided by the form control that was active when the dialog returned OK.
    ''' </summary>
    Shared Sub gt(Optional uidoc As Autodesk.Revit.UI.UIDocument = Nothing, Optional selectAll As Boolean = False)
        If mdoc Is Nothing Then mdoc = uidoc
        Using cForm As New CleanupForm

        Dim vCount = 0
        Dim hasdep As Boolean = False
        Dim vResult As String
        Dim vname As String = ""
        Dim msg As String = ""
        Dim vClass As String = ""
        Dim viewsToDelete As New List(Of View)
        Dim dvViews As List(Of Element)
        Dim sheets As List(Of Element)
        If System.Windows.Forms.DialogResult.OK = cForm.ShowDialog() Then
            ' The revision buttons hand off to their own methods, which manage their own
            ' transactions, and then return.
            If cForm.ActiveControl.Equals(cForm.cmdRevDel) Then
                deleteRev(New List(Of View) From {MYactiveDoc.doc.ActiveView})
                Return

            ElseIf cForm.ActiveControl.Equals(cForm.cmdResetRev) Then
                resetProject()
                Return
            Else
                ' Patterns are separated by ";" and trimmed, then used with Like, so * ? and # act
                ' as wildcards. For example, "Level*" matches "LEVEL 2".
                Dim excludeViews As String() = Nothing
                If cForm.tbViews.Text.Length > 0 Then
                    excludeViews = cForm.tbViews.Text.Split(";")
                    For i As Integer = 0 To excludeViews.GetUpperBound(0)
                        excludeViews(i) = excludeViews(i).Trim
                    Next i
                End If
                Dim includeViews As String() = Nothing
                If cForm.tbIncViews.Text.Length > 0 Then
                    includeViews = cForm.tbIncViews.Text.Split(";")
                    For i As Integer = 0 To includeViews.GetUpperBound(0)
                        includeViews(i) = includeViews(i).Trim
                    Next i
                End If
                sheets = New FilteredElementCollector(mdoc.Document).
                    OfClass(GetType(ViewSheet)).ToElements()
                ' Holds only legend views that are placed on some sheet. Other placed view types
                ' are not recorded here because schedules and sheet names are checked separately.
                Dim placedViews As New List(Of ElementId)
                For Each vs As ViewSheet In sheets
                    Dim pvids = vs.GetAllPlacedViews()
                    For Each pv As ElementId In pvids

                        Dim placedview As View = mdoc.Document.GetElement(pv)
                        If placedview.ViewType.Equals(ViewType.Legend) Then
                            If placedViews.Contains(placedview.Id) = False Then placedViews.Add(placedview.Id)
                        End If
                    Next
                Next


                dvViews = New FilteredElementCollector(mdoc.Document).
                    OfClass(GetType(View)).ToElements()
                Dim delViews As New List(Of ElementId)
                For Each dv As View In dvViews
                    ' Browser organisation views, the active view, names containing "{" and
                    ' templates are never candidates.
                    If dv.Name = "System Browser" Or dv.Name = "Project View" Then Continue For
                    If dv.Id = MYactiveDoc.doc.ActiveView.Id Then Continue For
                    If dv.Name.Contains("{") Then Continue For
                    If dv.IsTemplate Then Continue For
                    vname = dv.Name
                    vClass = dv.ViewType.ToString
                    Dim delit As Boolean = False
                    ' Marks every remaining view, skipping the non-sheet checks. The exclude and
                    ' include patterns still apply at dview.
                    If cForm.cbViewsAll.Checked Then
                        delit = True
                    Else

                        ' For non-sheet cleanup: legends and schedules are deleted only when they
                        ' are not on a sheet, and other views only when their Sheet Name is empty
                        ' and they have no dependents or callouts.
                        If cForm.cbNonSheetViews.Checked And vClass <> ViewType.DrawingSheet.ToString Then
                            If vClass = ViewType.Legend.ToString Then

                                If placedViews.Contains(dv.Id) Then GoTo nextV ' dont delete on sheet view
                                delit = True
                                GoTo dview
                            ElseIf vClass = ViewType.Schedule.ToString Then

                                If myViewScheduleIsOnSheet(dv) Then GoTo nextV
                                delit = True
                                GoTo dview
                            Else
                                ' An empty Sheet Name value is taken to mean the view is not
                                ' placed on a sheet.
                                Dim dvs = Utils.GetSetParVal(dv, "Sheet Name")
                                If dvs.ToString.Length < 1 Then
                                    ' Views with dependent views or reference callouts are kept
                                    ' and logged. hasdep triggers the advice message at the end.
                                    If dv.GetDependentViewIds.Count = 0 And dv.GetReferenceCallouts.Count = 0 Then
                                        delit = True
                                        GoTo dview
                                    Else
                                        hasdep = True
                                        msg = msg & dv.Name & " has dependent views or callouts. Not deleted" & vbCrLf
                                    End If

                                End If
                            End If

                        End If
' Placed legends and schedules, and views that pass none of the tests above, arrive here. The
' sheet option and the schedule/legend non-printable option can still mark them.
nextV:
                        If cForm.cbSheets.Checked And dv.ViewType.Equals(ViewType.DrawingSheet) Then
                            delit = True
                        ElseIf (vClass.ToLower.Contains("sched") Or vClass.ToLower.Contains("legend")) Then
                            If cForm.cbSched.Checked And Not dv.CanBePrinted Then
                                delit = True
                            End If
                        End If
                    End If
' Exclusion comes first and skips the view completely. Include patterns can only narrow the set: a
' marked view stays marked only if its name matches one of them, and an unmarked view is never
' added.
dview:
                    '--------------------Do not delete
                    If excludeViews IsNot Nothing Then
                        For i As Integer = 0 To excludeViews.GetUpperBound(0)
                            If vname Like excludeViews(i) Then GoTo nextDview
                        Next
                    End If
                    If includeViews IsNot Nothing Then
                        If delit Then
                            delit = False
                            For i As Integer = 0 To includeViews.GetUpperBound(0)
                                If vname Like includeViews(i) Then
                                    delit = True
                                    Exit For
                                End If
                            Next
                        End If

                    End If
                    If delit Then

                        If delViews.Contains(dv.Id) = False Then
                            delViews.Add(dv.Id)
                        End If
                        vCount += 1
                    End If
nextDview:
                Next
                For Each did In delViews
                    Dim thisView = MYactiveDoc.doc.GetElement(did)
                    viewsToDelete.Add(thisView)

                Next

                ' Only the views the user confirms in this dialog are deleted. A null or empty
                ' result means nothing is done.
                Dim vcsel = Utils.selectViews(viewsToDelete, "Select Views for Deletion", "Delete", False, "VIEW CLEANUP", , , "DelViews", selectAll)
                If vcsel IsNot Nothing AndAlso vcsel.Count > 0 Then
                    vResult = msg
                    msg = ""
                    ' All chosen views are deleted in one transaction, and a failure on one view
                    ' does not stop the others.
                    Utils.transStart("Delete Views")
                    For Each dv In vcsel
                        If dv IsNot Nothing Then
                            Dim s = ""
                            Try
                                ' The log line is built before Delete, while the name and type can
                                ' still be read. "{" separates the columns named in the log header
                                ' below.
                                s = "Deleted{" & dv.Name & "{" & dv.ViewType.ToString
                                MYactiveDoc.doc.Delete(dv.Id)
                            Catch ex As Exception

                                ' A view may already have been removed as a dependent of an
                                ' earlier deletion, so its properties are read only while it is
                                ' still valid.
                                If dv.IsValidObject Then
                                    s = "Deletion FAILED{" & dv.Name & "{" & dv.ViewType.ToString & "{" & ex.Message
                                End If
                            End Try
                            msg = msg & s & vbCrLf
                        End If
                    Next
                    Utils.transStop()

                    ' vResult keeps the skip messages from the filtering stage so they appear in
                    ' the same log as the per-view results.
                    If Not String.IsNullOrWhiteSpace(vResult & msg) Then
                        Utils.advancedErrorlogbox(vResult & msg, "Deletion Results", "OK", "{", vbCrLf, "Message{View Name{View Type", , "VIEW CLEANUP", , , 0, 0, , , , Nothing, , , False, "DelLog", , True)
                    Else
                        MsgBox("Nothing done")
                    End If

                Else
                    MsgBox("Nothing to do" & vbCrLf & msg)
                End If
                If hasdep And Not cForm.cbViewsAll.Checked Then
                    MsgBox("Dependent views found. You may need to run this command again for complete processing if dependent views were not on sheets.")

                End If
            End If
        End If
        End Using
    End Sub

End Class

<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class cleanupBadText : Implements IExternalCommand
    Public Shared mdoc As UIDocument
    Public Shared app As Application
    Public Shared commandData As ExternalCommandData

#Region "Beginning Of Command Method"
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim app As Application = commandData.Application.Application
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        ' Main Code below here ----------------------------------

        cleanup()

        '--- Code above here -------------------------------------
        Utils.transStop(True)
        Return Result.Succeeded
    End Function
#End Region


    ''' <summary>
    ''' A Yes answer exports every text note instance. No or Cancel ends the command without doing
    ''' anything.
    ''' </summary>
    Sub cleanup()
        Dim cForm As New CleanupForm
        If MsgBoxResult.Yes = MsgBox("List all text notes in project?", vbYesNoCancel) Then
            Dim notes As ICollection(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).
 OfCategory(BuiltInCategory.OST_TextNotes).WhereElementIsNotElementType().ToElements
            ' VB array bounds are inclusive, so this allocates Count+1 rows with two columns each.
            ' With 5 notes, rows 0 to 4 are filled and row 5 stays empty.
            Dim ns(notes.Count, 1) As String
            Dim cntr As Integer = 0
            For Each elem In notes
                ' The implicit cast relies on instances in the text note category being TextNote
                ' objects.
                Dim tnote As TextNote = elem
                ns(cntr, 0) = tnote.Text
                ns(cntr, 1) = tnote.Id.ToString
                cntr += 1
            Next
            ' The file goes under Command.arSaveTo, with the text in column 0 and the element id
            ' in column 1, and is then opened.
            Utils.ExcelWrite(Command.arSaveTo & "textnotes.txt", ns)
            Utils.ExcelOpen(Command.arSaveTo & "textnotes.txt")
        End If
    End Sub
End Class
#End Region
