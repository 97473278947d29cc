' Renumbers door, window or elevation marks by combining a room's number with a pattern set on a
' grid row of RenumDoorsForm. Three Revit external commands differ only in the category word they
' pass to doorwinNumberClass.renumDoorWina. That method shows the form and then works in one of
' two ways: the user picks a room and its elements one by one, or every matching instance is
' grouped by the room containing its midpoint and each group is numbered from 1. buildNo turns a
' room number and a running count into the text written to the parameter, and number2alpha chooses
' digits or letters for the count. While picking, the Rooms reference subcategory is made visible
' in views without a template and restored afterwards.
Option Explicit On

Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports System.Windows.Forms

''' <summary>
''' The elevation command calls Utils.myDocInit, checks the license and opens a transaction before
''' renumbering. Execute returns Succeeded whatever the renumber outcome, because renumDoorWina
''' catches its own exceptions.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual), Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual), Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.UsingCommandData)>
Public Class distRenumDoorWinaElev
    Implements IExternalCommand

    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim rvtApp = commandData.Application.Application
        Dim doc = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        ' myDocInit runs before renumDoorWina reads MYactiveUIDoc.uidoc and MYactiveDoc.doc.
        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        Utils.transStart("RenumberElevations", False)
        doorwinNumberClass.renumDoorWina("Elevations", MYactiveUIDoc.uidoc)
        Utils.transStop(True, False, False)
        Return Result.Succeeded

    End Function

