' Lets the user renumber Revit rooms one pick at a time, then carries the number change into door
' and window marks, view names, sheet titles and text notes. Execute sets the shared document
' state, runs the license check and calls renumber. Renumber shows the options form and, for each
' confirmed round, picks rooms inside a transaction, writes their numbers and collects associated
' changes into the shared log string. The user then commits or rolls back the round from that log.
' roomRefVisibility makes rooms pickable in the active view where the view allows it, and restores
' the original visibility afterwards.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection

<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual),
Journaling(JournalingMode.UsingCommandData)>
Public Class distRenumRooms
    Implements IExternalCommand

    ''' <summary>
    ''' Execute sets mdoc before renumber runs, and renumviewnames builds every element collector
    ''' from it. The app and commandData fields are not assigned in Execute, because a local
    ''' variable and the parameter of the same names take their place there.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData

    ''' <summary>
    ''' Log rows end with rowsplit and their fields are joined by fieldsplit, giving three fields
    ''' that match the header "Item Type|Before|After" passed to advancedErrorlogbox. For example, a
    ''' door whose mark changes from A101 to A102 adds "Door|A101|A102{".
    ''' </summary>
    Public Shared rowsplit As String = "{"
    Public Shared fieldsplit As String = "|"
    Public Shared log As String = ""
    ''' <summary>
    ''' The checkbox states are copied from the form at the start of each round, so that the shared
    ''' renumviewnames can read them without access to the form.
    ''' </summary>
    Public Shared cbDoors As Boolean
    Public Shared cbViews As Boolean
    Public Shared cbWindows As Boolean
    Public Shared cbNotes As Boolean


    ''' <summary>
    ''' The function has no Return statement, so it ends with the default Result value, zero, which
    ''' is Succeeded.
    ''' </summary>
    Public Function Execute(
                            ByVal commandData As ExternalCommandData,
                            ByRef message As String,
                            ByVal elements As ElementSet
                            ) As Result Implements IExternalCommand.Execute

        Dim uiApp As UIApplication = commandData.Application
        Dim app As Autodesk.Revit.ApplicationServices.Application = uiApp.Application
        Dim doc As Document = uiApp.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        Call timedLicenseCheck.regularCheckLicense()
        Call renumber()

        transStop(True, False)
    End Function
    ''' <summary>
    ''' Numbering proceeds in rounds. Each OK on the form starts a round of picks, and each round
    ''' ends with one commit or rollback. Pressing Cancel on the form ends the command.
    ''' </summary>
    Public Sub renumber()

        Dim activeView As View
        activeView = setActiveView()

        ' The constructor may switch on room visibility in the view, and revert at the end undoes
        ' this. Both early exits below happen only when makeVisible was never called, so at that
        ' point there is nothing to revert.
        Dim canDoRooms As New roomRefVisibility(activeView)

        If canDoRooms.CanRoomsBePicked = False Then
            If canDoRooms.ControlledByTemplate Then
                MsgBox("Unable to Select rooms in this view." & myRepeat(vbCrLf, 2) & "View is controlled by a template and Rooms are Hidden.")

                Exit Sub
            Else
                MsgBox("Unable to Select rooms in this view." & myRepeat(vbCrLf, 2) & "View is incapable of display/picking of rooms.")

                Exit Sub
            End If
        End If

        ' The form is created once and shown again in each round, so its fields keep the previous
        ' values. tbStart is written back below, so the next round continues the sequence.
        Dim RenumRooms As New RenumRoomsform("rooms")

        Do
            ' The log is cleared per round so the confirmation box lists only this round's
            ' changes.
            log = ""

            If Not RenumRooms.ShowDialog = DialogResult.OK Then
                Exit Do
            End If

            Dim Prefix As String = RenumRooms.tbPrefix.Text
            Dim Suffix As String = RenumRooms.tbSuf.Text
            Dim Start As String = RenumRooms.tbStart.Text


            Dim sigDig As Integer
            ' If no radio button is checked, the value stays at one. If several are checked, the
            ' later test wins.
            sigDig = 1
            If RenumRooms.rbSig1.Checked Then sigDig = 1
            If RenumRooms.rbSig2.Checked Then sigDig = 2
            If RenumRooms.rbSig3.Checked Then sigDig = 3


            cbDoors = RenumRooms.cbDoors.Checked
            cbViews = RenumRooms.cbViews.Checked
            cbWindows = RenumRooms.cbWindows.Checked
            cbNotes = RenumRooms.cbNotes.Checked

            Dim roomFilter As New RoomSelectionFilter

            Dim curNum As String
            Dim ref As Reference

            Dim pickedRoom As Room
            Dim oldNum As String

            ' PickObject throws when the user cancels the pick, and the Catch turns that into the
            ' end of the round. The transaction opened here is then left for the commit or
            ' rollback below.
            Do
                transStart("Renumber", False)

                Try
                    curNum = Prefix & Utils.padNum(Start, sigDig) & Suffix
                    ref = mdoc.Selection.PickObject(ObjectType.Element, roomFilter, "Pick Room to Number: " & curNum)
                    If ref IsNot Nothing Then
                        pickedRoom = MYactiveDoc.doc.GetElement(ref.ElementId)

                        ' The old number is captured before it is overwritten, because
                        ' renumviewnames searches for it in marks, names and notes.
                        oldNum = pickedRoom.Number
                        pickedRoom.Number = curNum
                        renumviewnames(oldNum, pickedRoom.Number, pickedRoom)
                        ' The document uses manual regeneration, so it is regenerated here to
                        ' bring the model up to date with the new number before the next pick.
                        mdoc.Document.Regenerate()
                        ' Start advances only after a room was actually numbered, so a cancelled
                        ' pick does not use up a number.
                        Start = Utils.incNoOrAlpha(Start, sigDig - 1)

                    Else
                        Exit Do
                    End If
                Catch ex As Exception
                    Exit Do
                End Try
            Loop

            RenumRooms.tbStart.text = Start.ToString
            ' OK commits the room numbers and all logged associated changes from this round
            ' together. Any other answer rolls them all back.
            If advancedErrorlogbox(log, "Associated Changes", "Apply", fieldsplit, rowsplit, "Item Type|Before|After", False, "RENUMBER ROOMS") = DialogResult.OK Then
                transStop(False, False)
            Else
                transRollBack(True)
            End If

        Loop

        canDoRooms.revert()


    End Sub
    ''' <summary>
    ''' This method is shared and uses the shared flags, mdoc and log. On Error Resume Next means
    ''' any failing statement is skipped and execution continues with the next one, so a single
    ''' element that cannot be changed does not stop the rest.
    ''' </summary>
    Public Shared Sub renumviewnames(oldNum As String, newNum As String, room As Room)
        Dim activeView As Autodesk.Revit.DB.View

        On Error Resume Next

        Dim textNotecollector As FilteredElementCollector


        Dim textnotefilter As ElementClassFilter
        ' Text elements are collected from the whole document, not only the active view.
        textnotefilter = New ElementClassFilter(GetType(TextElement))

        textNotecollector = New FilteredElementCollector(mdoc.Document)
        textNotecollector.WherePasses(textnotefilter)

        Dim TextElements As ICollection(Of Element) = textNotecollector.ToElements()
        Dim noteElement As Element

        If cbNotes Then
            ' Old numbers of three characters or fewer skip text processing, because such short
            ' substrings would match unrelated text. For example, "101" (length 3) only adds an
            ' error row, while "A101" (length 4) is processed.
            If oldNum.Length > 3 Then

                For Each noteElement In TextElements

                    Dim textNote As TextElement = noteElement

                    Dim textNoteString As String = textNote.Text

                    ' Contains is a case-sensitive substring test.
                    If textNoteString.Contains(oldNum) Then
                        textNote.Text = repString(textNoteString, oldNum, newNum)

                        log = log & "Text" & fieldsplit & textNoteString & fieldsplit & textNote.Text & rowsplit
                    End If

                Next
            Else
                log = log & "Error|Old number Length is too short for effective text note processing" & fieldsplit & oldNum & rowsplit
            End If
        End If

        If cbDoors Then


            Dim DoorFamFilter As ElementClassFilter
            DoorFamFilter = New ElementClassFilter(GetType(FamilyInstance))
            Dim DoorFamCatFilter As ElementCategoryFilter

            ' The class filter and the Doors category filter are combined, so only door family
            ' instances are returned.
            DoorFamCatFilter = New ElementCategoryFilter(BuiltInCategory.OST_Doors)


            Dim MyDoorfilter As LogicalAndFilter
            MyDoorfilter = New LogicalAndFilter(DoorFamFilter, DoorFamCatFilter)

            Dim DoorElements As ICollection(Of Element)

            Dim myDoorCollector As FilteredElementCollector
            myDoorCollector = New FilteredElementCollector(mdoc.Document)
            myDoorCollector.WherePasses(MyDoorfilter)
            DoorElements = myDoorCollector.ToElements()


            Dim DoorElement As Element


            For Each DoorElement In DoorElements

                Dim fi As FamilyInstance = CType(DoorElement, FamilyInstance)
                Dim DoorMark As String = GetSetParVal(fi, "Mark")

                ' Rooms are compared by element id, so only a door whose From or To room is the
                ' picked room qualifies.
                If DoorMark.Contains(oldNum) Then

                    Dim DoFrom As Boolean = False

                    ' DoFrom ends up True when either the From room or the To room is the picked
                    ' room.
                    Dim fromRoom As Room = myGetRoom(fi, roomType.FromRoom, , True)
                    If fromRoom IsNot Nothing Then
                        If fromRoom.Id.IntegerValue = room.Id.IntegerValue Then
                            DoFrom = True
                        End If
                    End If
                    Dim toRoom As Room = myGetRoom(fi, roomType.ToRoom, , True)
                    If toRoom IsNot Nothing Then
                        If toRoom.Id.IntegerValue = room.Id.IntegerValue Then
                            DoFrom = True
                        End If
                    End If

                    If DoFrom Then

                        ' The value returned by this call is logged as the After field.
                        Dim oParVal As String = GetSetParVal(fi, "Mark", repString(DoorMark, oldNum, newNum), , , , , , , , , , True)

                        log = log & "Door" & fieldsplit & DoorMark & fieldsplit & oParVal & rowsplit

                    End If
                End If
            Next
        End If

        If cbWindows Then


            Dim WindowFamFilter As ElementClassFilter
            WindowFamFilter = New ElementClassFilter(GetType(FamilyInstance))
            Dim WindowFamCatFilter As ElementCategoryFilter
            WindowFamCatFilter = New ElementCategoryFilter(BuiltInCategory.OST_Windows)


            Dim MyWindowfilter As LogicalAndFilter
            MyWindowfilter = New LogicalAndFilter(WindowFamFilter, WindowFamCatFilter)

            Dim WindowElements As ICollection(Of Element)

            Dim myWindowCollector As FilteredElementCollector
            myWindowCollector = New FilteredElementCollector(mdoc.Document)
            ' Windows are gathered by category with element types excluded.
            WindowElements = myWindowCollector.WherePasses(WindowFamCatFilter).WhereElementIsNotElementType.ToElements()

            Dim WindowElement As Element
            For Each WindowElement In WindowElements

                Dim fi As FamilyInstance = CType(WindowElement, FamilyInstance)
                Dim WindowMark As String = GetSetParVal(fi, "Mark")

                If WindowMark.Contains(oldNum) Then

                    Dim DoFrom As Boolean = False

                    ' Windows use the same From/To room test as doors, so only windows tied to the
                    ' picked room are changed.
                    Dim fromRoom As Room = myGetRoom(fi, roomType.FromRoom, , True)
                    If fromRoom IsNot Nothing Then
                        If fromRoom.Id.IntegerValue = room.Id.IntegerValue Then
                            DoFrom = True
                        End If
                    End If
                    Dim toRoom As Room = myGetRoom(fi, roomType.ToRoom, , True)
                    If toRoom IsNot Nothing Then
                        If toRoom.Id.IntegerValue = room.Id.IntegerValue Then
                            DoFrom = True
                        End If
                    End If

                    If DoFrom Then

                        Dim oParVal As String = GetSetParVal(fi, "Mark", repString(WindowMark, oldNum, newNum), , , , , , , , , , True)

                        log = log & "Window" & fieldsplit & WindowMark & fieldsplit & oParVal & rowsplit

                    End If
                End If
            Next
        End If

        If cbViews Then

            Dim viewFamCatFilter As ElementClassFilter

            ' The View class filter returns every View element in the document, view templates
            ' included.
            viewFamCatFilter = New ElementClassFilter(GetType(Autodesk.Revit.DB.View))

            Dim ViewElements As ICollection(Of Element)

            Dim myViewCollector As FilteredElementCollector
            myViewCollector = New FilteredElementCollector(mdoc.Document)
            myViewCollector.WherePasses(viewFamCatFilter)

            ViewElements = myViewCollector.ToElements()

            ' The same length rule as for text notes applies here, so short old numbers produce an
            ' error row instead of view renames.
            If oldNum.Length > 3 Then

                Dim ViewElement As Element


                For Each ViewElement In ViewElements
                    ' The activeView variable is reused here as the loop variable.
                    activeView = ViewElement
                    ' Revit refuses a duplicate view name. With Resume Next that view keeps its
                    ' name, and no row is logged for it.
                    On Error Resume Next
                    If activeView.Name.Contains(oldNum) Then
                        Dim oldViewName As String = activeView.Name

                        activeView.Name = repString(activeView.Name, oldNum, newNum)
                        If activeView.Name <> oldViewName Then log = log & "View Name" & fieldsplit & oldViewName & fieldsplit & activeView.Name & rowsplit
                        Dim titleOnSheet As String
                        ' The sheet title is checked only for views whose name contained the old
                        ' number.
                        titleOnSheet = GetSetParVal(ViewElement, "title on sheet")

                        If titleOnSheet.Contains(oldNum) Then
                            Dim replacedTitle As String = repString(titleOnSheet, oldNum, newNum)

                            Dim newTitle As String = GetSetParVal(ViewElement, "title on sheet", replacedTitle)

                            log = log & "Title on Sheet" & fieldsplit & titleOnSheet & fieldsplit & newTitle & rowsplit
                        End If
                    End If
                Next
            Else

                log = log & "Error|Old number Length is too short for effective view name processing" & fieldsplit & oldNum & rowsplit
            End If

        End If


    End Sub
