' Moves Revit materials between the document and a spreadsheet in both directions. Export writes
' one row per distinctly named material under a header row of parameter and property names. Import
' reads such a sheet back and creates, deletes, renames or updates materials row by row. Execute
' stores the active UI document in mdoc and hands control to importExportMaterials, which routes
' each OK from the dialog to exportMaterials, or to ExcelRead followed by setMatVals. The headers
' exportMaterials writes are the names setMatVals recognises: Name first, the delete and rename
' columns, colour channels side by side, and asset names with an id suffix when a name repeats.
' setMatVals can also run as a preview that reports differences, and it returns a log in which "{"
' separates fields and "}" ends an entry.
Imports System.Collections
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Visual
Imports Autodesk.Revit.UI


''' <summary>
''' Manual transaction mode means Revit opens no transaction around the command, so setMatVals
''' starts its own whenever the document is not already modifiable.
''' </summary>
<TransactionAttribute(TransactionMode.Manual)>
<JournalingAttribute(JournalingMode.NoCommandData)>
Public Class MatImportExport
    Implements IExternalCommand

    Public Shared slist As New SortedList
    ''' <summary>
    ''' Set by Execute before any dialog is shown; importExportMaterials passes mdoc.Document to
    ''' setMatVals, so an import works on the document that was active when the command started.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Application
    Public Shared commandData As ExternalCommandData
    ''' <summary>
    ''' Starts as the default save folder joined with a generated workbook name, is replaced by the
    ''' dialog's file box text before each export, and is the path exportMaterials checks with
    ''' fileOverwrite and then writes to.
    ''' </summary>
    Public Shared outFile As String = arSaveTo & excelFileName("importmaterials")

    ''' <summary>
    ''' Stores the active UI document in mdoc and runs myDocInit before the license check, because
    ''' importExportMaterials and the helpers it calls read shared state rather than taking the
    ''' command data as an argument.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result _
        Implements IExternalCommand.Execute

        Dim app As Application = commandData.Application.Application
        Dim Doc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)

        '##############################################################################################
        regularCheckLicense()
        '##############################################################################################

        importExportMaterials()

    End Function

    ''' <summary>
    ''' Runs the dialog loop. Each OK either exports or imports and then shows the same form again,
    ''' so several files can be handled in one command, and any other dialog result ends it. The
    ''' form instance is reused, so the file box and check boxes keep their values from one pass to
    ''' the next.
    ''' </summary>
    Public Shared Sub importExportMaterials()
        Dim xlf As New ImpExpMatWallLineForm("Mat")

        ' Receives the parameter count from setMatVals through its ByRef cnt argument; setMatVals
        ' zeroes it first, so each import reports only its own count.
        Dim localcnt = 0

        While System.Windows.Forms.DialogResult.OK = xlf.ShowDialog
            ' The button that closed the dialog is still the form's active control, and that is
            ' how export is told apart from import; any control name other than cmdExport is
            ' handled as an import.
            If xlf.ActiveControl.Name = "cmdExport" Then
                outFile = xlf.tbFile.Text
                ' With externalCall False, exportMaterials asks before overwriting outFile, shows
                ' a progress bar and writes a workbook instead of returning values.
                exportMaterials(False, False, Nothing, False, True)
            Else
                ' This is the Import case
                Dim excelFile = xlf.tbFile.Text
                Dim SheetRowStart As Long = 0
                Dim SheetColumnStart As Long = 0
                Dim RowShift As Boolean = False
                Dim SheetName = -1
                Dim SheetNameT = ""

                Dim externalCall = False
                ' setMatVals expects row 0 of vals to be the header row, with Name in column 0 and
                ' one material per later row.
                Dim vals(,) As String = ExcelRead(excelFile, SheetRowStart, SheetColumnStart, RowShift, SheetName,
                                                  SheetNameT, False, externalCall, False, False, "Select Sheet")

                ' The Add, Delete and Update check boxes map to add, delete and cbupd; with Update
                ' cleared, setMatVals reports what differs instead of assigning. The "-- " prefix
                ' begins each change entry in the log.
                Dim Str As String = setMatVals(vals, xlf.cbAdd.Checked, xlf.cbDelete.Checked, localcnt, mdoc.Document, "-- ", False, xlf.cbUpd.Checked)

                ' UBound of the first dimension equals the number of data rows because row 0 holds
                ' the headers, so a sheet with a header and 12 material rows reports 12 materials.
                ' The "}" after "parameters" closes the summary row; in the rest, "}" ends a row
                ' and "{" splits a row into fields for advancedErrorlogbox.
                advancedErrorlogbox("Processed " & UBound(vals, 1).ToString & " Materials, and a total of " & localcnt.ToString &
                                    " parameters}" & Str, "Material Import Log", fieldSplitChar:="{", rowSplitChar:="}")
            End If
        End While
    End Sub

    ''' <summary>
    ''' Applies a table of headers and rows to the materials of localDoc and returns a log. Headers
    ''' are matched in lower case, mostly by substring, and the order of the branches below decides
    ''' which branch takes a header that several would match. When cbupd is False the branches take
    ''' their reporting path, writing "Differs" or "Would be ..." entries instead of assigning. cnt
    ''' counts the columns handled without an exception, and a colour group counts as one.
    ''' </summary>
    Public Shared Function setMatVals(ByVal matvals(,) As String, ByVal add As Boolean, ByVal delete As Boolean,
                                      ByRef cnt As Integer, ByVal localDoc As Document, Optional ByVal prefix As String = "-- ",
                                      Optional ByVal bracketsToCRLF As Boolean = False, Optional ByVal cbupd As Boolean = True) As String
        ' Collects the whole log; a row's text is added to it only at the points marked below.
        Dim Temp1 = ""
        ' cnt is ByRef, so the caller's counter is reset here even when one of the checks below
        ' returns early.
        cnt = 0
        'Set ups
        If LCase(matvals(0, 0)) <> "name" Then
            ' Both checks return a message in place of the log and leave the document unchanged.
            ' The Name check looks only at the first header's text, ignoring case.
            Return "First column must be called Name and contain the name of materials"
        ElseIf getWSIsEditable("Materials", False, localDoc) <> "True" Then
            ' getWSIsEditable is compared with the string "True", and any other answer stops the
            ' import; a second call with True supplies the owner named in the message.
            Return "Materials workset is not available for editting. Currently owned by " & getWSIsEditable("Materials", True, localDoc)
        End If
        'Find Column to be used for renaming
        Dim rencol As Integer = findColumn(matvals, "rename")

        'Get All materials from document - then we dont need to worry about re-getting later
        Dim matelems = getAllMats(localDoc)

        'Find delete Column
        Dim dcol = findColumn(matvals, "delete")

        ' Setup Progress Bar
        Dim pb = Utils.progressBar(matvals.GetUpperBound(0), "Importing Materials")

        ' One transaction covers every row, so all edits are committed together at the end or when
        ' the user aborts.
        Dim tg As New Transaction(localDoc, "Modify Matetrials")
        ' When the caller already has the document modifiable, the transaction stays unstarted and
        ' the edits join the caller's open transaction. HasStarted then keeps this method from
        ' committing work it does not own.
        If Not localDoc.IsModifiable Then tg.Start()
        ' The caller's flags are kept here because add and delete are overwritten row by row when
        ' a delete column exists.
        Dim addDefault As Boolean = add, deleteDefault As Boolean = delete
        ' Row 0 is the header row, so data starts at row 1.
        For r = 1 To UBound(matvals, 1)
            'Going row by row 
            Dim itemChged As Boolean = False
            ' Column 0 holds the name used to find the material; after a real rename it is
            ' replaced so that the log heading shows the new name.
            Dim matName As String = matvals(r, 0)
            ' Each entry has the form prefix, text, "{", value, "}", for example "-- Shininess
            ' Updated{64}", which the log box shows as one row of two fields.
            Dim tmpstr As String = "" 'tmpstr collects all the changes

            'progress bar
            pb.label.Text = matName : pb.pBar.PerformStep()

            ' capture delete, after delete nothing else happens
            If dcol > -1 Then ' if there is a delete column
                ' Each row starts from the caller's add and delete. When the delete column's
                ' header mentions "add", adding is switched off at the start of every row, and
                ' only a 2 in that row turns it back on.
                add = addDefault : delete = deleteDefault
                If matvals(0, dcol).ToLower.Contains("add") Then add = False
                ' Blank or 0 clears deleting for this row, 1 deletes and 2 adds without deleting.
                If matvals(r, dcol) = "0" Or String.IsNullOrWhiteSpace(matvals(r, dcol)) Then
                    delete = False ' override default if blank in delete col
                End If
                If matvals(r, dcol) = "1" Then delete = True ' override default if delete in delete col
                If matvals(r, dcol) = "2" Then add = True : delete = False ' override default if add in delete tag
            Else ' if not delete col found
                ' Without a delete column no row is deleted, whatever the caller's delete flag is,
                ' while add keeps the caller's value.
                delete = False
            End If 'done with delete checking


            ' A delete row skips the column loop, so the values in the rest of that row are
            ' ignored.
            If delete Then
                ' Delete the material from the document
                Dim mat = getsetMat(matName, localDoc)
                ' A name that is not in the document is passed over here without any entry in the
                ' log.
                If mat IsNot Nothing Then
                    If cbupd Then
                        localDoc.Delete(mat.Id)
                        cnt += 1
                        tmpstr &= prefix & "Deleted{" & matName & "}"
                        itemChged = True
                        ' Reloaded so that rename checks in later rows no longer find the deleted
                        ' material.
                        matelems = getAllMats(localDoc)
                    Else
                        tmpstr &= prefix & "Would be deleted{" & matName & "}"
                    End If
                    ' Delete rows add their entries straight to Temp1, without the heading line
                    ' that changed rows get.
                    Temp1 &= tmpstr
                End If
            Else ' is not a delete

                ' Looked up by name; Nothing means the material is absent, which leads either to
                ' an add or to the row being skipped.
                Dim matel As Material = getsetMat(matName, localDoc)
                If matel Is Nothing Then
                    'Material does not exist lets create it, and populate its parameters
                    If add Then
                        If cbupd Then
                            ' Material.Create returns the new material's id, and the element is
                            ' fetched so that the rest of this row's columns are applied to it in
                            ' the same pass.
                            Dim id As ElementId = Material.Create(localDoc, matName)
                            matel = localDoc.GetElement(id)
                            tmpstr &= prefix & "Added{" & matName & "}"
                            itemChged = True
                            ' Reloaded so that a later row cannot rename another material to the
                            ' name just added.
                            matelems = getAllMats(localDoc)
                        Else
                            tmpstr &= prefix & "Would be Added{" & matName & "}"
                            ' There is no material to compare the other columns with, so the row ends here.
                            Temp1 &= tmpstr
                            Continue For
                        End If
                    Else
                        ' Without add the material stays absent and the remaining columns of the
                        ' row are not applied.
                        tmpstr &= prefix & "Not in document. Not added.}"
                        Continue For ' next item in matval line
                    End If
                End If

                ' Assume that matel exists for the rest of the process
                For c = 1 To UBound(matvals, 2)
                    ' Process one param for the material (reading over multiple cols if needed)
                    Dim parname = matvals(0, c)
                    ' Lower-casing lets sheet headers use any case. Pattern-ID headers must match
                    ' exactly, asset headers need a substring and then an exact name, and the
                    ' remaining headers match by substring.
                    Dim parUltraLower = parname.ToLower
                    Try
                        ' Any header containing "color" lands here first, including the pattern
                        ' colour channels, so colour columns never reach the generic parameter
                        ' branch.
                        If InStr(parUltraLower, "color") Then
                            ' findcolor looks only at this column and the next two, so one
                            ' colour's channels must sit side by side starting at this column. A
                            ' channel that is not found comes back as -1 and keeps its current
                            ' value in makecolor.
                            Dim red = findcolor(r, c, "red", matvals)
                            Dim blue = findcolor(r, c, "blue", matvals)
                            Dim green = findcolor(r, c, "green", matvals)

                            ' Skips the colour columns already read. With ColorRed, ColorGreen and
                            ' ColorBlue all found at columns 11 to 13, addcount is 2, so c becomes
                            ' 13 and the loop's own step moves on to 14. Each channel that is not
                            ' found lowers the skip by one, so the next column is not swallowed.
                            ' With no channel found nothing is skipped, and the loop moves on.
                            Dim addcount As Integer = 2 ' if all three color values were found
                            If red = -1 Then addcount -= 1
                            If blue = -1 Then addcount -= 1
                            If green = -1 Then addcount -= 1


                            ' Missing channels are taken from the colour being replaced, so
                            ' comparing tempcol with that colour shows whether the sheet asks for
                            ' any change at all.
                            Dim tempcol As Color
                            ' The four pattern colour names are tested before the plain colour,
                            ' because each also contains "color" and would otherwise change
                            ' matel.Color.
                            If InStr(parUltraLower, "cutforegroundpatterncolor") Then
                                tempcol = makecolor(red, green, blue, matel.CutForegroundPatternColor)
                                If Not myColCompare(tempcol, matel.CutForegroundPatternColor) Then
                                    ' A pattern colour is not set while no pattern is assigned.
                                    ' Export puts each pattern's colour columns before its ID
                                    ' column, so within one row the colour is checked against the
                                    ' pattern the material had before that row's ID column is
                                    ' applied.
                                    If matel.CutForegroundPatternId = ElementId.InvalidElementId Then
                                        tmpstr &= prefix & "Cut Foreground Pattern Color Update FAILED{No Cut Foreground Pattern in Use}"
                                    Else
                                        If cbupd Then
                                            ' All materials are collected again, and the one whose
                                            ' name matches matel is written to and becomes matel
                                            ' for the rest of the row. When a match exists the
                                            ' inner loop finds it during the first pass of the
                                            ' outer loop, and GoTo leaves both loops at once. If
                                            ' names repeat, the first match in the collector's
                                            ' order is the one changed.
                                            Dim fillel As List(Of Element) = New FilteredElementCollector(matel.Document).OfCategory(BuiltInCategory.OST_Materials).ToElements()
                                            For Each ff As Material In fillel
                                                For Each ff2 As Material In fillel
                                                    If ff2.Name.Equals(matel.Name) Then
                                                        matel = ff2
                                                        matel.CutForegroundPatternColor = tempcol
                                                        tmpstr &= prefix & "Cut Foreground Pattern Color Updated{" & tempcol.mycolorstring & "}"
                                                        GoTo getout
                                                    End If
                                                Next
                                            Next
                                        Else
                                            tmpstr &= prefix & "Cut Foreground Pattern Color Differs{" & tempcol.mycolorstring & "}"
                                        End If
getout:
                                        ' Reached after the write, after a preview entry, or when
                                        ' no name matched; in each case the row is marked as
                                        ' changed.
                                        itemChged = True
                                    End If
                                End If
                            ElseIf InStr(parUltraLower, "cutbackgroundpatterncolor") Then
                                tempcol = makecolor(red, green, blue, matel.CutBackgroundPatternColor)
                                If Not myColCompare(tempcol, matel.CutBackgroundPatternColor) Then
                                    If matel.CutBackgroundPatternId = ElementId.InvalidElementId Then
                                        tmpstr &= prefix & "Cut background Pattern Color Update FAILED{No Cut background Pattern in Use}"
                                    Else
                                        If cbupd Then
                                            ' Same collect, match and write steps as for the cut
                                            ' foreground colour, applied to the cut background
                                            ' colour.
                                            Dim fillel As List(Of Element) = New FilteredElementCollector(matel.Document).OfCategory(BuiltInCategory.OST_Materials).ToElements()
                                            For Each ff As Material In fillel
                                                For Each ff2 As Material In fillel
                                                    If ff2.Name.Equals(matel.Name) Then
                                                        matel = ff2
                                                        matel.CutBackgroundPatternColor = tempcol
                                                        tmpstr &= prefix & "Cut background Pattern Color Updated{" & tempcol.mycolorstring & "}"
                                                        GoTo getout1
                                                    End If
                                                Next
                                            Next
                                        Else
                                            tmpstr &= prefix & "Cut background Pattern Color Differs{" & tempcol.mycolorstring & "}"
                                        End If
getout1:
                                        itemChged = True
                                    End If
                                End If
                            ElseIf InStr(parUltraLower, "surfacebackgroundpatterncolor") Then
                                tempcol = makecolor(red, green, blue, matel.SurfaceBackgroundPatternColor)
                                If Not myColCompare(tempcol, matel.SurfaceBackgroundPatternColor) Then
                                    If matel.SurfaceBackgroundPatternId = ElementId.InvalidElementId Then
                                        tmpstr &= prefix & "Surface Background Pattern Color Update FAILED{No Surface Background Pattern in Use}"
                                    Else
                                        If cbupd Then
                                            ' Same collect, match and write steps, applied to the
                                            ' surface background colour.
                                            Dim fillel As List(Of Element) = New FilteredElementCollector(matel.Document).OfCategory(BuiltInCategory.OST_Materials).ToElements()
                                            For Each ff As Material In fillel
                                                For Each ff2 As Material In fillel
                                                    If ff2.Name.Equals(matel.Name) Then
                                                        matel = ff2
                                                        matel.SurfaceBackgroundPatternColor = tempcol
                                                        tmpstr &= prefix & "Surface Background Pattern Color Updated{" & tempcol.mycolorstring & "}"
                                                        GoTo getout2
                                                    End If
                                                Next
                                            Next
                                        Else
                                            tmpstr &= prefix & "Surface Background Pattern Color Differs{" & tempcol.mycolorstring & "}"
                                        End If
getout2:
                                        itemChged = True
                                    End If
                                End If
                            ElseIf InStr(parUltraLower, "surfaceforegroundpatterncolor") Then
                                tempcol = makecolor(red, green, blue, matel.SurfaceForegroundPatternColor)
                                If Not myColCompare(tempcol, matel.SurfaceForegroundPatternColor) Then
                                    If matel.SurfaceForegroundPatternId = ElementId.InvalidElementId Then
                                        tmpstr &= prefix & "Surface foreground Pattern Color Update FAILED{No Surface foreground Pattern in Use}"
                                    Else
                                        If cbupd Then
                                            ' Same collect, match and write steps, applied to the
                                            ' surface foreground colour.
                                            Dim fillel As List(Of Element) = New FilteredElementCollector(matel.Document).OfCategory(BuiltInCategory.OST_Materials).ToElements()
                                            For Each ff As Material In fillel
                                                For Each ff2 As Material In fillel
                                                    If ff2.Name.Equals(matel.Name) Then
                                                        matel = ff2
                                                        matel.SurfaceForegroundPatternColor = tempcol
                                                        tmpstr &= prefix & "Surface foreground Pattern Color Updated{" & tempcol.mycolorstring & "}"
                                                        GoTo getout3
                                                    End If
                                                Next
                                            Next
                                        Else
                                            tmpstr &= prefix & "Surface foreground Pattern Color Differs{" & tempcol.mycolorstring & "}"
                                        End If
getout3:
                                        itemChged = True
                                    End If
                                End If
                            Else
                                ' Headers with "color" that name no pattern colour, such as
                                ' ColorRed, ColorGreen and ColorBlue, set the material's shading
                                ' colour directly on matel.
                                tempcol = makecolor(red, green, blue, matel.Color)
                                If Not myColCompare(tempcol, matel.Color) Then
                                    If cbupd Then
                                        matel.Color = tempcol
                                        tmpstr &= prefix & "Color Updated{" & tempcol.mycolorstring & "}"
                                    Else
                                        tmpstr &= prefix & "Color Differs{" & tempcol.mycolorstring & "}"
                                    End If
                                    itemChged = True
                                End If
                            End If
                            c += Math.Max(addcount, 0)
                        ElseIf parUltraLower.Equals("cutforegroundpatternid") Then
                            ' get pattern named element
                            If Not String.IsNullOrWhiteSpace(matvals(r, c)) Then
                                ' Pattern names are looked up as fill pattern elements, with the
                                ' same target value in all four pattern-ID branches. The ids are
                                ' compared first, so a pattern that is already assigned adds no
                                ' entry.
                                Dim patt = getFillPatternElementByName(matvals(r, c), localDoc, False, CType(2, FillPatternTarget))
                                If patt IsNot Nothing Then
                                    If Not matel.CutForegroundPatternId = patt.Id Then
                                        If cbupd Then
                                            matel.CutForegroundPatternId = patt.Id
                                            tmpstr &= prefix & "Cut Foreground Pattern Updated{" & matvals(r, c) & "}"
                                        Else
                                            tmpstr &= prefix & "Cut Foreground Pattern Differs{" & matvals(r, c) & "}"
                                        End If
                                        itemChged = True
                                    End If
                                Else
                                    ' An unknown pattern name leaves the current pattern in place
                                    ' and is only reported.
                                    tmpstr &= prefix & "Cut Pattern NOT FOUND{" & matvals(r, c) & "}"
                                End If
                            Else
                                ' A blank cell clears the pattern by setting InvalidElementId, and
                                ' this is reported with the value "Nothing".
                                If Not matel.CutForegroundPatternId = ElementId.InvalidElementId Then
                                    If cbupd Then
                                        matel.CutForegroundPatternId = ElementId.InvalidElementId
                                        tmpstr &= prefix & "Cut Foreground Pattern Updated{Nothing}"
                                    Else
                                        tmpstr &= prefix & "Cut Foreground Pattern Differs{Nothing}"
                                    End If
                                    itemChged = True
                                End If
                            End If
                        ElseIf parUltraLower.Equals("surfaceforegroundpatternid") Then
                            ' get pattern named element
                            If Not String.IsNullOrWhiteSpace(matvals(r, c)) Then
                                ' Same handling as the cut foreground pattern, applied to the
                                ' surface foreground pattern.
                                Dim patt = getFillPatternElementByName(matvals(r, c), localDoc, False, CType(2, FillPatternTarget))
                                If patt IsNot Nothing Then
                                    If Not matel.SurfaceForegroundPatternId = patt.Id Then
                                        If cbupd Then
                                            matel.SurfaceForegroundPatternId = patt.Id
                                            tmpstr &= prefix & "Surface Foreground Pattern Updated{" & matvals(r, c) & "}"
                                        Else
                                            tmpstr &= prefix & "Surface Foreground Pattern Differs{" & matvals(r, c) & "}"
                                        End If
                                        itemChged = True
                                    End If
                                Else
                                    tmpstr &= prefix & "Surface Foreground Pattern NOT FOUND{" & matvals(r, c) & "}"
                                End If
                            Else
                                If Not matel.SurfaceForegroundPatternId = ElementId.InvalidElementId Then
                                    If cbupd Then
                                        matel.SurfaceForegroundPatternId = ElementId.InvalidElementId
                                        tmpstr &= prefix & "Surface Foreground Pattern Updated{Nothing}"
                                    Else
                                        tmpstr &= prefix & "Surface Foreground Pattern Differs{Nothing}"
                                    End If
                                    itemChged = True
                                End If
                            End If
                        ElseIf parUltraLower.Equals("cutbackgroundpatternid") Then
                            ' get pattern named element
                            If Not String.IsNullOrWhiteSpace(matvals(r, c)) Then
                                ' Same handling, applied to the cut background pattern.
                                Dim patt = getFillPatternElementByName(matvals(r, c), localDoc, False, CType(2, FillPatternTarget))
                                If patt IsNot Nothing Then
                                    If Not matel.CutBackgroundPatternId = patt.Id Then
                                        If cbupd Then
                                            matel.CutBackgroundPatternId = patt.Id
                                            tmpstr &= prefix & "Cut Background Pattern Updated{" & matvals(r, c) & "}"
                                        Else
                                            tmpstr &= prefix & "Cut Background Pattern Differs{" & matvals(r, c) & "}"
                                        End If
                                        itemChged = True
                                    End If
                                Else
                                    tmpstr &= prefix & "Cut Background Pattern NOT FOUND{" & matvals(r, c) & "}"
                                End If
                            Else
                                If Not matel.CutBackgroundPatternId = ElementId.InvalidElementId Then
                                    If cbupd Then
                                        matel.CutBackgroundPatternId = ElementId.InvalidElementId
                                        tmpstr &= prefix & "Cut Background Pattern Updated{Nothing}"
                                    Else
                                        tmpstr &= prefix & "Cut Background Pattern Differs{Nothing}"
                                    End If
                                    itemChged = True
                                End If
                            End If
                        ElseIf parUltraLower.Equals("surfacebackgroundpatternid") Then
                            ' get pattern named element
                            If Not String.IsNullOrWhiteSpace(matvals(r, c)) Then
                                ' Same handling, applied to the surface background pattern.
                                Dim patt = getFillPatternElementByName(matvals(r, c), localDoc, False, CType(2, FillPatternTarget))
                                If patt IsNot Nothing Then
                                    If Not matel.SurfaceBackgroundPatternId = patt.Id Then
                                        If cbupd Then
                                            matel.SurfaceBackgroundPatternId = patt.Id
                                            tmpstr &= prefix & "Surface background Pattern Updated{" & matvals(r, c) & "}"
                                        Else
                                            tmpstr &= prefix & "Surface background Pattern Differs{" & matvals(r, c) & "}"
                                        End If
                                        itemChged = True
                                    End If
                                Else
                                    tmpstr &= prefix & "Surface Background Pattern NOT FOUND{" & matvals(r, c) & "}"
                                End If
                            Else
                                If Not matel.SurfaceBackgroundPatternId = ElementId.InvalidElementId Then
                                    If cbupd Then
                                        matel.SurfaceBackgroundPatternId = ElementId.InvalidElementId
                                        tmpstr &= prefix & "Surface Background Pattern Updated{Nothing}"
                                    Else
                                        tmpstr &= prefix & "Surface Background Pattern Differs{Nothing}"
                                    End If
                                    itemChged = True
                                End If
                            End If
                        ElseIf (InStr(parUltraLower, "delete") <> 0) Then
                            ' delete the value and complete this row
                            If (matvals(r, c) = "True" Or matvals(r, c) = "1") And delete Then
                                ' Delete the material from the document
                                Dim mat = getsetMat(matName, localDoc)
                                If mat IsNot Nothing Then
                                    localDoc.Delete(mat.Id)
                                    cnt += 1
                                    tmpstr &= prefix & "Deleted " & matName & vbCrLf
                                    Temp1 &= tmpstr
                                    Continue For ' next item in matval line
                                End If
                            End If
                        ElseIf (InStr(parUltraLower, "materialclass") <> 0) Then
                            ' Compared as text, so a blank cell differs from a non-empty class
                            ' and, when updating, is written as an empty class.
                            If Not matel.MaterialClass = matvals(r, c) Then
                                If cbupd Then
                                    matel.MaterialClass = matvals(r, c)
                                    tmpstr &= prefix & "Material Class Updated{" & matvals(r, c) & "}"
                                Else
                                    tmpstr &= prefix & "Material Class Differs{" & matvals(r, c) & "}"
                                End If
                                itemChged = True
                            End If
                        ElseIf (InStr(parUltraLower, "rename") <> 0) OrElse
                                  InStr(parUltraLower, "new name") <> 0 Then
                            'This is a rename request
                            Dim newName = matvals(r, c)
                            ' A blank rename cell leaves the name unchanged and adds nothing to
                            ' the log.
                            If Not String.IsNullOrEmpty(newName) Then
                                ' The target name is checked against matelems, which was loaded
                                ' before the first row and is reloaded after each add or delete.
                                If Not chkMatExists(newName, matelems) Then
                                    If cbupd Then
                                        tmpstr &= prefix & "Renamed " & matName & " to " & matvals(r, c) & vbCrLf
                                        ' Asset names are changed before matel.Name because the
                                        ' replace looks for the current material name inside each
                                        ' asset name. For example, material "Brick" with
                                        ' appearance asset "Brick Red", renamed to "Masonry",
                                        ' gives the asset "Masonry Red". Each asset rename has its
                                        ' own Try, so one failure does not stop the others or the
                                        ' material rename.
                                        Dim AAE As AppearanceAssetElement = TryCast(myGetElement(matel.AppearanceAssetId), AppearanceAssetElement)
                                        If AAE IsNot Nothing AndAlso AAE.Name.Contains(matel.Name) Then
                                            Try
                                                AAE.Name = AAE.Name.Replace(matel.Name, newName)
                                                tmpstr &= prefix & "Renamed Appearance Asset " & matName & " to " & AAE.Name & vbCrLf
                                            Catch ex As Exception
                                                tmpstr &= prefix & "FAILED Rename of Appearance Asset " & AAE.Name & vbCrLf
                                            End Try
                                        End If
                                        ' Structural and thermal assets are renamed by the same
                                        ' substring replace, and only when their names contain the
                                        ' material's current name.
                                        Dim aIA As StructuralAsset = getMaterialStructuralAsset(matel)
                                        If aIA IsNot Nothing AndAlso aIA.Name.Contains(matel.Name) Then
                                            Try
                                                aIA.Name = aIA.Name.Replace(matel.Name, newName)
                                                tmpstr &= prefix & "Renamed Structural Asset " & matName & " to " & aIA.Name & vbCrLf
                                            Catch ex As Exception
                                                tmpstr &= prefix & "FAILED Rename of Structural Asset " & aIA.Name & vbCrLf
                                            End Try
                                        End If
                                        Dim bIA As ThermalAsset = getMaterialThermalAsset(matel)
                                        If bIA IsNot Nothing AndAlso bIA.Name.Contains(matel.Name) Then
                                            Try
                                                bIA.Name = bIA.Name.Replace(matel.Name, newName)
                                                tmpstr &= prefix & "Renamed Thermal Asset " & matName & " to " & bIA.Name & vbCrLf
                                            Catch ex As Exception
                                                tmpstr &= prefix & "FAILED Rename of Thermal Asset " & bIA.Name & vbCrLf
                                            End Try
                                        End If
                                        ' If this assignment throws, the outer Catch logs the
                                        ' column as failed, while the asset renames made above
                                        ' stay in place.
                                        matel.Name = newName
                                        itemChged = True
                                    Else
                                        tmpstr &= prefix & "Renaming would occur " & matName & " to " & matvals(r, c) & vbCrLf
                                        itemChged = True
                                    End If
                                Else
                                    tmpstr &= prefix & "Failed material renaming, Material already exists: From " & matel.Name & " to " & newName & vbCrLf
                                End If
                                ' After a real rename matName becomes the new name. In preview, or
                                ' when the rename was refused, matel.Name is unchanged and so is
                                ' matName.
                                matName = matel.Name
                            End If
                        ElseIf (InStr(parUltraLower, "shininess") <> 0) Then
                            ' The cell text is compared with, and assigned to, a numeric property
                            ' through Visual Basic's implicit conversion, so a non-numeric cell
                            ' throws and the Catch below logs the column as failed.
                            If Not matel.Shininess = matvals(r, c) Then
                                If cbupd Then
                                    matel.Shininess = matvals(r, c)
                                    tmpstr &= prefix & "Shininess Updated{" & matvals(r, c) & "}"
                                Else
                                    tmpstr &= prefix & "Shininess Differs{" & matvals(r, c) & "}"
                                End If
                                itemChged = True
                            End If
                        ElseIf (InStr(parUltraLower, "smoothness") <> 0) Then
                            If Not matel.Smoothness = matvals(r, c) Then
                                If cbupd Then
                                    matel.Smoothness = matvals(r, c)
                                    tmpstr &= prefix & "Smoothness Updated{" & matvals(r, c) & "}"
                                Else
                                    tmpstr &= prefix & "Smoothness Differs{" & matvals(r, c) & "}"
                                End If
                                itemChged = True
                            End If
                        ElseIf (InStr(parUltraLower, "transparency") <> 0) Then
                            If Not matel.Transparency = matvals(r, c) Then
                                If cbupd Then
                                    matel.Transparency = matvals(r, c)
                                    tmpstr &= prefix & "Transparency Updated{" & matvals(r, c) & "}"
                                Else
                                    tmpstr &= prefix & "Transparency Differs{" & matvals(r, c) & "}"
                                End If
                                itemChged = True
                            End If
                        ElseIf (InStr(parUltraLower, "userenderappearanceforshading") <> 0) Then
                            ' The cell converts to a Boolean from True, False or a number; any
                            ' other text throws and is logged as a failed column.
                            If Not matel.UseRenderAppearanceForShading = matvals(r, c) Then
                                If cbupd Then
                                    matel.UseRenderAppearanceForShading = matvals(r, c)
                                    tmpstr &= prefix & "UseRenderAppearanceForShading Updated{" & matvals(r, c) & "}"
                                Else
                                    tmpstr &= prefix & "UseRenderAppearanceForShading Differs{" & matvals(r, c) & "}"
                                End If
                                itemChged = True
                            End If
                        ElseIf (InStr(parUltraLower, "asset") <> 0) Then
                            ' if asset matching by id
                            ' first extract the ID portion
                            Dim translated As String()
                            ' Asset cells hold a name, or a name followed by idsplitchar and a
                            ' UniqueId, which exportMaterials writes for structural and thermal
                            ' assets whose names are shared. When the split gives exactly two
                            ' parts, the second is passed on as usid.
                            translated = matvals(r, c).Split(idsplitchar)
                            Dim usid As String = Nothing
                            If translated.GetUpperBound(0) = 1 Then usid = translated(1)

                            ' The exact lower-cased header chooses the asset kind; any other
                            ' header containing "asset" matches no Case and leaves the material
                            ' unchanged.
                            Select Case parname.ToLower
                                Case "appearance asset"

                                    Dim pn = translated(0)
                                    ' Appearance assets are looked up by name alone, without usid.
                                    Dim tempappel As AppearanceAssetElement = getAppearanceAssetInDocument(pn, localDoc, 0)
                                    If tempappel IsNot Nothing Then
                                        If Not matel.AppearanceAssetId = tempappel.Id Then
                                            If cbupd Then
                                                matel.AppearanceAssetId = tempappel.Id
                                                tmpstr &= prefix & "Appearance Asset Updated{" & translated(0) & "}"
                                            Else
                                                tmpstr &= prefix & "Appearance Asset Differs{" & translated(0) & "}"
                                            End If
                                            itemChged = True
                                        End If
                                    Else
                                        ' When no asset is found by that name, including for a
                                        ' blank cell, the assignment is cleared to
                                        ' InvalidElementId.
                                        If Not matel.AppearanceAssetId = ElementId.InvalidElementId Then
                                            If cbupd Then
                                                matel.AppearanceAssetId = ElementId.InvalidElementId
                                                tmpstr &= prefix & "Appearance Asset Updated{Nothing}"
                                            Else
                                                tmpstr &= prefix & "Appearance Asset Differs{Nothing}"
                                            End If
                                            itemChged = True
                                        End If
                                    End If
                                Case "physical asset"
                                    Dim pn = translated(0)
                                    ' The "physical asset" column sets the structural asset, and
                                    ' usid is passed so the lookup can tell apart structural
                                    ' assets that share a name.
                                    Dim templocstructpsetel = getStructuralPropertySetElementInDocument(pn, localDoc, 0, usid)
                                    If templocstructpsetel IsNot Nothing Then
                                        If Not matel.StructuralAssetId = templocstructpsetel.Id Then
                                            If cbupd Then
                                                matel.StructuralAssetId = templocstructpsetel.Id
                                                tmpstr &= prefix & "Structural Asset Updated{" & translated(0) & "}"
                                            Else
                                                tmpstr &= prefix & "Structural Asset Differs{" & translated(0) & "}"
                                            End If
                                            itemChged = True
                                        End If
                                    Else
                                        If Not matel.StructuralAssetId = ElementId.InvalidElementId Then
                                            If cbupd Then
                                                matel.StructuralAssetId = ElementId.InvalidElementId
                                                tmpstr &= prefix & "Structural Asset Updated{Nothing}"
                                            Else
                                                tmpstr &= prefix & "Structural Asset Differs{Nothing}"
                                            End If
                                            itemChged = True
                                        End If
                                    End If
                                Case "thermal asset"
                                    Dim pn = translated(0)
                                    ' Thermal assets follow the same lookup, update and clearing
                                    ' rules as physical assets.
                                    Dim templocthermalpsetel = getThermalPropertySetElementInDocument(pn, localDoc, 0, usid)
                                    If templocthermalpsetel IsNot Nothing Then
                                        If Not matel.ThermalAssetId = templocthermalpsetel.Id Then
                                            If cbupd Then
                                                matel.ThermalAssetId = templocthermalpsetel.Id
                                                tmpstr &= prefix & "Thermal Asset Updated{" & translated(0) & "}"
                                            Else
                                                tmpstr &= prefix & "Thermal Asset Differs{" & translated(0) & "}"
                                            End If
                                            itemChged = True
                                        End If
                                    Else
                                        If Not matel.ThermalAssetId = ElementId.InvalidElementId Then
                                            If cbupd Then
                                                matel.ThermalAssetId = ElementId.InvalidElementId
                                                tmpstr &= prefix & "Thermal Asset Updated{Nothing}"
                                            Else
                                                tmpstr &= prefix & "Thermal Differs Updated{Nothing}"
                                            End If
                                            itemChged = True
                                        End If
                                    End If
                            End Select
                        Else ' Process any other parameters
                            ' Headers containing "zentadex" are never written back to the material.
                            If Not parUltraLower.Contains("zentadex") Then
                                ' Only headers that matched none of the names above get here, so
                                ' the delete, rename, asset and colour columns are never written
                                ' as plain parameters. GetSetParVal reports through retUpdated
                                ' whether it changed the value, and only then is an entry logged.
                                If cbupd Then
                                    Dim itemchged2 As Boolean = False
                                    GetSetParVal(matel, parname, matvals(r, c), retUpdated:=itemchged2)
                                    If itemchged2 Then
                                        tmpstr &= prefix & "Updated " & parname & "{" & matvals(r, c) & "}"
                                        itemChged = True
                                    End If
                                Else
                                    ' In preview, the value GetSetParVal returns is compared with
                                    ' the cell first as text, and then as numbers when both sides
                                    ' are numeric. So "1.50" against "1.5" is not reported, while
                                    ' "1.5" against "2" is.
                                    Dim temppar = GetSetParVal(matel, parname, "NotSet")
                                    Select Case temppar
                                        Case matvals(r, c) ' do nothing if the same
                                        Case Else
                                            If IsNumeric(temppar) AndAlso
                                                    IsNumeric(matvals(r, c)) Then
                                                If CDbl(temppar) <> CDbl(matvals(r, c)) Then
                                                    tmpstr &= prefix & parname & " Differs{" & matvals(r, c) & "}"
                                                    itemChged = True
                                                End If
                                            Else
                                                tmpstr &= prefix & parname & " Differs{" & matvals(r, c) & "}"
                                                itemChged = True
                                            End If

                                    End Select
                                End If
                            End If
                        End If

                        ' Counted only when the column's branch finished without an exception; a
                        ' colour group reaches this line once for all of its channels.
                        cnt += 1
                    Catch ex As Exception
                        ' A failed column is logged without the prefix and ends with a line break
                        ' rather than a brace. Entries made before the exception stay, and the
                        ' loop goes on with the next column; after a colour failure c has not been
                        ' advanced, so the remaining channel columns are each read again as colour
                        ' headers.
                        tmpstr &= "Failed to set " & myWrap(parname, Chr(34)) & " to " & myWrap(matvals(r, c), Chr(34)) & vbCrLf
                        Continue For
                    End Try

                Next 'COLUMN

                ' Lets queued window messages run between rows, so the shared Abort flag can be
                ' set from the interface while the import is under way.
                System.Windows.Forms.Application.DoEvents()
                If Abort Then
                    pb.Close
                    Abort = False
                    If tg.HasStarted Then tg.Commit()
                    ' Leaving here returns the function's own value, which has not been assigned
                    ' yet, so the caller receives Nothing rather than the log so far. Edits
                    ' already made are committed when this method owns the transaction.
                    Exit Function
                End If

                'When row done provide info
                If itemChged Then
                    ' delete is False whenever this point is reached, so the heading depends on
                    ' cbupd or add: "Updated" after changes or with add set, and "Differs" in a
                    ' preview without add.
                    If cbupd Or add Or delete Then
                        Temp1 &= matName & " Updated}" & tmpstr ' if changes and updating
                    Else
                        Temp1 &= matName & " Differs}" & tmpstr ' if changes but not updating
                    End If
                End If

            End If ' was not a delete
        Next 'ROW
        ' Commits only a transaction started by this method; when the caller's transaction was
        ' used, the caller commits.
        If tg.HasStarted Then tg.Commit()
        pb.Close

        If bracketsToCRLF Then Temp1 = mydecodebrackets(Temp1)

        setMatVals = Temp1
    End Function

    ''' <summary>
    ''' Returns the first column whose header contains find, ignoring case, or -1 when none does.
    ''' With headers Name, Description, Mark, "Delete (1 for delete)" and Rename, a search for
    ''' "delete" gives 3. An earlier header that merely contains the word would be returned instead.
    ''' </summary>
    Public Shared Function findColumn(ByVal arr(,) As String, ByVal find As String) As Integer
        For c = 0 To arr.GetUpperBound(1)
            If arr(0, c).ToLower.Contains(find.ToLower) Then Return c
        Next
        Return -1
    End Function

    ''' <summary>
    ''' -1 marks a channel that findcolor did not find, and it is replaced by the matching channel
    ''' of color. For example, r=200, g=-1 and b=10 over an existing (50,60,70) give (200,60,10).
    ''' CByte throws for values outside 0 to 255, and setMatVals catches this and logs a failed
    ''' column.
    ''' </summary>
    Public Shared Function makecolor(ByVal r As Integer, ByVal g As Integer, ByVal b As Integer, ByVal color As Color) As Color
        If r = -1 Then r = color.Red
        If g = -1 Then g = color.Green
        If b = -1 Then b = color.Blue

        Return New Color(CByte(r), CByte(g), CByte(b))
    End Function

    ''' <summary>
    ''' Scans from startCol to two columns further, stopping at the last column, for a lower-cased
    ''' header containing the channel name, and returns that row's cell as an integer. With startCol
    ''' 19 and a last column of 20, only columns 19 and 20 are checked. Because matching is by
    ''' substring, no other header inside that window may contain the channel name. A blank or
    ''' non-numeric cell makes CInt throw.
    ''' </summary>
    Public Shared Function findcolor(ByVal row As Integer, ByVal startCol As Integer, ByVal color As String, ByVal matvals(,) As String) As Integer
        ' Looks for the index of a "color" parameter with the correct starting column 
        Dim endCol As Integer = startCol + 2
        If endCol > matvals.GetUpperBound(1) Then endCol = matvals.GetUpperBound(1)

        For c = startCol To endCol
            If matvals(0, c).ToLower.Contains(color) Then Return CInt(matvals(row, c))
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Builds the column list from the first material's parameter names plus fixed property
    ''' columns, then fills one row per distinct material name, in name order. returnPars stops
    ''' after the header list and returns it, returnVals returns the filled array, and otherwise the
    ''' array is written to outFile and the workbook is opened if writing succeeds. Returns False
    ''' when an overwrite is refused, and Nothing after a file write or an abort.
    ''' </summary>
    Public Shared Function exportMaterials(Optional ByVal returnVals As Boolean = False, Optional ByVal returnPars As Boolean = False, Optional ByVal localDoc As Document = Nothing, Optional ByVal externalCall As Boolean = False, Optional ByVal interactive As Boolean = True) As Object
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        ' Without externalCall, the overwrite prompt runs first, and a refusal ends the export
        ' before any material is read.
        If Not externalCall Then If Not fileOverwrite(outFile, True) Then Return False
        'Get ALL the materials in the document
        Dim matels As List(Of Material) = getAllMats(localDoc)
        ' Do a Parameters run on one of them so we know what the standard parameters names are
        Dim matel As Material
        Dim spars As String() = Nothing
        ' Only the first material is read. The ListPars text loses a "Color" entry followed by a
        ' comma and all its double quotes, and is then split on commas, so "Mark","Color","Cost"
        ' becomes Mark and Cost. Exit For ends the loop after that material; with no materials,
        ' spars stays Nothing.
        For Each matel In matels
            ' Run parameters - to find what is the standard list'
            spars = ListPars(matel.Parameters, "", False, True).ToString.Replace("""Color"",", "").Replace(Chr(34), "").Split(",")
            Exit For
        Next
        ' Create default sorted list of materials to process
        ' Fix for duplicate names
        Dim mslist As New SortedList(Of String, Material)

        ' Keyed by name, the SortedList orders the export rows and keeps the first of any
        ' materials that share a name. The others are left out of the export, with a message when
        ' interactive.
        For Each el In matels
            If Not mslist.ContainsKey(el.Name) Then
                mslist.Add(el.Name, el)
            Else
                If interactive Then MsgBox("You appear to have identically named materials " & el.Name & ". You should remove one for clarity.")
            End If
        Next

        ' Each pattern's colour channels are listed Red, Green, Blue and followed by its ID
        ' column. On import, findcolor's three-column window starting at a group's first channel
        ' then covers the whole group, and the lower-cased ID names equal the headers setMatVals
        ' compares against.
        Dim extraParams = {"CutBackgroundPatternColor Red", "CutBackgroundPatternColor Green", "CutBackgroundPatternColor Blue",
                           "CutBackgroundPatternID",
                           "CutForegroundPatternColor Red", "CutForegroundPatternColor Green", "CutForegroundPatternColor Blue",
                           "CutForegroundPatternID",
                           "SurfaceForegroundPatternColor Red", "SurfaceForegroundPatternColor Green", "SurfaceForegroundPatternColor Blue",
                           "SurfaceForegroundPatternID",
                           "SurfaceBackgroundPatternColor Red", "SurfaceBackgroundPatternColor Green", "SurfaceBackgroundPatternColor Blue",
                           "SurfaceBackgroundPatternID"}
        Dim reqcols As String()
        ' Have to detect if this export will be read back in with rename of reset column
        If returnPars Or returnVals Then ' if returning values - total new structure - for excel output
            ' The layouts for returned values have no Delete or Rename column. The file layout has
            ' both, so setMatVals can find them by their "delete" and "rename" substrings when the
            ' sheet is read back, and it needs Name as the first header.
            reqcols = {"Name", "Description", "Mark", "Comments", "Cost", "Model", "Manufacturer",
                       "Keynote", "URL", "ColorRed", "ColorGreen", "ColorBlue", "Glow", "Shininess",
                       "Smoothness", "Transparency", "Appearance Asset", "Physical Asset", "Thermal Asset", "MaterialClass"}
        Else
            reqcols = {"Name", "Description", "Mark", "Delete (1 for delete)", "Rename", "Comments", "Cost", "Model",
                   "Manufacturer", "Keynote", "URL", "ColorRed", "ColorGreen", "ColorBlue", "Glow", "Shininess",
                   "Smoothness", "Transparency", "Appearance Asset", "Physical Asset", "Thermal Asset", "MaterialClass"}
        End If

        reqcols = reqcols.Concat(extraParams).ToArray 'to be returned in vals later

        Dim prevalspars As String() = commonStringVals(reqcols, spars, True)

        Dim pvs As List(Of String) = prevalspars.ToList

        ' Should have all the potential parameters for export - will be too much for most applications
        ' Remove anything that is not needed for export purpose
        Dim removeList As New List(Of String)

        ' Now we are ready to export - so this deals with specific files'
        '* SHORTEN EXPORT LIST OF PARAMETERS FOR THIS CATEGORY
        For Each par In pvs
            ' Category and Type Mark are removed from any header that contains them, while Image
            ' is removed only on an exact match.
            If par.Contains("Category") Then removeList.Add(par) ' not to be exported
            If par.Contains("Type Mark") Then removeList.Add(par) ' Not working in this version as of 6 Jan 2024
            If par.Equals("Image") Then removeList.Add(par)
        Next
        ' add extra parameters not to be saved or loaded / exported
        removeList.Add("Family Name") 'duplicate
        removeList.Add("Material Type") 'duplicate
        removeList.Add("Type Name") 'duplicate
        removeList.Add("Design Option") 'not needed
        removeList.Add("Class")

        ' removing and clean-up list
        For Each pa In removeList
            ' List.Remove drops only the first occurrence of a name, and names that are not
            ' present are skipped by the Contains test.
            If pvs.Contains(pa) Then pvs.Remove(pa)
        Next
        ' Fix up colour so that exports red-green blue instead of blue-green-red
        Dim currentblueindex = Math.Min(pvs.IndexOf("ColorBlue"), pvs.IndexOf("ColorRed"))
        ' The earlier of ColorBlue and ColorRed marks the start of the three colour columns, and
        ' the three slots are rewritten in red, green, blue order. With ColorBlue, ColorGreen and
        ' ColorRed at positions 9 to 11, the start is 9 and the columns become ColorRed,
        ' ColorGreen and ColorBlue. This depends on the three names being adjacent in pvs.
        pvs(currentblueindex) = "ColorRed"
        pvs(currentblueindex + 1) = "ColorGreen"
        pvs(currentblueindex + 2) = "ColorBlue"
        prevalspars = pvs.ToArray

        ' Hands back the header names before any material is read or any array is sized.
        If returnPars Then Return prevalspars
        ' IF DOING AN ACTUAL EXPORT
        Dim tvals(matels.Count - 1, prevalspars.GetUpperBound(0)) As String
        ' Prep Progress Bar
        Dim pb As ProgressForm

        ' Progress is shown only for non-external calls; pb stays unset otherwise, and each later
        ' use of pb is guarded by the same externalCall test.
        If Not externalCall Then
            pb = Utils.progressBar(mslist.Count, "Exporting materials")
            pb.pBar.Maximum = mslist.Count - 1
        End If

        For mc = 0 To mslist.Count - 1
            ' ElementAt walks the SortedList in name order, so row mc of tvals is the material at
            ' position mc in that order.
            matel = mslist.ElementAt(mc).Value
            ' Do progress bar
            If Not externalCall Then
                pb.label.Text = matel.Name : pb.pBar.PerformStep()
            End If

            Dim colNo As Integer = 0
            For Each part In prevalspars 'processing individual exports of parameters

                Dim pa As Parameter = Nothing
                ' A header containing idsplitchar holds a display name and a BuiltInParameter
                ' value. The parameter is fetched by that value, and part is cut back to the name,
                ' which the value read below then uses.
                If part.Contains(idsplitchar) Then ' look for split param name and id
                    Dim m1 = part.Split(idsplitchar)
                    part = m1(0)
                    Dim bip As BuiltInParameter = m1(1)
                    pa = matel.Parameter(bip)
                Else
                    pa = myParameter(matel, part)
                End If
                If pa IsNot Nothing Then

                    ' A header found as a parameter of this material takes the parameter's value,
                    ' so the Select Case below applies only to names that are not parameters of
                    ' it.
                    tvals(mc, colNo) = GetSetParVal(matel, part)
                Else ' catch extra cases due to conversion from element to material based export
                    Select Case part
                        Case "Delete (1 for delete)"
                            If returnPars Or returnVals Then Exit Select
                            ' Written as 0 so that a sheet read back with this column untouched
                            ' clears deleting for every row.
                            tvals(mc, colNo) = "0"
                        Case "Shininess"
                            tvals(mc, colNo) = matel.Shininess
                        Case "MaterialClass"
                            tvals(mc, colNo) = matel.MaterialClass
                        Case "Smoothness"
                            tvals(mc, colNo) = matel.Smoothness
                        Case "Name"
                            Dim myname = matel.Name
                            tvals(mc, colNo) = myname
                        Case "Category"
                            tvals(mc, colNo) = matel.Category.Name
                        Case "ColorBlue"
                            tvals(mc, colNo) = matel.Color.Blue.ToString
                        Case "ColorGreen"
                            tvals(mc, colNo) = matel.Color.Green.ToString
                        Case "ColorRed"
                            tvals(mc, colNo) = matel.Color.Red.ToString
                        Case "CutBackgroundPatternID"
                            ' Pattern assignments are exported as pattern names, the form that
                            ' getFillPatternElementByName looks up on import.
                            tvals(mc, colNo) = matel.myMatCutBackgroundPatternName
                        Case "CutForegroundPatternID"
                            tvals(mc, colNo) = matel.myMatCutForegroundPatternName
                        Case "SurfaceBackgroundPatternID"
                            tvals(mc, colNo) = matel.myMatSurfaceBackgroundPatternName
                        Case "SurfaceForegroundPatternID"
                            tvals(mc, colNo) = matel.myMatSurfaceForegroundPatternName
                        Case "CutBackgroundPatternColor Blue"
                            tvals(mc, colNo) = matel.CutBackgroundPatternColor.Blue.ToString
                        Case "CutForegroundPatternColor Blue"
                            tvals(mc, colNo) = matel.CutForegroundPatternColor.Blue.ToString
                        Case "SurfaceBackgroundPatternColor Blue"
                            tvals(mc, colNo) = matel.SurfaceBackgroundPatternColor.Blue.ToString
                        Case "SurfaceForegroundPatternColor Blue"
                            tvals(mc, colNo) = matel.SurfaceForegroundPatternColor.Blue.ToString
                        Case "CutBackgroundPatternColor Green"
                            tvals(mc, colNo) = matel.CutBackgroundPatternColor.Green.ToString
                        Case "CutForegroundPatternColor Green"
                            tvals(mc, colNo) = matel.CutForegroundPatternColor.Green.ToString
                        Case "SurfaceBackgroundPatternColor Green"
                            tvals(mc, colNo) = matel.SurfaceBackgroundPatternColor.Green.ToString
                        Case "SurfaceForegroundPatternColor Green"
                            tvals(mc, colNo) = matel.SurfaceForegroundPatternColor.Green.ToString
                        Case "CutBackgroundPatternColor Red"
                            tvals(mc, colNo) = matel.CutBackgroundPatternColor.Red.ToString
                        Case "CutForegroundPatternColor Red"
                            tvals(mc, colNo) = matel.CutForegroundPatternColor.Red.ToString
                        Case "SurfaceBackgroundPatternColor Red"
                            tvals(mc, colNo) = matel.SurfaceBackgroundPatternColor.Red.ToString
                        Case "SurfaceForegroundPatternColor Red"
                            tvals(mc, colNo) = matel.SurfaceForegroundPatternColor.Red.ToString
                        Case "Design Option", "DesignOption"
                            tvals(mc, colNo) = myDesignOptionName(matel)
                        Case "Family Name"
                            tvals(mc, colNo) = matel.Name
                        Case "Rename"
                            ' Left blank, and setMatVals ignores a blank rename cell.
                            tvals(mc, colNo) = ""
                        Case "Type Name"
                            tvals(mc, colNo) = myGetTypeName(matel.GetTypeId)
                        Case "Appearance Asset"
                            ' Appearance assets are exported by name only, or as an empty cell
                            ' when the material has none, which on import clears the assignment.
                            Dim appel As AppearanceAssetElement = myGetElement(matel.AppearanceAssetId)
                            tvals(mc, colNo) = ""
                            If appel Is Nothing Then Exit Select
                            ' Could add name versus ID here
                            tvals(mc, colNo) = appel.Name
                        Case "Physical Asset"
                            Dim cpae As Element = myGetElement(matel.StructuralAssetId)
                            If cpae IsNot Nothing Then
                                Dim structpropsetelement As PropertySetElement = TryCast(cpae, PropertySetElement)
                                Dim tempstring = structpropsetelement.GetStructuralAsset.Name
                                Dim cnt As Integer
                                getStructuralPropertySetElementInDocument(tempstring, Nothing, cnt)
                                ' When cnt comes back as 1 the asset name is written alone.
                                ' Otherwise the element's UniqueId is appended after idsplitchar,
                                ' which is the form setMatVals splits to obtain usid.
                                If cnt = 1 Then
                                    tvals(mc, colNo) = tempstring
                                Else
                                    tvals(mc, colNo) = tempstring & idsplitchar & structpropsetelement.UniqueId
                                End If
                            Else
                                tvals(mc, colNo) = ""
                            End If
                        Case "Thermal Asset"
                            Dim cpae As Element = myGetElement(matel.ThermalAssetId)
                            If cpae IsNot Nothing Then
                                Dim thermpropsetelement As PropertySetElement = TryCast(cpae, PropertySetElement)
                                Dim tempstring = thermpropsetelement.GetThermalAsset.Name
                                Dim cnt As Integer
                                getThermalPropertySetElementInDocument(tempstring, Nothing, cnt)
                                ' Thermal asset names follow the same rule, with UniqueId appended
                                ' when cnt is not 1.
                                If cnt = 1 Then
                                    tvals(mc, colNo) = tempstring
                                Else
                                    tvals(mc, colNo) = tempstring & idsplitchar & thermpropsetelement.UniqueId
                                End If
                            Else
                                tvals(mc, colNo) = ""
                            End If
                        Case Else
                            ' do nothing
                    End Select
                End If
                ' colNo moves on for every header, Case Else included, so each value lands under
                ' its own header in prevalspars even when a cell is left empty.
                colNo += 1
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents() ' to give time for screen updates
                ' When Abort is set, the progress form is closed and the flag reset, and GoTo
                ' skips the write, so the export returns Nothing without creating a file.
                If Abort = True Then
                    If Not externalCall Then pb.Close
                    Abort = False
                    GoTo getout
                End If

            Next
        Next 'one material done (a row)
        ' all rows done
        If Not externalCall Then pb.Close
        initArray(tvals, "", True)
        ' returnVals hands back the filled rows without writing a workbook.
        If returnVals Then Return tvals
        ' Write the data out
        If ExcelWrite(outFile, tvals, prevalspars, True, False, False,
                      Nothing, True) Then _
        ExcelOpen(outFile)
getout:
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the string value of the unified bitmap property of the material's appearance
    ''' rendering asset. It returns an empty string when the material has no rendering asset, or
    ''' when the property is missing or is not a string property.
    ''' </summary>
    Public Shared Function getmatbitmap(ByVal mat As Material) As String
        Dim apav As Visual.Asset = myGetRenderingAsset(mat.AppearanceAssetId, mat.Document)
        If apav Is Nothing Then Return ""
        ' Here is the bitmap
        Dim bitmap As AssetPropertyString = TryCast(apav.FindByName(UnifiedBitmap.UnifiedbitmapBitmap), AssetPropertyString)
        If bitmap IsNot Nothing Then Return bitmap.Value
        Return ""
    End Function

End Class
