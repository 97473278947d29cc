' Deletes a level the user picks and first rehosts the elements that depend on it onto a second
' chosen level, so that deleting the level does not take those elements with it. Execute prepares
' the shared document state and runs main between two transStop calls. main works out which
' elements depend on the level by deleting the level in a transaction that it then rolls back. It
' moves rooms through changeRoomLevel, model curves onto the target level's sketch plane, and
' other model elements by rewriting level-id parameters and their offsets. One TransactionGroup
' wraps all of this, so a cancel or a refusal can undo every step. getLevels, getLevelSketchPlane,
' getviewsoflevel and viewLevelID are the lookups main relies on.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI

''' <summary>
''' Manual transaction mode lets the command open its own transactions and a TransactionGroup
''' instead of running inside one the host opens.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class deleteLevel
    Implements IExternalCommand

    ''' <summary>
    ''' Set by Execute from the active UI document, so it refers to the document the command was
    ''' started in.
    ''' </summary>
    Public Shared mdoc As UIDocument

    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Shared slist As New SortedList
    ''' <summary>
    ''' Evaluated once, when the shared members of the class are first initialised, from
    ''' Command.arSaveTo and excelFileName.
    ''' </summary>
    Public Shared outFile As String = Command.arSaveTo & excelFileName("objectStyles")

    ''' <summary>
    ''' Host entry point. It always reports Succeeded, even when main cancels or fails, because main
    ''' handles its own messages and rollbacks.
    ''' </summary>
    Public Function Execute(commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute

        ' local variables

        Dim app As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        Dim doc As Autodesk.Revit.DB.Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        ' Must run before main, which reads the document only through MYactiveDoc.doc and never
        ' through the local doc variable.
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()

        ' Called with the same arguments on both sides of main, so main starts and ends with the
        ' shared transaction helper in the same state.
        transStop(True, False)
        main()
        transStop(True, False)
        ' main sets batchMode to True while it moves elements; resetting it here stops later
        ' commands from inheriting that state.
        Command.batchMode = False
        Return Result.Succeeded

    End Function

    ''' <summary>
    ''' Control runs in this order: pick the level, check the active view, optionally delete the
    ''' level's views, pick the target, run two move passes, then either report and keep the moves,
    ''' or delete the level. The GoTo labels at the end only exit.
    ''' </summary>
    Public Shared Sub main()
        Dim _levelListStr As String

        Dim _levelListAll = getLevels()

        For Each _lvl As Level In _levelListAll
            ' Builds the picker input. Fields are separated by "{" and each record ends with "}",
            ' so a level "L2" with id 345 at display elevation 10 adds "L2{345{10}". Appending to
            ' the uninitialised string behaves like appending to an empty one.
            _levelListStr += _lvl.Name & "{" & _lvl.Id.ToString & "{" & unitsNativetoProjDisplay(_lvl.Elevation) & "}"
        Next
        ' The header "Level{ID{Elevation" matches the three fields of each record. The result
        ' comes back in the same delimited form, and a result of "2" is treated as a cancel.
        Dim StrLevels As String = advancedErrorlogbox(
            _levelListStr, "Select Level to delete from project",
            "Delete", "{", "}", "Level{ID{Elevation", True, "LEVEL DELETER",
            True, 1.0, 3, 0, Nothing, False, True, , True, True, True, "", False, True)

        If StrLevels = "2" Then GoTo ending
        ' Splits the result into rows on "}" and into columns on "{", so (0, 1) is the ID column
        ' of the first selected row. Any further selected rows are ignored.
        Dim _resultsArray As String(,) = stringToArray(StrLevels, False, "}", "{")

        ' The ID text is converted implicitly for the ElementId constructor, which rebuilds the id
        ' of the chosen level.
        Dim _eLevel As Level = MYactiveDoc.doc.GetElement(New ElementId(_resultsArray(0, 1)))
        Dim _eView = setActiveView()

        Try
            ' The active view's associated level is compared by name. Views without that parameter
            ' give Nothing, and the resulting exception is swallowed, so those views pass the
            ' check.
            If _eView.Parameter(BuiltInParameter.PLAN_VIEW_LEVEL).AsString = _eLevel.Name Then
                MsgBox("Active view is associated with level to delete. Change your active view and try again.")
                Exit Sub
            End If
        Catch ex As Exception

        End Try

        ' Captured before anything is changed. Every offset correction further down uses the
        ' difference between this value and the target level's project elevation.
        Dim _projElevLevel As Double = _eLevel.ProjectElevation
        ' Lists views whose associated level name equals this level's name; the user can delete
        ' them before any elements are moved.
        Dim _levelViews = getviewsoflevel(_eLevel)

        ' Every later transaction runs inside this group, so one RollBack undoes view deletions
        ' and element moves together, and Assimilate merges them into a single undo step.
        Dim _tgLvlDelete As New TransactionGroup(_eLevel.Document, "Delete Level: " & _eLevel.Name)
        _tgLvlDelete.Start()

        Dim _viewLogMsg As String = ""
        If _levelViews.Count > 0 Then
            Dim _msg As String = ""
            For Each _vie As View In _levelViews
                _msg &= vbCrLf & _vie.Name
            Next
            ' Answering No ends the command before anything changes, because the views would
            ' otherwise block or go with the level deletion.
            If MsgBoxResult.Yes = MsgBox("You have the following views associated to this level. Delete them?" & _msg, MsgBoxStyle.YesNo) Then
                If Not _tgLvlDelete.HasStarted Then _tgLvlDelete.Start()
                transStart("Delete Views")
                Dim _vList As New List(Of ElementId)
                For Each _vie As View In _levelViews
                    _vList.Add(_vie.Id)
                    ' Each deleted view adds a four-field record (description, name, view type,
                    ' scale) that heads the final move log.
                    _viewLogMsg &= "Deleted View{" & _vie.Name & "{" & _vie.ViewType.ToString & "{" & _vie.Scale & "}"
                Next
                MYactiveDoc.doc.Delete(_vList)
                transStop(True, False)
            Else
                MsgBox("Routine Aborted.")
                If _tgLvlDelete.HasStarted Then _tgLvlDelete.RollBack()
                Exit Sub
            End If
        End If

        ' Removes the chosen level's record so it cannot be picked as the target. With
        ' "L1{1{0}L2{2{10}" and the selection "L1{1{0}" the result is "L2{2{10}". The second
        ' Replace collapses any doubled terminator left by the removal.
        Dim _levelListStr2 As String = _levelListStr.Replace(StrLevels, "").Replace("}}", "}")

        Dim StrLevels2 As String = advancedErrorlogbox(
                    _levelListStr2, "Select Level to Move items to",
                    "Move To", "{", "}", "Level{ID{Elevation", True, "LEVEL DELETER",
                    True, 1.0, 3, 0, Nothing, False, True, , True, True, True, "", False, True)

        ' Cancelling here rolls back the group, which also restores any views deleted above.
        If StrLevels2 = "2" Then
            If _tgLvlDelete.HasStarted Then _tgLvlDelete.RollBack()
            GoTo ending2
        End If

        Dim _resultsArray2 As String(,) = stringToArray(StrLevels2, False, "}", "{")

        Dim _eLevel2 As Level = MYactiveDoc.doc.GetElement(New ElementId(_resultsArray2(0, 1)))
        ' The target's project elevation forms the other half of the offset shift applied to every
        ' rehosted element.
        Dim _projElevLevel2 As Double = _eLevel2.ProjectElevation

        If Not _tgLvlDelete.HasStarted Then _tgLvlDelete.Start()

        Dim _failedMsg As String = ""

        ' The move logic runs twice. Elements moved on pass 1 no longer depend on the level, so
        ' pass 2 works on what remains. Move failures and changeRoomLevel messages are logged only
        ' on pass 2, and only pass 2 goes on to report or delete.
        For n As Integer = 1 To 2
            transStart()

            Dim _roomList As New List(Of ElementId)
            Try
                ' Deleting the level returns the ids of every element deleted with it, including
                ' the level itself. That set is the list of dependents to move.
                _roomList = MYactiveDoc.doc.Delete(New Autodesk.Revit.DB.ElementId(_resultsArray(0, 1)))
            Catch ex As Exception
                MsgBox(ex.Message)
                writelog(ex.Message & vbCrLf & ex.StackTrace)
            End Try

            ' Rolling back undoes the probe deletion but keeps the returned id list, so the
            ' elements are still in the model when the loops below move them.
            transRollBack(True)
            Dim _skipColl As New List(Of ElementId)

            transStart("Delete Level: " & _eLevel.Name)

            ' Elements whose category name is in this list are neither moved nor counted as
            ' failures in the non-room loop; they are left to go with the level.
            Dim _ignoreCat = New List(Of String)(
                {"Adaptive Points",
                "Automatic Sketch Dimensions",
                "Constraints",
                "Dimensions",
                "Levels",
                "Material Tags",
                 "Spot Elevations",
                 "Spot Slopes"
                 })

            ' Set whenever an element cannot be moved. On pass 2 it decides between showing the
            ' failure log and actually deleting the level.
            Dim _moveFail As Boolean = False

            Dim _listChange As New List(Of ElementId)

            Command.batchMode = True
            ' Dependents that are not rooms are collected here and handled only after every room
            ' has been processed.
            Dim _nonCats As New List(Of ElementId)
            For Each _rm As ElementId In _roomList
                Dim _room = TryCast(MYactiveDoc.doc.GetElement(_rm), Room)
                If _room IsNot Nothing Then
                    With _room
                        Dim doIt As Boolean = False
                        If _room Is Nothing Then GoTo nextLoop
                        ' Non-editable rooms are logged on both passes, unlike move failures, so
                        ' such an item can appear twice in the report.
                        If myIsEditable(_room) = False Then
                            _failedMsg &= "Item NOT Editable. Move FAILED{" & _room.Id.ToString & "{" & _room.Name & "{" & _room.GetType.ToString & "}"
                            GoTo nextLoop
                        End If
                        If _room.Category Is Nothing Then GoTo nextLoop


                        transStart("Move: " & _room.Name)

                        Dim _newRoomCk As Room = TryCast(_room, Room)
                        If _newRoomCk IsNot Nothing Then
                            Dim _errnotmoved As String = ""
                            ' changeRoomLevel returns the replacement room, or Nothing when the
                            ' room was not moved. Its messages use the same "{" and "}" delimiters
                            ' as the log.
                            Dim _newroom As Room = changeRoomLevel(_eLevel2, _newRoomCk, _errnotmoved, "{", "}")
                            If n = 2 Then
                                _failedMsg &= _errnotmoved
                            End If

                            ' element is room and succesfully moved

                            If _newroom IsNot Nothing Then
                                doIt = True
                                _listChange.Add(_newroom.Id)
                                ' From here on the log refers to the new room's id and name
                                ' instead of the removed original.
                                _room = _newroom

                            End If
                        End If
                        ' A failed room stays open to deletion with the level. Its category is
                        ' written to the log file and the room is added to the skip list.
                        If doIt = False Then
                            If n = 2 Then
                                _failedMsg &= "Level Move FAILED{" & _room.Id.ToString & "{" & _room.Name & "{" & _room.GetType.ToString & "}"
                            End If
                            writelog(_room.Category.Name)
                            _moveFail = True
                            _skipColl.Add(_room.Id)
                        Else
                            transStop(True, False)
                            ' The move counts as a success only if Command.dialogId is still blank
                            ' after the transaction ends. Otherwise it is logged as failed on pass
                            ' 2. The id is cleared so the next element starts clean.
                            If String.IsNullOrWhiteSpace(Command.dialogId) Then
                                _failedMsg &= "Level Move Succeeded{" & _room.Id.ToString & "{" & _room.Name & "{" & _room.GetType.ToString & "}"
                            Else
                                If n = 2 Then
                                    _failedMsg &= "Level Move FAILED{" & _room.Id.ToString & "{" & _room.Name & "{" & _room.GetType.ToString & "}"
                                End If
                            End If
                            Command.dialogId = Nothing
                        End If

                    End With
                Else
                    _nonCats.Add(_rm)
                End If
