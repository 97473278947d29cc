' Revit external command that estimates each room's length and width from its boundary, writes
' them into three shared room parameters, and can then tag the rooms. Execute stores the UI
' document and application in shared fields, and RunMain then shows a dialog whose pressed button
' chooses the action: size all rooms, size rooms picked one by one, enter sizes by picking wall
' faces, toggle a per-room opt-out flag, or list a room's parameters. fa does the sizing in its
' own transaction after setupParamsSize has bound the parameters to Rooms. Rooms whose opt-out
' flag reads "True" are skipped unless the caller overrides this, so values entered by picking
' faces survive later bulk runs.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.Exceptions
Imports Microsoft.VisualBasic

''' <summary>
''' Manual transaction mode means Revit opens no transaction for this command, so every model change
''' here must sit between transStart and transStop.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Journaling(JournalingMode.NoCommandData)>
Public Class roomSizes
    Implements IExternalCommand
    ''' <summary>
    ''' Shared so that the Shared picking helpers pickRoom and pickfaceasline can reach the
    ''' selection without an instance.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Application
    Public Shared commandData As ExternalCommandData
    Public fdoc As Document
    ''' <summary>
    ''' Names of the project parameters read and written on rooms: width, length, and the opt-out
    ''' flag that makes bulk sizing skip a room.
    ''' </summary>
    Dim parW As String = "RoomWidth_ZentaDex"
    Dim parL As String = "RoomLength_ZentaDex"
    Dim parIgn As String = "DisableRmSizeUpdate_ZentaDex"

    Public Function Execute(ByVal commandData As ExternalCommandData,
                                    ByRef message As String,
                                    ByVal elements As ElementSet) As Result _
                             Implements IExternalCommand.Execute
        ' These shared fields must be set before RunMain, because every picking helper reads mdoc.
        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()


        RunMain()
        ' No Return is written, so Revit receives the default Result value, which is Succeeded.
        transStop(True, False, False)
    End Function
    ''' <summary>
    ''' Sizes each room from its finish-face boundary: the length is the longest straight run found,
    ''' and the width is the next shorter run whose product with the length is close to the room
    ''' area.
    ''' </summary>
    Public Sub fa(rooms As IList(Of Element), Optional overrideIgnore As Boolean = False)
        If rooms.Count = 0 Then
            MsgBox("Place some rooms before using this command.")
            Exit Sub
        End If
        ' Stops without writing anything if the parameters are missing and the user declines to
        ' add them.
        If Not setupParamsSize() Then Exit Sub

        Dim fam As Family = loadZentaDexFamily("Room Tag-WithSizes", Nothing, Nothing, Nothing, Nothing, False, True, Nothing, Nothing, False, True)
        transStart("RoomSizes", False)

        Dim iCountNotFilled As Integer = 0

        For Each rm As Room In rooms
            ' Only get data from rooms that that are placed properly.
            If rm.myParameter(parIgn).AsString = "True" And Not overrideIgnore Then
                iCountNotFilled += 1
                Continue For
            End If
            ' Finish location measures to the wall faces the occupant sees, not to wall
            ' centrelines or cores.
            Dim _opt As New SpatialElementBoundaryOptions()
            _opt.SpatialElementBoundaryLocation = SpatialElementBoundaryLocation.Finish

            ' Unplaced or unenclosed rooms have no boundary and are counted as ignored in the
            ' final message.
            If rm.GetBoundarySegments(_opt) Is Nothing Then
                iCountNotFilled += 1
                Continue For
            End If
            Dim iSegs As Integer = rm.GetBoundarySegments(_opt).Count
            If iSegs = 0 Then
                iCountNotFilled += 1
                Continue For
            End If

            ' sldMain maps each direction angle, formatted to six decimals so that near-equal
            ' directions share a key, to the longest continuous run of boundary length in that
            ' direction.
            Dim sldMain As New SortedList(Of String, Double)
            Dim strPrevAngle As String = ""
            Dim strMainAng As String = Nothing
            Dim dblMainLength As Double = -9999
            Dim dblNonContinousLength As Double = 0
            Dim boolHasUnexpectedBreak As Boolean = False
            ' Each outer entry is one boundary loop and each inner entry is one segment; the
            ' running state carries over from one loop to the next.
            For seg = 0 To iSegs - 1
                Dim iSub As Integer = rm.GetBoundarySegments(_opt)(seg).Count
                Dim segList As IList(Of IList(Of BoundarySegment)) = rm.GetBoundarySegments(_opt)

                For idx1 = 0 To iSub - 1
                    Dim l As Line = TryCast(segList(seg)(idx1).GetCurve(), Line)
                    If Not l Is Nothing Then
                        Dim LineDirVect As XYZ = l.Direction
                        ' strMainAng is the angle of the first straight segment, and dblMainLength
                        ' collects the run that opens the loop at that angle until another angle
                        ' appears.
                        Dim angleStr As String = FormatNumber(vectorToAngle(LineDirVect, False, False, False, Nothing, False), 6)
                        If strMainAng Is Nothing Then
                            strMainAng = angleStr
                        End If
                        Dim wlen As Double = l.ApproximateLength()
                        If dblMainLength = -9999 Then
                            dblMainLength = wlen
                        End If
                        ' A new angle starts a fresh run; any angle other than the main one sets
                        ' boolHasUnexpectedBreak, which freezes dblMainLength.
                        If Not sldMain.ContainsKey(angleStr) Then
                            sldMain.Add(angleStr, wlen)
                            dblNonContinousLength = wlen
                            If Not angleStr = strMainAng Then
                                boolHasUnexpectedBreak = True
                            End If
                        Else
                            ' Consecutive collinear segments, such as a wall split by a room
                            ' separator, add up into one run, and the stored maximum grows with
                            ' it.
                            If strPrevAngle = angleStr Then
                                dblNonContinousLength += wlen
                                If dblNonContinousLength > sldMain(angleStr) Then
                                    sldMain(angleStr) = dblNonContinousLength
                                End If
                            Else
                                ' The same angle after a different one starts a new run and keeps
                                ' whichever of the old or new run is longer.
                                If wlen > sldMain(angleStr) Then
                                    sldMain(angleStr) = wlen
                                End If
                                dblNonContinousLength = wlen
                            End If
                            If Not angleStr = strMainAng Then
                                boolHasUnexpectedBreak = True
                            Else
                                If Not boolHasUnexpectedBreak Then
                                    dblMainLength += wlen
                                End If
                            End If
                        End If
                        strPrevAngle = angleStr
                    Else
                        'don't deal with arcs for room divisions

                    End If
                Next
            Next

            ' If the loop ends in the main direction, the closing run and the opening run are one
            ' wall cut at the loop start, so their sum is used. Example: runs of 2 at the start
            ' and 3 at the end give 5.
            If strMainAng IsNot Nothing AndAlso strMainAng = strPrevAngle Then
                sldMain(strMainAng) = Math.Max(sldMain(strMainAng), dblNonContinousLength + dblMainLength)
            End If
            Dim sldReverse As New SortedList(Of Double, Double)

            sldReverse.Reverse()

            ' The map is inverted to rounded length → angle, so the list sorts by length
            ' ascending; equal rounded lengths keep only the first angle seen.
            For idx = 0 To sldMain.Count - 1
                Dim rounded As Double = Math.Round(sldMain.Values(idx), 2)
                Dim angleStr As Double = sldMain.Keys(idx)
                If Not sldReverse.ContainsKey(rounded) Then
                    sldReverse.Add(rounded, angleStr)
                End If
            Next
            ' Index of the largest length, which becomes the room length; it is -1 when the
            ' boundary had no straight segments.
            Dim intLengthPlete As Integer = sldReverse.Count - 1

            If intLengthPlete >= 0 Then
                GetSetParVal(rm, parL, sldReverse.Keys(intLengthPlete), False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)
            End If
            ' Width is reset to 0 first so that a room where no candidate fits does not keep a
            ' stale width.
            GetSetParVal(rm, parW, 0, False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)

            ' Candidates are tried from the next longest downward, and the first whose product
            ' with the length is within 30% of Room.Area wins. Example: length 5 with candidates 4
            ' and 3 and area 15: 5×4=20 gives 0.33 and is rejected, while 5×3=15 gives 0 and
            ' becomes the width.
            For idx = intLengthPlete - 1 To 0 Step -1
                Dim intWidthPot As Double = sldReverse.Keys(intLengthPlete) * sldReverse.Keys(idx)
                Dim intAct As Double = rm.Area
                ' With a zero area the ratio is infinite or NaN, the test fails, and the width
                ' stays 0.
                If Math.Abs((Math.Abs(intWidthPot - intAct)) / intAct) < 0.3 Then
                    GetSetParVal(rm, parW, sldReverse.Keys(idx), False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)
                    Exit For
                End If
            Next

        Next

        ' The tag family may fail to load, and in that case tagging is not offered.
        If Not fam Is Nothing Then
            If MsgBox("Tag Rooms?", vbYesNo) = vbYes Then
                Dim doc As Document = rooms.First.Document

                Dim v As View = setActiveView(Nothing, Nothing)
                Dim sy As FamilySymbol = TryCast(fam.Symbols.First.myGetElement(Nothing), FamilySymbol)
                ' Only tags of the loaded type that are attached to one of these rooms in the
                ' active view are collected.
                Dim fins As List(Of IndependentTag) = tagView.getTagsinView(v).Where(Function(t) t.GetTypeId.Equals(sy.Id) AndAlso
                                                                                        rooms.Any(Function(r) t.GetTaggedLocalElementIds.Contains(r.Id))).ToList

                'create a list of tag elementIDs that we can delete
                Dim del As New List(Of ElementId)
                For Each fin As IndependentTag In fins
                    del.Add(fin.Id)
                Next
                ' Existing tags of this type on these rooms are removed first so rerunning does not
                ' stack tags; other rooms keep theirs.
                doc.Delete(del)

                For Each rm As Room In rooms
                    ' One new tag per room is placed at the centre of the room's bounding box in
                    ' the active view.
                    Dim tg As IndependentTag = IndependentTag.Create(doc, sy.Id, v.Id, New Reference(rm), False, TagOrientation.Horizontal, myMidPoint(rm.BoundingBox(v)))
                Next

            End If
        End If

        transStop(True, False, False)
        ' The count of rooms filled includes rooms whose width stayed 0; only rooms skipped above
        ' count as ignored.
        MsgBox("Assigned room size values to " & rooms.Count - iCountNotFilled & " rooms. Ignored " & iCountNotFilled & " rooms.")
    End Sub
    Public Sub RunMain()

        ' Loop that re-shows the dialog: the OK and fallthrough cases end it, while the other
        ' buttons do their work and bring the dialog back.
        transStart("Paint", False)
        Dim roomSizees As New roomSizesForm

        Do
            Dim resultForm = roomSizees.ShowDialog()
            If resultForm = System.Windows.Forms.DialogResult.OK Then
                Dim collector = New FilteredElementCollector(doc)
                Dim rooms As IList(Of Element) = New List(Of Element)

                ' The dialog returns OK for several buttons, so the focused control tells which
                ' action was chosen.
                If roomSizees.ActiveControl.Equals(roomSizees.cmdOK) Then
                    rooms = roomData2.getrooms(doc, True, Nothing, Nothing, False, True, Nothing, False)
                    ' Bulk sizing of all rooms respects each room's opt-out flag.
                    fa(rooms, False)
                    Exit Do
                ElseIf roomSizees.ActiveControl.Equals(roomSizees.cmdRmInfo) Then
                    roomInfo()
                ElseIf roomSizees.ActiveControl.Equals(roomSizees.cmdPickDims) Then
                    ' Repeats pick room, two length faces and two width faces until a pick returns
                    ' Nothing.
                    Do

                        Dim rmPick As Room = pickRoom()

                        If rmPick Is Nothing Then Exit Do

                        ' The distance between the lines built from two picked wall faces gives
                        ' the value written to the room.
                        Dim L As Line = pickfaceasline("Selecting walls for Length value")
                        If L Is Nothing Then Exit Do
                        Dim L2 As Line = pickfaceasline("Select second wall for length value")
                        Dim val As Double = DistBetweenParallelLines(L, L2)
                        GetSetParVal(rmPick, parL, val, False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)
                        L = pickfaceasline("Selecting walls for WIDTH value")
                        If L Is Nothing Then Exit Do
                        L2 = pickfaceasline("Select second wall for WIDTH value")
                        val = DistBetweenParallelLines(L, L2)
                        GetSetParVal(rmPick, parW, val, False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)

                        ' Manually entered sizes set the opt-out flag so that later bulk runs do
                        ' not overwrite them.
                        GetSetParVal(rmPick, parIgn, "True", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        doc.Regenerate()
                        MsgBox("Room length and width parameters overriden. Room will be ignored in future.")
                    Loop
                ElseIf roomSizees.ActiveControl.Equals(roomSizees.cmdIgnore) Then
                    changeUpdates(True)
                ElseIf roomSizees.ActiveControl.Equals(roomSizees.cmdNoIgnore) Then
                    changeUpdates(False)
                ElseIf roomSizees.ActiveControl.Equals(roomSizees.cmdRoom) Then
                    ' Sizes rooms picked one at a time with the opt-out flag overridden;
                    ' cancelling the pick raises an exception, which ends the loop.
                    Dim roomf As New RoomSelectionFilter

                    Do
                        Try


                            Dim r As Reference = mdoc.Selection.PickObject(ObjectType.Element, roomf, "Pick Room")
                            If Not r Is Nothing Then
                                rooms.Clear()

                                rooms.Insert(0, doc.GetElement(r.ElementId))

                                fa(rooms, True)
                            End If
                        Catch ex As Exception
                            Exit Do
                        End Try
                    Loop

                    ' Returns to the dialog instead of ending the command.
                    Continue Do

                Else
                    Exit Do
                End If

            Else
                Exit Do
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Returns the picked room, or Nothing when the pick is cancelled, because Revit signals a
    ''' cancelled pick by raising an exception.
    ''' </summary>
    Public Shared Function pickRoom() As Room
        Dim roomf As New RoomSelectionFilter


        Try


            Dim ref As Reference = mdoc.Selection.PickObject(ObjectType.Element, roomf, "Pick Room")
            If Not ref Is Nothing Then
                Return doc.GetElement(ref.ElementId)
            End If
        Catch ex As Exception
            Return Nothing
        End Try


    End Function


    ''' <summary>
    ''' Reduces a picked face to a horizontal line at the height of the first edge's start point,
    ''' for use in DistBetweenParallelLines.
    ''' </summary>
    Public Shared Function pickfaceasline(prompt As String) As Line

        Try


            Dim ref As Reference = mdoc.Selection.PickObject(ObjectType.Face, prompt)
            If Not ref Is Nothing Then


                Dim face1 As Face = doc.GetElement(ref).GetGeometryObjectFromReference(ref)
                Dim nor As XYZ = face1.ComputeNormal(New UV())
                Dim pnt1 As XYZ = Nothing
                Dim pnt10 As XYZ = Nothing
                Dim pnt100 As XYZ

                Dim notset As Boolean = True
                ' The first edge's start point seeds both running points; the start point of each
                ' later edge is passed with them to chkMaxMinPts.
                For Each curveArray As EdgeArray In face1.EdgeLoops
                    For Each curve As Edge In curveArray
                        Dim pntTest As XYZ = curve.Evaluate(0)
                        If notset Then
                            notset = False
                            pnt1 = pntTest
                            pnt10 = pntTest
                            pnt100 = curve.Evaluate(1)
                        Else
                            chkMaxMinPts(pnt1, pnt10, pntTest, pntTest)
                        End If
                    Next
                Next

                ' The end point takes X and Y from pnt10 but Z from pnt1, so the line is level
                ' with its start.
                pnt100 = New XYZ(pnt10.X, pnt10.Y, pnt1.Z)

                ' If the two points coincide, CreateBound raises an exception and the Catch
                ' returns Nothing.
                Return Line.CreateBound(pnt1, pnt100)

            End If
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    Private Function setupParamsSize() As Boolean
        ' All three checks run; the parameter setup below happens only when at least one parameter
        ' is missing from the project.
        If chkProjParameter(parIgn, False) And chkProjParameter(parL, False) And chkProjParameter(parW, False) Then
            Return True
        End If
        setSharedParameterFileToZentaDex(False, True, False)
        setSharedParameterFileToZentaDex(False, False, False)

        ' Asks for confirmation only when the width definition is not already in the shared
        ' parameter file.
        If ParameterChkAddSharedParamToFileForge(parW, "", False, False, Nothing, False, False, False, "") = False Then
            If vbYes <> MsgBox("This command adds parameters to your project" _
                               & vbCrLf _
                               & "and then assigns them to instances of Rooms." _
                               & vbCrLf _
                               & "Proceed?", vbYesNo) Then
                Return False
            End If

        End If

        ParameterChkAddSharedParamToFileForge("Dummy", "ZentaDex", True, True, Nothing, False, False, False, "")

        ' The category set holds only Rooms, so the three parameters bind to rooms alone.
        Dim categories As CategorySet = doc.Application.Create.NewCategorySet
        categories.Insert(getCat("Rooms", "", Nothing, BuiltInCategory.INVALID))
        ' Each name is added to the shared parameter file if needed and then bound to the Rooms
        ' category.
        For idx = 1 To 3
            Dim strPar As String = ""
            If idx = 1 Then strPar = parW
            If idx = 2 Then strPar = parL
            If idx = 3 Then strPar = parIgn
            ParameterChkAddSharedParamToFileForge(strPar, "ZentaDex", False, True, Nothing, False, False, False, "")
            ParameterAssociateToCategories(ParameterGetSharedDefinition(strPar, ""), categories, True, Nothing, BuiltInParameterGroup.INVALID)
        Next
        ' The shared parameter file is switched again once the definitions are bound.
        setSharedParameterFileToZentaDex(True, False, False)

        Return True
    End Function


    ''' <summary>
    ''' Sets or clears the opt-out flag on each picked room inside a single transaction, which is
    ''' committed when picking ends.
    ''' </summary>
    Private Function changeUpdates(disableUpdates As Boolean) As Boolean
        Dim roomf As New RoomSelectionFilter

        transStart("EnableDisableUpdates", False)
        Try
            ' PickObject raises an exception on cancel, so the Catch, not the Nothing test, is
            ' what normally ends the loop.
            Do
                Dim strPrompt As String = "Pick room to have Room Size updates disabled"
                If Not disableUpdates Then
                    strPrompt = "Pick room to have Room Size updates enabled"
                End If
                Dim r As Reference = mdoc.Selection.PickObject(ObjectType.Element, roomf, strPrompt)
                If r Is Nothing Then
                    Exit Do
                Else
                    Dim rm As Room = doc.GetElement(r.ElementId)
                    GetSetParVal(rm, parIgn, disableUpdates, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                End If
            Loop
        Catch ex As Exception

        End Try
        transStop(False, False, False)
    End Function

    ''' <summary>
    ''' Shows the parameter list of each picked room in a message box until picking is cancelled; it
    ''' makes no model change.
    ''' </summary>
    Private Function roomInfo() As Boolean
        Dim roomf As New RoomSelectionFilter

        Try


            Do
                Dim r As Reference = mdoc.Selection.PickObject(ObjectType.Element, roomf, "Pick Room")
                If r Is Nothing Then
                    Exit Do
                Else
                    Dim rm As Room = doc.GetElement(r.ElementId)

                    MsgBox(ListParsPublic(rm.Parameters))
                End If
            Loop
        Catch ex As Exception

        End Try

    End Function


End Class
