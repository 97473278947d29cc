' Recreates sheets picked from another open Revit project inside the active document, together
' with their title block, placed views, viewports and schedules. Execute runs
' duplicateSheetsBetweenProjects, which gathers the user's choices and calls
' duplicateSheetbetweenProj once per sheet. That function calls duplicateView for each viewport,
' and duplicateView relies on copyViewProperties, createElevation, createSectLocal and the copy
' helpers. One Transaction per sheet is committed and restarted many times, helpers that receive
' it commit and restart it too, and all of it sits inside one TransactionGroup. Shared Command
' flags and Abort are set while the batch runs, and a log string using { and } as delimiters
' collects the results.
Imports Autodesk.Revit
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB.Architecture
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Math

<CLSCompliant(False)>
<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class copySheetsBetweenProj
    Implements IExternalCommand

    Public Shared legPt As XYZ
    Public Shared vpID, legVpTypeId, viewID As ElementId
    ''' <summary>
    ''' Sets up the document context and runs the copy. batchMode, Abort and suspendUpdater are
    ''' reset here again, whichever exit duplicateSheetsBetweenProjects took.
    ''' </summary>
    Public Function Execute(commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        setActiveView(Nothing, Nothing)
        Dim docv = MYactiveDoc.doc.ActiveView
        duplicateSheetsBetweenProjects()
        Command.batchMode = False
        Abort = False
        Command.suspendUpdater = False
    End Function
    ''' <summary>
    ''' Keeps only the elements that are ParameterFilterElement and drops the rest silently, so
    ''' empty or mixed input gives a possibly empty list rather than Nothing.
    ''' </summary>
    Public Shared Function elementAsParameterFilterElements(ByVal el As List(Of Element)) As List(Of ParameterFilterElement)
        Dim out As New List(Of ParameterFilterElement)
        For Each e As Element In el
            Dim pf = TryCast(e, ParameterFilterElement)
            If pf IsNot Nothing Then
                out.Add(pf)
            End If
        Next
        Return out
    End Function

    ''' <summary>
    ''' Filters are matched, not copied. Each source filter is looked up among the target document's
    ''' ParameterFilterElements through myContains, and only a match is added to vTo, carrying the
    ''' source overrides. Filters with no match are skipped without any log entry.
    ''' </summary>
    Public Shared Function copyViewFiltersBetweenProjects(vFrom As View, vTo As View)
        Dim filterIds = vFrom.GetFilters

        ' The }-terminated text follows the log entry format, but copyViewProperties discards the
        ' result.
        If filterIds.Count = 0 Then Return "No filters}"
        Dim parfilters As New List(Of ParameterFilterElement)
        For Each i In filterIds
            parfilters.Add(myGetElement(i, vFrom.Document))
        Next

        ' The target's filters are collected once and reused for every source filter.
        Dim elements = elementAsParameterFilterElements(getAllParameterFilterElement(vTo.Document, Nothing))
        For Each f In parfilters
            Dim newf As ParameterFilterElement
            ' myContains fills newf on a match. The overrides are read with the source filter's Id
            ' because ElementIds belong to one document, while AddFilter and SetFilterOverrides
            ' take the target's Id.
            If elements.myContains(f, newf) Then
                Dim filterSettings = vFrom.GetFilterOverrides(f.Id)
                vTo.AddFilter(newf.Id)
                vTo.SetFilterOverrides(newf.Id, filterSettings)
            End If
        Next
    End Function

    ''' <summary>
    ''' Sheets are listed from the project returned by selectProject and recreated in the active
    ''' document, which is passed as the first argument of duplicateSheetbetweenProj. Each sheet's
    ''' log is appended to one overall log, which is shown at the end.
    ''' </summary>
    Public Shared Function duplicateSheetsBetweenProjects()
        Dim fromProj As Document = MYactiveDoc.doc
        Dim toProj As Document = selectProject("Select from Project")
        ' Cancelling the project picker, or selecting no sheets, ends the command before any
        ' transaction exists.
        If toProj Is Nothing Then Return Nothing

        Dim viewNames = getViewsByName(Nothing, toProj, ViewType.DrawingSheet, True)
        Dim s = selectViews(viewNames, "Select Sheets to duplicate", "Duplicate", False, "SHEET MANAGER", False, Nothing, "default", False)

        If s Is Nothing OrElse s.Count <= 0 Then Return Nothing
        Dim dialog As viewCopyForm = New viewCopyForm(s(0).Name, Nothing)
        ' The scale box and the detail option are hidden, but tbScale.Text is still read below and
        ' passed on as the scale factor.
        dialog.cbWithDetail.Visible = False
        dialog.tbScale.Visible = False

        dialog.Label6.Visible = False

        If dialog.ShowDialog <> System.Windows.Forms.DialogResult.OK Then
            Return Nothing
        End If
        Dim log = ""
        Dim scale = dialog.tbScale.Text
        Dim tblockName = dialog.lbTblock.Text
        Dim tblockfam As FamilySymbol = Nothing
        Dim vpName = dialog.lbViewPort.Text
        Dim overwriteViews = dialog.cbOverwrite.Checked
        Dim vpSym As ElementType = Nothing
        ' An entry containing < leaves the override as Nothing. duplicateSheetbetweenProj then
        ' matches the title block and viewport type for each sheet by the source type names.
        If vpName.Contains("<") = False Then vpSym = getViewportLabelFamily(vpName, False, Nothing)
        If tblockName.Contains("<") = False Then tblockfam = getTblockFamily(tblockName, False, Nothing)

        ' The group collects each per-sheet transaction. Assimilate runs on both the normal path
        ' and the exception path, merging whatever was committed into one undo step named
        ' Duplicate Sheets. A failure part way through therefore keeps the sheets already made.
        Dim tg As TransactionGroup = New TransactionGroup(fromProj, "Duplicate Sheets")
        tg.Start()
        ' The progress total is one step per sheet plus one per viewport. For example, two sheets
        ' with 3 and 4 viewports give 2 + 7 = 9.
        Dim Step1 As Integer = 0
        For Each v As ViewSheet In s
            Step1 = Step1 + 1
            Step1 = Step1 + v.GetAllViewports.Count
        Next
        ' These shared flags stay set for the whole loop and are cleared after it, and again in
        ' Execute.
        Command.batchMode = True
        Command.suspendUpdater = True


        Using PF1 As ProgressForm = Utils.progressBar(Step1, "View Duplication Progress", True)

            Try
                For Each v As ViewSheet In s
                    PF1.label.Text = "Duplicating " & v.Name
                    PF1.pBar.PerformStep()
                    ' DoEvents lets the progress form repaint and handle input between sheets,
                    ' which is when the shared Abort flag can change.
                    System.Windows.Forms.Application.DoEvents()
                    Dim log1 = ""
                    Dim n = duplicateSheetbetweenProj(fromProj, v, True, log1, scale, tblockfam, vpSym, overwriteViews, dialog)

                    ' Advancing by the sheet's viewport count after the copy keeps the bar in step
                    ' with the total computed above.
                    PF1.pBar.Value = PF1.pBar.Value + v.GetAllViewports.Count
                    System.Windows.Forms.Application.DoEvents()
                    log = log & log1
                    ' Abort is checked only between sheets, so the sheet in progress finishes
                    ' first. The flag is cleared so the next run starts fresh.
                    If Abort = True Then
                        Abort = False
                        Command.suspendUpdater = False
                        log = log & "}ABORTED ROUTINE}"
                        Exit For
                    End If
                Next
                tg.Assimilate()
            Catch ex As Exception
                ' An exception from one sheet ends the whole loop. Its message is added to the log
                ' and the group is still assimilated.
                Debug.Print(ex.Message & vbCrLf & ex.StackTrace)
                log = log & "Sheet duplication failed{" & ex.Message & "}"
                tg.Assimilate()
            End Try
        End Using
        Dim levs = getLevels(Nothing, fromProj, False, False, False)
        Command.batchMode = False
        Command.suspendUpdater = False
        ' The combined log is shown once, with { and } passed as its delimiters.
        advancedErrorlogbox(log, "Sheet Creation Log", "OK", "{", "}", Nothing, False, "SHEET MANAGER", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, True, Nothing, True, Nothing, False)
    End Function

    ''' <summary>
    ''' Recreates one sheet in toProj and returns the new ViewSheet, with the sheet's log returned
    ''' through msg. It returns Nothing when the sheet has no title block and no override is given,
    ''' or when the existence check keeps an existing sheet. Command.skipViewRename is held True
    ''' throughout and restored from viewRenameEnabled on every return and on the rethrow path.
    ''' </summary>
    Public Shared Function duplicateSheetbetweenProj(toProj As Document, sht As ViewSheet, Optional silent As Boolean = False, Optional ByRef msg As String = Nothing, Optional scale As String = "1", Optional ByVal tblockfam As FamilySymbol = Nothing, Optional vpSym As ElementType = Nothing, Optional recreateViews As Boolean = True, Optional ByVal dialog As viewCopyForm = Nothing) As ViewSheet
        Command.skipViewRename = True
        Dim log As String = ""
        Dim fromProj As Document = sht.Document
        ' The title block is found by collecting title block instances owned by the source sheet
        ' view; only the first one is used.
        Dim els = New FilteredElementCollector(sht.Document, sht.Id).OfCategory(BuiltInCategory.OST_TitleBlocks).WhereElementIsNotElementType.ToElements
        Dim tblockInstance As FamilyInstance
        If els.Count > 0 Then
            tblockInstance = TryCast(els(0), FamilyInstance)
        Else
            tblockInstance = Nothing
        End If
        If tblockInstance Is Nothing AndAlso tblockfam Is Nothing Then
            MsgBox("Unable to duplicate sheet with no title block. Aborted!")
            Command.skipViewRename = Command.viewRenameEnabled
            Return Nothing
        End If
        ' Without an override, the title block type is matched in toProj by its Family:Type name.
        ' A miss is only logged and leaves tblockId invalid, so ViewSheet.Create makes a sheet
        ' without a title block.
        If tblockfam Is Nothing Then
            tblockfam = getTblockFamily(tblockInstance.Symbol.Family.Name & ":" & tblockInstance.Symbol.Name, True, toProj)

            If tblockfam Is Nothing Then
                log &= "Unable to find matching tblock{" & tblockInstance.Symbol.Family.Name & "{" & tblockInstance.Symbol.Name & "}"
            End If
        End If
        Dim sheetName = copyLegend.bldName(sht.Name, dialog)
        Dim trans As New Transaction(toProj, "Duplicate Sheet: " & sheetName)
        trans.Start()
        Try
        Dim tblockId As ElementId = ElementId.InvalidElementId
        If Not tblockfam Is Nothing Then tblockId = tblockfam.Id
        If recreateViews Then
            Dim deleted As Boolean = False
            ' In overwrite mode an existing sheet with this name is deleted. A True result means
            ' the sheet is still there, so this sheet is skipped and the open transaction is
            ' committed rather than rolled back.
            If chkViewExists_Delete(sheetName, True, Nothing, ViewType.DrawingSheet, toProj, deleted, Nothing, trans, sht.SheetNumber) Then
                log &= "Sheet exists. Unable to delete{" & sheetName & "}"
                msg = log
                If Not trans.HasEnded Then trans.Commit()
                Command.skipViewRename = Command.viewRenameEnabled
                Return Nothing
            End If
            ' A deletion is committed first, so the replacement sheet is created in a transaction
            ' of its own.
            If deleted Then
                trans.Commit()
                trans.Start()
            End If
        Else
            ' Without overwrite, a True result from the existence check keeps the existing sheet
            ' and stops the copy.
            If chkViewExists_Delete(sheetName, False, Nothing, ViewType.DrawingSheet, toProj, False, Nothing, trans, sht.SheetNumber) Then
                log &= "Sheet Exists. Not recreating{" & sheetName & "}"
                msg = log
                If Not trans.HasEnded Then trans.Commit()
                Command.skipViewRename = Command.viewRenameEnabled
                Return Nothing
            End If
        End If
        Dim n As ViewSheet = ViewSheet.Create(toProj, tblockId)
        ' Parameters are copied before the name is set, so n.Name ends up as sheetName whatever
        ' the parameter copy wrote.
        copyElementPars(sht, n)
        n.Name = sheetName
        log &= "Sheet Created{" & sheetName & "}"
        Dim vScale As Double = 1
        ' scale is a String. The implicit conversion throws for text that is not a number; the
        ' message is then shown and the factor stays 1.
        Try
            vScale = scale
        Catch ex As Exception
            MsgBox("Issue with scale factor: " & scale & ". Using a factor of 1")
        End Try
        ' tblockTo is read from the source sheet sht and tblockFrom from the new sheet n. TGV and
        ' FGV are their reference points: FindOriPoint of each bounding box, offset 0.1 in X and
        ' -0.1 in Y.
        Dim tblockTo As FamilyInstance = getTblockFamily(sht, False)
        Dim tblockFrom As FamilyInstance = getTblockFamily(n, False)
        ' A source sheet without a title block (allowed with an override) is measured from its origin.
        Dim TGV = If(tblockTo Is Nothing, XYZ.Zero, XYZMath.FindOriPoint(tblockTo.BoundingBox(sht), 7).Add(New XYZ(0.1, -0.1, 0)))
        ' If the new sheet has no title block, FGV falls back to the source reference point, so
        ' placed items keep their positions relative to TGV.
        Dim FGV = If(tblockFrom Is Nothing, TGV, XYZMath.FindOriPoint(tblockFrom.BoundingBox(n), 7).Add(New XYZ(0.1, -0.1, 0)))
        Dim ts = If(tblockTo Is Nothing, Nothing, tblockTo.Symbol)
        ' The 0.06 borders are defaults. They are replaced by the clear-area borders of the source
        ' title block type when one exists. xv and yv below do the same for the new sheet's type,
        ' falling back to the source type.
        Dim xt As Double = 0.06
        Dim yt As Double = 0.06
        If Not ts Is Nothing Then
            With zoneViews.getTblockClearAreas(ts, zoneViews.SheetSizeDeterminedby.NotFound, Nothing)
                xt = .XBorder
                yt = .YBorder
            End With
        End If
        Dim VpTs = If(tblockFrom Is Nothing, ts, tblockFrom.Symbol)
        Dim xv As Double = 0.06
        Dim yv As Double = 0.06
        If Not VpTs Is Nothing Then
            With zoneViews.getTblockClearAreas(VpTs, zoneViews.SheetSizeDeterminedby.NotFound, Nothing)
                xv = .XBorder
                yv = .YBorder
            End With
        End If
        ' The sheet is committed before the viewport loop, which then works in one short
        ' transaction per viewport.
        trans.Commit()
        For Each item As ElementId In sht.GetAllViewports
            trans.Start()
            Dim vp As Viewport = myGetElement(item, sht.Document)
            Dim f As View = myGetElement(vp.ViewId, sht.Document)
            Dim v As View = Nothing
            Dim typename As String = myGetElement(f.GetTypeId, sht.Document).Name
            ' duplicateView may commit and restart trans, and on failure it rolls back and
            ' restarts it. Only this viewport's work is lost when the copy fails.
            v = duplicateView(f, toProj, recreateViews, typename, trans, log, dialog)
            If v Is Nothing Then ' no new view. Probably already exists
                Debug.Print("Failed")
                If trans.HasStarted Then trans.Commit()
                Continue For
            End If
            ' Example: a scale factor of 1, both reference points at (0.1, 1.9) and 0.06 borders.
            ' A centre at (1.2, 0.8) gives PFV = (1.04, -1.04) and Origin = (0.16, 1.84) + (1.04,
            ' -1.04) = (1.2, 0.8), the same spot. With a factor of 2 the offset doubles and Origin
            ' becomes (2.24, -0.24).
            Dim posOnSheet = vp.GetBoxCenter
            Dim PFV = posOnSheet.Subtract(TGV).Subtract(New XYZ(xt, -yt, 0)) 'this is the distance from the sheet origin
            Dim Origin As XYZ = FGV.Add(New XYZ(xv, -yv, 0)).Add(PFV.Multiply(vScale))
            ' A view without a template has its scale divided by the factor so it grows with the
            ' spacing; 100 / 2 gives 50, and CInt rounds 100 / 3 to 33. A templated view instead
            ' gets the template of the same name from toProj, and its scale is not changed here.
            If f.ViewTemplateId.IntegerValue = -1 Then
                v.Scale = CInt(f.Scale / vScale)
                log &= "Applied scale{" & v.Scale & "}"
            Else
                Dim vTemplate As View = myGetElement(f.ViewTemplateId, sht.Document)
                Dim newTemplate As View = getViewByName(vTemplate.Name, toProj, vTemplate.ViewType, False, False)
                If newTemplate Is Nothing Then
                    log &= "View template not found. Transfer viewtemplates using 'Transfer Project Standards'{" & vTemplate.Name & "}"
                Else
                    v.ViewTemplateId = newTemplate.Id
                    log &= "Applied view template to view{" & newTemplate.Name & "}"
                End If
            End If
            ' The view edits are committed before the viewport is placed in a fresh transaction.
            trans.Commit()
            trans.Start()
            Dim vP1 = Viewport.Create(n.Document, n.Id, v.Id, Origin)
            Dim ActOri = vP1.GetBoxCenter()
            ' Viewport.Create is given Origin, but the box centre can still differ from it. Any
            ' gap over 0.001 is corrected by moving the viewport by the difference.
            If Not Origin.nearlyequals(ActOri, 0.001, True, False, -1) Then ElementTransformUtils.MoveElement(vP1.Document, vP1.Id, Origin.Subtract(ActOri))
            Try
                ' The viewport type is the dialog's choice when there is one, otherwise a type
                ' matched by the source viewport's type name. Any failure, including no match, is
                ' only logged.
                If vpSym Is Nothing Then
                    Dim s1 = getViewportLabelFamily(myGetTypeName(vp.GetTypeId, sht.Document), True, toProj)
                    vP1.ChangeTypeId(s1.Id)
                Else
                    vP1.ChangeTypeId(vpSym.Id)
                End If
            Catch ex As Exception
                log &= "Failed to set Viewport Label}"
            End Try
            trans.Commit()
        Next
        trans.Start()
        ' Schedules are placed in one transaction after all viewports are done.
        For Each ssi As ScheduleSheetInstance In getScheduleSheetInstances(sht.Document, Nothing, sht.Id, True)
            Dim sched As ViewSchedule = myGetElement(ssi.ScheduleId, sht.Document)
            ' Revision schedules inside a title block are skipped. Other schedules are not copied:
            ' one with the same name must already exist in toProj. It is placed at ssi.Point using
            ' the same mapping as the viewports.
            If sched.IsTitleblockRevisionSchedule = True Then
                Continue For
            End If
            sheetName = sched.Name
            Dim sched2 As ViewSchedule = getViewByName(sheetName, toProj, sched.ViewType, False, False)
            If sched2 Is Nothing Then
                log &= "Unable to get schedule in To Project{" & sheetName & "}"
                Continue For
            End If
            Dim PFS = ssi.Point
            Dim PFV = PFS.Subtract(TGV).Subtract(New XYZ(xt, -yt, 0)) 'this is the distance from the sheet origin
            Dim Origin As XYZ = FGV.Add(New XYZ(xv, -yv, 0)).Add(PFV.Multiply(vScale))
            ScheduleSheetInstance.Create(toProj, n.Id, sched2.Id, Origin)
        Next
        trans.Commit()
        Command.skipViewRename = Command.viewRenameEnabled
        If silent = False Then
            advancedErrorlogbox(log, "Sheet Creation Log", "OK", "{", "}", Nothing, False, "SHEET MANAGER", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, True, Nothing, False)
        End If
        msg = log
        ' The new sheet is opened last, after its log has been handed back through msg.
        openView(n.Id, New UIDocument(n.Document), "", False)
        Return n
        Catch ex As Exception
            ' A failure rolls back the sheet's open transaction before it reaches the caller.
            If trans.HasStarted Then trans.RollBack()
            Command.skipViewRename = Command.viewRenameEnabled
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Makes or finds a counterpart of view v in toproj and returns it, or Nothing when that cannot
    ''' be done. Plans, 3D views, elevations, sections and callouts are created anew. Drafting views
    ''' and legends must already exist, and schedules and other types get nothing. A True result
    ''' from chkViewExists_Delete leaves vare as Nothing. The transaction t may be committed,
    ''' restarted or rolled back here.
    ''' </summary>
    Shared Function duplicateView(v As View, toproj As Document, recreateviews As Boolean, typename As String, t As Transaction, ByRef log As String, dialog As viewCopyForm) As View
        Dim vare As View = Nothing
        Dim newvn = copyLegend.bldName(v.Name, dialog)
        Dim copyProps As Boolean = True
        Select Case v.ViewType
            Case ViewType.EngineeringPlan
                If chkViewExists_Delete(newvn, recreateviews, Nothing, ViewType.EngineeringPlan, toproj, False, Nothing, t, Nothing) = True Then
                    log &= "Engineering Plan exists. Not overwritten{" & newvn & "}"
                    Exit Select
                End If
                ' The source's Associated Level value is used as a name to find the level in
                ' toproj, and the structural plan type is matched by the source type name.
                Dim levelname = GetSetParVal(v, "Associated Level", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                Dim vP1 = ViewPlan.Create(toproj, getviewfamilytypes(ViewFamily.StructuralPlan, toproj, typename, True).First.Id, getLevels(levelname, toproj, False, False, False).Values.First.Id())
                vP1.SetViewRange(TryCast(v, ViewPlan).GetViewRange())
                vare = vP1
            Case ViewType.DraftingView
                ' Drafting views are never created. The built name is tried first, then the
                ' original name, and the match found in toproj is reused as it is.
                Dim vare1 As View = getViewByName(newvn, toproj, ViewType.DraftingView, False, False)
                If vare1 Is Nothing Then
                    vare1 = getViewByName(v.Name, toproj, ViewType.DraftingView, False, False)
                    If Not vare1 Is Nothing Then
                        vare = vare1
                    Else
                        log &= "Details cannot be copied. First use 'Insert View from File' to transfer the detail into your project}"
                        Exit Select
                    End If
                    vare = vare1
                Else
                    vare = vare1
                End If


            Case ViewType.Legend
                Dim vare1 As View = getViewByName(newvn, toproj, ViewType.Legend, False, False)
                If vare1 Is Nothing Then
                    vare1 = getViewByName(v.Name, toproj, ViewType.Legend, False, False)
                    If Not vare1 Is Nothing Then
                        vare = vare1
                    Else
                        log &= "Legends cannot be copied. Create legend using 'copy and paste' and name it the same}"
                        Exit Select

                    End If
                    vare = vare1
                Else
                    vare = vare1
                End If

            Case ViewType.FloorPlan
                If chkViewExists_Delete(newvn, recreateviews, Nothing, ViewType.FloorPlan, toproj, False, Nothing, t, Nothing) = True Then
                    log &= "Floor Plan exists. Not overwritten{" & newvn & "}"
                    Exit Select
                End If
                Dim levelname As String = GetSetParVal(v, "Associated Level", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                Dim fps = getviewfamilytypes(ViewFamily.FloorPlan, toproj, typename, True)
                Dim levs = getLevels(levelname, toproj, False, False, False)
                ' A missing type or level is logged and returns Nothing at once, skipping the
                ' rollback done at the end of this function.
                If fps Is Nothing OrElse fps.Count = 0 Then
                    log &= "Unable to find floor plan type{" & typename & "}"
                    Return Nothing
                End If
                If levs Is Nothing OrElse levs.Count = 0 Then
                    log &= "Unable to find matching level{" & levelname & "}"
                    Return Nothing
                End If
                Dim vP1 = ViewPlan.Create(toproj, fps.First.Id, levs.Values.First.Id)
                vP1.SetViewRange(TryCast(v, ViewPlan).GetViewRange())
                vare = vP1
            Case ViewType.AreaPlan
                Dim f As ViewPlan = TryCast(v, ViewPlan)
                Dim areaSchemeName As String = f.AreaScheme.Name
                ' Existing area plans are checked within the same area scheme name. Both the
                ' scheme and the level must be found by name in toproj.
                If chkViewExists_Delete(newvn, recreateviews, Nothing, ViewType.AreaPlan, toproj, False, areaSchemeName, t, Nothing) = True Then
                    log &= "Floor Plan exists. Not overwritten{" & newvn & "}"
                    Exit Select
                End If
                Dim levelname As String = GetSetParVal(v, "Associated Level", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

                Dim AS1 = getAreaScheme(areaSchemeName, toproj, Nothing)
                Dim levs = getLevels(levelname, toproj, False, False, False)
                Dim broken As Boolean = False
                If AS1 Is Nothing Then
                    log &= "Unable to find AreaScheme{" & areaSchemeName & "}"
                    broken = True
                End If
                If levs.Count = 0 Then
                    log &= "Unable to find matching Level{" & levelname & "}"
                    broken = True
                End If
                If broken Then
                    log &= "FAILED Area Plan Creation{" & newvn & "}"
                    Return Nothing
                End If
                Dim vP1 = ViewPlan.CreateAreaPlan(toproj, AS1.Id, levs.Values.First.Id)
                vP1.SetViewRange(f.GetViewRange)
                vare = vP1
                Exit Select
            Case ViewType.Elevation
                If chkViewExists_Delete(newvn, recreateviews, Nothing, ViewType.Elevation, toproj, False, Nothing, t, Nothing) = True Then
                    log &= "Elevation exists. Not overwritten{" & v.Name & "}"
                    Exit Select
                End If

                Dim vt = getviewfamilytypes(ViewFamily.Section, toproj, typename, True).First
                ' Elevations need a floor plan from toproj to host their marker. createElevation
                ' places the marker at the source origin, facing the source view direction.
                Dim plan As ViewPlan = getViewByName(Nothing, toproj, ViewType.FloorPlan, False, True)
                If plan Is Nothing Then
                    log &= "Unable to create elevations without at least one plan}"
                    Return Nothing
                End If
                Dim origin = v.Origin
                Dim vd = v.ViewDirection
                typename = myGetElement(v.GetTypeId, v.Document).Name
                Dim n = createElevation(plan, newvn, origin, vd, typename, v.Scale, t, "")
                n.CropBox = v.CropBox
                copyElementPars(v, n)
                Dim ssPar = v.SunAndShadowSettings
                copyElementPars(ssPar, n.SunAndShadowSettings)
                copySunSettings(v, n)
                copyViewCatVis(v, n)
                n.SetBackground(v.GetBackground)
                If v.CropBoxActive Then
                    Dim bndry As CurveLoop = v.GetCropRegionShapeManager.GetCropShape()(0)
                    n.CropBoxActive = v.CropBoxActive
                    Dim vCrop As ViewCropRegionShapeManager = n.GetCropRegionShapeManager()
                    If vCrop.IsCropRegionShapeValid(bndry) Then
                        vCrop.SetCropShape(bndry)
                    End If
                    n.CropBoxVisible = v.CropBoxVisible
                End If
                n.CropBox = v.CropBox
                ' If the crop box did not take, a second box is tried with the Z range mirrored
                ' through zero, while X and Y keep their limits. For example, min (0,0,-10) and
                ' max (10,10,0) become Min (0,0,0) and Max (10,10,10).
                If n.CropBox.nearlyequals(v.CropBox, 0.001) = False Then
                    Dim tBB1 = v.CropBox.Min
                    Dim TBB2 = v.CropBox.Max
                    Dim BB_Min As New XYZ(TBB2.X, TBB2.Y, -tBB1.Z)
                    Dim BB_Max As New XYZ(tBB1.X, tBB1.Y, -TBB2.Z)
                    Dim bb3 As New BoundingBoxXYZ With {.Max = BB_Min, .Min = BB_Max}
                    bb3.Transform = v.CropBox.Transform()
                    n.CropBox = bb3
                    If n.CropBox.nearlyequals(v.CropBox, 0.001) = False Then Debug.Print("Still buggered")

                End If

                ' The created view already carries newvn. The Junk prefix frees that name; the
                ' change is committed, and a duplicate is made in a new transaction. The original
                ' is then deleted and the duplicate named newvn. copyProps is turned off so
                ' copyViewProperties is not run on the duplicate.
                n.Name = "Junk" & n.Name
                t.Commit()
                t.Start()
                Dim n1 As ViewSection = myGetElement(n.Duplicate(ViewDuplicateOption.Duplicate), toproj)
                toproj.Delete(n.Id)
                n1.Name = newvn
                vare = n1
                copyProps = False
            Case ViewType.Section
                If chkViewExists_Delete(newvn, recreateviews, Nothing, ViewType.Section, toproj, False, Nothing, t, Nothing) = True Then
                    log &= "Section exists. Not overwritten{" & v.Name & "}"
                    Exit Select
                End If
                Dim vt = getviewfamilytypes(ViewFamily.Section, toproj, typename, True).First
                Dim elz As New List(Of Element)
                elz.Add(v)
                ' Sections are rebuilt from the source crop box by createSectLocal, which also
                ' names the view and sets its type.
                vare = createSectLocal(newvn, toproj, v)
            Case ViewType.ThreeD
                If chkViewExists_Delete(newvn, recreateviews, Nothing, ViewType.ThreeD, toproj, False, Nothing, t, Nothing) = True Then
                    log &= "3D view exists. Not overwritten{" & newvn & "}"
                    Exit Select
                End If
                Dim view As View3D = TryCast(v, View3D)
                Dim v3 As View3D = Nothing
                Dim vt = getviewfamilytypes(ViewFamily.ThreeDimensional, toproj, typename, True).First
                ' The new 3D view keeps the source's projection kind, orientation, active section
                ' box and rendering settings.
                If view.IsPerspective = False Then
                    v3 = View3D.CreateIsometric(toproj, vt.Id)
                Else
                    v3 = View3D.CreatePerspective(toproj, vt.Id)
                End If
                v3.SetOrientation(view.GetOrientation)
                If view.IsSectionBoxActive Then
                    v3.SetSectionBox(view.GetSectionBox)
                End If
                v3.SetRenderingSettings(view.GetRenderingSettings)
                vare = v3
            ' Callouts need their parent section in toproj. It is looked up by built name, or
            ' first made through a recursive duplicateView with overwrite on and then renamed. The
            ' callout is created from the source crop box corners, and errors are only printed,
            ' leaving vare as Nothing.
            Case ViewType.Detail
                Try
                    Dim par = v.Parameter(BuiltInParameter.VIEWER_SECTION_ID)
                    If Not par Is Nothing Then
                        Dim sourceView As ViewSection = myGetElement(par.AsElementId, v.Document)
                        Dim newSourceVname = copyLegend.bldName(sourceView.Name, dialog)
                        Dim parent As ViewSection = getViewByName(newSourceVname, toproj, ViewType.Section, False, False)
                        If parent Is Nothing Then
                            parent = duplicateView(sourceView, toproj, True, myGetElement(sourceView.GetTypeId, v.Document).Name, t, log, dialog)
                            parent.Name = newSourceVname
                        End If
                        If Not parent Is Nothing Then
                            Dim vd As ViewSection
                            vd = ViewSection.CreateCallout(toproj, parent.Id, getviewfamilytypes(ViewFamily.Section, toproj, typename, True).First.Id, v.CropBox.Min, v.CropBox.Max)
                            vd.Name = newvn
                            If mycopyElevSectCropBox(v, vd) = False Then
                                log &= "CropBox stuffed"
                            Else
                                vare = vd
                            End If
                        Else
                            MsgBox("Could not create parent view")
                        End If
                    Else
                        Debug.Print("Some other sort of view")
                    End If
                Catch ex As Exception
                    Debug.Print(ex.Message)
                End Try


            ' These types produce no view, so the common path below rolls back and logs them.
            Case ViewType.Schedule
            Case ViewType.PanelSchedule
            Case Else
        End Select
        If copyProps Then
            If vare Is Nothing Then
                ' Rolling back discards everything done in t since it was last started, which in
                ' the sheet loop is the current viewport's work. t is then restarted for the
                ' caller.
                t.RollBack()
                log &= "Unable to copy{" & v.Name & "}"
                t.Start()
                Return Nothing
            End If
            copyViewProperties(v, vare)
        End If
        ' The built name is applied only if no view of this type already has it. Otherwise the
        ' view keeps its current name, and that name is what the log reports.
        If getViewByName(newvn, toproj, v.ViewType, False, False) Is Nothing Then
            vare.Name = newvn
            log &= "View Created{" & newvn & "}"
        Else
            log &= "View Created{" & vare.Name & "}"
        End If
        ' Scale, detail level and display style are copied on a best-effort basis; errors from
        ' views that reject them are ignored.
        Try
            vare.Scale = v.Scale
        Catch ex As Exception

        End Try
        Try
            vare.DetailLevel = v.DetailLevel
        Catch ex As Exception

        End Try

        Dim vdm As ViewDisplayModel = v.GetViewDisplayModel()
        Try
            ' ElementIds are per document, so a silhouette edge style set in the source is
            ' replaced by the first line style found in toproj rather than carried across.
            Dim lst As ElementId = getLineStyles(Nothing, toproj, False, True, CategoryType.AnalyticalModel).First.Id
            If vdm.SilhouetteEdgesGStyleId.IntegerValue <> -1 Then
                vdm.SilhouetteEdgesGStyleId = lst
            End If

            vare.SetViewDisplayModel(vdm)
        Catch ex As Exception
            log &= "FAILED setting ViewDisplayModel}"
        End Try

        Try
            vare.DisplayStyle = v.DisplayStyle
        Catch ex As Exception

        End Try
        Return vare
    End Function
    ''' <summary>
    ''' Copies the crop shape and crop visibility, writable parameters, sun settings, category
    ''' visibility, background and filters from v to vCopy. Each step after the parameters is
    ''' guarded on its own, so one failure does not stop the rest. The crop shape is applied only
    ''' when the target's manager accepts it as valid.
    ''' </summary>
    Shared Function copyViewProperties(ByRef v As View, ByRef vCopy As View)
        If v.CropBoxActive Then
            Dim bndry As CurveLoop = v.GetCropRegionShapeManager.GetCropShape()(0)
            vCopy.CropBoxActive = v.CropBoxActive
            Dim vCrop As ViewCropRegionShapeManager = vCopy.GetCropRegionShapeManager()
            If vCrop.IsCropRegionShapeValid(bndry) Then
                vCrop.SetCropShape(bndry)
            End If
            vCopy.CropBoxVisible = v.CropBoxVisible
        End If
        copyElementPars(v, vCopy)

        Try
            copySunSettings(v, vCopy)
        Catch ex As Exception
            Debug.Print(ex.Message)
        End Try
        Try
            copyViewCatVis(v, vCopy)
        Catch ex As Exception

        End Try
        Try
            vCopy.SetBackground(v.GetBackground)
        Catch ex As Exception
            Debug.Print(ex.Message)
        End Try

        Try
            copyViewFiltersBetweenProjects(v, vCopy)
        Catch ex As Exception

        End Try


    End Function
    ''' <summary>
    ''' Creates an elevation in p's document, facing mwDir from loc, or reuses the marker of an
    ''' existing elevation named elevname. Returns the ViewSection whose view direction matches
    ''' mwDir within 0.001, or Nothing when p is missing or is a template. One marker index is tried
    ''' first; if that view faces the wrong way, indices 0 to 2 are tried and trans is committed and
    ''' restarted.
    ''' </summary>
    Public Shared Function createElevation(p As View, elevname As String, loc As XYZ, mwDir As XYZ, elevType As String,
                                               viewScale As Double, trans As Transaction, Optional ByRef Log As String = "") As ViewSection
        If p Is Nothing OrElse p.IsTemplate Then Return Nothing
        Dim doc As Document = p.Document
        Dim viewsect As ViewSection = getViewByName(elevname, doc, ViewType.Elevation, True, False)
        Dim viewalreadyexists As Boolean = Not viewsect Is Nothing
        ' The direction is turned into an angle, which is used to rotate a new marker about an
        ' axis built from loc.
        Dim rot As Double = XYZMath.vectorToAngle(mwDir, False, True, False, Nothing, False)
        Dim dir2 As XYZ = angletoVector(rot, False)
        Dim emarker As ElevationMarker
        If viewalreadyexists = False Then
            Dim viewFamilyType As ViewFamilyType = getviewfamilytypes(ViewFamily.Elevation, doc, elevType, True).First
            emarker = ElevationMarker.CreateElevationMarker(doc, viewFamilyType.Id, loc, viewScale)
            Log = Log & "Elevation Marker Created}"
        Else
            emarker = getElevationMarker(viewsect)
            Log = Log & "Existing Elevation Marker Found}"
        End If
        Dim v1 As View = Nothing
        If viewalreadyexists = False Then
            ' The highest index, MaximumViewCount - 1, is tried first. When that index is taken,
            ' no view is created and only the log records it.
            Dim LowIndex As Integer = emarker.MaximumViewCount
            If emarker.IsAvailableIndex(LowIndex - 1) Then
                viewsect = emarker.CreateElevation(doc, p.Id, LowIndex - 1)
            Else
                Log = Log & "Failed creating elevation. Max index not available. Try using a 4 way marker"
            End If


            If rot.nearlyequals(0, 0.00000001) = False Then
                ElementTransformUtils.RotateElement(doc, emarker.Id, myPtAsAxis(loc), rot)
            End If
            ' If the right direction is not perpendicular to mwDir after rotating by rot, the sign
            ' was wrong. Turning by -2*rot brings the marker to -rot.
            If viewsect.RightDirection.isAtRightAngles(mwDir) = False Then
                ElementTransformUtils.RotateElement(doc, emarker.Id, myPtAsAxis(loc), rot * -2)
            End If

            v1 = viewsect

            ' A match here skips the index search below and leaves trans open.
            If v1.ViewDirection.nearlyequals(mwDir, 0.001, False, False, -1) Then Return v1
        End If
        Dim VIDsToDelete As New List(Of ElementId)

        If v1 IsNot Nothing Then VIDsToDelete.Add(v1.Id)
        ' Views at indices 0 to 2 are created in turn. Every view that does not match, plus any
        ' first attempt, is queued and deleted once a match is found. If none matches, the last
        ' one created is returned and nothing is deleted.
        For i As Integer = 0 To 2

            viewsect = emarker.CreateElevation(doc, p.Id, i)
            If viewsect.ViewDirection.nearlyequals(mwDir, 0.001, False, False, -1) Then
                ' An existing elevation found by name keeps its name.
                If viewalreadyexists = False Then
                    viewsect.Name = elevname
                End If

                doc.Delete(VIDsToDelete)
                trans.Commit()
                trans.Start("Tmp View Deleted")
                Exit For
            Else
                VIDsToDelete.Add(viewsect.Id)
            End If
        Next
        Return viewsect
    End Function
    ''' <summary>
    ''' Copies category visibility and overrides from v1 to v2 by matching categories by name in
    ''' v2's document. Categories that can take subcategories, and those without a parent, are
    ''' looked up directly; the rest are found through their parent's name. Any failure in a lookup
    ''' or a set skips just that category.
    ''' </summary>
    Public Shared Function copyViewCatVis(v1 As View, v2 As View) As Boolean
        Dim cats As CategorySet = getAllBuiltinCats(True, v1.Document)
        For Each c As Category In cats
            If c.AllowsVisibilityControl(v1) = False Then Continue For
            Dim newcat As Category = Nothing
            If c.CanAddSubcategory Then
                Try
                    newcat = v2.Document.Settings.Categories(c.Name)
                Catch ex As Exception
                    Continue For
                End Try
            Else
                If c.Parent IsNot Nothing Then
                    Try
                        Debug.Print(c.Parent.Name)
                        Dim parentCat = v2.Document.Settings.Categories(c.Parent.Name)
                        If Not parentCat Is Nothing Then
                            newcat = parentCat.SubCategories.Item(c.Name)
                        Else
                            Debug.Print("hi")
                        End If

                    Catch ex As Exception
                        Debug.Print(ex.Message)
                        Continue For
                    End Try
                Else
                    Try
                        newcat = v2.Document.Settings.Categories(c.Name)
                    Catch ex As Exception
                        Continue For
                    End Try
                End If
            End If
            Try
                If newcat IsNot Nothing Then
                    ' Visibility is set only where v2 allows it, but overrides are copied for
                    ' every overridable category.
                    If v2.IsCategoryOverridable(newcat.Id) Then
                        If newcat.AllowsVisibilityControl(v2) Then
                            newcat.Visible(v2) = c.Visible(v1)
                        End If
                        v2.SetCategoryOverrides(newcat.Id, v1.GetCategoryOverrides(c.Id))

                    End If
                End If
            Catch ex As Exception
                Debug.Print(ex.Message)
            End Try


        Next


    End Function
    ''' <summary>
    ''' Copies parameter values by name from e1 to e2 through GetSetParVal; sheets are handed to
    ''' copySheetPars instead. Read-only parameters, and those named none, parent view, underlay or
    ''' view template in any case, are skipped. A failure on one parameter moves on to the next.
    ''' Returns False when either element is Nothing.
    ''' </summary>
    Public Shared Function copyElementPars(e1 As Element, ByRef e2 As Element) As Boolean
        If e1 Is Nothing Or e2 Is Nothing Then Return False
        Dim vshe = TryCast(e1, ViewSheet)
        If Not vshe Is Nothing Then
            copySheetPars(vshe, TryCast(e2, ViewSheet), "", "", Nothing, Nothing, False, False, False)
            Return True
        End If
        For Each p As Parameter In e1.Parameters
            Try
                If p.IsReadOnly Then Continue For
                Dim name = p.Definition.Name
                If name.ToLower = "none" Then Continue For
                If name.ToLower = "parent view" Then Continue For
                If name.ToLower = "underlay" Then Continue For
                If name.ToLower = "view template" Then Continue For

                Debug.Print(name)

                GetSetParVal(e2, name, GetSetParVal(e1, name, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False), False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
            Catch ex As Exception
                Debug.Print(ex.StackTrace)
            End Try
        Next

        Return True
    End Function
    ''' <summary>
    ''' Copies sun and shadow settings, display style and light intensities. A source view without
    ''' SunAndShadowSettings leaves v2 untouched.
    ''' </summary>
    Public Shared Function copySunSettings(v1 As View, v2 As View) As Boolean
        Dim SS1 = v1.SunAndShadowSettings
        If SS1 Is Nothing Then Return False
        Dim SS2 = v2.SunAndShadowSettings
        SS2.Altitude = SS1.Altitude
        SS2.Azimuth = SS1.Azimuth
        SS2.EndDateAndTime = SS1.EndDateAndTime
        SS2.RelativeToView = SS1.RelativeToView
        SS2.StartDateAndTime = SS1.StartDateAndTime
        SS2.SunAndShadowType = SS1.SunAndShadowType
        SS2.TimeInterval = SS1.TimeInterval
        v2.DisplayStyle = v1.DisplayStyle
        v2.ShadowIntensity = v1.ShadowIntensity
        v2.SunlightIntensity = v1.SunlightIntensity

    End Function

    ''' <summary>
    ''' Writes a section view's type, crop box, origin, directions, far clip offset and flag, scale
    ''' and view type as one comma-separated record. stringToArray splits the result into a
    ''' two-dimensional array on } and on commas. Only views whose runtime type is exactly
    ''' ViewSection are written; any other view gives an empty record string.
    ''' </summary>
    Public Shared Function viewExport(ByVal v As View) As String(,)
        Dim dataStr As String = ""

        Dim lc = 0
        Dim mainString As String = ""
        Dim v1 = v

        Dim t As Transaction = New Transaction(v.Document, "SectionMod")
        ' state is True when no transaction is open. Only then is one started here and rolled back
        ' later; inside a caller's transaction the parameter edits below remain.
        Dim state As Boolean = v.Document.IsModifiable = False

        If state Then t.Start()

        Dim typ As ElementId = v1.GetTypeId

        If typ.IntegerValue > 0 Then
            Dim typname As String = v1.Document.GetElement(typ).Name.ToLower
            If v1.GetType.ToString = "Autodesk.Revit.DB.ViewSection" Then

                Dim ds = v.CropBox


                ' Far clipping is switched on when it reads 0. The offset is then written as 0.2,
                ' while farclipOS keeps the value read before that write.
                Dim frop = GetSetParVal(v1, "Far Clipping", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                If frop = "0" Then GetSetParVal(v1, "Far Clipping", "1", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                Dim farclipOS = GetSetParVal(v1, "Far Clip Offset", "NotSet", False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)
                Dim frofs = GetSetParVal(v1, "Far Clip Offset", 0.2, False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)
                ' If the written offset does not read back as 0.2, the view is not exported and
                ' Nothing is returned.
                If frofs <> "0.2" Then
                    If state Then t.RollBack()
                    Return Nothing
                End If
                ds = v1.CropBox
                dataStr = ""
                dataStr = dataStr & typname & ":" & v1.GetTypeId.ToString & ","
                Dim bb = v1.CropBox
                dataStr = dataStr & strXYZfull(bb.Min, False, False, ",") & "," & strXYZfull(bb.Max, False, False, ",") & ","

                Dim p1 = v1.Origin
                dataStr = dataStr & strXYZfull(p1, False, False, ",") & ","
                Dim rightDirection = v1.RightDirection
                dataStr = dataStr & strXYZfull(rightDirection, False, True, ",") & ","
                Dim viewDirection = v1.ViewDirection
                dataStr = dataStr & strXYZfull(viewDirection, False, True, ",") & ","
                Dim upDirection = v1.UpDirection
                dataStr = dataStr & strXYZfull(upDirection, False, True, ",") & ","

                dataStr = dataStr & unitsNativetoProj(farclipOS, Nothing, True, True, Nothing) & "," & frop & "," & v1.Scale.ToString & ","
                dataStr = dataStr & v1.ViewType.ToString & ","
                ' Each record is the wrapped name followed by its fields, with the trailing comma
                ' trimmed and } as the record terminator.
                mainString = mainString & wrap(v1.Name, True, False, ",") & trimEnd(dataStr, ",") & "}"
                lc = lc + 1
            End If
        End If
        If state = True Then t.RollBack()
        Return stringToArray(mainString, False, "}", ",", -1, -1)

    End Function
    ''' <summary>
    ''' Returns the first element type in localdoc whose name equals ViewType, ignoring case, or
    ''' Nothing when none does. Any kind of element type can match, not only view types.
    ''' </summary>
    Public Shared Function getViewTypebyName(ByVal ViewType As String, ByVal localdoc As Document) As ElementType

        Dim typeFilter As New ElementIsElementTypeFilter


        Dim typeCollector As New FilteredElementCollector(localdoc)
        typeCollector.WherePasses(typeFilter)
        Dim allTypes = typeCollector.ToElements
        ViewType = ViewType.ToLower
        For Each e As Element In allTypes
            If e.Name.ToLower = ViewType Then Return e
        Next

    End Function
    ''' <summary>
    ''' Builds a section in toproj from vExi's crop box, then names it and sets its type. The
    ''' transform keeps BasisY but negates BasisX and BasisZ, which stays right-handed and faces the
    ''' opposite way. The origin moves along the view direction by Min.Z. Returns Nothing when vExi
    ''' is Nothing.
    ''' </summary>
    Public Shared Function createSectLocal(ByVal vName As String, toproj As Document, vExi As View) As ViewSection
        Dim v1 As ViewSection = Nothing
        If vExi Is Nothing Then Return Nothing
        Dim elevBB = vExi.CropBox


        Dim BB As New BoundingBoxXYZ With {.Min = elevBB.Min, .Max = elevBB.Max}
        Dim tf As Transform = Transform.Identity
        tf.Origin = elevBB.Transform.Origin.Add(vExi.ViewDirection.Multiply(elevBB.Min.Z))
        tf.BasisX = elevBB.Transform.BasisX.Negate
        tf.BasisY = elevBB.Transform.BasisY
        tf.BasisZ = elevBB.Transform.BasisZ.Negate
        BB.Transform = tf
        v1 = createSect(BB, toproj)
        v1.Scale = vExi.Scale
        ' When the name is taken, tmp is appended, or tmp1 if that also fails.
        If chkViewExists_Delete(vName, False, Nothing, vExi.ViewType, toproj, False, Nothing, Nothing, Nothing) = False Then
            v1.Name = vName
        Else

            Try
                v1.Name = vName & "tmp"
            Catch ex As Exception
                v1.Name = vName & "tmp1"
            End Try
        End If
        Dim stx1 As ElementType = Nothing
        Try
            ' The type is matched by the source type name. If that fails, the type named Building
            ' Section is tried, and if that also fails the user is told to change it by hand.
            stx1 = getViewTypebyName(myGetElement(vExi.GetTypeId, vExi.Document).Name, toproj)
            v1.ChangeTypeId(stx1.Id)
        Catch ex As Exception
            Try
                v1.ChangeTypeId(getViewTypebyName("Building Section", toproj).Id)
            Catch ex1 As Exception
                MsgBox("Unable to change view type of " & wrap(v1.Name, False, False, ",") & " to " & myGetElement(vExi.GetTypeId, vExi.Document).Name & ". Need to change it manually.")
            End Try
        End Try
        Return v1
    End Function

    ''' <summary>
    ''' Returns a 10 by 10 by 10 box whose transform maps local X to global Y, local Y to global Z
    ''' and local Z to global X. This is a right-handed frame, since Y × Z = X.
    ''' </summary>
    Public Shared Function createBB() As BoundingBoxXYZ
        Dim tBB As New BoundingBoxXYZ

        tBB.Min = New XYZ(0, 0, -10)
        tBB.Max = New XYZ(10, 10, 0)
        Dim T1 As Transform = Transform.Identity
        T1.BasisZ = New XYZ(1, 0, 0)
        T1.BasisY = New XYZ(0, 0, 1)
        T1.BasisX = New XYZ(0, 1, 0)
        tBB.Transform = T1
        Return tBB
    End Function

End Class
