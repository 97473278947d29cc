' A Revit external command that splits schedules into segments, changes how many segments they
' have, or merges them back into one, while keeping the sheet placement of segments that were
' already placed. Execute stores the application handles in shared fields and runs main. main
' reads the chosen schedules from a dialog, asks for a segment count, and edits each schedule
' inside one transaction group. mySchedSplit takes a snapshot of a schedule's per-segment
' placements (as mySSIns records) and heights before segments change, so they can be rebuilt
' afterwards. Segments left without a sheet are queued as myUnplaced, and the user places them by
' picking a sheet and a point, with progress written to a brace-delimited log shown at the end.
Imports System.Windows.Forms
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class schedulesplit
    Implements Autodesk.Revit.UI.IExternalCommand

    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared parToUse As String = "Fire Rating"

    Public Shared parType As String = "WallType-"
    Public Shared isInstance As Boolean = False
    Public Shared offsetDist As String = "0.33"
    Public Shared commandData As ExternalCommandData
    Public Shared uiapp As UIApplication
    ''' <summary>
    ''' Stores the application handles in shared fields and initialises the document helper before
    ''' the licence check and main run, then calls transStop(True, False, False) once main has
    ''' finished.
    ''' </summary>
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        uiapp = commandData.Application
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        main()
        transStop(True, False, False)

    End Function
    Sub main()
        Dim frm As New scheduleSplitForm
        Dim dgFilters As New dgAddFiltersNew(frm.dgv, Nothing, False, True, 0, False, Nothing, False)
        Dim historymsg As String
        historymsg = ""

        Dim selscheds As New List(Of ViewSchedule)
        If frm.ShowDialog = DialogResult.OK Then

            ' Only rows that are both selected and visible (not hidden by the grid filters) are
            ' used; cell 0 holds the schedule's element id as text, which goes through CStr and
            ' CInt to build an ElementId.
            For Each dgr As DataGridViewRow In frm.dgv.SelectedRows
                If dgr.Visible Then
                    With dgr
                        If .Visible Then
                            Dim vs = CType(myGetElement(New ElementId(CInt(CStr(.Cells(0).Value))), Nothing), ViewSchedule)
                            Dim schedname = vs.Name
                            selscheds.Add(vs)
                        End If
                    End With
                End If
            Next

            Dim splitcount As Integer = 2
            Dim userDialogResult As DialogResult
            ' The action comes from whichever dialog button holds focus after the dialog closes,
            ' so the unsplit path skips the count prompt and splitcount keeps its default of 2
            ' there.
            If Not frm.ActiveControl.Name = frm.cmdUnsplit.Name Then
                Dim msg As String = "Split Count"
                Dim prompt As String = "No of splits"
                Dim defVal As String = "2"
                Dim isNumeric As Boolean = False
                Dim min = 1
                Dim maX = 10
                ' The prompt offers 2 by default within 1 to 10; userDialogResult receives how the
                ' prompt was closed, and every split change below only happens when it is OK.
                splitcount = CInt(getUserInput(msg, prompt, defVal, userDialogResult, isNumeric, min, maX))
            End If
            ' Every per-schedule transaction below runs inside this group, and Assimilate merges
            ' them into one undo step.
            Dim tg As New TransactionGroup(MYactiveDoc.doc, "Split Procedure")
            tg.Start()
            Dim unplacedSegs As New List(Of myUnplaced)
            For Each vs In selscheds
                historymsg &= "Processing{" & vs.Name & "}"
                ' Title block revision schedules are only logged as failed and left untouched.
                If vs.IsTitleblockRevisionSchedule Then
                    historymsg &= "FAILED{Title Block Revisions cannot be split}"
                Else
                    Select Case frm.ActiveControl.Name
                        Case frm.cmdUnsplit.Name
                            historymsg &= "Deleting Segments}"
                            myDeleteSegments(vs)
                        Case frm.cmdChangeSplit.Name
                            ' A schedule not yet split is split directly when more than one
                            ' segment is asked for; every resulting segment is queued as unplaced
                            ' because none is on a sheet yet, e.g. a count of 3 queues segments 0,
                            ' 1 and 2.
                            If Not vs.IsSplit And splitcount > 1 Then
                                If userDialogResult.Equals(DialogResult.OK) Then
                                    transStart("Unsplit " & vs.Name, False)
                                    vs.Split(splitcount)
                                    transStop(False, False, False)
                                    Dim schedsplit As New mySchedSplit(vs)
                                    For iSeg = 0 To schedsplit.segData.Count - 1
                                        unplacedSegs.Add(New myUnplaced(vs, iSeg))
                                    Next
                                    historymsg &= "Split into " & splitcount & " segments}"

                                End If
                            Else
                                ' Otherwise the requested count is compared with the current
                                ' segment count to choose no change, reduction or enlargement.
                                Dim noSegs = vs.GetSegmentCount
                                If userDialogResult.Equals(DialogResult.OK) Then
                                    If noSegs = splitcount Then
                                        historymsg &= "Currently split into " & splitcount & " segments. Nothing to do.}"
                                    ElseIf splitcount < noSegs Then
                                        'Reduce the existing Split
                                        If splitcount <= 1 Then splitcount = 1

                                        ' Merging to one segment: placements are captured before
                                        ' myDeleteSegments, then the whole schedule is placed once
                                        ' at the sheet and point of the first segment that had a
                                        ' sheet; if no segment had one, nothing is placed.
                                        If splitcount = 1 Then
                                            Dim mysplit As New mySchedSplit(vs)
                                            Dim segmentPlacedDtls = mysplit.segData
                                            myDeleteSegments(vs)
                                            historymsg &= "Deleting segments}"
                                            For i = 0 To segmentPlacedDtls.Count - 1
                                                Dim a = segmentPlacedDtls.ElementAt(i)
                                                If Not a Is Nothing Then
                                                    If Not a.SheetId Is Nothing Then
                                                        transStart("Place Schedule", False)
                                                        Dim sch = ScheduleSheetInstance.Create(vs.Document, a.SheetId, a.ScheduleID, a.Loc)
                                                        transStop(False, False, False)
                                                        historymsg &= "Replaced Segment 1 with Full Schedule}"
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        Else
                                            ' Reducing to two or more segments removes the
                                            ' highest-index segment one at a time until the count
                                            ' matches, e.g. going from 5 segments to 3 deletes
                                            ' index 4 and then index 3.
                                            Do While mySplitCount(vs) > splitcount
                                                historymsg &= "Deleting last segment}"
                                                transStart("Del Seg", False)
                                                Dim lastsegid As Integer = mySplitCount(vs) - 1
                                                vs.DeleteSegment(lastsegid)
                                                transStop(False, False, False)
                                            Loop
                                        End If
                                    ElseIf splitcount > noSegs Then
                                        historymsg &= "Adding segments}"
                                        ' Enlarging: placements and heights are captured first,
                                        ' because myDeleteSegments and the new Split change the
                                        ' segments that the snapshot describes.
                                        Dim mysplit As New mySchedSplit(vs)
                                        Dim segmentPlacedDtls = mysplit.segData
                                        Dim segmentHeights = mysplit.segHeights
                                        transStart("Create new segments", False)
                                        historymsg &= "Deleting All Segments}"
                                        myDeleteSegments(vs)
                                        historymsg &= "splitting into " & splitcount & " segments}"
                                        vs.Split(splitcount)
                                        Dim newmysplit As New mySchedSplit(vs)
                                        Dim newsegmentPlacedDtls = newmysplit.segData
                                        Dim newsegmentHeights = newmysplit.segHeights

                                        historymsg &= "Renaming / Resizing / Placing segments on Sheets}"
                                        For i = 0 To segmentPlacedDtls.Count - 1
                                            Dim a = segmentPlacedDtls.ElementAt(i)
                                            ' Each old segment index that had a sheet is placed
                                            ' again on the same sheet at the same point and gets
                                            ' back its old height, unless that height is above
                                            ' 30000; old segments with no sheet are queued
                                            ' instead.
                                            If Not a.SheetId Is Nothing AndAlso Not a.SheetId.Equals(ElementId.InvalidElementId) Then
                                                Dim sch = ScheduleSheetInstance.Create(vs.Document, a.SheetId, a.ScheduleID, a.Loc, i)
                                                Dim segheight = segmentHeights.ElementAt(i)
                                                If segheight <= 30000 Then
                                                    vs.SetSegmentHeight(i, segmentHeights.ElementAt(i))
                                                End If


                                            Else
                                                unplacedSegs.Add(New myUnplaced(vs, i))
                                            End If

                                        Next
                                        Dim segcount As Integer = segmentPlacedDtls.Count
                                        ' Indices from the old count upward are new segments with
                                        ' no placement, e.g. going from 2 to 4 segments queues
                                        ' indices 2 and 3.
                                        For i = segcount To newsegmentPlacedDtls.Count - 1
                                            unplacedSegs.Add(New myUnplaced(vs, i))
                                        Next
                                        transStop(False, False, False)
                                    End If
                                End If
                            End If
                    End Select
                End If
            Next
            tg.Assimilate()
            If unplacedSegs.Count > 0 Then
                ' For each queued segment the user picks a sheet, which is opened so a point can
                ' be picked there, and the segment is placed in its own transaction; cancelling
                ' the sheet choice jumps to the log and skips the remaining segments.
                If MsgBox("Place unplaced segments on sheets", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    Dim views As List(Of Autodesk.Revit.DB.View) = getViewsByName(Nothing, Nothing, ViewType.DrawingSheet, True)
                    For Each un In unplacedSegs
                        Dim selview = selectViews(views, "Select Sheet for " & un.ViewSched.Name, "Select", True, Nothing, False, Nothing, "SchedSplit", False)
                        If selview Is Nothing OrElse selview.Count = 0 Then GoTo myout
                        Dim mysheet = selview.First.Id
                        openView(mysheet, Nothing, "", True)
                        Dim loc = pickapoint("Location for schedule")
                        transStart("Place Seg", False)
                        ScheduleSheetInstance.Create(MYactiveDoc.doc, selview.First.Id, un.ViewSched.Id, loc, un.SegId)
                        transStop(True, False, False)
                    Next
                End If
            End If
        Else
            historymsg &= "No schedules selected}"
        End If

myout:
        ' Log entries end with '}' and a '{' separates a label from its detail, e.g.
        ' Processing{name}; both characters are passed as delimiters to the splitter and to the
        ' log box.
        Dim history = stringToArray(historymsg, False, "}", "{", -1, -1)
        advancedErrorlogbox(historymsg, "Split Log", "OK", "{", "}", "Information{Schedule", False, Nothing, False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, True, Nothing, True, Nothing, False)
    End Sub

End Class
''' <summary>
''' Pairs a schedule with a segment index that still needs a sheet; the placement loop at the end of
''' main consumes these.
''' </summary>
Class myUnplaced
    Public Sub New(ByVal vs As ViewSchedule, ByVal idx As Integer)
        MyBase.New()
        ViewSched = vs
        SegId = idx
    End Sub

    Public Property ViewSched As ViewSchedule
    Public Property SegId As Integer

End Class
''' <summary>
''' Captures, when built, one mySSIns per segment in segment-index order plus the matching heights;
''' because it is a snapshot, main builds it before deleting or re-splitting segments.
''' </summary>
Class mySchedSplit
    Public Sub New(ByVal vs As ViewSchedule)
        MyBase.New()
        ' viewSched must be set before segData, since reading sheetSchedIns walks the segments of
        ' viewSched.
        viewSched = vs
        segData = sheetSchedIns
    End Sub

    Public Property segData As List(Of mySSIns)
    ''' <summary>
    ''' Filled only as a side effect of reading SegmentShtInstanceIDs, so each read of sheetSchedIns
    ''' appends another full set of heights; the constructor reads it once, giving one height per
    ''' segment.
    ''' </summary>
    Public Property segHeights As List(Of Double) = New List(Of Double)
    Private Property viewSched As ViewSchedule
    ''' <summary>
    ''' For each segment index, returns the id of that segment's first sheet instance, or
    ''' InvalidElementId when the segment is on no sheet, so that list position always equals
    ''' segment index.
    ''' </summary>
    Private ReadOnly Property SegmentShtInstanceIDs As List(Of ElementId)
        Get
            Dim noSeg As Integer = viewSched.GetSegmentCount

            Dim ssi As New List(Of ElementId)
            Dim ssiAll = CType(viewSched.GetScheduleInstances(-1), List(Of ElementId))
            For i = 0 To noSeg - 1
                Dim schedinstc = CType(viewSched.GetScheduleInstances(i), List(Of ElementId))
                Me.segHeights.Add(viewSched.GetSegmentHeight(i))
                If schedinstc.Count > 0 Then
                    ssi.Add(schedinstc.First)
                Else
                    ssi.Add(ElementId.InvalidElementId)
                End If

            Next
            Return ssi
        End Get
    End Property
    ''' <summary>
    ''' Turns each instance id into a mySSIns; when the lookup gives Nothing, the record keeps every
    ''' field unset, and main reads its Nothing SheetId as an unplaced segment.
    ''' </summary>
    Public ReadOnly Property sheetSchedIns As List(Of mySSIns)
        Get
            Dim mySSI As New List(Of mySSIns)
            For Each scheduleSheetID In SegmentShtInstanceIDs
                Dim sdf As New mySSIns(CType(myGetElement(scheduleSheetID, Nothing), ScheduleSheetInstance))
                mySSI.Add(New mySSIns(CType(myGetElement(scheduleSheetID, Nothing), ScheduleSheetInstance)))
            Next
            Return mySSI
        End Get
    End Property

End Class
''' <summary>
''' Copies from a sheet instance the values needed to recreate it later: the owning sheet, the
''' point, the schedule and the segment index; when passed Nothing, every field stays unset.
''' </summary>
Class mySSIns
    Public Sub New(ByVal ssi As ScheduleSheetInstance)
        If Not ssi Is Nothing Then
            Me.name = ssi.Name
            Me.SegInt = ssi.SegmentIndex
            Me.ScheduleID = ssi.ScheduleId
            Me.Loc = ssi.Point
            Me.SheetId = ssi.OwnerViewId
            Me.ID = ssi.Id
        End If

    End Sub
    Public Property ID As ElementId
    Public Property name As String
    Public Property SegInt As Integer
    Public Property ScheduleID As ElementId
    Public Property SheetId As ElementId
    Public Property Loc As XYZ

End Class
