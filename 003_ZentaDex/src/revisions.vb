' Places revision clouds on sheets so that an open (unissued) revision appears on each sheet the
' user picks. Execute prepares the shared document state and hands off to Main. Main lists the
' open revisions from getAllRevisions in a picker that includes a "Next Available" row, then asks
' for sheets, restoring and saving that selection through getSetStrVar. Inside one transaction,
' each sheet gets a small square cloud drawn by curveList at its title block corner from
' getTblock, using either the chosen revision or the one getNextRevision finds. Each sheet's
' outcome is added to a delimited log that is shown at the end.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.DB.Electrical
Imports Autodesk.Revit.DB.Plumbing
Imports System.Collections
Imports System.Math

<CLSCompliant(False), _
        Transaction(TransactionMode.Manual), _
        Journaling(JournalingMode.NoCommandData)>
Public Class revisions
    Implements Autodesk.Revit.UI.IExternalCommand
    ''' <summary>
    ''' The document must be initialised before the licence check and view setup. The command
    ''' reports Succeeded even when Main stops early or the user cancels.
    ''' </summary>
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        myDocInit(commandData)
        regularCheckLicense()
        setActiveView(Nothing, Nothing)
        Main()
        Return Result.Succeeded
    End Function
    Public Sub Main()
        Dim allRevs As List(Of Element) = getAllRevisions(Nothing, True)
        If allRevs Is Nothing OrElse allRevs.Count = 0 Then
            MsgBox("You have no Non-Issued / Open revisions in this project. Only NON issued revisions can be used with this routine.")
            Exit Sub
        End If
        '   setup new list only with non-issued
        Dim revLis As New List(Of Revision)
        ' The loop can cast each Element to Revision because getAllRevisions, when asked for open
        ' revisions only, keeps just the elements that passed TryCast to Revision.
        For Each e As Revision In allRevs
            revLis.Add(e)
        Next


        ' Only a Nothing result stops here; an empty list carries on to the sheet picker.
        Dim allSheets As List(Of View) = getAllViewsOfType(GetType(ViewSheet), ViewType.DrawingSheet, Nothing, Nothing, False, True, False, Nothing, True)
        If allSheets Is Nothing Then
            MsgBox("You have no sheets in this project")
            Exit Sub
        End If

        '   Set up revision select form data lines
        '       Two styles:
        Dim revSelFormData As String = "-1" & "{" & "<Next Available>" & "{" & "NA" & "{" & "NA" & "{" & "NA" & "}"
        ' Becomes True as soon as reading any revision's number throws. From then on the log shows
        ' "Per Sheet" instead of numbers for every sheet.
        Dim getPerSheetRev As Boolean = False
        For Each rev As Revision In allRevs
            Try  '   Revit 2023++syle
                ' Fields are separated by "{" and each row ends with "}". For example, revision id
                ' 1234 with description "Issue A", number "1" and not issued gives "1234{Issue
                ' A{1{False{…}". The leading "-1" row stands for Next Available.
                revSelFormData &= rev.Id.IntegerValue & "{" & rev.Description & "{" & rev.RevisionNumber _
                & "{" & CStr(rev.Issued) & "{" & rev.IssuedBy & "}"
            Catch ex As Exception  '    Pre Revit version 2023++style
                getPerSheetRev = True
                revSelFormData &= rev.Id.IntegerValue & "{" & rev.Description & "{" & "Per Sheet" & "{" _
                 & CStr(rev.Issued) & "{" & rev.IssuedBy & "}"
            End Try
        Next

        ' The picker returns the chosen rows in the same "{"/"}" format. A return of "2" ends the
        ' command before anything is changed.
        Dim useRev As String = CStr(advancedErrorlogbox(revSelFormData,
                      "Revision to be applied",
                      "Use Revision",
                      "{", "}", "ID" & "{" & "Description" & "{" & "Number" & "{" & "Issued" & "{" & "Issued By", True, "UPDATE REVISIONS", True,
                      1.0, 0, 0, Nothing, False, True, Nothing, True, True, True, "RevPick", False, False, Nothing, False, Nothing, False))

        If useRev = "2" Then Exit Sub
        '   parse the data into 2d array

        Dim revDat(,) As String = stringToArray(useRev, False, "}", "{", -1, -1)
        '   check if the user wants the next available revision
        Dim nextAvailRev As Revision = Nothing
        Dim autoRev As Boolean = False
        ' "-1" can only come from the Next Available row built first in the picker data.
        If revDat(0, 0) = "-1" Then
            autoRev = True
        Else
            ' TryCast leaves nextAvailRev as Nothing if the ID does not resolve to a Revision.
            nextAvailRev = TryCast(MYactiveDoc.doc.GetElement(New ElementId(CInt(revDat(0, 0)))), Revision)
        End If
        '   Selecting the sheets to update
        Dim initStr As String
        ' Loads the saved sheet selection stored under "RevAdd"/"Disciplines". The column header
        ' text is passed as the initial value.
        getSetStrVar("RevAdd", initStr, "Disciplines", False, "UniqueID{Sheet Name{Sheet Number{Current Revision", False, Nothing)
        Dim initList() As String = stringToSingleArray(initStr, "{")
        Dim curRevName As String = ""
        If autoRev Then
            curRevName = "Next Available"
        Else
            curRevName = nextAvailRev.Description
        End If
        Dim selectedShts As List(Of View) = selectViews(allSheets, "Select Sheets to update Revision to " & curRevName, "Update", False,
                                                        "UPDATE REVISIONS", False, initList, "revUpd", False)

        ' Exits before any transaction is started, so cancelling leaves the model untouched.
        If selectedShts Is Nothing OrElse selectedShts.Count = 0 Then Exit Sub
        '   save the returned selected views as string to the settings
        Dim concatStr As String = arrayToString(initList, "{", False)
        getSetStrVar("RevAdd", concatStr, "Disciplines", True, "", False, Nothing)

        '   Set up the cloud curves for the correct revision location (based on sequence number)
        Dim revCurves As List(Of Curve)
        If nextAvailRev IsNot Nothing Then
            revCurves = curveList(New XYZ(0, 0, 0), New XYZ(0.01 * nextAvailRev.SequenceNumber, 0.01 * nextAvailRev.SequenceNumber, 0), True)
        End If
        ' When True, each new cloud is hidden in its sheet right after it is created.
        Dim hideCloud As Boolean = False
        '   Write the revision results to a string
        Dim errMsg As String = ""
        ' Every cloud for every sheet is created inside this single transaction, which transStop
        ' closes after the loop.
        transStart("Updating Revisions to " & curRevName, False)

        '   do the work..
        For Each avs As ViewSheet In selectedShts
            '   Get the current revision on the sheet
            Dim curSheetRev As Revision = avs.GetCurrentRevision.myGetElement(Nothing)
            If curSheetRev IsNot Nothing Then
                If Not getPerSheetRev Then
                    ' Each log row reads sheet number, then status, then detail, matching the
                    ' three columns of the final log box.
                    errMsg &= avs.SheetNumber & "{" & "Current revision" & "{" & curSheetRev.RevisionNumber & ":" & curSheetRev.Description & "}"
                Else
                    errMsg &= avs.SheetNumber & "{" & "Current revision" & "{" _
                        & "Per Sheet" & ":" & curSheetRev.Description & "}"
                End If
            Else
                errMsg &= avs.SheetNumber & "{" & "NO Current revision" & "}"
            End If
            ' The automatic branch ends with Continue For, so the fixed-revision checks below
            ' never run while nextAvailRev is Nothing.
            If autoRev Then
                '   Choose the next available revision
                Dim adR As Revision = getNextRevision(curSheetRev, revLis)
                If adR IsNot Nothing Then
                    '   get the title block so the revision block can be centered in it
                    Dim tblk As FamilyInstance = getTblock(avs.Document, avs)
                    Dim bl As XYZ = New XYZ
                    ' With no title block, the cloud is anchored at the sheet origin (0,0,0)
                    ' instead of the block's lower-left corner.
                    If tblk IsNot Nothing Then bl = (CType(tblk, Element)).BoundingBox(avs).Min

                    ' The square's side is 0.01 internal units (feet) times the sequence number.
                    ' Sequence 3 gives a 0.03 ft square, so clouds for different revisions differ
                    ' in size.
                    Dim tr As XYZ = bl.Add(New XYZ(0.01 * adR.SequenceNumber, 0.01 * adR.SequenceNumber, 0))
                    revCurves = curveList(bl, tr, True)
                    ' Creating a cloud for the revision on the sheet is what makes that revision
                    ' show on the sheet.
                    Dim cl As RevisionCloud = RevisionCloud.Create(MYactiveDoc.doc, avs, adR.Id, revCurves)

                    errMsg &= avs.SheetNumber & "{" & "Added revision" & "{" & If(getPerSheetRev, "Per Sheet", adR.RevisionNumber) & ":" & adR.Description & "}"
                    '   Hide the cloud if necessary
                    If hideCloud Then
                        Dim iList As New List(Of ElementId)
                        iList.Add(cl.Id)
                        avs.HideElements(iList)
                    End If

                Else
                    ' Reached when the sheet's current revision already has the highest sequence
                    ' number among the open revisions.
                    errMsg &= avs.SheetNumber & "{" & "FAILED. No higher revision" & "}"
                End If
                Continue For
            End If

            ' Skips sheets whose revision list already holds the chosen revision, so no duplicate
            ' cloud is added.
            If avs.GetAllRevisionIds.myContainsElementID(nextAvailRev.Id) Then
                errMsg &= avs.SheetNumber & "{" & "Revision is already applied" & "}"
            ElseIf curSheetRev IsNot Nothing AndAlso curSheetRev.SequenceNumber = nextAvailRev.SequenceNumber Then
                errMsg &= avs.SheetNumber & "{" & "Existing Revision is already" & "{" & curSheetRev.RevisionNumber & ":" & curSheetRev.Description & "}"
            Else 'apply the revision
                '   get the title block so the revision block can be centered in it
                Dim tblk As FamilyInstance = getTblock(avs.Document, avs)
                Dim bl As XYZ = New XYZ
                If tblk IsNot Nothing Then bl = (CType(tblk, Element)).BoundingBox(avs).Min
                ' Same geometry as the automatic branch, sized by the chosen revision's sequence
                ' number.
                Dim tr As XYZ = bl.Add(New XYZ(0.01 * nextAvailRev.SequenceNumber, 0.01 * nextAvailRev.SequenceNumber, 0))
                revCurves = curveList(bl, tr, True)
                Dim cl As RevisionCloud = RevisionCloud.Create(MYactiveDoc.doc, avs, nextAvailRev.Id, revCurves)

                errMsg &= avs.SheetNumber & "{" & "Applied revision" & "{" & If(getPerSheetRev, "Per Sheet", nextAvailRev.RevisionNumber) & ":" & nextAvailRev.Description & "}"
                '   Hide the cloud if necessary
                If hideCloud Then
                    Dim iList As New List(Of ElementId)
                    iList.Add(cl.Id)
                    avs.HideElements(iList)
                End If
            End If
        Next

        transStop(True, False, False)
        ' Shown after the commit; it lists every selected sheet with the outcome recorded above.
        advancedErrorlogbox(errMsg, "Revision Log using: " & curRevName, "OK", "{", "}", "Inf 1" & "{" & "Inf 2" & "{" & "Inf 3", False, "UPDATE REVISIONS", False,
                            1.0, 0, 0, Nothing, False, True, Nothing, True, True, True, Nothing, False, True, Nothing, False, Nothing, False)

    End Sub


    ''' <summary>
    ''' Returns the revision with the lowest sequence number higher than curRev. If the sheet
    ''' has no current revision, it returns the lowest in sequence. Returns Nothing when no entry is
    ''' higher.
    ''' </summary>
    Private Function getNextRevision(ByVal curRev As Revision, ByVal revLis As List(Of Revision)) As Revision
        Dim best As Revision = Nothing
        For Each thisRev As Revision In revLis
            ' Sequence numbers 2, 5 and 7 with a current revision at 5 skip 2 and 5 and return 7.
            ' A current revision at 7 returns Nothing. curRev may itself be issued, since only its
            ' sequence number is compared.
            If curRev IsNot Nothing AndAlso thisRev.SequenceNumber <= curRev.SequenceNumber Then Continue For
            ' Keeps the lowest sequence number whatever the order of revLis.
            If best Is Nothing OrElse thisRev.SequenceNumber < best.SequenceNumber Then best = thisRev
        Next
        Return best
    End Function

    ''' <summary>
    ''' Builds a closed four-line rectangle from two opposite corners. The clockwise order runs bl,
    ''' (bl.X, tr.Y), tr, (tr.X, bl.Y), then back to bl. The two derived corners get Z = 0, while bl
    ''' and tr keep their own Z.
    ''' </summary>
    Private Function curveList(ByVal bl As XYZ, ByVal tr As XYZ, Optional ByVal clockWise As Boolean = False) As List(Of Curve)
        Dim p1 As XYZ = bl
        Dim p2 As XYZ = tr
        Dim p3 As XYZ = New XYZ(tr.X, bl.Y, 0)
        Dim p4 As XYZ = New XYZ(bl.X, tr.Y, 0)
        Dim retcurves As New List(Of Curve)
        If clockWise Then
            retcurves.Add(Line.CreateBound(p1, p4))
            retcurves.Add(Line.CreateBound(p4, p2))
            retcurves.Add(Line.CreateBound(p2, p3))
            retcurves.Add(Line.CreateBound(p3, p1))
        Else
            retcurves.Add(Line.CreateBound(p1, p3))
            retcurves.Add(Line.CreateBound(p3, p2))
            retcurves.Add(Line.CreateBound(p2, p4))
            retcurves.Add(Line.CreateBound(p4, p1))
        End If
        Return retcurves
    End Function
    Private Function getSheetData(Optional ByVal shts As List(Of View) = Nothing, Optional ByVal localDoc As Document = Nothing) As String(,)
        ' Falls back to the active document and, when no list is passed, to all sheets in it. It
        ' returns Nothing when there are no sheets.
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        If shts Is Nothing Then
            shts = getAllViewsOfType(GetType(ViewSheet), ViewType.DrawingSheet, Nothing, localDoc, False, True, False, Nothing, True)
        End If
        If shts IsNot Nothing AndAlso shts.Count > 0 Then
            Dim prms As ParameterSet
            Dim ret(shts.Count - 1, prms.Size - 1) As Object
            For i = 0 To shts.Count - 1
                Dim avs As ViewSheet = shts(i)
                Dim n As Integer = 0
                For Each p As Parameter In prms
                    ret(i, n) = GetSetParVal(avs, p, "NotSet", False, Nothing, False, Nothing, False, 2, False, False)
                    n += 1
                Next
            Next
        Else
            Return Nothing
        End If
    End Function

    Private Function getAllRevisions(Optional ByVal doc As Document = Nothing, Optional ByVal onlyOpenRevs As Boolean = False) As List(Of Element)
        If doc Is Nothing Then doc = MYactiveDoc.doc
        ' Collects every Revision element in the document, issued or not.
        Dim allRevisions As List(Of Element) = New FilteredElementCollector(doc).OfClass(GetType(Revision)).ToElements
        If Not onlyOpenRevs Then Return allRevisions
        Dim retRevs As New List(Of Element)
        For Each e As Element In allRevisions
            Dim thisRev As Revision = TryCast(e, Revision)
            ' With onlyOpenRevs set, keeps only revisions whose Issued flag is False, so issued
            ' ones never reach the picker.
            If thisRev IsNot Nothing AndAlso thisRev.Issued = False Then
                retRevs.Add(e)
            End If
        Next
        Return retRevs
    End Function
    Private Function getTblock(ByVal doc As Document, _
                            ByVal viewSht As ViewSheet) As FamilyInstance
        Dim tblk As List(Of Element)
        ' The collector is scoped to the sheet view, so only title block instances placed on that
        ' sheet are found.
        tblk = New FilteredElementCollector(MYactiveDoc.doc, viewSht.Id) _
                .OfCategory(BuiltInCategory.OST_TitleBlocks) _
                .WhereElementIsNotElementType().ToElements()
        If tblk.Count > 0 Then
            ' When a sheet has several title blocks, the first one the collector returns is used.
            Return TryCast(tblk.Item(0), FamilyInstance)
        Else
            Return Nothing
        End If
    End Function

End Class