nextLoop:
            Next

            For Each _rm As ElementId In _nonCats
                Dim _room = MYactiveDoc.doc.GetElement(_rm)
                Dim doIt As Boolean = False
                If _room Is Nothing Then GoTo nextLoop2
                ' Elements for which mySuperComponentFamilyID returns a value are skipped without
                ' any log entry.
                If mySuperComponentFamilyID(_room) IsNot Nothing Then
                    GoTo nextLoop2
                End If
                If myIsEditable(_room) = False Then
                    _failedMsg &= "Item NOT Editable. Move FAILED{" & _room.Id.ToString & "{" & _room.Name & "{" & _room.GetType.ToString & "}"

                    GoTo nextLoop2
                End If
                If _room.Category Is Nothing Then GoTo nextLoop2
                ' Only model-category elements outside the ignore list are rehosted. Annotation
                ' categories and anything else are skipped silently.
                If _room.Category.CategoryType = CategoryType.Model AndAlso Not _ignoreCat.Contains(_room.Category.Name) Then

                    transStart("Move: " & _room.Name)

                    ' Each Using block tests one built-in parameter read as an element id. If it
                    ' equals the deleted level, it is pointed at the target and its paired offset
                    ' is shifted by the old minus the new project elevation, keeping the absolute
                    ' height. Old level 10, target 0, offset 2: the new offset is 10 - 0 + 2 = 12.
                    ' The first parameter that is present and writable ends the search, even if it
                    ' names another level.
                    Using _par As Parameter = _room.Parameter(CType(-1001107, BuiltInParameter))
                        If _par IsNot Nothing Then
                            If Not _par.IsReadOnly Then
                                If _par.AsElementId.ToString.Equals(_eLevel.Id.ToString) Then
                                    _par.Set(_eLevel2.Id)

                                    Dim _offset As Parameter = _room.Parameter(CType(-1001108, BuiltInParameter))
                                    If _offset IsNot Nothing Then
                                        If Not _offset.IsReadOnly Then
                                            Dim _oldvalue As Double = _offset.AsDouble

                                            _offset.Set(_projElevLevel - _projElevLevel2 + _oldvalue)
                                        End If
                                    End If
                                    ' This first level parameter has a second offset parameter,
                                    ' and both offsets receive the same shift.
                                    _offset = _room.Parameter(CType(-1012829, BuiltInParameter))
                                    If _offset IsNot Nothing Then
                                        If Not _offset.IsReadOnly Then
                                            Dim _oldvalue As Double = _offset.AsDouble

                                            _offset.Set(_projElevLevel - _projElevLevel2 + _oldvalue)
                                        End If
                                    End If
                                    _listChange.Add(_room.Id)
                                    doIt = True
                                End If
                                GoTo moveCheck
                            End If
                        End If
                    End Using
                    ' Reached only when the previous parameter is missing or read-only. Each
                    ' following block repeats the same test with a different level and offset
                    ' pair.
                    Using _par As Parameter = _room.Parameter(CType(-1001103, BuiltInParameter))
                        If _par IsNot Nothing Then
                            If Not _par.IsReadOnly Then
                                If _par.AsElementId.ToString.Equals(_eLevel.Id.ToString) Then
                                    _par.Set(_eLevel2.Id)

                                    Dim _offset As Parameter = _room.Parameter(CType(-1012828, BuiltInParameter))
                                    If _offset IsNot Nothing Then
                                        If Not _offset.IsReadOnly Then
                                            Dim _oldvalue As Double = _offset.AsDouble

                                            _offset.Set(_projElevLevel - _projElevLevel2 + _oldvalue)
                                        End If
                                    End If
                                    _listChange.Add(_room.Id)
                                    doIt = True
                                End If
                                GoTo moveCheck
                            End If
                        End If
                    End Using
                    Using _par As Parameter = _room.Parameter(CType(-1012801, BuiltInParameter))
                        If _par IsNot Nothing Then
                            If Not _par.IsReadOnly Then
                                If _par.AsElementId.ToString.Equals(_eLevel.Id.ToString) Then
                                    _par.Set(_eLevel2.Id)

                                    Dim _offset As Parameter = _room.Parameter(CType(-1012802, BuiltInParameter))
                                    If _offset IsNot Nothing Then
                                        If Not _offset.IsReadOnly Then
                                            Dim _oldvalue As Double = _offset.AsDouble

                                            _offset.Set(_projElevLevel - _projElevLevel2 + _oldvalue)
                                        End If
                                    End If
                                    _listChange.Add(_room.Id)
                                    doIt = True
                                End If
                                GoTo moveCheck
                            End If
                        End If
                    End Using
                    Using _par As Parameter = _room.Parameter(CType(-1001350, BuiltInParameter))
                        If _par IsNot Nothing Then
                            If Not _par.IsReadOnly Then
                                If _par.AsElementId.ToString.Equals(_eLevel.Id.ToString) Then
                                    _par.Set(_eLevel2.Id)

                                    Dim _offset As Parameter = _room.Parameter(CType(-1001357, BuiltInParameter))
                                    If _offset IsNot Nothing Then
                                        If Not _offset.IsReadOnly Then
                                            Dim _oldvalue As Double = _offset.AsDouble

                                            _offset.Set(_projElevLevel - _projElevLevel2 + _oldvalue)
                                        End If
                                    End If
                                    _listChange.Add(_room.Id)
                                    doIt = True

                                End If
                                GoTo moveCheck
                            End If
                        End If
                    End Using
                    Using _par As Parameter = _room.Parameter(CType(-1001351, BuiltInParameter))
                        If _par IsNot Nothing Then
                            If Not _par.IsReadOnly Then
                                If _par.AsElementId.ToString.Equals(_eLevel.Id.ToString) Then
                                    _par.Set(_eLevel2.Id)

                                    Dim _offset As Parameter = _room.Parameter(CType(-1001358, BuiltInParameter))
                                    If _offset IsNot Nothing Then
                                        If Not _offset.IsReadOnly Then
                                            Dim _oldvalue As Double = _offset.AsDouble

                                            _offset.Set(_projElevLevel - _projElevLevel2 + _oldvalue)
                                        End If
                                    End If
                                    _listChange.Add(_room.Id)
                                    doIt = True

                                End If
                                GoTo moveCheck
                            End If
                        End If
                    End Using
                    Using _par As Parameter = _room.Parameter(CType(-1001352, BuiltInParameter))
                        If _par IsNot Nothing Then
                            If Not _par.IsReadOnly Then
                                If _par.AsElementId.ToString.Equals(_eLevel.Id.ToString) Then
                                    _par.Set(_eLevel2.Id)

                                    Dim _offset As Parameter = _room.Parameter(CType(-1001361, BuiltInParameter))
                                    If _offset IsNot Nothing Then
                                        If Not _offset.IsReadOnly Then
                                            Dim _oldvalue As Double = _offset.AsDouble

                                            _offset.Set(_projElevLevel - _projElevLevel2 + _oldvalue)
                                        End If
                                    End If
                                    _listChange.Add(_room.Id)
                                    doIt = True
                                End If
                                GoTo moveCheck
                            End If
                        End If
                    End Using
                    Using _par As Parameter = _room.Parameter(CType(-1008620, BuiltInParameter))
                        If _par IsNot Nothing Then
                            If Not _par.IsReadOnly Then
                                If _par.AsElementId.ToString.Equals(_eLevel.Id.ToString) Then
                                    _par.Set(_eLevel2.Id)

                                    Dim _offset As Parameter = _room.Parameter(CType(-1008621, BuiltInParameter))
                                    If _offset IsNot Nothing Then
                                        If Not _offset.IsReadOnly Then
                                            Dim _oldvalue As Double = _offset.AsDouble

                                            _offset.Set(_projElevLevel - _projElevLevel2 + _oldvalue)
                                        End If
                                    End If
                                    _listChange.Add(_room.Id)
                                    doIt = True

                                End If
                                GoTo moveCheck
                            End If
                        End If
                    End Using
                    Using _par As Parameter = _room.Parameter(CType(-1001708, BuiltInParameter))
                        If _par IsNot Nothing Then
                            If Not _par.IsReadOnly Then
                                If _par.AsElementId.ToString.Equals(_eLevel.Id.ToString) Then
                                    _par.Set(_eLevel2.Id)

                                    Dim _offset As Parameter = _room.Parameter(CType(-1001701, BuiltInParameter))
                                    If _offset IsNot Nothing Then
                                        If Not _offset.IsReadOnly Then
                                            ' Re-reads the parameter by id instead of using
                                            ' _offset. The value and the shift applied are the
                                            ' same as in the other blocks.
                                            Dim _oldvalue As Double = _room.Parameter(CType(-1001701, BuiltInParameter)).AsDouble

                                            _room.Parameter(CType(-1001701, BuiltInParameter)).Set(_projElevLevel - _projElevLevel2 + _oldvalue)
                                        End If
                                    End If
                                    _listChange.Add(_room.Id)
                                    doIt = True

                                End If
                                GoTo moveCheck
                            End If
                        End If
                    End Using
                    Using _par As Parameter = _room.Parameter(CType(-1001715, BuiltInParameter))
                        If _par IsNot Nothing Then
                            If Not _par.IsReadOnly Then
                                If _par.AsElementId.ToString.Equals(_eLevel.Id.ToString) Then
                                    _room.Parameter(CType(-1001715, BuiltInParameter)).Set(_eLevel2.Id)

                                    Dim _offset As Parameter = _room.Parameter(CType(-1001716, BuiltInParameter))
                                    If _offset IsNot Nothing Then
                                        If Not _offset.IsReadOnly Then
                                            Dim _oldvalue As Double = _offset.AsDouble

                                            _offset.Set(_projElevLevel - _projElevLevel2 + _oldvalue)
                                        End If
                                    End If
                                    _listChange.Add(_room.Id)
                                    doIt = True

                                End If
                                GoTo moveCheck
                            End If
                        End If
                    End Using
                    ' The last level and offset pair tried before the model-curve and room
                    ' fallbacks.
                    Using _par As Parameter = _room.Parameter(CType(-1001952, BuiltInParameter))
                        If _par IsNot Nothing Then
                            If Not _par.IsReadOnly Then
                                If _par.AsElementId.ToString.Equals(_eLevel.Id.ToString) Then
                                    _par.Set(_eLevel2.Id)

                                    Dim _offset As Parameter = _room.Parameter(CType(-1001951, BuiltInParameter))
                                    If _offset IsNot Nothing Then
                                        If Not _offset.IsReadOnly Then
                                            Dim _oldvalue As Double = _offset.AsDouble

                                            _offset.Set(_projElevLevel - _projElevLevel2 + _oldvalue)
                                        End If
                                    End If
                                    _listChange.Add(_room.Id)
                                    doIt = True

                                End If
                                GoTo moveCheck
                            End If
                        End If
                    End Using

                    ' A model curve moves only if its sketch plane has the old level's name and a
                    ' sketch plane named after the target exists. The curve is translated by the
                    ' difference in Elevation, not ProjectElevation: from 10 to 0 gives a move of
                    ' (0, 0, -10). Any exception leaves doIt False, so the curve is reported as
                    ' failed.
                    Dim _curve As ModelCurve = TryCast(_room, ModelCurve)
                    If _curve IsNot Nothing Then
                        If _curve.SketchPlane IsNot Nothing Then
                            If _curve.SketchPlane.Name = _eLevel.Name Then
                                Dim _plane As SketchPlane = getLevelSketchPlane(_eLevel2.Name)
                                If _plane IsNot Nothing Then
                                    Dim _trans As Transform = Transform.CreateTranslation(New XYZ(0, 0, _eLevel2.Elevation - _eLevel.Elevation))
                                    Try
                                        CType(_curve, ModelCurve).SetSketchPlaneAndCurve(_plane, _curve.GeometryCurve.CreateTransformed(_trans))
                                        doIt = True
                                        _listChange.Add(_curve.Id)
                                    Catch ex As Exception

                                    End Try
                                End If
                            End If
                        End If

                    Else
                        ' Elements that are not curves get one more level and offset pair, then
                        ' the same room fallback as the first loop.
                        Using _par As Parameter = _room.Parameter(CType(-1007702, BuiltInParameter))
                            If _par IsNot Nothing Then
                                If Not _par.IsReadOnly Then
                                    If _par.AsElementId.ToString.Equals(_eLevel.Id.ToString) Then
                                        _par.Set(_eLevel2.Id)
                                        Dim _offset As Parameter = _room.Parameter(CType(-1007703, BuiltInParameter))
                                        If _offset IsNot Nothing Then
                                            If Not _offset.IsReadOnly Then
                                                Dim _oldvalue As Double = _offset.AsDouble

                                                _offset.Set(_projElevLevel - _projElevLevel2 + _oldvalue)
                                            End If
                                        End If
                                        _listChange.Add(_room.Id)
                                        doIt = True

                                    End If
                                    GoTo moveCheck
                                End If

                            End If
                        End Using
                        Dim _newRoomCk As Room = TryCast(_room, Room)
                        If _newRoomCk IsNot Nothing Then
                            Dim _errnotmoved As String = ""
                            Dim _newroom As Room = changeRoomLevel(_eLevel2, _newRoomCk, _errnotmoved, "{", "}")
                            If n = 2 Then _failedMsg &= _errnotmoved

                            ' element is room and succesfully moved

                            If _newroom IsNot Nothing Then
                                doIt = True
                                _listChange.Add(_newroom.Id)
                                _room = _newroom

                            End If
                        End If
                    End If

