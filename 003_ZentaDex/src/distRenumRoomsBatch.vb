' Renumbers a user-chosen set of Revit rooms by a fixed increment and carries the change to linked
' items, all inside one transaction that the user can accept or roll back. Execute sets the shared
' document, opens the transaction and calls renumRoomsBatch, which lists the rooms in a form,
' computes each new number and passes old and new to renumARoom. renumARoom renames the first room
' holding the old number and then calls renumviewnames. Guided by the form's check boxes,
' renumviewnames edits text notes, door and window marks, and view names and sheet titles that
' contain the old number. Every change is appended to the shared log string as Item Type, Before
' and After rows, and the batch ends by showing that log and then keeping or rolling back the
' edits.
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports System.Collections.Generic
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.DB.Analysis
Imports ZentaDex.ExtensionsModule
Imports ZentaDex.selection



''' <summary>
''' Manual transaction mode lets the command open and close its own transaction through transStart
''' and transStop. The shared fields below carry state from Execute and the form into the shared
''' helpers.
''' </summary>
<TransactionAttribute(TransactionMode.Manual),
    RegenerationAttribute(RegenerationOption.Manual),
    JournalingAttribute(JournalingMode.UsingCommandData)>
Public Class distRenumRoomsBatch : Implements IExternalCommand
    ''' <summary>
    ''' Set in Execute and read by renumARoom and renumviewnames, which take no document argument,
    ''' so they depend on Execute having run first.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Application
    Public Shared commandData As ExternalCommandData
    ''' <summary>
    ''' rowsplit ends each log row and fieldsplit separates its three fields. advancedErrorlogbox is
    ''' given both so it can split the log back into rows and columns, and logSafe strips them from
    ''' free text.
    ''' </summary>
    Public Shared rowsplit As String = "{"
    Public Shared fieldsplit As String = "|"
    ''' <summary>
    ''' Reset at the start of each batch and otherwise only appended to, except that a Room row is
    ''' inserted ahead of the rows its renumbering caused.
    ''' </summary>
    Public Shared log As String = ""
    ''' <summary>
    ''' Copied from the form's check boxes after OK; renumviewnames reads these four flags to decide
    ''' which kinds of element to update.
    ''' </summary>
    Public Shared cbDoors As Boolean
    Public Shared cbViews As Boolean
    Public Shared cbWindows As Boolean
    Public Shared cbNotes As Boolean
    Public Function Execute(ByVal commandData As ExternalCommandData,
ByRef message As String,
ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim app As Application = commandData.Application.Application
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        regularCheckLicense()


        Dim result As Result

        ' One transaction spans the whole batch so the review dialog can keep or undo every room
        ' and linked edit together. The transStop below runs whether the batch was applied, rolled
        ' back, cancelled or found no rooms.
        transStart("RenumberRooms", False)
        renumRoomsBatch()

        transStop(True, False, False)
        Return result
    End Function

    Public Shared Sub renumviewnames(oldNum As String, newNum As String, room As Room)
        ' With this in force a failing statement is skipped and the next one runs. Err is
        ' therefore cleared before a text or view rename and checked before its log row is
        ' written. A mark or title row shows what GetSetParVal returned, "Failed" if refused.
        On Error Resume Next

        'search text notes
        If cbNotes Then
            ' Numbers of three characters or fewer, such as 101, are skipped with an Error row,
            ' because a short string also turns up in unrelated note text; A101, with four
            ' characters, is processed.
            If oldNum.Length > 3 Then
                Dim filter3 As ElementClassFilter = New ElementClassFilter(GetType(TextElement))
                Dim collector3 As FilteredElementCollector = New FilteredElementCollector(mdoc.Document)
                collector3.WherePasses(filter3)
                Dim elems As ICollection(Of Element) = collector3.ToElements
                For Each elem In elems
                    Dim txtnote = CType(elem, TextElement)
                    Dim notetext As String = txtnote.Text
                    If notetext.Contains(oldNum) Then
                        Err.Clear()
                        txtnote.Text = repString(notetext, oldNum, newNum, False, True)
                        If Err.Number = 0 Then log = log & "Text" & fieldsplit & logSafe(notetext) & fieldsplit & logSafe(txtnote.Text) & rowsplit
                    End If
                Next
            Else
                ' The literal | is the same separator as fieldsplit, so the row still has three
                ' fields: Error, the message and the old number.
                log = log & "Error|Old number Length is too short for effective text note processing" & fieldsplit & oldNum & rowsplit
            End If
        End If
        If cbDoors Then
            Dim filter2 As ElementClassFilter = New ElementClassFilter(GetType(FamilyInstance))
            Dim categoryFilter As ElementCategoryFilter = New ElementCategoryFilter(BuiltInCategory.OST_Doors)
            Dim logicalAndFilter As LogicalAndFilter = New LogicalAndFilter(filter2, categoryFilter)
            Dim collector2 As FilteredElementCollector = New FilteredElementCollector(mdoc.Document)
            Dim elems As ICollection(Of Element) = collector2.WherePasses(logicalAndFilter).ToElements
            For Each door As FamilyInstance In elems
                Dim mydoor = door
                ' A door counts only if its mark contains the old number and its from-room or
                ' to-room has the same Name as the renumbered room. A door whose mark matches but
                ' that opens onto other rooms is left alone.
                Dim mark As String = GetSetParVal(mydoor, "Mark", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                If mark.Contains(oldNum) Then
                    Dim myroom As Room = myGetRoom(mydoor, roomType.FromRoom, False, True)
                    Dim nameOK As Boolean = False
                    If myroom IsNot Nothing Then
                        If myroom.Name = room.Name Then
                            nameOK = True
                        End If
                    End If
                    Dim myroom2 As Room = myGetRoom(mydoor, roomType.ToRoom, False, True)
                    If myroom2 IsNot Nothing Then
                        If myroom2.Name = room.Name Then
                            nameOK = True
                        End If
                    End If
                    If nameOK Then
                        Dim newmark As String = GetSetParVal(mydoor, "Mark", repString(mark, oldNum, newNum, False, True), False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        log = log & "Door" & fieldsplit & mark & fieldsplit & newmark & rowsplit
                    End If
                End If
            Next
        End If
        'next examine all windows
        If cbWindows Then
            Dim filter4 As ElementClassFilter = New ElementClassFilter(GetType(FamilyInstance))
            Dim wfilt As ElementCategoryFilter = New ElementCategoryFilter(BuiltInCategory.OST_Windows)
            Dim lfilt As LogicalAndFilter = New LogicalAndFilter(filter4, wfilt)
            Dim collector4 As FilteredElementCollector = New FilteredElementCollector(mdoc.Document)
            ' Windows get the same from-room and to-room test as doors. Element types are excluded
            ' so that only placed instances are read.
            Dim elems As ICollection(Of Element) = collector4.WherePasses(wfilt).WhereElementIsNotElementType.ToElements
            For Each window As FamilyInstance In elems
                Dim mydoor = window
                Dim mark As String = GetSetParVal(mydoor, "Mark", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                If mark.Contains(oldNum) Then
                    Dim myroom As Room = myGetRoom(mydoor, roomType.FromRoom, False, True)
                    Dim nameOK As Boolean = False
                    If myroom IsNot Nothing Then
                        If myroom.Name = room.Name Then
                            nameOK = True
                        End If
                    End If
                    Dim myroom2 As Room = myGetRoom(mydoor, roomType.ToRoom, False, True)
                    If myroom2 IsNot Nothing Then
                        If myroom2.Name = room.Name Then
                            nameOK = True
                        End If
                    End If
                    If nameOK Then
                        Dim newmark As String = GetSetParVal(mydoor, "Mark", repString(mark, oldNum, newNum, False, True), False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        log = log & "Window" & fieldsplit & mark & fieldsplit & newmark & rowsplit
                    End If


                End If
            Next

        End If

        If cbViews Then
            'next go through all views active name

            'get all views in the model 
            If oldNum.Length > 3 Then
                Dim filterView As ElementClassFilter = New ElementClassFilter(GetType(View))
                Dim collectorView As FilteredElementCollector = New FilteredElementCollector(mdoc.Document)
                collectorView.WherePasses(filterView)
                Dim elems = collectorView.ToElements
                For Each elem In elems
                    'for each view
                    Dim myview As View = CType(elem, View)

                    On Error Resume Next
                    If myview.Name.Contains(oldNum) Then
                        ' The row is logged after the rename, and only if the rename took effect.
                        Dim oldViewName As String = myview.Name
                        Err.Clear()
                        myview.Name = repString(myview.Name, oldNum, newNum, False, True)
                        If Err.Number = 0 Then log = log & "View Name" & fieldsplit & oldViewName & fieldsplit & myview.Name & rowsplit
                        'get the title on sheet


                        Dim parms = GetSetParVal(myview, "title on sheet", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        ' The sheet title is checked only for views whose name contained the old
                        ' number. A title holding the number on a view with a different name is
                        ' not changed.
                        If parms.Contains(oldNum) Then
                            Dim sheetname = repString(parms, oldNum, newNum, False, True)
                            Dim newTitle As String = GetSetParVal(myview, "title on sheet", sheetname, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                            log = log & "Title on Sheet" & fieldsplit & parms & fieldsplit & newTitle & rowsplit
                        End If

                    End If
                Next
            Else
                log = log & "Error|Old number Length is too short for effective view name processing" & fieldsplit & oldNum & rowsplit
            End If
        End If
    End Sub
    Public Sub renumRoomsBatch()

        ' Clearing the log here means each run reports only its own changes.
        log = ""

        Dim doc As Document = mdoc.Document
        Dim roomCollector As FilteredElementCollector
        Dim roomFilter As New Architecture.RoomFilter
        Dim rooms As IList(Of Element)
        roomCollector = New FilteredElementCollector(doc)
        rooms = roomCollector.WherePasses(roomFilter).ToElements
        ' With no rooms the form is never shown and no edits are made.
        If rooms.Count = 0 Then
            MsgBox("No rooms found")
            Exit Sub
        End If
        Dim rmform As RenumRoomsBatchForm = New RenumRoomsBatchForm
        Dim listedRoom As Room
        For Each listedRoom In rooms
            ' Each entry is Number:Name with " Number" removed from the name, so a room whose Name
            ' reads "Office 101" and numbered 101 shows as 101:Office. The part before the first
            ' colon is later read back as the number.
            rmform.lbRms.Items.Add(listedRoom.Number & ":" & listedRoom.Name.Replace(" " & listedRoom.Number, ""))
        Next
        rmform.lbRms.ColumnWidth = "100,100"
        ' On cancel nothing is renamed; the form is still disposed at the end.
        If DialogResult.OK = rmform.ShowDialog Then
            cbDoors = rmform.cbDoors.Checked
            cbWindows = rmform.cbWindows.Checked
            cbViews = rmform.cbViews.Checked
            cbNotes = rmform.cbNotes.Checked

            Dim roomlist(rmform.lbRms.SelectedItems.Count, 2) As SortedList
            Dim i As Integer
            'if increment is greater than zero then a complete reversal is required
            Dim start, finish, step1 As Integer
            ' A positive increment walks the selection from last to first so a room is never moved
            ' onto a number still waiting to be processed. With 101 and 102 selected and an
            ' increment of 1, the order is 102→103 and then 101→102. Going forward, 101→102 would
            ' leave two rooms numbered 102, and renumARoom might pick the wrong one. Increment text
            ' that is no number counts as 0 here; each room then fails in the per-room Try below.
            If Val(rmform.tbInc.Text) > 0 Then
                start = rmform.lbRms.SelectedItems.Count - 1
                finish = 0
                step1 = -1
            Else
                finish = rmform.lbRms.SelectedItems.Count - 1
                start = 0
                step1 = 1
            End If
            For i = start To finish Step step1
                ' Any failure for one room, such as a non-numeric suffix, is caught. That room
                ' is skipped with an Error row and the loop goes on.
                Try
                    ' InStr is 1-based, so Substring(0, InStr - 1) keeps the characters before the
                    ' first colon: "101:Office" gives "101".
                    Dim number As String = rmform.lbRms.SelectedItems(i)
                    'extract only the room number
                    Dim RmNum As String = number.Substring(0, InStr(number, ":") - 1)
                    'if roomnum contains a period, then only change the numeric part
                    'so -1 would be illegal
                    Dim x As Integer = RmNum.IndexOf(".")
                    ' Only the text after the first period is incremented; the prefix is kept. For
                    ' A.05 with an increment of 3, suffix 05 gives 5, plus 3 is 8, and padNum is
                    ' applied to 8 with the original suffix length of 2 before being joined as
                    ' A.<result>.
                    If x <> -1 Then
                        Dim prefix As String = RmNum.Substring(0, x)
                        Dim suffix As String = RmNum.Substring(x + 1, RmNum.Length - (x + 1))
                        ' Int on a suffix that is not a number throws, and the Catch turns that
                        ' into an Error row.
                        Dim increm1 As Integer = CInt(Int(suffix))
                        increm1 = increm1 + CInt(rmform.tbInc.Text)
                        Dim newroomnumer As String = prefix & "." & padNum(increm1.ToString, Len(suffix))
                        ' The position is taken before renumARoom appends its door, window, note
                        ' and view rows, so the Room row inserted here lands ahead of them. With
                        ' the log at 40 characters, the Room row starts at 40 and the linked rows
                        ' follow. No Room row is written when renumARoom returns False.
                        Dim at As Integer = log.Length
                        If renumARoom(RmNum, newroomnumer) Then log = log.Insert(at, "Room" & fieldsplit & RmNum & fieldsplit & newroomnumer & rowsplit)
                    Else
                        ' A number without a period is passed whole to myIncrement, with the
                        ' increment text converted to an integer first.
                        Dim newroomnumer As String = myIncrement(RmNum, CInt(Int(rmform.tbInc.Text)), False, True)
                        Dim at As Integer = log.Length
                        If renumARoom(RmNum, newroomnumer) Then log = log.Insert(at, "Room" & fieldsplit & RmNum & fieldsplit & newroomnumer & rowsplit)

                    End If

                Catch ex As Exception
                    log = log & "Error|Room could not be renumbered" & fieldsplit & logSafe(CStr(rmform.lbRms.SelectedItems(i))) & rowsplit
                End Try

            Next
            ' Regeneration is manual for this command, so the model is regenerated before the
            ' change list is shown.
            doc.Regenerate()
            ' OK (Apply) commits through transStop; any other result rolls back every room and
            ' linked change of the batch.
            If advancedErrorlogbox(log, "Associated Changes", "Apply", fieldsplit, rowsplit, "Item Type|Before|After", False, "BATCH RENUMBER ROOMS", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False) = DialogResult.OK Then
                transStop(False, False, False)
            Else
                transRollBack(True)
            End If

        End If
        rmform.Dispose()

    End Sub

    ''' <summary>
    ''' Returns True once a room holding Oldnum has taken NewNum. It returns False if no room has
    ''' that number, or if the assignment throws, which also shows a message box. Only the first
    ''' matching room is renamed, and its linked elements are updated before returning.
    ''' </summary>
    Public Shared Function renumARoom(Oldnum As String, NewNum As String) As Boolean

        Dim result As Boolean
        'changing the mark value will always regenerate - so can filter on mark
        Dim roomCollector As FilteredElementCollector
        Dim roomFilter As New Architecture.RoomFilter
        Dim rooms As IList(Of Element)
        Dim doc As Document = mdoc.Document

        roomCollector = New FilteredElementCollector(doc)
        'changing the number value will always regenerate - so can filter on mark
        rooms = roomCollector.WherePasses(roomFilter).ToElements

        ' Rooms are scanned in collector order, so a later room with the same old number keeps it.
        For Each r As Architecture.Room In rooms
            If r.Number = Oldnum Then
                Try
                    ' result is set before renumviewnames runs, and that method's On Error Resume
                    ' Next keeps its own failures from reaching this Catch. r.Number is passed so
                    ' the linked items get the number the room actually stored.
                    r.Number = NewNum
                    result = True
                    'now update views

                    renumviewnames(Oldnum, r.Number, r)

                    Return result
                Catch ex As Exception
                    MsgBox("Failed room number")
                    Return result
                End Try

            End If
        Next
        result = False
        Return result
    End Function

    ''' <summary>
    ''' Replaces each field or row separator in free text with a space, so note text or a list entry
    ''' cannot add a column or row: "A|B" becomes "A B".
    ''' </summary>
    Private Shared Function logSafe(value As String) As String
        Return value.Replace(fieldsplit, " ").Replace(rowsplit, " ")
    End Function
End Class
