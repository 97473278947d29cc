' Reads and writes room data between the active Revit project and a spreadsheet, and creates
' unplaced rooms from a sheet of names and counts. Execute stores the UI document and application
' in shared fields, then main shows a dialog in a loop. The export, import and template buttons
' run their action and return to the dialog. Create runs only after the user confirms the phase,
' and then leaves the loop for the creation pass. The shared outFile path is set by main before
' export or import read it, so those two must only be called from main.
Imports System.Windows.Forms
Imports System.Xml
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.Attributes
Imports System.ComponentModel

''' <summary>
''' Manual transaction mode means Revit opens no transaction for this command, so every model change
''' here must sit inside the transStart/transStop calls.
''' </summary>
<Transaction(TransactionMode.Manual), Journaling(JournalingMode.NoCommandData)>
Public Class AddRooms
    Implements IExternalCommand
    ''' <summary>
    ''' Shared so the helper functions in this class can reach the active UI document without taking
    ''' it as a parameter.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    ''' <summary>
    ''' Spreadsheet path taken from the dialog's text box; export and import read it instead of
    ''' taking a parameter.
    ''' </summary>
    Public Shared outFile As String
    ''' <summary>
    ''' Fields are filled before main runs because main and its helpers read them. transStop still
    ''' runs when main leaves early through Exit Sub, because control returns here.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        app = commandData.Application.Application
        Dim doc As Autodesk.Revit.DB.Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        regularCheckLicense()
        main()

        transStop(True, False, Nothing)
        Return Result.Succeeded
    End Function

    ''' <summary>
    ''' Creation needs the phase chosen inside the dialog loop and the sheet read there, so both
    ''' live in locals declared before the Do.
    ''' </summary>
    Public Sub main()


        If mdoc.Document.IsFamilyDocument Then
            MsgBox("This routine only works in project files. Aborted.")
            Exit Sub
        End If


        ' Opened before the dialog; the import and room-creation steps below open their own named
        ' transactions after this one.
        transStart("ImportExport", False)
        Dim dlg As New AddRoomsForm

        Dim cnt As Integer = 0

        ' A blank path box is filled with a default file name, so the first dialog shows a usable
        ' target.
        If dlg.tbFile.Text = "" Then
            dlg.tbFile.Text = arSaveTo & excelFileName("importrooms")
        End If
        outFile = dlg.tbFile.Text

        Dim data(,) As String
        Dim myphase As Phase = Nothing
        ' Repeats until the user cancels, which exits the Sub, or confirms the create phase, which
        ' leaves the loop. Every other button, and every failed check, shows the dialog again.
        Do
            If dlg.ShowDialog = DialogResult.OK Then
                outFile = dlg.tbFile.Text
                ' Which button closed the dialog is read from the form's ActiveControl; the final
                ' Else treats any other control as Create.
                If dlg.ActiveControl.Equals(dlg.cmdExport) Then

                    If fileOverwrite(outFile, True, True) Then
                        export(dlg.cbWriteOnly.Checked)
                    End If

                ElseIf dlg.ActiveControl.Equals(dlg.cmdImport) Then

                    If Not System.IO.File.Exists(outFile) Then
                        MsgBox(wrap(outFile, False, False, ",") & " does not exist. Please rectify.")
                    Else
                        transStart("Importing Room Data", False)
                        import()
                        transStop(False, False, Nothing)
                    End If

                ElseIf dlg.ActiveControl.Equals(dlg.cmdTemplate) Then

                    If fileOverwrite(outFile, True, True) Then
                        Dim rmfilter As New RoomFilter

                        ' Counted first so an empty project gives a message instead of an empty
                        ' template.
                        Dim countrooms As Integer = New FilteredElementCollector(mdoc.Document).WherePasses(rmfilter).ToElements.Count

                        If countrooms > 0 Then
                            Dim myCat As Category = getCat("Rooms", "", Nothing, BuiltInCategory.INVALID)
                            Dim myCatList As New List(Of Category)
                            myCatList.Add(myCat)

                            Dim myparams() As String = tableParVals(myCatList, True, True, False, Nothing, True, Nothing, False, False, ":", True, Nothing, False, Nothing, Nothing, False, False, False, False)

                            If Not myparams Is Nothing Then

                                ' Each name moves up one slot, then slots 0 and 1 are set to Name
                                ' and count, so the template's first two headers match what the
                                ' create path checks for.
                                Dim outparams(myparams.GetUpperBound(0) + 2) As String
                                For i As Integer = 0 To myparams.GetUpperBound(0)
                                    outparams(i + 1) = myparams(i)
                                Next i
                                outparams(0) = "Name"
                                outparams(1) = "count"

                                myparams = checkForDuplicates(outparams)

                                Dim data2(,) As String = tableParVals(myCatList, True, True, False, myparams, False, Nothing, False, False, ":", True, Nothing, False, Nothing, Nothing, False, False, False, False)
                                If Not data2 Is Nothing Then
                                    For i As Integer = 0 To data2.GetUpperBound(0)
                                        ' Column 1 of every data row is set to 1, so each listed
                                        ' room creates one instance unless the user edits it.
                                        data2(i, 1) = "1"
                                    Next i
                                    ExcelWrite(outFile, data2, myparams, True, False, False, Nothing, True, False, True, Nothing, False, False, ":")
                                    ExcelOpen(wrap(outFile, False, False, ","), False, False)
                                End If
                            End If
                        Else
                            MsgBox("No rooms in this file. Unable to create file.")
                        End If
                    End If
                Else ' is cmdCreate
                    If Not System.IO.File.Exists(outFile) Then
                        MsgBox(wrap(outFile, False, False, ",") & " does not exist. Please rectify.")
                        Continue Do
                    End If

                    ' Headers are in row 0. Column 0 must be Name and column 1 must be Count,
                    ' compared without regard to case; other columns are parameter names.
                    data = ExcelRead(outFile, 0, 0, False, -1, "", False, Nothing, False, False, "Select Sheet")
                    cnt = 0

                    If LCase(data(0, 0)) <> "name" Then
                        MsgBox("First column must be called Name")
                        Continue Do
                    ElseIf LCase(data(0, 1)) <> "count" Then
                        MsgBox("Second column must be called Count")
                        Continue Do

                    End If
                    Try
                        ' Uses the active view's Phase parameter. Any exception is swallowed, and
                        ' a Nothing result falls through to the search below.
                        myphase = getPhaseByName(getPhaseNameByID(myParameter(mdoc.Document.ActiveView, "Phase").AsElementId, mdoc.Document), mdoc.Document)
                    Catch ex As Exception

                    End Try
                    ' Fallback search through the project phases, stopping at the one named New
                    ' Construction.
                    If myphase Is Nothing Then


                        Dim activeView As Autodesk.Revit.DB.View = mdoc.ActiveView
                        For Each myphase In mdoc.Document.Phases
                            If myphase.Name = "New Construction" Then
                                Exit For
                            End If
                        Next


                    End If

                    ' Answering No returns to the dialog rather than cancelling the command.
                    If MsgBoxResult.Yes = MsgBox("Creating Rooms in the " & wrap(myphase.Name, False, False, ",") & " phase. Continue", MsgBoxStyle.YesNo) Then
                        Exit Do
                    End If
                End If
            Else
                Exit Sub

            End If
        Loop

        ' Everything up to transStop below is one transaction, so an abort rolls back every room
        ' made in this pass.
        transStart("Room Creation", False)

        data = myRemoveTailingBlankRows(data, 0)

        Dim myProg As ProgressForm = Utils.progressBar(data.GetUpperBound(0), "Creating Rooms", True)

        Dim unexportabletype As Boolean = False


        Dim myBadString As String = ""

        ' Row 0 is the header, so data starts at row 1; rows with a blank name are skipped without
        ' a log entry.
        For row = 1 To UBound(data)

            Dim roomname As String = data(row, 0)
            If String.IsNullOrWhiteSpace(roomname) Then
                Continue For
            End If

            Dim count As Integer = 1


            ' Rooms are created only inside this block, so a row whose count cell is blank creates
            ' nothing. A non-numeric count is logged and skipped.
            If Not String.IsNullOrWhiteSpace(data(row, 1)) Then
                Try
                    count = CInt(data(row, 1))

                Catch ex As Exception
                    ' Log entries use { between fields and } to end an entry, matching the
                    ' separators passed to advancedErrorlogbox.
                    myBadString &= "Invalid count for: " & roomname & "}"
                    Continue For
                End Try


                myProg.pBar.PerformStep()
                myProg.label.Text = "Creating Room: " & roomname & " - Count: " & count

                myBadString &= "Creating Room(s){" & roomname & "{Instances: " & count & "}"
                ' NewRooms2 makes the given number of unplaced rooms in the chosen phase; the
                ' returned ids are turned into an ElementSet for the loop.
                Dim myRooms As ElementSet = IDsetAsElementSet2014(mdoc.Document.Create.NewRooms2(myphase, CInt(data(row, 1))), Nothing)

                For Each r As Room In myRooms

                    r.Name = data(row, 0)
                    cnt += 1
                    For col = 2 To UBound(data, 2)
                        ' Room numbers must be unique. A number held by another room is logged and
                        ' left unset. With a count of 3 and number 101, the first new room takes
                        ' 101 and the next two fail because the first now holds it.
                        If LCase(data(0, col)) = "number" Then
                            Dim othername As Room = getRoombyNumber(data(row, col))
                            If othername Is Nothing OrElse othername.Id.Equals(r.Id) Then
                                r.Number = data(row, col)
                                myBadString &= "-- Number set{" & data(row, col) & "}"

                            Else
                                myBadString &= "-- Existing Room Number. Setting failed{" & data(row, col) & "}"
                                myBadString &= "-- Room Number is{" & r.Number & "}"
                            End If
                        ElseIf data(0, col) = "Ignore" Then
                            'do nothing
                        Else
                            ' Level cannot be set on these rooms. The first Level column is logged
                            ' once and renamed to Ignore in the header, so later rooms and rows
                            ' skip it.
                            If LCase(data(0, col)) = "level" And Not unexportabletype Then
                                myBadString &= "-- Unable to set room Level}"
                                unexportabletype = True
                                data(0, col) = "Ignore"
                                Continue For
                            End If

                            Dim updated As Boolean = False
                            ' Any other header is treated as a parameter name; the updated flag
                            ' reports whether a value was written, and only then is it logged.
                            GetSetParVal(r, data(0, col), data(row, col), False, Nothing, False, Nothing, False, -1, updated, False, Nothing, False, False)
                            If updated Then
                                myBadString &= "-- Updated " & wrap(data(0, col), False, False, ",") & "{" & data(row, col) & "}"
                            End If

                        End If
                    Next
                Next


                ' DoEvents lets the progress form handle input so Abort can be set. On abort the
                ' flag is cleared and the transaction is rolled back.
                System.Windows.Forms.Application.DoEvents()
                If Abort = True Then
                    myProg.Close()
                    Abort = False
                    transRollBack(True)

                    Exit Sub
                End If
            End If


        Next
        myProg.Close()

        transStop(False, False, Nothing)
        ' The total goes first so it shows as the top entry of the log.
        myBadString = "Created " & cnt.ToString & " rooms}" & myBadString

        advancedErrorlogbox(myBadString, "Room Creation Log", "OK", "{", "}", "Info 1{Info 2{Info 3", False, "IMPORT EXPORT ROOMS", False, 2, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)

    End Sub
    ''' <summary>
    ''' Returns the first room in the document whose Number equals the given string, or Nothing when
    ''' none matches. With no document given, it searches the active one.
    ''' </summary>
    Public Shared Function getRoombyNumber(number As String, Optional localdoc As Document = Nothing) As Room
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc

        Dim myRmFilter As New RoomFilter
        Dim myRmCollect As New FilteredElementCollector(localdoc)

        ' WherePasses narrows the collector itself, so the query below sees only rooms; the
        ' element list returned here is not kept.
        myRmCollect.WherePasses(myRmFilter).ToElements()
        Dim myRoom1 = From element In myRmCollect Where TryCast(element, Room).Number = number Select element
        For Each elem As Room In myRoom1
            Return elem
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Writes one row per room to outFile using the current parameter list. With writeableonly set,
    ''' only parameters that can be written are listed. Returns False when no parameters or no data
    ''' are found.
    ''' </summary>
    Private Function export(writeableonly As Boolean) As Boolean

        ' component data
        Dim myCat As Category = getCat("Rooms", "", Nothing, BuiltInCategory.INVALID)
        Dim myCatList As New List(Of Category)
        myCatList.Add(myCat)

        ' The first call only collects parameter names; the second, further down, gets values for
        ' the filtered name list.
        Dim myparams() As String = tableParVals(myCatList, writeableonly, True, False, Nothing, True, Nothing, False, False, ":", True, Nothing, False, Nothing, Nothing, False, False, False, False)
        Dim removeParams As String() = {
        "Family Name",
        "Image",
        "Area",
        "Volume",
        "Perimeter",
        "Category",
        "Computation Height",
        "Level",
        "Phase Id",
        "Unbounded",
        "Upper Limit",
        "Number"
        }


        ' These parameters are dropped from the export. Number is put back as the third column,
        ' or as the last column when fewer than two remain.
        If myparams Is Nothing Then Return False
        Dim myArr As List(Of String) = myparams.myRemoveVals(removeParams, True)
        ' For example, five remaining names put Number at index 2. With one or two names left,
        ' Number goes last.
        myArr.Insert(Math.Min(2, myArr.Count), "Number")


        myparams = myArr.ToArray

        myparams = checkForDuplicates(myparams)
        Dim mydata(,) As String = tableParVals(myCatList, writeableonly, True, False, myparams, False, Nothing, False, False, ":", True, Nothing, False, Nothing, Nothing, False, False, False, False)
        If mydata Is Nothing Then Return False

        ExcelWrite(outFile, mydata, myparams, True, False, False, Nothing, True, False, True, Nothing, False, False, ":")

        ' The count is the data array's upper bound plus one, which is one row per room.
        MsgBox("Exported " & (mydata.GetUpperBound(0) + 1).ToString & " to " & wrap(outFile, False, False, ","))


        Return True

    End Function


    ''' <summary>
    ''' Updates existing rooms from the sheet at outFile. Column 0 holds each room's UniqueID, and
    ''' the other headers name the parameters to set. It returns False on a bad header or an abort.
    ''' </summary>
    Private Function import() As Boolean

        ' get the existing array
        Dim existingdata(,) As String = ExcelRead(outFile, 0, 0, False, -1, "", False, Nothing, False, False, "Select Sheet")
        ' Compared with exact case, unlike the Name and Count checks in main.
        If existingdata(0, 0) <> "UniqueID" Then
            MsgBox("First field must be UniqueID")
            Return False
        End If

        Dim myi As String = ""
        Dim myProg As ProgressForm = Utils.progressBar(existingdata.GetUpperBound(0), "Importing Room Data", True)

        Dim failcnt As Integer = 0
        Dim paramcnt As Integer = 0
        ' Row 0 holds the headers, so rooms start at row 1.
        For row = 1 To existingdata.GetUpperBound(0)
            Dim myj As String = ""
            myProg.pBar.PerformStep()
            ' The loop stops early as soon as authCounter returns False for the current row.
            If Not authCounter(3, 10, row) Then
                Exit For
            End If

            If Not existingdata(row, 0) Is Nothing Then
                Dim myroom As Element = Nothing

                Try
                    ' GetElement with a string looks up by unique id; a failed lookup is logged
                    ' and the row then reports a room not found.
                    myroom = mdoc.Document.GetElement(existingdata(row, 0))
                Catch
                    myi &= "UniqueID on line " & row + 1 & " has caused an issue.}"
                End Try

                If myroom Is Nothing Then
                    myi &= "Room of UniqueID not found{" & existingdata(row, 0) & "}"
                Else

                    Dim myview As Room = TryCast(myroom, Room)
                    ' Ids that resolve to an element that is not a room are logged and skipped.
                    If myview Is Nothing Then
                        myi &= "Unique ID does not refer to a room{" & existingdata(row, 0) & "}"
                        Continue For
                    End If
                    myProg.label.Text = "Updating " & myview.Name & " : " & myview.Number

                    ' Every non-id column is sent to GetSetParVal; only changed values are logged
                    ' and counted in paramcnt.
                    For col As Integer = 1 To existingdata.GetUpperBound(1)


                        Dim par As String = existingdata(0, col)

                        Dim updated As Boolean = False
                        GetSetParVal(myview, par, existingdata(row, col), False, Nothing, False, Nothing, False, -1, updated, False, Nothing, False, False)

                        If updated Then
                            myj &= "-- Updated " & par & "{" & existingdata(row, col) & "}"
                            paramcnt += 1
                        End If


                    Next
                    ' failcnt counts rooms where at least one parameter changed, and that count
                    ' goes into the summary below.
                    If Not String.IsNullOrWhiteSpace(myj) Then
                        myi &= "Room Updated{" & myview.Name & "}" & myj
                        myj = ""
                        failcnt += 1
                    End If


                    ' Abort here closes the progress form and returns. This method does no
                    ' rollback of its own; main commits the import transaction after it returns.
                    System.Windows.Forms.Application.DoEvents()
                    If Abort = True Then
                        myProg.Close()
                        Abort = False
                        Return False
                    End If

                End If
            End If
        Next
        myProg.Close()
        ' Summary first, then the per-room entries, using the same { and } separators as the
        ' creation log.
        advancedErrorlogbox("Updated " & failcnt & " rooms, and " & paramcnt & " parameters}" & myi, "Room Update Log", "OK", "{", "}", "Info 1{Info 2{Info 3", False, "IMPORT EXPORT ROOMS", False, 2, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
        Return True
    End Function


End Class
