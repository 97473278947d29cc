' Redraws one Excel worksheet, read through the OpenXML SDK, as detail lines, filled regions and
' text notes in the active Revit view. Execute checks that the view is a drafting view or legend
' at scale 1, and main shows drawExcelForm and passes its options to drawExcelSheetInRevit. That
' method has mainPart turn every cell into a myCellFormat with size, position, merge and border
' data, then createFillStyles, createFonts and createBordersStyles turn the stylesheet into filled
' region types, text note types and line subcategories. It then draws, for each page, the base
' grid, the cell borders and fills, and the texts. The shared lists declared at the top carry
' state between these steps, so mainPart, which runs initStyleArrays, setColumnWidths,
' setRowHeights and getMergeCells, must run before any create or draw method. The drawing steps
' run inside one TransactionGroup that is assimilated at the end, while Utils.transStart and
' transStop open and close transactions around each step.
Option Explicit On
Imports Autodesk.Revit
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports System.Collections
Imports System.Management
Imports System.IO
Imports System.Runtime.InteropServices
Imports DocumentFormat.OpenXml
Imports System.Diagnostics
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Packaging

<Transaction(TransactionMode.Manual), Journaling(JournalingMode.NoCommandData)>
Public Class drawExcel
    Implements Autodesk.Revit.UI.IExternalCommand
    ''' <summary>
    ''' Set from the command data at the start of each Execute run, together with app.
    ''' </summary>
    Public Shared mdoc As Autodesk.Revit.UI.UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As Autodesk.Revit.UI.ExternalCommandData
    ''' <summary>
    ''' One string per merge range, built by getMergeCells: "&gt;", the top-left reference and every
    ''' covered cell, each followed by ":", then the left column, right column, top row and bottom
    ''' row joined by "|". For A1:B2 it is "&gt;A1:A2:B1:B2:1|2|1|2". mainPart finds a range's
    ''' top-left cell by searching for "&gt;" &amp; reference &amp; ":" at position 0.
    ''' </summary>
    Public Shared ssMergedDudCells As New List(Of String)
    ''' <summary>
    ''' References of the covered cells of every merge, not including each range's top-left cell;
    ''' mainPart gives these cells zero size and marks them MergedEmpty.
    ''' </summary>
    Public Shared SSMergeCells As New List(Of String)
    ''' <summary>
    ''' Column widths and row heights indexed by column or row number minus 1. mainPart fills them
    ''' with defaults, and setColumnWidths and setRowHeights then overwrite them. Drawing divides
    ''' their sums by 304.5 to get view coordinates, and getSheetInfo reports the same sums as
    ''' millimetres and, after that division, as feet.
    ''' </summary>
    Public Shared SSColumnWidths As New List(Of Double)
    Public Shared SSRowHeights As New List(Of Double)
    ''' <summary>
    ''' Font and fill entries built by initStyleArrays from the stylesheet. Cells look them up
    ''' through ElementAt with their FontID or FillID, and createFonts and createFillStyles attach
    ''' the Revit types to them.
    ''' </summary>
    Public Shared ssFontList As New List(Of myCellFont)
    Public Shared ssFillList As New List(Of myCellFill)
    ''' <summary>
    ''' Width of the widest digit of the first stylesheet font, measured by maxCharWidthof0to9; only
    ''' cellWidthCharstoPoints reads it.
    ''' </summary>
    Public Shared ssMaxCharWidth As Double = 0
    ''' <summary>
    ''' Stylesheet borders in document order, so a cell's BorderId is its index here;
    ''' createBordersStyles gives each side its own line subcategory.
    ''' </summary>
    Public Shared ssCellBorders As New List(Of myCellBorder)
    Public Shared ssSkippedBorderCells As New List(Of myCellSkipBorder)
    ''' <summary>
    ''' View read in Execute for the type and scale checks; placeText also reads text bounding boxes
    ''' in it.
    ''' </summary>
    Public Shared ActiveView As DB.View = Nothing
    ''' <summary>
    ''' cellWidthCharstoMM and cellHeighttoMM multiply by these factors. The default 8.43-character
    ''' column becomes about 16.44 and the default 15-point row about 5.29.
    ''' </summary>
    Public Shared cellWidthFac As Double = 1.949887881446817
    Public Shared cellHeightFac As Double = 0.3529204164460914
    ''' <summary>
    ''' Set by findSolidFillPattern; createFillStyles uses its Id as the background pattern of every
    ''' fill that has a background colour.
    ''' </summary>
    Public Shared solidFillPatternElement As Autodesk.Revit.DB.FillPatternElement
    ''' <summary>
    ''' Execute calls it on each run, after myDocInit, so the solid pattern is looked up in the
    ''' document that the run draws in.
    ''' </summary>
    Shared Sub findSolidFillPattern()
        Dim solidFillPatName As String = "solid"
        solidFillPatternElement = Utils.getFillPatternElementByName(solidFillPatName, MYactiveDoc.doc, False, Autodesk.Revit.DB.FillPatternTarget.Drafting, True, False)
    End Sub
    ''' <summary>
    ''' Stores the application and UI document and runs Utils.myDocInit, findSolidFillPattern and
    ''' the licence check. It then builds a warning when the active view is neither a drafting view
    ''' nor a legend, or when its scale is not 1. Answering No returns Succeeded without drawing
    ''' anything; otherwise main shows the dialog and draws.
    ''' </summary>
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        app = commandData.Application.Application
        Dim doc As Autodesk.Revit.DB.Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument

        Utils.myDocInit(commandData)
        findSolidFillPattern()
        timedLicenseCheck.regularCheckLicense()

        ActiveView = Utils.setActiveView(Nothing, Nothing)
        Execute = Autodesk.Revit.UI.Result.Succeeded
        Dim wrongViewType As Boolean = False
        Dim wrongScale As Boolean = False
        If ActiveView.ViewType <> Autodesk.Revit.DB.ViewType.DraftingView And ActiveView.ViewType <> Autodesk.Revit.DB.ViewType.Legend Then
            wrongViewType = True
        End If
        If ActiveView.Scale <> 1 Then
            wrongScale = True
        End If
        Dim testcolor As New myColour With {.Hex = "FF0000", .Tint = -0.5}

        testcolor.convert()

        Dim message2 As String = ""
        If wrongViewType Then
            message2 = "Viewtype should be Drafting View or Legend" & vbNewLine
        End If
        If wrongScale Then
            message2 = message2 & "Scale should be 1:1" & vbNewLine
        End If
        ' Both problems are reported in one prompt, and the drawing still goes ahead if the user
        ' accepts it.
        If Not String.IsNullOrWhiteSpace(message2) Then
            If MsgBoxResult.No = MsgBox("Warning:" & myRepeat(vbNewLine, 2) & message2 & vbNewLine & "Continue?", MsgBoxStyle.YesNo) Then
                Return Result.Succeeded
            End If
        End If

        main()

        Utils.transStop(True, False, False)
    End Function
    Public Sub main()
        Dim dlg As New drawExcelForm

        ' Only an OK result draws; the dialog's controls supply the file, sheet, row range,
        ' header, point-picking, splitting and view-creation options.
        If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            drawExcelSheetInRevit(dlg.tbFile.Text, dlg.cbSheets.Text, dlg.numRowFirst.Value, dlg.numRowLast.Value, dlg.cbHeaders.Checked, dlg.tbHeaderRows.Text, dlg.cbPickPt.Checked, dlg.cbAutosplit.Checked, dlg.tbSplitRows.Text, dlg.cbCreateSheets.Checked, dlg.tbNameTemplate.Text)
        End If
    End Sub
    ''' <summary>
    ''' Draws one worksheet of filename into the document, covering rows startRow to endrow, where 0
    ''' means the first or last row. With autoSplit the range is cut into pages of autoSplitRows
    ''' rows placed side by side, or into separate drafting views when createsheets is set. With
    ''' includeHeaders the first headerRows rows are repeated above each page.
    ''' </summary>
    Public Shared Sub drawExcelSheetInRevit(filename As String, sheetName As String, startRow As Integer, endrow As Integer, includeHeaders As Boolean, headerRows As Integer, pickPt As Boolean, autoSplit As Boolean, autoSplitRows As Integer, createsheets As Boolean, nameTemplate As String)

        If Not File.Exists(filename) Then
            MsgBox("File: " & filename & vbNewLine & "Does not exist")
            Exit Sub
        End If

        Dim ss As SpreadsheetDocument = ExcelUtils.openCreateWorkbook(filename, False)
        If ss Is Nothing Then
            MsgBox("Unable to open Excel file: " & filename)
            Exit Sub
        End If

        Dim wbpart As WorkbookPart = ss.WorkbookPart

        ' Defaults to the workbook's first sheet. An empty list from getExcelSheets keeps that
        ' default, while Nothing aborts the routine.
        Dim theSheet As Sheet = wbpart.Workbook.Descendants(Of Sheet)().FirstOrDefault
        Dim sheets As List(Of Sheet) = ExcelUtils.getExcelSheets(wbpart, sheetName)
        If sheets IsNot Nothing Then
            If sheets.Count >= 1 Then
                theSheet = sheets.First
            End If
        Else
            MsgBox("Unable to find sheet: " & sheetName & " in Excel file. Aborting routine.")
            Exit Sub
        End If

        Dim wsPart As WorksheetPart = wbpart.GetPartById(theSheet.Id)

        Dim styles As Stylesheet = wbpart.WorkbookStylesPart.Stylesheet

        Dim sheetData As Worksheet = wsPart.Worksheet

        ' Element 0 is the last used row and element 1 the last used column; both bound every
        ' later loop over rows and columns.
        Dim rowsandcolumns() As UInteger = ExcelUtils.getRowsandColumns(wsPart, False)

        Dim lastrow As UInteger = rowsandcolumns(0)
        Dim lastCol As UInteger = rowsandcolumns(1)

        ' mainPart fills the shared style, size and merge lists and returns the laid-out cells. It
        ' must therefore run before the create calls below, which read ssFillList, ssFontList and
        ' ssCellBorders.
        Dim mc As List(Of myCellFormat) = mainPart(wbpart, wsPart)

        ' Every transaction opened below is gathered into this group, and Assimilate at the end
        ' merges them so the whole drawing is undone in one step.
        Dim tGroup = New Autodesk.Revit.DB.TransactionGroup(MYactiveDoc.doc, "Draw Excel")
        tGroup.Start()

        createFillStyles()
        createFonts()
        createBordersStyles()

        Dim message As String = ""

        ' Normalises the range: an endrow of 0 means the last row, a startRow of 0 means row 1,
        ' and an end past the sheet is clamped. On a 40-row sheet, inputs 0 and 0 give rows 1 to
        ' 40, and 5 and 60 give rows 5 to 40.
        If endrow = 0 Then
            endrow = lastrow
        End If
        If startRow = 0 Then
            startRow = 1
        End If
        If endrow <> lastrow And startRow = 0 Then
            startRow = 1
        End If
        If endrow > lastrow Then
            endrow = lastrow
        End If
        ' A start past the last row falls back to 0, and the message appears in the summary shown
        ' at the end.
        If startRow > lastrow Then
            startRow = 0
            message = "Start row exceeds total number of rows. Start row set to 0" & vbNewLine
            message = message & "Total rows equals: " & lastrow
        End If

        ' Without splitting, a range that starts at the first row already contains the header
        ' rows, so they are not repeated.
        If (startRow = 0 Or startRow = 1) And autoSplit = False Then
            includeHeaders = False
            headerRows = 0
        End If

        ' newLoc is the top-left of the current page, and ori is the top-left of its body. ori is
        ' lowered below the header grid when headers are repeated.
        Dim ori As DB.XYZ = Nothing
        Dim newLoc As Autodesk.Revit.DB.XYZ = New Autodesk.Revit.DB.XYZ(0, 0, 0)
        If pickPt Then
            newLoc = Utils.pickapoint("Location for spreadhsheet")
        End If

        Dim pageStartRow As Integer = startRow
        Dim totalPages As Integer = 1
        Dim bottomRt As XYZ = Nothing
        ' The page count is the whole part of (endrow - startRow) / autoSplitRows, plus one when
        ' lastrow does not divide evenly by autoSplitRows. Rows 1 to 100 in pages of 30 give 3 + 1
        ' = 4 pages.
        If autoSplit Then
            totalPages = System.Math.Truncate((endrow - startRow) / autoSplitRows)
            If (lastrow / autoSplitRows) - totalPages <> 0 Then
                totalPages = totalPages + 1
            End If
        End If

        ' Once the user agrees to clear one existing view, the views of later pages are cleared
        ' without asking again.
        Dim deleteExistingSheets As Boolean = False

        For i As Integer = 1 To totalPages

            ' Each page gets its own drafting view, named by bldXLSheetName and created at scale 1
            ' when it does not exist. An existing view that holds elements is emptied only after
            ' the user confirms. Declining stops the page loop, but the summary and assimilation
            ' still run.
            If createsheets Then
                Dim XLSheetName As String = bldXLSheetName(nameTemplate, i, sheetName, myGetPathlessFileName(filename, True))
                Dim xlSheet As ViewDrafting = Utils.getViewByName(XLSheetName, Nothing, ViewType.DraftingView, False, True)

                If xlSheet Is Nothing Then
                    xlSheet = createDratingView(XLSheetName, 1)
                Else
                    Dim elements As List(Of ElementId) = Utils.getAllElementsInView(xlSheet, Nothing)
                    Dim count As Integer = elements.Count
                    If count > 0 Then
                        If deleteExistingSheets = True OrElse MsgBoxResult.Yes = MsgBox("Delete existing elements in view(s): " & XLSheetName, MsgBoxStyle.YesNo) Then
                            Utils.transStart("Delete Elements", False)

                            ARSchedule.deleteVisibleItemsfromView(xlSheet, False)

                            Utils.transStop(True, False, False)
                            deleteExistingSheets = True
                        Else
                            MsgBox("Aborted routine")
                            Exit For
                        End If
                    End If
                End If

                ' The open transaction is closed before openView, because Revit cannot switch the
                ' active view while a transaction is open. It is reopened afterwards for the
                ' drawing steps, which draw into the active view.
                If Not xlSheet Is Nothing Then
                    Utils.transStop(True, False, False)

                    Dim vID As DB.ElementId = xlSheet.Id
                    Dim msg = ""
                    Utils.openView(vID, Nothing, msg, False)

                    Utils.transStart("Continue", False)

                End If
                ' Inside its own view, every page starts again at the origin.
                bottomRt = New XYZ
                newLoc = New XYZ
            End If

            ori = newLoc

            ' With splitting, page i covers autoSplitRows rows starting at pageStartRow + (i - 1)
            ' * autoSplitRows, so with pageStartRow 1 and 30 rows, page 2 is rows 31 to 60. The
            ' last page can run past lastrow, and drawBaseGrid clamps its own end row.
            If autoSplit Then
                startRow = pageStartRow + ((i - 1) * autoSplitRows)
                endrow = startRow + autoSplitRows - 1
            End If

            If includeHeaders AndAlso startRow > 1 Then

                ' Draws the header grid for rows 1 to headerRows at newLoc. ori is passed in the
                ' retBottomPt slot, so it comes back as the header grid's bottom-left and becomes
                ' the body's origin. bottomRt receives the point 10% beyond the grid width to the
                ' right, where the next page starts.
                drawBaseGrid(lastCol, lastrow, 1, headerRows, ori, newLoc, False, bottomRt)
            End If
            ' The body grid starts at ori. The literal Nothing in the retBottomPt slot discards
            ' that result, and bottomRt again receives the next page's origin.
            If startRow <= 1 Then
                drawBaseGrid(lastCol, lastrow, startRow, endrow, Nothing, ori, False, bottomRt)
            Else

                If Not includeHeaders Then
                    drawBaseGrid(lastCol, lastrow, startRow, endrow, Nothing, ori, False, bottomRt)
                Else

                    ' Below repeated headers, the body grid is drawn with skipTop set because the
                    ' header grid's bottom line already lies there. bottomRt keeps the value set
                    ' by the header call.
                    drawBaseGrid(lastCol, lastrow, startRow, endrow, Nothing, ori, includeHeaders, Nothing)
                End If
            End If

            'draw stuff
            Utils.transStart("Draw Cells", False)
            'draw any headers
            If includeHeaders AndAlso startRow >= 1 Then
                ' Header cells are drawn at newLoc using their own sheet positions, which already
                ' put rows 1 to headerRows at the page's top.
                For Each c As myCellFormat In mc
                    If c.Row >= 1 And c.Row <= headerRows Then
                        drawBorderedCellsandFills(c, newLoc, False, False, False)
                    End If
                Next
            End If

            'draw any mid rows
            If endrow < lastrow Or startRow <> 0 Then
                ' headerOffset is the y position of the first cell found in startRow, and
                ' subtracting it raises that row's top edge to ori. If the row has no cell, the
                ' offset stays zero.
                Dim headerOffset As New XYZ
                For Each c As myCellFormat In mc
                    If c.Row = startRow Then
                        headerOffset = New XYZ(0, c.PosYmm, 0)
                        Exit For
                    End If

                Next
                ' Only rows in the range are drawn in full. When no headers are repeated, the row
                ' above the range adds just its bottom border, which is the page's top edge. The
                ' row below the range adds just its top border, which is the page's bottom edge,
                ' so borders defined on neighbouring rows still show. Under repeated headers, the
                ' first body row leaves out its top border.
                For Each c As myCellFormat In mc
                    Dim midrow As UInteger = c.Row
                    If c.Row >= startRow And c.Row <= endrow Then
                        Dim skipTop As Boolean = False
                        If c.Row = startRow And includeHeaders Then
                            skipTop = True
                        End If
                        drawBorderedCellsandFills(c, ori.Subtract(headerOffset), False, False, skipTop)
                    ElseIf c.Row = startRow - 1 And includeHeaders = False Then
                        drawBorderedCellsandFills(c, ori.Subtract(headerOffset), True, False, False)

                    ElseIf c.Row = endrow + 1 Then
                        drawBorderedCellsandFills(c, ori.Subtract(headerOffset), False, True, False)
                    End If

                Next
            Else 'if we dont need to worry about bottom borders/minor row offset
                ' Every cell is drawn at its own sheet position in this branch.
                For Each c As myCellFormat In mc
                    drawBorderedCellsandFills(c, ori, False, False, False)
                Next
            End If


            'place any header texts
            If includeHeaders AndAlso startRow > 1 Then
                ' Header texts, like header cells, are placed from newLoc.
                For Each c As myCellFormat In mc
                    If c.Row >= 1 And c.Row <= headerRows Then

                        placeText(c, newLoc)
                    End If
                Next
            End If
            ' And binds tighter than Or, so every text is placed only when startRow is 0 and
            ' endrow is 0 or at least lastrow. Any other range places only the texts of rows
            ' startRow to endrow.
            If endrow = 0 And startRow = 0 Or startRow = 0 And endrow >= lastrow Then
                'place all texts
                For Each c As myCellFormat In mc
                    placeText(c, ori)
                Next
            Else

                ' Texts are raised by the summed heights of rows 1 to startRow - 1, divided by
                ' 304.5 as in drawBaseGrid. For startRow 1 that range is empty and the offset is
                ' zero.
                Dim rowheigthToStart As Double = 0
                Dim subheaderoffset As New XYZ
                If startRow > 0 Then
                    rowheigthToStart = SSRowHeights.GetRange(0, startRow - 1).Sum / 304.5
                    subheaderoffset = New XYZ(0, rowheigthToStart, 0)
                End If

                'place mid texts
                For Each c As myCellFormat In mc

                    If c.Row >= startRow And c.Row <= endrow Then
                        placeText(c, subheaderoffset.Add(ori))
                    End If
                Next

            End If

            ' The next page starts at the point the grid calls put into bottomRt.
            newLoc = bottomRt

        Next

        'give summary

        Utils.advancedErrorlogbox(message, "Error log", "OK", ",", vbCr, "Information", False, Nothing, False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)

        ' Closes the last open transaction, then merges the group's transactions into one undoable
        ' step before the workbook is closed.
        Utils.transStop(True, True, False)

        tGroup.Assimilate()
        ss.Close()
    End Sub

    ''' <summary>
    ''' Builds the laid-out cell list for one worksheet, using the first sheet when wspart is
    ''' Nothing. It resets the shared lists in a fixed order (style arrays, default sizes, explicit
    ''' sizes, then merges), so every later step sees this sheet's data. Each cell then gets its
    ''' format, its size and a top-left position counted from the sheet's top-left corner. A merge's
    ''' top-left cell spans the whole range, and covered cells get zero size.
    ''' </summary>
    Public Shared Function mainPart(wbpart As WorkbookPart, Optional wspart As WorksheetPart = Nothing) As List(Of myCellFormat)
        Dim shs As List(Of Sheet) = ExcelUtils.getExcelSheets(wbpart, Nothing)

        If wspart Is Nothing Then
            Dim theSheet As Sheet = wbpart.Workbook.Descendants(Of Sheet)().FirstOrDefault
            If theSheet Is Nothing Then
                Throw New ArgumentException("sheetName")
            End If
            wspart = wbpart.GetPartById(theSheet.Id)
        End If

        ' initStyleArrays must come first because it rebuilds ssFillList, ssFontList,
        ' ssCellBorders and ssMaxCharWidth for this workbook.
        initStyleArrays(wbpart)

        Dim rowsandcolumns() As UInteger = ExcelUtils.getRowsandColumns(wspart, False)

        Dim lastrow As UInteger = rowsandcolumns(0)
        Dim lastCol As UInteger = rowsandcolumns(1)

        Dim mylist As New List(Of myCellFormat)

        Dim rows As IEnumerable(Of Row) = wspart.Worksheet.Descendants(Of Row)()

        ' Every column up to lastCol starts at the default 8.43 characters and every row at 15
        ' points, so columns and rows without explicit entries keep these sizes.
        SSColumnWidths.Clear()
        For c As Integer = 1 To lastCol

            SSColumnWidths.Add(cellWidthCharstoMM(8.43))

        Next

        SSRowHeights.Clear()
        For r As Integer = 1 To lastrow

            SSRowHeights.Add(cellHeighttoMM(15))
        Next

        ' setColumnWidths and setRowHeights only overwrite existing entries, so the defaults above
        ' must be in place first.
        setColumnWidths(wspart)


        setRowHeights(wspart)
        ' getMergeCells clears ssSkippedBorderCells and refills it with merge entries. It
        ' therefore runs before the loop below appends the entries of bordered cells.
        SSMergeCells = getMergeCells(wspart)

        Dim myStyleSheet As Stylesheet = wbpart.WorkbookStylesPart.Stylesheet

        For Each r As Row In rows

            For Each c As Cell In r.Descendants(Of Cell)()
                Dim mc As myCellFormat = getCEllFormat(c, myStyleSheet, wbpart)

                mc.Cell = c
                mc.Row = ExcelUtils.getCellRowIndex(c)
                mc.Column = ExcelUtils.getCellColumnIndex(c)
                mc.CellReference = c.CellReference.Value

                ' A covered cell of a merge gets no size and is later skipped by placeText and
                ' drawBorderedCellsandFills.
                If SSMergeCells.Contains(mc.CellReference) Then

                    mc.Width = 0
                    mc.Height = 0
                    mc.MergedEmpty = True
                End If
                ' Only the top-left cell of a range matches, because each merge string starts with
                ' ">" followed by that reference and ":".
                Dim searchterm As String = ">" & mc.CellReference & ":"
                Dim mergedcell As String = Nothing
                For Each mcel As String In ssMergedDudCells
                    If mcel.IndexOf(searchterm) = 0 Then

                        mergedcell = mcel

                        Exit For
                    End If
                Next

                ' Plain cells take the size of their own column and row, and bordered ones also
                ' add their outline to the skip list.
                If mergedcell Is Nothing Then
                    mc.Width = SSColumnWidths(mc.Column - 1)

                    mc.Height = SSRowHeights(mc.Row - 1)

                    If mc.ApplyBorder Then
                        If mc.BorderId <> 0 Then
                            Dim skipBorders As List(Of myCellSkipBorder) = getborderskipinfo(mc)

                            If Not skipBorders Is Nothing Then
                                ssSkippedBorderCells.AddRange(skipBorders.AsEnumerable)
                            End If
                        End If

                    End If
                Else
                    ' For ">A1:A2:B1:B2:1|2|1|2", the split gives lastmerge as 1, 2, 1, 2 (left
                    ' column, right column, top row, bottom row). It gives lastcol1 as "B2", the
                    ' last covered cell, whose border supplies the bottom and right edges.
                    mc.MergedMain = True
                    Dim theMerges() As String = mergedcell.Split(":")


                    Dim lastmerge() As String = theMerges.Last.Split("|")

                    Dim lastcol1 As String = theMerges(theMerges.GetUpperBound(0) - 1)

                    Dim newnum As String = Utils.findLastNum(lastcol1, 1, False)

                    Dim newstr As String = lastcol1.Replace(newnum, "")

                    ' The last covered cell is fetched from the worksheet, and its format's
                    ' BorderId is kept in BorderIdMerged for drawBorderedCellsandFills.
                    Dim newCell As Cell = ExcelUtils.getInsertCellInWorksheet(newnum, newstr, wspart, True, Nothing)

                    mc.LastMergedCell = newCell

                    Dim mergedCellFormat As myCellFormat = getCEllFormat(newCell, myStyleSheet, wbpart)
                    mc.BorderIdMerged = mergedCellFormat.BorderId

                    ' The top-left cell's size becomes the sum of all spanned columns and rows,
                    ' which for A1:B2 is columns 1 to 2 and rows 1 to 2.
                    For i As Integer = lastmerge(0) To lastmerge(1)

                        mc.Width += SSColumnWidths.ElementAt(i - 1)
                    Next
                    For i As Integer = lastmerge(2) To lastmerge(3)
                        mc.Height += SSRowHeights.ElementAt(i - 1)
                    Next

                    If mc.ApplyBorder Then
                        If mc.BorderId <> 0 Then
                            Dim skipBorders As List(Of myCellSkipBorder) = getborderskipinfo(mc)

                            If Not skipBorders Is Nothing Then
                                ssSkippedBorderCells.AddRange(skipBorders.AsEnumerable)
                            End If
                        End If

                    End If
                End If

                mylist.Add(mc)
            Next

        Next

        ' X is the sum of the widths of the columns to the left, and Y is minus the sum of the
        ' heights of the rows above, so y runs downward from 0 at the sheet's top. With default
        ' sizes, C3 gets about 32.88 across and -10.59 down.
        For Each mc As myCellFormat In mylist

            For i As Integer = mc.Column - 1 To 1 Step -1
                mc.PosX += SSColumnWidths(i - 1)
            Next

            For i As Integer = mc.Row - 1 To 1 Step -1
                mc.PosY -= SSRowHeights(i - 1)
            Next
        Next
        Return mylist
    End Function
    ''' <summary>
    ''' Shows the column count, row count and overall size of every sheet whose name matches name,
    ''' ignoring case, and always returns Nothing. Because it runs mainPart, it also resets all the
    ''' shared lists for that sheet.
    ''' </summary>
    Public Shared Function getSheetInfo(filename As String, Optional name As String = Nothing) As String
        Dim ss As SpreadsheetDocument = ExcelUtils.openCreateWorkbook(filename, False)
        If ss Is Nothing Then
            MsgBox("Unable to open Excel file: " & filename)
            Return Nothing
        End If

        Dim sheettexts As New List(Of String)

        Dim wbpart As WorkbookPart = ss.WorkbookPart
        Dim sheets As IEnumerable(Of Sheet) = wbpart.Workbook.Descendants(Of Sheet)().ToList
        For Each sh As Sheet In sheets

            If sh.Name.Value.ToLower = name.ToLower Then

                Dim wsPart As WorksheetPart = wbpart.GetPartById(sh.Id)
                Dim styles As Stylesheet = wbpart.WorkbookStylesPart.Stylesheet

                Dim sheetData As Worksheet = wsPart.Worksheet

                Dim rowsandcolumns() As UInteger = ExcelUtils.getRowsandColumns(wsPart, False)

                Dim lastrow As UInteger = rowsandcolumns(0)
                Dim lastCol As UInteger = rowsandcolumns(1)

                Dim mc As List(Of myCellFormat) = mainPart(wbpart, wsPart)

                ' These sums come from the shared size lists that mainPart has just filled;
                ' dividing them by 304.5 gives the figures labelled in feet.
                Dim Width As Double = SSColumnWidths.Sum
                Dim Height As Double = SSRowHeights.Sum

                MsgBox("Name: " & sh.Name.Value & myRepeat(vbNewLine, 2) &
                       "Columns: " & lastCol & vbNewLine &
                       "Rows:    " & lastrow & myRepeat(vbNewLine, 2) &
                       "Width in MM:  " & roundDouble(Width, 2) & vbNewLine &
                       "Height in MM: " & roundDouble(Height, 2) & myRepeat(vbNewLine, 2) &
                       "Width in Ft:  " & roundDouble(Width, 2) / 304.5 & vbNewLine &
                       "Height in Ft: " & roundDouble(Height, 2) / 304.5)

            End If
        Next

        ss.Close()

        Return Nothing
    End Function
    ''' <summary>
    ''' For page 2 of sheet "Sheet1" with filename "Costs", the result is "XL-Costs-Sheet1-(2)".
    ''' drawExcelSheetInRevit looks views up by this name, so a rerun finds and reuses the same
    ''' views.
    ''' </summary>
    Public Shared Function bldXLSheetName(template As String, sheetNo As Integer, sheetname As String, filename As String) As String
        Return "XL-" & filename & "-" & sheetname & "-" & "(" & sheetNo & ")"
    End Function
    ''' <summary>
    ''' Creates a drafting view from the first drafting view family type; First throws if there is
    ''' none. It names the view when name is not blank and sets the scale when scale is not -1. It
    ''' opens and closes its own transaction only when the document has none open.
    ''' </summary>
    Public Shared Function createDratingView(Optional name As String = Nothing, Optional scale As Double = -1) As DB.ViewDrafting
        Dim col As FilteredElementCollector = New FilteredElementCollector(MYactiveDoc.doc)
        col.OfClass(GetType(ViewFamilyType))
        Dim vft As ViewFamilyType = col.Cast(Of ViewFamilyType)().First(Function(x) x.ViewFamily = ViewFamily.Drafting)

        Dim makeTrans As Boolean = False
        If Not MYactiveDoc.doc.IsModifiable Then
            Utils.transStart("Create View", False)
            makeTrans = True
        End If

        Dim view As ViewDrafting = ViewDrafting.Create(MYactiveDoc.doc, vft.Id)

        If Not String.IsNullOrWhiteSpace(name) Then
            view.Name = name
        End If

        If scale <> -1 Then
            view.Scale = scale
        End If

        If makeTrans Then
            Utils.transStop(False, False, False)
        End If

        Return view

    End Function
    ''' <summary>
    ''' Rounds to the given number of decimal places and returns the result as a string for message
    ''' text.
    ''' </summary>
    Public Shared Function roundDouble(num As Double, Optional places As Integer = 2) As String
        Return System.Math.Round(num, places).ToString
    End Function
    ''' <summary>
    ''' Draws the thin cell grid for rows startRow to endRow at oriPt, or for all rows when the
    ''' range is invalid, leaving gaps wherever ssSkippedBorderCells lists a segment. retBottomPt
    ''' returns the grid's bottom-left, and retTopRight returns a point 10% of the grid width past
    ''' its right edge. The return value is the height drawn, and all lengths are the shared sizes
    ''' divided by 304.5.
    ''' </summary>
    Public Shared Function drawBaseGrid(lastCol As Integer, lastRow As Integer, Optional startRow As Integer = -1, Optional endRow As Integer = -1, Optional ByRef retBottomPt As Autodesk.Revit.DB.XYZ = Nothing, Optional ByVal oriPt As Autodesk.Revit.DB.XYZ = Nothing, Optional skipTop As Boolean = False, Optional ByRef retTopRight As Autodesk.Revit.DB.XYZ = Nothing) As Double
        If oriPt Is Nothing Then
            oriPt = New Autodesk.Revit.DB.XYZ
        End If
        Dim tWidth As Double = SSColumnWidths.Sum / 304.5
        Dim tHeight As Double = SSRowHeights.Sum / 304.5

        ' A valid range limits the height to its own rows: startRow 3 and endRow 5 sum the heights
        ' of rows 3, 4 and 5 through GetRange(2, 3). Otherwise startRow becomes 0 and the whole
        ' sheet is drawn.
        If startRow >= 1 AndAlso endRow >= 1 And endRow >= startRow Then
            If endRow > lastRow Then
                endRow = lastRow
            End If
            Dim res As Double = SSRowHeights.GetRange(startRow - 1, endRow - startRow + 1).Sum

            tHeight = res / 304.5
        Else
            startRow = 0
            endRow = lastRow
        End If

        ' The bottom point is set before drawing and is replaced at the end by the position of the
        ' last horizontal line drawn.
        retBottomPt = oriPt.Add(New XYZ(0, -tHeight, 0))

        Utils.transStart("Draw Grid", False)
        Dim xOffset As Double = 0
        ' This pass only totals the widths to place retTopRight; the loop below repeats the total
        ' while drawing.
        For i As Integer = 0 To lastCol

            If i > 0 Then
                xOffset = xOffset + (SSColumnWidths(i - 1) / 304.5)
            End If

        Next
        retTopRight = New XYZ(xOffset * 1.1, 0, 0).Add(oriPt)

        'draw vertical lines
        Dim xPos As Double = 0
        For i As Integer = 0 To lastCol
            If i > 0 Then
                xPos = xPos + (SSColumnWidths(i - 1) / 304.5)
            End If

            Dim col As UInteger = i
            Dim cellsToSkipBorder As List(Of myCellSkipBorder) = getCellSkipBorderValsbyIndex(ssSkippedBorderCells, False, col, startRow, endRow)

            If cellsToSkipBorder Is Nothing Then
                drawLine(New XYZ(xPos, 0, 0).Add(oriPt), New XYZ(xPos, -tHeight, 0).Add(oriPt))
            Else
                ' Bounds are sorted into a flat list and read as alternating ends. The part above
                ' the first bound and the part below the last are drawn, as are the parts between
                ' positions 1 and 2, 3 and 4, and so on. Entries 0 to 2 and 4 to 5 give [0, 2, 4,
                ' 5], which draws a segment from the bottom of row 2 to the bottom of row 4.
                Dim rowDivs As New List(Of UInteger)

                For Each ccell As myCellSkipBorder In cellsToSkipBorder
                    rowDivs.Add(ccell.RowFrom)
                    rowDivs.Add(ccell.RowTo)
                Next

                rowDivs.Sort()
                ' getYpos(n, startRow) measures from the top of startRow to the bottom of row n,
                ' so every segment is placed relative to the page's top.
                If rowDivs.First <> startRow - 1 AndAlso startRow <> 0 Then
                    drawLine(New XYZ(xPos, 0, 0).Add(oriPt), New XYZ(xPos, -getYpos(rowDivs.First, startRow) / 304.5, 0).Add(oriPt))
                End If

                If rowDivs.Last - 1 <> endRow Then
                    drawLine(New XYZ(xPos, -getYpos(rowDivs.Last, startRow) / 304.5, 0).Add(oriPt), New XYZ(xPos, -tHeight, 0).Add(oriPt))
                End If

                If rowDivs.Count > 2 Then
                    For ci As Integer = 1 To rowDivs.Count - 2 Step 2
                        If rowDivs(ci) <> rowDivs(ci + 1) Then
                            drawLine(New XYZ(xPos, -getYpos(rowDivs(ci), startRow) / 304.5, 0).Add(oriPt), New XYZ(xPos, -getYpos(rowDivs(ci + 1), startRow) / 304.5, 0).Add(oriPt))
                        End If
                    Next
                End If
            End If
        Next

        'draw horizontal lines

        Dim horLine As DetailLine = Nothing

        Dim yPos As Double = 0
        ' Horizontal line i is the bottom edge of row i, and the loop starts one row above StRow
        ' so the top edge is drawn too. yPos adds each row's height from startRow on, so after row
        ' 5 with startRow 5 it holds row 5's height.
        Dim StRow As Integer = startRow
        If StRow = 0 Then
            StRow = 1
        End If
        For i As Integer = StRow - 1 To endRow

            If i >= startRow And i <> 0 Then
                yPos = yPos + (SSRowHeights(i - 1) / 304.5)

            End If
            ' With skipTop set, the top edge is left out because the header grid above has already
            ' drawn it.
            If Not skipTop OrElse i <> StRow - 1 Then

                Dim cellsToSkipBorder As List(Of myCellSkipBorder) = getCellSkipBorderValsbyIndex(ssSkippedBorderCells, True, i, startRow, endRow)

                If cellsToSkipBorder Is Nothing Then
                    horLine = drawLine(New XYZ(0, -yPos, 0).Add(oriPt), New XYZ(tWidth, -yPos, 0).Add(oriPt))
                Else
                    ' Uses the same pairing as the vertical lines but with column bounds;
                    ' getXpos(n) is the total width of columns 1 to n.
                    Dim rowDivs As New List(Of UInteger)

                    For Each ccell As myCellSkipBorder In cellsToSkipBorder
                        rowDivs.Add(ccell.ColumnFrom)
                        rowDivs.Add(ccell.ColumnTo)
                    Next

                    rowDivs.Sort()
                    If rowDivs.First <> 0 Then
                        horLine = drawLine(New XYZ(0, -yPos, 0).Add(oriPt), New XYZ(getXpos(rowDivs.First) / 304.5, -yPos, 0).Add(oriPt))
                    End If

                    If rowDivs.Last <> lastCol Then
                        drawLine(New XYZ(getXpos(rowDivs.Last) / 304.5, -yPos, 0).Add(oriPt), New XYZ(tWidth, -yPos, 0).Add(oriPt))
                    End If

                    If rowDivs.Count > 2 Then
                        For ci As Integer = 1 To rowDivs.Count - 2 Step 2
                            If rowDivs(ci) <> rowDivs(ci + 1) Then
                                Dim pt1 As XYZ = New XYZ(getXpos(rowDivs(ci)) / 304.5, -yPos, 0).Add(oriPt)
                                Dim pt2 As XYZ = New XYZ(getXpos(rowDivs(ci + 1)) / 304.5, -yPos, 0).Add(oriPt)
                                horLine = drawLine(pt1, pt2)
                            End If
                        Next
                    End If

                End If
            End If
        Next

        ' retBottomPt is moved to the last line's position only when a horizontal line was
        ' actually drawn.
        If Not horLine Is Nothing Then
            retBottomPt = New XYZ(0, -yPos, 0).Add(oriPt)
        End If

        Utils.transStop(True, False, False)

        Return yPos
    End Function
    Shared Function getborderskipinfo(mcf As myCellFormat) As List(Of myCellSkipBorder)
        If mcf.ApplyBorder = False Then
            Return Nothing
        End If
        If mcf.BorderId = 0 Then
            Return Nothing
        End If
        Dim cellBorders As New List(Of myCellSkipBorder)
        Dim leftcolumn As Integer = mcf.Column - 1
        Dim rightcolumn As Integer = mcf.Column
        If mcf.LastMergedCell Is Nothing = False Then
            rightcolumn = ExcelUtils.getCellColumnIndex(mcf.LastMergedCell)
        End If
        Dim topRow As Integer = mcf.Row - 1
        Dim bottomRow As Integer = mcf.Row
        If mcf.LastMergedCell Is Nothing = False Then
            bottomRow = ExcelUtils.getCellRowIndex(mcf.LastMergedCell)
        End If

        Dim bdr As New myCellSkipBorder

        bdr.IsHorizontal = True
        bdr.Row = topRow
        bdr.ColumnFrom = leftcolumn
        bdr.ColumnTo = rightcolumn
        bdr.CellReference = mcf.CellReference
        cellBorders.Add(bdr)

        bdr = New myCellSkipBorder

        bdr.IsHorizontal = True
        bdr.Row = bottomRow
        bdr.ColumnFrom = leftcolumn
        bdr.ColumnTo = rightcolumn
        bdr.CellReference = mcf.CellReference
        cellBorders.Add(bdr)

        bdr = New myCellSkipBorder

        bdr.IsVertical = True
        bdr.Column = leftcolumn
        bdr.RowFrom = topRow
        bdr.RowTo = bottomRow
        bdr.CellReference = mcf.CellReference
        cellBorders.Add(bdr)

        bdr = New myCellSkipBorder

        bdr.IsVertical = True
        bdr.Column = rightcolumn
        bdr.RowFrom = topRow
        bdr.RowTo = bottomRow
        bdr.CellReference = mcf.CellReference
        cellBorders.Add(bdr)

        Return cellBorders

    End Function
    ''' <summary>
    ''' Total width of columns 1 to idx, which is the x of vertical grid line idx; an idx of 0 gives
    ''' 0.
    ''' </summary>
    Shared Function getXpos(idx As Integer) As Double
        Dim xpos As Double = 0

        For i As Integer = 0 To idx - 1
            xpos = xpos + SSColumnWidths(i)

        Next
        Return xpos
    End Function
    ''' <summary>
    ''' Total height of rows startRow to idx (a startRow of 0 means 1), which is the distance from
    ''' the top of startRow to the bottom of row idx. An idx below startRow gives 0.
    ''' </summary>
    Shared Function getYpos(idx As Integer, Optional startRow As Integer = 0) As Double
        Dim ypos As Double = 0
        If startRow = 0 Then
            startRow = 1
        End If
        For i As Integer = startRow - 1 To idx - 1
            ypos = ypos + SSRowHeights(i)

        Next
        Return ypos
    End Function
    ''' <summary>
    ''' Collects the skip entries for one grid line. For a horizontal line these are horizontal
    ''' entries whose Row equals index. For a vertical line they are vertical entries whose Column
    ''' equals index and whose row span has an end inside startRow to lastRow. Duplicates and nested
    ''' spans are merged through sslistContains. The result is Nothing rather than an empty list,
    ''' which callers read as "draw the whole line".
    ''' </summary>
    Shared Function getCellSkipBorderValsbyIndex(ssb As List(Of myCellSkipBorder), horizontal As Boolean, index As UInteger, startRow As Integer, lastRow As Integer) As List(Of myCellSkipBorder)
        Dim positives As New List(Of myCellSkipBorder)

        For Each border As myCellSkipBorder In ssb

            If horizontal Then
                If border.IsHorizontal And index = border.Row AndAlso sslistContains(positives, border) = False Then
                    positives.Add(border)
                End If
            Else
                If border.IsVertical And index = border.Column Then

                    If (border.RowFrom >= startRow And border.RowFrom <= lastRow) Or (border.RowTo <= lastRow And border.RowTo >= startRow) Then
                        If sslistContains(positives, border) = False Then
                            positives.Add(border)
                        End If
                    End If
                End If
            End If
        Next

        If positives.Count > 0 Then
            Return positives
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Reports whether e is already covered by an entry of ssb with the same Row and Column, either
    ''' as an exact match or as a span that contains e's span. When e instead contains an existing
    ''' span, that entry is widened to e's bounds and True is returned, so the caller does not add e
    ''' a second time.
    ''' </summary>
    Shared Function sslistContains(ByRef ssb As List(Of myCellSkipBorder), e As myCellSkipBorder) As Boolean
        If ssb Is Nothing Or e Is Nothing Then
            Return False
        End If

        For Each border As myCellSkipBorder In ssb
            If border.Row = e.Row AndAlso border.Column = e.Column AndAlso border.ColumnFrom = e.ColumnFrom AndAlso border.ColumnTo = e.ColumnTo AndAlso border.RowFrom = e.RowFrom AndAlso border.RowTo = e.RowTo Then
                Return True
            End If

        Next

        Dim edited As Boolean = False

        'if false, ensure there is not an overlapping vertical/horizontal that can be replaced
        For Each border As myCellSkipBorder In ssb

            If border.Row = e.Row AndAlso border.Column = e.Column Then

                If e.ColumnFrom >= border.ColumnFrom AndAlso e.ColumnTo <= border.ColumnTo AndAlso e.RowFrom >= border.RowFrom AndAlso e.RowTo <= border.RowTo Then

                    Return True
                ElseIf border.RowFrom >= e.RowFrom AndAlso border.RowTo <= e.RowTo AndAlso border.ColumnFrom >= e.ColumnFrom AndAlso border.ColumnTo <= e.ColumnTo Then
                    border.RowFrom = e.RowFrom
                    border.RowTo = e.RowTo
                    border.ColumnFrom = e.ColumnFrom
                    border.ColumnTo = e.ColumnTo
                    edited = True
                End If
            End If

        Next
        Return edited
    End Function
    ''' <summary>
    ''' Reads the theme palette and the stylesheet's fills, fonts and borders into ssFillList,
    ''' ssFontList and ssCellBorders, clearing each list first. It also sets ssMaxCharWidth from the
    ''' first font.
    ''' </summary>
    Shared Function initStyleArrays(wbpart As WorkbookPart)
        Dim myStyleSheet As Stylesheet = wbpart.WorkbookStylesPart.Stylesheet

        Dim ind As Integer = 0

        Dim thSclr As DocumentFormat.OpenXml.Drawing.ColorScheme = wbpart.ThemePart.Theme.ThemeElements.ColorScheme

        Dim accent1col As DocumentFormat.OpenXml.Drawing.Color2Type = thSclr.Accent1Color

        ' Palette entries 0 to 11 follow the order added here, and a Theme attribute on a
        ' colour indexes into it. A stylesheet numbers each light colour before its dark one
        ' (0 Light1, 1 Dark1, 2 Light2, 3 Dark2), so default text, theme 1, is Dark1. Dark1 and
        ' Light1 are read as system colours and the rest as RGB hex, so a theme that defines
        ' them otherwise leaves the property Nothing here.
        Dim mycs As List(Of myColour) = New List(Of myColour)
        Dim foundcolour As New myColour With {.Hex = thSclr.Light1Color.SystemColor.LastColor}
        foundcolour.convert()
        mycs.Add(foundcolour)
        foundcolour = New myColour With {.Hex = thSclr.Dark1Color.SystemColor.LastColor}
        foundcolour.convert()
        mycs.Add(foundcolour)
        foundcolour = New myColour With {.Hex = thSclr.Light2Color.RgbColorModelHex.Val}
        foundcolour.convert()
        mycs.Add(foundcolour)
        foundcolour = New myColour With {.Hex = thSclr.Dark2Color.RgbColorModelHex.Val}
        foundcolour.convert()
        mycs.Add(foundcolour)
        foundcolour = New myColour With {.Hex = thSclr.Accent1Color.RgbColorModelHex.Val}
        foundcolour.convert()
        mycs.Add(foundcolour)
        foundcolour = New myColour With {.Hex = thSclr.Accent2Color.RgbColorModelHex.Val}
        foundcolour.convert()
        mycs.Add(foundcolour)
        foundcolour = New myColour With {.Hex = thSclr.Accent3Color.RgbColorModelHex.Val}
        foundcolour.convert()
        mycs.Add(foundcolour)
        foundcolour = New myColour With {.Hex = thSclr.Accent4Color.RgbColorModelHex.Val}
        foundcolour.convert()
        mycs.Add(foundcolour)
        foundcolour = New myColour With {.Hex = thSclr.Accent5Color.RgbColorModelHex.Val}
        foundcolour.convert()
        mycs.Add(foundcolour)
        foundcolour = New myColour With {.Hex = thSclr.Accent6Color.RgbColorModelHex.Val}
        foundcolour.convert()
        mycs.Add(foundcolour)
        foundcolour = New myColour With {.Hex = thSclr.Hyperlink.RgbColorModelHex.Val}
        foundcolour.convert()
        mycs.Add(foundcolour)
        foundcolour = New myColour With {.Hex = thSclr.FollowedHyperlinkColor.RgbColorModelHex.Val}
        foundcolour.convert()
        mycs.Add(foundcolour)

        ind = 0
        ssFillList.Clear()
        ' Index keeps the fill's position in Fills, which is what a cell's FillID refers to. A
        ' Fill without a PatternFill adds no entry but still advances ind.
        For Each f As Fill In myStyleSheet.Fills
            Dim pf As PatternFill = f.PatternFill
            If Not pf Is Nothing Then

                Debug.Print("-- Pattern Type: " & pf.PatternType.Value.ToString)

                Dim cellfill As New myCellFill
                If Not pf.ForegroundColor Is Nothing Then
                    Debug.Print("--- ForeColor Color:")

                    If Not pf.ForegroundColor.Rgb Is Nothing Then

                        ' An explicit RGB colour wins over a theme reference. A colour with
                        ' neither leaves ForeColor unset, which createFillStyles treats as having
                        ' no foreground colour.
                        cellfill.ForeColor = ExcelUtils.htmlHex2RGB(pf.ForegroundColor.Rgb, ":")
                    ElseIf Not pf.ForegroundColor.Theme Is Nothing Then

                        ' The theme number indexes the palette built above, so theme 4 gives
                        ' Accent1.
                        Dim theme As UInteger = pf.ForegroundColor.Theme
                        Dim themeColour As New myColour With {.Hex = mycs.ElementAt(theme).Hex}
                        themeColour.convert()

                        Dim tint As Double = 0

                        If Not pf.ForegroundColor.Tint Is Nothing Then
                            tint = pf.ForegroundColor.Tint
                            ' The tint is applied to a copy of the palette entry before its
                            ' RGB is taken, so the entry stays as the theme gives it.
                            themeColour.Tint = tint
                            themeColour.convert()

                        End If

                        cellfill.ForeColor = themeColour.RGB
                    End If

                End If


                If Not pf.BackgroundColor Is Nothing Then

                    Debug.Print("--- BackColor Color:")

                    If Not pf.BackgroundColor.Rgb Is Nothing Then
                        cellfill.BackColor = ExcelUtils.htmlHex2RGB(pf.BackgroundColor.Rgb, ":")
                    ElseIf Not pf.BackgroundColor.Theme Is Nothing Then

                        Dim theme As UInteger = pf.BackgroundColor.Theme
                        Dim themeColour As New myColour With {.Hex = mycs.ElementAt(theme).Hex}
                        themeColour.convert()


                        Dim tint As Double = 0
                        If Not pf.BackgroundColor.Tint Is Nothing Then
                            tint = pf.BackgroundColor.Tint
                            themeColour.Tint = tint
                            themeColour.convert()

                        End If

                        cellfill.BackColor = themeColour.RGB

                    End If

                End If

                cellfill.Index = ind
                cellfill.ForePattern = pf.PatternType

                ssFillList.Add(cellfill)

            End If

            ind = ind + 1

        Next

        ind = 0
        ssFontList.Clear()
        For Each f As Font In myStyleSheet.Fonts
            Dim cellfont As New myCellFont
            ' Font colour is resolved as for fills: an explicit RGB value first, then a palette
            ' entry with its tint.
            If Not f.Color.Rgb Is Nothing Then
                cellfont.Color = ExcelUtils.htmlHex2RGB(f.Color.Rgb.Value, ":")
            ElseIf Not f.Color.Theme Is Nothing Then
                Dim theme As UInteger = f.Color.Theme
                Dim themeColour As New myColour With {.Hex = mycs.ElementAt(theme).Hex}
                themeColour.convert()


                Dim tint As Double = 0
                If Not f.Color.Tint Is Nothing Then
                    tint = f.Color.Tint
                    themeColour.Tint = tint
                    themeColour.convert()

                End If

                cellfont.Color = themeColour.RGB
            End If

            cellfont.Name = f.FontName.Val
            cellfont.Height = f.FontSize.Val

            ' Bold, Underline and Italic are set whenever the element is present, whatever its
            ' value.
            If Not f.Bold Is Nothing Then
                cellfont.Bold = True
            End If
            If Not f.Underline Is Nothing Then
                cellfont.Underline = True
            End If
            If Not f.Italic Is Nothing Then
                cellfont.Italic = True
            End If
            cellfont.Index = ind
            ssFontList.Add(cellfont)
            ind = ind + 1

        Next

        ' Only the first font in the list is measured, and the result is used for all column width
        ' conversions in cellWidthCharstoPoints.
        ssMaxCharWidth = maxCharWidthof0to9(ssFontList.First)


        'get all CellBorders in the SS
        ind = 0
        ' Borders are recorded in document order so that BorderId indexes ssCellBorders directly.
        ' The side styles and colours are read later through myCellBorder's properties.
        Dim cellBorders As IEnumerable(Of Border) = myStyleSheet.Descendants(Of Border)()
        ssCellBorders.Clear()
        For Each b As Border In cellBorders
            Dim bdr As New myCellBorder
            bdr.Border = b
            Dim brgt As RightBorder = b.RightBorder
            Dim bleft As LeftBorder = b.LeftBorder
            Dim btop As TopBorder = b.TopBorder
            Dim bbot As BottomBorder = b.BottomBorder

            bdr.Index = ind

            ssCellBorders.Add(bdr)
            ind = ind + 1
        Next

    End Function
    ''' <summary>
    ''' Applies the sheet's column definitions over the defaults. A Column element with Min 2, Max 3
    ''' and Width 20 sets entries 1 and 2 to about 39.0. Columns past lastCol are ignored.
    ''' </summary>
    Shared Function setColumnWidths(wspart As WorksheetPart) As List(Of Double)
        Dim cols As IEnumerable(Of Column) = wspart.Worksheet.Descendants(Of Column)()

        For Each col As Column In cols

            For i As Integer = col.Min.Value To col.Max.Value

                If SSColumnWidths.Count >= i Then
                    SSColumnWidths(i - 1) = cellWidthCharstoMM(col.Width)
                End If

            Next

        Next

    End Function
    ''' <summary>
    ''' A row with an explicit height replaces the default at index RowIndex - 1, while rows without
    ''' one keep 15 points.
    ''' </summary>
    Shared Function setRowHeights(wspart As WorksheetPart) As List(Of Double)
        Dim rows As IEnumerable(Of Row) = wspart.Worksheet.Descendants(Of Row)()

        For Each row As Row In rows

            If Not row.Height Is Nothing Then
                SSRowHeights(row.RowIndex.Value - 1) = cellHeighttoMM(row.Height)

            End If

        Next

    End Function
    ''' <summary>
    ''' Turns an Excel border style name into a Revit line pattern name and sets lineThickness,
    ''' which the caller sets to 2 beforehand. A "Medium" or "Thick" part is removed and sets weight
    ''' 4 or 6. The remainder is then matched in lower case: "dashDot" gives "Dash Dot", "thin"
    ''' gives "Solid" at weight 1, and "double" gives "Solid" at weight 8. Names the Select does not
    ''' list come back unchanged.
    ''' </summary>
    Shared Function removeLinePatternThickness(name As String, ByRef lineThickness As Integer) As String

        If name.Contains("Medium") Then

            name = myReplace(name, "Medium", "", True, False)
            lineThickness = 4
        End If
        If name.Contains("Thick") Then

            name = myReplace(name, "Thick", "", True, False)
            lineThickness = 6
        End If
        If name.Contains("Hair") Then
            lineThickness = 1

        End If
        Select Case name.ToLower
            Case ""

            Case "dashed"
                name = "Overhead"

            Case "dashdot"
                name = "Dash Dot"

            Case "dashdotdot"
                name = "Dash Dot Dot"

            Case "dotted"
                name = "Dash"

            Case "hair"
                name = "Dot"
                lineThickness = 1

            Case "thin"
                name = "Solid"
                lineThickness = 1
            Case "slantdashdot"
                name = "Triple Dash"

            Case "double"
                name = "Solid"
                lineThickness = 8
        End Select

        Return name
    End Function
    ''' <summary>
    ''' Makes one Lines subcategory per distinct side style and colour, named "XL-" &amp; style
    ''' &amp; "-r-g-b", so a style S in colour 255,0,0 gives "XL-S-255-0-0". Each gets the side's
    ''' colour and the weight and pattern from removeLinePatternThickness, and is stored on that
    ''' side of the myCellBorder so drawBorderedCellsandFills can find the line style by name.
    ''' </summary>
    Shared Sub createBordersStyles()

        Utils.transStart("Create Border Linestyles", False)

        Dim ds As Settings = MYactiveDoc.doc.Settings
        Dim ctgs As Categories = ds.Categories

        Dim lines As Category = ctgs.Item(BuiltInCategory.OST_Lines)

        Dim ctgSubCategoryNames As New List(Of String)
        For Each subC As Category In lines.SubCategories
            ctgSubCategoryNames.Add(subC.Name)
        Next

        For Each cell As myCellBorder In ssCellBorders
            For i As Integer = 0 To 3
                Dim rgb() As Integer = Nothing
                Dim style As String = ""
                If i = 0 Then
                    rgb = cell.LeftColorRGB
                    style = cell.LeftStyle
                End If
                If i = 1 Then
                    rgb = cell.RightColorRGB
                    style = cell.rightStyle
                End If
                If i = 2 Then

                    rgb = cell.topColorRGB
                    style = cell.topStyle
                End If
                If i = 3 Then

                    rgb = cell.BottomColorRGB
                    style = cell.bottomStyle
                End If
                ' A side with no style gets no category, and its rgb is read only when a style is
                ' present.
                If Not style Is Nothing Then
                    Dim catname As String = "XL-" & style & "-" & rgb(0) & "-" & rgb(1) & "-" & rgb(2)

                    Dim ctg As Category = Nothing

                    ' ctgSubCategoryNames is updated as categories are made, so a later side with
                    ' the same style and colour reuses the first category.
                    If Not ctgSubCategoryNames.Contains(catname) Then

                        Dim t As New SubTransaction(MYactiveDoc.doc)
                        t.Start()

                        ctg = ctgs.NewSubcategory(lines, catname)
                        ctg.LineColor = New Autodesk.Revit.DB.Color(rgb(0), rgb(1), rgb(2))
                        Dim lpi As ElementId = Nothing
                        Dim lw As Integer = 2

                        ' The weight starts at 2 and removeLinePatternThickness changes it only
                        ' for the styles it recognises.
                        Dim newname As String = removeLinePatternThickness(style, lw)
                        ctg.SetLineWeight(lw, DB.GraphicsStyleType.Projection)

                        ' The pattern is looked up by its mapped name. When no element comes back
                        ' and lpi is not Nothing after the call, that id is used; otherwise the
                        ' subcategory keeps its default pattern.
                        Dim lp As LinePatternElement = Utils.getLinePatternElementByName(newname, MYactiveDoc.doc, lpi, True)

                        If Not lp Is Nothing Then

                            ctg.SetLinePatternId(lp.Id, DB.GraphicsStyleType.Projection)
                        Else
                            If Not lpi Is Nothing Then

                                ctg.SetLinePatternId(lpi, DB.GraphicsStyleType.Projection)
                            End If
                        End If

                        t.Commit()

                        ctgSubCategoryNames.Add(catname)
                    Else
                        ' An existing subcategory is fetched by name under Lines and reused.
                        ctg = Utils.getCat("Lines", catname, Nothing, BuiltInCategory.INVALID)
                    End If

                    If i = 0 Then
                        cell.leftCat = ctg

                    End If
                    If i = 1 Then

                        cell.rightCat = ctg
                    End If
                    If i = 2 Then

                        cell.topCat = ctg
                    End If
                    If i = 3 Then

                        cell.bottomCat = ctg
                    End If
                End If
            Next
        Next


        Utils.transStop(True, False, False)
    End Sub
    ''' <summary>
    ''' Creates or reuses a FilledRegionType for every fill entry that has a pattern, names it by
    ''' the fill's CombinedName, and stores it on the entry for drawBorderedCellsandFills.
    ''' </summary>
    Shared Sub createFillStyles()
        Utils.transStart("Create Fills", False)
        Dim firstfill As Boolean = True
        For Each fill As myCellFill In ssFillList


            ' A fill qualifies when its fore or back pattern is set and is not "none"; other
            ' entries get no FilledRegionType here.
            If (Not String.IsNullOrWhiteSpace(fill.ForePattern) AndAlso fill.ForePattern <> "none") Or (Not String.IsNullOrWhiteSpace(fill.BackPattern) AndAlso fill.BackPattern <> "none") Then
                ' The type is looked up by CombinedName first, so running again on the same
                ' workbook reuses the types made before.
                Dim frt As FilledRegionType = Utils.getFillRegionTypeByName(fill.CombinedName, MYactiveDoc.doc, False, False, False)
                If frt Is Nothing Then

                    ' When a type named FrontRootName is found, it is duplicated and recoloured.
                    ' Otherwise a new type is built from the fill's foreground colour, or
                    ' DefaultColour when it has none, and from its mapped pattern.
                    Dim frt1 As FilledRegionType = Utils.getFillRegionTypeByName(fill.FrontRootName, MYactiveDoc.doc, True, True, False)

                    If frt1 Is Nothing Then
                        If fill.ForeColor Is Nothing Then

                            frt = parameterValueColoriser.createFilledRegionType(fill.CombinedName, fill.DefaultColour, Nothing)
                        Else
                            frt = parameterValueColoriser.createFilledRegionType(fill.CombinedName, fill.ForeColorCol, Nothing)
                        End If

                        If Not String.IsNullOrWhiteSpace(fill.ForePattern) AndAlso fill.ForePattern <> "none" Then
                            Dim col As Autodesk.Revit.DB.Color = Nothing
                            Dim s As String = convertExcelFillpatternToRevit(fill.ForePattern, col)
                            Dim errorfill As Boolean = False
                            Dim fillPatternElement = Utils.getFillPatternElementByName(s, MYactiveDoc.doc, False, Autodesk.Revit.DB.FillPatternTarget.Drafting, True, errorfill)

                            ' A colour supplied by convertExcelFillpatternToRevit is used only
                            ' when the fill has no foreground colour of its own.
                            If fill.ForeColor Is Nothing AndAlso Not col Is Nothing Then

                                frt.ForegroundPatternColor = col

                            End If

                            If Not fillPatternElement Is Nothing Then
                                frt.get_Parameter(BuiltInParameter.FILLED_REGION_FOREGROUND_PATTERN_ID).Set(fillPatternElement.Id)

                            End If
                            ' When the pattern lookup reports an error, the type comment records
                            ' the missing pattern's name.
                            If errorfill = True Then
                                frt.get_Parameter(BuiltInParameter.ALL_MODEL_TYPE_COMMENTS).Set("Missing Fill pattern: " & fill.FrontName)
                            End If
                            frt.get_Parameter(BuiltInParameter.FILLED_REGION_FOREGROUND_PATTERN_VISIBLE).Set(1)

                        End If

                    Else
                        ' The duplicate keeps the found type's patterns; only the foreground
                        ' colour is replaced, and only when the fill has one.
                        frt = frt1.Duplicate(fill.CombinedName)
                        If Not fill.ForeColorCol Is Nothing Then

                            frt.ForegroundPatternColor = fill.ForeColorCol
                        End If
                    End If
                End If


                ' A background colour is shown as a solid background pattern, which needs
                ' solidFillPatternElement to have been set during Execute.
                If Not fill.BackColorCol Is Nothing Then

                    frt.BackgroundPatternColor = fill.BackColorCol
                    frt.BackgroundPatternId = solidFillPatternElement.Id

                End If
                fill.FilledRegionType = frt
            End If
        Next

        Utils.transStop(True, False, False)
    End Sub
    ''' <summary>
    ''' Maps an OpenXML pattern type name to a Revit drafting pattern name. For the gray and light
    ''' patterns it also sets col to a shade for that pattern, while the dark patterns leave col
    ''' untouched. Names that are not listed come back unchanged.
    ''' </summary>
    Shared Function convertExcelFillpatternToRevit(s As String, Optional ByRef col As Autodesk.Revit.DB.Color = Nothing) As String
        Dim gCol As Autodesk.Revit.DB.Color = New Autodesk.Revit.DB.Color(&HB4, &HB4, &HB4)
        Dim ns As String = s
        Select Case s
            Case "Solid"
                ns = "Solid fill"
            ' All five gray levels map to Crosshatch and differ only in the shade placed in col.
            Case "gray0625"
                ns = "Crosshatch"
                col = New Autodesk.Revit.DB.Color(&HF0, &HF0, &HF0)
            Case "gray125"
                ns = "Crosshatch"
                col = New Autodesk.Revit.DB.Color(&HE1, &HE1, &HE1)
            Case "lightGray"
                ns = "Crosshatch"
                col = New Autodesk.Revit.DB.Color(&HC8, &HC8, &HC8)
            Case "mediumGray"
                ns = "Crosshatch"
                col = New Autodesk.Revit.DB.Color(&H7D, &H7D, &H7D)
            Case "darkGray"
                ns = "Crosshatch"
                col = New Autodesk.Revit.DB.Color(&H32, &H32, &H32)
            Case "lightVertical"
                col = gCol
                ns = "Vertical"
            Case "lightDown"
                col = gCol
                ns = "Diagonal down"
            Case "lightUp"
                col = gCol
                ns = "Diagonal up"
            Case "lightGrid"
                col = gCol
                ns = "Crosshatch"
            Case "lightTrellis"
                col = gCol
                ns = "Diagonal crosshatch"
            Case "lightHorizontal"
                col = gCol
                ns = "Horizontal"
            Case "darkHorizontal"
                ns = "Horizontal"
            Case "darkVertical"
                ns = "Vertical"
            Case "darkDown"
                ns = "Diagonal down"
            Case "darkGrid"
                ns = "Crosshatch"
            Case "darkUp"
                ns = "Diagonal up"
            Case "darkTrellis"
                ns = "Diagonal crosshatch"

        End Select


        Return ns
    End Function
    ''' <summary>
    ''' Makes a TextNoteType for every font entry whose TextNoteTypeName does not exist yet, setting
    ''' its font, size, bold, italic, underline and colour. A font whose name already exists gets
    ''' that existing type instead. The names list grows as types are made, so fonts that share a
    ''' name share one type.
    ''' </summary>
    Shared Sub createFonts()
        Dim atns As List(Of TextNoteType) = Utils.getTextNoteTypes(MYactiveDoc.doc, Nothing)

        Dim names As New List(Of String)
        For Each t As TextNoteType In atns
            If names.Contains(t.Name) = False Then
                names.Add(t.Name)
            End If
        Next

        Utils.transStart("Create Fonts", False)

        For Each font As myCellFont In ssFontList

            'create a duplicate copy

            Dim tName As String = font.TextNoteTypeName
            If names.Contains(tName) = False Then

                ' Each new type starts as a copy of the first text type returned, so any setting
                ' not overwritten below carries over from it.
                Dim ntnt As TextNoteType = CType(atns.FirstOrDefault.Duplicate(tName), TextNoteType)
                names.Add(tName)

                Utils.GetSetParVal(ntnt, "Text Font", font.Name, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                Utils.GetSetParVal(ntnt, "Text Size", font.HeightMM, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

                Utils.GetSetParVal(ntnt, "Bold", font.Bold, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                Utils.GetSetParVal(ntnt, "Italic", font.Italic, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                Utils.GetSetParVal(ntnt, "Underline", font.Underline, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

                ntnt.get_Parameter(BuiltInParameter.LEADER_LINE_COMPOUND_STYLE).Set(1)

                If Not font.Color Is Nothing Then

                    ' rgbtoInteger packs the three channels into the single integer that the
                    ' colour parameter takes.
                    Dim myInteger As Integer = rgbtoInteger(font.Red, font.Green, font.Blue)

                    Utils.GetSetParVal(ntnt, "Color", myInteger, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)


                End If
                font.TextNoteType = ntnt

                names.Add(tName)
            Else
                'set font.TextNoteType
                font.TextNoteType = Utils.getTextNoteTypebyName(tName)
            End If
        Next
        Utils.transStop(True, False, False)
    End Sub

    ''' <summary>
    ''' Builds a type name from a font entry: prefix, height, font name, style words, and "-r-g-b"
    ''' unless the colour is black. A "2.5 mm" Arial font in bold red gives "XL-2.50 mm Arial
    ''' Bold-255-0-0".
    ''' </summary>
    Shared Function buildTextname(tnt As myCellFont, Optional preFix As String = "XL-") As String
        If tnt Is Nothing Then
            Return Nothing
        End If
        ' A height containing "mm" is rounded to two decimals. Because the Substring drops the
        ' last three characters, it expects the height to end in exactly " mm".
        Dim ht As String = tnt.HeightMM

        If ht.Contains("mm") Then

            Dim num As Double = ht.Substring(0, ht.Length - 3)
            ht = String.Format("{0:N2}", num) & " mm"

        End If
        Dim blded As String = ""
        If tnt.Bold Then
            blded = " Bold"

        Else
            blded = ""
        End If


        Dim iped As String = ""
        If tnt.Italic Then
            iped = " Italic"

        Else
            iped = ""

        End If


        Dim uped As String = ""
        If tnt.Underline Then
            uped = " Underline"
        Else

            uped = ""
        End If
        Dim bclrped As String = ""

        If Not tnt.isBlack Then
            bclrped = "-" & tnt.Red & "-" & tnt.Green & "-" & tnt.Blue
        End If

        Dim blurb As String = preFix & ht & " " & tnt.Name & blded & iped & uped & bclrped

        Return blurb
    End Function
    ''' <summary>
    ''' Builds the same form of name from an existing TextNoteType's parameters. A parameter value
    ''' of "1" switches on each style word, and a LINE_COLOR of 0 adds no colour suffix; other
    ''' colours are split into channels through myColour.
    ''' </summary>
    Shared Function buildTextname(tnt As Autodesk.Revit.DB.TextNoteType, Optional preFix As String = "XL-") As String
        If tnt Is Nothing Then
            Return Nothing
        End If

        Dim fnt As String = Utils.GetSetParVal(tnt, "Text Font", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
        Dim ht As String = Utils.GetSetParVal(tnt, "Text Size", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
        If ht.Contains("mm") Then

            Dim num As Double = ht.Substring(0, ht.Length - 3)
            ht = String.Format("{0:N2}", num) & " mm"

        End If
        Dim blded As String = Utils.GetSetParVal(tnt, "Bold", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
        If blded = "1" Then
            blded = " Bold"

        Else
            blded = ""
        End If


        Dim iped As String = Utils.GetSetParVal(tnt, "Italic", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
        If iped = "1" Then
            iped = " Italic"

        Else
            iped = ""

        End If


        Dim uped As String = Utils.GetSetParVal(tnt, "Underline", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
        If uped = "1" Then
            uped = " Underline"
        Else

            uped = ""
        End If
        Dim bclr As Integer = tnt.get_Parameter(BuiltInParameter.LINE_COLOR).AsInteger
        Dim bclrped As String = ""

        If bclr <> 0 Then

            Dim col As New myColour With {.EightBitInteger = bclr}

            bclrped = "-" & col.Red & "-" & col.Green & "-" & col.Blue
        End If

        Dim blurb As String = preFix & ht & " " & fnt & blded & iped & uped & bclrped

        Return blurb
    End Function
    ''' <summary>
    ''' Reads a cell's style from cellXfs. StyleIndex selects the CellFormat, whose FillId, FontId
    ''' and BorderId index the lists built by initStyleArrays. A cell without StyleIndex keeps
    ''' myCellFormat's defaults. Alignment is also stored as "vertical:horizontal", for example
    ''' "center:left", or ":" when both are unset.
    ''' </summary>
    Shared Function getCEllFormat(cell As Cell, ss As Stylesheet, wbpart As WorkbookPart) As myCellFormat
        Dim mc As New myCellFormat
        Dim cellvalue As String = Nothing
        If Not cell.StyleIndex Is Nothing Then

            Dim cellformats As List(Of CellFormat) = ss.CellFormats.Descendants(Of CellFormat)().ToList

            If cellformats.Count > 0 Then

                Dim cellformat As CellFormat = cellformats.ElementAt(cell.StyleIndex.Value)

                mc.FillID = cellformat.FillId
                mc.FontID = cellformat.FontId
                mc.BorderId = cellformat.BorderId
                mc.CellReference = cell.CellReference
                ' ApplyBorder is taken as set whenever the attribute exists, whatever its value.
                If Not cellformat.ApplyBorder Is Nothing Then

                    mc.ApplyBorder = True
                End If

                'get the horizontal / vertical alignment
                If Not cellformat.Alignment Is Nothing Then

                    If Not cellformat.Alignment.Vertical Is Nothing Then
                        mc.Alignment = cellformat.Alignment.Vertical.ToString
                    End If
                    mc.Alignment = mc.Alignment & ":"

                    If Not cellformat.Alignment.Horizontal Is Nothing Then
                        mc.Alignment = mc.Alignment & cellformat.Alignment.Horizontal.ToString
                    End If

                    mc.Vertical = cellformat.Alignment.Vertical
                    mc.Horizontal = cellformat.Alignment.Horizontal
                End If

            End If

        End If
        ' The value is read for every cell, styled or not, and placeText skips cells whose value
        ' is blank.
        mc.Value = ExcelUtils.getCellValue(cell, wbpart, False)

        Return mc
    End Function
    ''' <summary>
    ''' Returns the cell's corners and midpoints numbered like a numeric keypad: 7, 8, 9 along the
    ''' top, 4, 5, 6 across the middle and 1, 2, 3 along the bottom, with index 0 left empty.
    ''' placeText chooses its anchor by this number.
    ''' </summary>
    Shared Function getCellPts(mcf As myCellFormat) As XYZ()
        Dim pts(9) As XYZ

        pts(7) = New XYZ(mcf.PosXmm, mcf.PosYmm, 0)
        pts(9) = New XYZ(mcf.PosXmm + mcf.Widthmm, mcf.PosYmm, 0)

        pts(1) = pts(7).Subtract(New XYZ(0, mcf.Heightmm, 0))
        pts(3) = pts(9).Subtract(New XYZ(0, mcf.Heightmm, 0))


        'midpoints
        pts(2) = XYZMath.Midpoint(pts(1), pts(3))
        pts(4) = XYZMath.Midpoint(pts(1), pts(7))
        pts(5) = XYZMath.Midpoint(pts(1), pts(9))
        pts(6) = XYZMath.Midpoint(pts(3), pts(9))
        pts(8) = XYZMath.Midpoint(pts(7), pts(9))

        Return pts
    End Function
    ''' <summary>
    ''' Lists every line style the document allows on a detail curve. Without a curve, it draws a
    ''' temporary line one unit long in the active view and deletes it afterwards, so a transaction
    ''' must be open.
    ''' </summary>
    Shared Function getLineStyles(Optional detCurve As DetailCurve = Nothing) As List(Of Element)
        Dim mustDelete As Boolean = detCurve Is Nothing
        If detCurve Is Nothing Then
            detCurve = drawLine(New XYZ, New XYZ(1, 0, 0))
        End If
        Dim ids As List(Of ElementId) = detCurve.GetLineStyleIds()
        Dim elements As New List(Of Element)
        For Each linestyleid As ElementId In ids
            Dim elemnt As Element = myGetElement(linestyleid, Nothing)
            elements.Add(elemnt)

        Next

        If mustDelete Then

            detCurve.Document.Delete(detCurve.Id)
        End If
        Return elements

    End Function
    ''' <summary>
    ''' Searches by exact name. Without a list it calls getLineStyles, which draws and deletes a
    ''' temporary line on each call.
    ''' </summary>
    Shared Function getLinestyleByName(name As String, Optional linestyles As List(Of Element) = Nothing) As Element
        If linestyles Is Nothing Then
            linestyles = getLineStyles()
        End If
        For Each e As Element In linestyles
            If e.Name = name Then
                Return e
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Places a cell's value as a text note in the text type of the cell's font entry. The anchor
    ''' number is the vertical offset (bottom 0, center 3, top 6) plus the horizontal offset (left
    ''' 1, center 2, right 3), matching getCellPts, so a top-right cell gets 9 and a centred one 5.
    ''' The note is then moved by its measured size so it sits against that anchor with a 0.5 mm
    ''' margin. Covered merge cells and blank values give Nothing.
    ''' </summary>
    Shared Function placeText(mcf As myCellFormat, Optional yOffset As XYZ = Nothing) As TextNote
        If mcf.MergedEmpty Then
            Return Nothing
        End If
        If yOffset Is Nothing Then
            yOffset = New DB.XYZ
        End If

        Dim fontId As UInteger = mcf.FontID

        Dim myfont As myCellFont = Nothing

        Dim pts() As XYZ = getCellPts(mcf)
        'get offset based on horizontal vs vertical

        Dim detPoITINT As Integer = 5

        ' for vertical alignment top = 6
        '                        center = 3
        '                        bottom = 0

        Dim vOffset As Integer = 0

        ' Any vertical value other than top or center, including bottom and unset, counts as
        ' bottom.
        Select Case mcf.Vertical
            Case "top"
                vOffset = 6
            Case "center"
                vOffset = 3
            Case Else
                vOffset = 0

        End Select

        ' for horizontal alignment left = 1
        '                            center = 2
        '                            right = 3
        Dim hOffset As Integer = 0

        Select Case mcf.Horizontal
            Case "left", Nothing
                ' A number with no horizontal alignment is right-aligned, as Excel's general
                ' alignment shows numbers, and other unaligned cells go left. Any alignment other
                ' than left or right, such as justify, counts as centre.
                If mcf.isNumber And mcf.Horizontal Is Nothing Then
                    hOffset = 3

                Else
                    hOffset = 1

                End If


            Case "right"
                hOffset = 3

            Case Else
                hOffset = 2

        End Select
        'add horizontal to vertical for final result

        detPoITINT = hOffset + vOffset

        If Not String.IsNullOrWhiteSpace(mcf.Value) Then
            Dim subT As New SubTransaction(MYactiveDoc.doc)
            subT.Start()
            Dim FinalText As Autodesk.Revit.DB.TextNote = Utils.placeNote(mcf.Value, detPoITINT, Nothing, False, pts(detPoITINT).Add(yOffset), "Location for note", ssFontList.ElementAt(mcf.FontID).TextNoteType)
            ' A second note with an added line is placed at the same point and is deleted once the
            ' first note's size has been read.
            Dim temptextnote As Autodesk.Revit.DB.TextNote = Utils.placeNote(mcf.Value & vbLf & "temp", detPoITINT, Nothing, False, pts(detPoITINT).Add(yOffset), "Location for note", ssFontList.ElementAt(mcf.FontID).TextNoteType)


            ' The transaction is ended so the new note is regenerated before its bounding box and
            ' size are read, and a new transaction is then opened for the move.
            subT.Commit()
            Utils.transStop(True, False, False)


            Dim textboundingbox As BoundingBoxXYZ = FinalText.get_BoundingBox(ActiveView)
            Utils.transStart("Place Text", False)

            Dim ctr As XYZ = myMidPoint(textboundingbox)
            Dim currentHt = FinalText.Height
            Dim currentW = FinalText.Width

            FinalText.Document.Delete(temptextnote.Id)

            ' The shifts treat the placed point as the note's top-left corner. Anchor 9 moves the
            ' note left by its width plus the margin and down by the margin. Anchor 1 moves it
            ' right by the margin and up by its height plus the margin.
            Dim marginoffset As Double = Utils.mm2f(0.5)
            Select Case detPoITINT
                Case 1
                    ElementTransformUtils.MoveElement(FinalText.Document, FinalText.Id, New XYZ(0 + marginoffset, currentHt + marginoffset, 0))
                Case 2
                    ElementTransformUtils.MoveElement(FinalText.Document, FinalText.Id, New XYZ(-currentW / 2, currentHt + marginoffset, 0))
                Case 3
                    ElementTransformUtils.MoveElement(FinalText.Document, FinalText.Id, New XYZ(-currentW - marginoffset, currentHt + marginoffset, 0))
                Case 4
                    ElementTransformUtils.MoveElement(FinalText.Document, FinalText.Id, New XYZ(marginoffset, currentHt / 2, 0))
                Case 5
                    ElementTransformUtils.MoveElement(FinalText.Document, FinalText.Id, New XYZ(-currentW / 2, currentHt / 2, 0))
                Case 6
                    ElementTransformUtils.MoveElement(FinalText.Document, FinalText.Id, New XYZ(-currentW - marginoffset, currentHt / 2, 0))
                Case 7


                    ElementTransformUtils.MoveElement(FinalText.Document, FinalText.Id, New XYZ(0 + marginoffset, 0 - marginoffset, 0))
                Case 8


                    ElementTransformUtils.MoveElement(FinalText.Document, FinalText.Id, New XYZ(-currentW / 2, 0 - marginoffset, 0))
                Case 9


                    ElementTransformUtils.MoveElement(FinalText.Document, FinalText.Id, New XYZ(-currentW - marginoffset, 0 - marginoffset, 0))
            End Select

            Return FinalText
        End If
        Return Nothing

    End Function
    ''' <summary>
    ''' Draws a cell's border sides as detail lines in each side's line style and, when the cell has
    ''' a fill, its filled regions at offsetPt. For a merge's top-left cell, the bottom and right
    ''' sides come from the last covered cell's border, and the top and left from the cell's own.
    ''' bottomOnly draws just the bottom side, topOnly just the top side, and skipTop leaves the top
    ''' out. Fills are drawn only when neither bottomOnly nor topOnly is set.
    ''' </summary>
    Shared Function drawBorderedCellsandFills(mcf As myCellFormat, Optional offsetPt As XYZ = Nothing, Optional bottomOnly As Boolean = False, Optional topOnly As Boolean = False, Optional skipTop As Boolean = False)
        If offsetPt Is Nothing Then
            offsetPt = New XYZ()
        End If
        If mcf.MergedEmpty Then


            Return Nothing


        End If

        Dim pts() As XYZ = getCellPts(mcf)

        Dim limiter As Boolean = bottomOnly Or topOnly

        If mcf.ApplyBorder Then
            Dim bdr As myCellBorder = Nothing
            Dim bdrMerged As myCellBorder = Nothing
            ' BorderId 0, the stylesheet's first border, is treated as no border, both for the
            ' cell and for the merged last cell.
            If mcf.BorderId > 0 Then
                bdr = ssCellBorders.ElementAt(mcf.BorderId)
            End If

            If mcf.BorderIdMerged > 0 Then

                bdrMerged = ssCellBorders.ElementAt(mcf.BorderIdMerged)
            End If

            If Not (bdr Is Nothing And bdrMerged Is Nothing) Then
                Dim dc As DetailCurve = Nothing
                Dim lsts As List(Of Autodesk.Revit.DB.Element) = getLineStyles(Nothing)
                If Not bdrMerged Is Nothing Then
                    If Not bdrMerged.bottomStyle Is Nothing Then
                        If Not topOnly Then

                            dc = drawLine(pts(1).Add(offsetPt), pts(3).Add(offsetPt))

                            dc.LineStyle = getLinestyleByName(bdrMerged.bottomCat.Name)
                        End If
                    End If

                Else
                    If Not bdr.bottomStyle Is Nothing Then

                        If Not topOnly Then

                            dc = drawLine(pts(1).Add(offsetPt), pts(3).Add(offsetPt))

                            dc.LineStyle = getLinestyleByName(bdr.bottomCat.Name)
                        End If
                    End If
                End If

                ' The left and top sides always come from the cell's own border, even for a merge.
                If Not bdr Is Nothing Then
                    If Not bdr.LeftStyle Is Nothing Then

                        If Not limiter Then

                            dc = drawLine(pts(1).Add(offsetPt), pts(7).Add(offsetPt))

                            If Not bdr Is Nothing Then

                                dc.LineStyle = getLinestyleByName(bdr.leftCat.Name)
                            End If
                        End If
                    End If
                    If Not bdr.topStyle Is Nothing Then
                        If Not bottomOnly AndAlso Not skipTop Then

                            dc = drawLine(pts(7).Add(offsetPt), pts(9).Add(offsetPt))


                            If Not bdr Is Nothing Then
                                dc.LineStyle = getLinestyleByName(bdr.topCat.Name)
                            End If

                        End If
                    End If
                End If

                ' The right side follows the same rule as the bottom: it uses the merged last
                ' cell's border when there is one.
                If Not bdrMerged Is Nothing Then

                    If Not bdrMerged.rightStyle Is Nothing Then

                        If Not limiter Then

                            dc = drawLine(pts(3).Add(offsetPt), pts(9).Add(offsetPt))

                            dc.LineStyle = getLinestyleByName(bdrMerged.rightCat.Name)
                        End If
                    End If

                Else

                    If Not bdr Is Nothing AndAlso Not limiter Then

                        If Not bdr.rightStyle Is Nothing Then

                            dc = drawLine(pts(3).Add(offsetPt), pts(9).Add(offsetPt))

                            dc.LineStyle = getLinestyleByName(bdr.rightCat.Name)
                        End If
                    End If
                End If

            End If
        End If

        If Not limiter Then

            If Not mcf Is Nothing Then
                ' FillID 0 is skipped. The loop starts at the bottom-left corner and spans the
                ' cell's width and height; the back type is placed first, then the type that
                ' createFillStyles attached.
                If mcf.FillID > 0 Then
                    Dim cLoop As List(Of CurveLoop) = parameterValueColoriser.createCrvLoopList(pts(1).Add(offsetPt), mcf.Widthmm, mcf.Heightmm)
                    Dim pattern As myCellFill = ssFillList.ElementAt(mcf.FillID)

                    Dim frt As FilledRegionType = pattern.FilledRegionTypeBack
                    If Not frt Is Nothing Then
                        parameterValueColoriser.createFilledRegion(frt, MYactiveDoc.doc.ActiveView.Id, cLoop, Nothing)

                    End If
                    frt = pattern.FilledRegionType
                    If Not frt Is Nothing Then
                        parameterValueColoriser.createFilledRegion(frt, MYactiveDoc.doc.ActiveView.Id, cLoop, Nothing)
                    End If
                End If
            End If

        End If
    End Function
    ''' <summary>
    ''' Draws a detail line in the document's active view. Points that nearlyequals finds equal
    ''' within 0.001 give Nothing instead of a line.
    ''' </summary>
    Shared Function drawLine(p1 As XYZ, p2 As XYZ) As DetailCurve
        If nearlyequals(p1, p2, 0.001, False, False, -1) Then
            Return Nothing
        End If
        Dim dLine As Autodesk.Revit.DB.Line = Autodesk.Revit.DB.Line.CreateBound(p1, p2)
        Dim dc As DetailCurve = MYactiveDoc.doc.Create.NewDetailCurve(MYactiveDoc.doc.ActiveView, dLine)

        Return dc
    End Function
    ''' <summary>
    ''' Puts red in the low byte, green in the next byte and blue above them, so (255, 0, 0) gives
    ''' 255 and (0, 0, 255) gives 16711680.
    ''' </summary>
    Shared Function rgbtoInteger(r As Integer, g As Integer, b As Integer) As Integer
        rgbtoInteger = r + g * 256 + b * 256 * 256
    End Function
    Shared Function getMergeCells(wspart As WorksheetPart) As List(Of String)
        Dim ret As New List(Of String)
        Dim ret2 As New List(Of String)
        Dim mergercells As IEnumerable(Of MergeCell) = wspart.Worksheet.Descendants(Of MergeCell)()
        Dim dudmerges As New List(Of String)

        ssSkippedBorderCells.Clear()
        For Each cel As MergeCell In mergercells

            Dim cellrange() As String = cel.Reference.Value.Split(":")
            ret2.Add(cellrange(0))

            Dim lftCol As Integer = ExcelUtils.getColumnNameAsInteger(myStripNumber(cellrange(0), "(", False))
            Dim rgtCol As Integer = ExcelUtils.getColumnNameAsInteger(myStripNumber(cellrange(1), "(", False))

            Dim TopRw As Integer = (cellrange(0).Replace(myStripNumber(cellrange(0), "(", False), ""))
            Dim btmRw As Integer = (cellrange(1).Replace(myStripNumber(cellrange(1), "(", False), ""))

            Dim cellRange2 As String = ">" & cellrange(0) & ":"
            ' The three loops list the first column of the rows below the top, then the top row to
            ' the right of the first column, then the rest. Together they list every covered cell
            ' once.
            For i As Integer = TopRw + 1 To btmRw

                Dim cellname As String = myStripNumber(cellrange(0), "(", False) & i.ToString
                cellRange2 = cellRange2 & cellname & ":"
                ret.Add(cellname)

                Dim border As New myCellSkipBorder
                border.IsHorizontal = True
                border.ColumnFrom = lftCol - 1
                border.ColumnTo = rgtCol
                border.Row = i - 1
                border.CellReference = cel.Reference.Value
                ssSkippedBorderCells.Add(border)
            Next
            For i As Integer = lftCol + 1 To rgtCol

                Dim cellname As String = ExcelUtils.getIntegerAsColumnName(i) & TopRw

                cellRange2 = cellRange2 & cellname & ":"
                ret.Add(cellname)
                Dim border As New myCellSkipBorder
                border.IsVertical = True
                border.RowFrom = TopRw - 1
                border.RowTo = btmRw
                border.Column = i - 1
                border.CellReference = cel.Reference.Value
                ssSkippedBorderCells.Add(border)
            Next
            For i As Integer = lftCol + 1 To rgtCol
                For j As Integer = TopRw + 1 To btmRw
                    Dim cellname As String = ExcelUtils.getIntegerAsColumnName(i) & j
                    cellRange2 = cellRange2 & cellname & ":"
                    ret.Add(cellname)
                Next

            Next
            ' The string ends with the left column, right column, top row and bottom row, which
            ' mainPart reads back.
            dudmerges.Add(cellRange2 & lftCol & "|" & rgtCol & "|" & TopRw & "|" & btmRw)

        Next
        ssMergedDudCells = dudmerges
        Return ret
    End Function
    Public Shared Function pointsToPixels(points As Double) As Double
        Return points * 100 / 72
    End Function
    ''' <summary>
    ''' Converts a width in characters using the widest digit. With ssMaxCharWidth 7 and width 8.43,
    ''' Truncate(128 / 7) is 18, and (2158.08 + 18) / 256 × 7 truncates to 59. Then 59 × 72 / 100
    ''' gives 42.48.
    ''' </summary>
    Public Shared Function cellWidthCharstoPoints(cellWidth As Double)
        Return (System.Math.Truncate(((256 * cellWidth + System.Math.Truncate(128 / ssMaxCharWidth)) / 256) * ssMaxCharWidth)) * 72 / 100
    End Function
    ''' <summary>
    ''' Plain scaling by cellWidthFac; unlike cellWidthCharstoPoints, it does not depend on the
    ''' measured digit width.
    ''' </summary>
    Shared Function cellWidthCharstoMM(cellWidth As Double)
        Return cellWidth * cellWidthFac
    End Function
    Shared Function cellHeighttoMM(cellWidth As Double)
        Return (cellWidth * cellHeightFac)
    End Function
    ''' <summary>
    ''' Measures the digits 0 to 9 in the font's name, size and style on a graphics surface taken
    ''' from a new InputLineForm's OK button. It returns the widest result from measDis.
    ''' </summary>
    Shared Function maxCharWidthof0to9(mcf As myCellFont) As Double

        Dim grph As System.Drawing.Graphics = New InputLineForm("temp", "temp").cmdOK.CreateGraphics
        Dim fs As System.Drawing.FontStyle = System.Drawing.FontStyle.Regular
        If mcf.Bold Then
            fs = fs + System.Drawing.FontStyle.Bold
        End If
        If mcf.Italic Then
            fs = fs + System.Drawing.FontStyle.Italic
        End If
        If mcf.Underline Then
            fs = fs + System.Drawing.FontStyle.Underline
        End If
        Dim f As New System.Drawing.Font(mcf.Name, mcf.Height, fs, GraphicsUnit.Point)

        Dim tval As Integer = 0

        Dim t As String = ""

        Dim maxWidth As Double = 0

        For i As Integer = 48 To 57
            t = Chr(i)
            Dim width As Double = measDis(grph, t, f)
            If width > maxWidth Then
                maxWidth = width
            End If
            tval = tval + 1

        Next

        Return maxWidth

    End Function
    ''' <summary>
    ''' Measures text with MeasureCharacterRanges inside a 10000 by 10000 box, then scales the right
    ''' edge plus one by font size over box height, rounding with CInt. A right edge of 8.4 with
    ''' size 11 and height 17 gives CInt(9.4) = 9, then 9 × 11 / 17 ≈ 5.82, which rounds to 6.
    ''' </summary>
    Shared Function measDis(ByVal graphics As System.Drawing.Graphics, ByVal text As String, ByVal font As System.Drawing.Font) As Integer
        Dim format = New System.Drawing.StringFormat
        Dim rect = New System.Drawing.RectangleF(0, 0, 10000, 10000)
        Dim ranges As System.Drawing.CharacterRange() = {New System.Drawing.CharacterRange(0, text.Length)}
        Dim regions As System.Drawing.Region() = New System.Drawing.Region(0) {}
        format.SetMeasurableCharacterRanges(ranges)
        rect = graphics.MeasureCharacterRanges(text, font, rect, format)(0).GetBounds(graphics)
        Return CInt(CInt(rect.Right + 1) * (font.Size / rect.Height))
    End Function
End Class