End Class
''' <summary>
''' The door command opens no transaction of its own. It relies on the one renumDoorWina starts,
''' then still calls transStop after it.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual), Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual), Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.UsingCommandData)>
Public Class distRenumDoorWinaDoor
    Implements IExternalCommand

    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim rvtApp = commandData.Application.Application
        Dim doc = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        doorwinNumberClass.renumDoorWina("Doors", MYactiveUIDoc.uidoc)
        Utils.transStop(True, False, False)
        Return Result.Succeeded

    End Function

End Class
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual), Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual), Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.UsingCommandData)>
Public Class distRenumDoorWinaWindows
    Implements IExternalCommand

    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim rvtApp = commandData.Application.Application
        Dim doc = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        Utils.transStart("RenumberDoorWin", False)
        doorwinNumberClass.renumDoorWina("Windows", MYactiveUIDoc.uidoc)
        Utils.transStop(True, False, False)
        Return Result.Succeeded

    End Function

End Class


''' <summary>
''' Holds the renumbering workflow and the mark-building helpers; every member is Shared.
''' </summary>
Public Class doorwinNumberClass

    ''' <summary>
    ''' Runs the whole renumber inside its own transaction. sType must be "Doors", "Windows" or
    ''' "Elevations", and it selects the selection filter and the category; for elevations the
    ''' picking mode writes "View Name" instead of "Mark". The form is shown again at reget after
    ''' the filter dialog and when a pick returns Nothing. Closing it with anything but OK skips
    ''' straight to the visibility restore.
    ''' </summary>
    Public Shared Sub renumDoorWina(ByVal sType As String, ByVal mdoc As UIDocument)

        Utils.transStart("RenumberDoorWin", False)
        Try

            ' The Rooms "Reference" subcategory is toggled so room reference lines show while
            ' picking. If the view cannot control its visibility, the command stops before the
            ' form opens.
            Dim refCategory As Category = mdoc.Document.Settings.Categories.Item("Rooms").SubCategories.Item("Reference")
            If Not refCategory.AllowsVisibilityControl(mdoc.ActiveView) Then
                MsgBox("Unable to renumber " & sType & " in this view.")
                Exit Sub
            End If
            ' Original visibility, put back on cancel and at the end.
            Dim bWasVisible As Boolean = refCategory.Visible(mdoc.ActiveView)
            Dim renumForm As New RenumDoorsForm(sType)
            ' With rmNo Nothing, buildNo uses the room-number cell's own value, so the sample
            ' shows the pattern with a count of 1.
            renumForm.lblSample.Text = "Sample: " & buildNo(Nothing, 1, renumForm.dgDoor.Rows.Item(0))
reget:
            If DialogResult.OK = renumForm.ShowDialog Then
                Dim rmFilter As ISelectionFilter = New RoomSelectionFilter
                Dim drFilter As ISelectionFilter
                Dim drName As String
                Dim rmOptName As String = "Mark"
                Dim drType As BuiltInCategory
                If sType = "Doors" Then
                    drFilter = New DoorSelectionFilter
                    drName = "Door"
                    drType = BuiltInCategory.OST_Doors
                ElseIf sType = "Windows" Then
                    drFilter = New WindowSelectionFilter
                    drName = "Window"
                    drType = BuiltInCategory.OST_Windows
                ElseIf sType = "Elevations" Then
                    drFilter = New ViewSelectionFilter
                    drName = "Elevation"
                    rmOptName = "View Name"
                    drType = BuiltInCategory.OST_Elev
                End If
                ' ActiveControl tells which button closed the dialog. cmdFilterSet opens
                ' filterForm over the parameter names of the category's first family type plus
                ' ARSchedule.extraPars, stores the chosen filter in tbFilter and returns to the
                ' form without renumbering.
                If renumForm.ActiveControl.Equals(renumForm.cmdFilterSet) Then
                    Dim pelem As Element = ARSchedule.getFirstFamilyTypebyBuiltInCategory(drType)
                    If pelem IsNot Nothing Then
                        Dim args() As String = Utils.ListParsArray(pelem.Parameters, False, Nothing, False)
                        args = Utils.combineArrays(args, ARSchedule.extraPars(), True)
                        Dim fs As New filterForm(args, renumForm.tbFilter.Text, False)
                        If DialogResult.OK = fs.ShowDialog Then
                            If renumForm.tbFilter.Text <> filterForm.pubFilter Then
                                renumForm.tbFilter.Text = filterForm.pubFilter
                                GoTo reget
                            End If
                        End If
                    Else
                        MsgBox("No items of type " & drType.ToString)
                    End If
                    GoTo reget
                End If
                Dim drNo As Integer = 1
                Try
                    ' A ViewTemplateId of -1 means no template governs the view, so category
                    ' visibility can be set directly. Failures here are swallowed so renumbering
                    ' still proceeds.
                    If mdoc.ActiveView.ViewTemplateId.IntegerValue = -1 Then
                        refCategory.Visible(mdoc.ActiveView) = True
                    End If
                Catch ex As Exception
                End Try
                ' Picking mode runs unless cmdAllDoors closed the form. Its outer loop leaves only
                ' through Exit Sub or GoTo reget, so the bulk branch below is reached only from
                ' cmdAllDoors.
                If Not renumForm.ActiveControl.Name.Equals(renumForm.cmdAllDoors.Name) Then
                    Do
                        Dim rmref As Reference
                        Try
                            ' PickObject throws when the user cancels; here that ends the command
                            ' after restoring visibility.
                            rmref = MYactiveUIDoc.uidoc.Selection.PickObject(ObjectType.Element, rmFilter, "Pick Room for Associations")
                        Catch ex As Exception
                            If mdoc.ActiveView.ViewTemplateId.IntegerValue = -1 Then
                                refCategory.Visible(mdoc.ActiveView) = bWasVisible
                            End If
                            Exit Sub
                        End Try
                        If rmref Is Nothing Then
                            GoTo reget
                        End If
                        Dim aRoom As Room = MYactiveDoc.doc.GetElement(rmref.ElementId)
                        Dim rmFullNo As String = aRoom.Number
                        Dim rmName As String = aRoom.Name
                        ' Each element picked for the current room gets the room number and the
                        ' next count. For example, a pattern of room cell, a "-" cell and a
                        ' Numeric count cell gives "101-1", then "101-2" for room "101".
                        Do
                            Dim rmDrref As Reference
                            Dim dr As Element
                            Try
                                rmDrref = MYactiveUIDoc.uidoc.Selection.PickObject(ObjectType.Element, drFilter, "Select " & drName)
                            Catch ex As Exception
                                ' Cancelling an element pick resets the count to 1 and returns to
                                ' picking another room.
                                drNo = 1
                                GoTo next1
                            End Try
                            If rmDrref Is Nothing Then
                                GoTo reget
                            Else
                                dr = MYactiveDoc.doc.GetElement(rmDrref.ElementId)
                                Utils.GetSetParVal(dr, rmOptName, buildNo(rmFullNo, drNo, renumForm.dgDoor.Rows.Item(0)), False, Nothing, False, Nothing, False, -1, False, False, Nothing, True, False)
                                drNo = drNo + 1
                                ' Regenerating after each write makes the new value current before
                                ' the next pick.
                                MYactiveDoc.doc.Regenerate()
                            End If
                        Loop
next1:
                    Loop
                End If


                If MsgBoxResult.Yes = MsgBox("Really update all door numbers?", vbYesNo) Then
                    Dim logStr As String = ""
                    ' Instances of the category are narrowed by the filter text chosen in the
                    ' form.
                    Dim doors As IList(Of Element) = ARSchedule.getInstancesbyBuiltInCategory(drType, renumForm.tbFilter.Text, True)
                    If doors.Count = 0 Then MsgBox("No doors found for processing.")
                    ' Keyed by room id integer, so rooms are numbered in ascending id order and
                    ' elements within a room in collection order.
                    Dim rmList As New SortedList(Of Integer, List(Of FamilyInstance))
                    For Each aDoor As FamilyInstance In doors
                        Dim doorLoc As New XYZ
                        Dim myRm As Room
                        ' Room lookup first tries the midpoint in the phase the element was
                        ' created in, then without a phase, then myGetRoom toward its ToRoom side.
                        ' Elements with no midpoint or no room are only logged.
                        doorLoc = Utils.minMaxMid(aDoor, True, True)
                        If doorLoc Is Nothing Then
                            logStr &= "Mid point not found for door ID:" & aDoor.Id.IntegerValue.ToString & "}"
                        Else
                            Dim myphaseid As ElementId = aDoor.Parameter(BuiltInParameter.PHASE_CREATED).AsElementId
                            myRm = mdoc.Document.GetRoomAtPoint(doorLoc, myGetElement(myphaseid, Nothing))
                            If myRm Is Nothing Then
                                myRm = mdoc.Document.GetRoomAtPoint(doorLoc)
                            End If

                            If myRm Is Nothing Then myRm = myGetRoom(aDoor, roomType.ToRoom, True, True)
                            If myRm Is Nothing Then
                                logStr &= "Failed to find room for door{" & aDoor.Id.IntegerValue & "}"
                            Else
                                If rmList.ContainsKey(myRm.Id.IntegerValue) Then
                                    Dim i As Integer = rmList.IndexOfKey(myRm.Id.IntegerValue)
                                    Dim kvp As KeyValuePair(Of Integer, List(Of FamilyInstance)) = rmList.ElementAt(i)
                                    ' The KeyValuePair is a copy, but its Value is the same List
                                    ' object that rmList holds, so Add updates the group.
                                    kvp.Value.Add(aDoor)
                                Else
                                    Dim arci As New List(Of FamilyInstance)
                                    arci.Add(aDoor)
                                    rmList.Add(myRm.Id.IntegerValue, arci)
                                End If
                            End If
                        End If
                    Next

                    For Each kvp As KeyValuePair(Of Integer, List(Of FamilyInstance)) In rmList
                        ' The count restarts at 1 for each room. Elements in a room with an empty
                        ' Number are logged and do not use up a count.
                        drNo = 1
                        Dim changed As Boolean = False
                        Dim myRm As Room = myGetElement(New ElementId(kvp.Key), Nothing)
                        For Each itm As FamilyInstance In kvp.Value
                            Dim oldMark As String = Utils.GetSetParVal(itm, "Mark", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                            If String.IsNullOrEmpty(myRm.Number) Then
                                logStr &= "Ignoring door '" & oldMark & "' belonging to unnumbered room}"
                            Else
                                Dim newMark As String = buildNo(myRm.Number, drNo, renumForm.dgDoor.Rows.Item(0))
                                ' A mark is written only when it differs from the built one, and
                                ' only writes reported through changed are logged.
                                If newMark <> oldMark Then
                                    Dim tn As String = Utils.GetSetParVal(itm, "Mark", newMark, False, Nothing, False, Nothing, False, -1, changed, False, Nothing, True, False)
                                    If changed Then logStr &= "Updated door '" & oldMark & "' to{" & tn & "}"
                                End If
                                drNo = drNo + 1
                            End If
                        Next
                    Next
                    ' Log entries use "{" between columns and "}" at each end, matching the two
                    ' headings "Result{Number". Column widths come from the stored setting
                    ' "LogWidths"/"AllDoors" (default "300{150"), go to the log box and are saved
                    ' back afterwards.
                    Dim str As String = ""
                    Utils.getSetStrVar("LogWidths", str, "AllDoors", False, "300{150", False, Nothing)
                    Dim sizes As String() = str.Split("{"c)
                    Utils.advancedErrorlogbox(logStr, "Door Renumber Log", "OK", "{", "}", "Result{Number", False, "RENUMBER DOORS", False, 1, 0, 0, Nothing, False, True, sizes, True, True, True, "", False, False, Nothing, False, Nothing, False)
                    str = Utils.arrayToString(sizes, "{", False)
                    Utils.getSetStrVar("LogWidths", str, "AllDoors", True, "300{150", False, Nothing)
                End If
            End If
            ' This restore runs after both the OK and the non-OK paths of the form.
            Try
                If mdoc.ActiveView.ViewTemplateId.IntegerValue = -1 Then
                    refCategory.Visible(mdoc.ActiveView) = bWasVisible
                End If
            Catch ex As Exception
                Utils.writelog("Failed in renumdoorwina: " & ex.Message & ex.StackTrace, "", False, False, False, False, True, False)
            End Try
        Catch ex As Exception
            ' Any other failure is logged and shown, and the transaction is still closed below.
            Utils.writelog("Failed in renumdoorwina: " & ex.Message & ex.StackTrace, "", False, False, False, False, True, False)
            MsgBox("Renumbering of " & sType & " did not complete: " & ex.Message)
        End Try
        Utils.transStop(True, False, False)
    End Sub
    ''' <summary>
    ''' Concatenates one piece per grid column in the order getColumnOrder returns. The colDrNo
    ''' cell's format word sets the count style, colRmNo takes rmNo (or its own cell value when rmNo
    ''' is Nothing), and every other cell adds its value. For example, if myValue returns cell text,
    ''' columns "D", colRmNo, "-" and colDrNo set to Numeric, with rmNo "101" and drNo 2, give
    ''' "D101-2".
    ''' </summary>
    Public Shared Function buildNo(rmNo As String, drNo As Integer, rv As System.Windows.Forms.DataGridViewRow) As String
        Dim retval As String = ""
        Dim args(rv.Cells.Count - 1) As String
        Dim grd As DataGridView = rv.Cells(0).DataGridView
        Dim colNumOrder As Integer() = RenumDoorsForm.getColumnOrder(grd)

        Dim numLocal As Integer = 0
        For j As Integer = 0 To colNumOrder.GetUpperBound(0)
            Dim dgc As DataGridViewColumn = grd.Columns.Item(colNumOrder(j))
            If dgc.Name = "colDrNo" Then
                Dim cv As String = CStr(rv.Cells(colNumOrder(j)).Value)
                ' A format word other than the three keeps the previous style, and numLocal starts
                ' at 0, which means digits. A drNo of 0 or less is printed as 1.
                If cv = "AlphaUpper" Then
                    numLocal = 1
                ElseIf cv = "AlphaLower" Then
                    numLocal = 2
                ElseIf cv = "Numeric" Then
                    numLocal = 0
                End If

                If drNo > 0 Then
                    retval &= number2alpha(drNo, numLocal)
                Else
                    retval &= number2alpha(1, numLocal)
                End If

            ElseIf dgc.Name = "colRmNo" Then
                If rmNo IsNot Nothing Then
                    retval &= rmNo
                Else
                    retval &= myValue(rv.Cells(colNumOrder(j)))
                End If

            Else
                retval &= myValue(rv.Cells(colNumOrder(j)))
            End If
        Next

        Return retval
    End Function
    ''' <summary>
    ''' Older fixed layout: cell 0, then the count unless cell 1 reads "None", then cell 2, rmNo and
    ''' cell 4. The count is added again unless cell 5 reads "None", followed by cell 6. Cells 1, 3
    ''' and 5 are never appended themselves.
    ''' </summary>
    Public Shared Function buildNoold(rmNo As String, dno As String, rv As System.Windows.Forms.DataGridViewRow) As String
        Dim retval As String = CStr(rv.Cells(0).Value)
        If myValue(rv.Cells(1)) <> "None" Then retval &= dno
        retval &= myValue(rv.Cells(2)) & rmNo & myValue(rv.Cells(4))
        If myValue(rv.Cells(5)) <> "None" Then retval &= dno
        retval &= myValue(rv.Cells(6))
        Return retval
    End Function
    ''' <summary>
    ''' A value of 0 gives decimal digits and 1 gives the upper-case column name from ExcelUtils;
    ''' any other value gives that name lower-cased.
    ''' </summary>
    Public Shared Function number2alpha(i As Integer, alphaLocal As Integer) As String
        If alphaLocal = 0 Then
            number2alpha = i.ToString
        ElseIf alphaLocal = 1 Then
            number2alpha = ExcelUtils.getIntegerAsColumnName(i)
        Else
            number2alpha = ExcelUtils.getIntegerAsColumnName(i).ToLower
        End If
    End Function
End Class
