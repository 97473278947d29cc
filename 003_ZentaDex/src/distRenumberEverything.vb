' Runs a Revit external command that keeps showing a renumbering dialog and gives new numbers to
' elements the user picks. There are three ways to pick: one element at a time, along a chain of
' detail curves that share a line style, or a single element handed to renumbyline.main. Execute
' stores the active UI document in the shared mdoc field and initialises shared state through
' myDocInit. It then checks the license and runs renumberEverything, which loops until the dialog
' is closed without OK. The shared helper renumviewnames writes a number change into text notes,
' door and window marks, view names and sheet titles, choosing these by the shared cb flags. It
' adds each change as a row to the shared log string.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Microsoft.VisualBasic.FileIO
''' <summary>
''' Manual transaction mode means the command must open its own transactions, which the code below
''' does through transStart/transStop and TransactionGroup.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class distRenumberEverything
    Implements IExternalCommand

    ''' <summary>
    ''' mdoc is written by Execute and read by both renumberEverything and renumviewnames, so those
    ''' methods depend on Execute having set it first.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    ''' <summary>
    ''' rowsplit ends each row appended to log and fieldsplit separates the fields inside a row, so
    ''' anything reading log must split on these same characters.
    ''' </summary>
    Public Shared rowsplit As String = "{"
    Public Shared fieldsplit As String = "|"
    ''' <summary>
    ''' log is only ever appended to in this class, so rows from earlier calls of renumviewnames
    ''' stay in it.
    ''' </summary>
    Public Shared log As String = ""
    ''' <summary>
    ''' These flags choose which sections of renumviewnames run; they default to False, so a section
    ''' is skipped until its flag is set to True.
    ''' </summary>
    Public Shared cbDoors As Boolean
    Public Shared cbViews As Boolean
    Public Shared cbWindows As Boolean
    Public Shared cbNotes As Boolean

    Public Function Execute(ByVal commandData As ExternalCommandData,
                            ByRef message As String, ByVal elements As  _
                            ElementSet) As Result Implements  _
                            IExternalCommand.Execute
        Dim uiapp As UIApplication = commandData.Application
        Dim app As Autodesk.Revit.ApplicationServices.Application = uiapp.Application
        Dim doc As Autodesk.Revit.DB.Document = uiapp.ActiveUIDocument.Document
        ' mdoc must be set before renumberEverything runs, because every PickObject call there
        ' goes through mdoc.Selection.
        mdoc = commandData.Application.ActiveUIDocument
        Call myDocInit(commandData)

        timedLicenseCheck.regularCheckLicense()    'check the license is current
        renumberEverything()

        ' This runs after renumberEverything returns, including when that method leaves early
        ' through Exit Sub.
        Call transStop(True, False, False)

        Return Result.Succeeded
    End Function

    ''' <summary>
    ''' Each accepted dialog is one round. The button that closed it, read from ActiveControl,
    ''' decides whether to choose a parameter, renumber picks one by one, renumber along a line
    ''' series, or pass one picked element to renumbyline.main.
    ''' </summary>
    Sub renumberEverything()
        Dim mRemcmd As New RenumRoomsform("everything")
        mRemcmd.Text = "ZentaDex - Renumber Anything"

        ' The category check boxes and Label5 are hidden, so this dialog only offers the
        ' parameter-driven renumbering.
        mRemcmd.cbWindows.Visible = False
        mRemcmd.cbDoors.Visible = False
        mRemcmd.cbNotes.Visible = False
        mRemcmd.cbViews.Visible = False
        mRemcmd.Label5.Visible = False


        ' The filter starts out built from Nothing. It is rebuilt from a real element after a
        ' parameter pick or after the first renumbered pick, and that element then decides which
        ' later picks are allowed.
        Dim mSelFil = New categorySelectionFilter(Nothing, False)

        ' ShowDialog only reports OK, so the code compares ActiveControl with each button to learn
        ' which one was pressed.
        While mRemcmd.ShowDialog = DialogResult.OK

            ' The user picks an element, chooses one of its parameters from a list, and the chosen
            ' name goes into tbParameter before the dialog is shown again.
            If mRemcmd.ActiveControl.Name.Equals(mRemcmd.cmdSelPar.Name) Then
                Dim pickedRef As Reference = mdoc.Selection.PickObject(ObjectType.Element, "Pick item for parameters")
                If pickedRef IsNot Nothing Then
                    Dim ee As Element = MYactiveDoc.doc.GetElement(pickedRef.ElementId)

                    mSelFil = New categorySelectionFilter(ee, mRemcmd.cbMatchTypeName.Checked)

                    Dim psl As New SortedList(Of String, String)
                    For Each p As Parameter In ee.Parameters
                        ' Parameters stored as ElementId are left out of the list, so only
                        ' value-type parameters can be chosen.
                        If Not p.StorageType.Equals(StorageType.ElementId) Then
                            Dim v As String = GetSetParVal(ee, p, "NotSet", False, Nothing, False, Nothing, False, 2, _
                                False, False)
                            If v Is Nothing Then v = ""

                            ' When two parameters share a definition name, only the first one
                            ' found is kept, and the SortedList keeps the rows in name order.
                            If Not psl.ContainsKey(p.Definition.Name) Then psl.Add(p.Definition.Name, v)
                        End If
                    Next
                    ' The array has one row per parameter, holding the name in column 0 and the
                    ' value in column 1; with no parameters psl.Count - 1 is -1, which gives zero
                    ' rows.
                    Dim data(psl.Count - 1, 1) As String
                    For iRow As Integer = 0 To psl.Count - 1
                        data(iRow, 0) = psl.Keys(iRow)
                        data(iRow, 1) = psl.Values(iRow)
                    Next

                    Dim val = advancedErrorlogbox(data, "Select Parameter", "Select", ",", "Parameter,Value", True, _
                        1, vbCrLf, True, "RENUMBER EVERYTHING ELSE", False, 0, False, Nothing, True, True, False, _
                        Nothing, False, False, False, Nothing, Nothing, Nothing, False, "", Nothing, False)

                    ' A return of "2" ends the whole dialog loop. Any other non-blank value is
                    ' split on commas and its first field is taken as the parameter name. A blank
                    ' value ends the command.
                    If val = "2" Then
                        Exit While
                    ElseIf Not String.IsNullOrWhiteSpace(val) Then
                        Dim vals() As String = val.ToString.Split(",")
                        mRemcmd.tbParameter.Text = vals(0)
                        Continue While
                    Else
                        MsgBox("No Parameter Selected")
                        Exit Sub
                    End If
                End If
            End If

            ' Prefix, suffix and start value are read again each round, so edits made in the
            ' dialog between rounds take effect.
            Dim tPrefix As String = mRemcmd.tbPrefix.Text
            Dim tSuf As String = mRemcmd.tbSuf.Text
            Dim alpha As String = mRemcmd.tbStart.Text


            Dim i As Int32

            ' i is the digit count passed to padNum and, less one, to incNoOrAlpha; it stays 1 if
            ' none of the rbSig buttons is checked.
            i = 1
            If mRemcmd.rbSig1.Checked Then i = 1
            If mRemcmd.rbSig2.Checked Then i = 2    'select 2 figure numbering
            If mRemcmd.rbSig3.Checked Then i = 3    'select 3 figure numbering

            Dim cat As Category = Nothing
            Dim counter As Integer = 0
            Dim newNum As String
            ' Each pass of this loop handles one pick. Any exception, including the one Revit
            ' raises when the user cancels PickObject, leaves the loop, and the current alpha is
            ' then written back to tbStart.
            Do
                Try
                    newNum = tPrefix & padNum(alpha, i) & tSuf             'the new number
                    Call setActiveView(Nothing, Nothing)
                    Dim AppliedToView As New List(Of Reference)
                    ' Only this branch fills AppliedToView, so only picks made with cmdModify
                    ' reach the per-element renumbering after the If block.
                    If mRemcmd.ActiveControl.Name.Equals(mRemcmd.cmdModify.Name) Then
                        Dim pickedRef As Reference = mdoc.Selection.PickObject(ObjectType.Element, mSelFil, "Pick item to reNumber instance " & mRemcmd.tbParameter.Text & ": " & newNum)
                        If pickedRef Is Nothing Then
                            Exit Sub
                        End If

                        AppliedToView.Add(pickedRef)  'avoids searching the entire model for a Parameter or value
                    ElseIf mRemcmd.ActiveControl.Name.Equals(mRemcmd.cmdByLineSeries.Name) Then
                        Dim onecurve As CurveElement = Nothing
                        Dim onecurvepoint As New XYZ()
                        Dim onecurvereverse As Boolean = False
                        Dim d1 As List(Of XYZ) = pickALineAndReturnPoints("Select start of line series", New curveSelectionFilter, onecurve, 4, True, onecurvepoint, onecurvereverse)
                        If d1 Is Nothing Then
                            Continue While
                        End If

                        ' The line style of the picked curve is what identifies the other curves
                        ' that belong to the same series.
                        Dim curveStyle As Element = onecurve.LineStyle

                        Dim pickedRef As Reference = mdoc.Selection.PickObject(ObjectType.Element, "Pick ITEM TYPE for renumbering by " & mRemcmd.tbParameter.Text & ": " & newNum)
                        If pickedRef Is Nothing Then
                            Exit Sub
                        End If
                        Dim bothends As New List(Of XYZ)
                        bothends.Add(d1.First)
                        bothends.Add(d1.Last)

                        Dim thiselem As Element = MYactiveDoc.doc.GetElement(pickedRef.ElementId)
                        Dim sortedByLine As List(Of XYZ) = d1

                        ' The collector is limited to the active view, so curves drawn in other
                        ' views are never added to the chain.
                        Dim collectViewElements = New FilteredElementCollector(MYactiveDoc.doc, setActiveView(Nothing, Nothing).Id)
                        Dim detailCurveFilter = New CurveElementFilter(CurveElementType.DetailCurve)
                        Dim detailCurves = collectViewElements.WherePasses(detailCurveFilter).ToElements
                        Dim detailCurvesWithStyle As New List(Of Element)
                        For Each el As Element In detailCurves
                            Dim dc As CurveElement = TryCast(el, CurveElement)
                            If Not dc Is Nothing Then
                                If dc.LineStyle.Id.Equals(curveStyle.Id) Then detailCurvesWithStyle.Add(el)
                            End If
                        Next


                        'if there is only one detailCurve then the start/end direction does not matter
                        Dim prevPoint As XYZ = sortedByLine.Last
                        ' prevPoint is the current end of the chain and origPrevPoint is the end
                        ' before it. A curve is added only if one of its ends touches prevPoint
                        ' and its far end is not origPrevPoint, which stops the chain from running
                        ' back over the last curve added.
                        Dim origPrevPoint As XYZ = d1.First
                        Dim finished As Boolean = False
                        Dim usedCurves As New List(Of ElementId)
                        usedCurves.Add(onecurve.Id)
                        ' delta is half the width reported for the picked element's bounding box,
                        ' for example 1 for a width of 2, and is passed to myGetEndpoints for each
                        ' curve.
                        Dim delta As Double = thiselem.BoundingBox(Nothing).myBBWidth(True) / 2
                        Dim catID As Integer = thiselem.Category.Id.IntegerValue
                        ' When the picked element's category id equals this value, delta is fixed
                        ' at 3 and the starting points are rebuilt by myGetEndpoints with the flag
                        ' set.
                        Dim addTextNoteRadioPoints As Boolean = catID.Equals(-2000160)
                        If addTextNoteRadioPoints Then
                            delta = 3
                            sortedByLine = myGetEndpoints(onecurve, delta, addTextNoteRadioPoints, onecurvereverse)  'used for the text note radial crosses
                        ElseIf TypeOf (onecurve) Is DetailLine Then
                            sortedByLine = bothends
                        End If
                        ' Each pass looks through every curve not yet used and stops after the
                        ' first pass that adds nothing. With one styled curve, the list is
                        ' recomputed once and finished stays False, so the loop ends.
                        While True
                            If detailCurvesWithStyle.Count = 1 Then
                                sortedByLine = myGetEndpoints(onecurve, delta, addTextNoteRadioPoints, onecurvereverse)
                            Else
                                For Each lin As Element In detailCurvesWithStyle
                                    If usedCurves.Contains(lin.Id) Then Continue For

                                    Dim bothlinends As List(Of XYZ) = myGetEndpoints(lin, delta, addTextNoteRadioPoints, False)
                                    ' In this case the curve runs forward from the chain end, so
                                    ' its first point, which repeats prevPoint, is skipped. For
                                    ' example, with the chain ending at (10,0) and curve points
                                    ' (10,0),(15,0),(20,0), the points (15,0) and (20,0) are added
                                    ' and prevPoint becomes (20,0).
                                    If bothlinends.First.nearlyequals(prevPoint, 0.001, False, False, -1) AndAlso Not bothlinends.Last.nearlyequals(origPrevPoint, 0.001, False, False, -1) Then 'one curve, no loop
                                        For iend As Integer = 1 To bothlinends.Count - 1
                                            sortedByLine.Add(bothlinends(iend))
                                        Next
                                        origPrevPoint = prevPoint
                                        prevPoint = bothlinends.Last
                                        usedCurves.Add(lin.Id)
                                        finished = True

                                    ElseIf bothlinends.Last.nearlyequals(prevPoint, 0.001, False, False, -1) AndAlso Not bothlinends.First.nearlyequals(origPrevPoint, 0.001, False, False, -1) Then 'one curve, no loop
                                        ' In this case the curve runs backwards, so its points are
                                        ' added from the second-last down to the first and
                                        ' prevPoint becomes its first point.
                                        For iend As Integer = bothlinends.Count - 2 To 0 Step -1
                                            sortedByLine.Add(bothlinends(iend))
                                        Next
                                        origPrevPoint = prevPoint
                                        prevPoint = bothlinends.First
                                        usedCurves.Add(lin.Id)
                                        finished = True
                                    End If
                                Next
                            End If

                            If Not finished Then
                                Exit While
                            End If
                            finished = False
                        End While

                        ' The TransactionGroup gathers the transactions made inside
                        ' renumbyline.main, and Assimilate joins them into a single undo step.
                        Dim tg3 As New TransactionGroup(MYactiveDoc.doc, "Renumber by Line")
                        tg3.Start()
                        Dim mLog As String = renumbyline.main(thiselem, mRemcmd.tbParameter.Text, tPrefix, alpha, i, tSuf, mRemcmd.cbMatchTypeName.Checked, sortedByLine.ToArray)
                        ' The change log is shown before Assimilate, so the group is still open
                        ' while the user reads it.
                        advancedErrorlogbox(mLog, "Renumber Log", "OK", "{", "}", "Info{Old Value{New Value", False, Nothing, False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "RenumAnything", False, True, Nothing, True, Nothing, False)
                        tg3.Assimilate()
                        mRemcmd.tbStart.Text = alpha
                        Continue While
                    Else
                        ' Any other button renumbers from a single filtered pick, with no point
                        ' list passed to renumbyline.main.
                        Dim pickedRef As Reference = mdoc.Selection.PickObject(ObjectType.Element, mSelFil, "Pick ITEM TYPE for renumbering by " & mRemcmd.tbParameter.Text & ": " & newNum)
                        If pickedRef Is Nothing Then
                            Exit Sub
                        End If
                        Dim thiselem As Element = MYactiveDoc.doc.GetElement(pickedRef.ElementId)
                        Dim tg3 As New TransactionGroup(MYactiveDoc.doc, "Renumber by Points")
                        tg3.Start()
                        Dim mLog As String = renumbyline.main(thiselem, mRemcmd.tbParameter.Text, tPrefix, alpha, i, tSuf, mRemcmd.cbMatchTypeName.Checked, Nothing)
                        advancedErrorlogbox(mLog, "Renumber Log", "OK", "{", "}", "Info{Old Value{New Value", False, Nothing, False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "RenumAnything", False, True, Nothing, True, Nothing, False)

                        mRemcmd.tbStart.Text = alpha
                        tg3.Assimilate()
                        Continue While
                    End If

                    ' If nothing was added to AppliedToView, alpha is copied back to the start box
                    ' and the dialog is shown again.
                    If AppliedToView.Count > 0 Then
                        Dim el As Element = MYactiveDoc.doc.GetElement(AppliedToView(0).ElementId)
                        ' The first pick fixes the category and rebuilds the filter from that
                        ' element, so later picks must match it.
                        If cat Is Nothing Then
                            cat = el.Category
                            mSelFil = New categorySelectionFilter(el, mRemcmd.cbMatchTypeName.Checked)
                        End If

                        If cat.Name.Equals(el.Category.Name) Then
                            Dim p As Parameter = Nothing
                            Dim pn As String = ""
                            ' Revit rejects a detail number already used on the sheet. So the
                            ' first other viewport in the active view that already has newNum is
                            ' renamed to newNum & "-tmp" before the picked viewport gets newNum.
                            If cat.Name.Equals("Viewports") Then
                                pn = "Detail Number"
                                p = el.myParameter(pn)
                                If p IsNot Nothing Then

                                    Dim vps As IList(Of Element) = New FilteredElementCollector(mdoc.Document, mdoc.ActiveView.Id). _
                                        OfClass(GetType(Viewport)).WhereElementIsNotElementType().ToElements()

                                    transStart("RenumberVP to " & newNum, False)
                                    For Each vp As Element In vps
                                        If GetSetParVal(vp, pn, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False) = newNum Then
                                            GetSetParVal(vp, pn, newNum & "-tmp", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                            Exit For
                                        End If
                                    Next
                                    GetSetParVal(el, pn, newNum, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                    Call transStop(True, False, False)
                                End If
                            Else
                                ' The candidates are tried in order: the parameter named in the
                                ' dialog, then Mark, Number, Name and View Name. Only the first
                                ' one the element has is written.
                                For iPar As Integer = 0 To 4

                                    If iPar = 0 Then pn = mRemcmd.tbParameter.Text
                                    If iPar = 1 Then pn = "Mark"
                                    If iPar = 2 Then pn = "Number"
                                    If iPar = 3 Then pn = "Name"
                                    If iPar = 4 Then pn = "View Name"

                                    p = el.myParameter(pn)
                                    If p IsNot Nothing Then

                                        transStart("Renumber to " & newNum, False)
                                        GetSetParVal(el, pn, newNum, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                        Call transStop(True, False, False)
                                        Exit For
                                    End If
                                Next
                            End If

                            ' When p is still Nothing, none of the candidate parameters was found.
                            ' cat is cleared so the next pick may set a new category, and the
                            ' dialog is shown again.
                            If p Is Nothing Then
                                If cat.Name.ToLower.Contains("tag") Then
                                    MsgBox("Do not select tag items. Select the item being tagged.")
                                    cat = Nothing
                                    Continue While
                                Else
                                    MsgBox("Sorry but I am unable to determine what to renumber. Please copy and paste the following to support@vendor.example" & vbCrLf & "Failed renumbering" & vbCrLf & "Category: " & el.Category.Name & vbCrLf & ListPars(el.Parameters, "", True, False, False, Nothing, ",", False, vbCrLf, False, Nothing, False).ToString)
                                    cat = Nothing
                                    Continue While
                                End If
                            End If

                            ' Regenerating in its own transaction updates the model before the
                            ' next pick.
                            transStart("Regenerate", False)
                            mdoc.Document.Regenerate()
                            Call transStop(True, False, False)
                            ' alpha and counter move on only after a successful write. The command
                            ' ends when authCounter returns False for this counter.
                            alpha = incNoOrAlpha(alpha, i - 1)
                            counter += 1
                            If Not authCounter(3, 10, counter) Then
                                Exit Sub
                            End If
                        Else
                            ' A pick from another category writes nothing and does not advance
                            ' alpha, so the same number is offered again.
                            MsgBox("You have picked a " & el.Category.Name & " item. You must keep picking " & cat.Name & " until you restart the renumber command.")

                        End If
                    Else
                        mRemcmd.tbStart.Text = alpha.ToString
                        Continue While
                    End If
                Catch ex As Exception
                    Exit Do
                End Try
            Loop
            ' Saving alpha here means the next dialog round starts from the first number that has
            ' not been used yet.
            mRemcmd.tbStart.Text = alpha.ToString
        End While

    End Sub

    ''' <summary>
    ''' Replaces oldNum with newNum in the kinds of element switched on by the shared cb flags,
    ''' adding a row to log for each change. On Error Resume Next skips any statement that fails and
    ''' carries on with the next one. Door and window marks change only when the room on either side
    ''' has the same Name as ThisRoom.
    ''' </summary>
    Public Shared Sub renumviewnames(oldNum As String, newNum As String, ThisRoom As Architecture.Room)
        On Error Resume Next

        If cbNotes Then 'text notes
            ' Numbers of three characters or fewer are not searched for in text; for example "101"
            ' gives an Error row, while "1012" is processed.
            If oldNum.Length > 3 Then
                Dim catFilt = New ElementClassFilter(GetType(TextElement))
                Dim builder As New FilteredElementCollector(mdoc.Document)
                builder.WherePasses(catFilt)
                Dim instances As ICollection(Of Element) = builder.ToElements
                For Each thing In instances
                    Dim TE As TextElement = thing
                    Dim tstr As String = TE.Text

                    If tstr.Contains(oldNum) Then
                        TE.Text = repString(tstr, oldNum, newNum, False, True)
                        ' Each row has the form kind, old text, new text, joined by fieldsplit and
                        ' ended by rowsplit, for example Text|Room 1012|Room 2012{.
                        log = log & "Text" & fieldsplit & tstr & fieldsplit & TE.Text & rowsplit
                    End If
                Next
            Else
                log = log & "Error|Old number Length is too short for effective text note processing" & fieldsplit & oldNum & rowsplit
            End If
        End If 'text notes

        If cbDoors Then
            Dim catFilt = New ElementClassFilter(GetType(FamilyInstance))
            Dim catCat = New ElementCategoryFilter(BuiltInCategory.OST_Doors)
            Dim logic = New LogicalAndFilter(catFilt, catCat)
            Dim builder As New FilteredElementCollector(mdoc.Document)
            Dim instances As ICollection(Of Element) = builder.WherePasses(logic).ToElements
            For Each thing In instances
                Dim door As FamilyInstance = thing

                Dim FI As FamilyInstance = door
                Dim doorMark As String = GetSetParVal(FI, "Mark", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                ' Only marks that contain oldNum are checked further against the rooms.
                If doorMark.Contains(oldNum) Then
                    'must change rooms to equal FromRoom or ToRoom
                    Dim thisDRoom As Architecture.Room = myGetRoom(FI, roomType.FromRoom, False, True)
                    ' chgThis becomes True if either the from room or the to room has the same
                    ' name as ThisRoom; rooms are compared by name only, so two rooms with the
                    ' same name both match.
                    Dim chgThis As Boolean = False
                    If Not thisDRoom Is Nothing Then
                        If thisDRoom.Name = ThisRoom.Name Then chgThis = True
                    End If

                    thisDRoom = myGetRoom(FI, roomType.ToRoom, False, True)
                    If Not thisDRoom Is Nothing Then
                        If thisDRoom.Name = ThisRoom.Name Then chgThis = True
                    End If

                    If chgThis Then
                        ' The value returned by GetSetParVal is what the log records as the new
                        ' mark.
                        Dim tstr As String = GetSetParVal(FI, "Mark", repString(doorMark, oldNum, newNum, False, True), False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        log = log & "Door" & fieldsplit & doorMark & fieldsplit & tstr & rowsplit
                    End If
                End If
            Next
        End If

        If cbWindows Then
            Dim catFilt = New ElementClassFilter(GetType(FamilyInstance))
            Dim catCat = New ElementCategoryFilter(BuiltInCategory.OST_Windows)
            Dim logic = New LogicalAndFilter(catFilt, catCat)
            Dim builder As New FilteredElementCollector(mdoc.Document)
            Dim instances As ICollection(Of Element) = builder.WherePasses(catCat).WhereElementIsNotElementType.ToElements
            For Each window As FamilyInstance In instances

                With window
                    Dim winMark As String = GetSetParVal(window, "Mark", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                    If winMark.Contains(oldNum) Then
                        'must change rooms to equal FromRoom or ToRoom
                        Dim thisWRoom As Architecture.Room = .FromRoom
                        Dim chgThis As Boolean = False
                        If Not thisWRoom Is Nothing Then
                            If thisWRoom.Name = ThisRoom.Name Then chgThis = True
                        End If

                        thisWRoom = .ToRoom
                        If Not thisWRoom Is Nothing Then
                            If thisWRoom.Name = ThisRoom.Name Then chgThis = True
                        End If

                        If chgThis Then
                            Dim tstr As String = GetSetParVal(window, "Mark", repString(winMark, oldNum, newNum, False, True), False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                            log = log & "Window" & fieldsplit & winMark & fieldsplit & tstr & rowsplit
                        End If
                    End If
                End With
            Next
        End If

        If cbViews Then  ' view names and titles
            ' The same three-character minimum as for text notes applies to view names.
            If oldNum.Length > 3 Then
                Dim catFilt = New ElementClassFilter(GetType(View))
                Dim builder As New FilteredElementCollector(mdoc.Document)
                builder.WherePasses(catFilt)
                Dim instances As ICollection(Of Element) = builder.ToElements
                For Each thing In instances
                    Dim thisView As View = thing
                    On Error Resume Next
                    If thisView.Name.Contains(oldNum) Then
                        ' The log row is written after the rename, and only if the name changed.
                        Dim oldViewName As String = thisView.Name
                        thisView.Name = repString(thisView.Name, oldNum, newNum, False, True)
                        If thisView.Name <> oldViewName Then log = log & "View Name" & fieldsplit & oldViewName & fieldsplit & thisView.Name & rowsplit
                        ' Title on sheet is only checked for views whose name contained oldNum,
                        ' and it is changed separately from the name.
                        Dim tstr As String = GetSetParVal(thisView, "title on sheet", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        If tstr.Contains(oldNum) Then
                            Dim repl As String = repString(tstr, oldNum, newNum, False, True)
                            Dim newTitle As String = GetSetParVal(thisView, "title on sheet", repl, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                            log = log & "Title on Sheet" & fieldsplit & tstr & fieldsplit & newTitle & rowsplit
                        End If
                    End If
                Next
            Else
                log = log & "Error|Old number Length is too short for effective view name processing" & fieldsplit & oldNum & rowsplit
            End If
        End If
    End Sub

End Class
