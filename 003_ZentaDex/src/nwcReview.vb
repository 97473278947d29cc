' Revit add-in that opens a clash-review form and then carries out requests from it, passed as one
' delimited string. nwcReview only shows the form. nwcRequestHandler runs inside Revit as an
' external event handler. It reads the string held in its nwcRequest and splits it into a table
' where row 0 carries the command and options and later rows carry clash pairs. It then grows or
' shrinks a section box, builds 3D and plan views per clash and tiles them on new sheets, or
' isolates clash pairs in a sectioned 3D view. The code shares state through globals that
' myDocInit must fill first: MYactiveDoc, MYactiveUIDoc, the Abort flag and the open transaction
' driven by transStart, transStop and transRollBack.
#Region "Namespaces"
Imports System
Imports System.Collections.Generic
Imports System.Threading
Imports Autodesk.Revit
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
#End Region

''' <summary>
''' Manual transaction mode lets the called code open and close its own transactions; the command
''' itself only prepares the document globals and shows the form.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
Public Class nwcReview
    Implements IExternalCommand

#Region "Methods"
    ''' <summary>
    ''' myDocInit and the license check run before the Try, so an exception from either leaves
    ''' Execute directly instead of being turned into a Failed result with a message.
    ''' </summary>
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        Try
            ' Succeeded means only that showNWCform returned without throwing; any clash work runs
            ' later through nwcRequestHandler.
            Command.showNWCform(commandData.Application)
            Return Result.Succeeded

        Catch ex As Exception
            message = ex.Message
            Return Result.Failed

        End Try
    End Function

#End Region

End Class

''' <summary>
''' Revit calls Execute on this handler with a valid UIApplication. It keeps one nwcRequest for its
''' lifetime, and each run reads whatever string was last stored there.
''' </summary>
Public Class nwcRequestHandler
    Implements IExternalEventHandler

    Private m_nwcRequest As nwcRequest

    Public Sub New()
        m_nwcRequest = New nwcRequest
    End Sub

    Public ReadOnly Property nwcRequest() As nwcRequest
        Get
            Return m_nwcRequest
        End Get
    End Property

    ''' <summary>
    ''' Parses the request, removes repeated clash pairs, and switches on the first cell. Every Exit
    ''' Sub inside the Try still runs the Finally block, so WakeUpNWCForm is called on every path,
    ''' including the early exits and failures.
    ''' </summary>
    Public Sub Execute(ByVal app As UIApplication) Implements IExternalEventHandler.Execute
        myDocInit(app)
        Dim doc As Document = MYactiveDoc.doc
        Dim errorStr As String
        ' The request's progress bars, held here so that a failure can close them.
        Dim prgBar As ProgressForm = Nothing, pBar As ProgressForm = Nothing
        Try
            Dim nwcData(,) As String
            ' Rows are split on "}" and cells on "{", giving a rectangular string table whose
            ' unused trailing rows are blank.
            nwcData = Utils.stringToArray(nwcRequest.Take(), False, "}", "{", -1, -1)

            'remove duplicate entries
            For r1 As Integer = 0 To nwcData.GetUpperBound(0)
                For r2 As Integer = r1 + 1 To nwcData.GetUpperBound(0)
                    If Not String.IsNullOrWhiteSpace(nwcData(r2, 0)) Then         'skip blanks at end of list
                        ' Pairs match in either order. If row 1 holds ids 10 and 20 and row 4
                        ' holds 20 and 10, every cell of row 4 is blanked, and the blank first
                        ' cell then excludes it from the count and copy below.
                        If (nwcData(r1, nwcform.id1) = nwcData(r2, nwcform.id1) Or
                            nwcData(r1, nwcform.id1) = nwcData(r2, nwcform.id2)) AndAlso
                            (nwcData(r1, nwcform.id2) = nwcData(r2, nwcform.id2) Or
                            nwcData(r1, nwcform.id2) = nwcData(r2, nwcform.id1)) Then
                            For c As Integer = 0 To (nwcData.GetUpperBound(1))
                                nwcData(r2, c) = ""
                            Next
                        End If
                    End If
                Next
            Next
            ' The upper bound of the trimmed array, counted from the rows left.
            Dim nwcDataCount As Integer = -1
            ' Counting from -1 gives an upper bound, not a length. With three non-blank rows the
            ' count ends at 2, sizing rows 0..2.
            For r1 As Integer = 0 To nwcData.GetUpperBound(0)
                If Not String.IsNullOrWhiteSpace(nwcData(r1, 0)) Then nwcDataCount += 1
            Next
            'make a new  array to cover for decrease in rows
            Dim nwcDataTrimmed(,) As String = New String(nwcDataCount, nwcData.GetUpperBound(1) + 2) {}
            Dim nwcDataIndex As Integer = 0
            ' The trimmed table has two more columns than the input. If every row is blank it has
            ' no rows at all, and reading cell (0,0) below throws, which the outer Catch reports.
            For r1 As Integer = 0 To nwcData.GetUpperBound(0)
                If Not String.IsNullOrWhiteSpace(nwcData(r1, 0)) Then         'skip blanks at end of list
                    For c As Integer = 0 To nwcData.GetUpperBound(1)
                        nwcDataTrimmed(nwcDataIndex, c) = nwcData(r1, c)
                    Next
                    nwcDataIndex += 1
                End If
            Next

            ' Row 0 is the command row: cell (0,0) picks the action, and the other row 0 cells
            ' carry that action's options.
            Select Case nwcDataTrimmed(0, 0)
                Case "Grow"
                    growSectBox.Main()
                Case "Shrink"
                    shrinkSectBox.Main()
                ' viewGen runs the same setup as viewFind without a progress bar, but it stops
                ' after isolating the first clash pair whose elements resolve.
                Case "viewFind", "viewGen"
                    Dim chkAuto As Boolean = False
                    If nwcDataTrimmed(0, 0) = "viewGen" Then
                        chkAuto = True
                    End If

                    Utils.transStart("NWCViewCreation", False)
                    ' Row 0 options: column 2 turns on 3D views, 3 plan views, 4 the text note, 5
                    ' the scale, 6 isolation, 7 colour overrides and 8 the text note type name.
                    ' Column 1 is the title block argument passed to CreateViewSheet further down.
                    Dim dbg As Boolean = CBool(nwcDataTrimmed(0, 2))
                    Dim make2d As Boolean = CBool(nwcDataTrimmed(0, 3))
                    Dim isolateId As Boolean = CBool(nwcDataTrimmed(0, 4))
                    Dim viewScale As String = nwcDataTrimmed(0, 5)
                    Dim crop As Boolean = CBool(nwcDataTrimmed(0, 7))
                    Dim onlyFromNav As Boolean = CBool(nwcDataTrimmed(0, 6))
                    Dim chkNoteType As TextNoteType = getTextNoteTypebyName(nwcDataTrimmed(0, 8))

                    ' With neither view kind enabled there is nothing to build, so the just-opened
                    ' transaction is closed with False before leaving.
                    If Not dbg And Not make2d Then
                        MsgBox("You must enable generation of plan, 3dview, or both.")
                        transStop(False, False, False)
                        Exit Sub
                    End If

                    'get ready for each item review
                    Dim ttlName As String = "ZentaDex-ElementFinder"             'get ready for each element review
                    ' The finder 3D view is created only when no view of that name is reported.
                    ' Both it and getElementAtPoint use it to turn type ids into instances.
                    If Not chkViewExists_Delete(ttlName, False, Nothing, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing) Then
                        CreateView3d(ttlName, MYactiveUIDoc.uidoc, Nothing, Nothing, False, 0, Nothing, True)
                    End If

                    Dim items As New ElementSet                                     'for collecting new elements
                    Dim new2DviewsList As New List(Of View)                        'to hold the new 2d views
                    ' els1 collects the nested or instance elements of the current row and is
                    ' cleared per row. els2 is never cleared, so categories shown in the finder
                    ' view build up across all rows.
                    Dim els1 As New ElementSet                                     'keep as 'persistent variable
                    Dim els2 As New ElementSet                                     'keep as 'persistent variable

                    ' Abort is shared with the progress form. It is reset here and checked after
                    ' each DoEvents so a cancel stops the loop.
                    Abort = False

                    If chkAuto = False Then
                        prgBar = Utils.progressBar(nwcDataTrimmed.GetUpperBound(0), "Generating Views", True)
                    End If

                    ' Starts at 1 because row 0 is the command row.
                    For i As Integer = 1 To nwcDataTrimmed.GetUpperBound(0) 'for each item
                        If chkAuto = False Then
                            prgBar.label.Text = nwcDataTrimmed(i, 0)
                            prgBar.pBar.PerformStep()
                        End If
                        items.Clear()
                        els1.Clear()
                        Dim el1 As Autodesk.Revit.DB.Element = Nothing
                        Dim el2 As Autodesk.Revit.DB.Element = Nothing

                        'new element for each batch
                        'they have to get reused.
                        Try
                            ' GetElement itself does not throw on an unknown id. Only a
                            ' non-numeric id cell fails CInt, and that row is logged and skipped.
                            el1 = MYactiveDoc.doc.GetElement(New ElementId(CInt(nwcDataTrimmed(i, nwcform.id1))))
                            el2 = MYactiveDoc.doc.GetElement(New ElementId(CInt(nwcDataTrimmed(i, nwcform.id2))))
                        Catch
                            errorStr &= "Unable to process " &
                                    nwcDataTrimmed(i, nwcform.cClashName) & ". ID values are invalid. " &
                                    nwcDataTrimmed(i, nwcform.id1) & ":" &
                                    nwcDataTrimmed(i, nwcform.id2) & vbCrLf
                            Continue For
                        End Try

                        ' Both elements are made visible by category in the finder view before
                        ' getElementAtPoint searches it.
                        els2.Insert(el1)
                        els2.Insert(el2)

                        showElementCategory(getViewByName(ttlName, Nothing, ViewType.Undefined, False, False), els2)

                        Dim typ1 As ElementType = Nothing
                        Dim typ2 As ElementType = Nothing
                        Dim instace As Element = Nothing

                        Try
                            ' The clash point is parsed by stripping the axis labels and splitting
                            ' on commas. For example "x:1.5,y:-2,z:10" gives XYZ(1.5, -2, 10),
                            ' read as model feet per the hint logged later.
                            Dim vals() As String = nwcDataTrimmed(i, nwcform.cClashPoint).Replace("x:", "").Replace("y:", "").Replace("z:", "").Split(CChar(","))
                            Dim tmpxyz As XYZ = New XYZ(CDbl(vals(0)), CDbl(vals(1)), CDbl(vals(2)))

                            Dim type1Instance As Element = Nothing
                            Try
                                ' CType to ElementType throws for an instance, so instances go
                                ' straight into els1 through the Catch. Only type ids are resolved
                                ' to an instance at the clash point.
                                typ1 = CType(el1, ElementType)
                                el1 = getElementAtPoint(getViewByName(ttlName, Nothing, ViewType.Undefined, False, False),
                                                        tmpxyz,
                                                        1, typ1,
                                                        instace, Nothing
                                                        )
                                ' An instance returned through instace is kept in els1 and
                                ' remembered as type1Instance so it can be handed to the second
                                ' lookup.
                                If Not instace Is Nothing Then
                                    els1.Insert(instace)
                                    type1Instance = instace
                                    instace = Nothing
                                End If
                            Catch ex As Exception
                                els1.Insert(el1)
                            End Try

                            Try
                                ' The second lookup works the same way, but it also passes the
                                ' instance found for the first element.
                                typ2 = CType(el2, ElementType)
                                el2 = getElementAtPoint(getViewByName(ttlName, Nothing, ViewType.Undefined, False, False),
                                                        tmpxyz,
                                                        1, typ2,
                                                        instace, type1Instance
                                                        )
                                If Not instace Is Nothing Then
                                    els1.Insert(instace)
                                End If
                                instace = Nothing
                            Catch ex As Exception
                                els1.Insert(el2)
                            End Try

                            ' Either element is still Nothing when a lookup found nothing or the
                            ' id did not exist. The row is logged and no view is made for it.
                            If el1 Is Nothing Or el2 Is Nothing Then
                                errorStr &= "Items both " & wrap("Type", False, False, ",") & " items." &
                                        nwcDataTrimmed(i, nwcform.cClashName) & " - " &
                                        nwcDataTrimmed(i, nwcform.id1) & ":" & nwcDataTrimmed(i, nwcform.id2) & vbCrLf
                                Continue For
                            End If

                        Catch ex As Exception
                            ' Without a readable clash point a missing element or a type id is left
                            ' unresolved: that row is logged and skipped, instances go on as their own
                            ' items.
                            If el1 Is Nothing Or el2 Is Nothing Or TypeOf el1 Is ElementType Or TypeOf el2 Is ElementType Then
                                errorStr &= "Unable to process " &
                                        nwcDataTrimmed(i, nwcform.cClashName) & ". " & ex.Message & " " &
                                        nwcDataTrimmed(i, nwcform.id1) & ":" &
                                        nwcDataTrimmed(i, nwcform.id2) & vbCrLf
                                Continue For
                            End If
                            els1.Insert(el1)
                            els1.Insert(el2)
                        End Try


                        ' items holds the two resolved clash elements, while els1 holds the nested
                        ' or instance elements used for overrides and isolation.
                        items.Insert(el1)
                        items.Insert(el2)
                        'item names need to be loaded separate to the new clash tables objects

                        nwcDataTrimmed(i, nwcform.type2 + 1) = el1.Id.ToString                'used for isolating overriding instance items
                        nwcDataTrimmed(i, nwcform.type2 + 2) = el2.Id.ToString                'used for isolating overriding instance items

                        Dim tmpName As String
                        Dim tmpName2 As String
                        If Not items.IsEmpty Then                                       'if any items are found,
                            ' viewGen closes the transaction without committing it, then isolates
                            ' and boxes this first pair in 3D and ends the request.
                            If nwcDataTrimmed(0, 0) = "viewGen" Then
                                'prepare 3D view for element isolation.
                                transStop(False, False, False)
                                Isolate3d.boxItemsin3d(items,
                                                       onlyFromNav, els1, True,
                                                       0.1, False, True, Nothing
                                                       )

                                Exit Sub
                            End If

                            If dbg Then
                                ' Names are made in both id orders because duplicate removal
                                ' treats a pair as unordered. A view made for 10:20 therefore also
                                ' blocks a new one for 20:10.
                                tmpName = "nwc3d" & makeName(nwcDataTrimmed, i, False)
                                tmpName2 = "nwc3d" & makeName(nwcDataTrimmed, i, True)
                                If (chkViewExists_Delete(tmpName, False, Nothing, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing) Or
                                    chkViewExists_Delete(tmpName2, False, Nothing, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing)) _
                                    Then
                                    errorStr &= "View " & wrap(tmpName, False, False, ",") & " or " & wrap(tmpName2, False, False, ",") & " already exists. Not recreating." & vbCrLf
                                    ' Continue For also skips the plan view for this row, not only
                                    ' the 3D view.
                                    Continue For

                                End If

                                ' genView returns the new view. Each one goes into new2DviewsList
                                ' and is later placed on a sheet.
                                new2DviewsList.Add(
                                    genView(items, nwcDataTrimmed,
                                            tmpName, False, addnote:=isolateId, scale:=viewScale, note:=makeNote(nwcDataTrimmed, i),
                                            isolate:=onlyFromNav, override:=crop, txtNoteType:=chkNoteType, nestedEls:=els1
                                            )
                                    )
                            End If
                            If make2d Then
                                tmpName = "nwcPlan" & makeName(nwcDataTrimmed, i, False)
                                tmpName2 = "nwcPlan" & makeName(nwcDataTrimmed, i, True)
                                If (chkViewExists_Delete(tmpName, False, Nothing, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing) Or
                                    chkViewExists_Delete(tmpName2, False, Nothing, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing)) _
                                    Then
                                    errorStr &= "View " & wrap(tmpName, False, False, ",") & " or " & wrap(tmpName2, False, False, ",") & " already exists. Not recreating." & vbCrLf
                                    Continue For

                                End If
                                ' Plan views are checked and named the same way with the "nwcPlan"
                                ' prefix.
                                new2DviewsList.Add(
                                    genView(items, nwcDataTrimmed,
                                            tmpName, True, addnote:=isolateId, scale:=viewScale, note:=makeNote(nwcDataTrimmed, i),
                                            isolate:=onlyFromNav, override:=crop, txtNoteType:=chkNoteType, nestedEls:=els1
                                            )
                                    )
                            End If
                        Else                                                            'if no items are found,
                            errorStr &= "Items not found in this file." &
                                    nwcDataTrimmed(i, nwcform.id1) & ":" &
                                    nwcDataTrimmed(i, nwcform.id2) & vbCrLf
                        End If
                        ' DoEvents lets the progress form repaint and handle its cancel button,
                        ' which sets Abort.
                        Application.DoEvents()
                        If Abort Then
                            prgBar.Dispose()
                            transStop(False, False, False)
                            Exit Sub
                        End If
                    Next

                    ' Closing with True keeps the created views. The abandon paths pass False.
                    transStop(True, False, False)
                    If chkAuto = False Then
                        prgBar.Dispose()
                    End If

                    ' An empty list means every row was skipped. The collected reasons are shown
                    ' with setup hints, and no sheets are made.
                    If new2DviewsList.Count = 0 Then
                        errorStr &= "No valid items selected. This may be due to Navisworks reporting TypeId values." & vbCrLf
                        errorStr &= "Also ensure that Navisworks is set to export values to 8 decimal places and the output units are Feet." & vbCrLf
                        errorLog(errorStr, "Errors for this file.", True, False, 0, Nothing, Nothing)
                        Exit Sub
                    End If

                    'Transaction Start
                    Utils.transStart("ZentaDex", False)

                    'The assumption is that all these new views are on the same design scale
                    'and the viewport label will be in the same place on each view.
                    Dim ptSize(new2DviewsList.Count - 1, 1) As String     '(total views,2)

                    ' The measuring sheet is named per Revit user, so users sharing a model work
                    ' on different temporary sheet names.
                    Dim tmpTk As String = "nwctmp" & "-" & MYactiveApp.app.Username
                    Dim nwctmpSheet As ViewSheet                                            'create temporary view to hold and get size data
                    If Not chkViewExists_Delete("nwcSheet" & tmpTk, False, Nothing, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing) Then
                        nwctmpSheet = CreateViewSheet("nwcSheet" & tmpTk, nwcDataTrimmed(0, 1), True, False, False)
                    Else
                        nwctmpSheet = CType(getViewByName("nwcSheet" & tmpTk, Nothing, ViewType.Undefined, False, False), ViewSheet)
                    End If
                    ' A null sheet here means no title block could be used. Without one the sheet
                    ' size cannot be read, so the transaction is abandoned.
                    If nwctmpSheet Is Nothing Then
                        MsgBox("No valid title Block is available. Correct and try again.")
                        transStop(False, False, False)
                        Exit Sub
                    End If
                    Dim nwctmpSheet_TBlock As FamilyInstance = getTblockFamily(nwctmpSheet, False)

                    'Add each view to the sheet and gather the 3d outline bounding box values.
                    'after the loop we will determine the largest bounding.
                    'when that is done , we can generate new sheets to hold the views
                    Dim counter As Integer = 0
                    ' Each view's outline width (index 0) and height (index 1) gets 0.02 added as
                    ' spacing. Row n of ptSize matches new2DviewsList(n).
                    For Each v As View In new2DviewsList
                        ptSize(counter, 0) = CStr(XYZMath.boundingBoxSide(v.Outline, 0) + 0.02)
                        ptSize(counter, 1) = CStr(XYZMath.boundingBoxSide(v.Outline, 1) + 0.02)
                        counter += 1
                    Next

                    'Determine sheet size
                    Dim sheetWidth As Double = nwctmpSheet_TBlock.Parameter(BuiltInParameter.SHEET_WIDTH).AsDouble
                    Dim sheetHeight As Double = nwctmpSheet_TBlock.Parameter(BuiltInParameter.SHEET_HEIGHT).AsDouble
                    ' The sheet sizes are already copied into Doubles and the outlines into
                    ' ptSize, so rolling back to remove the temporary sheet loses nothing needed
                    ' later.
                    transRollBack(True)         'delete temporary view which held titleblock


                    Dim numViews As Integer = 0
                    ' numViews is 2 when each clash gets both a 3D and a plan view and 1
                    ' otherwise. The earlier check means the final branch is never reached.
                    If make2d And dbg Then
                        numViews = 2
                    ElseIf make2d Or dbg Then
                        numViews = 1
                    Else
                        numViews = 1
                    End If

                    ' Views are packed into 90% of the sheet with a side margin of 5% of its
                    ' width. For a 3 ft wide sheet that is 2.7 ft of width and a 0.15 ft margin.
                    ' The returned rows give x in column 2, y in 3, page in 4, top margin in 6 and
                    ' sheet number in 7.
                    ptSize = Utils.arrayItemsToPages(ptSize, sheetWidth * 0.9, sheetHeight * 0.9, (sheetWidth * 0.05), 0, numViews)
                    Dim sheetCnt As Integer = CInt(ptSize(0, 7))
                    Dim pages As Integer = CInt(ptSize(0, 4))
                    Dim topMargin As Double = CDbl(ptSize(0, 6))

                    ' A new transaction holds the real sheets, since the rollback above ended the
                    ' previous one.
                    Utils.transStart("ZentaDex", False)

                    'new fresh sheet
                    Dim newSheet As ViewSheet = CreateViewSheet("nwcSheet" & sheetCnt.ToString, nwcDataTrimmed(0, 1), True, False, False)
                    errorStr &= "Created Sheet: " & newSheet.Name & vbCrLf
                    Dim tmpsheet_tblock As FamilyInstance = getTblockFamily(newSheet, False)

                    'Used to place tailblock position to OriPoint
                    Dim viewOriPt As XYZ = XYZMath.FindOriPoint(tmpsheet_tblock.BoundingBox(newSheet), 7)
                    ' The same 5% side margin used for packing is applied again when computing
                    ' each viewport point.
                    Dim viewMargin As Double = sheetWidth * 0.05


                    pBar = Utils.progressBar(ptSize.GetUpperBound(0), "Placing Views on sheets", True)

                    ' The loop indexes new2DviewsList with the ptSize row, relying on
                    ' arrayItemsToPages keeping one row per view in the original order.
                    For i As Integer = 0 To ptSize.GetUpperBound(0)
                        pBar.label.Text = "Sheet " & newSheet.Name &
                                    ": Placing View " & new2DviewsList(i).Name
                        pBar.pBar.PerformStep()
                        ' These comparisons mix Integer and String, so the cells are converted
                        ' implicitly. The top margin is refreshed whenever the page number
                        ' changes.
                        If pages <> ptSize(i, 4) Then
                            pages = CInt(ptSize(i, 4))
                            topMargin = CDbl(ptSize(i, 6))

                        End If
                        ' A new sheet is added by raising the counter by one. This assumes sheet
                        ' numbers in column 7 rise in steps of one from row to row.
                        If sheetCnt <> ptSize(i, 7) Then
                            sheetCnt += 1
                            newSheet = CreateViewSheet("nwcSheet" & sheetCnt.ToString, nwcDataTrimmed(0, 1), True, False, False)
                            errorStr &= "Created Sheet: " & newSheet.Name & vbCrLf
                            tmpsheet_tblock = getTblockFamily(newSheet, False)
                            viewOriPt = XYZMath.FindOriPoint(tmpsheet_tblock.BoundingBox(newSheet), 7)
                        End If
                        Dim tmpView As View = new2DviewsList(i)
                        ' For example, with x = 0.4, y = 0.3, margin 0.15, topMargin 0.1 and a
                        ' title block reference Y of 2.0, the target point is (0.55, 2.05, 0).
                        Dim vpt As XYZ = New XYZ(CDbl(ptSize(i, 2)) + viewMargin,
                                            viewOriPt.Y + CDbl(ptSize(i, 3)) - viewMargin - topMargin,
                                            0
                                            )
                        Dim tmpVp As Viewport = Viewport.Create(MYactiveDoc.doc, newSheet.Id, tmpView.Id, vpt)
                        errorStr &= "      Place View: " & tmpView.Name & vbCrLf
                        Dim vportBbox As XYZ = XYZMath.FindOriPoint(tmpVp.BoundingBox(newSheet), 1)
                        ' The viewport is first created at vpt and then moved by the gap between
                        ' vpt and the reference corner of its own box, so that corner lands on
                        ' vpt.
                        tmpVp.Location.Move(vpt.Subtract(vportBbox))

                        Application.DoEvents()

                        If Abort Then
                            pBar.Dispose()
                            transStop(False, False, False)
                            Exit Sub
                        End If
                    Next
                    transStop(True, False, False)
                    pBar.Dispose()
                    ' The last sheet created is opened, and the log lists every sheet and placed
                    ' view.
                    MYactiveUIDoc.uidoc.ActiveView = newSheet
                    errorLog(errorStr, "View creation Report", True, False, 0, Nothing, Nothing)
                Case "viewBox"
                    Dim tmpSS As New ElementSet
                    ' tmpSS is never cleared, so each row adds its pair and boxes every element
                    ' gathered so far. Cell (0,1) is the isolation flag here.
                    For row As Integer = 1 To nwcDataTrimmed.GetUpperBound(0) 'for each item
                        If Not String.IsNullOrEmpty(nwcDataTrimmed(row, 0)) Then
                            tmpSS.Insert(MYactiveDoc.doc.GetElement(New ElementId(CInt(nwcDataTrimmed(row, nwcform.id1)))))
                            tmpSS.Insert(MYactiveDoc.doc.GetElement(New ElementId(CInt(nwcDataTrimmed(row, nwcform.id2)))))
                            If Not tmpSS.IsEmpty Then
                                'isolate and section box them.
                                Isolate3d.boxItemsin3d(tmpSS, CBool(nwcDataTrimmed(0, 1)), Nothing, True, 0.1, False, True, Nothing)
                            Else
                                errorStr &= "Items not found in this file." &
                                    nwcDataTrimmed(row, nwcform.id1) & ":" &
                                    nwcDataTrimmed(row, nwcform.id2) & vbCrLf
                            End If
                        End If
                    Next
                    errorLog(errorStr, "Errors for this file.", True, False, 0, Nothing, Nothing)
                Case Else
                    Dim tmpSS As New ElementSet
                    ' This branch starts at row 0, so the first row is read as a clash pair as
                    ' well, and tmpSS builds up across rows in the same way.
                    For ele As Integer = 0 To nwcDataTrimmed.GetUpperBound(0) 'for each item
                        If Not String.IsNullOrEmpty(nwcDataTrimmed(ele, 0)) Then
                            tmpSS.Insert(MYactiveDoc.doc.GetElement(New ElementId(CInt(nwcDataTrimmed(ele, nwcform.id1)))))
                            tmpSS.Insert(MYactiveDoc.doc.GetElement(New ElementId(CInt(nwcDataTrimmed(ele, nwcform.id2)))))
                            If Not tmpSS.IsEmpty Then
                                'isolate and section box them.
                                Isolate3d.boxItemsin3d(tmpSS, False, Nothing, True, 0.1, False, True, Nothing)
                            Else
                                errorStr &= "Items not found in this file." &
                                    nwcDataTrimmed(ele, nwcform.id1) & ":" &
                                    nwcDataTrimmed(ele, nwcform.id2) & vbCrLf
                            End If
                        End If
                    Next
                    errorLog(errorStr, "Errors for this file.", True, False, 0, Nothing, Nothing)
            End Select
        Catch ex As Exception
            ' What the request had started is undone and its progress bars closed.
            transRollBack(True)
            If prgBar IsNot Nothing Then prgBar.Dispose()
            If pBar IsNot Nothing Then pBar.Dispose()
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        Finally
            ' Runs after success, early exit or failure, so the form is woken after every request.
            Command.WakeUpNWCForm()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a view name from the clash name and both ids. For example, "Clash1" with ids 100 and
    ''' 200 gives "Clash1-ID1-100-ID2-200", and with swap "Clash1-ID1-200-ID2-100".
    ''' </summary>
    Public Shared Function makeName(vals(,) As String, row As Integer, swap As Boolean) _
    As String
        Dim tmpstr As String
        Dim tmSplit() As String = vals(row, nwcform.cDateFound).Split(CChar(" "),
                        CChar(vbCr),
                        CChar(vbCr),
                        CChar(vbLf))
        If swap Then
            tmpstr = vals(row, 0) & "-ID1-" & vals(row, nwcform.id2) & "-ID2-" & vals(row, nwcform.id1)
        Else
            tmpstr = vals(row, 0) & "-ID1-" & vals(row, nwcform.id1) & "-ID2-" & vals(row, nwcform.id2)
        End If

        ' vbNewLine is replaced first so a CR LF pair becomes one dash rather than two. Colons and
        ' slashes also become dashes.
        tmpstr = tmpstr.Replace(vbNewLine, "-").Replace(vbCr, "-").Replace(vbLf, "-").Replace(":", "-").Replace("/", "-")

        Return tmpstr
    End Function

    ''' <summary>
    ''' Builds the multi-line note text: clash name and status, description, then each element's id
    ''' with its layer, name and type, then the resolved ids stored in the two extra columns.
    ''' </summary>
    Public Shared Function makeNote(vals(,) As String, row As Integer) _
    As String
        Dim tmpstr As String
        tmpstr = vals(row, 0) & " : " & vals(row, nwcform.cStat) & vbCrLf
        tmpstr &= vals(row, nwcform.cDesc) & vbCrLf
        tmpstr &= vals(row, nwcform.id1) & vbCrLf
        tmpstr &= vals(row, nwcform.lay1) & ", " &
            vals(row, nwcform.name1) & ", " &
            vals(row, nwcform.type1) & vbCrLf
        tmpstr &= vals(row, nwcform.id2) & vbCrLf
        tmpstr &= vals(row, nwcform.lay2) & ", " &
            vals(row, nwcform.name2) & ", " &
            vals(row, nwcform.type2) & vbCrLf
        tmpstr &= "Instace Items: " & vals(row, nwcform.type2 + 1) & ";" & vals(row, nwcform.type2 + 2)

        Return tmpstr
    End Function

    'this will be based on planView
    'it will generate a 3d view or a plan view from the clash file
    Public Shared Function genView(ss As ElementSet, vals(,) As String, viewName As String, planView As Boolean,
                                addnote As Boolean, scale As String, note As String,
                                isolate As Boolean, override As Boolean,
                                txtNoteType As TextNoteType, nestedEls As ElementSet
                               ) As View
        Dim newView As View
        'instantiate new element set. Start by adding in the current items

        Dim maxPt As XYZ
        Dim minPt As XYZ

        Dim newElement As Boolean = True
        ' Merges the bounding boxes of all elements in ss that have one. The first such box seeds
        ' min and max, and chkMaxMinPts widens them for each later box.
        For Each el As Element In ss
            Dim tmpbb As BoundingBoxXYZ = el.BoundingBox(Nothing)
            If Not tmpbb Is Nothing Then
                If newElement Then
                    newElement = False
                    minPt = tmpbb.Min
                    maxPt = tmpbb.Max
                Else
                    Utils.chkMaxMinPts(minPt, maxPt, tmpbb.Min, tmpbb.Max)
                End If
            End If
        Next

        ' The merged box is grown before it is used to make the view, so the clashing elements do
        ' not sit on its edges.
        growBox(minPt, maxPt, 0.1, True, True, 10, 1)
        Dim viewBbox As New BoundingBoxXYZ
        viewBbox.Min = minPt
        viewBbox.Max = maxPt

        ' A 3D view is cropped to the clash elements at once, and a plan view takes the merged box
        ' as its extent.
        If Not planView Then
            newView = CreateView3d(viewName, MYactiveUIDoc.uidoc, minPt, maxPt, False, CDbl(scale), Nothing, True)
            newView.CropBox = cropToItems(ss, newView)
        Else
            newView = CreateViewPlan(viewName, viewBbox, ss, CDbl(scale), True)
        End If

        ' Red and blue are the two colours handed to overrideElements, together with the Solid
        ' line pattern.
        Dim colors(1) As Color
        colors(0) = New Color(255, 0, 0)
        colors(1) = New Color(0, 0, 255)
        Dim lps As LinePatternElement = getLinePatternElementByName("Solid", MYactiveDoc.doc, Nothing, False)

        'override all other items
        If override Then
            ' Overrides apply to the nested elements passed in as els1, not to the clash pair
            ' itself.
            overrideElements(newView, nestedEls, colors, lps, 8)
        End If

        ' flItems is a copy of ss, so the nested elements and the note below are not added to
        ' the caller's items set.
        Dim flItems As ElementSet = New ElementSet
        For Each el As Element In ss
            flItems.Insert(el)
        Next

        For Each el As Element In nestedEls
            flItems.Insert(el)
        Next

        If isolate Then
            isolateElements(newView, flItems)
        End If
        showElementCategory(newView, flItems)

        If addnote Then
            ' The crop box corner at min X and max Y is in crop-box coordinates. Its transform
            ' maps it to model space, which puts the note at the top left of the crop region.
            Dim tmpTrans As Transform = newView.CropBox.Transform      'placing the note in the outtop left corner of crop regions
            Dim tmpTrans2 As XYZ = New XYZ(newView.CropBox.Min.X, newView.CropBox.Max.Y, 0)
            Dim newPt As XYZ = tmpTrans.OfPoint(tmpTrans2)
            Dim tmNote As TextNote = placeNote(note, 7, newView, False, newPt, "Location for note", txtNoteType)
            flItems.Insert(tmNote)
        End If

        'sectionbox view
        If Not planView Then
            ' The 3D crop is redone from flItems, so the nested elements and the note also fall
            ' inside it.
            newView.CropBoxActive = True
            newView.CropBoxVisible = True
            newView.CropBox = cropToItems(flItems, newView)

            hideSectionBoxes(newView)
        End If

        Try
            ' Turns the temporary isolation into permanent hiding. A failure is ignored, so the
            ' view is returned either way.
            newView.ConvertTemporaryHideIsolateToPermanent()

        Catch ex As Exception
        End Try
        Return newView

    End Function

    ''' <summary>
    ''' Revit uses this name to identify the handler.
    ''' </summary>
    Public Function GetName() As String Implements IExternalEventHandler.GetName
        Return "ZentaDex NWC ID request Handler"
    End Function

End Class

''' <summary>
''' Holds the pending request string between the form and nwcRequestHandler.Execute.
''' </summary>
Public Class nwcRequest
    Private m_nwcRequest As String

    ' Constructor
    Public Sub New()
        ' Until make is called, Take returns this placeholder, which parses into a single-cell
        ' table that falls to the Case Else branch.
        m_nwcRequest = "mystring"
    End Sub

    ' public interface 
    Public Function Take() As String
        ' Exchanging the field with its own value returns the current string and leaves it stored,
        ' so the same request can be taken again.
        Return Interlocked.Exchange(Of String)(m_nwcRequest, m_nwcRequest)
    End Function

    ''' <summary>
    ''' Stores the new request. The following exchange writes back the same value, so the field
    ''' holds nwcRequest afterwards.
    ''' </summary>
    Public Sub make(nwcRequest As String)
        m_nwcRequest = nwcRequest
        Interlocked.Exchange(Of String)(m_nwcRequest, m_nwcRequest)
    End Sub

End Class
