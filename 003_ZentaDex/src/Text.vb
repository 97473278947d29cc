' Runs a Revit external command that changes the letter case of text and can also add a prefix,
' run a find-and-replace and upper-case a leading part. It works on text elements, room names,
' view names and sheet titles, element type and family names, material names and string parameter
' values. Execute stores the active UI document and calls TextCase, which copies the dialog's
' settings into shared fields that chCase and ParsChCase read for every string they transform.
' TextCase first runs a preview pass with no transaction that only logs proposed changes into
' outlog, then, once the user picks rows from that log, an applying pass inside a transaction
' limited to the picked elements, parameters and family type values. Log rows are fields joined by
' splitChar and ended by rowSplit, and failed or skipped items go to failLog in the same layout.
' textInView and textInViews are single-pass variants that write at once inside one transaction
' and ask afterwards whether to keep the result.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Utils
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture


''' <summary>
''' Manual transaction mode means Revit opens no transaction for the command itself, so every change
''' made here has to happen between this class's transStart and transStop or transRollBack calls.
''' </summary>
<Transaction(TransactionMode.Manual), Journaling(JournalingMode.NoCommandData)>
Public Class Text
    Implements IExternalCommand
    ''' <summary>
    ''' When True, chCase puts prefixVal in front of any value that does not already start with it.
    ''' TextCase turns it off for text elements, rooms and material parameters and switches it back
    ''' on for views, element types and families.
    ''' </summary>
    Public Shared addPrefix As Boolean
    ''' <summary>
    ''' Prefix text. chCase rewrites this shared field in place to the chosen case whenever it runs
    ''' with caseMode 1 to 3, so the converted value is what later calls see.
    ''' </summary>
    Public Shared prefixVal As String
    ''' <summary>
    ''' When True, chCase upper-cases the start of the value up to the separator position that
    ''' findPos returns.
    ''' </summary>
    Public Shared StartToUpper As Boolean
    ''' <summary>
    ''' Turns on the find-and-replace step in chCase, which uses tbFrom as the find text and tbTo as
    ''' the replacement.
    ''' </summary>
    Public Shared cbRepText As Boolean
    ''' <summary>
    ''' When True, a material's name is rebuilt as its Mark, a spaced dash and its Description, and
    ''' the case-changed name is discarded.
    ''' </summary>
    Public Shared cbMatName As Boolean
    ''' <summary>
    ''' Puts the view scale number and an underscore at the front of view names, except on sheets.
    ''' </summary>
    Public Shared cbScale As Boolean
    ''' <summary>
    ''' Puts the case-changed view type name and an underscore at the front of view names, placed
    ''' after the scale when cbScale is also on.
    ''' </summary>
    Public Shared cbViewType As Boolean
    ''' <summary>
    ''' Passes every chCase result through repStringMM as its final step.
    ''' </summary>
    Public Shared cbMM As Boolean
    ''' <summary>
    ''' Turns on the string parameter passes that run over the elements gathered by the other
    ''' sections, plus family type parameters.
    ''' </summary>
    Public Shared cbPars As Boolean
    ''' <summary>
    ''' Find text for the replace step. A leading ^ and trailing $ are stripped only for chCase's
    ''' containment test, while repString receives the text as entered.
    ''' </summary>
    Public Shared tbFrom As String
    ''' <summary>
    ''' Replacement text. chCase converts this shared field to the chosen case on each call, and
    ''' replaceFamilyParValueText hands it to wildMatchAndReplace.
    ''' </summary>
    Public Shared tbTo As String
    ''' <summary>
    ''' The separator occurrence that findPos stops at. A blank box is turned into 0 by TextCase.
    ''' </summary>
    Public Shared tbSepCnt As Integer
    ''' <summary>
    ''' The characters findPos counts as separators.
    ''' </summary>
    Public Shared tbSepChars As String

    ''' <summary>
    ''' Case choice taken from the radio buttons: 1 upper, 2 lower, 3 proper case, 4 leave the case
    ''' as it is.
    ''' </summary>
    Public Shared caseMode As Integer

    ''' <summary>
    ''' Category switches read from the dialog: text elements, views, element types and families,
    ''' rooms and materials.
    ''' </summary>
    Public Shared cbNotes As Boolean
    Public Shared cbviews As Boolean
    Public Shared cbFams As Boolean
    Public Shared cbRooms As Boolean
    Public Shared cbMats As Boolean
    ''' <summary>
    ''' Collects one row per proposed or made change. Fields are joined with splitChar and each row
    ''' ends with rowSplit, and the grid shown by advancedErrorlogbox reads the string back with
    ''' those same separators.
    ''' </summary>
    Shared outlog As String = ""
    ''' <summary>
    ''' Holds rows in the outlog layout for writes that threw and for elements that were skipped.
    ''' </summary>
    Shared failLog As String = ""
    ''' <summary>
    ''' Field separator for log rows. Values that contain it or rowSplit would add fields or rows to
    ''' the grid, which is why ParsChCase and selectViews skip such strings.
    ''' </summary>
    Public Shared splitChar As String = "{"
    Public Shared rowSplit As String = "}"

    ''' <summary>
    ''' Number of changes found. Several sections reset it to 0 before they count, so at the end it
    ''' holds only the count of the last section that ran.
    ''' </summary>
    Public Shared replacenum As Integer = 0

    ''' <summary>
    ''' Active UI document, set by Execute before anything else runs. Every FilteredElementCollector
    ''' in this class reads its Document.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData

    ''' <summary>
    ''' Stores the UI document, prepares the shared document helpers and runs the licence check
    ''' before TextCase shows the dialog. It finishes with a transStop call.
    ''' </summary>
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim thisApp As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        Dim eDoc As Document = commandData.Application.ActiveUIDocument.Document
        ' mdoc has to be set before TextCase runs, because the collectors and GetElement calls
        ' below all go through it.
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        TextCase()
        transStop(True, False, False)
    End Function
    ''' <summary>
    ''' Drives the dialog and the two-pass workflow. Each category block gathers candidates, runs
    ''' chCase on their text and adds an outlog row when the result differs. With transPush False
    ''' nothing is written. The user then picks rows, and myList, parslst and fpamsets are rebuilt
    ''' from those picks. transPush becomes True and the While loop repeats with a transaction open,
    ''' now touching only the picked items.
    ''' </summary>
    Sub TextCase()
        ' Element and parameter pairs picked in the preview. When this is set, the parameter
        ' passes update only these pairs instead of scanning every parameter.
        Dim parslst As List(Of myElementAndParameterClass)
        ' Family type parameter changes picked in the preview, replayed through
        ' replaceFamilyParValueText on the applying pass.
        Dim fpamsets As List(Of myFamTypeParVal)
        failLog = ""
        outlog = ""
        ' The form's prefix settings are read once before ShowDialog and again after the user
        ' confirms with OK.
        Dim tf As New TextForm

        addPrefix = tf.cbPrefix.Checked
        prefixVal = tf.tbPrefix.Text
        ' The Do loop lets the dialog reopen when the preview finds nothing to change. The other
        ' paths leave it through Exit Do or Exit Sub.
        Do
            ' False means preview only: no transaction is open and nothing is written. It is reset
            ' to False on every dialog round.
            Dim transPush As Boolean = False
            If tf.ShowDialog() = DialogResult.OK Then
                addPrefix = tf.cbPrefix.Checked
                prefixVal = tf.tbPrefix.Text

                tbFrom = tf.tbFrom.Text
                tbTo = tf.tbTo.Text
                ' A blank count is written back into the box as 0 so CInt gets a number. With a
                ' count of 0, findPos never reaches its target and returns the last separator it
                ' found.
                If String.IsNullOrWhiteSpace(tf.tbSepCnt.Text) Then tf.tbSepCnt.Text = "0"
                tbSepCnt = CInt(tf.tbSepCnt.Text)
                tbSepChars = tf.tbSepChars.Text

                cbRepText = tf.cbReplace.Checked
                cbMM = tf.cbMM.Checked
                StartToUpper = tf.cbStartUpper.Checked
                cbMatName = tf.cbMatName.Checked
                cbScale = tf.cbScale.Checked
                cbViewType = tf.cbViewType.Checked

                cbNotes = tf.cbNotes.Checked
                cbviews = tf.cbViews.Checked
                cbFams = tf.cbFamilyNames.Checked
                cbRooms = tf.cbRooms.Checked
                cbMats = tf.cbMaterials.Checked
                cbPars = tf.cbPars.Checked

                ' If none of the three case buttons is checked, caseMode becomes 4, which keeps
                ' the existing case.
                If tf.rbCaseUpper.Checked Then
                    caseMode = 1
                ElseIf tf.rbCaseLower.Checked Then
                    caseMode = 2
                ElseIf tf.rbCaseProper.Checked Then
                    caseMode = 3
                Else
                    caseMode = 4
                End If

                ' If the current-view button had focus when the dialog closed, textInView handles
                ' the active view on its own, writing and confirming by itself, and TextCase then
                ' ends.
                If tf.ActiveControl.Equals(tf.cmdCurView) Then
                    textInView()
                    Exit Sub
                End If
                ' With view selection on, text in the chosen views is handled first by
                ' textInViews. cbNotes is then cleared so the document-wide text section below
                ' skips text elements.
                If cbNotes And tf.cbSelectViews.Checked Then
                    textInViews()
                    cbNotes = False
                End If
                ' Nothing on the preview pass, so each block collects every matching element in
                ' the document. On the applying pass it holds the picked elements, and every block
                ' loops over this same list, relying on TryCast to keep only its own type.
                Dim myList As List(Of Element) = Nothing


                ' Each iteration is one pass: the first one previews, Continue While starts the
                ' applying pass, and Exit While ends the loop after applying.
                While True
                    replacenum = 0
                    ' The transaction is opened only for the applying pass. The preview pass runs
                    ' without one and makes no writes.
                    If transPush Then transStart("ARTextReplace", False)
                    ' prefixBNSpace keeps the user's prefix setting while addPrefix is off for
                    ' text elements and rooms. It is restored before the view section.
                    Dim prefixBNSpace = addPrefix
                    outlog = ""
                    failLog = ""
                    addPrefix = False

                    ' Ids of the elements handled in the sections below, gathered for the
                    ' parameter pass at the end. The Contains checks keep each id once.
                    Dim iLst As IList(Of ElementId) = New List(Of ElementId)

                    If cbNotes Then
                        Dim grpFEC As New FilteredElementCollector(mdoc.Document)
                        Dim grpLst As ICollection(Of Element)

                        ' On the applying pass grpLst is the list of picked elements, which can
                        ' hold any element type.
                        If myList Is Nothing Then
                            grpLst = grpFEC.OfClass(GetType(TextElement)).ToElements
                        Else
                            grpLst = myList
                        End If
                        Dim pF As ProgressForm = Utils.progressBar(grpLst.Count, "Processing Text Elements", True)
                        pF.label.Text = "Processing Text Elements"
                        For Each elem As Element In grpLst
                            pF.pBar.PerformStep()
                            ' wseditable also appends a failLog row for any element on a workset
                            ' the user cannot edit.
                            If wseditable(elem) Then
                                Dim txtNt As TextElement = TryCast(elem, TextElement)
                                If txtNt IsNot Nothing Then
                                    pF.label.Text = txtNt.Text
                                    If Not iLst.Contains(elem.Id) Then iLst.Add(elem.Id)

                                    Dim sCase As String
                                    ' chCase applies the case, prefix, replace, leading upper-case
                                    ' and mm steps in that order. It returns the result without
                                    ' touching the element.
                                    sCase = chCase((txtNt.Text), caseMode)
                                    ' Only a changed value produces a row, so text that is already
                                    ' in the target form leaves nothing in outlog.
                                    If txtNt.Text <> sCase Then
                                        ' Row layout is id, category label, old text and new text.
                                        ' The grid's first column is the id that is later parsed
                                        ' back into myList.
                                        outlog = outlog & txtNt.Id.ToString & splitChar & "Text Element" & splitChar & txtNt.Text & splitChar & sCase & rowSplit
                                        replacenum += 1
                                        ' Writes happen only on the applying pass. If a write
                                        ' throws, the row is copied to failLog and the loop moves
                                        ' on.
                                        If transPush Then
                                            Try
                                                txtNt.Text = sCase
                                            Catch ex As Exception
                                                failLog = failLog & txtNt.Id.ToString & splitChar & "Text Element" & splitChar & txtNt.Text & splitChar & sCase & rowSplit
                                            End Try
                                        End If
                                    End If

                                End If
                            End If
                        Next
                        ' DoEvents pumps pending window messages before the shared Abort flag is
                        ' read. When the flag is set, it is cleared, the transaction is rolled
                        ' back and the command ends.
                        Application.DoEvents()
                        If Abort = True Then
                            pF.Close()
                            Abort = False
                            transRollBack(True)
                            Exit Sub
                        End If
                        pF.Close()
                    End If

                    If cbRooms Then
                        ' TryCast below still checks each item, because on the applying pass rList
                        ' is the picked list, which can hold non-room elements.
                        Dim filter As New RoomFilter
                        Dim rF As New FilteredElementCollector(mdoc.Document)
                        Dim rList As IList(Of Element)
                        If myList Is Nothing Then
                            rList = rF.WherePasses(filter).ToElements()
                        Else
                            rList = myList
                        End If
                        Dim pRF As ProgressForm = Utils.progressBar(rList.Count, "Processing Room Items", True)
                        pRF.label.Text = "Processing Room Items"
                        For Each rm As Element In rList
                            Dim r As Room = TryCast(rm, Room)
                            If r IsNot Nothing Then
                                pRF.pBar.PerformStep()
                                ' Rooms that belong to a group, meaning their GroupId is not
                                ' InvalidElementId, are logged as ignored and are not renamed.
                                If r.GroupId IsNot Nothing Then
                                    If r.GroupId.IntegerValue <> ElementId.InvalidElementId.IntegerValue Then
                                        failLog = failLog & r.Id.ToString & splitChar & "Ignoring Grouped Item" & splitChar & r.Name & rowSplit
                                        Continue For
                                    End If
                                End If
                                If wseditable(r) Then
                                    pRF.label.Text = r.Name
                                    If Not iLst.Contains(r.Id) Then iLst.Add(r.Id)
                                    Dim sCase As String
                                    sCase = chCase((r.Name), caseMode)

                                    If r.Name <> sCase Then
                                        outlog = outlog & r.Id.ToString & splitChar & "Room Name" & splitChar & r.Name & splitChar & sCase & rowSplit
                                        replacenum += 1
                                        If transPush Then
                                            Try
                                                r.Name = sCase
                                            Catch ex As Exception
                                                failLog = failLog & r.Id.ToString & splitChar & "Room Name" & splitChar & r.Name & splitChar & sCase & rowSplit
                                            End Try
                                        End If
                                    End If

                                End If
                            End If
                        Next
                        Application.DoEvents()
                        If Abort = True Then
                            pRF.Close()
                            Abort = False
                            transRollBack(True)
                            Exit Sub
                        End If
                        pRF.Close()
                    End If
                    ' Prefixing is switched back on for views, element types and families.
                    addPrefix = prefixBNSpace

                    ' Views are renamed from their case-changed name, plus an optional scale
                    ' prefix and view type prefix. Their title on sheet parameter is case-changed
                    ' too.
                    If cbviews Then
                        Dim vF As New FilteredElementCollector(mdoc.Document)
                        Dim grpLst As ICollection(Of Element)
                        If myList Is Nothing Then
                            grpLst = vF.OfClass(GetType(View)).ToElements
                        Else
                            grpLst = myList
                        End If

                        ' The count is reset here, so text and room changes are not carried into
                        ' the view count.
                        replacenum = 0
                        Dim pF As ProgressForm = Utils.progressBar(grpLst.Count, "Processing Views", True)
                        pF.label.Text = "Processing Views"
                        For Each elem As Element In grpLst
                            Dim v As View = TryCast(elem, View)
                            If v IsNot Nothing Then
                                pF.pBar.PerformStep()
                                ' Views on non-editable worksets are logged to outlog rather than
                                ' failLog. They therefore appear in the preview grid, with the
                                ' owner shown in the new-text column.
                                If Not wseditable(v) Then
                                    outlog = outlog & v.Id.ToString & splitChar & "View" & splitChar & v.Name & splitChar & "Workset is not editable. Current owner " & getWSOwnerbyId(v.WorksetId, Nothing) & rowSplit
                                    Continue For
                                End If
                                ' View types whose name contains Browser are skipped.
                                If v.ViewType.ToString.Contains("Browser") Then Continue For

                                Dim vName As String = v.Name
                                Dim sCase As String = ""
                                Try
                                    sCase = chCase((v.Name), caseMode)
                                Catch ex As Exception
                                    failLog = failLog & "View Title" & splitChar & vName & splitChar & "Failed" & rowSplit
                                    Continue For
                                End Try


                                If Not iLst.Contains(v.Id) Then iLst.Add(v.Id)
                                ' The scale as plain digits, for example 100 for a 1:100 view.
                                Dim newScale As String = v.Scale.ToString
                                Dim chViewType As String = ""
                                Dim newScaleValue As String

                                ' newScaleValue is the scale plus an underscore, for example 100_.
                                If cbScale = True Then newScaleValue = newScale & "_"
                                If cbViewType Then
                                    Try
                                        ' The type name goes through chCase, so the prefix and
                                        ' replace steps apply to it as well. With caseMode 1,
                                        ' Floor Plan becomes FLOOR PLAN_. If the type cannot be
                                        ' read, the whole view is skipped.
                                        chViewType = chViewType & chCase((mdoc.Document.GetElement(v.GetTypeId).Name), caseMode) & "_"
                                    Catch ex As Exception
                                        Continue For
                                    End Try

                                End If
                                ' Check for change of view scale

                                If cbScale And v.ViewType.ToString <> "DrawingSheet" Then
                                    ' Sheets (DrawingSheet) never get the scale. With scale 100:
                                    ' Level 1 becomes 100_Level 1. A name starting 100 followed by
                                    ' a space has that text replaced by 100_. A name starting 100
                                    ' with anything else after it is passed to trimRold with
                                    ' length 3, and 100_ is put in front of the result. A name
                                    ' already starting with 100_ is kept.
                                    If InStr(sCase, newScale) <> 1 Then    '_ No scale in name
                                        sCase = newScaleValue & sCase
                                    ElseIf InStr(sCase, newScale & "_") <> 1 Then
                                        Dim newScaleLength As Integer = Len(newScale)
                                        If InStr(sCase, newScale & " ") = 1 Then
                                            sCase = sCase.Replace(newScale & " ", newScaleValue)
                                        Else
                                            sCase = newScaleValue & trimRold(sCase, newScaleLength)
                                        End If
                                    End If
                                End If

                                ' Chcek for change of view valuetype
                                If cbViewType And v.ViewType.ToString <> "DrawingSheet" Then
                                    ' The type prefix is added only when that exact text,
                                    ' underscore included, does not occur anywhere in the name.
                                    ' With cbScale on, trimR gets the scale length plus one for
                                    ' the underscore, for example 4 for 100_, and its result is
                                    ' placed after the scale and type.
                                    If InStr(sCase, chViewType) = 0 Then
                                        Dim newScaleLength As Integer = Len(newScale)
                                        If cbScale Then
                                            sCase = newScaleValue & chViewType & trimR(sCase, newScaleLength + 1) ' remove the rh part of string so we can add the View Type next to the scale
                                        Else
                                            sCase = chViewType & sCase ' No scale in name
                                        End If
                                    End If
                                End If

                                ' vName is the name before any change, so this one comparison
                                ' catches case, prefix, scale and type changes together.
                                If vName <> sCase Then
                                    outlog = outlog & v.Id.ToString & splitChar & "View" & splitChar & vName & splitChar & sCase & rowSplit
                                    replacenum += 1
                                    If transPush Then
                                        Try
                                            ' Renaming can throw, for example when another view
                                            ' already uses that name. The row then goes to
                                            ' failLog.
                                            v.Name = sCase
                                        Catch ex As Exception
                                            failLog = failLog & v.Id.ToString & splitChar & "View" & splitChar & vName & splitChar & sCase & rowSplit
                                        End Try
                                    End If
                                End If
                                ' Change the view title on sheet
                                Dim viewTitle As String = GetSetParVal(v, "title on sheet", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                ' The title on sheet value read through GetSetParVal also goes
                                ' through chCase. It gets its own View Title row, and on the
                                ' applying pass it is written back through the same helper.
                                Dim nViewTitle As String = chCase(viewTitle, caseMode)
                                If nViewTitle <> viewTitle Then
                                    outlog = outlog & v.Id.ToString & splitChar & "View Title" & splitChar & viewTitle & splitChar & nViewTitle & rowSplit
                                    replacenum += 1
                                    If transPush Then
                                        Try
                                            GetSetParVal(v, "title on sheet", nViewTitle, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                        Catch ex As Exception
                                            failLog = failLog & v.Id.ToString & splitChar & "View Title" & splitChar & viewTitle & splitChar & nViewTitle & rowSplit
                                        End Try
                                    End If

                                End If

                                ' In this section the abort check runs inside the per-view loop,
                                ' whereas the text and room sections check once after their loops.
                                Application.DoEvents()
                                If Abort = True Then
                                    pF.Close()
                                    Abort = False
                                    transRollBack(True)
                                    Exit Sub
                                End If
                            End If

                        Next

                        pF.Close()
                    End If

                    ' Element types: on the preview pass this covers every ElementType in the
                    ' document, renamed through chCase with prefixing active.
                    If cbFams Then
                        Dim fiF As New FilteredElementCollector(mdoc.Document)
                        Dim fiF2 As New FilteredElementCollector(mdoc.Document, mdoc.Document.ActiveView.Id)

                        Dim grpLst As ICollection(Of Element)
                        If myList Is Nothing Then
                            grpLst = fiF.OfClass(GetType(ElementType)).ToElements
                        Else
                            grpLst = myList
                        End If
                        replacenum = 0
                        Dim pF As ProgressForm = Utils.progressBar(grpLst.Count, "Processing Element Types", True)
                        pF.label.Text = "Processing Element Types"
                        For Each elem As Element In grpLst
                            Dim fi As ElementType = TryCast(elem, ElementType)
                            If fi IsNot Nothing Then
                                pF.pBar.PerformStep()
                                If Not wseditable(fi) Then
                                    failLog = failLog & fi.Id.ToString & splitChar & "ElementType" & splitChar & fi.Name & splitChar & "Workset is not editable. Current owner " & getWSOwnerbyId(fi.WorksetId, Nothing) & rowSplit
                                    Continue For
                                End If

                                If Not iLst.Contains(fi.Id) Then iLst.Add(fi.Id)

                                Dim vName As String = fi.Name
                                Dim sCase As String = ""
                                Try
                                    sCase = chCase((fi.Name), caseMode)
                                Catch ex As Exception
                                    failLog = failLog & fi.Id.ToString & splitChar & "ElementType" & splitChar & vName & ":" & fi.GetType().ToString & splitChar & "Failed" & rowSplit
                                    Continue For
                                End Try

                                ' Here replacenum is counted after the write attempt, so renames
                                ' that fail are still counted.
                                If vName <> sCase Then
                                    outlog = outlog & fi.Id.ToString & splitChar & "ElementType" & splitChar & vName & splitChar & sCase & rowSplit
                                    If transPush Then
                                        Try
                                            fi.Name = sCase
                                        Catch ex As Exception
                                            failLog = failLog & fi.Id.ToString & splitChar & "ElementType" & splitChar & vName & ":" & fi.GetType().ToString & splitChar & sCase & rowSplit
                                        End Try
                                    End If
                                    replacenum += 1
                                End If

                            End If
                        Next
                        Application.DoEvents()
                        If Abort = True Then
                            pF.Close()
                            Abort = False
                            transRollBack(True)
                            Exit Sub
                        End If
                        pF.Close()
                    End If

                    ' A second cbFams block renames Family elements, following the same pattern as
                    ' the element type block.
                    If cbFams Then
                        Dim fF As New FilteredElementCollector(mdoc.Document)

                        Dim grpLst As ICollection(Of Element)
                        If myList Is Nothing Then
                            grpLst = fF.OfClass(GetType(Family)).ToElements
                        Else
                            grpLst = myList
                        End If
                        replacenum = 0
                        Dim pF As ProgressForm = Utils.progressBar(grpLst.Count, "Processing Family Names", True)
                        pF.label.Text = "Processing Family Names"
                        For Each elem As Element In grpLst
                            Dim eF As Family = TryCast(elem, Family)
                            If eF IsNot Nothing Then
                                pF.pBar.PerformStep()
                                pF.label.Text = eF.Name
                                If Not wseditable(eF) Then
                                    failLog = failLog & eF.Id.ToString & splitChar & "Family" & splitChar & eF.Name & splitChar & "Workset is not editable. Current owner " & getWSOwnerbyId(eF.WorksetId, Nothing) & rowSplit
                                    Continue For
                                End If

                                If Not iLst.Contains(eF.Id) Then iLst.Add(eF.Id)

                                Dim vName As String = eF.Name
                                Dim sCase As String = ""
                                Try
                                    sCase = chCase((eF.Name), caseMode)
                                Catch ex As Exception
                                    failLog = failLog & eF.Id.ToString & splitChar & "Family" & splitChar & vName & ":" & eF.GetType().ToString & splitChar & "Failed" & rowSplit
                                    Continue For
                                End Try

                                If vName <> sCase Then
                                    outlog = outlog & eF.Id.ToString & splitChar & "Family" & splitChar & vName & splitChar & sCase & rowSplit
                                    If transPush Then
                                        Try
                                            eF.Name = sCase
                                        Catch ex As Exception
                                            failLog = failLog & eF.Id.ToString & splitChar & "Family" & splitChar & vName & ":" & eF.GetType().ToString & splitChar & sCase & rowSplit
                                        End Try
                                    End If
                                    replacenum += 1
                                End If

                            End If
                        Next
                        Application.DoEvents()
                        If Abort = True Then
                            pF.Close()
                            Abort = False
                            transRollBack(True)
                            Exit Sub
                        End If
                        pF.Close()
                    End If

                    ' wsDoc is kept for the family parameter step. replaceFamilyParValueText
                    ' returns at once unless this is a family document.
                    Dim wsDoc As Document = mdoc.Document
                    If cbMats Then
                        ' The helper's result is compared with the text True. If the Materials
                        ' workset is not editable, the whole material section, material parameters
                        ' included, is skipped with one failLog row. Passing True as the second
                        ' argument is used to get the owner's name for the message.
                        If getWSIsEditable("Materials", False, Nothing) <> "True" Then
                            failLog = failLog & "Materials workset is not available for editting. Currently owned by " & getWSIsEditable("Materials", True, Nothing) & rowSplit
                        Else
                            Dim pF As ProgressForm = Utils.progressBar(getAllMats(Nothing).Count, "Processing Materials", True)
                            pF.label.Text = "Processing Materials"

                            Dim myLst As New List(Of Element)
                            If myList Is Nothing Then
                                ' getAllMats results are copied into an Element list, so the
                                ' preview and applying passes share one loop over Element.
                                Dim myMatLst As List(Of Material) = getAllMats(Nothing)
                                For Each matx As Material In myMatLst
                                    myLst.Add(matx)
                                Next
                            Else
                                myLst = myList
                            End If

                            For Each elem As Element In myLst
                                Dim mat As Material = TryCast(elem, Material)
                                If mat IsNot Nothing Then
                                    pF.pBar.PerformStep()
                                    pF.label.Text = mat.Name
                                    Dim notCap As String = mat.Name
                                    Dim newcap As String = chCase((mat.Name), caseMode)
                                    ' The Mark is read once here for the code check below.
                                    Dim myMark As String = GetSetParVal(mat, "Mark", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                    ' With cbMatName on, the name becomes Mark, space, dash,
                                    ' space, Description, for example M12 - Oak veneer, and the
                                    ' case change is dropped. Otherwise the material code option
                                    ' puts the upper-cased Mark and an underscore in front when
                                    ' the name does not already start with the Mark, ignoring
                                    ' case. For example, Mark m12 and name oak in proper mode,
                                    ' with no prefix or replace set, give M12_Oak.
                                    If tf.cbAddMatCode.Checked Or cbMatName Then
                                        If cbMatName Then ' Name and description
                                            newcap = GetSetParVal(mat, "Mark", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False) & " - " & GetSetParVal(mat, "Description", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                        Else
                                            If InStr(UCase(notCap), UCase(myMark)) <> 1 And Not myMark Is "" Then
                                                newcap = chCase(myMark, 1) & "_" & chCase((mat.Name), caseMode)
                                            End If
                                        End If
                                    End If

                                    If notCap <> newcap Then
                                        outlog = outlog & mat.Id.ToString & splitChar & "Material" & splitChar & notCap & splitChar & newcap & rowSplit
                                        If transPush Then
                                            Try
                                                ' Material names must be unique in the document, so
                                                ' a clashing name makes this throw and the row goes
                                                ' to failLog.
                                                mat.Name = newcap
                                            Catch ex As Exception
                                                failLog = failLog & mat.Id.ToString & splitChar & "Material" & splitChar & notCap & splitChar & newcap & rowSplit
                                            End Try
                                        End If
                                        replacenum += 1
                                    End If
                                    Application.DoEvents()
                                    If Abort = True Then
                                        pF.Close()
                                        Abort = False
                                        transRollBack(True)
                                        Exit Sub
                                    End If
                                End If
                            Next
                            pF.Close()
                            If cbPars Then

                                ' Material parameters are changed with prefixing off.
                                ' prefixBNSpace takes the current setting here, and addPrefix is
                                ' set back from it after the general parameter pass.
                                prefixBNSpace = addPrefix
                                addPrefix = False

                                Dim pFm As ProgressForm = Utils.progressBar(getAllMats(Nothing).Count, "Processing Material Parameters", True)
                                pF.label.Text = "Processing Material Parameters"

                                Dim ii As New List(Of Element)
                                If myList Is Nothing Then
                                    Dim myMatLst As List(Of Material) = getAllMats(Nothing)
                                    For Each matx As Material In myMatLst
                                        ii.Add(matx)
                                    Next
                                Else
                                    ii = myList
                                End If
                                ' On the applying pass, parslst holds every picked parameter pair,
                                ' material or not. They are all replayed here, with apply forced
                                ' on by ParsChCase. The list is then cleared so the general
                                ' parameter pass below does not apply them a second time.
                                If parslst IsNot Nothing Then
                                    For Each p As myElementAndParameterClass In parslst
                                        pFm.pBar.PerformStep()
                                        ParsChCase(p.Element, caseMode, True, p.Parameter)
                                        Application.DoEvents()
                                        If Abort = True Then
                                            pFm.Hide()
                                            Abort = False
                                            transRollBack(True)
                                            Exit Sub
                                        End If
                                    Next
                                    parslst = Nothing
                                Else
                                    ' Without picked pairs, each material's parameters are scanned
                                    ' with apply left False, which adds rows to outlog without
                                    ' writing anything.
                                    For Each elem As Element In ii
                                        Dim mat As Material = TryCast(elem, Material)
                                        If mat IsNot Nothing Then
                                            pFm.pBar.PerformStep()
                                            ParsChCase(mat, caseMode)
                                            '_ Check if the application is not responding. Exit if true
                                            Application.DoEvents()
                                            If Abort = True Then
                                                pFm.Hide()
                                                Abort = False
                                                transRollBack(True)
                                                Exit Sub
                                            End If
                                        End If
                                    Next
                                End If

                                pFm.Close()
                            End If
                        End If
                    End If

                    ' General parameter pass. On the applying pass it replays picked parameter
                    ' pairs, unless the material step already did so, and picked family type
                    ' values. On the preview pass it scans the elements gathered in iLst and the
                    ' family document's type parameters.
                    If cbPars Then
                        Dim rec As Integer = 0

                        ' The progress maximum is the number of gathered elements plus the number
                        ' of picked family type values.
                        If iLst IsNot Nothing Then rec = iLst.Count
                        If fpamsets IsNot Nothing Then rec += fpamsets.Count
                        Dim pFm As ProgressForm = Utils.progressBar(rec, "Processing Parameters", True)
                        If transPush Then

                            If parslst IsNot Nothing Then
                                For Each p As myElementAndParameterClass In parslst
                                    pFm.pBar.PerformStep()
                                    ParsChCase(p.Element, caseMode, True, p.Parameter)
                                    '_ Check if the application is not responding. Exit if true
                                    Application.DoEvents()
                                    If Abort = True Then
                                        pFm.Hide()
                                        Abort = False
                                        transRollBack(True)
                                        Exit Sub
                                    End If

                                Next
                            End If

                            ' Family Parameters
                            If fpamsets IsNot Nothing Then
                                For Each pps As myFamTypeParVal In fpamsets
                                    pFm.pBar.PerformStep()

                                    ' Each picked family type value is written only where the
                                    ' type, parameter, old value and replace result still match
                                    ' what was previewed.
                                    replaceFamilyParValueText(pps.Doc, True, pps.TypeName, pps.ParameterName, pps.exiVal, pps.newVal)

                                    '_ Check if the application is not responding. Exit if true
                                    Application.DoEvents()
                                    If Abort = True Then
                                        pFm.Hide()
                                        Abort = False
                                        transRollBack(True)
                                        Exit Sub
                                    End If
                                Next
                            End If
                        Else
                            ' Preview branch: ParsChCase runs without apply, so elements are only
                            ' logged. Elements on worksets the user cannot edit get a failLog row
                            ' instead.
                            For Each ip As ElementId In iLst
                                pFm.pBar.PerformStep()
                                Dim elem As Element = MYactiveDoc.doc.GetElement(ip)

                                If getWSIsEditable(elem.WorksetId, Nothing) Then

                                    ParsChCase(elem, caseMode)
                                    '_ Check if the application is not responding. Exit if true
                                    Application.DoEvents()
                                    If Abort = True Then
                                        pFm.Close()
                                        Abort = False
                                        transRollBack(True)
                                        Exit Sub
                                    End If
                                Else
                                    failLog = failLog & "Parameter" & splitChar & "Workset is not available for editting. Currently owned by " & getWSIsEditable("Materials", True, Nothing) & rowSplit
                                End If
                            Next
                            '_ Process Family Parameters
                            replaceFamilyParValueText(wsDoc, False)
                        End If
                        pFm.Close()
                    End If
                    ' The material parameter step switched prefixing off. It is restored so the
                    ' next pass prefixes views, types and families as this one did.
                    addPrefix = prefixBNSpace

                    ' End of the preview pass. If nothing would change, a message is shown and the
                    ' dialog reopens. Otherwise the grid lets the user pick the rows to apply.
                    If Not transPush Then
                        If String.IsNullOrWhiteSpace(outlog) Then
                            MsgBox("Nothing matches your change criteria.")
                            Continue Do
                        End If

                        ' The grid returns the picked rows in the same splitChar and rowSplit
                        ' layout. A result of 2 is handled as cancel and ends the command with
                        ' nothing written.
                        Dim ans As String = advancedErrorlogbox(outlog, "Select changes to apply", "Change", splitChar, rowSplit, "ID{Type{Existing text{New Text", True, "TEXT CASE", True, 2, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
                        If ans = "2" Then Exit Sub
                        ' Each picked row becomes an array row with four columns: id, type label,
                        ' old text and new text.
                        Dim selArray As String(,) = stringToArray(ans, False, rowSplit, splitChar, -1, -1)
                        myList = New List(Of Autodesk.Revit.DB.Element)
                        For i As Integer = 0 To selArray.GetUpperBound(0)
                            ' A plain id means a whole element. An id with a colon is a parameter
                            ' row: elementId:parameterId from ParsChCase, or the family parameter
                            ' id on both sides from replaceFamilyParValueText. Equal halves mark a
                            ' family type value.
                            If selArray(i, 0).Contains(":") = False Then
                                myList.Add(New ElementId(CInt(selArray(i, 0))).myGetElement(Nothing))
                            Else
                                If parslst Is Nothing Then parslst = New List(Of myElementAndParameterClass)
                                Dim parID As String() = selArray(i, 0).Split(":")
                                If parID(0).Equals(parID(1)) Then
                                    If fpamsets Is Nothing Then fpamsets = New List(Of myFamTypeParVal)
                                    ' The type column reads Family Type - TypeName:ParameterName.
                                    ' Removing the label and splitting on the colon gives the two
                                    ' names, for example Family Type - Large:Label gives Large and
                                    ' Label.
                                    Dim typePars As String() = selArray(i, 1).Replace("Family Type - ", "").Split(":")
                                    Dim nfpams As New myFamTypeParVal With {
                                        .Doc = wsDoc,
                                        .TypeName = typePars(0),
                                        .ParameterName = typePars(1),
                                        .exiVal = selArray(i, 2),
                                        .newVal = selArray(i, 3)
                                    }
                                    fpamsets.Add(nfpams)
                                Else
                                    ' The parameter is found by comparing each parameter's id text
                                    ' with the second half of the picked id.
                                    Dim elep As Element = New ElementId(CInt(parID(0))).myGetElement(Nothing)
                                    Dim pi As Parameter
                                    For Each parx As Parameter In elep.Parameters
                                        If parx.Id.ToString = parID(1) Then
                                            pi = parx
                                            Exit For
                                        End If
                                    Next
                                    parslst.Add(New myElementAndParameterClass With {
                                                .Element = elep,
                                                .Parameter = pi})
                                End If

                            End If
                        Next

                        ' If any pick survived, the pass switches to applying and the logs are
                        ' cleared. Continue While then reruns every section using only the picks.
                        If myList.Count > 0 Or (parslst IsNot Nothing AndAlso parslst.Count > 0) Or (fpamsets IsNot Nothing AndAlso fpamsets.Count > 0) Then
                            If Not transPush Then
                                transPush = True
                                outlog = ""
                                failLog = ""
                            Else
                                transStop(False, False, False)
                            End If
                            Continue While
                        Else
                            ' With no usable picks, the command ends after a rollback call.
                            MsgBox("Unable to find anything to do.")
                            transRollBack(True)
                            Exit Sub
                        End If
                    Else
                        ' End of the applying pass: the grid shows what was written. OK commits,
                        ' logs outlog through writelog and lists any failures. Any other answer
                        ' asks for confirmation: yes rolls back, while no commits anyway.
                        If DialogResult.OK = advancedErrorlogbox(outlog, "Text replaced", "Apply", splitChar, rowSplit, "ID{Type{Existing text{New Text", False, "TEXT CASE", True, 2, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False) Then
                            transStop(False, False, False)
                            writelog(outlog, "", False, False, False, False, False, False)
                            If Not String.IsNullOrWhiteSpace(failLog) Then
                                advancedErrorlogbox(failLog, "Failed updates", "OK", splitChar, rowSplit, "ID{Type{Existing text{New Text", False, "TEXT CASE", True, 2, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
                            End If
                        Else
                            If MsgBox("Really cancel changes?", vbYesNo) = vbYes Then
                                transRollBack(True)
                                Exit Sub
                            Else
                                transStop(False, False, False)
                            End If
                        End If
                    End If
                    ' Exit While ends the loop after the applying pass, and Exit Do then closes
                    ' the dialog loop.
                    Exit While
                End While
            End If
            ' Also reached when the dialog is closed without OK.
            Exit Do
        Loop

    End Sub

    ''' <summary>
    ''' Works on the types of a family document. For each type named typeName, or every type when it
    ''' is Nothing, each string parameter named parName, or every one, that has a value is run
    ''' through wildMatchAndReplace with tbFrom and tbTo. In preview mode a match adds a row; in
    ''' apply mode the value is set only when both the old and new values equal oldval and newVal.
    ''' Returns True once any value matched.
    ''' </summary>
    Public Shared Function replaceFamilyParValueText(ByVal document As Document,
                                   ByVal apply As Boolean,
                                   Optional ByRef typeName As String = Nothing,
                                   Optional parName As String = Nothing,
                                   Optional oldval As String = Nothing,
                                   Optional newVal As String = Nothing) As Boolean

        Dim retVal As Boolean

        ' For a project document, Return Nothing gives the Boolean default, False.
        If Not document.IsFamilyDocument Then Return Nothing

        Dim familyDoc As Document = document

        'Get FamilyManager from family document
        Dim familyManager As FamilyManager = familyDoc.FamilyManager
        ' The iterator is walked once. CurrentType is switched to each type before its value is
        ' set, because FamilyManager.Set writes to the current type.
        Dim types As FamilyTypeSetIterator = familyManager.Types.ForwardIterator()
        types.Reset()
        ' The transaction is created here but started only when the document is not already
        ' modifiable.
        Dim tr As New Transaction(document, "Update Family Parameter Values")
        ' A family with no types returns False before any iteration.
        If familyDoc.FamilyManager.Types.Size = 0 Then Return False

        While types.MoveNext()
            Dim fType As FamilyType = types.Current
            Debug.Print(fType.Name)
            'Do transaction to change value
            If typeName Is Nothing OrElse typeName.Equals(fType.Name) Then

                For Each familyParameter As FamilyParameter In familyManager.GetParameters
                    If parName Is Nothing OrElse familyParameter.Definition.Name.Equals(parName) Then
                        ' Only String storage parameters are considered, because AsString and the
                        ' replace step work on text.
                        If Not familyParameter.StorageType = StorageType.String Then Continue For

                        ' HasValue skips types that hold no value for this parameter.
                        If fType.HasValue(familyParameter) Then
                            Dim val As String = fType.AsString(familyParameter)
                            Dim nval As String = Nothing
                            ' The Boolean result decides whether the value matches. nval receives
                            ' the text that is logged as the new value and compared with newVal.
                            If batchText.wildMatchAndReplace(val, tbFrom, tbTo, True, nval) Then
                                retVal = True
                                If apply = False Then
                                    ' Preview rows use the family parameter id on both sides of
                                    ' the colon, which TextCase reads back as a family type value
                                    ' pick.
                                    outlog = outlog & familyParameter.id.ToString & ":" & familyParameter.id.ToString & splitChar & "Family Type - " & fType.Name & ":" & familyParameter.Definition.Name & splitChar & val & splitChar & nval & rowSplit
                                End If
                                If apply Then

                                    If val = oldval AndAlso nval = newVal Then
                                        ' If this method started the transaction, it commits and
                                        ' returns after the first value it sets. If the caller
                                        ' already has a transaction open, the loop continues and
                                        ' can set further matching values.
                                        If apply = True And (document.IsModifiable = False) Then tr.Start()
                                        document.FamilyManager.CurrentType = types.Current
                                        familyManager.Set(familyParameter, nval)
                                        ' Applied rows have no id field and start with a label,
                                        ' unlike preview rows.
                                        outlog = outlog & "{Updated type " & fType.Name.myWrap("""", False, False) & " parameter " & familyParameter.Definition.Name.myWrap("""", False, False) & " value{" & val & "{" & nval & "}"
                                        If tr.HasStarted Then
                                            tr.Commit()
                                            Return retVal
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        End While
        Return retVal

    End Function

    ''' <summary>
    ''' Removes from ok every non-blank CR LF separated line of fail. It is a plain substring
    ''' Replace, so identical text anywhere in ok is removed too.
    ''' </summary>
    Shared Function removeString(fail As String, ok As String) As String

        For Each f As String In stringToSingleArray(fail, vbCrLf)
            If String.IsNullOrWhiteSpace(f) Then Continue For
            ok = ok.Replace(f, "")
        Next
        Return ok
    End Function

    ''' <summary>
    ''' Returns whether getWSIsEditable allows editing the element's workset. When it does not, an
    ''' Unable to modify row naming the owner is appended to failLog, so each caller that checks it
    ''' leaves a trace for skipped elements.
    ''' </summary>
    Public Shared Function wseditable(e As Element) As Boolean
        If Not getWSIsEditable(e.WorksetId, Nothing) Then
            failLog = failLog & "Unable to modify " & e.Name & ". Item is owned by " & getWSOwnerbyId(e.WorksetId, Nothing) & rowSplit
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Builds a list for the user to pick views from. It includes printable views only unless
    ''' includeNonPrintable is set, and each row holds id, name, type, scale and sheet number.
    ''' Returns Nothing when the grid returns 2; otherwise returns the picked views, looked up by
    ''' the id column.
    ''' </summary>
    Public Shared Function selectViews(Optional includeNonPrintable As Boolean = False) As List(Of View)
        'Get all views in the drawing
        Dim vList As List(Of Autodesk.Revit.DB.View) = getViewsByName(Nothing, Nothing, ViewType.Undefined, True)
        Dim strName As String = ""
        For Each view As View In vList
            If includeNonPrintable Then
                ' Ignore
            Else
                If view.CanBePrinted = False Then Continue For
            End If
            ' Names containing { or } would add fields or rows to the grid string, so those views
            ' are left out.
            If view.Name.Contains("{") Then Continue For
            If view.Name.Contains("}") Then Continue For
            Dim SheetNumber As String = ""
            ' A view may not have VIEWPORT_SHEET_NUMBER, in which case the sheet column stays
            ' blank.
            If Not view.Parameter(BuiltInParameter.VIEWPORT_SHEET_NUMBER) Is Nothing Then SheetNumber = view.Parameter(BuiltInParameter.VIEWPORT_SHEET_NUMBER).AsString

            strName = strName & view.Id.IntegerValue & "{" & view.Name & "{" & view.ViewType.ToString & "{" & view.Scale & "{" & SheetNumber & "}"
        Next

        Dim selViews As String = advancedErrorlogbox(strName, "Select Views for Note Updating", "Process", "{", "}", "ID{Name{View Type{Scale{Sheet Number", True, "TEXT CASE", True, 1, 2, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
        If selViews = "2" Then Return Nothing
        ' change items
        Dim selArray As String(,) = stringToArray(selViews, False, "}", "{", -1, -1)
        Dim returnList As New List(Of View)
        Dim levelMax As Integer = selArray.GetUpperBound(0)
        For i As Integer = 0 To levelMax
            Dim found As View = New ElementId(CInt(selArray(i, 0))).myGetElement(Nothing)
            returnList.Add(found)
        Next
        Return returnList
    End Function

    ''' <summary>
    ''' Case-changes text elements in the views the user picks, writing at once inside one
    ''' transaction. It then shows what was written: OK commits and logs, cancel can roll back.
    ''' Prefixing is off here. Grouped text is listed as ignored, and the group type ids are
    ''' collected in tRF.
    ''' </summary>
    Sub textInViews()
        replacenum = 0
        outlog = ""
        failLog = ""
        Dim vLst As List(Of View) = selectViews()
        If vLst Is Nothing OrElse vLst.Count = 0 Then Exit Sub

        ' The transaction starts before any change because this method writes as it goes.
        transStart("ARTextReplace", False)
        Dim prefixBNSpace = addPrefix
        outlog = ""
        addPrefix = False
        Dim iLst As IList(Of ElementId) = New List(Of ElementId)
        Dim tRF As IList(Of ElementId) = New List(Of ElementId)

        Using pF As ProgressForm = Utils.progressBar(vLst.Count, "Processing Text Elements in Views", True)
            For Each bv As View In vLst
                pF.label.Text = bv.Name
                pF.pBar.PerformStep()
                Dim grpLst As ICollection(Of Element)

                ' The collector is limited to text elements owned by the view bv.
                grpLst = New FilteredElementCollector(mdoc.Document, bv.Id).OfClass(GetType(TextElement)).ToElements

                For Each elem As Element In grpLst
                    If wseditable(elem) Then
                        Dim txtNt As TextElement = DirectCast(elem, TextElement)

                        ' A GroupId of -1 means the element is not in a group. Grouped text is not
                        ' edited, and its group type id is recorded once in tRF.
                        If elem.GroupId.IntegerValue <> -1 Then
                            If Not tRF.Contains(getGroupByElement(elem).GroupType.Id) Then tRF.Add(getGroupByElement(elem).GroupType.Id)
                            outlog = outlog & "IGNORED Text Element in Group" & splitChar & txtNt.Text & rowSplit
                            Continue For
                        End If

                        pF.label.Text = txtNt.Text
                        If Not iLst.Contains(elem.Id) Then iLst.Add(elem.Id)

                        Dim sCase As String = chCase(txtNt.Text, caseMode)
                        If txtNt.Text <> sCase Then
                            outlog = outlog & "Text Element" & splitChar & txtNt.Text & splitChar & sCase & rowSplit
                            replacenum += 1
                            ' There is no preview pass here: the text is written immediately and
                            ' failures go to failLog.
                            Try
                                txtNt.Text = sCase
                            Catch ex As Exception
                                failLog = failLog & "Text Element" & splitChar & txtNt.Text & splitChar & sCase & rowSplit
                            End Try
                        End If

                    End If
                Next
                Application.DoEvents()
                If Abort = True Then
                    pF.Close()
                    Abort = False
                    transRollBack(True)
                    Exit Sub
                End If

                pF.Close()
            Next
        End Using

        ' removeString deletes from outlog any text that matches a CR LF separated line of failLog
        ' before the grid is shown.
        outlog = removeString(failLog, outlog)
        ' The preview comes after the writes: OK commits and logs, and cancel asks whether to roll
        ' back.
        If DialogResult.OK = advancedErrorlogbox(outlog, "Preview of Text Replacing", "Apply", splitChar, rowSplit, "Type{Existing text{New Text", False, "TEXT CASE", False, 2, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False) Then
            transStop(False, False, False)
            writelog(outlog, "", False, False, False, False, False, False)
            If Not String.IsNullOrWhiteSpace(failLog) Then
                advancedErrorlogbox(failLog, "Failed updates", "OK", splitChar, rowSplit, Nothing, False, "TEXT CASE", False, 2, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
            End If
        Else
            If MsgBox("Really cancel changes?", vbYesNo) = vbYes Then
                transRollBack(True)
                Exit Sub
            Else
                transStop(False, False, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same single-pass flow as textInViews but for the active view only, covering text elements,
    ''' rooms, family instances and host objects as selected. Instances and host objects are not
    ''' renamed. Their ids and type ids go into iLst so the parameter pass can case-change their
    ''' string values, which are written immediately.
    ''' </summary>
    Sub textInView()
        replacenum = 0
        outlog = ""
        failLog = ""

        transStart("ARTextReplace", False)
        Dim prefixBNSpace = addPrefix
        outlog = ""
        addPrefix = False
        Dim iLst As IList(Of ElementId) = New List(Of ElementId)
        Dim tRF As IList(Of ElementId) = New List(Of ElementId)
        Dim grpLst As ICollection(Of Element)
        ' The collector returns only elements the active view's collector yields, and it is built
        ' whether or not text is selected.
        grpLst = New FilteredElementCollector(mdoc.Document, mdoc.Document.ActiveView.Id).OfClass(GetType(TextElement)).ToElements

        If cbNotes Then
            Using pF As ProgressForm = Utils.progressBar(grpLst.Count, "Processing Text Elements", True)

                For Each elem As Element In grpLst
                    pF.pBar.PerformStep()
                    If wseditable(elem) Then
                        Dim txtNt As TextElement = DirectCast(elem, TextElement)

                        If elem.GroupId.IntegerValue <> -1 Then
                            If Not tRF.Contains(getGroupByElement(elem).GroupType.Id) Then tRF.Add(getGroupByElement(elem).GroupType.Id)
                            outlog = outlog & "IGNORED Text Element in Group" & splitChar & txtNt.Text & rowSplit
                            Continue For
                        End If

                        pF.label.Text = txtNt.Text
                        If Not iLst.Contains(elem.Id) Then iLst.Add(elem.Id)

                        Dim sCase As String = chCase(txtNt.Text, caseMode)
                        If txtNt.Text <> sCase Then
                            outlog = outlog & "Text Element" & splitChar & txtNt.Text & splitChar & sCase & rowSplit
                            replacenum += 1
                            Try
                                txtNt.Text = sCase
                            Catch ex As Exception
                                failLog = failLog & "Text Element" & splitChar & txtNt.Text & splitChar & sCase & rowSplit
                            End Try
                        End If

                    End If
                Next
                Application.DoEvents()
                If Abort = True Then
                    pF.Close()
                    Abort = False
                    transRollBack(True)
                    Exit Sub
                End If

                pF.Close()
            End Using
        End If

        If cbRooms Then
            Dim filter As New RoomFilter
            Dim rF As IList(Of Element) = New FilteredElementCollector(mdoc.Document, mdoc.Document.ActiveView.Id).WherePasses(filter).ToElements()
            Dim pRF As ProgressForm = Utils.progressBar(rF.Count, "Processing Room Items", True)
            For Each rm As Element In rF
                ' DirectCast relies on RoomFilter returning only Room elements.
                Dim r As Room = DirectCast(rm, Room)
                pRF.pBar.PerformStep()
                If wseditable(r) Then
                    ' In this method grouped rooms are checked after the workset test, and they
                    ' are logged and left unchanged.
                    If r.GroupId IsNot Nothing AndAlso r.GroupId.IntegerValue <> ElementId.InvalidElementId.IntegerValue Then
                        failLog = failLog & "Ignoring Grouped Item" & splitChar & r.Name & rowSplit
                        Continue For
                    End If

                    pRF.label.Text = r.Name
                    If Not iLst.Contains(r.Id) Then iLst.Add(r.Id)
                    Dim sCase As String = chCase(r.Name, caseMode)

                    If r.Name <> sCase Then
                        outlog = outlog & "Room Name" & splitChar & r.Name & splitChar & sCase & rowSplit
                        replacenum += 1
                        Try
                            r.Name = sCase
                        Catch ex As Exception
                            failLog = failLog & "Room Name" & splitChar & r.Name & splitChar & sCase & rowSplit
                        End Try
                    End If

                End If
            Next
            Application.DoEvents()
            If Abort = True Then
                pRF.Close()
                Abort = False
                transRollBack(True)
                Exit Sub
            End If
            pRF.Close()
        End If


        If cbFams Then
            Dim grpLst2 As ICollection(Of Element) = New FilteredElementCollector(mdoc.Document, mdoc.Document.ActiveView.Id).OfClass(GetType(FamilyInstance)).ToElements
            replacenum = 0
            Using pF As ProgressForm = Utils.progressBar(grpLst2.Count, "Processing Family Instances", True)

                For Each elem As Element In grpLst2
                    Dim fi As FamilyInstance = DirectCast(elem, FamilyInstance)
                    pF.pBar.PerformStep()

                    If Not wseditable(fi) Then
                        failLog = failLog & "FamilyInstance" & splitChar & fi.Name & splitChar & "Workset is not editable. Current owner " & getWSOwnerbyId(fi.WorksetId, Nothing) & rowSplit
                        Continue For
                    End If
                    If Not iLst.Contains(fi.Id) Then iLst.Add(fi.Id)
                    ' The instance's family type is added too, so type parameters are handled once
                    ' per type however many instances share it.
                    If Not iLst.Contains(fi.Symbol.Id) Then iLst.Add(fi.Symbol.Id)

                Next
                Application.DoEvents()
                If Abort = True Then
                    pF.Close()
                    Abort = False
                    transRollBack(True)
                    Exit Sub
                End If
                pF.Close()
            End Using
        End If

        If cbFams Then
            Dim grpLst3 As ICollection(Of Element) = New FilteredElementCollector(mdoc.Document, mdoc.Document.ActiveView.Id).OfClass(GetType(HostObject)).ToElements
            replacenum = 0
            Using pF As ProgressForm = Utils.progressBar(grpLst3.Count, "Processing HostObjects", True)

                For Each fi As Element In grpLst3
                    pF.pBar.PerformStep()

                    If Not wseditable(fi) Then
                        failLog = failLog & "HostObject" & splitChar & fi.Name & splitChar & "Workset is not editable. Current owner " & getWSOwnerbyId(fi.WorksetId, Nothing) & rowSplit
                        Continue For
                    End If
                    If Not iLst.Contains(fi.Id) Then iLst.Add(fi.Id)
                    ' GetTypeId adds the host object's type element so its type parameters are
                    ' scanned as well.
                    If Not iLst.Contains(fi.GetTypeId) Then iLst.Add(fi.GetTypeId)

                Next
                Application.DoEvents()
                If Abort = True Then
                    pF.Close()
                    Abort = False
                    transRollBack(True)
                    Exit Sub
                End If
                pF.Close()
            End Using
        End If

        If cbPars Then
            Using pF As ProgressForm = Utils.progressBar(iLst.Count, "Processing Parameters", True)
                For Each ip As ElementId In iLst
                    pF.pBar.PerformStep()
                    Dim elem As Element = MYactiveDoc.doc.GetElement(ip)
                    If elem IsNot Nothing Then
                        ' Grouped elements are skipped in the parameter pass, each with a failLog
                        ' row.
                        If elem.GroupId IsNot Nothing AndAlso elem.GroupId.IntegerValue <> ElementId.InvalidElementId.IntegerValue Then
                            failLog = failLog & "Ignoring Grouped Item" & splitChar & elem.Name & rowSplit
                            Continue For
                        End If
                        pF.label.Text = elem.Name
                        If Not getWSIsEditable(elem.WorksetId, Nothing) Then
                            failLog = failLog & "Parameter" & splitChar & "Workset is not available for editting. Currently owned by " & getWSIsEditable("Materials", True, Nothing) & rowSplit
                        Else
                            ' With apply True, values are written as they are found, inside the
                            ' transaction opened at the start of the method.
                            ParsChCase(elem, caseMode, True)
                            '_ Check if the application is not responding. Exit if true
                            Application.DoEvents()
                            If Abort = True Then
                                pF.Close()
                                Abort = False
                                transRollBack(True)
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                pF.Close()
            End Using
        End If

        outlog = removeString(failLog, outlog)
        If DialogResult.OK = advancedErrorlogbox(outlog, "Preview of Text Replacing", "Apply", splitChar, rowSplit, "Type{Existing text{New Text", False, "TEXT CASE", False, 2, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False) Then
            transStop(False, False, False)
            writelog(outlog, "", False, False, False, False, False, False)
            If Not String.IsNullOrWhiteSpace(failLog) Then
                advancedErrorlogbox(failLog, "Failed updates", "OK", splitChar, rowSplit, Nothing, False, "TEXT CASE", False, 2, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
            End If
        Else
            If MsgBox("Really cancel changes?", vbYesNo) = vbYes Then
                transRollBack(True)
                Exit Sub
            Else
                transStop(False, False, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Walks the member ids of the group reached from each given id. Text notes are case-changed
    ''' and written at once. Family instances and host objects are gathered with their type ids for
    ''' a parameter pass that only logs. Group ids met on text notes are collected in tRF and
    ''' handled by a recursive call at the end.
    ''' </summary>
    Function processGroups(grps As List(Of ElementId)) As Boolean
        Dim iLst As IList(Of ElementId) = New List(Of ElementId)
        Dim tRF As IList(Of ElementId) = New List(Of ElementId)
        Using pF As ProgressForm = Utils.progressBar(grps.Count, "Processing Groups", True)
            For Each gid As ElementId In grps
                Dim Gp As GroupType = mdoc.Document.GetElement(gid)

                ' Gp.GroupId is resolved to a Group, whose member ids are walked.
                For Each elgid As ElementId In DirectCast(Gp.GroupId.myGetElement(Nothing), Group).GetMemberIds
                    replacenum = 0
                    pF.pBar.PerformStep()
                    Dim elem As Element = mdoc.Document.GetElement(elgid)

                    If wseditable(elem) Then

                        If TypeOf elem Is TextNote Then

                            Dim txtNt As TextElement = DirectCast(elem, TextElement)
                            ' A text note with a GroupId value is skipped, and that group id is
                            ' recorded once in tRF for the recursive call.
                            If elem.GroupId IsNot Nothing Then
                                If tRF.Contains(elem.GroupId) Then
                                    Continue For
                                Else
                                    tRF.Add(elem.GroupId)
                                End If
                                Continue For
                            End If
                            pF.label.Text = txtNt.Text
                            If Not iLst.Contains(elem.Id) Then iLst.Add(elem.Id)

                            Dim sCase As String = chCase(txtNt.Text, caseMode)
                            If txtNt.Text <> sCase Then
                                outlog = outlog & "Text Element" & splitChar & txtNt.Text & splitChar & sCase & rowSplit
                                replacenum += 1
                                Try
                                    txtNt.Text = sCase
                                Catch ex As Exception
                                    failLog = failLog & "Text Element" & splitChar & txtNt.Text & splitChar & sCase & rowSplit
                                End Try
                            End If

                        Else
                            If TypeOf elem Is FamilyInstance Then
                                Dim fi As FamilyInstance = DirectCast(elem, FamilyInstance)
                                If Not iLst.Contains(fi.Id) Then iLst.Add(fi.Id)
                                If Not iLst.Contains(fi.Symbol.Id) Then iLst.Add(fi.Symbol.Id)
                                'Same code for the hostobject'
                            ElseIf TypeOf elem Is HostObject Then
                                Dim fi As HostObject = TryCast(elem, HostObject)
                                If Not iLst.Contains(fi.Id) Then iLst.Add(fi.Id)
                                If Not iLst.Contains(fi.GetTypeId) Then iLst.Add(fi.GetTypeId)
                            End If

                        End If
                        Application.DoEvents()
                        If Abort = True Then
                            pF.Close()
                            Abort = False
                            transRollBack(True)
                            Exit Function
                        End If
                        pF.Close()
                    End If
                Next
            Next
        End Using

        ' Parameter pass over the gathered element and type ids.
        Using pF As ProgressForm = Utils.progressBar(iLst.Count, "Processing Parameters", True)
            For Each ip As ElementId In iLst
                pF.pBar.PerformStep()
                Dim elem As Element = MYactiveDoc.doc.GetElement(ip)
                If elem IsNot Nothing Then
                    pF.label.Text = elem.Name
                    If Not getWSIsEditable(elem.WorksetId, Nothing) Then
                        failLog = failLog & "Parameter" & splitChar & "Workset is not available for editting. Currently owned by " & getWSIsEditable("Materials", True, Nothing) & rowSplit
                    Else
                        ' ParsChCase runs without apply here, so only outlog rows are added.
                        ParsChCase(elem, caseMode)
                        '_ Check if the application is not responding. Exit if true
                        Application.DoEvents()
                        If Abort = True Then
                            pF.Close()
                            Abort = False
                            transRollBack(True)
                            Exit Function
                        End If
                    End If
                End If

            Next
            pF.Close()
        End Using

        ' The recursion ends when a round gathers no group ids.
        If tRF.Count > 0 Then processGroups(tRF)

    End Function

    ''' <summary>
    ''' A variant of chCase that takes the find and replace texts as arguments instead of tbFrom and
    ''' tbTo. It converts the value, prefixVal and replWith to the chosen case, then adds the
    ''' prefix. When cbRepText is on and the find text, with ^ and $ stripped, occurs ignoring case,
    ''' it replaces. It then upper-cases up to the findPos position and applies repStringMM. With
    ''' Apply, the result is also written back through the ByRef sVal.
    ''' </summary>
    Private Function chCaseFile(ByRef sVal As String, cChange As Integer, Optional Apply As Boolean = False, Optional findString As String = "", Optional replWith As String = "")
        Dim tVal As String = ""
        Dim oneOnlySpaced As String
        Dim bothCase As String
        Select Case cChange
            Case 1
                tVal = sVal.ToUpper
                prefixVal = prefixVal.ToUpper
                replWith = replWith.ToUpper
            Case 2
                tVal = sVal.ToLower
                prefixVal = prefixVal.ToLower
                replWith = replWith.ToLower
            Case 3
                tVal = StrConv(sVal, VbStrConv.ProperCase)
                prefixVal = StrConv(prefixVal, VbStrConv.ProperCase)
                replWith = StrConv(replWith, VbStrConv.ProperCase)
            Case 4
                tVal = sVal
                prefixVal = prefixVal
                replWith = replWith
        End Select

        If addPrefix Then
            If InStr(tVal, prefixVal) <> 1 Then
                tVal = prefixVal & tVal
            End If
        End If

        oneOnlySpaced = tVal
        bothCase = findString

        If findString(0) = "^" Then findString = findString.Substring(1)
        If findString(findString.Length - 1) = "$" Then findString = findString.Substring(0, findString.Length - 1)
        If cbRepText And InStr(UCase(oneOnlySpaced), UCase(findString)) <> 0 Then
            tVal = repString(oneOnlySpaced, bothCase, replWith, False, True)
        End If

        If StartToUpper Then
            Dim posFind As Integer = findPos(tVal, tbSepCnt, tbSepChars)
            writelog(posFind.ToString, "", False, False, False, False, False, False)
            If posFind <> 0 Then
                tVal = Microsoft.VisualBasic.Left(tVal, posFind).ToUpper & Microsoft.VisualBasic.Right(tVal, Len(tVal) - posFind)
            End If
        End If


        If cbMM Then tVal = repStringMM(tVal)

        If Apply Then
            sVal = tVal
        End If
        Return tVal

    End Function

    ''' <summary>
    ''' Central text transform used by every section. Steps, in order: case change per cChange;
    ''' prefix when addPrefix is on and the value does not already start with prefixVal; replace
    ''' with tbFrom and tbTo when cbRepText is on; upper-casing up to the findPos separator when
    ''' StartToUpper is on; repStringMM when cbMM is on. The findString and replWith arguments are
    ''' always overwritten by tbFrom and tbTo.
    ''' </summary>
    Public Shared Function chCase(ByRef sVal As String, cChange As Integer, Optional Apply As Boolean = False, Optional findString As String = "", Optional replWith As String = "") As String
        findString = tbFrom
        replWith = tbTo
        Dim tVal As String = ""
        ' Modes 1 to 3 also rewrite the shared prefixVal and tbTo into the same case, and the
        ' change persists. replWith was copied before that, so this call replaces with tbTo as it
        ' was on entry. Mode 4 leaves both fields alone, and a number outside 1 to 4 leaves tVal
        ' empty.
        Select Case cChange
            Case 1
                tVal = sVal.ToUpper
                prefixVal = prefixVal.ToUpper
                Text.tbTo = Text.tbTo.ToUpper
            Case 2
                tVal = sVal.ToLower
                prefixVal = prefixVal.ToLower
                Text.tbTo = Text.tbTo.ToLower
            Case 3
                tVal = StrConv(sVal, VbStrConv.ProperCase)
                prefixVal = StrConv(prefixVal, VbStrConv.ProperCase)
                Text.tbTo = StrConv(Text.tbTo, VbStrConv.ProperCase)
            Case 4
                tVal = sVal
        End Select

        If addPrefix Then
            ' Example with prefix A- in upper mode: door becomes DOOR and then A-DOOR, while
            ' A-DOOR stays as it is because InStr finds the prefix at position 1.
            If InStr(tVal, prefixVal) <> 1 Then
                tVal = prefixVal & tVal
            End If
        End If
        Dim oneOnlySpaced As String = tVal
        Dim bothCase As String = findString
        ' The replace runs on the value after the case and prefix steps. repString receives the
        ' unstripped find text held in bothCase, while the test below uses the stripped text.
        If cbRepText AndAlso Not String.IsNullOrWhiteSpace(findString) Then
            If findString(0) = "^" Then findString = findString.Substring(1)
            If findString(findString.Length - 1) = "$" Then findString = findString.Substring(0, findString.Length - 1)
            ' InStr returns a position, so any non-zero result counts as found, ignoring case
            ' through UCase.
            If InStr(UCase(tVal), UCase(findString)) Then
                tVal = repString(oneOnlySpaced, bothCase, replWith, False, True)
            End If
        End If

        ' Example: ab-cd_ef with tbSepCnt 2 and tbSepChars _- gives findPos 5, the underscore's
        ' zero-based index. Left of 5 characters is upper-cased, giving AB-CD_ef. A separator at
        ' the first character gives 0, which is treated as none found.
        If StartToUpper Then
            Dim posFind As Integer = findPos(tVal, tbSepCnt, tbSepChars)
            ' The separator position found is also sent to writelog.
            writelog(posFind.ToString, "", False, False, False, False, False, False)
            If posFind <> 0 Then
                tVal = Microsoft.VisualBasic.Left(tVal, posFind).ToUpper & Microsoft.VisualBasic.Right(tVal, Len(tVal) - posFind)
            End If
        End If

        If cbMM Then tVal = repStringMM(tVal)

        If Apply Then
            sVal = tVal
        End If
        Return tVal

    End Function

    ''' <summary>
    ''' Scans str left to right, counting characters that appear in sepChar, and returns the
    ''' zero-based index of the posCnt-th one. If there are fewer, or posCnt is 0 or less, it
    ''' returns the index of the last separator found, or 0 when there is none.
    ''' </summary>
    Public Shared Function findPos(ByVal str As String, posCnt As Integer, Optional sepChar As String = "_-") As Integer
        Dim positionFind As Integer
        Dim posCounter As Integer = 0
        ' Positions are zero based while chCase's Left takes a count, so the separator itself is
        ' the first character left unchanged.
        For i = 0 To Len(str) - 1
            For j = 0 To Len(sepChar) - 1
                Dim chTest As String = sepChar.Substring(j, 1)
                If str.Substring(i, 1) = chTest Then
                    posCounter += 1
                    positionFind = i
                    If posCounter = posCnt Then
                        Return positionFind
                    End If
                End If
            Next
        Next
        Return positionFind
    End Function

    ''' <summary>
    ''' Runs chCase over the string parameters of e, or only over ps when one is given, which also
    ''' forces apply on. Each writable, non-blank value without { or } that chCase changes adds an
    ''' outlog row keyed elementId:parameterId. With apply, the new value is set, and a failed Set
    ''' goes to failLog. Other storage types are passed over.
    ''' </summary>
    Public Function ParsChCase(ByVal e As Element, caseMode As Integer, Optional apply As Boolean = False, Optional ByVal ps As Parameter = Nothing) As Object
        Dim prms As ParameterSet
        ' A single parameter is wrapped in a new ParameterSet so the same loop serves both cases.
        If ps Is Nothing Then
            prms = e.Parameters
        Else
            prms = New ParameterSet
            prms.Insert(ps)
            apply = True
        End If

        Dim sVal As String = ""
        Dim retVal As Object = Nothing
        For Each p As Parameter In prms
            ' A throw while handling one parameter skips only that parameter; the loop continues
            ' with the next.
            Try
                Select Case p.StorageType
                    Case StorageType.String
                        sVal = p.AsString
                        If String.IsNullOrWhiteSpace(sVal) Then
                            Continue For
                        Else
                            ' Values that hold the log separators are skipped so they cannot split
                            ' grid rows.
                            If sVal.Contains("{") OrElse sVal.Contains("}") Then Continue For
                            ' Read-only parameters are never changed or logged.
                            If p.IsReadOnly = False Then
                                Dim newStr As String = chCase(sVal, caseMode)
                                If p.Definition.Name = "Mark" Or p.Definition.Name = "Type Mark" Then newStr = chCase(sVal, caseMode)
                                If sVal <> newStr Then
                                    ' The colon-joined id lets TextCase turn a picked row back
                                    ' into an element and one of its parameters.
                                    outlog = outlog & e.Id.ToString & ":" & p.Id.ToString & splitChar & "Parameter - " & e.Name & ":" & p.Definition.Name & splitChar & sVal & splitChar & newStr & rowSplit
                                    If apply Then
                                        Try
                                            p.Set(newStr)
                                        Catch ex As Exception
                                            failLog = failLog & "Parameter - " & e.Name & p.Definition.Name & splitChar & sVal & splitChar & newStr & rowSplit
                                        End Try
                                    End If
                                End If
                            End If
                        End If
                    Case Else
                        sVal = "Unexposed parameter."
                End Select
            Catch

            End Try


        Next
        Return retVal

    End Function

End Class
