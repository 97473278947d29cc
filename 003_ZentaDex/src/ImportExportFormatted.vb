' Runs a Revit command that lets the user build an Excel template of element parameters, fill a
' formatted Excel report from that template, or import edited values back into the model. Execute
' sets up the shared application and document, then hands control to main. main shows the dialog
' again after each action and uses the control that had focus to pick the action. Template
' creation writes parameter names into the layout rows of a bundled workbook. formattedExportnew
' reads those layout rows back, gathers and sorts element data, interleaves group header and total
' lines built from %name% placeholders, writes everything to a timestamped copy of the first sheet
' and marks new, changed and deleted rows, while the shared fields exiVals, pars and outFile carry
' state between these steps and complexRule, conditionCheck and smallCheck evaluate the filter
' text stored in the template.
Imports System.IO
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports System.Windows.Forms.Application

''' <summary>
''' Manual transaction mode means Revit opens no transaction for this command, so model changes can
''' only happen inside the Transaction that main starts and commits around an import.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class ImportExportFormatted
    Implements IExternalCommand

    ''' <summary>
    ''' Set on every Execute call before main runs; being Shared, the value stays between runs of
    ''' the command.
    ''' </summary>
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData

    ''' <summary>
    ''' Parameter names for the template being built. main resets it to Nothing at the start of each
    ''' session and then replaces it with the array returned by tableParVals, so the declared size
    ''' of 21 slots does not limit how many names it holds.
    ''' </summary>
    Public Shared pars(20) As String
    ''' <summary>
    ''' Row-type words handed to importMulti as its ignore list. The same eight words open the
    ''' ExcelHeaders list in formattedExportnew, where a first-column value containing any of them
    ''' marks a layout row that is not treated as a deleted element.
    ''' </summary>
    Public Shared ignoreVals$() = {"format", "group", "space", "total", "title", "autogen", "unique", "category"}
    ''' <summary>
    ''' Workbook path shared by all three actions: read from the dialog's text box before each
    ''' action, replaced by the chosen save path after a template is created, and read and then
    ''' overwritten by formattedExportnew.
    ''' </summary>
    Public Shared outFile$
    ''' <summary>
    ''' Grid of the workbook's cell text as read at the start of formattedExportnew, indexed there
    ''' as exiVals(row, column) from zero, so exiVals(0, 1) is the text of cell B1; it is later
    ''' compared with the new data to find new, changed and deleted rows.
    ''' </summary>
    Public Shared exiVals(,) As String
    Public Shared newVals(,) As String
    ''' <summary>
    ''' Category names separated by '/' whose boxes start ticked in the dialog; checkedItem compares
    ''' each piece with a category name, case-sensitively.
    ''' </summary>
    Public Shared tickedCats$

    ''' <summary>
    ''' Entry point called by Revit. It records the application, sets up the shared active-document
    ''' helper from commandData, runs the licence check and then the dialog loop, and reports
    ''' Succeeded whatever the user did in the dialog, including cancelling.
    ''' </summary>
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result _
            Implements Autodesk.Revit.UI.IExternalCommand.Execute
        app = commandData.Application.Application
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        main()
        Return Result.Succeeded
    End Function

    ''' <summary>
    ''' Dialog session loop. After the dialog returns OK, the form's ActiveControl decides which of
    ''' the three actions runs: export, template creation or import. An OK with any other active
    ''' control ends the session, and any result other than OK ends it too.
    ''' </summary>
    Sub main()
        ' The fields are Shared and outlive a single run, so they are cleared first to keep arrays
        ' from an earlier session out of this one.
        exiVals = Nothing
        newVals = Nothing
        pars = Nothing
        ' Created once per session and started only in the import branch, where each Start is
        ' paired with a Commit, so repeated imports in one session reuse this Transaction object.
        Dim trn1 As New Transaction(MYactiveDoc.doc, "ImportExport")
        Dim formFormat As New ImportExportFormattedForm
        ' A blank path box falls back to importFormatted.xlsx in the folder given by
        ' Command.arSaveTo.
        If formFormat.tbFile.Text = "" Then formFormat.tbFile.Text = Command.arSaveTo & "importFormatted.xlsx"
        outFile = formFormat.tbFile.Text

        ' The bindable categories fill the checklist; a category starts ticked when its name
        ' appears in tickedCats.
        Dim cats As CategorySet = allCatsBindable(True, 0, True)
        For Each cat As Category In cats
            If checkedItem(cat.Name) Then
                formFormat.comboCat.Items.Add(cat.Name, True)
            Else
                formFormat.comboCat.Items.Add(cat.Name, False)
            End If
        Next
        ' The same form is shown again after each action, so its settings carry over between
        ' actions. The test runs at the top of the loop, so a Cancel on the first showing skips
        ' every action.
        Do Until DialogResult.OK <> formFormat.ShowDialog
            ' Read again on every pass because the user may have typed a different path since the
            ' last action.
            outFile = formFormat.tbFile.Text

            ' Export works on outFile; its Boolean result is not used here.
            If formFormat.ActiveControl.Equals(formFormat.cmdExportToExcel) Then
                formattedExportnew()
            ElseIf formFormat.ActiveControl.Equals(formFormat.cmdCreateTemplate) Then
                ' Both start as Nothing and are handed to tableParVals; the template code below
                ' then reads tablePars.First and tableFilter, so it relies on that call filling
                ' them in.
                Dim tablePars As List(Of Element) = Nothing
                Dim tableFilter$ = Nothing
                Dim cats2 As IList(Of Category) = New List(Of Category)
                ' Each ticked name is turned back into a Category through getCat.
                For Each thing In formFormat.comboCat.CheckedItems
                    cats2.Add(getCat(CStr(thing), "", Nothing, BuiltInCategory.INVALID))
                Next

                ' GoTo startAgain jumps to the end of the loop body, so the dialog simply
                ' reappears without a file being written.
                If cats2.Count = 0 Then
                    MsgBox("You need to select a category for export")
                    GoTo startAgain
                End If
                ' The dialog's include options are copied into ImportExportAnything's shared flags
                ' before tableParVals runs.
                ImportExportAnything.cbHost = formFormat.cbHost.Checked
                ImportExportAnything.cbHostType = formFormat.cbHostType.Checked
                ImportExportAnything.cbType = formFormat.cbType.Checked
                ImportExportAnything.cbCommon = formFormat.cbCommonPars.Checked
                ImportExportAnything.cbRoom = formFormat.cbRoom.Checked
                ' Both branches pass identical arguments; instance versus type reaches
                ' tableParVals only through rbIns.Checked in the third position.
                If formFormat.rbIns.Checked Then
                    pars = ImportExportAnything.tableParVals(cats2, formFormat.cbWriteOnly.Checked,
                                formFormat.rbIns.Checked, False, Nothing, True, Nothing, True, False, ":",
                                formFormat.cbCommonPars.Checked, Nothing, formFormat.cbPick.Checked,
                                tablePars, tableFilter, False, False, False, False)
                Else
                    pars = ImportExportAnything.tableParVals(cats2, formFormat.cbWriteOnly.Checked,
                                formFormat.rbIns.Checked, False, Nothing, True, Nothing, True, False, ":",
                                formFormat.cbCommonPars.Checked, Nothing, formFormat.cbPick.Checked,
                                tablePars, tableFilter, False, False, False, False)
                End If

                ' A Nothing result means no element of the chosen categories was found in the
                ' project.
                If pars Is Nothing Then
                    MsgBox("There are no items matching your selected category(s) in this project.")
                    GoTo startAgain
                End If
                pars = checkForDuplicates(pars)
                ' With 'pick parameters' ticked, the user chooses names through parsSelect.
                ' currentItem is 1 when the list starts with UniqueID and 3 when it starts with
                ' Category. A Nothing result returns to the dialog without writing a file.
                If formFormat.cbPickPar.Checked Then
                    Dim currentItem% = 0
                    Dim bynumber As Boolean = True
                    If pars(0) = "UniqueID" Then currentItem = 1
                    If pars(0) = "Category" Then currentItem = 3
                    pars = parsSelect(pars, bynumber, currentItem, False, "|", "impExp")
                    If pars Is Nothing Then
                        GoTo startAgain
                    End If
                End If
                ' The bundled template is copied into a MemoryStream and edited there, so the
                ' template file itself is left unchanged. The bytes reach disk only after the user
                ' confirms a file name below, and cancelling at that point writes nothing.
                Dim templateFile As Byte() = File.ReadAllBytes(Command.arData & "FormattedTemplate.xlsx")
                Using memoryStream As New MemoryStream()
                    memoryStream.Write(templateFile, 0, templateFile.Length)
                    Dim myPath As String = ""
                    ' Opened as editable; the Open XML package writes its changes back into
                    ' memoryStream when it is closed, which happens before memoryStream.ToArray is
                    ' read.
                    Using spreadSheetDocument As SpreadsheetDocument =
                          SpreadsheetDocument.Open(memoryStream, True)

                        Dim workbookPart As WorkbookPart = spreadSheetDocument.WorkbookPart
                        ' Only the first sheet in workbook order is filled.
                        Dim sheet As Sheet = workbookPart.Workbook.Descendants(Of Sheet)().FirstOrDefault
                        Dim wsPart As WorksheetPart = workbookPart.GetPartById(sheet.Id)

                        'write out the category, instance or type and file path to the template
                        Dim existingvals(,) As String = getCellValuesAsArray(workbookPart, wsPart, False)
                        ' Row 1 carries the export settings that formattedExportnew reads back:
                        ' column B the category text, C byInstance or byType, D the project path
                        ' and E onward one ticked category per column. There they appear as
                        ' exiVals(0, 1), (0, 2), (0, 3) and (0, 4) onward.
                        setCellValue(1, 2, workbookPart, wsPart, formFormat.comboCat.Text.ToString, False)
                        If formFormat.rbIns.Checked Then
                            setCellValue(1, 3, workbookPart, wsPart, "byInstance", False)
                        Else
                            setCellValue(1, 3, workbookPart, wsPart, "byType", False)
                        End If
                        ' The stored path lets formattedExportnew ask for confirmation when the
                        ' workbook is later used with a different project.
                        setCellValue(1, 4, workbookPart, wsPart, MYactiveDoc.doc.PathName, False)
                        ' Extra categories start in column E; with Doors and Windows ticked they
                        ' land in E1 and F1.
                        Dim icol = 5
                        For Each item In formFormat.comboCat.CheckedItems
                            setCellValue(1, icol, workbookPart, wsPart, CStr(item), False)
                            icol += 1
                        Next
                        ' numberPars comes from the first collected element. In total rows a
                        ' column is marked True, and so summed on export, only when its parameter
                        ' name is in this list.
                        Dim numberPars As List(Of String) = getNumberParsMulti(tablePars.First)
                        ' existingvals holds the template's cells with zero-based rows, so the
                        ' sheet row is row + 1. The lowercased first-column text picks the branch.
                        ' The tests run in order using Contains, so a label that matches more than
                        ' one keyword takes the first branch that matches.
                        For row As Integer = 0 To existingvals.GetUpperBound(0)
                            Dim rowType As String = existingvals(row, 0).ToLower
                            If rowType.Contains("uniqueid") Then 'we need to add in the parameter information
                                ' pars(col) goes to column col + 1, so pars(0) lands in column A
                                ' and becomes the row's label; formattedExportnew finds this row
                                ' by the text 'uniqueid' in column A, which holds when the first
                                ' name is UniqueID. Example: 4 names and 8 template columns fill A
                                ' to D and empty E to H, so no stale names from the template
                                ' remain.
                                For col As Integer = 0 To pars.GetUpperBound(0)
                                    Dim newCell As Cell = getInsertCellInWorksheet(row + 1,
                                                                                   getIntegerAsColumnName(col + 1),
                                                                                   wsPart, True, Nothing)
                                    setCellValue(pars(col), newCell, True)
                                Next
                                For col As Integer = pars.GetUpperBound(0) + 1 To existingvals.GetUpperBound(1)
                                    Dim newCell As Cell = getInsertCellInWorksheet(row + 1,
                                                                                   getIntegerAsColumnName(col + 1),
                                                                                   wsPart, True, Nothing)
                                    newCell.CellValue = Nothing
                                Next
                            ElseIf rowType.Contains("filter") Then
                                Dim newCell As Cell = getInsertCellInWorksheet(row + 1, getIntegerAsColumnName(2),
                                                                               wsPart, True, Nothing)
                                If Not String.IsNullOrWhiteSpace(tableFilter) Then
                                    setCellValue(tableFilter, newCell, True)
                                Else
                                    newCell.CellValue = Nothing
                                End If
                            ElseIf rowType.Contains("sortgroup") Then
                                ' With at least two names, pars(1) goes to B with the '\g' suffix,
                                ' which formattedExportnew reads as a grouping field that also
                                ' gets headers and totals; pars(2), if present, goes to C as a
                                ' plain sort field. Example: {UniqueID, Level, Mark} gives B =
                                ' 'Level\g' and C = 'Mark'.
                                If pars.GetUpperBound(0) > 0 Then
                                    Dim newCell As Cell = getInsertCellInWorksheet(row + 1, getIntegerAsColumnName(2),
                                                                                   wsPart, True, Nothing)
                                    setCellValue(pars(1) & "\g", newCell, True)
                                    If pars.GetUpperBound(0) > 1 Then
                                        newCell = getInsertCellInWorksheet(row + 1, getIntegerAsColumnName(3),
                                                                           wsPart, True, Nothing)
                                        setCellValue(pars(2), newCell, True)
                                    End If
                                End If
                            ElseIf rowType.Contains("groupheader1") Then
                                ' The header text names the first category and wraps pars(1) with
                                ' myWrap using '%'; on export, getRepVar swaps that %name% token
                                ' for the value in the row that opens each group.
                                Dim newCell As Cell = getInsertCellInWorksheet(row + 1, getIntegerAsColumnName(2),
                                                                               wsPart, True, Nothing)
                                setCellValue(cats2.First.Name & " of " & myWrap(pars(1), "%", False, False), newCell, True)
                            ElseIf rowType.Contains("groupheader2") Then
                                ' A second header level is written only when there is a third
                                ' name; otherwise the row keeps what the template had.
                                If pars.GetUpperBound(0) >= 2 Then
                                    Dim newCell As Cell = getInsertCellInWorksheet(row + 1,
                                                                                   getIntegerAsColumnName(2), wsPart, True, Nothing)
                                    setCellValue(cats2.First.Name & " of " & myWrap(pars(2), "%", False, False), newCell, True)
                                End If
                            ElseIf rowType.Contains("grouptotal1") Then
                                ' Total text for level 1, where %count% later becomes the number
                                ' of elements in the group. From column C on, each column whose
                                ' parameter is numeric gets 'True' and the rest are emptied. These
                                ' are the same column positions the UniqueID row used, so pars(2)
                                ' in column C is matched with C's flag.
                                Dim newCell As Cell = getInsertCellInWorksheet(row + 1, getIntegerAsColumnName(2),
                                                                               wsPart, True, Nothing)
                                setCellValue("Total for " & myWrap(pars(1), "%", False, False) & " - Count %count%", newCell, True)
                                For col As Integer = 2 To pars.GetUpperBound(0)
                                    newCell = getInsertCellInWorksheet(row + 1, getIntegerAsColumnName(col + 1),
                                                                       wsPart, True, Nothing)
                                    If numberPars.Contains(pars(col)) Then
                                        setCellValue("True", newCell, True)
                                    Else
                                        newCell.CellValue = Nothing
                                    End If
                                Next
                            ElseIf rowType.Contains("grouptotal2") Then
                                ' Level-2 totals are written only when a third name exists, with
                                ' the same True markers per numeric column as level 1.
                                If pars.GetUpperBound(0) >= 2 Then
                                    Dim newCell As Cell = getInsertCellInWorksheet(row + 1,
                                                                                   getIntegerAsColumnName(2), wsPart, True, Nothing)
                                    setCellValue("Total for " & myWrap(pars(2), "%", False, False) & " - Count %count%", newCell, True)
                                    For col As Integer = 2 To pars.GetUpperBound(0)
                                        newCell = getInsertCellInWorksheet(row + 1, getIntegerAsColumnName(col + 1),
                                                                           wsPart, True, Nothing)
                                        If numberPars.Contains(pars(col)) Then
                                            setCellValue("True", newCell, True)
                                        Else
                                            newCell.CellValue = Nothing
                                        End If
                                    Next
                                End If
                            ElseIf rowType.Contains("grandtotal") Then
                                ' Grand total row: a text with %count% for the whole table, plus
                                ' the same True markers from column C on.
                                Dim newCell As Cell = getInsertCellInWorksheet(row + 1, getIntegerAsColumnName(2),
                                                                               wsPart, True, Nothing)
                                setCellValue("Grand Total for " & cats2.First.Name & " - Count %count%", newCell, True)
                                For col As Integer = 2 To pars.GetUpperBound(0)
                                    newCell = getInsertCellInWorksheet(row + 1, getIntegerAsColumnName(col + 1),
                                                                       wsPart, True, Nothing)
                                    If numberPars.Contains(pars(col)) Then
                                        setCellValue("True", newCell, True)
                                    Else
                                        newCell.CellValue = Nothing
                                    End If
                                Next
                            ElseIf rowType.Contains("title") Then
                                ' A VB local declared without an initializer keeps its value
                                ' between passes of the enclosing loop, so the merged-row list is
                                ' read on the first title row and reused for any later one.
                                Dim mergedRows As List(Of UInteger)
                                If mergedRows Is Nothing Then mergedRows = getRowsWithMergedCells(wsPart)
                                ' Rows holding merged cells are left untouched. Other title rows
                                ' get pars(1) onward from column B, leaving the label in column A.
                                ' Columns past the last name are emptied and set back to style 0.
                                If Not mergedRows.Contains(CUInt(row + 1)) Then
                                    For col As Integer = 1 To pars.GetUpperBound(0)
                                        Dim newCell As Cell = getInsertCellInWorksheet(row + 1,
                                                                                       getIntegerAsColumnName(col + 1),
                                                                                       wsPart, True, Nothing)
                                        setCellValue(pars(col), newCell, True)
                                    Next
                                    For col As Integer = pars.GetUpperBound(0) + 1 To existingvals.GetUpperBound(1)
                                        Dim newCell As Cell = getInsertCellInWorksheet(row + 1,
                                                                                       getIntegerAsColumnName(col + 1),
                                                                                       wsPart, True, Nothing)
                                        newCell.CellValue = Nothing
                                        newCell.StyleIndex = 0UI
                                    Next
                                End If
                            End If
                        Next
                        ' Saving the worksheet and closing the package flush every edit into
                        ' memoryStream before its bytes are read out below.
                        wsPart.Worksheet.Save()

                        spreadSheetDocument.Close()
                    End Using

                    ' Asks for a file name until the chosen file is not open in a window. The
                    ' suggested name drops the last four characters of the document title and adds
                    ' the first ticked category, so 'Tower.rvt' with Doors ticked suggests
                    ' 'Tower-Doors-Template.xlsx'. Cancelling returns to the dialog.
                    Do
                        Dim aborted As Boolean = False
                        myPath = browseForExcelFile(MYactiveDoc.doc.Title.Substring(0, MYactiveDoc.doc.Title.Length - 4) &
                                                    "-" & formFormat.comboCat.CheckedItems.Item(0).ToString &
                                                    "-Template.xlsx",
                                                    Command.arSaveTo, False, "Name for template file", False, False, aborted)
                        If myPath Is Nothing Or aborted Then
                            MsgBox("Template Creation Cancelled.")
                            GoTo startAgain
                        ElseIf Not windowUtils.windowToFront(getFileNameOrPath(myPath, False, False), Nothing) Then
                            ' windowToFront returning False means no window for that file was
                            ' found, so the file can be written.
                            Exit Do
                        Else
                            MsgBox(
                                   "The file is currently open, brought to front of windows. Please close the file and try again.")
                        End If
                    Loop

                    ' The new file becomes outFile and is shown in the text box, so an Export
                    ' straight after uses it.
                    File.WriteAllBytes(myPath, memoryStream.ToArray)
                    outFile = myPath
                End Using
                formFormat.tbFile.Text = outFile
                ExcelOpen(outFile, False, False)
            ElseIf formFormat.ActiveControl.Equals(formFormat.cmdImport) Then
                ' Import needs a file that exists and is not open in another window.
                If Not File.Exists(outFile) Then
                    MsgBox(wrap(outFile, False, False, ",") & " does not exist. Please rectify.")
                Else
                    If windowUtils.windowToFront(getFileNameOrPath(outFile, False, False), Nothing) Then
                        MsgBox(
                               "The file is currently open, brought to front of windows. Please close the file and try again.")
                    Else
                        ' importMulti runs inside the session transaction, so its parameter
                        ' changes are committed together as one step named ImportExport.
                        trn1.Start()
                        ImportExportAnything.importMulti(formFormat.cbNull.Checked, True, ignoreVals, outFile, 30)
                        trn1.Commit()
                    End If
                End If
            Else
                ' OK from any control other than the three action buttons ends the session.
                Exit Do
            End If
' startAgain sits at the end of the loop body, so each GoTo to it skips the rest of that action
' and goes straight back to ShowDialog.
startAgain:
        Loop
    End Sub

    ''' <summary>
    ''' Refreshes the formatted report at outFile. It validates row 1, collects the categories,
    ''' copies the workbook into memory and adds a timestamped copy of its first sheet. It then
    ''' scans the layout rows of that copy, clears the old data rows, fetches and sorts element
    ''' data, builds text lines with group headers and totals, and writes them out. Finally it
    ''' highlights differences from the old values, restyles the generated rows and overwrites the
    ''' file. Returns False on validation failure, empty data or user abort, leaving the file on
    ''' disk unchanged; byInstance is replaced by the value read from the sheet.
    ''' </summary>
    Function formattedExportnew(
        Optional writeableonly As Boolean = False,
        Optional byInstance As Boolean = True,
        Optional useNames As Boolean = False) As Boolean
        'returns true if completed ok

        If outFile = "" Or outFile Is Nothing Then Return False
        ' The report must already exist, normally created by Create Template, and must not be
        ' open, since the whole file is rewritten at the end.
        If Not File.Exists(outFile) Then
            MsgBox("File " & outFile & " does not exist. Use the Create Template option to create a new template.")
            Return False
        ElseIf windowUtils.windowToFront(getFileNameOrPath(outFile, False, False), Nothing) Then
            MsgBox(
                   "The file is currently open, brought to front of windows. Please close the file and try again.")
            Return False
        End If

        ' exiVals is the previous content of the sheet; after swapVBItems the code below indexes
        ' it as exiVals(row, column), zero-based, so A1 is exiVals(0, 0).
        exiVals = Utils.ExcelRead(outFile, 0, 0, False, -1, "", False, False, False, False, "Select Sheet")
        exiVals = Utils.swapVBItems(exiVals, False, True)
        ' Case-insensitive containment check on A1; any other first cell means the sheet is not a
        ' template for this command.
        If Not exiVals(0, 0).ToLower.Contains("impexpcategory") Then
            MsgBox("First field must be " & wrap("impexpCategory", False, False, ",") & " for formatted Export/Import. Refer to help.")
            Return False
        End If
        ' getCat may find no category for the text in B1; that category is then simply left out of
        ' catslist.
        Dim mycat$ = exiVals(0, 1)
        Dim cat As Category = getCat(mycat, "", Nothing, BuiltInCategory.INVALID)
        ' C1 decides instance or type. 'ins' is tested first, so 'byInstance' gives True. 'byType'
        ' contains no 'ins' and gives False. Any other text aborts the export.
        Dim insortype As String = exiVals(0, 2).ToLower
        If insortype.Contains("ins") Then
            byInstance = True
        ElseIf insortype.Contains("bytype") Then
            byInstance = False
        Else
            MsgBox("Field 3 must be " & wrap("byInstance", True, False, ",") & " or " & wrap("byType", False, False, ",") & ". Processing aborted.")
            Return False
        End If

        'Get File path from Row 1 Col 4 and check whether it is the same as the current doc
        Dim newFile As Boolean = False

        ' D1 is compared with the current project path, ignoring case. A blank D1, or a different
        ' path the user accepts, sets newFile so that the current path is written into D1 of the
        ' output.
        If exiVals(0, 3).ToLower <> MYactiveDoc.doc.PathName.ToLower Then
            If exiVals(0, 3) <> "" Then
                If MsgBox("This file was generated using " & wrap(exiVals(0, 3), False, False, ",") & ". Continue with this project?",
                          vbYesNo) <> MsgBoxResult.Yes Then
                    Return False
                End If
            End If
            newFile = True
        End If

        ' A SortedList keyed by name drops duplicate categories and puts them in alphabetical
        ' order before they go to tableParVals.
        Dim catslist As New SortedList(Of String, Category) ' this will include all categories in the file
        If Not cat Is Nothing AndAlso Not catslist.ContainsKey(cat.Name) Then catslist.Add(cat.Name, cat)
        Dim catCol As Integer = 4
        ' Extra categories are read from E1 rightwards until the first blank cell or the last
        ' column; names that getCat cannot resolve are skipped.
        Do While Not exiVals(0, catCol) Is Nothing And exiVals(0, catCol) <> ""
            'get additional categories if they exist
            Dim catnext As Category = getCat(exiVals(0, catCol), "", Nothing, BuiltInCategory.INVALID)
            If Not catnext Is Nothing AndAlso Not catslist.ContainsKey(catnext.Name) Then
                catslist.Add(catnext.Name, catnext)
            End If
            catCol += 1
            If catCol > exiVals.GetUpperBound(1) Then Exit Do
        Loop
        Dim cats As New List(Of Category)
        For Each category As Category In catslist.Values
            cats.Add(category)
        Next

        'Copy the template
        Dim templateFile As Byte() = File.ReadAllBytes(outFile)
        ' The file is edited in memory and written back only after every step succeeds, so each
        ' early Return False below leaves the file on disk as it was.
        Using memoryStream As New MemoryStream()
            memoryStream.Write(templateFile, 0, templateFile.Length)
            Using spreadSheetDocument As SpreadsheetDocument = SpreadsheetDocument.Open(memoryStream, True)

                Dim workbookPart As WorkbookPart = spreadSheetDocument.WorkbookPart
                ' Only the first sheet is read; ss is the stylesheet to which mergeCellFormatsNew
                ' adds combined formats.
                Dim sheet As Sheet = workbookPart.Workbook.Descendants(Of Sheet)().FirstOrDefault
                Dim wsPart As WorksheetPart = workbookPart.GetPartById(sheet.Id)
                Dim ss As Stylesheet = workbookPart.WorkbookStylesPart.Stylesheet
                ' filters comes from the filter row, qrevisions from the revisions row and
                ' fullBuild from the extrafamilies row; fullBuild switches the data source from
                ' tableParVals to the room-based collection.
                Dim filters As String = Nothing
                Dim qrevisions As Boolean = True
                Dim fullBuild As Boolean = False

                ' cellsFromTemplate, cellsFromTemplateHead, groupHeaderTexts, headersRows,
                ' groupTotalTexts and groupTotalRows are indexed by group level, taken from the
                ' digit in labels such as groupheader2. Levels 1 to 5 therefore use indexes 1 to
                ' 5.
                Dim cellsFromTemplate(6) As Cell
                Dim cellsFromTemplateHead(6) As Cell
                Dim sortCols(6) As Integer
                Dim templateFunctionCols(6) As Integer
                ' headers holds grouping fields in the order read from the sortgroup row;
                ' totals(i) repeats headers(i) when that field also gets headers and totals;
                ' sortCols and templateFunctionCols use the same index, with 0 meaning unused.
                Dim headers(6) As String
                Dim totals(6) As String
                ' Sheet row of the last layout row found. Rows after it form the data area that is
                ' cleared and refilled. It stays 0 when no layout row exists, and the export then
                ' aborts.
                Dim myFirstAutoGenRow% = 0
                Dim groupHeaderTexts(6) As String
                Dim headersRows(6) As Row
                Dim groupTotalTexts(6) As String
                Dim groupTotalRows(6) As Row
                ' grandTotalCount(0) counts elements for the grand total; indexes 1 to 5 count
                ' elements in the current group of each level and are reset when that group's
                ' total line is written.
                Dim grandTotalCount(6) As Integer
                ' totalsExist is the number of grouping levels that emit headers and totals;
                ' headersExist is the number of grouping fields overall, including plain sort
                ' fields.
                Dim totalsExist As Integer = 0
                Dim headersExist As Integer = 0
                Dim grandTotalExists As Boolean = False
                ' Set when the UniqueID row has a RevisionDate column; Revision2Col is that
                ' 1-based column, where today's date is written for new, changed and deleted rows.
                Dim hasRevisionsField As Boolean = False
                Dim Revision2Col As Integer = 0

                ' Format sources taken from the format row: B for new rows, C for deleted rows, D
                ' for changed cells and E for the base style given to cleared data rows.
                Dim formatNew As Cell = Nothing
                Dim formatDeleted As Cell = Nothing
                Dim formatChanged As Cell = Nothing
                Dim formatBase As Cell = Nothing
                Dim grandTotalCell As Cell = Nothing
                Dim grandTotalText As String = Nothing
                Dim cellsOnThisRow As List(Of Cell) = Nothing
                ' tempParList holds the UniqueID row's column names with index 0 unused, so
                ' tempParList(3) is the name in column C; uniqueIdRow and cellsOnThisRow give the
                ' per-column cell formats reused for data rows.
                Dim tempParList() As String = Nothing
                Dim uniqueIdRow As Row = Nothing
                Dim templateRowHeight As DoubleValue = Nothing

                ' Fields inside a generated line are joined with '{' and lines with CRLF; a value
                ' containing '{' or a line break is split into extra fields or lines when the text
                ' is split again.
                Dim totStringSep = "{"
                Dim newlinesep = vbCrLf
                ' The new sheet takes the old name up to any '(' plus a timestamp in brackets,
                ' with '/' turned into '-' and ':' removed, characters a sheet name cannot hold.
                ' An earlier stamped name such as 'Doors(old)' keeps only 'Doors' as its base.
                Dim wsName As String = sheet.Name
                If wsName.Contains("(") Then
                    wsName = Left(wsName, wsName.IndexOf("("))
                End If
                ' All writing goes to wsPartBase, the copy. wsPart keeps the previous content and
                ' is read later to copy the rows of deleted elements. It stays in the saved
                ' workbook beside the new sheet.
                Dim wsPartBase As WorksheetPart = InsertWorksheetCopy(spreadSheetDocument, workbookPart, wsPart,
                                                                      wsName & "(" & Date.Now.ToString.Replace("/", "-"
                                                                                    ).Replace(":", "") & ")")
                ' check what row and column the worksheet has
                Dim numrowsncols() As UInt32 = getRowsandColumns(wsPartBase, False)
                ' iPars and iCols are the row and column counts of exiVals; the per-column total
                ' arrays are sized by iCols so that index j matches sheet column j.
                Dim iPars As Long = exiVals.GetUpperBound(0) + 1
                Dim iCols As Long = exiVals.GetUpperBound(1) + 1
                ' GroupTotalCounter(level, column) is 1 for columns summed in that level's total
                ' line, and GroupTotals holds the running sums; grandTotalCounter and grandTotals
                ' do the same for the grand total.
                Dim GroupTotalCounter(6, CInt(iCols)) As Integer
                Dim GroupTotals(6, CInt(iCols)) As Double
                Dim grandTotalCounter(CInt(iCols)) As Integer
                Dim grandTotals(CInt(iCols)) As Double
                ' Names found between % signs in header and total texts; those that are not
                ' already columns are appended to the data request so their values are available
                ' for replacement.
                Dim reqFunctions As New List(Of String) 'functions that are needed
                ' Last non-blank column of the UniqueID row. Data rows are written only for fields
                ' 0 to lastpar - 1, which covers sheet columns 1 to lastpar. The change checks
                ' stop at the same bound.
                Dim lastpar% = 0 'used to control data cleanup

                ' Labels that mark layout rows; an old row whose first cell contains any of them,
                ' or is empty, is not treated as a deleted element.
                Dim ExcelHeaders$() = {"format", "group", "space", "total", "title", "autogen", "unique", "category",
                                       "filter", "revisions", "extrafamilies"}
                ' Reads column A of every row of the copy and records the layout that each
                ' labelled row describes. The match is on the whole lowercased text, so generated
                ' labels such as AutoGengroupheader1 fall through to Case Else.
                For i As Integer = 1 To iPars
                    Dim testCell As Cell = getCell(i, 1, wsPartBase, False, Nothing)
                    Dim cellText As String = getCellValue(testCell, workbookPart, True)
                    If cellText IsNot Nothing Then
                        Select Case cellText.ToLower
                            Case Is = "uniqueid"
                                ' The UniqueID row is the header of the data area: its names
                                ' choose the parameters to export and its cells give each column's
                                ' format.
                                tempParList = New String(CInt(iCols)) {}
                                uniqueIdRow = getInsertRowInWorksheet(CUInt(i), wsPartBase, False, 1, Nothing, True)
                                cellsOnThisRow = New List(Of Cell)
                                For col As Integer = 1 To CInt(iCols)
                                    Dim isCell As Cell = getCell(i, col, wsPartBase, False, Nothing)
                                    cellsOnThisRow.Add(isCell)
                                    tempParList(col) = getCellValue(isCell, workbookPart, True)
                                    If Not String.IsNullOrWhiteSpace(tempParList(col)) Then 'get the last used column on this row
                                        lastpar = col
                                        If tempParList(col).ToLower = "revisiondate" Then
                                            hasRevisionsField = True
                                            Revision2Col = col
                                        End If
                                        ' In formula text, the row's own number is replaced by
                                        ' #row# so that later Replace('#row#', row) calls can
                                        ' point the formula at the row being written. Example:
                                        ' with the UniqueID row on row 4, '=C4*D4' becomes
                                        ' '=C#row#*D#row#'.
                                        If tempParList(col).Contains("=") Then
                                            tempParList(col) = tempParList(col).Replace(i.ToString, "#row#")
                                        End If
                                    End If
                                Next
                                ' Trims the list to index lastpar so trailing empty columns are
                                ' not requested.
                                Dim temparrayatLastPar(lastpar) As String
                                For col As Integer = 0 To lastpar
                                    temparrayatLastPar(col) = tempParList(col)
                                Next
                                tempParList = temparrayatLastPar

                            Case Is = "filter"
                                ' The filter in column B is evaluated once against the project
                                ' information element as a syntax check; complexRule returns -1
                                ' for a malformed rule, which aborts the export.
                                Dim filtercell As Cell = getCell(i, 2, wsPartBase, False, Nothing) 'need filter info
                                filters = getCellValue(filtercell, workbookPart, True)
                                If Not String.IsNullOrWhiteSpace(filters) Then
                                    If complexRule(GetProjectInfoElem(MYactiveDoc.doc, MYactiveApp.app), filters, Nothing) = -1 Then
                                        MsgBox(
                                               "Filter Rule is incorrectly formatted. This must be corrected." & vbCrLf &
                                               filters)
                                        Return False
                                    End If
                                End If
                                myFirstAutoGenRow = i
                            Case Is = "revisions"
                                Dim filtercell As Cell = getCell(i, 2, wsPartBase, False, Nothing)
                                Dim qrev As String = getCellValue(filtercell, workbookPart, True)
                                ' qrevisions starts as True. Only a non-blank revisions value
                                ' changes it, through isTrue, and it decides whether changes
                                ' are highlighted.
                                If Not String.IsNullOrWhiteSpace(qrev) Then qrevisions = isTrue(qrev)
                                myFirstAutoGenRow = i
                            ' extrafamilies in column B switches on the room-based collection when
                            ' isTrue accepts its text.
                            Case Is = "extrafamilies"
                                Dim filtercell As Cell = getCell(i, 2, wsPartBase, False, Nothing)
                                Dim qfams As String = getCellValue(filtercell, workbookPart, True)
                                If Not String.IsNullOrWhiteSpace(qfams) Then
                                    fullBuild = isTrue(qfams)
                                End If
                            Case Is = "sortgroup"
                                ' Grouping fields are read from column B onward. A '\g' or '/g'
                                ' ending marks a field that also gets headers and totals, and
                                ' those last two characters are removed. Example: B 'Level\g' and
                                ' C 'Mark' give headers = {Level, Mark} and totals = {Level}, so
                                ' Mark is used only for sorting.
                                getInsertRowInWorksheet(CUInt(i), wsPartBase, True, 1, Nothing, True)
                                For col As Integer = 2 To CInt(iCols)
                                    Dim newCell As Cell = getCell(i, col, wsPartBase, False, Nothing)
                                    Dim newText As String = getCellValue(newCell, workbookPart, True)
                                    If newText <> "" Then
                                        If newText.ToLower.Contains("\g") Or newText.ToLower.Contains("/g") Then
                                            headers(headersExist) = newText.Substring(0, newText.Length - 2)
                                            headersExist += 1
                                            totals(totalsExist) = headers(col - 2) 'total fields are aligned with header fields
                                            totalsExist += 1
                                        Else
                                            headers(col - 2) = newText
                                            headersExist += 1
                                        End If
                                    End If
                                Next
                                myFirstAutoGenRow = i
                            Case Is = "groupheader1", "groupheader2", "groupheader3", "groupheader4", "groupheader5"
                                ' The level is the number in the label, so 'groupheader2' gives 2.
                                ' That level keeps the row, its column-B cell as a format source
                                ' and its text.
                                Dim Gheader As Integer = CInt(trimStringtoNumber(cellText))
                                headersRows(Gheader) = getInsertRowInWorksheet(CUInt(i), wsPartBase, False, 1, Nothing, True) 'target row for the header
                                cellsFromTemplateHead(Gheader) = getCell(i, 2, wsPartBase, False, Nothing)
                                groupHeaderTexts(Gheader) = getCellValue(getCell(i, 2, wsPartBase, False, Nothing), workbookPart, True)
                                myFirstAutoGenRow = i
                                Dim embeddedPars As List(Of String) = getEmbeddedPars(groupHeaderTexts(Gheader))
                                reqFunctions = myAddList(reqFunctions, embeddedPars)
                            Case Is = "grouptotal1", "grouptotal2", "grouptotal3", "grouptotal4", "grouptotal5"
                                ' Total row for a level: the text comes from column B. From column
                                ' C on, each column carries a flag: 'true' means summed and
                                ' 'count' means not summed. The flag index is the sheet column,
                                ' matching the column where the sum is later written.
                                Dim Gtotal As Integer = CInt(trimStringtoNumber(cellText))
                                groupTotalRows(Gtotal) = getInsertRowInWorksheet(CUInt(i), wsPartBase, False, 1, Nothing, True)
                                groupTotalTexts(Gtotal) = getCellValue(getCell(i, 2, wsPartBase, False, Nothing), workbookPart, True)
                                cellsFromTemplate(Gtotal) = getCell(i, 2, wsPartBase, False, Nothing)
                                For col As Integer = 3 To CInt(iCols)
                                    Dim newCell As Cell = getCell(i, col, wsPartBase, False, Nothing)
                                    If Not newCell Is Nothing Then
                                        Dim newText As String = getCellValue(newCell, workbookPart, True)
                                        If newText <> "" Then
                                            If newText.ToLower.Contains("true") Then
                                                GroupTotalCounter(Gtotal, col) = 1
                                            ElseIf newText.ToLower.Contains("count") Then
                                                GroupTotalCounter(Gtotal, col) = 0
                                            End If
                                        End If
                                    End If
                                Next
                                myFirstAutoGenRow = i
                                Dim embeddedPars As List(Of String) = getEmbeddedPars(groupTotalTexts(Gtotal))
                                reqFunctions = myAddList(reqFunctions, embeddedPars)
                            Case Is = "grandtotal"
                                ' Grand total row, read the same way as a group total.
                                ' grandTotalExists becomes True only when some column is marked
                                ' 'true', so a grand total row with text but no summed column
                                ' produces no grand total line.
                                Dim totalCell As Cell = getCell(i, 2, wsPartBase, False, Nothing)
                                grandTotalText = getCellValue(totalCell, workbookPart, True)
                                getInsertRowInWorksheet(CUInt(i), wsPartBase, False, 1, Nothing, True)
                                grandTotalCell = getCell(i, 2, wsPartBase, False, Nothing)
                                For col As Integer = 3 To CInt(iCols)
                                    Dim newCell As Cell = getCell(i, col, wsPartBase, False, Nothing)
                                    If Not newCell Is Nothing Then
                                        Dim newText As String = getCellValue(newCell, workbookPart, True)
                                        If newText <> "" Then
                                            If newText.ToLower.Contains("true") Then
                                                grandTotalCounter(col) = 1
                                                grandTotalExists = True
                                            ElseIf newText.ToLower.Contains("count") Then
                                                grandTotalCounter(col) = 0
                                            End If
                                        End If
                                    End If
                                Next
                                Dim embeddedPars As List(Of String) = getEmbeddedPars(grandTotalText)
                                reqFunctions = myAddList(reqFunctions, embeddedPars)
                                myFirstAutoGenRow = i
                            Case Is = "space"
                                ' Space rows only extend the layout block here.
                                getInsertRowInWorksheet(CUInt(i), wsPartBase, True, 1, Nothing, True)
                                Dim spaceCell As Cell = getCell(i, 2, wsPartBase, True, Nothing)
                                getCellValue(spaceCell, workbookPart, True)
                                myFirstAutoGenRow = i
                            Case Is = "autogen"
                                'we assume no changes here
                            Case Is = "title"
                                myFirstAutoGenRow = i
                                'The title is populated without insertion
                            Case Is = "format"
                                ' Format cells are taken from B to E of the format row.
                                formatNew = getCell(i, 2, wsPartBase, False, Nothing)
                                formatDeleted = getCell(i, 3, wsPartBase, False, Nothing)
                                formatChanged = getCell(i, 4, wsPartBase, False, Nothing)
                                formatBase = getCell(i, 5, wsPartBase, False, Nothing)
                                myFirstAutoGenRow = i
                            Case Else
                                ' The first unlabelled row, normally a data row, is where a custom
                                ' row height is recorded.
                                If templateRowHeight Is Nothing Then
                                    'we have not yet identified the row structure
                                    Dim tStruct As Row = getInsertRowInWorksheet(CUInt(i), wsPartBase, False, 1, Nothing, True)
                                    If tStruct IsNot Nothing AndAlso (tStruct.CustomHeight IsNot Nothing Or tStruct.Height IsNot Nothing) Then
                                        templateRowHeight = tStruct.Height
                                    End If
                                End If
                        End Select
                    End If
                Next
                ' No layout row at all means the sheet is not a formatted template.
                If myFirstAutoGenRow = 0 Then
                    MsgBox("This file is not the correct format. Please review help for this command.")
                    Return False
                End If
                ' Every row after the layout block is reset: values and formulas are cleared, and
                ' each cell is restyled from the UniqueID-row cell in the same column, falling
                ' back to formatBase. This empties the rows of the last export before new lines
                ' are written.
                For i As Integer = myFirstAutoGenRow + 1 To CInt(iPars)
                    Dim newrow As Row = getInsertRowInWorksheet(CUInt(i), wsPartBase, True, CInt(iCols), uniqueIdRow, True)
                    'copy the template format for all cells in that row
                    If Not newrow Is Nothing Then
                        copyCellFormat(formatBase, newrow, ss, True, 1000, cellsOnThisRow, True, True, True, True)
                    End If
                Next
                'get list of functions for filling headers, totals,
                Dim stringtobuild As New List(Of String)
                Dim headerTexts As List(Of String) = tempParList.ToList
                For Each item As String In reqFunctions
                    If Not myContains(headerTexts, item) Then stringtobuild.Add(item)
                Next
                ' fullHeaders lists the requested data columns in order: UniqueID-row names, then
                ' grouping fields, then extra placeholder names. fullHeadersatAutoGen is the same
                ' list with an empty entry first, matching a split row string whose field 0 is the
                ' empty text before its leading '{'. getRepVar can then take a value by the same
                ' index as its name.
                Dim fullHeaders As New List(Of String)
                Dim fullHeadersatAutoGen As New List(Of String)
                fullHeadersatAutoGen.Add(Nothing)
                For i As Integer = 1 To tempParList.GetUpperBound(0)
                    fullHeaders.Add(tempParList(i))
                    fullHeadersatAutoGen.Add(tempParList(i))
                Next
                'add in the "grouper" header columns - headers(i)
                For i As Integer = 0 To headersExist - 1
                    fullHeaders.Add(headers(i))
                    fullHeadersatAutoGen.Add(headers(i))
                    ' sortCols(i) is derived from the position of header i after the UniqueID-row
                    ' names: with names in columns 1 to 5, the first grouping field gets 5 + 0 + 2
                    ' = 7.
                    sortCols(i) = tempParList.GetUpperBound(0) + i + 2
                Next

                For Each toadd As String In stringtobuild
                    If Not myContains(fullHeaders, toadd) Then fullHeaders.Add(toadd)
                    If Not myContains(fullHeadersatAutoGen, toadd) Then fullHeadersatAutoGen.Add(toadd)
                Next
                For i As Integer = 0 To totals.GetUpperBound(0)
                    ' Only grouping fields marked '\g' get a templateFunctionCols entry. With the
                    ' columns above, Level gets 7, and rowVals(7 - 1) is where its value appears
                    ' in each split row.
                    If totals(i) = headers(i) And Not String.IsNullOrWhiteSpace(totals(i)) Then
                        templateFunctionCols(i) = tempParList.GetUpperBound(0) + i + 2
                    End If
                Next

                Dim fullheaders1() As String = fullHeaders.ToArray
                Dim tempParList2() As String = fullHeadersatAutoGen.ToArray

                'Get the data
                Dim dt2 As String(,)
                ' Without extrafamilies, tableParVals collects the values named in fullheaders1
                ' for the chosen categories, with the filter row's text and exiVals passed along.
                If Not fullBuild Then
                    Dim tablPars As List(Of Element) = Nothing
                    Dim tblFilter As String = Nothing
                    dt2 = ImportExportAnything.tableParVals(cats, False, byInstance, False, fullheaders1, False, exiVals,
                                                            False, False, ":", True, filters, False, tablPars, tblFilter,
                                                            fullBuild, False, False, False)
                Else
                    'sort out the room data
                    Dim myMaster As List(Of myMasterRoomFamilies) = New List(Of myMasterRoomFamilies)
                    Dim roomRefs As List(Of Autodesk.Revit.DB.Reference) = Nothing
                    ' Room-based collection: all rooms are gathered and then optionally narrowed
                    ' by the room part of the filter.
                    Dim allRooms As List(Of Element) = roomData.getrooms(MYactiveDoc.doc, True, Nothing, Nothing,
                                                                              False, True, roomRefs, False)
                    Dim rmsfiltered As List(Of Room) = New List(Of Room)
                    'Apply filter
                    If Not String.IsNullOrEmpty(filters) AndAlso filters.ToLower.Contains("room:") Then
                        ' Only a filter containing 'room:' is applied to rooms, with that prefix
                        ' removed case-insensitively; a room is kept when complexRule returns 1.
                        For Each rm As Room In allRooms
                            If complexRule(rm, myReplaceCaseInsensitive(filters, "room:", ""), Nothing) = 1 Then
                                rmsfiltered.Add(rm)
                            End If
                        Next
                    End If
                    'if no room filter is found, use all rooms
                    If rmsfiltered.Count = 0 Then
                        ' An empty result, whether from no room filter or from a filter that no
                        ' room passes, falls back to all rooms.
                        For Each rm As Room In allRooms
                            rmsfiltered.Add(rm)
                        Next
                    End If
                    Dim sortedrooms As New SortedList(Of String, Room)
                    For Each rm As Room In rmsfiltered
                        ' Keys combine room number and element id so two rooms with the same
                        ' number do not collide in SortedList.Add; ordering is by string, so '10'
                        ' sorts before '2'.
                        sortedrooms.Add(rm.Number & "{" & rm.Id.ToString, rm)
                    Next
                    Dim roomFams As SortedList(Of Room, String(,)) = roomData.getRoomFamilies(sortedrooms, filters, fullheaders1,
                                                                                              True, True, cats, myMaster)
                    'calculate the size of the master datatable
                    Dim rmct As Integer = 0
                    ' Sizing pass: rmct sums the row counts of all room tables and colCt keeps the
                    ' largest column upper bound. Tables of 3 and 2 rows give rmct = 5, so the
                    ' array has rows 0 to 5 and the last row stays empty. Both variables are then
                    ' reused as loop counters.
                    Dim colCt As Integer = 0
                    For Each dt As String(,) In roomFams.Values
                        rmct += 1 + dt.GetUpperBound(0)
                        colCt = System.Math.Max(dt.GetUpperBound(1), colCt)
                    Next
                    Dim masterdt(rmct, colCt) As String
                    Dim rowCT As Integer = 0
                    Dim colcount As Integer = 0
                    ' Copies the room tables one under another into masterdt, in roomFams order.
                    For Each dt As String(,) In roomFams.Values
                        Dim dtrowMax As Integer = dt.GetUpperBound(0)
                        For rmct = 0 To dtrowMax
                            colcount = 0
                            Dim dtcolmax As Integer = dt.GetUpperBound(1)
                            For colCt = 0 To dtcolmax
                                masterdt(rowCT, colcount) = dt(rmct, colCt)
                                colcount += 1
                            Next
                            rowCT += 1
                        Next
                    Next
                    dt2 = masterdt
                End If

                ' dt2 is passed through swapVBItems and then sorted on the grouping columns, which
                ' puts rows of the same group next to each other; the header and total logic below
                ' depends on that ordering.
                If dt2 Is Nothing Then Return False
                dt2 = swapVBItems(dt2, False, True)
                Dim dt3 As String(,) = sortMyArray(dt2, sortCols, Nothing, False, True)
                If dt3 Is Nothing Then Return False
                ' Each sorted row becomes one string that starts with '{'. Nothing becomes an
                ' empty field, and trailing separators are trimmed. Example: {D-101, Nothing, 3,
                ' Nothing} becomes '{D-101{{3'. Because of the leading '{', splitting gives an
                ' empty field 0, so rowVals(j) holds the value of sheet column j.
                Dim allrows(dt3.GetUpperBound(0)) As String
                For row As Integer = 0 To dt3.GetUpperBound(0)
                    Dim str As String = totStringSep
                    For col As Integer = 0 To dt3.GetUpperBound(1)
                        If Not dt3(row, col) Is Nothing Then
                            str &= dt3(row, col).Trim & totStringSep
                        Else
                            str &= totStringSep
                        End If
                    Next
                    allrows(row) = trimEnd(str, totStringSep)
                Next
                ' tblPars(i) holds the grouping key of level i + 1 for the previous row. The key
                ' is that level's field followed by all outer fields, each ending in ':'. With
                ' Level = L1 and Mark = M2, the keys are 'L1:' and 'M2:L1:'. A change in an outer
                ' field therefore also changes every inner key and closes the inner groups.
                Dim tblPars() As String = New String(6) {}
                Dim progress As ProgressForm = Utils.progressBar(dt3.GetUpperBound(0), "Generating headers and totals for formatted Excel file", True)
                Dim newRows As String = ""
                Dim rowVals() As String = Nothing
                ' One pass per sorted row plus a final pass for the grand total; on that final
                ' pass rowVals still holds the last data row.
                For parnum As Integer = 0 To dt3.GetUpperBound(0) + 1 ' add in one row for grand total
                    progress.pBar.PerformStep()
                    DoEvents()
                    progress.label.Text = "Processing item " & parnum & " of " & dt3.GetUpperBound(0) + 1
                    Dim tempstr$ = "", tempheader As String = ""
                    If parnum < dt3.GetUpperBound(0) + 1 Then
                        rowVals = allrows(parnum).Split(totStringSep)
                        ' A row that splits into fewer than three parts, that is a single field,
                        ' is skipped entirely: it is neither counted nor written.
                        If rowVals.GetUpperBound(0) < 2 Then Continue For
                    End If

                    ' First row: open a header for every level that has header text, fill its
                    ' placeholders from this row and record the starting keys.
                    If parnum = 0 Then 'Add in headers first at row 1
                        Dim Checkheader As Boolean = False
                        If totalsExist > 0 Then
                            For i As Integer = 0 To totalsExist - 1
                                If Not groupHeaderTexts(i + 1) Is Nothing Then
                                    Dim headerText As String = groupHeaderTexts(i + 1)
                                    If Checkheader Then
                                        tempheader &= newlinesep
                                    End If
                                    ' Generated lines put a label such as AutoGengroupheader1 in
                                    ' the first field; the restyling pass at the end finds them by
                                    ' that label.
                                    tempheader &= "AutoGengroupheader" & (i + 1) & totStringSep &
                                                  getRepVar(headerText, tempParList2, allrows(parnum), totStringSep, 0)
                                    Checkheader = True
                                End If
                            Next
                        End If
                        For i As Integer = 0 To templateFunctionCols.GetUpperBound(0)
                            If templateFunctionCols(i) <> 0 Then
                                tblPars(i) = rowVals(templateFunctionCols(i) - 1) & ":"
                                For j As Integer = 0 To i - 1
                                    tblPars(i) &= rowVals(templateFunctionCols(j) - 1) & ":"
                                Next
                            End If
                        Next
                    ElseIf parnum = allrows.GetUpperBound(0) + 1 Then ' grand total
                        ' Final pass: close every open group from the innermost level outwards,
                        ' using the last row for placeholders and the counts gathered so far, then
                        ' emit the grand total.
                        Dim Gtotal As String = ""
                        If totalsExist > 0 Then
                            Gtotal = newlinesep
                            For i As Integer = totalsExist - 1 To 0 Step -1
                                ' A total line holds the label, the text, then one field per
                                ' column from 3 to iCols, so the sum for sheet column j lands in
                                ' column j when written. Each level's sums and count are reset
                                ' once written.
                                Gtotal &= "AutoGengrouptotal" & i + 1 & totStringSep &
                                          getRepVar(groupTotalTexts(i + 1), tempParList2, allrows(parnum - 1),
                                                    totStringSep, grandTotalCount(i + 1)) & totStringSep
                                grandTotalCount(i + 1) = 0
                                For j As Integer = 3 To CInt(iCols)
                                    If GroupTotalCounter(i + 1, j) <> 0 Then
                                        Gtotal &= GroupTotals(i + 1, j).ToString & totStringSep
                                        GroupTotals(i + 1, j) = 0
                                    Else
                                        Gtotal &= totStringSep
                                    End If
                                Next
                                tempstr &= trimEnd(Gtotal, totStringSep) & newlinesep
                                Gtotal = ""
                            Next
                            tempstr &= trimEnd(Gtotal, totStringSep) & newlinesep
                        End If

                        ' Grand total line in the same layout, with %count% taken from
                        ' grandTotalCount(0).
                        If grandTotalExists Then
                            Gtotal = "AutoGengrandtotal" & totStringSep & getRepVar(grandTotalText, tempParList2, allrows(parnum - 1), totStringSep, grandTotalCount(0)) & totStringSep
                            For j As Integer = 3 To CInt(iCols)
                                If grandTotalCounter(j) <> 0 Then
                                    Gtotal &= grandTotals(j).ToString & totStringSep
                                    grandTotals(j) = 0
                                    grandTotalCount(0) = 0
                                Else
                                    Gtotal &= totStringSep
                                End If
                            Next
                            tempstr &= trimEnd(Gtotal, totStringSep) & newlinesep
                            Gtotal = ""
                        End If
                    Else
                        'check for changes in the pars
                        Dim statementsToAdd(totalsExist) As String
                        ' Other rows: rebuild the keys for this row the same way as for the first
                        ' row.
                        For i As Integer = 0 To templateFunctionCols.GetUpperBound(0)
                            If templateFunctionCols(i) <> 0 Then
                                statementsToAdd(i) = rowVals(templateFunctionCols(i) - 1) & ":"
                                For j As Integer = 0 To i - 1
                                    statementsToAdd(i) &= rowVals(templateFunctionCols(j) - 1) & ":"
                                Next
                            End If
                        Next
                        Dim qadded As Boolean = False
                        ' For every level whose key changed, totals are closed from the innermost
                        ' level outwards. They use the previous row's values and the counts
                        ' reached before this row is added. Example: when Level moves from L1 to
                        ' L2, both the Mark total and the Level total are emitted, Mark first.
                        For i As Integer = totalsExist - 1 To 0 Step -1
                            Dim Gtotal As String = ""
                            If Not tblPars(i) = statementsToAdd(i) Then
                                Gtotal &= "AutoGengrouptotal" & i + 1 & totStringSep &
                                          getRepVar(groupTotalTexts(i + 1), tempParList2, allrows(parnum - 1),
                                                    totStringSep, grandTotalCount(i + 1)) & totStringSep
                                grandTotalCount(i + 1) = 0
                                For j As Integer = 3 To CInt(iCols)
                                    If GroupTotalCounter(i + 1, j) <> 0 Then
                                        Gtotal &= GroupTotals(i + 1, j).ToString & totStringSep
                                        GroupTotals(i + 1, j) = 0
                                    Else
                                        Gtotal &= totStringSep
                                    End If
                                Next
                                If qadded Then tempstr &= newlinesep
                                qadded = True
                                tempstr &= trimEnd(Gtotal, totStringSep)
                            End If
                        Next
                        ' The total lines are framed by line breaks so they sit on their own rows
                        ' before the next header.
                        If qadded Then tempstr = newlinesep & tempstr & newlinesep
                        Dim qheaderneeded As Boolean = False
                        ' For each changed level that has header text, a header is opened,
                        ' outermost first, and filled from the current row. The stored keys are
                        ' then updated.
                        For i As Integer = 0 To totalsExist
                            If Not tblPars(i) = statementsToAdd(i) Then
                                If Not (statementsToAdd(i) = "") AndAlso Not groupHeaderTexts(i + 1) Is Nothing Then
                                    Dim headerText As String = groupHeaderTexts(i + 1)
                                    If qheaderneeded Then tempheader &= newlinesep
                                    tempheader &= "AutoGengroupheader" & i + 1 & totStringSep &
                                                  getRepVar(headerText, tempParList2, allrows(parnum), totStringSep, 0)
                                    qheaderneeded = True
                                End If
                                tblPars(i) = statementsToAdd(i)
                            End If
                        Next
                        If qheaderneeded Then
                            tempheader = newlinesep & tempheader
                        End If
                    End If
                    'Add up the totals
                    Dim count% = 0
                    ' Counting happens after headers and totals are emitted, so the current row
                    ' belongs to the group just opened. With a 'count' column, each row adds its
                    ' count value to the grand count and to every level's count; otherwise it adds
                    ' 1.
                    Dim tcount% = 1
                    If myContains(tempParList, "count", count) Then tcount = CInt(rowVals(count + 1))
                    grandTotalCount(0) += tcount
                    ' Columns flagged in a level's total are summed. Text that IsNumeric rejects
                    ' is first passed through trimStringtoNumber. A value that still cannot be
                    ' converted, or a field missing from a short row, is skipped by the empty
                    ' Catch.
                    For i As Integer = 0 To totalsExist
                        grandTotalCount(i + 1) += tcount
                        For j As Integer = 0 To CInt(iCols)
                            If GroupTotalCounter(i + 1, j) <> 0 Then
                                Try
                                    If IsNumeric(rowVals(j)) Then
                                        GroupTotals(i + 1, j) += CDbl(rowVals(j))
                                    Else
                                        GroupTotals(i + 1, j) += CDbl(trimStringtoNumber(rowVals(j)))
                                    End If
                                Catch ex As Exception
                                End Try
                            End If
                        Next
                    Next
                    ' The same summing for the grand total columns.
                    For i As Integer = 0 To CInt(iCols)
                        If grandTotalCounter(i) <> 0 Then
                            Try
                                If IsNumeric(rowVals(i)) Then
                                    grandTotals(i) += CDbl(rowVals(i))
                                Else
                                    grandTotals(i) += CDbl(trimStringtoNumber(rowVals(i)))
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                    ' Line order per pass: closing totals, then new headers, then the data line
                    ' itself, each starting with CRLF.
                    If tempstr <> "" Then
                        newRows &= tempstr
                    End If
                    If tempheader <> "" Then
                        newRows &= tempheader
                    End If
                    If parnum < allrows.GetUpperBound(0) + 1 Then
                        ' The data line drops its leading '{' so its first field, the identifier,
                        ' goes to column A.
                        Dim tempnoFunctionStr As String = allrows(parnum).TrimStart(vbLf)
                        tempnoFunctionStr = newlinesep & tempnoFunctionStr.TrimStart(totStringSep)
                        newRows &= tempnoFunctionStr
                    End If
                    ' When Utils.Abort is raised it is reset, the progress form is closed and the
                    ' export stops with the file unchanged.
                    If Utils.Abort Then
                        Utils.Abort = False
                        progress.Dispose()
                        Return False
                    End If
                Next
                Dim maxrow As Integer = myFirstAutoGenRow
                ' Second pass over the lines; Trim removes the CRLF that opens the text, so the
                ' first line is not blank.
                Dim itemStrings() As String = newRows.Trim.Split({newlinesep}, StringSplitOptions.None)
                progress.pBar.Value = 0
                progress.Text = "Clearing cells in Excel file"
                progress.pBar.Maximum = itemStrings.GetUpperBound(0)
                Dim listrowsToProc As New List(Of myStringAndCount)
                Dim posOfCount As Integer = 0
                Dim hasCountCol As Boolean = myContains(tempParList, "count", posOfCount)
                For parnum As Integer = 0 To itemStrings.GetUpperBound(0)
                    progress.pBar.PerformStep()
                    progress.label.Text = "Processing item " & parnum & " of " & itemStrings.GetUpperBound(0)
                    DoEvents()
                    ' Generated lines, which start with 'auto' in any case, and empty lines are
                    ' kept as they are and marked with count -1.
                    If itemStrings(parnum).ToLower.IndexOf("auto") = 0 Or String.IsNullOrEmpty(itemStrings(parnum)) Then
                        listrowsToProc.Add(New myStringAndCount(itemStrings(parnum), -1, ""))
                        Continue For
                    End If

                    ' A data line is split into its first field, kept apart as Filterstr, and
                    ' fields 1 to lastpar - 1, which are joined with trailing separators. Quotes
                    ' are stripped and values passed through swapVBItems before
                    ' myStringAndCount.addValue stores them with the line's count.
                    Dim rowPars() As String = itemStrings(parnum).Split(totStringSep)
                    Dim outstr$ = "", Filterstr$ = ""
                    For i As Integer = 0 To rowPars.GetUpperBound(0)
                        If i = 0 Then
                            Filterstr = swapVBItems(stripQuote(rowPars(i)).Trim, True, True).Replace("#row#",
                                                                                                     (maxrow + 1).ToString)
                        ElseIf i >= lastpar Then
                            Exit For
                        Else
                            outstr &= swapVBItems(stripQuote(rowPars(i)).Trim, True, True).Replace("#row#",
                                                                                                  (maxrow + 1).ToString) &
                                      totStringSep
                        End If
                    Next
                    ' Without a count column, each line counts as 1.
                    Dim dispCount As Integer = If(hasCountCol, CInt(rowPars(posOfCount)), 1)
                    myStringAndCount.addValue(outstr, dispCount, Filterstr, listrowsToProc)
                    If Utils.Abort Then
                        Utils.Abort = False
                        progress.Dispose()
                        Return False
                    End If
                Next
                ' When a count column exists, each data line's field at posOfCount - 1 is
                ' overwritten with the count held in listrowsToProc.
                If hasCountCol Then
                    Dim OutputValues As New List(Of String)
                    For Each row As myStringAndCount In listrowsToProc
                        Dim outrow As String = ""
                        ' The first field is put back in front; lines with Count -1 are copied
                        ' unchanged.
                        If Not String.IsNullOrWhiteSpace(row.firstVal) Then
                            outrow &= row.firstVal & totStringSep
                        End If
                        If row.Count >= 0 Then
                            Dim tsplitStr() As String = row.Str.Split(totStringSep)
                            tsplitStr(posOfCount - 1) = CStr(row.Count)
                            outrow &= arrayToString(tsplitStr, totStringSep, False)
                            OutputValues.Add(outrow)
                        Else
                            OutputValues.Add(row.Str)
                        End If
                    Next
                    itemStrings = OutputValues.ToArray
                End If
                ' Each line goes to the next sheet row, starting just below the layout block.
                ' Fields 0 to lastpar - 1 land in columns A onward, so a total line puts its label
                ' in A, its text in B and the sum for column j in column j.
                For rowIdx As Integer = 0 To itemStrings.GetUpperBound(0)
                    progress.pBar.PerformStep()
                    progress.label.Text = "Processing item " & rowIdx & " of " & itemStrings.GetUpperBound(0)
                    DoEvents()
                    Dim thisrow As String() = itemStrings(rowIdx).Split(totStringSep)
                    For i As Integer = 0 To thisrow.GetUpperBound(0)
                        If i >= lastpar Then
                            Exit For
                        End If
                        Dim outstr As String = swapVBItems(stripQuote(thisrow(i)).Trim, True, True).Replace("#row#",
                                                                                                          (maxrow + 1).
                                                                                                          ToString)
                        Dim newCell As Cell = getCell(maxrow + 1, i + 1, wsPartBase, True, uniqueIdRow)
                        setCellValue(outstr, newCell, True)
                    Next
                    ' maxrow tracks the last written row; deleted elements are appended after it
                    ' later.
                    maxrow += 1

                    If Utils.Abort Then
                        Utils.Abort = False
                        progress.Dispose()
                        Return False
                    End If
                Next

                ' Saving before updateFormula and the row recount lets both see the rows just
                ' written; numrowsncols(0) then bounds the row searches below.
                wsPartBase.Worksheet.Save()
                workbookPart.Workbook.Save()
                updateFormula(workbookPart)
                numrowsncols = getRowsandColumns(wsPartBase, True)
                'Color changes to Excel
                If qrevisions Then
                    ' Highlighting compares the new data with the sheet's previous values by the
                    ' identifier in the first field; both grids go through swapVBItems with the
                    ' same flags first.
                    progress.pBar.Value = progress.pBar.Minimum
                    progress.Text = "Highlighting changes in Excel file"
                    progress.pBar.Maximum = dt3.GetUpperBound(0)
                    dt3 = swapVBItems(dt3, True, True)
                    exiVals = swapVBItems(exiVals, True, True)
                    For i As Integer = 0 To dt3.GetUpperBound(0)
                        progress.pBar.PerformStep()
                        progress.label.Text = "Processing item " & i & " of " & dt3.GetUpperBound(0)
                        DoEvents()
                        'find row number in exivals
                        Dim existingItem As Boolean = False
                        Dim rowtochk As Integer = 0
                        ' Linear search for the identifier among the old rows; the first match
                        ' wins.
                        For j As Integer = 0 To exiVals.GetUpperBound(0)
                            If dt3(i, 0) = exiVals(j, 0) Then
                                existingItem = True
                                rowtochk = j
                                Exit For
                            End If
                        Next

                        ' A new element: its row is found by scanning column A, styled with the
                        ' 'new' format on columns 1 to lastpar, and stamped with today's date when
                        ' a RevisionDate column exists.
                        If existingItem = False Then
                            'find the new row and set its style and revision date
                            For j As Integer = 1 To CInt(numrowsncols(0))
                                Dim testCell As Cell = getCell(j, 1, wsPartBase, True, Nothing)
                                If getCellValue(testCell, workbookPart, True) = dt3(i, 0) Then
                                    ' fullClearFrom is tempParList.Count, that is lastpar + 1, so
                                    ' columns 1 to lastpar get the merged fill while columns
                                    ' beyond are reset to style 0 and emptied.
                                    copyCellFormat(formatNew, getInsertRowInWorksheet(CUInt(j), wsPartBase, True, 1,
                                                                                      uniqueIdRow, True),
                                                   ss, False,
                                                   CUInt(tempParList.Count), Nothing, True, False, False, False)
                                    If hasRevisionsField Then
                                        'Add page revision date
                                        Dim revCell As Cell = getCell(j, Revision2Col, wsPartBase, True, Nothing)
                                        ' The date is the text before the first space of today's
                                        ' date-time string, which drops the time part.
                                        setCellValue(Left(CStr(DateTime.Today), DateTime.Today.ToString.IndexOf(" ")),
                                                     revCell, True)
                                    End If
                                    Exit For
                                End If
                            Next
                        Else
                            ' Existing element: fields 0 to lastpar - 1 are compared as text,
                            ' ignoring new values that are formulas. A field past the shorter grid
                            ' counts as changed, and a changed numeric value sets qnumericadded.
                            Dim qchanged As Boolean = False
                            Dim toCount As Integer = System.Math.Min(dt3.GetUpperBound(1), exiVals.GetUpperBound(1))
                            Dim qnumericadded As Boolean = False
                            For chk As Integer = 0 To lastpar - 1
                                If chk <= toCount Then
                                    If dt3(i, chk) <> exiVals(rowtochk, chk) AndAlso Not dt3(i, chk).Contains("=") Then
                                        qchanged = True
                                        If IsNumeric(dt3(i, chk)) Then
                                            qnumericadded = True
                                        End If
                                    End If
                                Else
                                    qchanged = True
                                End If
                            Next
                            If qchanged Then
                                For j As Integer = 1 To CInt(numrowsncols(0))
                                    Dim testCell As Cell = getCell(j, 1, wsPartBase, True, Nothing)
                                    If getCellValue(testCell, workbookPart, True) = dt3(i, 0) Then
                                        ' Cells are then flagged using areEqual, which treats '2'
                                        ' and '2.00' as equal, so a row can pass the text check
                                        ' above while no single cell gets the changed format.
                                        ' Formula cells are flagged only when some numeric value
                                        ' in the row changed, carrying that change through to
                                        ' them.
                                        For chk As Integer = 1 To lastpar - 1
                                            If chk <= toCount AndAlso Not areEqual(dt3(i, chk), exiVals(rowtochk, chk)) Then
                                                If dt3(i, chk).Contains("=") Then
                                                    If qnumericadded Then
                                                        'we propagate the change
                                                        copyCellFormat(getCell(j, chk + 1, wsPartBase, True, uniqueIdRow),
                                                                       formatChanged, ss, True, False, False, False)
                                                    End If
                                                Else
                                                    copyCellFormat(getCell(j, chk + 1, wsPartBase, True, uniqueIdRow),
                                                                   formatChanged, ss, True, False, False, False)
                                                End If

                                                If hasRevisionsField Then
                                                    'Add page revision date
                                                    Dim revCell As Cell = getCell(j, Revision2Col, wsPartBase, True, uniqueIdRow)
                                                    setCellValue(Left(CStr(DateTime.Today), DateTime.Today.ToString.IndexOf(" ")),
                                                                 revCell, True)
                                                End If
                                            End If
                                        Next
                                        Exit For
                                    End If
                                Next
                            End If
                        End If

                        If Utils.Abort Then
                            Utils.Abort = False
                            progress.Dispose()
                            Return False
                        End If
                    Next

                    progress.pBar.Value = progress.pBar.Minimum
                    progress.Text = "Checking for deleted elements"
                    progress.pBar.Maximum = exiVals.GetUpperBound(0)
                    ' Deleted elements: each old row whose identifier is not among the new data is
                    ' copied from the original sheet to the end of the new one. It is styled with
                    ' the 'deleted' format and stamped with the date and ' : Deleted'. Layout rows
                    ' and blank first cells jump straight to nst.
                    For j As Integer = 0 To exiVals.GetUpperBound(0)
                        progress.pBar.PerformStep()
                        progress.label.Text = "Processing item " & j & " of " & exiVals.GetUpperBound(0)
                        DoEvents()
                        Dim existingItem As Boolean = False
                        For k As Integer = 0 To dt3.GetUpperBound(0)
                            For l As Integer = 0 To ExcelHeaders.GetUpperBound(0)
                                ' The layout check sits inside the loop over new rows but does not
                                ' depend on k, so a layout row jumps on the first pass; Contains
                                ' also catches generated labels such as AutoGengrouptotal1, which
                                ' include 'total'.
                                If exiVals(j, 0).ToLower.Contains(ExcelHeaders(l)) Or exiVals(j, 0).Length = 0 Then
                                    GoTo nst
                                End If
                            Next
                            If exiVals(j, 0) = dt3(k, 0) Then
                                existingItem = True
                                Exit For
                            End If
                        Next
                        If existingItem = False Then
                            'the element was deleted: copy its row to the end and set the revision date
                            maxrow += 1
                            Dim id As Long = CLng(maxrow)
                            For i As Integer = 1 To CInt(numrowsncols(0))
                                ' The row is looked up in wsPart, the original sheet, because the
                                ' data rows of the copy were cleared.
                                Dim testCell As Cell = getCell(i, 1, wsPart, True, Nothing)
                                If getCellValue(testCell, workbookPart, True) = exiVals(j, 0) Then
                                    Dim newrow As Row = copyInsertRowtoWorksheetEnd(getInsertRowInWorksheet(CUInt(i), wsPart, True, 1, Nothing, True),
                                                                                    wsPartBase, CUInt(id))
                                    copyCellFormat(formatDeleted, newrow, ss, False, 1000, Nothing, True, True, True, True)
                                    If hasRevisionsField Then
                                        Dim revCell As Cell = getCell(CInt(newrow.RowIndex.Value), Revision2Col, wsPartBase,
                                                                      True, uniqueIdRow)
                                        setCellValue(Left(CStr(DateTime.Today), DateTime.Today.ToString.IndexOf(" ")) & " : Deleted",
                                                     revCell, True)
                                    End If
                                    Exit For
                                End If
                            Next
                        End If
nst:
                        If Utils.Abort Then
                            Utils.Abort = False
                            progress.Dispose()
                            Return False
                        End If
                    Next
                End If
                'set up the project reference
                If newFile Then
                    ' D1 of the new sheet gets the current project path, so the next export with
                    ' this project does not ask again.
                    Dim pathCell As Cell = getCell(1, 4, wsPartBase, True, Nothing)
                    setCellValue(MYactiveDoc.doc.PathName, pathCell, True)
                End If
                progress.pBar.Value = progress.pBar.Minimum
                progress.Text = "Reformatting excel file group headers and totals"
                progress.pBar.Maximum = CInt(numrowsncols(0))
                ' Generated rows are recognised by their column-A label and restyled from the
                ' template cell of the matching layout row. The level is the label's last
                ' character, so 'autogengrouptotal2' uses cellsFromTemplate(2). Rows that fail,
                ' such as one with a blank column A, are skipped by the empty Catch.
                For i As Integer = myFirstAutoGenRow + 1 To CInt(numrowsncols(0))
                    progress.pBar.PerformStep()
                    progress.label.Text = "Processing item " & i & " of " & numrowsncols(0)
                    DoEvents()
                    Try
                        Dim testCell As Cell = getCell(i, 1, wsPartBase, False, Nothing)
                        Dim temp As String = getCellValue(testCell, workbookPart, True).ToLower
                        If temp = "autogengrandtotal" Then
                            copyCellFormat(grandTotalCell,
                                           getInsertRowInWorksheet(CUInt(i), wsPartBase, False, 1, uniqueIdRow, True), ss, False,
                                           CUInt(tempParList.Count), Nothing, True, True, True, True)
                        ElseIf temp.Contains("autogengroupheader") Then
                            Dim Gheader As Integer = CInt(Right(temp, 1))
                            copyCellFormat(cellsFromTemplateHead(Gheader),
                                           getInsertRowInWorksheet(CUInt(i), wsPartBase, False, 1, uniqueIdRow, True), ss, False,
                                           CUInt(tempParList.Count), Nothing, True, True, True, True)
                        ElseIf temp.Contains("autogengrouptotal") Then
                            Dim Gtotal As Integer = CInt(Right(temp, 1))
                            copyCellFormat(cellsFromTemplate(Gtotal),
                                           getInsertRowInWorksheet(CUInt(i), wsPartBase, False, 1, uniqueIdRow, True), ss, False,
                                           CUInt(tempParList.Count), Nothing, True, True, True, True)
                        End If
                    Catch ex As Exception
                    End Try
                    If Utils.Abort Then
                        Utils.Abort = False
                        progress.Dispose()
                        Return False
                    End If
                Next

                Try
                    progress.Dispose()
                Catch ex As Exception
                End Try
            End Using
            ' The spreadsheet Using has closed, so memoryStream holds the saved package when its
            ' bytes overwrite outFile; the file is then opened in Excel.
            File.WriteAllBytes(outFile, memoryStream.ToArray)
        End Using

        ExcelOpen(outFile, False, False)
        Return True
    End Function

    ''' <summary>
    ''' Returns one past the last row, up to lastRow, whose column-A cell has non-blank text; gaps
    ''' do not matter. Example: text in rows 1 to 3 and 5 with lastRow 10 gives 6, and no text at
    ''' all gives 1.
    ''' </summary>
    Public Shared Function nextLineofExcel(ByRef wspart As WorksheetPart, lastRow As Integer) As Integer
        Dim lastLine As Long = 0
        For i As Integer = 1 To lastRow
            Dim newCell As Cell = getCell(i, 1, wspart, False, Nothing)
            If Not newCell Is Nothing AndAlso Not String.IsNullOrWhiteSpace(newCell.InnerText) Then
                lastLine = i    'get the last row with real data
            End If
        Next
        Return CInt(lastLine + 1)
    End Function

    ''' <summary>
    ''' Puts a new empty Row before aboveThisRow in its SheetData with the same RowIndex; no other
    ''' row is renumbered here. Returns Nothing.
    ''' </summary>
    Public Shared Function insertRow(aboveThisRow As Row)
        Dim newRow = New Row()
        newRow.RowIndex = aboveThisRow.RowIndex
        CType(aboveThisRow.Parent, SheetData).InsertBefore(newRow, aboveThisRow)
        Return Nothing
    End Function

    ''' <summary>
    ''' Inserts rowToCopy itself, not a clone, before aboveThisRow inside rowToCopy's own SheetData.
    ''' Returns Nothing.
    ''' </summary>
    Public Shared Function copyRow(ByVal rowToCopy As Row, ByVal aboveThisRow As Row)
        CType(rowToCopy.Parent, SheetData).InsertBefore(rowToCopy, aboveThisRow)
        Return Nothing
    End Function

    ''' <summary>
    ''' Appends a deep clone of the row after the last row of its SheetData, numbered one higher, so
    ''' a last row index of 40 gives 41. Returns Nothing.
    ''' </summary>
    Public Shared Function copyRowToEnd(ByVal rowToCopy As Row)
        Dim sd As SheetData = CType(rowToCopy.Parent, SheetData)
        Dim newrow As Row = CType(rowToCopy.Clone(), Row)
        newrow.RowIndex = CUInt(sd.Descendants(Of Row).Last.RowIndex.Value + 1L)
        sd.Append(newrow)
        Return Nothing
    End Function

    ''' <summary>
    ''' Gives baseCell a style index from mergeCellFormatsNew, built from baseCell's own format and
    ''' styleCell's format, with the four flags passed straight through. Returns Nothing, which the
    ''' Boolean result reads as False.
    ''' </summary>
    Public Shared Function copyCellFormat(ByVal baseCell As Cell, ByVal styleCell As Cell, ByRef ss As Stylesheet,
                                          Optional mrgfill As Boolean = False, Optional mrgnum As Boolean = False,
                                          Optional mrgAlignment As Boolean = False,
                                          Optional mrgFont As Boolean = False) As Boolean
        baseCell.StyleIndex = mergeCellFormatsNew(getCEllFormat(baseCell, ss), getCEllFormat(styleCell, ss), ss, mrgfill,
                                                  mrgnum, mrgAlignment, mrgFont)
        Return Nothing
    End Function

    ''' <summary>
    ''' Restyles every existing cell of a row. A column before fullClearFrom gets a format merged
    ''' from the cell's own format and a reference: the formatCells entry at index column - 1 when
    ''' given and not Nothing, otherwise fromCell. clearContent also removes the value and formula.
    ''' From fullClearFrom on, cells get style 0 and lose their value. Example: fullClearFrom 6
    ''' restyles A to E and resets F onward.
    ''' </summary>
    Public Shared Function copyCellFormat(ByVal fromCell As Cell, ByVal torange As Row, ByRef ss As Stylesheet,
                                          Optional ByVal clearContent As Boolean = False,
                                          Optional fullClearFrom As UInt32 = 1000,
                                          Optional ByVal formatCells As List(Of Cell) = Nothing,
                                          Optional mrgfill As Boolean = False, Optional mrgnum As Boolean = False,
                                          Optional mrgAlignment As Boolean = False,
                                          Optional mrgFont As Boolean = False) As Boolean
        For Each cell As Cell In torange.Descendants(Of Cell)()
            Dim columnPos As UInt32 = CUInt(getColumnNameAsInteger(getColumnName(cell)))
            If columnPos < fullClearFrom Then
                If formatCells Is Nothing Then
                    cell.StyleIndex = mergeCellFormatsNew(getCEllFormat(cell, ss), getCEllFormat(fromCell, ss), ss,
                                                          mrgfill, mrgnum, mrgAlignment, mrgFont)
                    'Remove the cell value
                    If clearContent Then
                        cell.CellValue = Nothing
                        cell.CellFormula = Nothing
                    End If
                Else
                    Dim refCell As CellFormat = Nothing
                    If Not formatCells.Item(CInt(columnPos - 1)) Is Nothing Then
                        refCell = getCEllFormat(formatCells.Item(CInt(columnPos - 1)), ss)
                    Else
                        refCell = getCEllFormat(fromCell, ss)
                    End If
                    cell.StyleIndex = mergeCellFormatsNew(getCEllFormat(cell, ss), refCell, ss, mrgfill, mrgnum,
                                                          mrgAlignment, mrgFont)
                    'Remove the cell value
                    If clearContent Then
                        cell.CellValue = Nothing
                        cell.CellFormula = Nothing
                    End If
                End If
            Else
                cell.StyleIndex = 0UI
                cell.CellValue = Nothing
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Equal when the texts match, where VB's = also treats Nothing and empty text as equal, or
    ''' when both are numeric with the same Double value: '2' and '2.0' are equal, 'abc' and 'ABC'
    ''' are not. AndAlso keeps CDbl from running on non-numeric text.
    ''' </summary>
    Public Shared Function areEqual(s1 As String,
                                    s2 As String) As Boolean
        If s1 = s2 Then
            areEqual = True
        ElseIf (IsNumeric(s1) And IsNumeric(s2)) AndAlso CDbl(s1) = CDbl(s2) Then
            areEqual = True
        Else
            areEqual = False
        End If
    End Function

    ''' <summary>
    ''' Checks that each 1-based column number in sortcol, minus one, lies within pars. Example:
    ''' with a pars upper bound of 4, a sortcol entry of 7 gives 6 &gt; 4, so a message names row
    ''' lineName and column 6 and False is returned. An entry of 0 always passes.
    ''' </summary>
    Public Shared Function areValidCols(sortcol As Integer(),
                                        pars As String(),
                                        grpType As String,
                                        lineName As String) As Boolean
        For i As Integer = 0 To sortcol.GetUpperBound(0)
            If sortcol(i) - 1 > pars.GetUpperBound(0) Then   'want to see if this is a column, not a field
                MsgBox("You are trying to " & grpType & " a column that has no parameter assignment." & vbLf &
                       "Move or delete the value in Row " & wrap(lineName, False, False, ",") & ", Column: " & (sortcol(i) - 1).
                       ToString)
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' The same check over one row of a flag grid: a column index i flagged 1 but beyond the end of
    ''' pars fails and is reported as column i - 1.
    ''' </summary>
    Public Shared Function areValidTotalCols(row As Integer,
                                              sortcol As Integer(,),
                                              pars As String(),
                                              grpType As String,
                                              lineName As String) As Boolean
        'handles the total section of the code
        For i As Integer = 0 To sortcol.GetUpperBound(1)
            If sortcol(row, i) = 1 And i > pars.GetUpperBound(0) Then   'want to see if this is a column, not a field
                MsgBox("You are trying to " & grpType & " a column that has no parameter assignment." & vbLf &
                       "Move or delete the value in Row " & wrap(lineName, False, False, ",") & ", Column: " & (i - 1).ToString)
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' One-dimensional form of the same flag check.
    ''' </summary>
    Public Shared Function areValidTotalCols(sortcol As Integer(),
                                              pars As String(),
                                              grpType As String,
                                              lineName As String) As Boolean
        'handles the total section of the code
        For i As Integer = 0 To sortcol.GetUpperBound(0)
            If sortcol(i) = 1 And i > pars.GetUpperBound(0) Then   'want to see if this is a column, not a field
                MsgBox("You are trying to " & grpType & " a column that has no parameter assignment." & vbLf &
                       "Move or delete the value in Row " & wrap(lineName, False, False, ",") & ", Column: " & (i - 1).ToString)
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Validates that every %name% token in the given texts names a reported parameter. Tokens are
    ''' collected between pairs of '%' into six slots, trimmed of '%' and compared
    ''' case-insensitively with pars, with 'count' always accepted. Example: 'Total for %Level% -
    ''' %count%' passes when pars contains 'level'. Nothing entries are skipped; the first unknown
    ''' name shows a message and returns False.
    ''' </summary>
    Public Shared Function chkRepVar(chkstrs As String(), pars As String()) As Boolean
        For i As Integer = 0 To chkstrs.GetUpperBound(0)
            Dim chkstr As String
            If Not chkstrs(i) Is Nothing Then
                chkstr = chkstrs(i)
            Else
                Continue For
            End If
            If chkstr.Contains("%") Then
                Dim currentindex = -1
                Dim currentclose = 0
                Dim c As Integer = 0
                Dim replStr(5) As String
                For j As Integer = 0 To chkstr.Count - 1
                    If chkstr(j) = "%" Then
                        If currentindex = -1 Then
                            currentindex = j
                        Else
                            currentclose = j
                            ' Mid is 1-based, so starting at currentindex + 1 takes the token with
                            ' both '%' signs: in 'a%Lv%', positions 1 and 4 give Mid(s, 2, 4) =
                            ' '%Lv%'.
                            replStr(c) = Mid(chkstr, currentindex + 1, currentclose - currentindex + 1)
                            currentindex = -1
                            currentclose = 0
                            c += 1
                        End If
                    End If
                Next

                Dim k As Integer = 0
                Do While Not replStr(k) Is Nothing
                    replStr(k) = replStr(k).Trim("%"c)
                    If replStr(k).ToLower = "count" Then
                        k += 1
                        Continue Do
                    End If
                    For c = 0 To pars.GetUpperBound(0)
                        If Not pars(c) Is Nothing Then
                            If replStr(k).ToLower = pars(c).ToLower Then
                                k += 1
                                GoTo nxtrep
                            End If
                        End If
                    Next
                    MsgBox("Replacement parameter definition " & wrap(replStr(k), False, False, ",") & " in " & vbLf &
                           chkstr & vbLf & "is not a used / reported parameter. Please correct.")
                    Return False
' nxtrep sits at the end of the Do body, so a match moves straight on to the next token.
nxtrep:
                Loop
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Returns the distinct names between pairs of '%', without the signs and in first-seen order,
    ''' or Nothing when the text has no '%'. Example: '%Level% of %Mark% %Level%' gives {Level,
    ''' Mark}; a final unpaired '%' is ignored.
    ''' </summary>
    Public Shared Function getEmbeddedPars(str As String) As List(Of String)
        'given a string, return a list of parameters to replace
        If Not str.Contains("%") Then Return Nothing
        Dim outztr As New List(Of String)
        Dim currentindex = 0
        Dim openpos = -1
        Dim closepos = 0
        For i As Integer = 0 To str.Count - 1
            If str(i) = "%" Then
                If openpos = -1 Then
                    openpos = i
                Else
                    closepos = i
                    Dim testshar As String = str.Substring(openpos + 1, closepos - openpos - 1)
                    If Not outztr.Contains(testshar) Then
                        outztr.Add(testshar)
                    End If

                    openpos = -1
                    closepos = 0
                    currentindex += 1
                End If
            End If
        Next
        Return outztr
    End Function

    ''' <summary>
    ''' Fills %name% tokens in str. Each token is matched case-insensitively against pars, and the
    ''' value at the same index of vals split by valsSplitChar replaces every occurrence; %count%
    ''' takes countVal. Example: 'Total for %Level% - Count %count%' with pars {Nothing, UniqueID,
    ''' Level}, vals '{D-1{L1' and countVal 4 gives 'Total for L1 - Count 4'. Unmatched tokens stay
    ''' in the text.
    ''' </summary>
    Public Shared Function getRepVar(str As String, pars As String(), vals As String, valsSplitChar As String, Optional countVal As Integer = 0) As String
        'Given a string, a pars list with values, a list of original values, get the replacement values and return the updated string
        If str Is Nothing Then
            Return ""
        End If
        If Not str.Contains("%") Then
            Return str
        End If
        Dim currentindex = -1
        Dim currentclose = 0
        Dim c As Integer = 0
        Dim replStr(5) As String
        For j As Integer = 0 To str.Count - 1
            If str(j) = "%" Then
                If currentindex = -1 Then
                    currentindex = j
                Else
                    currentclose = j
                    ' Tokens keep their '%' signs here, so Replace removes the signs together with
                    ' the name.
                    replStr(c) = Mid(str, currentindex + 1, currentclose - currentindex + 1)
                    currentindex = -1
                    currentclose = 0
                    c += 1
                End If
            End If
        Next
        Dim k As Integer = 0
        Dim valstoRep() As String = vals.Split(valsSplitChar)
        Do While Not replStr(k) Is Nothing
            Dim existingitem As String = trimEnd(replStr(k).TrimStart("%"c), "%").ToLower
            If replStr(k).ToLower = "%count%" Then
                str = str.Replace(replStr(k), countVal.ToString)
                k += 1
                Continue Do
            End If
            For c = 0 To pars.GetUpperBound(0)
                If Not pars(c) Is Nothing Then
                    If existingitem = pars(c).ToLower Then
                        ' A missing value at that index throws; the failure is logged and the
                        ' search goes on with the remaining names.
                        Try
                            str = str.Replace(replStr(k), valstoRep(c))
                        Catch ex As Exception
                            writelog("replacing failure in getRepVar " & ex.StackTrace, "", False, False, False, False, False, False)
                            Continue For
                        End Try

                        Exit For
                    End If
                End If
            Next
            k += 1
        Loop
        Return str
    End Function

    ''' <summary>
    ''' Returns the .NET type of the first element type in the document whose class name equals
    ''' typeName, or Nothing.
    ''' </summary>
    Private Function getMyType(typeName As String) As System.Type
        Dim existingRuleType As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).WhereElementIsElementType().
                ToElements()
        If existingRuleType.Count = 0 Then
            Return Nothing
        Else
            For Each item In existingRuleType
                Dim testtype As System.Type = item.GetType
                If testtype.Name.Equals(typeName) Then Return testtype
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Looks for an element type named fType, ignoring case, whose family is named fName, and
    ''' returns the first such FamilySymbol or Nothing.
    ''' </summary>
    Private Function getFamilyType(fName As String, fType As String, Optional fCat As String = "") As FamilySymbol
        Dim existingRuleType As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).WhereElementIsElementType().
                ToElements()
        If existingRuleType.Count = 0 Then
            Return Nothing
        Else
            For Each item In existingRuleType
                If item.Name.ToLower.Equals(fType.ToLower) Then
                    Dim thisType As FamilySymbol = item
                    If thisType.Family.Name.ToLower.Equals(fName.ToLower) Then
                        Return thisType
                    End If
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Exact, case-sensitive match against each '/'-separated piece of tickedCats.
    ''' </summary>
    Private Function checkedItem(str As String) As Boolean
        For Each item In tickedCats.Split("/"c)
            If str.Equals(item) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Returns the first element type whose name matches typeName with quotes stripped, ignoring
    ''' case; when eleType is not 'NA', the element's .NET class name must also equal it, for
    ''' example 'WallType'.
    ''' </summary>
    Public Shared Function getElementTypebyName(typeName As String, Optional eleType As String = "NA") As ElementType
        Dim existingRuleType As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).WhereElementIsElementType().
                ToElements()
        If existingRuleType.Count = 0 Then
            Return Nothing
        Else
            For Each item In existingRuleType
                If item.Name.ToLower.Equals(stripQuote(typeName).ToLower) AndAlso (item.GetType.Name = eleType Or
                        eleType = "NA") Then
                    Return item
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Evaluates arithmetic over parameters. A text that is itself a parameter name, or that has no
    ''' operator, returns that parameter's value. Otherwise operators apply strictly left to right
    ''' with no precedence, and each parenthesis opens a new level (slots 0 to 4). Example: '2+3*4'
    ''' gives (2+3)*4 = 20, while '2+(3*4)' gives 14. Any exception shows a message and returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function complexMath(ele As Element, multi As String) As String
        Try
            'Evaluate math function
            '1. Get parameter value from first character / string to next operator.
            '2. on any operator, swap parameter for value to left of operator
            '3. encounter left ( increase valuecalculated depth level (to a max of 4 levels)
            '4. encounter right ), transfer & calculate, reduce depth level by 1.
            If chkParExists(ele, multi) Then
                Return getSetParValMulti(ele, multi, "NotSet", False, Nothing, False, Nothing, False, False, Nothing, False, 2, Nothing, False)
            End If
            Dim ops As Char() = {"("c, ")"c, "+"c, "-"c, "*"c, "/"c}
            Dim qops As Boolean = False
            For i = 0 To ops.GetUpperBound(0)
                If multi.Contains(ops(i)) Then
                    qops = True
                    Exit For
                End If
            Next
            If Not qops Then
                Return getSetParValMulti(ele, multi, "NotSet", False, Nothing, False, Nothing, False, False, Nothing, False, 2, Nothing, False)
            End If
            Dim currentItem As String = ""
            Dim currentDepth As Integer = 0
            Dim cellValue As Double = 0.0
            Dim currentValue(4) As Double
            Dim currentValueFull(4) As Boolean
            Dim qValueFull As Boolean = True
            Dim segsOp(4) As String
            For i = 0 To multi.Length - 1
                Dim thisChar As Char = multi(i)
                If ops.Contains(thisChar) Then
                    Select Case thisChar
                        Case "("c
                            currentDepth += 1
                            cellValue = -1
                        Case ")"c
                            'Calculate this segment and mark the currentDepth-1 as full and ready to calculate
                            If Not String.IsNullOrWhiteSpace(currentItem) Then
                                cellValue = CDbl(getValue(ele, currentItem))
                                currentItem = ""
                            End If
                            ' Closing a bracket folds the inner result into the outer level with
                            ' the operator pending there; an outer level with no pending operator
                            ' simply takes the inner value.
                            currentValue(currentDepth) = smallmath(currentValue(currentDepth), segsOp(currentDepth),
                                                                   cellValue)
                            segsOp(currentDepth) = ""
                            cellValue = currentValue(currentDepth)
                            currentValueFull(currentDepth) = False
                            currentDepth -= 1

                            currentValue(currentDepth) = smallmath(currentValue(currentDepth), segsOp(currentDepth),
                                                                   cellValue)
                            currentValueFull(currentDepth) = True
                            qValueFull = False
                        Case "*"c, "+"c, "-"c, "/"c
                            ' The first operand at a level seeds its value; later operands are
                            ' combined with the pending operator. qValueFull is False right after
                            ' a ')', so the bracket result is not applied twice.
                            If Not currentValueFull(currentDepth) Then
                                cellValue = CDbl(getValue(ele, currentItem))
                                currentItem = ""
                                currentValue(currentDepth) = cellValue
                                currentValueFull(currentDepth) = True
                            Else
                                If qValueFull Then
                                    If Not String.IsNullOrWhiteSpace(currentItem) Then
                                        cellValue = CDbl(getValue(ele, currentItem))
                                        currentItem = ""
                                    End If
                                    currentValue(currentDepth) = smallmath(currentValue(currentDepth),
                                                                           segsOp(currentDepth), cellValue)
                                End If
                            End If
                            segsOp(currentDepth) = thisChar
                    End Select
                Else
                    currentItem &= thisChar
                    qValueFull = True
                End If
            Next
            ' The last operand after the loop is applied the same way.
            If Not currentValueFull(currentDepth) Then
                cellValue = CDbl(getValue(ele, currentItem))
                currentValue(currentDepth) = cellValue
                currentValueFull(currentDepth) = True
            Else
                If qValueFull Then
                    If Not String.IsNullOrWhiteSpace(currentItem) Then
                        cellValue = CDbl(getValue(ele, currentItem))
                        currentItem = ""
                    End If
                    currentValue(currentDepth) = smallmath(currentValue(currentDepth), segsOp(currentDepth),
                                                           cellValue)
                End If
            End If
            Return currentValue(0).ToString
        Catch e As Exception
            MsgBox(e.Message & e.StackTrace)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Applies one operator. Any other operator, including an empty or unset one, returns val2,
    ''' which lets a bracket result pass through to an outer level that has no pending operator.
    ''' Division by zero follows Double rules.
    ''' </summary>
    Public Shared Function smallmath(val1 As Double, curOp As String, val2 As Double) As Double
        Select Case curOp
            Case Is = "+"
                Return val1 + val2
            Case Is = "-"
                Return val1 - val2
            Case Is = "*"
                Return val1 * val2
            Case Is = "/"
                Return val1 / val2
        End Select
        Return val2
    End Function

    ''' <summary>
    ''' Numeric text is returned as it is; anything else is looked up as a parameter, and a blank
    ''' value becomes Nothing.
    ''' </summary>
    Public Shared Function getValue(ele As Element, item As String) As String
        If IsNumeric(item) Then Return item
        Dim evalPar As String = getSetParValMulti(ele, item, "NotSet", False, Nothing, False, Nothing, False, False, Nothing, False, 2, Nothing, False)
        If String.IsNullOrWhiteSpace(evalPar) Then Return Nothing
        Return evalPar
    End Function

    ''' <summary>
    ''' Evaluates a filter made of conditions 'left\op\right' joined by &amp; (and) and | (or), with
    ''' parentheses up to four levels. A blank filter passes with 1, and a filter without &amp; | (
    ''' ) is a single condition. There is no precedence: 'A | B &amp; C' means (A or B) and C. A
    ''' condition returning -1 aborts with -1; otherwise the result is 1 when level 0 ends non-zero,
    ''' else 0.
    ''' </summary>
    Public Shared Function complexRule(ele As myFam, multi As String, pars As List(Of String),
                                       rm As Room) As Integer
        'Evaluate logic functions
        '1. Read elements in string until operation. Encountering ( increases depth level (to a max of 4 levels).
        '   Encounter ), transfer & calculate (apply any AND or OR operation). reduce depth.
        If String.IsNullOrWhiteSpace(multi) Then Return 1
        Dim brac As Char() = {"("c, ")"c, "&"c, "|"c}
        Dim qMulti As Boolean = False
        For i = 0 To brac.GetUpperBound(0)
            If multi.Contains(brac(i)) Then
                qMulti = True
                Exit For
            End If
        Next
        If Not qMulti Then Return conditionCheck(ele, multi, pars, rm, "\")
        Dim inQuotes As Boolean = False 'negate
        ' First pass: the pieces between operators outside double quotes are each run through
        ' conditionCheck into result.
        Dim rulearray As New List(Of String)
        Dim thisstring As String = ""
        'break up into a string of
        For i = 0 To multi.Length - 1
            Dim thisChar As Char = multi(i)
            If mymatchchars(thisChar, brac) And inQuotes = False Then
                rulearray.Add(thisstring)
                thisstring = ""
            ElseIf thisChar.Equals(""""c) Then
                inQuotes = Not inQuotes
            Else
                thisstring &= thisChar
            End If
        Next
        rulearray.Add(thisstring)
        Dim depthtable() As String = rulearray.ToArray
        'once we have the table we can process the formulate results
        Dim result(depthtable.GetUpperBound(0)) As Boolean
        For i = 0 To depthtable.GetUpperBound(0)
            If Not String.IsNullOrWhiteSpace(depthtable(i)) Then 'we might be terminal
                result(i) = (conditionCheck(ele, depthtable(i), pars, rm, "\") <> 0) ' to convert to zero 1 integer and then to boolean
            Else
                result(i) = False
            End If
        Next
        Dim segment As String = ""
        Dim currentDepth As Integer = 0
        Dim currentResult As Integer = -1
        Dim segsResult(4) As Integer
        For i = 0 To segsResult.GetUpperBound(0)
            segsResult(i) = -1
        Next
        Dim segsOp(4) As String
        inQuotes = False
        ' Second pass walks the text again, collecting characters into segment; double quotes
        ' toggle inQuotes and stay in the segment, so & | ( ) inside quotes are literal.
        For i = 0 To multi.Length - 1
            Dim thisChar As Char = multi(i)
            If brac.Contains(thisChar) And inQuotes = False Then
                Select Case thisChar
                    Case "'"c
                    Case "("c
                        currentDepth += 1
                        currentResult = -1
                    ' ')' evaluates the pending segment, combines it at the inner level, then
                    ' folds that level's result into the outer one. Example: 'A & (B | C)' keeps A
                    ' at level 0 with AND pending, computes B or C at level 1, then gives A and (B
                    ' or C).
                    Case ")"c
                        'Calculate this segment and mark the currentDepth-1 as full and ready to calculate
                        If Not String.IsNullOrWhiteSpace(segment) Then
                            currentResult = conditionCheck(ele, segment, pars, rm, "\")
                            If currentResult = -1 Then Return -1
                            segment = ""
                        End If
                        segsResult(currentDepth) = smallCheck(segsResult(currentDepth), segsOp(currentDepth),
                                                              currentResult)
                        segsOp(currentDepth) = ""
                        currentResult = segsResult(currentDepth)
                        segsResult(currentDepth) = -1
                        currentDepth -= 1
                        segsResult(currentDepth) = smallCheck(segsResult(currentDepth), segsOp(currentDepth),
                                                              currentResult)
                    ' Each & or | first evaluates the pending segment and combines it with the
                    ' operator seen before, then records itself as the next pending operator.
                    Case "&"c
                        If Not String.IsNullOrWhiteSpace(segment) Then
                            currentResult = conditionCheck(ele, segment, pars, rm, "\")
                            If currentResult = -1 Then Return -1
                            segment = ""
                        End If
                        segsResult(currentDepth) = smallCheck(segsResult(currentDepth), segsOp(currentDepth),
                                                              currentResult)
                        segsOp(currentDepth) = "AND"
                    Case "|"c
                        If Not String.IsNullOrWhiteSpace(segment) Then
                            currentResult = conditionCheck(ele, segment, pars, rm, "\")
                            If currentResult = -1 Then Return -1
                            segment = ""
                        End If
                        segsResult(currentDepth) = smallCheck(segsResult(currentDepth), segsOp(currentDepth),
                                                              currentResult)
                        segsOp(currentDepth) = "OR"
                End Select
            Else
                If thisChar.Equals(""""c) Then inQuotes = Not inQuotes
                segment &= thisChar
            End If
        Next
        ' The text after the last operator is evaluated and combined here.
        If Not String.IsNullOrWhiteSpace(segment) Then
            'to catch the last item after the while state is up
            If Not String.IsNullOrWhiteSpace(segment) Then
                currentResult = conditionCheck(ele, segment, pars, rm, "\")
                If currentResult = -1 Then Return -1
                segment = ""
            End If
            segsResult(currentDepth) = smallCheck(segsResult(currentDepth), segsOp(currentDepth),
                                                  currentResult)
        End If
        ' A level 0 still at -1, meaning nothing was combined there, also reads as 1.
        Return If(segsResult(0) <> 0, 1, 0)
    End Function

    ''' <summary>
    ''' Element form of the same evaluator. It differs in how the first pass rebuilds quoted text.
    ''' It also returns level 0's value as it stands, so a caller can receive 1, 0, or -1, either
    ''' for a malformed condition or for a level that was never set.
    ''' </summary>
    Public Shared Function complexRule(ele As Element, multi As String, Optional rm As Room = Nothing) As Integer 'result is true or false
        'Evaluate logic functions
        '1. Read elements in string until operation. Encountering ( increases depth level (to a max of 4 levels).
        '   Encounter ), transfer & calculate (apply any AND or OR operation). reduce depth.
        If String.IsNullOrWhiteSpace(multi) Then Return 1
        Dim brac As Char() = {"("c, ")"c, "&"c, "|"c}
        Dim qMulti As Boolean = False
        For i = 0 To brac.GetUpperBound(0)
            If multi.Contains(brac(i)) Then
                qMulti = True
                Exit For
            End If
        Next
        If Not qMulti Then Return conditionCheck(ele, multi, "\", rm)
        Dim inQuotes As Boolean = False 'negate
        Dim rulearray As New List(Of String)
        Dim quoteStart As Integer = -1
        Dim thisstring As String = ""
        'break up into a string of
        For i = 0 To multi.Length - 1
            Dim thisChar As Char = multi(i)
            If mymatchchars(thisChar, brac) And inQuotes = False Then
                rulearray.Add(thisstring)
                thisstring = ""
            ElseIf thisChar.Equals(""""c) Then
                If inQuotes Then
                    'adjust for the fact, that there could be a (strled) & to the end (or start)
                    If quoteStart <> -1 Then thisstring = thisstring.Insert(quoteStart, """")
                    thisstring &= """"
                    quoteStart = -1
                Else
                    quoteStart = thisstring.Length
                End If
                inQuotes = Not inQuotes
            Else
                thisstring &= thisChar
            End If
        Next
        If inQuotes Then 'only true if the character is last in the string, or it means that the string is not terminated. Add to the front
            thisstring = """" & thisstring & """"
        End If
        rulearray.Add(thisstring)
        Dim depthtable() As String = rulearray.ToArray
        'once we have the table we can process the formulate results
        Dim result(depthtable.GetUpperBound(0)) As Boolean
        For i = 0 To depthtable.GetUpperBound(0)
            If Not String.IsNullOrWhiteSpace(depthtable(i)) Then 'we might be terminal
                result(i) = (conditionCheck(ele, depthtable(i), "\", rm) <> 0) ' to convert to zero 1 integer and then to boolean
            Else
                result(i) = False
            End If
        Next
        Dim segment As String = ""
        Dim currentDepth As Integer = 0
        Dim currentResult As Integer = -1
        Dim segsResult(4) As Integer
        For i = 0 To segsResult.GetUpperBound(0)
            segsResult(i) = -1
        Next
        Dim segsOp(4) As String
        inQuotes = False
        For i = 0 To multi.Length - 1
            Dim thisChar As Char = multi(i)
            If brac.Contains(thisChar) And inQuotes = False Then
                Select Case thisChar
                    Case "'"c
                    Case "("c
                        currentDepth += 1
                        currentResult = -1
                    Case ")"c
                        'Calculate this segment and mark the currentDepth-1 as full and ready to calculate
                        If Not String.IsNullOrWhiteSpace(segment) Then
                            Debug.Print(" ----")
                            Debug.Print(GetSetParVal(ele, "Description", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False))
                            Debug.Print(GetSetParVal(ele, "Count", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False))
                            currentResult = conditionCheck(ele, segment, "\", rm)
                            Debug.Print("Formula: " & segment & ", Result: " & currentResult)
                            If currentResult = -1 Then Return -1
                            segment = ""
                        End If
                        segsResult(currentDepth) = smallCheck(segsResult(currentDepth), segsOp(currentDepth),
                                                              currentResult)
                        segsOp(currentDepth) = ""
                        currentResult = segsResult(currentDepth)
                        segsResult(currentDepth) = -1
                        currentDepth -= 1
                        segsResult(currentDepth) = smallCheck(segsResult(currentDepth), segsOp(currentDepth),
                                                              currentResult)
                    Case "&"c
                        If Not String.IsNullOrWhiteSpace(segment) Then
                            currentResult = conditionCheck(ele, segment, "\", rm)
                            If currentResult = -1 Then Return -1
                            segment = ""
                        End If
                        segsResult(currentDepth) = smallCheck(segsResult(currentDepth), segsOp(currentDepth),
                                                              currentResult)
                        segsOp(currentDepth) = "AND"
                    Case "|"c
                        If Not String.IsNullOrWhiteSpace(segment) Then
                            currentResult = conditionCheck(ele, segment, "\", rm)
                            If currentResult = -1 Then Return -1
                            segment = ""
                        End If
                        segsResult(currentDepth) = smallCheck(segsResult(currentDepth), segsOp(currentDepth),
                                                              currentResult)
                        segsOp(currentDepth) = "OR"
                End Select
            Else
                If thisChar.Equals(""""c) Then inQuotes = Not inQuotes
                segment &= thisChar
            End If
        Next
        If Not String.IsNullOrWhiteSpace(segment) Then
            'to catch the last item after the while state is up
            If Not String.IsNullOrWhiteSpace(segment) Then
                currentResult = conditionCheck(ele, segment, "\", rm)
                If currentResult = -1 Then Return -1
                segment = ""
            End If
            segsResult(currentDepth) = smallCheck(segsResult(currentDepth), segsOp(currentDepth),
                                                  currentResult)
        End If
        Return segsResult(0)
    End Function

    ''' <summary>
    ''' Combines a running result with the next one. -1 means nothing yet, so the new value is
    ''' taken. OR gives 1 when either is 1; AND gives 1 only when both are. Any other operator, such
    ''' as the empty one left after a ')', keeps the current result. Example: smallCheck(0, 'OR', 1)
    ''' = 1 and smallCheck(1, 'AND', 0) = 0.
    ''' </summary>
    Public Shared Function smallCheck(result As Integer, curOp As String, thisresult As Integer) As Integer
        If result = -1 Then
            result = thisresult
        Else
            If curOp = "OR" Then
                If thisresult = 1 Or result = 1 Then
                    result = 1
                Else
                    result = 0
                End If
            ElseIf curOp = "AND" Then
                If thisresult = 1 And result = 1 Then
                    result = 1
                Else
                    result = 0
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Evaluates one condition 'left\op\right' for a myFam element, returning 1 or 0, or -1 when
    ''' the rule does not split into exactly three parts. Blank rules pass with 1. A side in quotes,
    ''' numeric or 'null' is a literal with its quotes removed. Any other side is looked up as a
    ''' parameter, and a blank lookup makes the condition fail with 0.
    ''' </summary>
    Public Shared Function conditionCheck(ele As myFam, rule As String, pars As List(Of String),
                                           rm As Room, Optional ruleSplitChar As String = "\") _
            As Integer
        If String.IsNullOrWhiteSpace(rule) Then Return 1

        rule = SamplesEncoding.StripUnicodeQuotes(rule)
        Dim ruleArray() As String = rule.Split(CChar(ruleSplitChar))

        For i As Integer = 0 To ruleArray.GetUpperBound(0)
            ruleArray(i) = ruleArray(i).Trim
        Next
        ' Example: 'Mark \ begins with \ "D-1"' splits into three trimmed parts; a rule with its
        ' operator missing splits into two and is rejected.
        If ruleArray.GetUpperBound(0) <> 2 Then
            MsgBox("Incorrectly formatted Rule: " & rule)
            Return -1
        End If

        If ruleArray(0).Contains("""") Or IsNumeric(ruleArray(0)) Or ruleArray(0).ToLower = "null" Then
            ruleArray(0) = stripQuote(ruleArray(0))
        Else
            ruleArray(0) = getSetParValMulti(ele, ruleArray(0), pars, rm, False)
            If String.IsNullOrWhiteSpace(ruleArray(0)) Then Return 0
        End If
        'if the param does not exist this will be set to 0
        If ruleArray(2).Contains("""") Or IsNumeric(ruleArray(2)) Or ruleArray(2).ToLower = "null" _
                Or ruleArray(2).ToLower = """null""" Then
            ruleArray(2) = stripQuote(ruleArray(2))
        Else
            ruleArray(2) = getSetParValMulti(ele, ruleArray(2), pars, rm, False)
            If String.IsNullOrWhiteSpace(ruleArray(2)) Then Return 0
        End If

        If ele Is Nothing Then Return 0
        ' The operator is lowercased before matching, so 'Equals' and 'EQUALS' both work. Both
        ' sides compare as Doubles when numeric, and 'null' equals a blank other side. Otherwise
        ' the texts are compared with VB's string operators.
        Select Case ruleArray(1).ToLower
            Case Is = "equals", "=", "=="
                If IsNumeric(ruleArray(0)) And IsNumeric(ruleArray(2)) = True Then
                    If CDbl(ruleArray(0)) = CDbl(ruleArray(2)) Then Return 1
                    Return 0
                ElseIf ruleArray(2).ToLower = "null" Then
                    If String.IsNullOrWhiteSpace(ruleArray(0)) Then Return 1
                    Return 0
                ElseIf ruleArray(0).ToLower = "null" Then
                    If String.IsNullOrWhiteSpace(ruleArray(2)) Then Return 1
                    Return 0
                Else
                    If ruleArray(0) = ruleArray(2) Then Return 1
                    Return 0
                End If
            Case Is = "does not equal", "!=", "<>"
                If IsNumeric(ruleArray(0)) And IsNumeric(ruleArray(2)) = True Then
                    If CDbl(ruleArray(0)) <> CDbl(ruleArray(2)) Then Return 1
                    Return 0
                ElseIf ruleArray(2).ToLower = "null" Then
                    If Not (String.IsNullOrWhiteSpace(ruleArray(0))) Then Return 1
                    Return 0
                ElseIf ruleArray(0).ToLower = "null" Then
                    If Not (String.IsNullOrWhiteSpace(ruleArray(2))) Then Return 1
                    Return 0
                Else
                    If Not (ruleArray(0) = ruleArray(2)) Then Return 1
                    Return 0
                End If
            Case Is = "greater than", ">"
                If IsNumeric(ruleArray(0)) And IsNumeric(ruleArray(2)) = True Then
                    If CDbl(ruleArray(0)) > CDbl(ruleArray(2)) Then Return 1
                    Return 0
                End If
                If ruleArray(0) > ruleArray(2) Then Return 1
                Return 0
            Case Is = "less than", "<"
                If IsNumeric(ruleArray(0)) And IsNumeric(ruleArray(2)) = True Then
                    If CDbl(ruleArray(0)) < CDbl(ruleArray(2)) Then Return 1
                    Return 0
                End If
                If ruleArray(0) < ruleArray(2) Then Return 1
                Return 0
            Case Is = "greater than or equal", ">="
                If IsNumeric(ruleArray(0)) And IsNumeric(ruleArray(2)) = True Then
                    If CDbl(ruleArray(0)) >= CDbl(ruleArray(2)) Then Return 1
                    Return 0
                End If
                If ruleArray(0) >= ruleArray(2) Then Return 1
                Return 0
            Case Is = "less than or equal", "<="
                If IsNumeric(ruleArray(0)) And IsNumeric(ruleArray(2)) = True Then
                    If CDbl(ruleArray(0)) <= CDbl(ruleArray(2)) Then Return 1
                    Return 0
                End If
                If ruleArray(0) <= ruleArray(2) Then Return 1
                Return 0
            Case Is = "contains", "*"
                If ruleArray(0).ToLower.Contains(ruleArray(2).ToLower) Then Return 1
                Return 0
            Case Is = "contains exact", "*E", "*e"
                If ruleArray(0).Contains(ruleArray(2)) Then Return 1
                Return 0
            Case Is = "does not contain", "!*"
                If Not ruleArray(0).ToLower.Contains(ruleArray(2).ToLower) Then Return 1
                Return 0
            Case Is = "does not contain exact", "!*E", "!*e"
                If Not ruleArray(0).Contains(ruleArray(2)) Then Return 1
                Return 0
            Case Is = "begins with", "^"
                ' Like treats the right side as a pattern, so '?', '#' and '[' inside it act as
                ' wildcards; a begins-with value of 'D-1' becomes the pattern 'D-1*'.
                If ruleArray(0).ToLower Like ruleArray(2).ToLower & "*" Then Return 1
                Return 0
            Case Is = "begins with exact", "^E", "^e"
                If ruleArray(0) Like ruleArray(2) & "*" Then Return 1
                Return 0
            Case Is = "ends with", "$"
                If ruleArray(0).ToLower Like "*" & ruleArray(2).ToLower Then Return 1
                Return 0
            Case Is = "ends with exact", "$E", "$e"
                If ruleArray(0) Like "*" & ruleArray(2) Then Return 1
                Return 0
            Case Is = "does not begin with", "!^"
                If ruleArray(0).ToLower Like ruleArray(2).ToLower & "*" Then Return 0
                Return 1
            Case Is = "does not begin with exact", "!^E", "!^e"
                If ruleArray(0) Like ruleArray(2) & "*" Then Return 0
                Return 1
            Case Is = "does not end with", "!$"
                If ruleArray(0).ToLower Like "*" & ruleArray(2).ToLower Then Return 0
                Return 1
            Case Is = "does not end with exact", "!$E", "!$e"
                If ruleArray(0) Like "*" & ruleArray(2) Then Return 0
                Return 1
            Case Else
                MsgBox("Unknown comparison operator.")
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Element form. Parameter lookups pass the room along. A blank lookup is not rejected early,
    ''' so the equality and 'null' checks handle Nothing values directly.
    ''' </summary>
    Public Shared Function conditionCheck(ele As Element, rule As String, Optional ruleSplitChar As String = "\",
                                           Optional rm As Room = Nothing) _
            As Integer
        If String.IsNullOrWhiteSpace(rule) Then Return 1

        rule = SamplesEncoding.StripUnicodeQuotes(rule)
        Dim ruleArray() As String = rule.Split(CChar(ruleSplitChar))

        For i As Integer = 0 To ruleArray.GetUpperBound(0)
            ruleArray(i) = ruleArray(i).Trim
        Next
        If ruleArray.GetUpperBound(0) <> 2 Then
            MsgBox("Incorrectly formatted Rule: " & rule)
            Return -1
        End If

        If ruleArray(0).Contains("""") Or IsNumeric(ruleArray(0)) Or ruleArray(0).ToLower = "null" Then
            ruleArray(0) = stripQuote(ruleArray(0))
        Else
            ruleArray(0) = getSetParValMulti(ele, ruleArray(0), "NotSet", False, Nothing, False, Nothing, False, True, rm, False, 2, Nothing, False)
        End If

        If ruleArray(2).Contains("""") Or IsNumeric(ruleArray(2)) Or ruleArray(2).ToLower = "null" Then
            ruleArray(2) = stripQuote(ruleArray(2))
        Else
            ruleArray(2) = getSetParValMulti(ele, ruleArray(2), "NotSet", False, Nothing, False, Nothing, False, True, rm, False, 2, Nothing, False)
        End If

        If ele Is Nothing Then Return 0
        Select Case ruleArray(1).ToLower
            Case Is = "equals", "=", "=="
                If IsNumeric(ruleArray(0)) And IsNumeric(ruleArray(2)) = True Then
                    If CDbl(ruleArray(0)) = CDbl(ruleArray(2)) Then Return 1
                    Return 0
                ElseIf ruleArray(2) Is Nothing OrElse ruleArray(2).ToLower = "null" Then
                    If String.IsNullOrWhiteSpace(ruleArray(0)) Then Return 1
                    Return 0
                ElseIf ruleArray(0) Is Nothing OrElse ruleArray(0).ToLower = "null" Then
                    If String.IsNullOrWhiteSpace(ruleArray(2)) Then Return 1
                    Return 0
                Else
                    If ruleArray(0) = ruleArray(2) Then Return 1
                    Return 0
                End If
            Case Is = "does not equal", "!=", "<>"
                If IsNumeric(ruleArray(0)) And IsNumeric(ruleArray(2)) = True Then
                    If CDbl(ruleArray(0)) <> CDbl(ruleArray(2)) Then Return 1
                    Return 0
                ElseIf ruleArray(2) Is Nothing OrElse ruleArray(2).ToLower = "null" Then
                    If Not (String.IsNullOrWhiteSpace(ruleArray(0))) Then Return 1
                    Return 0
                ElseIf ruleArray(0) Is Nothing OrElse ruleArray(0).ToLower = "null" Then
                    If Not (String.IsNullOrWhiteSpace(ruleArray(2))) Then Return 1
                    Return 0
                Else
                    If Not (ruleArray(0) = ruleArray(2)) Then Return 1
                    Return 0
                End If
            Case Is = "greater than", ">"
                If IsNumeric(ruleArray(0)) And IsNumeric(ruleArray(2)) = True Then
                    If CDbl(ruleArray(0)) > CDbl(ruleArray(2)) Then Return 1
                    Return 0
                Else
                    ' When either side is not numeric, the values returned by findFirstNum are
                    ' compared as Doubles, and findLastNum decides a tie. If either side yields no
                    ' number, the texts are compared directly, so 'B' > 'A' gives 1.
                    Dim num1 As String = findFirstNum(ruleArray(0), 1)
                    Dim num2 As String = findFirstNum(ruleArray(2), 1)
                    If num1 Is Nothing Or num2 Is Nothing Then
                        If ruleArray(0) > ruleArray(2) Then Return 1
                        Return 0
                    End If
                    Dim num11 As Double = CDbl(num1)
                    Dim num22 As Double = CDbl(num2)
                    If num11 > num22 Then Return 1
                    If num11 < num22 Then Return 0
                    If num11 = num22 Then
                        num1 = findLastNum(ruleArray(0), 1, False)
                        num2 = findLastNum(ruleArray(2), 1, False)
                        If num1 Is Nothing Or num2 Is Nothing Then Return 0
                        num11 = CDbl(num1)
                        num22 = CDbl(num2)
                        If num11 > num22 Then Return 1
                        Return 0
                    End If
                    Return 0
                End If
            Case Is = "less than", "<"
                If IsNumeric(ruleArray(0)) And IsNumeric(ruleArray(2)) = True Then
                    If CDbl(ruleArray(0)) < CDbl(ruleArray(2)) Then Return 1
                    Return 0
                Else
                    Dim num1 As String = findFirstNum(ruleArray(0), 1)
                    Dim num2 As String = findFirstNum(ruleArray(2), 1)
                    If num1 Is Nothing Or num2 Is Nothing Then
                        If ruleArray(0) < ruleArray(2) Then Return 1
                        Return 0
                    End If
                    Dim num11 As Double = CDbl(num1)
                    Dim num22 As Double = CDbl(num2)
                    If num11 < num22 Then Return 1
                    If num11 > num22 Then Return 0
                    If num11 = num22 Then
                        num1 = findLastNum(ruleArray(0), 1, False)
                        num2 = findLastNum(ruleArray(2), 1, False)
                        If num1 Is Nothing Or num2 Is Nothing Then Return 0
                        num11 = CDbl(num1)
                        num22 = CDbl(num2)
                        If num11 < num22 Then Return 1
                        Return 0
                    End If
                    Return 0
                End If
            Case Is = "greater than or equal", ">="
                If IsNumeric(ruleArray(0)) And IsNumeric(ruleArray(2)) = True Then
                    If CDbl(ruleArray(0)) >= CDbl(ruleArray(2)) Then Return 1
                    Return 0
                Else
                    Dim num1 As String = findFirstNum(ruleArray(0), 1)
                    Dim num2 As String = findFirstNum(ruleArray(2), 1)
                    If num1 Is Nothing Or num2 Is Nothing Then
                        If ruleArray(0) >= ruleArray(2) Then Return 1
                        Return 0
                    End If
                    Dim num11 As Double = CDbl(num1)
                    Dim num22 As Double = CDbl(num2)
                    If num11 = num22 Then
                        num11 = CDbl(findLastNum(ruleArray(0), 1, False))
                        num22 = CDbl(findLastNum(ruleArray(2), 1, False))
                        If num11 >= num22 Then Return 1
                        Return 0
                    End If
                    If num11 >= num22 Then Return 1
                    If num11 < num22 Then Return 0
                End If
            Case Is = "less than or equal", "<="
                If IsNumeric(ruleArray(0)) And IsNumeric(ruleArray(2)) = True Then
                    If CDbl(ruleArray(0)) <= CDbl(ruleArray(2)) Then Return 1
                    Return 0
                Else
                    Dim num1 As String = findFirstNum(ruleArray(0), 1)
                    Dim num2 As String = findFirstNum(ruleArray(2), 1)
                    If num1 Is Nothing Or num2 Is Nothing Then
                        If ruleArray(0) <= ruleArray(2) Then Return 1
                        Return 0
                    End If
                    Dim num11 As Double = CDbl(num1)
                    Dim num22 As Double = CDbl(num2)
                    If num11 = num22 Then
                        num11 = CDbl(findLastNum(ruleArray(0), 1, False))
                        num22 = CDbl(findLastNum(ruleArray(2), 1, False))
                        If num11 <= num22 Then Return 1
                        Return 0
                    End If
                    If num11 <= num22 Then Return 1
                    Return 0
                End If
            Case Is = "contains", "*"
                If ruleArray(0).ToLower.Contains(ruleArray(2).ToLower) Then Return 1
                Return 0
            Case Is = "contains exact", "*E", "*e"
                If ruleArray(0).Contains(ruleArray(2)) Then Return 1
                Return 0
            Case Is = "does not contain", "!*"
                If Not ruleArray(0).ToLower.Contains(ruleArray(2).ToLower) Then Return 1
                Return 0
            Case Is = "does not contain exact", "!*E", "!*e"
                If Not ruleArray(0).Contains(ruleArray(2)) Then Return 1
                Return 0
            Case Is = "begins with", "^"
                If ruleArray(0).ToLower Like ruleArray(2).ToLower & "*" Then Return 1
                Return 0
            Case Is = "begins with exact", "^E", "^e"
                If ruleArray(0) Like ruleArray(2) & "*" Then Return 1
                Return 0
            Case Is = "ends with", "$"
                If ruleArray(0).ToLower Like "*" & ruleArray(2).ToLower Then Return 1
                Return 0
            Case Is = "ends with exact", "$E", "$e"
                If ruleArray(0) Like "*" & ruleArray(2) Then Return 1
                Return 0
            Case Is = "does not begin with", "!^"
                If ruleArray(0).ToLower Like ruleArray(2).ToLower & "*" Then Return 0
                Return 1
            Case Is = "does not begin with exact", "!^E", "!^e"
                If ruleArray(0) Like ruleArray(2) & "*" Then Return 0
                Return 1
            Case Is = "does not end with", "!$"
                If ruleArray(0).ToLower Like "*" & ruleArray(2).ToLower Then Return 0
                Return 1
            Case Is = "does not end with exact", "!$E", "!$e"
                If ruleArray(0) Like "*" & ruleArray(2) Then Return 0
                Return 1
            Case Else
                MsgBox("Unknown comparison operator.")
                Return 0
        End Select
    End Function
End Class