End Class



''' <summary>
''' Records the original visibility of the Rooms category and its Reference subcategory in one view,
''' so that changes made to allow picking can be undone.
''' </summary>
Public Class roomRefVisibility
    Public Property VisRooms As Boolean
    Public Property VisRoomRefs As Boolean
    Public Property CanRoomsBePicked As Boolean
    Public Property RoomsCat As Category
    Public Property RoomsRefCat As Category
    Public Property activeView As View
    Public Property ControlledByTemplate As Boolean
    Public Property alteredState As Boolean
    Public Property canBeAltered As Boolean
    Public Property ItemsNotControlledByTemplate As String
    Public Sub New(av As View)

        CanRoomsBePicked = False
        alteredState = False
        ItemsNotControlledByTemplate = ""

        activeView = av
        RoomsCat = av.Document.Settings.Categories("Rooms")
        ' The subcategory is looked up by its name, "Reference".
        RoomsRefCat = RoomsCat.SubCategories("Reference")

        If av IsNot Nothing Then
            VisRooms = RoomsCat.Visible(av)

            ' If rooms are already visible, they can be picked and nothing in the view is changed.
            If VisRooms Then
                CanRoomsBePicked = True
            Else
                VisRoomRefs = RoomsRefCat.Visible(av)

                isControlledByTemplate()

                ' In the template-controlled case nothing is altered. CanRoomsBePicked stays
                ' False, and renumber reports the template as the reason.
                If ControlledByTemplate And VisRooms = False Then
                ElseIf RoomsCat.AllowsVisibilityControl(av) = False And VisRooms = False Then
                    canBeAltered = False
                Else
                    ' This branch is reached only when VisRooms is False. The first test has
                    ' already excluded template control in that case, so makeVisible always runs
                    ' here.
                    canBeAltered = True
                    If ControlledByTemplate = False Then
                        makeVisible()
                        CanRoomsBePicked = True
                    End If

                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' The method starts its own transaction only when none is open, and commits only that
    ''' transaction. It returns True and sets alteredState when it changed anything.
    ''' </summary>
    Public Function makeVisible() As Boolean
        If VisRoomRefs = False Or VisRooms = False Then
            Dim t As New Transaction(activeView.Document, "UnHide Room References")
            If activeView.Document.IsModifiable = False Then
                t.Start()
            End If
            If VisRooms = False Then
                RoomsCat.Visible(activeView) = True
            End If
            If VisRoomRefs = False Then
                RoomsRefCat.Visible(activeView) = True
            End If
            activeView.Document.Regenerate()
            Dim tuidoc = New UIDocument(activeView.Document)
            ' The active view is refreshed so the newly shown rooms can be picked right away.
            tuidoc.RefreshActiveView()

            If t.HasStarted Then
                t.Commit()
            End If
            alteredState = True
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Only categories that were originally hidden are set back to hidden. Categories that were
    ''' already visible are never touched.
    ''' </summary>
    Public Function revert() As Boolean
        'reverts to state before the view altered
        If alteredState Then
            Dim t As New Transaction(activeView.Document, "Hide Room References")
            If activeView.Document.IsModifiable = False Then
                t.Start()
            End If
            If VisRooms = False Then
                RoomsCat.Visible(activeView) = VisRooms
            End If
            If VisRoomRefs = False Then
                RoomsRefCat.Visible(activeView) = VisRoomRefs
            End If
            activeView.Document.Regenerate()
            Dim tuidoc = New UIDocument(activeView.Document)
            tuidoc.RefreshActiveView()
            If t.HasStarted Then
                t.Commit()
            End If
            alteredState = False
            Return True
        End If
        Return False
    End Function

    Public Function isControlledByTemplate() As Boolean
        ' A ViewTemplateId of -1 means the view has no template.
        If activeView.ViewTemplateId.IntegerValue <> -1 Then
            Dim nonControlledIds = CType(myGetElement(activeView.ViewTemplateId, activeView.Document), View).GetNonControlledTemplateParameterIds
            Dim hi As String = ""

            ' If the model visibility parameter is among the template's non-controlled parameters,
            ' the view's own category visibility applies, so the method returns False at once. In
            ' that case ItemsNotControlledByTemplate is left empty. Otherwise the names collected
            ' so far are joined with ", ", for example "A, B, ".
            For Each ei In nonControlledIds
                Dim lo = getBuiltInParameterName(ei.IntegerValue)
                hi = hi & lo & ", "
                If lo = "VIS_GRAPHICS_MODEL" Then
                    ControlledByTemplate = False
                    Return False

                End If
            Next ei

            ItemsNotControlledByTemplate = hi
            ControlledByTemplate = True

            Return True
        Else
            ControlledByTemplate = False
            Return False
        End If

    End Function


End Class