' Shared accounting for every branch above. It applies the same success, failure and dialogId
' rules as the room loop.
moveCheck:
                    If doIt = False Then
                        If n = 2 Then
                            _failedMsg &= "Level Move FAILED{" & _room.Id.ToString & "{" & _room.Name & "{" & _room.GetType.ToString & "}"
                        End If
                        writelog(_room.Category.Name)
                        _moveFail = True
                        _skipColl.Add(_room.Id)
                    Else
                        transStop(True, False)
                        If String.IsNullOrWhiteSpace(Command.dialogId) Then
                            _failedMsg &= "Level Move Succeeded{" & _room.Id.ToString & "{" & _room.Name & "{" & _room.GetType.ToString & "}"
                        Else
                            If n = 2 Then
                                _failedMsg &= "Level Move FAILED{" & _room.Id.ToString & "{" & _room.Name & "{" & _room.GetType.ToString & "}"
                            End If
                        End If
                        Command.dialogId = Nothing
                    End If
                End If
nextLoop2:
            Next
            ' Pass 1 ends here, without reporting or deleting, so that pass 2 can probe again
            ' after the moves.
            If n = 1 Then GoTo nextloop3
            If _moveFail Then
                Dim _report As String = _viewLogMsg & _failedMsg

                ' The view records and the move records together fill the four columns named in
                ' the header.
                advancedErrorlogbox(_report, "Level Move LOG", "OK", "{", "}", "Description{ID{Name{Type", True, "LEVEL DELETER",
                                            False, 1.0, 0, 0, Nothing, False, True, , True, True, True, "", False, True)
                ' Yes keeps the successful moves but leaves the level in place. The probe deletion
                ' is repeated to list what still depends on the level, and that list is then boxed
                ' in a 3D view.
                If MsgBoxResult.Yes = MsgBox("Apply level change to succesfully moved items", MsgBoxStyle.YesNo) Then
                    MsgBox("Some model items were unable to be re-hosted to " & _eLevel2.Name.myAddRet & "LEVEL NOT DELETED".myAddRet & "Attempting to display unchanged items")
                    transStop(True, False)
                    transStart()
                    Try
                        _roomList = MYactiveDoc.doc.Delete(New Autodesk.Revit.DB.ElementId(_resultsArray(0, 1)))

                    Catch ex As Exception
                        MsgBox(ex.Message)
                        writelog(ex.Message & vbCrLf & ex.StackTrace)
                    End Try
                    transRollBack(True)
                    ' Merges this group's transactions into one undo step while keeping the moves.
                    _tgLvlDelete.Assimilate()

                    Isolate3d.boxItemsin3d(_roomList, True, Nothing, True)
                Else
                    ' No rolls back the open transaction and the whole group, undoing view
                    ' deletions and moves alike.
                    transRollBack(True)
                    _tgLvlDelete.RollBack()

                    MsgBox("Changes to Elements reverted.")
                    GoTo ending2
                End If

            Else
                ' With no failures, the moves are committed into the group, and the group is
                ' renamed and started again so the real deletion has its own undo step.
                _eLevel.Document.Regenerate()
                transStop(True, False)
                _tgLvlDelete.Assimilate()
                _tgLvlDelete.SetName("TG Delete Level")
                _tgLvlDelete.Start()
                transStart("Delete Level")
                Dim _ids As New List(Of ElementId)
                Dim _idcount As Integer = 0
                Try
                    ' The returned ids include the level itself, so a count of one or less means
                    ' nothing else was deleted with it and the deletion stands.
                    _skipColl = MYactiveDoc.doc.Delete(_eLevel.Id)
                    If _skipColl Is Nothing OrElse _skipColl.Count <= 1 Then
                    Else
                        ' Otherwise the deletion is undone and the deleted elements that have a
                        ' non-blank name are counted. One or fewer means only the level is named,
                        ' so the deletion is retried and committed. More than that ends with the
                        ' remaining items shown in 3D.
                        transStop(True, False)
                        _tgLvlDelete.RollBack()
                        ' validate there are no more elements present
                        For Each _id As ElementId In _skipColl
                            Dim _el As Element = MYactiveDoc.doc.GetElement(_id)
                            If _el IsNot Nothing Then
                                If Not String.IsNullOrWhiteSpace(_el.Name) Then
                                    _idcount += 1
                                End If
                            End If
                        Next


                        If _idcount <= 1 Then

                            _tgLvlDelete.Start()
                            ' try again
                            transStart("Delete Level")
                            _skipColl = MYactiveDoc.doc.Delete(_eLevel.Id)
                            transStop(True, False)
                            _tgLvlDelete.Commit()
                        Else
                            MsgBox("Items still remain. Complexity is beyond this routine.")

                            Isolate3d.boxItemsin3d(_skipColl, True, Nothing, True)
                            GoTo ending2
                        End If

                    End If


                Catch ex As Exception
                    MsgBox(ex.Message)
                    writelog(ex.Message & vbCrLf & ex.StackTrace)
                    transStop(True, False)
                    _tgLvlDelete.RollBack()

                    MsgBox("Level deletion FAILED.")
                    GoTo ending2
                End Try
                Dim _msg = _viewLogMsg & _failedMsg

                ' Shows the same combined log after a successful deletion, with an extra text
                ' argument passed in the slot that was Nothing in the earlier calls.
                advancedErrorlogbox(_msg, "Level Move LOG", "OK", "{", "}", "Description{ID{Name{Type", True, "LEVEL DELETER",
                                            False, 1.0, 0, 0, "LEVEL DELETED}No items existed on Level", False, True, , True, True, True, "", False, True)

                transStop(False, False)
                ' Commits the group only if the retry path above has not already committed it.
                If _tgLvlDelete.HasStarted Then _tgLvlDelete.Commit()
            End If
nextloop3:
        Next

        Exit Sub
ending:
        Exit Sub
ending2:
        Exit Sub

    End Sub

    ''' <summary>
    ''' Replaces a room with a new one on toLvl at the same plan point and returns the new room. It
    ''' returns Nothing when the room is unplaced, already on toLvl, or when no circuit is found;
    ''' main counts each of these as a failed move. errlog collects messages built from splitChar
    ''' and splitLine.
    ''' </summary>
    Public Shared Function changeRoomLevel(toLvl As Level, room As Room, Optional ByRef errlog As String = "", Optional splitChar As String = ", ", Optional splitLine As String = vbCrLf) As Room
        If room.Location Is Nothing Then Return Nothing
        ' Levels are compared by integer id, so a room already on the target level is not
        ' recreated.
        Dim _viewLevelId As Integer = toLvl.Id.IntegerValue
        Dim _roomLevelId As Integer = room.LevelId.IntegerValue
        If Not _viewLevelId.Equals(_roomLevelId) Then
            Dim _rCircuit As PlanCircuit = Nothing
            ' Returns a plan point inside the room's boundary and passes back its PlanCircuit by
            ' reference; the point places the new room.
            Dim _uv As UV = roomHeights.getRoomCircuitUV(TryCast(room, Room), _rCircuit)
            Dim _newRoomlist As New List(Of ElementId)
            If roomHeights.getCircuitbyAreaAndLevel(room.Area, room.Level, room.Parameter(BuiltInParameter.ROOM_PHASE_ID).AsElementId, False) IsNot Nothing Then
                ' Unplacing frees the old room's location before the new room is created at the
                ' same plan point on the target level.
                room.Unplace()
                ' The number is saved before copyPars runs and assigned to the new room
                ' afterwards, so the new room always ends up with the original number.
                Dim _rNumber As String = TryCast(room, Room).Number
                Dim _newroom As Room = MYactiveDoc.doc.Create.NewRoom(toLvl, _uv)
                _newRoomlist.Add(room.Id)
                ' copyPars reports in the "{" and "}" form; the replacements turn its fields into
                ' commas and its records into lines before they go into errlog.
                errlog &= "Copy Parameters" & vbCrLf & copyPars(room, _newroom).Replace("{", ",").Replace("}", vbCrLf)

                room = _newroom
                TryCast(room, Room).Number = _rNumber
                If room IsNot Nothing Then
                    errlog &= room.Name & splitChar & "has been shifted to Level " & wrap(toLvl.Name) & splitLine
                    ' _newRoomlist holds the original room's id, so this removes the now-unplaced
                    ' old room and leaves only the replacement.
                    room.Document.Delete(_newRoomlist)
                    Return room
                Else

                    errlog &= room.Name & splitChar & "FAILED to shift room to Level " & wrap(toLvl.Name) & splitLine
                    MYactiveDoc.doc.Create.NewRoom(room, _rCircuit)
                    Return Nothing
                End If
            Else
                errlog &= room.Name & splitChar & "FAILED to shift room to Level " & wrap(toLvl.Name) & ". Failed to get room circuit." & splitLine
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns every Level instance in localDoc, or in the active document when none is given.
    ''' Element types are excluded by the filter.
    ''' </summary>
    Public Shared Function getLevels(Optional localDoc As Document = Nothing, Optional wild As Boolean = False) As List(Of Element)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Dim _filter As New ElementClassFilter(GetType(Level))

        Return New FilteredElementCollector(localDoc) _
               .WherePasses(_filter) _
               .WhereElementIsNotElementType() _
                .ToElements
    End Function
    ''' <summary>
    ''' Returns the first sketch plane whose name equals name exactly, or Nothing. On a miss, every
    ''' sketch plane name is written to the log, and main then leaves the curve unmoved.
    ''' </summary>
    Public Shared Function getLevelSketchPlane(name As String, Optional localDoc As Document = Nothing, Optional wild As Boolean = False) As SketchPlane

        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        Dim _filter As New ElementClassFilter(GetType(SketchPlane))
        Dim _coll As List(Of Element) = New FilteredElementCollector(localDoc) _
               .WherePasses(_filter) _
                .ToElements
        Dim _list As String = ""
        For Each _sp As SketchPlane In _coll
            Debug.Print(_sp.Name)
            _list &= _sp.Name & vbCrLf
            If _sp.Name = name Then
                Return _sp
            End If
        Next
        writelog(_list)
        Return Nothing
    End Function
    ''' <summary>
    ''' Collects the non-type views whose associated level name matches the given level, and returns
    ''' them as a List(Of View) for the delete prompt in main.
    ''' </summary>
    Public Shared Function getviewsoflevel(level As Level) As List(Of View)
        Dim typeFilter As New ElementClassFilter(GetType(View))
        Dim _views = New FilteredElementCollector(level.Document) _
               .OfClass(GetType(View)) _
               .WhereElementIsNotElementType() _
                .Where(Function(el) viewLevelID(el, level)).ToList

        Dim _Vviews As New List(Of View)
        For Each _v As Element In _views
            _Vviews.Add(_v)
        Next
        Return _Vviews
    End Function
    ''' <summary>
    ''' Views without an associated-level parameter never match. Others match on the level name
    ''' string, not the id, so two levels with the same name would share views.
    ''' </summary>
    Public Shared Function viewLevelID(v As View, lvl As Level) As Boolean
        If v.Parameter(BuiltInParameter.PLAN_VIEW_LEVEL) Is Nothing Then
            Return False
        Else
            If v.Name.ToLower.Contains("roof") Then
                Debug.Print(v.Name)
            End If
            Return v.Parameter(BuiltInParameter.PLAN_VIEW_LEVEL).AsString.Equals(lvl.Name)
        End If
    End Function

End Class
